Imports System.Runtime.Serialization
Imports System.Text
Imports System.Xml
Imports System.IO
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.ExceptionManagement
Imports DSLCacheSetting = Zallevia.Framework.DataServices.IZalleviaDataAction.DSLCacheSetting
Imports Zallevia.Framework.Licensing

Partial Public Class MitaNex
    Inherits MitaNexBase
    Implements System.Runtime.Serialization.ISerializable

    ''' <summary>
    ''' Builds the parameter list for the save call, with entries separated by a comma and a
    ''' newline. At most one entry is added per field. A separator is added only when sb already
    ''' holds text, so an empty result means no field qualified.
    ''' </summary>
    Protected Overridable Function GenerateFieldSQL(ByVal ForCreate As Boolean, ByVal TempID As String, Optional ByVal OnlyDirty As Boolean = True) As String
        Dim DF As ZalleviaDataFieldBase
        Dim e As Exception
        Dim sb As New StringBuilder

        If ForCreate = True Then
            'Add the key
            If String.Compare(StringDecoder.Decode("ᒲᒭ"), PrimaryKey.Field, True) = 0 Then
                sb.Append(PrimaryKey.ParamName & StringDecoder.Decode("ᒦᒩᓡᒲᒭᓡ") & TempID & StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒉᒸᒾᒽ"))
            End If
        End If

        '=================================================
        '===== Add all of the dirty fields
        '=================================================
        For Each DF In Fields
            ' This test comes before the ForCreate sequence test, so a field of this data type
            ' whose GetProcFormat contains the matched text takes this branch even on create.
            ' Reordering the branches would change which entry a field gets.
            If OnlyDirty AndAlso DF.SQLDataType.ToUpper = StringDecoder.Decode("ᒾᒷᒲᒺᒾᒮᒲᒭᒮᒷᒽᒲᒯᒲᒮᒻ") AndAlso _
              InStr(1, DF.GetProcFormat, StringDecoder.Decode("ᒷᓞᓕᓕ"), CompareMethod.Text) > 0 Then
                ' Overide from unqiue identifier to new id field for GUID datatypes
                If sb.Length > 0 Then sb.Append(StringDecoder.Decode("ᒕ") & Environment.NewLine)
                sb.Append(DF.ParamName & StringDecoder.Decode("ᒦᒐᓤᒙᒙᒙᒙᒙᒙᒙᒙᒖᒙᒙᒙᒙᒖᒙᒙᒙᒙᒖᒙᒙᒙᒙᒖᒙᒙᒙᒙᒙᒙᒙᒙᒙᒙᒙᒙᓦᒐ"))
            ElseIf ForCreate AndAlso String.Compare(DF.Name, SequenceField.Field, True) = 0 Then
                'The sequence field takes the temp ID when we create
                If sb.Length > 0 Then sb.Append(StringDecoder.Decode("ᒕ") & Environment.NewLine)
                sb.Append(DF.ParamName & StringDecoder.Decode("ᒦᒩᓡᒼᓎᓚᓞᓎᓗᓌᓎᓡ") & TempID & StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒉᒸᒾᒽ"))
            Else
                ' Applies only to sub types whose parent is still unsaved (RecordID zero or
                ' less). The value comes from the parent's stored temp ID, because no real key
                ' exists yet.
                If SubTypeLevel > 1 AndAlso String.Compare(DF.ParentLinkedValue, StringDecoder.Decode("ᒲᒭ"), True) = 0 AndAlso ParentGE.RecordID <= 0 Then
                    '''''''''''''''''''''
                    'this is a sub type (level 2), but the parent record of
                    'this will always be an MitaNex having
                    'a level of 1 (could be more if our compiler doesn't work right)
                    'the parent record has not been saved and doesn't have the
                    'sequence of the ID filed. Instead, we Will have the temp ID
                    'stored for it. Use that instead.
                    '''''''''''''''''''''
                    If sb.Length > 0 Then sb.Append(StringDecoder.Decode("ᒕ") & Environment.NewLine)
                    sb.Append(DF.ParamName & StringDecoder.Decode("ᒦᒩᓡᒲᒭᓡ") & Convert.ToString(ParentGE.GetValue(INTEGRATION_ATTRIBUTE_TEMPRECORDID)) & StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢ"))

                ElseIf SubTypeLevel > 1 AndAlso ParentGE.RecordID <= 0 AndAlso DF.ParentLinkedValue <> "" AndAlso _application.Entity(ParentGE.EntityName).EntityMetaData.Fields(DF.ParentLinkedValue).IsSequence Then
                    '''''''''''
                    ' The field links to something other than the ID field of the parent, and that linked field is a sequence field which is an alternate key for the parent
                    If sb.Length > 0 Then sb.Append(StringDecoder.Decode("ᒕ") & Environment.NewLine)
                    sb.Append(DF.ParamName & StringDecoder.Decode("ᒦᒩᓡᒼᓎᓚᓞᓎᓗᓌᓎᓡ") & Convert.ToString(ParentGE.GetValue(INTEGRATION_ATTRIBUTE_TEMPRECORDID)) & StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢ"))
                Else

                    '============================================
                    '===== The primary key cannot be updated
                    '============================================
                    If ForCreate = False AndAlso SubTypeLevel > 0 AndAlso String.Compare(DF.ParentLinkedValue, StringDecoder.Decode("ᒲᒭ"), True) = 0 Then
                        '''''''''''''''''''''''''
                        'this is a sub type, but it links the primary key value to the
                        'ID field of the parent. Thus, we don't want to try to update
                        'the primary key, as it means the sub type is a child of the parent
                        'that we want to preserve
                        '''''''''''''''''''''''''
                        If Not OnlyDirty OrElse DF.IsDirty Then
                            ' The exception is thrown and caught at once only so that it gets
                            ' published. Continue For then skips the field, so a key linked to
                            ' the parent's ID is never written on update.
                            Try
                                Throw New MitaNexException(String.Format(StringDecoder.Decode("ᓤᒙᓦᒗᓤᒚᓦᒉᓌᓊᓗᒉᓗᓘᓝᒉᓋᓎᒉᓞᓙᓍᓊᓝᓎᓍᒉᓋᓎᓌᓊᓞᓜᓎᒉᓒᓝᒉᓒᓜᒉᓊᒉᓕᓒᓗᓔᒉᓋᓊᓌᓔᒉᓝᓘᒉᓒᓝᓜᒉᓙᓊᓛᓎᓗᓝᒐᓜᒉᒲᒭᒉᓟᓊᓕᓞᓎᒗᒉᒉᒽᓑᓒᓜᒉᓞᓙᓍᓊᓝᓎᒉᓠᓘᓞᓕᓍᒉᓌᓘᓗᓏᓕᓒᓌᓝᒉᓠᓒᓝᓑᒉᒻᓎᓙᓕᓒᓌᓊᓝᓒᓘᓗᒉᒹᓞᓋᓕᓒᓌᓊᓝᓒᓘᓗᓜᒉᓝᓑᓊᓝᒉᓞᓜᓎᒉᓊᒉᓕᓘᓐᓒᓌᓊᓕᒉᓛᓎᓌᓘᓛᓍᒉᓝᓘᒉᓖᓘᓍᓎᓕᒉᓝᓑᓎᒉᓙᓊᓛᓎᓗᓝᒖᓌᓑᓒᓕᓍᒉᓛᓎᓕᓊᓝᓒᓘᓗᓜᓑᓒᓙᒉᓋᓎᓝᓠᓎᓎᓗᒉᓝᓑᓒᓜᒉᓜᓞᓋᒖᓝᓢᓙᓎᒉᓊᓗᓍᒉᓒᓝᓜᒉᓙᓊᓛᓎᓗᓝᒗᒉᒉᒾᓙᓍᓊᓝᓎᒉᓠᓒᓕᓕᒉᓋᓎᒉᓒᓐᓗᓘᓛᓎᓍ"), EntityDisplayNameWCulture, DF.DisplayNameWCulture))
                            Catch e
                                ' just ignore and move on to next field
                                ExceptionManager.Publish(e)
                                Continue For
                            End Try
                        End If
                    End If
                    '=========================================
                    '===== Otherwise the field is updateable
                    '=========================================
                    If DF.Updateable AndAlso _
                      String.Compare(StringDecoder.Decode("ᒲᒭ"), DF.Name, True) <> 0 Then
                        '================================================
                        '===== And we are either creating, or updating
                        '===== and it's been modified
                        '================================================
                        If OnlyDirty = False OrElse _
                          DF.IsDirty = True Then
                            If sb.Length > 0 Then
                                sb.Append(StringDecoder.Decode("ᒕ") & Environment.NewLine)
                            End If
                            sb.Append(DF.GetProcFormat)
                        End If
                    Else
                        ' Non-updateable fields and the key field fall through to here. Of
                        ' these, only a dirty sequence field is still written.
                        If DF.IsDirty AndAlso String.Compare(DF.Name, SequenceField.Field, True) = 0 Then
                            If sb.Length > 0 Then
                                sb.Append(StringDecoder.Decode("ᒕ") & Environment.NewLine)
                            End If
                            sb.Append(DF.GetProcFormat)
                        End If
                    End If
                End If

            End If
        Next

        Return sb.ToString
    End Function

    Public Overrides Sub Display()
        If _application Is Nothing Then
            Throw New InvalidOperationException(StringDecoder.Decode("ᒽᓑᓎᒉᒪᓙᓙᓕᓒᓌᓊᓝᓒᓘᓗᒉᒸᓋᓓᓎᓌᓝᒉᓑᓊᓜᒉᓗᓘᓝᒉᓋᓎᓎᓗᒉᓜᓎᓝᒗᒉᒹᓕᓎᓊᓜᓎᒉᓌᓊᓕᓕᒉᓝᓑᓎᒉᓌᓘᓗᓏᓒᓐᒉᓖᓎᓖᓋᓎᓛᒉᓊᓝᒉᓕᓎᓊᓜᓝᒉᓘᓗᓌᓎᒕᒉᓙᓛᓒᓘᓛᒉᓝᓘᒉᓝᓑᓒᓜᒉᓘᓙᓎᓛᓊᓝᓒᓘᓗᒗ"))
        End If
        _application.DisplayEntityRecord(Me, True)
    End Sub 'Display

    Public Overrides ReadOnly Property Fields() As ZalleviaDataFieldsBase
        Get
            ' The field collection is created on first access and kept for the life of this
            ' instance.
            If _dataFields Is Nothing Then
                _dataFields = New ZalleviaDataFields(Me)
            End If
            Return _dataFields
        End Get
    End Property

    Public Overrides Function GenericRelinkDependants(ByVal Entity As String, ByVal NewID As Long, ByVal OldID As Long) As Boolean

        If _application Is Nothing Then
            Throw New InvalidOperationException(StringDecoder.Decode("ᒽᓑᓎᒉᒪᓙᓙᓕᓒᓌᓊᓝᓒᓘᓗᒉᒸᓋᓓᓎᓌᓝᒉᓑᓊᓜᒉᓗᓘᓝᒉᓋᓎᓎᓗᒉᓜᓎᓝᒗᒉᒹᓕᓎᓊᓜᓎᒉᓌᓊᓕᓕᒉᓝᓑᓎᒉᓌᓘᓗᓏᓒᓐᒉᓖᓎᓖᓋᓎᓛᒉᓊᓝᒉᓕᓎᓊᓜᓝᒉᓘᓗᓌᓎᒕᒉᓙᓛᓒᓘᓛᒉᓝᓘᒉᓝᓑᓒᓜᒉᓘᓙᓎᓛᓊᓝᓒᓘᓗᒗ"))
        End If

        Dim lEntityID As Long
        Dim sDatabase, sSQL As String
        Dim StoredProcedures As EntityStoredProcedures

        Try
            lEntityID = _application.GetEntityID(Entity)

            sDatabase = _application.GetEntityBaseDatabase(Entity)

            StoredProcedures = _application.GetEntityStoredProcedures(Entity)

            Dim sSPR As String = StoredProcedures.spRelinkDependants

            ' Len used as a condition is True for any non-zero length. An empty procedure name
            ' skips the entity-specific relink, while the common relink below always runs.
            If Len(sSPR) Then
                sSQL = sDatabase & StringDecoder.Decode("ᒗᓍᓋᓘᒗ") & sSPR & StringDecoder.Decode("ᒉᒩᒸᒵᒭᒲᒭᒦ") & OldID.ToString & StringDecoder.Decode("ᒕᒩᒷᒮᓀᒲᒭᒦ") & NewID.ToString
                ' Both relink calls pass CurrentTransactionID with the statement.
                _dataAction.ExecuteNonQuery(sSQL, Me.CurrentTransactionID)
            End If

            'Newer way of doing things
            sSQL = Me.UserCredentials.EntitiesDatabase & StringDecoder.Decode("ᒗᓍᓋᓘᒗᓜᓙᒻᓎᓕᓒᓗᓔᒮᓗᓝᓒᓝᓢᒻᓎᓌᓘᓛᓍᒉᒩᒮᓗᓝᓒᓝᓢᒲᒭᒦ") & lEntityID.ToString & StringDecoder.Decode("ᒕᒩᒸᓕᓍᒲᒭᒦ") & OldID.ToString & StringDecoder.Decode("ᒕᒩᒷᓎᓠᒲᒭᒦ") & NewID.ToString
            _dataAction.ExecuteNonQuery(sSQL, Me.CurrentTransactionID)

            Return True
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
        Return False
    End Function

    Public Overrides Function GetDependencies() As EntityDependenciesBase
        ' A record with RecordID zero or less has nothing saved to look dependencies up for.
        If RecordID <= 0 Then
            Return Nothing
        End If

        If Not Application() Is Nothing Then
            Return Application.GetEntityDependencies(EntityName, RecordID)
        End If
        Return Nothing
    End Function
    Protected Overrides ReadOnly Property GetDupeObject() As IZalleviaDuplicateCheck
        Get
            'each entity has its own interface class now
            Dim pi As EntityPlugIn = _entityInfo.GetEntityPlugIn(EntityPlugInType.DuplicateCheck, True)
            ' An empty AssemblyName means no duplicate-check plug-in is configured. Otherwise
            ' a new instance is created on every access.
            If pi.AssemblyName = "" Then
                Return Nothing
            End If
            'otherwise, our answer is the instance of the object
            Return CType(Activator.CreateInstance(pi.AssemblyName, pi.ClassName).Unwrap, IZalleviaDuplicateCheck)
        End Get
    End Property

    Public Overrides Function GetDuplicateList(ByRef DuplicateIDs() As Long) As DuplicateCheckResult
        Dim o As IZalleviaDuplicateCheck, rtn As DuplicateCheckResult

        o = GetDupeObject
        If o Is Nothing Then Return DuplicateCheckResult.Success

        ' The array is reset before every check, so IDs from an earlier call are not carried
        ' over. When no plug-in exists, DuplicateIDs is left untouched and Success is
        ' returned.
        ReDim DuplicateIDs(0)
        rtn = o.CheckForDuplicates(Me, DuplicateIDs)
        ' RemoveDuplicateIDs is called only when the result is not Success.
        If rtn <> DuplicateCheckResult.Success Then RemoveDuplicateIDs(DuplicateIDs)
        Return rtn
    End Function

    Public Overrides Function GetLatestRecordVersion() As Long
        ' Only check on updates.  not inserts
        Dim lLatestRecordVersion As Long = 1
        If Me.RecordID > 0 Then
            Dim arParameters(1) As IDataParameter

            ' Attempt to call the stored procedure to get the latest record version
            arParameters(0) = _dataAction.GetDataParameter(StringDecoder.Decode("ᒩᒮᓗᓝᓒᓝᓢᒲᒭ"), SqlDbType.BigInt, Me.EntityID)
            arParameters(1) = _dataAction.GetDataParameter(StringDecoder.Decode("ᒩᒻᓎᓌᓘᓛᓍᒲᒭ"), SqlDbType.BigInt, Me.RecordID)

            Dim sSQL As String

            sSQL = Me.UserCredentials.EntitiesDatabase & StringDecoder.Decode("ᒗᓍᓋᓘᒗᓜᓙᒰᓎᓝᒵᓊᓝᓎᓜᓝᒻᓎᓌᓘᓛᓍᒿᓎᓛᓜᓒᓘᓗ")
            Dim oReturnValue As Object

            oReturnValue = _dataAction.ExecuteScalarParametrized(sSQL, CommandType.StoredProcedure, arParameters)
            If oReturnValue Is Nothing OrElse oReturnValue Is DBNull.Value Then
                lLatestRecordVersion = 1
            Else
                ' CInt narrows to Integer, so a returned version above Integer.MaxValue raises
                ' an OverflowException even though the method returns Long.
                lLatestRecordVersion = CInt(oReturnValue)
            End If
        End If

        Return lLatestRecordVersion
    End Function

    Public Overrides Function GetRecordVersion() As Long
        ' Only -1, which NewRecord sets, maps to version 1. A RecordID of 0, left by a failed
        ' licence or permission check, returns the stored _loadedRecordVersion instead.
        If Me.RecordID = -1 Then
            Return 1
        Else
            Return _loadedRecordVersion
        End If
    End Function

    ''' <summary>
    ''' This method loads a record with the specified ID value.
    ''' </summary>
    Public Overrides Sub Load(ByVal ID As Long)
        If ID <= 0 Then
            NewRecord()
            Exit Sub
        End If
        If OnBeforeLoadRecord(ID) = False Then
            Exit Sub
        End If

        ' give app a chance to cancel
        If FireEvent(StringDecoder.Decode("ᒫᓎᓏᓘᓛᓎᒵᓘᓊᓍ")) = False Then
            Exit Sub
        End If

        ' RecordID must be set before LoadRecord, because the cache file name and the
        ' single-record SQL are both built from it.
        SetRecordID(ID)
        LoadRecord()

        ' These flags are reset even when LoadRecord returned early on a licence or permission
        ' failure. Those paths do not throw; they set RecordID to 0 and the last error, so
        ' callers must check RecordID or the error rather than rely on an exception.
        Me.IsNewRecord = False
        _deleteStarted = False
        _isCreatePending = False
        _isCompleted = False
        OnAfterLoadRecord()
        FireEvent(StringDecoder.Decode("ᒪᓏᓝᓎᓛᒵᓘᓊᓍ"))
    End Sub
    Private Sub LoadRecord()
        ' The licence check runs before the read-permission check. Both failures set RecordID
        ' to 0 and return without throwing.
        If Not _licenseManager.IsLicensed(EntityID.ToString & StringDecoder.Decode("ᓈ") & EntityName & StringDecoder.Decode("ᓈᒻᒮᒪᒭ"), Me) Then
            Dim sDetails As String = ""
            Dim s As String = ""
            s = CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒰᓕᓘᓋᓊᓕᒗᒻᓎᓊᓍ"), StringDecoder.Decode("ᒻᓎᓊᓍ"), UserCredentials)
            sDetails = String.Format(CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒰᓕᓘᓋᓊᓕᒗᒵᓒᓌᓎᓗᓜᓒᓗᓐᒹᓎᓛᓖᓒᓜᓜᓒᓘᓗᓜᒯᓊᓒᓕᓞᓛᓎ"), StringDecoder.Decode("ᒽᓑᓎᒉᒾᓜᓎᓛᒕᒉᓤᒙᓦᒕᒉᓒᓜᒉᓗᓘᓝᒉᓕᓒᓌᓎᓗᓜᓎᓍᒉᓝᓘᒉᓙᓎᓛᓏᓘᓛᓖᒉᓝᓑᓎᒉᓊᓝᓝᓎᓖᓙᓝᓎᓍᒉᓤᒚᓦᒉᓊᓌᓝᓒᓘᓗᒉᓘᓗᒉᓝᓑᓎᒉᓤᒛᓦᒉᒮᓗᓝᓒᓝᓢᒗ"), UserCredentials), UserCredentials.SQLLogin, s, Me.EntityDisplayNameWCulture)
            SetLastError(sDetails)
            SetLastUserError("")
            SetRecordID(0)
            Exit Sub
        End If

        If Me._entityPermissions.Read <> EntityPermissionType.True Then
            SetLastError(GEConstants.PermissionDeniedRecordMessage(StringDecoder.Decode("ᒻᓎᓊᓍ"), EntityName))
            SetLastUserError("")
            SetRecordID(0)
            Exit Sub
        End If

        Dim bLoaded As Boolean = False
        Dim xml As XmlTextReader

        ' Try to see if there is a local cache
        ' Loads the XML file to load the record.
        Dim sFile As String

        ' The cache file is named after RecordID inside CacheDirectory. It is used only if
        ' IsCacheVersionCurrent passes. Any read error is published and the load falls through
        ' to the database.
        If m_UseCache = 2 Then
            'Look in the custom XML Cache area
            sFile = Me.CacheDirectory & StringDecoder.Decode("ᓅ") & Me.RecordID.ToString & StringDecoder.Decode("ᒗᓐᓎᓗ")
            If System.IO.File.Exists(sFile) Then
                Try
                    xml = New XmlTextReader(sFile)
                    ' Setting XmlResolver to Nothing stops the reader from resolving external
                    ' resources such as DTDs.
                    xml.XmlResolver = Nothing
                    If IsCacheVersionCurrent(xml) = True Then
                        bLoaded = LoadFromCache(xml)
                    End If
                Catch ex As Exception
                    ExceptionManager.Publish(ex)
                Finally
                    ' The reader is closed whether or not the cache read succeeded.
                    If xml Is Nothing = False Then
                        xml.Close()
                    End If

                End Try

            End If
        End If

        ' Try to load from the entities database
        If bLoaded = False Then
            ' A missing record throws here, unlike the licence and permission failures above,
            ' which only set an error.
            If TryLoadFromDatabase() = False Then
                Throw New MitaNexRecordNotFoundException(EntityName, RecordID)
            End If
        End If

    End Sub

    Private Function TryLoadFromDatabase() As Boolean
        ' Loads the record from the database (does not check the cache).
        _loadedRecordVersion = GetLatestRecordVersion()

        Dim dt As System.Data.DataTable

        Dim sSQL As String = GetSingleRecordSql()

        Try
            dt = _dataAction.GetDataTable(sSQL, DSLCacheSetting.NoCache)
            ' Only the first row is used. Zero rows returns False, which makes LoadRecord
            ' throw.
            If dt.Rows.Count > 0 Then
                LoadFromDataRow(dt.Rows(0))
                Return True
            Else
                Return False
            End If

        Catch
            ' A bare Throw rethrows with the original stack trace, and Finally still disposes
            ' the table.
            Throw
        Finally
            If Not dt Is Nothing Then dt.Dispose()
        End Try
    End Function

    Private Sub LoadFromDataReader(ByVal dr As System.Data.IDataReader)
        ' requires a single record dataset
        Dim ndx As Integer

        ' Here we'll loop thru and add columns not defined in the base class yet.

        ' Give the GE a chance to cancel the operation via deriving the new class from MitaNex

        If OnBeforeLoadRecord(dr) = False Then
            Exit Sub
        End If
        With dr
            For ndx = 0 To dr.FieldCount - 1
                ' The key column sets RecordID directly instead of going through a field.
                If dr.GetName(ndx) = StringDecoder.Decode("ᒲᒭ") Then
                    ' always set record ID before anything else
                    SetRecordID(dr.GetInt64(ndx))
                Else
                    ' use a key lookup, rather than straight index
                    ' to make sure we get the right field
                    If Me.Fields.IndexOf(.GetName(ndx)) = -1 Then
                        SetAddValue(.GetName(ndx), .GetValue(ndx))
                    Else
                        Dim df As ZalleviaDataField = CType(Fields(.GetName(ndx)), ZalleviaDataField)
                        'This code added to prevent an issue when you have a record with value like 22.36  \
                        'and after saving making this value as 22.36.  Currently when you open the same record with any other user than   
                        'the one which saved that gets the value say 22.3600001. Because SQL has some issue in  displaying that value with 4  ending'
                        'correctly in Record Manager
                        If df.Value Is Nothing OrElse Len(df.Value.ToString()) = 0 OrElse df.Value.ToString() = df.DefaultValue.ToString() Then
                            df.ApplyValue(.GetValue(ndx), True)
                        End If

                    End If
                End If
            Next
        End With

        ' We can skip the isdirty check, set will handle this
        ' while creating/loading
        For Each SubType As ZalleviaSubTypeBase In SubTypes
            ' Sub types load only after every column is applied, so RecordID is already set
            ' when they run.
            SubType.Load()
        Next

        Me.IsNewRecord = False
        OnAfterLoadRecord()
    End Sub


    Private Sub LoadFromDataRow(ByVal r As System.Data.DataRow)
        ' requires a single record dataset
        Dim col As DataColumn
        Dim df As ZalleviaDataField

        ' Here we'll loop thru and add columns not defined in the base class yet.

        ' Give the GE a chance to cancel the operation via deriving the new class from MitaNex
        If OnBeforeLoadRecord(r) = False Then
            Exit Sub
        End If

        ' Same rules as LoadFromDataReader: the key column sets RecordID, unknown columns are
        ' added, and fields already holding a non-default value keep it.
        For Each col In r.Table.Columns
            With col
                If .ColumnName = StringDecoder.Decode("ᒲᒭ") Then
                    ' always set record ID before anything else
                    SetRecordID(CLng(r.Item(.ColumnName)))
                Else
                    ' use a key lookup, rather than straight index
                    ' to make sure we get the right field
                    If Me.Fields.IndexOf(.ColumnName) = -1 Then
                        SetAddValue(.ColumnName, r.Item(.ColumnName))
                    Else
                        df = CType(Fields(.ColumnName), ZalleviaDataField)
                        'This code added to prevent an issue when you have a record with value like 22.36  \
                        'and after saving making this value as 22.36.  Currently when you open the same record with any other user than   
                        'the one which saved that gets the value say 22.3600001. Because SQL has some issue in  displaying that value with 4  ending'
                        'correctly in Record Manager
                        If df.Value Is Nothing OrElse Len(df.Value.ToString()) = 0 OrElse df.Value.ToString() = df.DefaultValue.ToString() Then
                            df.ApplyValue(r.Item(.ColumnName), True)
                        End If

                    End If
                End If
            End With
        Next

        ' We can skip the isdirty check, set will handle this
        ' while creating/loading
        For Each SubType As ZalleviaSubTypeBase In SubTypes
            SubType.Load()
        Next

        Me.IsNewRecord = False
        OnAfterLoadRecord()
    End Sub

    ''' <summary>
    ''' Determine the SQL to use to retrieve the record from the DB
    ''' </summary>
    ''' <returns>String indicating the SQL used to load a record from the DB.</returns>
    ''' <remarks>If a sprGetSingle stored procedure exists, then the proc is used, 
    ''' otherwise an error is set and an empty string is returned.</remarks>
    Private Function GetSingleRecordSql() As String
        Dim sMessage As String
        Dim StoredProcedures As EntityStoredProcedures = _entityInfo.StoredProcedures
        ' When a single-record procedure is named, the call uses the primary key parameter set
        ' to RecordID. Otherwise the last error is set and an empty string is returned.
        If Len(StoredProcedures.spGetSingle) Then
            Return _entityInfo.BaseDatabase & StringDecoder.Decode("ᒗᓍᓋᓘᒗ") & _entityInfo.StoredProcedures.spGetSingle & StringDecoder.Decode("ᒉ") & Me.PrimaryKey.ParamName & StringDecoder.Decode("ᒦ") & Me.RecordID.ToString
        ElseIf Me.SubTypeLevel > 0 Then
            ' sub-level: This function in the sub-type class needs to be overridden
            sMessage = CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒰᓎᓗᓎᓛᓊᓝᓎᒰᓎᓝᒼᒺᒵᒗᒵᓊᓜᓝᒮᓛᓛᓘᓛᒼᓞᓋᒽᓢᓙᓎᒵᓎᓟᓎᓕᒶᓘᓛᓎᒽᓑᓊᓗᓃᓎᓛᓘ"), StringDecoder.Decode("ᒰᓎᓝᒉᒼᓝᓘᓛᓎᓍᒉᒹᓛᓘᓌᓎᓍᓞᓛᓎᒉᓑᓊᓜᒉᓗᓘᓝᒉᓋᓎᓎᓗᒉᓜᓙᓎᓌᓒᓏᓒᓎᓍᒉᓏᓘᓛᒉᓝᓑᓎᒉᓜᓞᓋᓝᓢᓙᓎ"), _userCredentials)
            SetLastError(sMessage)
            SetLastUserError("")
            Return ""
        Else
            sMessage = CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒰᓎᓗᓎᓛᓊᓝᓎᒰᓎᓝᒼᒺᒵᒗᒵᓊᓜᓝᒮᓛᓛᓘᓛᒼᓞᓋᒽᓢᓙᓎᒵᓎᓟᓎᓕᒵᓎᓜᓜᒽᓑᓊᓗᓃᓎᓛᓘ"), StringDecoder.Decode("ᒰᒮᒽᒉᒼᓝᓘᓛᓎᓍᒉᒹᓛᓘᓌᓎᓍᓞᓛᓎᒉᓑᓊᓜᒉᓗᓘᓝᒉᓋᓎᓎᓗᒉᓜᓙᓎᓌᓒᓏᓒᓎᓍᒉᓒᓗᒉᓝᓑᓎᒉᓍᓊᓝᓊᓋᓊᓜᓎ"), _userCredentials)
            SetLastError(sMessage)
            SetLastUserError("")
            Return ""
        End If

    End Function
    Public Overrides Sub Load(ByVal FileName As String, ByVal MergeSubTypes As Boolean)
        '
        ' Loads a GE from XML
        '

        Dim bLoaded As Boolean = False
        Dim myReader As System.Xml.XmlTextReader = Nothing

        Dim XMLParser As XMLParser = New XMLParser
        ' Parser credentials are set only when Application exists.
        If IsNothing(Application) = False Then XMLParser.UserCredential = Application.UserCredentials


        'Give the GE a chance to Cancel the operation via deriving the
        'new class from MitaNex

        If OnBeforeLoadRecord(FileName) = False Then
            Exit Sub
        End If

        ' Check if it is XML string (by its prefix in the string)
        If Left(FileName, 1) = StringDecoder.Decode("ᓥ") Then
            'May only have been one character...
            Dim sXML As String = Mid(FileName, 2)
            If sXML <> "" Then
                XMLParser.LoadGEFromXMLString(sXML, Me, MergeSubTypes)
            End If


        Else
            ' This is the filename case
            Try
                myReader = New System.Xml.XmlTextReader(FileName)
                ' As with the cache reader, external resources are not resolved.
                myReader.XmlResolver = Nothing
                XMLParser.LoadGEFromXMLReader(myReader, Me, MergeSubTypes)
            Finally
                If myReader Is Nothing = False Then
                    myReader.Close()
                End If
            End Try
        End If


        OnAfterLoadRecord()

    End Sub

    Public Overrides Sub Load(ByVal DataRow As System.Data.DataRow)
        LoadFromDataRow(DataRow)
    End Sub

    Public Overrides Sub Load(ByVal DataReader As System.Data.IDataReader)
        LoadFromDataReader(DataReader)
    End Sub

    Public Overrides Function NewRecord() As Boolean
        '====================================================
        '==== This method creates a new record in memory 
        '==== to base the new object on, rather than 
        '==== loading from disk.
        '====================================================

        Dim s As String
        Dim sDetails As String

        ' Creating a record is checked against a different licence key than reading one. A
        ' failure returns False with the last error set.
        If _licenseManager.IsLicensed(EntityID.ToString & StringDecoder.Decode("ᓈ") & EntityName & StringDecoder.Decode("ᓈᒬᒻᒮᒪᒽᒮ"), Me) = False Then
            sDetails = ""
            s = ""
            s = CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒰᓕᓘᓋᓊᓕᒗᒬᓛᓎᓊᓝᓎ"), StringDecoder.Decode("ᒬᓛᓎᓊᓝᓎ"), UserCredentials)
            sDetails = String.Format(CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒰᓕᓘᓋᓊᓕᒗᒵᓒᓌᓎᓗᓜᓒᓗᓐᒹᓎᓛᓖᓒᓜᓜᓒᓘᓗᓜᒯᓊᓒᓕᓞᓛᓎ"), StringDecoder.Decode("ᒽᓑᓎᒉᒾᓜᓎᓛᒕᒉᓤᒙᓦᒕᒉᓒᓜᒉᓗᓘᓝᒉᓕᓒᓌᓎᓗᓜᓎᓍᒉᓝᓘᒉᓙᓎᓛᓏᓘᓛᓖᒉᓝᓑᓎᒉᓊᓝᓝᓎᓖᓙᓝᓎᓍᒉᓤᒚᓦᒉᓊᓌᓝᓒᓘᓗᒉᓘᓗᒉᓝᓑᓎᒉᓤᒛᓦᒉᒮᓗᓝᓒᓝᓢᒗ"), UserCredentials), UserCredentials.SQLLogin, s, Me.EntityDisplayNameWCulture)

            SetLastError(sDetails)
            SetLastUserError("")
            Return False
        End If

        ' give the entity a chance to intercept this
        ' before we perform any default operations.
        ' Give the GE a chance to override the operation
        ' via deriving the new class from MitaNex

        If OnBeforeNewRecord() = False Then
            ' Exit Function returns the default False, the same as a licence failure, but no
            ' error is set.
            Exit Function
        End If

        ' Defaults are applied before RecordID is set to -1 and IsNewRecord is set. Sub types
        ' then create their own new records.
        For Each df As ZalleviaDataField In Fields
            df.ApplyDefaultValue()
        Next


        ' -1 marks an unsaved record: GetRecordVersion returns 1 for it, and GetDependencies
        ' returns Nothing.
        SetRecordID(-1)
        _deleteStarted = False
        _isCreatePending = False
        _isCompleted = False

        Me.IsNewRecord = True
        For Each SubType As ZalleviaSubTypeBase In SubTypes
            SubType.NewRecord()
        Next

        OnAfterNewRecord()

        Return True


    End Function

End Class
