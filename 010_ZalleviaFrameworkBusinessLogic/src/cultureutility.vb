Imports System.Data
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.AttributeManagement


<Zallevia.Framework.AttributeManagement.Attribute(GetType(CultureUtility), "CreateMissingCultureStrings", GetType(Boolean), DefaultValue:="False"), _
Zallevia.Framework.AttributeManagement.Attribute(GetType(CultureUtility), "MissingCultureStringCategoryName", GetType(String), DefaultValue:="Auto-generated"), _
Zallevia.Framework.AttributeManagement.Attribute(GetType(CultureUtility), "BuiltInCultureID", GetType(Long), DefaultValue:="1")> _
Public Module CultureUtility

    ' cached value of the Auto generated culture string category
    Private mMissingCultureStrCategoryId As Int32 = -1


    ' Purpose : implements the GetCultureLocal method - GETS THE LOCALIZED VERSION OF THE STRING.
    ' NOTE : THIS METHOD IS TO BE USED AS AN ALIAS FOR THE CULTURE STRINGS FOUND IN 
    ' THE CULTURESTRING ENTITY . IT DOESNT USE THE CATEGORIES FOR THE PURPOSE OF UNIQUENESS.
    Public Function GetCultureLocal(ByVal BaseString As String, _
                                        ByVal CultureID As Long, _
                                        ByVal UserCredentials As UserCredentials) As String
        ' CategoryId -1 is passed on, so this lookup is by base string alone.
        Return GetCultureLocal(BaseString, CultureID, UserCredentials, -1)

    End Function

    ' Added the CategoryID so that the method could fetch the unique culture strings
    ' Purpose : implements the GetCultureLocal method - GETS THE LOCALIZED VERSION OF THE STRING.
    ' NOTE : THIS METHOD IS TO BE USED AS AN ALIAS FOR THE CULTURE STRINGS FOUND IN 
    ' THE CULTURESTRING ENTITY.
    Public Function GetCultureLocal(ByVal BaseString As String, _
                                        ByVal CultureID As Long, _
                                        ByVal UserCredentials As UserCredentials, ByVal CategoryId As Long) As String
        ' The flag is read before the Try so the Catch below can use it. The property never
        ' throws; if the attribute cannot be read it gives False.
        Dim bCreateMissingCultStr As Boolean = CreateMissingCultureStrings
        Try
            ' An invalid culture returns the processed base string at once, without reading
            ' attributes or touching the database. BaseString must not be Nothing, because
            ' ProcessString calls Replace on it.
            If CultureID <= 0 Then
                Return ProcessString(BaseString)
            End If

            Dim CSMd As CultureStringMetaData
            Dim BuiltInCultureID As Long = -1
            ' If the attribute is not numeric, BuiltInCultureID stays -1. It then never equals
            ' a positive CultureID, so the shortcut below never applies and every call goes to
            ' the lookup.
            If IsNumeric(AttributeManager.GetAttribute(GetType(CultureUtility), _
                                    "BuiltInCultureID").AttributeValue.Value) Then
                BuiltInCultureID = CType(AttributeManager.GetAttribute(GetType(CultureUtility), _
                            "BuiltInCultureID").AttributeValue.Value, Long)
            End If

            ' Run this only for non-English UserAccounts
            If Not bCreateMissingCultStr AndAlso (BuiltInCultureID = CultureID) Then
                ' we can exit immediately, since the built-in culture is english, and this is the baseString
                ' should occur more often that processing the base string for non-english UserAccounts
                Return ProcessString(BaseString)
            End If

            CSMd = _
              CultureStringMetadataSingleton.Instance(False).CultureStringMetaData(BaseString, UserCredentials, CategoryId)
            If CSMd IsNot Nothing Then
                Return ProcessString(CSMd.GetCultureLocalString(BaseString, CultureID))
            Else
                ' An empty name makes CreateMissingCultureString use BaseString as the culture
                ' string name.
                If bCreateMissingCultStr Then CreateMissingCultureString("", BaseString, CultureID, UserCredentials)
                Return ProcessString(BaseString)
            End If
        Catch ex As Exception
            ' Any exception in the lookup is treated as a missing string. When creation is on,
            ' this can insert records even when the string exists but its lookup failed.
            If bCreateMissingCultStr Then CreateMissingCultureString("", BaseString, CultureID, UserCredentials)
            Return ProcessString(BaseString)
        End Try


    End Function

    ''' <summary>service ouage method that verify if the tnresh hold attribtu is true</summary>
    ''' <returns>bool</returns>
    ''' <remarks>method that searhc the CreateMissingCultureStrings attribute value</remarks>
    Private ReadOnly Property CreateMissingCultureStrings() As Boolean
        Get
            Dim bret As Boolean = False
            Try
                ' The CType conversion fails on a missing attribute or on text that is not a
                ' Boolean. That failure is published and read as False, so creation stays off.
                bret = CType(AttributeManager.GetAttribute(GetType(CultureUtility), "CreateMissingCultureStrings").AttributeValue.Value, Boolean)
            Catch ex As Exception
                ExceptionManager.Publish(ex)
            End Try
            Return bret
        End Get
    End Property

    ''' <summary>Internal function that create a new strin in the
    ''' culture string entity</summary>
    ''' <param name="CultureStringName">the name of the string</param>
    ''' <param name="BaseString">the base reposotory</param>
    ''' <param name="CultureID">the specified culture ID</param>
    ''' <param name="UserCredentials">user credential</param>
    ''' <remarks>method that create a new strin in the
    ''' culture string entity</remarks>
    Private Sub CreateMissingCultureString(ByVal CultureStringName As String, ByVal BaseString As String, _
                                                       ByVal CultureID As Long, ByVal UserCredentials As UserCredentials)
        ' An empty transactionID means no transaction has been started yet. Each insert below
        ' starts one only if none exists, so the category, string and localized row all share
        ' one transaction.
        Dim transactionID As String = ""
        Dim da As DataAction = Nothing
        ' An empty BaseString writes nothing and returns silently. A Nothing BaseString throws
        ' here, outside the Try, and reaches the caller.
        If BaseString.Length > 0 Then
            Try

                If BaseString.Length = 0 Then Throw New ArgumentException(ResManager.GetString("CULTURESTR_ERRMSG_EMPTYENGLISHSTR"))
                ' An invalid culture throws inside the Try, so it is published and no row is
                ' written.
                If CultureID <= 0 Then Throw New ArgumentException(ResManager.GetString("CULTURESTR_ERRMSG_CULTUREID") + CultureID.ToString() + ResManager.GetString("CULTURESTR_ERRMSG_MISSINGNAME"))
                If CultureStringName.Length = 0 Then
                    CultureStringName = BaseString
                End If

                da = New DataAction(UserCredentials)


                ' Get the auto generated category ID
                If mMissingCultureStrCategoryId <= 0 Then
                    ' The category ID is kept in the module field for the life of the process.
                    ' While it is 0 or less, every call repeats this lookup. DirectCast
                    ' requires the attribute value to be a String; any other type throws and
                    ' is published.
                    Dim strName As String = DirectCast(AttributeManager.GetAttribute(GetType(CultureUtility), "MissingCultureStringCategoryName").AttributeValue.Value, String)

                    ' An empty category name skips both the lookup and the creation, so the
                    ' check further down throws and no culture string is created.
                    If strName.Length > 0 Then
                        Dim EMD As EntityLevelMetaData = MetadataSingleton.Instance.EntityMetaData(ENTITY_CULTUREREPOSITORYCATEGORY, UserCredentials)
                        Dim strSQL As String = "SELECT " + FLD_ID + " FROM " + EMD.BaseDatabase + ".." + EMD.BaseView + " WHERE " + FLD_NAME + "=@" + FLD_NAME

                        Dim oscalar As Object = da.ExecuteScalarParametrized(strSQL, CommandType.Text, New IDataParameter() {da.GetDataParameter("@" + FLD_NAME, SqlDbType.NVarChar, 100, strName)})
                        ' A non-numeric result, such as Nothing or DBNull, means the category
                        ' was not found, so it is created with the stored procedure.
                        If IsNumeric(oscalar) Then
                            mMissingCultureStrCategoryId = CInt(oscalar)
                        Else
                            strSQL = EMD.BaseDatabase + DOT + EMD.spCreateRecord


                            ' Arrays in this language are declared by upper bound, so (4)
                            ' gives five parameters, at indexes 0 to 4.
                            Dim arParams(4) As IDataParameter

                            arParams(0) = da.GetDataParameter("@" + FLD_ID, SqlDbType.Int)
                            arParams(0).Direction = ParameterDirection.Output
                            arParams(1) = da.GetDataParameter("@" + FLD_NAME, SqlDbType.NVarChar, 100, strName)
                            arParams(2) = da.GetDataParameter("@ApplicationID", SqlDbType.Int, -1)
                            arParams(3) = da.GetDataParameter("@" + FLD_PARENTCATEGORYSTRUCTUREID, SqlDbType.Int, -1)
                            arParams(4) = da.GetDataParameter("@" + FLD_SYSTEMCOMMENTS, SqlDbType.NVarChar, -1, "Auto created by CultureUtility.GetCultureLocal on " + Now.ToString())

                            If transactionID.Length = 0 Then
                                transactionID = da.BeginTransaction(True)
                            End If
                            da.ExecuteNonQueryParametrized(strSQL, _
                                                        CommandType.StoredProcedure, _
                                                        arParams, _
                                                        transactionID)
                            ' The new category ID comes back through the output parameter. If
                            ' it is not numeric, the cache stays unset and the check below
                            ' aborts this call.
                            If IsNumeric(arParams(0).Value) Then mMissingCultureStrCategoryId = CInt(arParams(0).Value)
                        End If
                        EMD = Nothing
                    End If
                End If

                ' Without a category no culture string can be inserted. The exception is
                ' published below. Finally still commits, which keeps any category row already
                ' inserted in this call.
                If mMissingCultureStrCategoryId <= 0 Then
                    Throw New ApplicationException(ResManager.GetString("CULTURESTR_ERRMSG_CULTUREREPOSITORY") + CultureStringName + ResManager.GetString("CULTURESTR_ERRMSG_SEARCHCATEGORY"))
                End If

                Dim lCultureStringId As Long = -1

                ' we'll use the entity metadata to get spCreateRecord.
                With MetadataSingleton.Instance.EntityMetaData(ENTITY_CULTUREREPOSITORY, UserCredentials)
                    Dim sql As String = .BaseDatabase & DOT & .spCreateRecord
                    Dim arParams(4) As IDataParameter
                    ' create the new Culture string from spCreateRecord.
                    arParams(0) = da.GetDataParameter("@" + FLD_ID, SqlDbType.BigInt)
                    arParams(0).Direction = ParameterDirection.Output

                    arParams(1) = da.GetDataParameter("@" + FLD_NAME, SqlDbType.NVarChar, 150, CultureStringName)
                    arParams(2) = da.GetDataParameter("@" + FLD_DEFAULTENGLISHSTR, SqlDbType.NVarChar, 1000, BaseString)
                    arParams(3) = da.GetDataParameter("@" + FLD_SYSTEMCOMMENTS, SqlDbType.NVarChar, -1, "Auto created by CultureUtility.GetCultureLocal on " + Now.ToString())
                    arParams(4) = da.GetDataParameter("@" + FLD_CULTURESTRINGCATEGORYID, SqlDbType.Int, mMissingCultureStrCategoryId)

                    If transactionID.Length = 0 Then
                        transactionID = da.BeginTransaction(True)
                    End If

                    da.ExecuteNonQueryParametrized(sql, _
                                                        CommandType.StoredProcedure, _
                                                        arParams, _
                                                        transactionID)
                    ' If the output ID is not numeric, no localized row is created and the
                    ' metadata singleton is not reloaded.
                    If IsNumeric(arParams(0).Value) Then lCultureStringId = CLng(arParams(0).Value)
                End With

                ' if we just added a new culture string, we should create a new localized record for this based on client's culture.
                If lCultureStringId > 0 Then
                    'create the localized Culture String (vcultureid is being passed.)
                    With MetadataSingleton.Instance.EntityMetaData(ENTITY_CULTUREREPOSIROTYLOCALIZEDSTR, UserCredentials)
                        Dim localizedSql As String = .BaseDatabase & DOT & .spCreateRecord
                        ' Declared by upper bound: six parameters, at indexes 0 to 5.
                        Dim localizedParams(5) As IDataParameter
                        localizedParams(0) = da.GetDataParameter("@" + FLD_ID, SqlDbType.BigInt)
                        localizedParams(0).Direction = ParameterDirection.Output
                        localizedParams(1) = da.GetDataParameter("@" + FLD_CULTUREREPOSITORYID, SqlDbType.BigInt, lCultureStringId)

                        localizedParams(2) = da.GetDataParameter("@" + FLD_CULTUREID, SqlDbType.Int, CultureID)
                        localizedParams(3) = da.GetDataParameter("@" + FLD_CULTURELOCALSTRING, SqlDbType.Int, CultureID)

                        localizedParams(4) = da.GetDataParameter("@" + FLD_LOCALSTRING, SqlDbType.NVarChar, -1, BaseString)
                        localizedParams(5) = da.GetDataParameter("@" + FLD_SYSTEMCOMMENTS, SqlDbType.NVarChar, -1, "")
                        If transactionID.Length = 0 Then
                            transactionID = da.BeginTransaction(True)
                        End If
                        da.ExecuteNonQueryParametrized(localizedSql, _
                                                      CommandType.StoredProcedure, _
                                                      localizedParams, _
                                                      transactionID)
                    End With
                    ' re-initialize the singletons metadata
                    Dim singleton As CultureStringMetadataSingleton = CultureStringMetadataSingleton.Instance(True)
                End If
                ' Exit Sub inside a Try still runs the Finally block, so the commit happens on
                ' this path as well.
                Exit Sub
            Catch ex As Exception
                ' Errors are published, never rethrown, so GetCultureLocal always goes on to
                ' return the base string.
                ExceptionManager.Publish(ex)
            Finally
                ' The commit runs both after success and after a published exception. No
                ' rollback is made here.
                If da IsNot Nothing AndAlso transactionID.Length > 0 Then
                    da.CommitTransaction(transactionID)
                End If
            End Try
        End If
    End Sub

    ''' <summary>this is the service overaload method that add strin in the culture string repository</summary>
    ''' <param name="CultureStringName">the string name</param>
    ''' <param name="BaseString">the base reposoitory</param>
    ''' <param name="UserCredentials">user crentails</param>
    ''' <remarks>the function will not raise any exception,if no values will be saved in the culture repository ,
    ''' it will return the base repository value</remarks>
    Public Function GetCultureLocal(ByVal CultureStringName As String, _
                                      ByVal BaseString As String, _
                                      ByVal UserCredentials As UserCredentials) As String

        Return GetCultureLocal(CultureStringName, BaseString, UserCredentials, -1)
    End Function

    ''' <summary>this is the overload method that add string in the repository of localized strings</summary>
    ''' <param name="CategoryId">Id of the Culture String Category</param>
    Public Function GetCultureLocal(ByVal CultureStringName As String, _
                                      ByVal BaseString As String, _
                                      ByVal UserCredentials As UserCredentials, ByVal CategoryId As Long) As String
        ' A name or base string that is Nothing or whitespace returns "", not the base string.
        ' The BaseString-only overload does not make this check.
        If IsNothing(CultureStringName) OrElse CultureStringName.Trim.Length <= 0 Then
            Return ""
        End If

        If IsNothing(BaseString) OrElse BaseString.Trim.Length <= 0 Then
            Return ""
        End If
        Dim cultureid As Long
        ' The culture comes from the credentials, not from a parameter. Without credentials,
        ' the -1 below makes the method return the base string.
        If Not UserCredentials Is Nothing Then
            cultureid = UserCredentials.CultureID
        Else
            cultureid = -1     ' invalid culture ID
        End If
        ' we only need to check for localized strings if Client's
        ' CultureID is set to a different value than our built in culture.
        ' if cultureid is not valid, it's safe to use the base string.
        If cultureid <= 0 Then
            Return ProcessString(BaseString)
        End If
        Dim CSMd As CultureStringMetaData
        Dim BuiltInCultureID As Long = -1
        If IsNumeric(AttributeManager.GetAttribute(GetType(CultureUtility), "BuiltInCultureID").AttributeValue.Value) Then
            BuiltInCultureID = CType(AttributeManager.GetAttribute(GetType(CultureUtility), "BuiltInCultureID").AttributeValue.Value, Long)
        End If
        ' avoid creating missing cult strings if the current culture is set to english
        Dim bCreateMissingCultStr As Boolean = CreateMissingCultureStrings
        ' The built-in culture shortcut applies only while creation is off. With creation on,
        ' users of the built-in culture also go through the lookup and may cause records to be
        ' inserted.
        If Not bCreateMissingCultStr AndAlso BuiltInCultureID = cultureid Then
            ' we can exit immediately, since the built-in culture is english, and this is the baseString
            ' should occur more often that processing the base string for non-english UserAccounts
            Return ProcessString(BaseString)
        End If
        Try
            If UserCredentials Is Nothing OrElse UserCredentials.CultureID <= 0 Then
                ' we must make sure that CultureID fortheusercred object is set with a value above zero
                ' otherwise, we cannot use the Culturestrinmetadata; we must return base string
                LogCultStrError("Culture ID value cannot be searched as the valid UserCredentials information is not available while getting localized value for '" + CultureStringName.ToString)
                Return ProcessString(BaseString)
            End If
            CSMd = CultureStringMetadataSingleton.Instance(False).CultureStringMetaData(CultureStringName, BaseString, UserCredentials, CategoryId)
            If CSMd IsNot Nothing Then
                ' The localized value is fetched by CultureStringName, while the metadata
                ' lookup above also uses the base string and the category.
                Return ProcessString(CSMd.GetCultureLocalString(CultureStringName, cultureid))
            Else
                ' this can happen if this is the first time a culture string is called
                ' or if all localized strings return empty, or repository contains strings in english only.
                LogCultStrError("Culture metadata is NOT found for '" + CultureStringName.ToString)
                If bCreateMissingCultStr Then CreateMissingCultureString(CultureStringName, BaseString, cultureid, UserCredentials)
                Return ProcessString(BaseString)
            End If
        Catch ex As Exception
            LogCultStrError(ex.Message + " while getting localized value for '" + CultureStringName.ToString)
            If bCreateMissingCultStr Then CreateMissingCultureString(CultureStringName, BaseString, cultureid, UserCredentials)
            Return ProcessString(BaseString)
        End Try

    End Function

    ''' <summary>this method will test if its required to fin secial characters in the string and replace it</summary>
    ''' <param name="stringToProcess">string to be processed</param>
    ''' <returns>the database string without the special charcaters</returns>
    Private Function ProcessString(ByVal stringToProcess As String) As String
        ' Every occurrence of the special character is replaced, in the base string as well as
        ' in localized text. Only the string overloads of GetCultureLocal apply this; the ID
        ' overload returns the raw value.
        stringToProcess = stringToProcess.Replace(SPECIAL_CHARACTER_CULTURE_STR, ESCAPED_CHARACTER_CULT_STR)
        Return stringToProcess
    End Function

    ''' <summary>this will log a msg according to the exception</summary>
    ''' <param name="messageToLog">The message to log as error</param>
    Private Sub LogCultStrError(ByVal messageToLog As String)

        ' The message is wrapped in a new Exception so it goes through the same publisher as
        ' real errors. It carries no stack trace of a caught exception.
        ExceptionManager.Publish(New Exception(messageToLog))

    End Sub

    ' Purpose : implements the GetCultureLocal method - gets the localized version of the string.
    Public Function GetCultureLocal(ByVal CultureStringID As Long, _
                                       ByVal CultureID As Long, _
                                       ByVal UserCredentials As UserCredentials) As String
        ' This overload returns Nothing only for an invalid culture. For the built-in culture,
        ' a miss, or any failure, it returns "".
        If CultureID <= 0 Then
            Return Nothing  ' Changed to return Nothing since we couldn't find the CultureInofo as CultureID is not valid - FPPS - 323
        End If
        Dim bRet As String
        Dim cm As CultureStringMetaData
        Dim sysCultId As Long = -1
        If IsNumeric(AttributeManager.GetAttribute(GetType(CultureUtility), "BuiltInCultureID").AttributeValue.Value) Then
            sysCultId = CType(AttributeManager.GetAttribute(GetType(CultureUtility), "BuiltInCultureID").AttributeValue.Value, Long)
        End If
        ' This overload never creates missing strings, whatever the attribute says.
        If sysCultId = CultureID Then
            Return ""
        End If
        Try
            cm = CultureStringMetadataSingleton.Instance(False).CultureStringMetaData(CultureStringID, UserCredentials)
            If cm IsNot Nothing Then
                bRet = cm.GetCultureLocalString(CultureStringID, CultureID)
            Else
                bRet = ""
            End If
        Catch ex As Exception
            ' The exception is dropped without being published.
            bRet = ""
        End Try
        Return bRet
    End Function

    ''' <summary>
    ''' The string of culture string CultureStringID in the culture of UserCredentials: its local
    ''' string for that culture, else its base string, else BaseString when the culture string
    ''' cannot be read.
    ''' </summary>
    Public Function GetCultureLocal(ByVal CultureStringID As Long, _
                                       ByVal BaseString As String, _
                                       ByVal UserCredentials As UserCredentials) As String
        Try
            Dim cm As CultureStringMetaData = CultureStringMetadataSingleton.Instance(False).CultureStringMetaData(CultureStringID, UserCredentials)
            If cm IsNot Nothing Then
                Return ProcessString(cm.GetCultureLocalString(CultureStringID, If(UserCredentials Is Nothing, -1L, UserCredentials.CultureID)))
            End If
        Catch ex As Exception
            LogCultStrError(ex.Message + " while getting culture string " + CultureStringID.ToString)
        End Try
        Return ProcessString(BaseString)
    End Function

    ''' <summary>
    ''' The same lookup for callers that hold no credentials: the credentials last given to
    ''' MetadataSingleton are used.
    ''' </summary>
    Public Function GetCultureLocal(ByVal CultureStringID As Long) As String
        Return GetCultureLocal(CultureStringID, "", MetadataSingleton.UserCredentials)
    End Function

    ''' <summary>functi  that attept to return the localized string of the display name</summary>
    ''' <param name="CultureStringID">the identifier of the strinfg</param>
    ''' <param name="CultureID">identifier of the coulture we will search in</param>
    ''' <param name="DisplayName">teh display name</param>
    ''' <param name="UserCredentials">user credentials object</param>
    ''' <returns>if the strinf is found the localized value will be returned ,otherwise will be returned the base value</returns>
    ''' <remarks></remarks>
    Public Function GetDisplayNameWithCulture(ByVal CultureStringID As Long, _
                                                    ByVal CultureID As Long, _
                                                   ByVal DisplayName As String, _
                                                   ByVal UserCredentials As UserCredentials) As String
        'By default set the AutoMapDisplayName as False as we want to recognize control when
        'DisplayName needs to be auto mapped
        Return GetDisplayNameWithCulture(CultureStringID, CultureID, False, DisplayName, UserCredentials)


    End Function


    ''' <summary>functi  that attept to return the localized string of the display name</summary>
    ''' <param name="CultureStringID">the identifier of the strinfg</param>
    ''' <param name="CultureID">identifier of the coulture we will search in</param>
    ''' <param name="DisplayName">teh display name</param>
    ''' <param name="UserCredentials">user credentials object</param>
    ''' <param name="AutoMapDisplayName">specifies whether the string will be converted to 
    ''' a localized value based on its value.</param>
    ''' <returns>if the strinf is found the localized value will be returned ,otherwise will be returned the base value</returns>
    Public Function GetDisplayNameWithCulture(ByVal CultureStringID As Long, _
                                                ByVal CultureID As Long, _
                                                ByVal AutoMapDisplayName As Boolean, _
                                               ByVal DisplayName As String, _
                                               ByVal UserCredentials As UserCredentials) As String

        ' don't honor the AutoMapDisplayName if our culture is set to the built-in culture ID.
        If CultureID <= 0 Then Return DisplayName
        ' This is the same built-in culture test as in GetCultureLocal. A non-numeric
        ' attribute leaves -1, which never matches.
        Dim builtinCultID As Long = -1
        If IsNumeric(AttributeManager.GetAttribute(GetType(CultureUtility), "BuiltInCultureID").AttributeValue.Value) Then
            builtinCultID = CType(AttributeManager.GetAttribute(GetType(CultureUtility), "BuiltInCultureID").AttributeValue.Value, Long)
        End If
        If builtinCultID = CultureID Then
            ' we're using the built-in english culture ID.  This is the "base" string
            Return DisplayName
        End If

        ' we should first check if we have a CultureStringID value.
        If CultureStringID > 0 Then
            ' now, we will get a culture string using CultureStringMetadataSingleton, 
            ' we'll use a csmd with passed value.
            Dim s As String = GetCultureLocal(CultureStringID, CultureID, UserCredentials)
            ' Nothing, or the empty string of a miss or a failure, falls back to DisplayName.
            If String.IsNullOrEmpty(s) Then
                Return DisplayName
            Else
                Return s
            End If
        End If


        ' The above can be simulated by passing the DisplayName as the BaseString 
        ' if we have a CultureStringID = -1.
        ' we should only do this if requested, since it's not 100% fool proof. 
        ' we suggest using metadata and hand code a Culture String (@CultureStringID) if we like a field's 
        ' captions set at development time to be localized.
        If AutoMapDisplayName Then
            ' This goes through the base string lookup. When CreateMissingCultureStrings is
            ' on, an unmapped DisplayName can be inserted as a new culture string.
            Dim s As String = GetCultureLocal(DisplayName, CultureID, UserCredentials)
            If s Is Nothing Then
                Return DisplayName
            Else
                Return s
            End If
        End If
        ' result     : fallback, we couldn't map the display name--use the display name since it's english 
        ' culture setting indicates the end user uses their own language.
        Return DisplayName

    End Function



End Module
