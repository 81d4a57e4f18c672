Imports System.Text

Imports System.Runtime.Serialization
Imports System.Security.Permissions


Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.BusinessLogic.AttributeManagement
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.Security.Licensing
Imports Zallevia.Framework.Security.Manager
Imports Zallevia.Framework.BusinessLogic.GenericEntity.FilterCriteria
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.ObjectRepository

Partial Public Class MitaNex
    Inherits MitaNexBase
    Implements ISerializable
#Region "Variables"

#End Region

#Region "GenericEntity Properties"
  
#End Region

#Region "Insert, Update, and Delete SQL methods"

    ''' <summary>
    ''' Returns the SQL that will be executed to create a new record in the database
    ''' when the entity is configured to allow direct SQL at runtime.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overridable Function GenerateCreateSQL() As String
        ' The entity's create statement must be configured before any SQL can be built, so an
        ' empty CreateSQL records the missing-object message, clears the user-facing error and
        ' throws instead of returning a partial statement.
        If Len(CreateSQL) = 0 Then
            SetLastError(GEConstants.MissingEntityDatabaseObjectMessage(GEConstants.CRUDActions.Create.ToString, EntityName))
            SetLastUserError("")
            Throw New MitaNexException(LastError)
        End If

        ' The temporary record ID is read once and stored under the temp-record integration
        ' attribute, so the same number appears in both the entity's values and the generated SQL
        ' text below.
        Dim nTempID As Integer = NewSubTypeRecordTempID
        Dim strTempID As String = nTempID.ToString
        SetAddValue(INTEGRATION_ATTRIBUTE_TEMPRECORDID, nTempID)

        ' whether NULL or default needs to be assigned 
        Dim sSequenceIDField As FieldAndParamName = SequenceField
        Dim sSequenceIDValue As String
        ' When the schema defines no sequence field, the script's @SequenceVal is set from
        ' NULL_STRING rather than from a value.
        If sSequenceIDField.Field = "" Then
            ' schema has no sequence #
            sSequenceIDValue = NULL_STRING
        Else
            ' Only a numeric sequence value is pasted into the SQL text as it stands. For example,
            ' 12 produces "SET @SequenceVal = 12", while an empty or non-numeric value falls back
            ' to NULL_STRING.
            If IsNumeric(GetValue(sSequenceIDField.Field)) Then
                sSequenceIDValue = CStr(GetValue(sSequenceIDField.Field))
            Else
                sSequenceIDValue = NULL_STRING
            End If
        End If
        ' Builds a multi-statement batch instead of a single call. @NewSubTypeTempID is the
        ' smallest positive PrimaryKeyID returned by the create statement with the field list
        ' appended, or 0 when none is found. Only when that value is negative does the batch shift
        ' the temp ID down by 20000 (a temp ID of 7 becomes -19993) and rewrite the matching
        ' sub-type temp-table row for this EntityID.
        Return "DECLARE @NewTempID AS INTEGER" & _
             Environment.NewLine & _
             "SET @NewTempID = " & strTempID & Environment.NewLine & _
             "DECLARE @SequenceVal AS INTEGER" & Environment.NewLine & _
             "SET @SequenceVal = " & sSequenceIDValue & Environment.NewLine & _
             "DECLARE @NewSubTypeTempID AS INTEGER" & Environment.NewLine & _
             "SET @NewSubTypeTempID = ISNULL((SELECT MIN(PrimaryKeyID) FROM " & _entityInfo.BaseDatabase & CreateSQL & " " & GenerateFieldSQL(True, strTempID, False) & " WHERE PrimaryKeyID > 0),0)" & Environment.NewLine & _
             "IF (@NewSubTypeTempID < 0)" & Environment.NewLine & _
             "BEGIN" & Environment.NewLine & _
             "SET @NewTempID = @NewTempID -20000;" & Environment.NewLine & _
             "UPDATE " & SubTypeAddTempTableName(True) & " SET PrimaryKeyID = @NewTempID, " & PrimaryKey.Field & " = CAST(@NewTempID AS INTEGER) WHERE EntityID = " & EntityID.ToString & " AND PrimaryKeyID = " & strTempID & ";" & Environment.NewLine & _
             "END"

    End Function

    ''' <summary>
    ''' Returns the parameterized SQL that will be executed to create a new record in the database.
    ''' </summary>
    ''' <param name="paramCreate">an array of IDataParameter object</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overridable Function GenerateCreateParametrizedSQL(ByRef paramCreate() As IDataParameter) As String
        ' Counts parameters appended after index 0. It starts at 0 so the first field parameter
        ' goes to index 1.
        Dim iParams As Integer = 0
        Dim param As IDataParameter

        Dim fld As ZalleviaDataFieldBase

        ' Uses the same guard as GenerateCreateSQL: without a configured create statement, no
        ' parameters are built and the method throws.
        If Len(CreateSQL) = 0 Then
            SetLastError(GEConstants.MissingEntityDatabaseObjectMessage(GEConstants.CRUDActions.Create.ToString, EntityName))
            SetLastUserError("")
            Throw New MitaNexException(LastError)
        End If
        ' When the key is PrimaryKeyID, or matches the name returned by StringDecoder.Decode, the
        ' key is sent as an output parameter in slot 0 so the caller can read back the generated
        ' ID.
        If String.Compare(PrimaryKey.Field, INTEGRATION_ATTRIBUTE_PRIMARYKEYID, True) = 0 OrElse String.Compare(PrimaryKey.Field, StringDecoder.Decode("ᒲᒭ"), True) = 0 Then
            ' PrimaryKeyID can be NULL, and the ID key is no field of the record. Return the key as
            ' output param
            param = CreateParameter(PrimaryKey.ParamName, PrimaryKey.SQLDataType, PrimaryKey.SQLFieldSize, False, Nothing)
            param.Direction = ParameterDirection.Output
            ' Index 0 is reserved for this output key. If this branch is skipped, the later ReDim
            ' Preserve calls still start at index 1, so paramCreate(0) stays Nothing.
            ReDim paramCreate(0)
            paramCreate(0) = param
        End If

        ' get list of fields with values to check which one needs DbNull Value
        For Each fld In Fields
            ' The parameter is reset on each pass so that a field which qualifies for no branch
            ' adds nothing to the array.
            param = Nothing
            ' check for db generated value
            If String.Compare(fld.Name, PrimaryKey.Field, True) = 0 Then
                ' send ouput parameter
                If String.Compare(fld.Name, INTEGRATION_ATTRIBUTE_PRIMARYKEYID, True) <> 0 Then
                    ' A key field with any other name is also returned as an output parameter,
                    ' with no input value.
                    param = CreateParameter(fld.ParamName, fld.SQLDataType, fld.SQLFieldSize, fld.SQLAllowNull, Nothing)
                    param.Direction = ParameterDirection.Output
                End If
            Else
                ' Updateable fields that need no encryption send their plain value. Updateable
                ' fields that do need encryption send EncryptedData instead. Non-updateable fields
                ' are skipped entirely.
                If fld.Updateable AndAlso FieldEncryptionNotRequired(fld) Then
                    param = CreateParameter(fld.ParamName, fld.SQLDataType, fld.SQLFieldSize, fld.SQLAllowNull, fld.Value())
                ElseIf fld.Updateable Then
                    ' encrypted fields always need to be passed as parameters
                    param = CreateParameter(fld.ParamName, fld.SQLDataType, fld.SQLFieldSize, fld.SQLAllowNull, fld.EncryptedData)
                End If
            End If
            If Not param Is Nothing Then
                iParams += 1
                ' The array grows by one slot for each accepted field. ReDim Preserve keeps the
                ' earlier entries, including the key in slot 0.
                ReDim Preserve paramCreate(iParams)
                paramCreate(iParams) = param
            End If
        Next

        ' Only the statement name prefixed with the base database is returned. All values travel
        ' in paramCreate, which the caller must pass along with this text.
        Return _entityInfo.BaseDatabase & CreateSQL

    End Function

    ''' <summary>
    ''' Gets parameter of data type defined
    ''' </summary>
    ''' <param name="paramName">Name of the parameter to create</param>
    ''' <param name="dataType">Data type of the parameter. This should be the string containing Zallevia SQL data type </param>
    ''' <param name="fieldSize">Size of the parameter for varying data type</param>
    ''' <param name="allowDBNull">If db null is allowed in this parameter then true, otherwise false</param>
    ''' <param name="value">Value of parameter to set if any</param>
    ''' <returns>IDataParameter type object as specified in SqlDbType</returns>
    ''' <remarks>String containing Zallevia data type must be specified as parameter </remarks>
    ''' <seealso cref="DataServices.DataAction.GetDataParameter()"></seealso>
    ''' <seealso cref="System.Data.IDataParameter"></seealso>
    Private Function CreateParameter(ByVal paramName As String, ByVal dataType As String, ByVal fieldSize As Integer, ByVal allowDBNull As Boolean, ByVal value As Object) As IDataParameter
        ' Stays Nothing, so any data type name not listed below makes the function return Nothing.
        Dim param As IDataParameter
        ' convert string SQL Data type to appropriate 
        Select Case dataType.ToUpper
            Case "NVARCHAR"
                ' In every character type, a missing value becomes DBNull when the column allows
                ' nulls, and an empty string otherwise.
                If value Is Nothing Then
                    If allowDBNull Then
                        value = DBNull.Value
                    Else
                        value = ""
                    End If
                End If
                ' The sized overload passes fieldSize. The MAX, NTEXT and TEXT branches below use
                ' the overload without a size.
                Return _dataAction.GetDataParameter(paramName, SqlDbType.NVarChar, fieldSize, value)
            Case "NVARCHAR(MAX)"
                If value Is Nothing Then
                    If allowDBNull Then
                        value = DBNull.Value
                    Else
                        value = ""
                    End If
                End If
                Return _dataAction.GetDataParameter(paramName, SqlDbType.NVarChar, value)
            Case "NCHAR"
                If value Is Nothing Then
                    If allowDBNull Then
                        value = DBNull.Value
                    Else
                        value = ""
                    End If
                End If
                Return _dataAction.GetDataParameter(paramName, SqlDbType.NChar, fieldSize, value)
            Case "NTEXT"
                If value Is Nothing Then
                    If allowDBNull Then
                        value = DBNull.Value
                    Else
                        value = ""
                    End If
                End If
                Return _dataAction.GetDataParameter(paramName, SqlDbType.NText, value)
            Case "VARCHAR"
                If value Is Nothing Then
                    If allowDBNull Then
                        value = DBNull.Value
                    Else
                        value = ""
                    End If
                End If
                Return _dataAction.GetDataParameter(paramName, SqlDbType.VarChar, fieldSize, value)
            Case "VARCHAR(MAX)"
                If value Is Nothing Then
                    If allowDBNull Then
                        value = DBNull.Value
                    Else
                        value = ""
                    End If
                End If
                Return _dataAction.GetDataParameter(paramName, SqlDbType.VarChar, value)
            Case "CHAR"
                If value Is Nothing Then
                    If allowDBNull Then
                        value = DBNull.Value
                    Else
                        value = ""
                    End If
                End If
                Return _dataAction.GetDataParameter(paramName, SqlDbType.Char, fieldSize, value)
            Case "TEXT"
                If value Is Nothing Then
                    If allowDBNull Then
                        value = DBNull.Value
                    Else
                        value = ""
                    End If
                End If
                Return _dataAction.GetDataParameter(paramName, SqlDbType.Text, value)
            Case "BIGINT"
                ' A non-numeric BIGINT becomes -1, the same default used for INTEGER and SMALLINT.
                ' CLng can still throw if a numeric string is out of range.
                If Not IsNumeric(value) Then
                    value = -1
                End If
                Return _dataAction.GetDataParameter(paramName, SqlDbType.BigInt, CLng(value))
            Case "BINARY"
                'we need to send the binary value to SP i.e. user file, hence we send the param value without converting to integer
                Return _dataAction.GetDataParameter(paramName, SqlDbType.Binary, fieldSize, value)
            Case "BIT"
                ' CBool turns Nothing into False. No null substitution is done for BIT.
                Return _dataAction.GetDataParameter(paramName, SqlDbType.Bit, CBool(value))
            Case "DATETIME"
                ' Invalid or missing dates become DBNull if the column allows it, and
                ' DateSerial(1900, 1, 1) if it does not. SMALLDATETIME follows the same rule.
                If Not IsDate(value) Then
                    If allowDBNull Then
                        value = DBNull.Value
                    Else
                        value = DateSerial(1900, 1, 1)
                    End If
                End If
                Return _dataAction.GetDataParameter(paramName, SqlDbType.DateTime, value)
            Case "TIME"
                Dim AssignDBNullValue As Boolean = False
                ' Nothing and empty strings count as missing. Any other value must be convertible
                ' by CDate below.
                If IsNothing(value) = True OrElse String.IsNullOrEmpty(value.ToString) Then
                    If allowDBNull Then
                        value = DBNull.Value
                        AssignDBNullValue = True
                    Else
                        value = "00:00:00.000"
                    End If
                End If

                If AssignDBNullValue Then
                    Return _dataAction.GetDataParameter(paramName, SqlDbType.Time, value)
                Else
                    ' Only the time of day is sent, as a string. For example, "14:30" gives a
                    ' TimeOfDay of 14:30:00 and is sent as "14:30:00". This includes the
                    ' "00:00:00.000" default set above.
                    Return _dataAction.GetDataParameter(paramName, SqlDbType.Time, CDate(value).TimeOfDay.ToString)
                End If
            Case "NUMERIC", "DECIMAL"
                ' Non-numeric NUMERIC, DECIMAL, FLOAT and REAL values become 0, not DBNull, even
                ' when the column allows nulls.
                If Not IsNumeric(value) Then
                    value = 0
                End If
                Return _dataAction.GetDataParameter(paramName, SqlDbType.Decimal, value)
            Case "FLOAT"
                If Not IsNumeric(value) Then
                    value = 0
                End If
                Return _dataAction.GetDataParameter(paramName, SqlDbType.Float, value)
            Case "REAL"
                If Not IsNumeric(value) Then
                    value = 0
                End If
                Return _dataAction.GetDataParameter(paramName, SqlDbType.Real, value)
            Case "IMAGE"
                Return _dataAction.GetDataParameter(paramName, SqlDbType.Image, value)
            Case "INTEGER"
                If Not IsNumeric(value) Then
                    value = -1
                End If
                Return _dataAction.GetDataParameter(paramName, SqlDbType.Int, CInt(value))
            Case "MONEY"
                ' Unlike the other numeric types, MONEY and SMALLMONEY respect allowDBNull: they
                ' use DBNull when nulls are allowed and 0 only when they are not.
                If IsNumeric(value) Then
                    value = CDec(value)
                ElseIf allowDBNull Then
                    value = DBNull.Value
                Else
                    value = 0
                End If
                Return _dataAction.GetDataParameter(paramName, SqlDbType.Money, value)
            Case "SMALLDATETIME"
                If Not IsDate(value) Then
                    If allowDBNull Then
                        value = DBNull.Value
                    Else
                        value = DateSerial(1900, 1, 1)
                    End If
                End If
                Return _dataAction.GetDataParameter(paramName, SqlDbType.SmallDateTime, value)
            Case "DATE"
                ' The value is checked with IsValidDateString, not IsDate, so date strings
                ' containing a hyphen are treated like missing values here.
                If value Is Nothing OrElse Not IsValidDateString(value.ToString) Then
                    If allowDBNull Then
                        value = DBNull.Value
                    Else
                        value = DateSerial(1900, 1, 1)
                    End If
                End If
                Return _dataAction.GetDataParameter(paramName, SqlDbType.Date, value)
            Case "SMALLINT"
                If Not IsNumeric(value) Then
                    value = -1
                End If
                Return _dataAction.GetDataParameter(paramName, SqlDbType.SmallInt, CShort(value))
            Case "SMALLMONEY"
                If IsNumeric(value) Then
                    value = CDec(value)
                ElseIf allowDBNull Then
                    value = DBNull.Value
                Else
                    value = 0
                End If
                Return _dataAction.GetDataParameter(paramName, SqlDbType.SmallMoney, value)
            Case "VARIANT"
                Return _dataAction.GetDataParameter(paramName, SqlDbType.Variant, value)
            Case "TINYINT"
                If Not IsNumeric(value) Then
                    value = 0
                End If
                ' CByte throws for numeric values outside 0 to 255. Only non-numeric input is
                ' replaced, with 0.
                Return _dataAction.GetDataParameter(paramName, SqlDbType.TinyInt, CByte(value))
            Case "UNIQUEIDENTIFIER"
                ' An empty or missing GUID is sent as DBNull whatever allowDBNull says. Any other
                ' text must parse with System.Guid, or the constructor throws.
                If value Is Nothing OrElse value.ToString() = "" Then
                    Return _dataAction.GetDataParameter(paramName, SqlDbType.UniqueIdentifier, DBNull.Value)
                Else
                    Return _dataAction.GetDataParameter(paramName, SqlDbType.UniqueIdentifier, New System.Guid(value.ToString()))
                End If
            Case "VARBINARY"
                'check for empty string. This would cause problems for binary columns
                'e.g. User.UserImage
                If Not value Is Nothing AndAlso value.GetType.Equals(GetType(String)) Then
                    ' Only strings that are empty or whitespace are turned into ASCII bytes, so an
                    ' empty string becomes a zero-length byte array. Non-blank strings and byte
                    ' arrays pass through unchanged. The VARBINARY(MAX) branch does the same.
                    If CStr(value).Trim().Length = 0 Then
                        Dim enc As ASCIIEncoding = New ASCIIEncoding()
                        value = enc.GetBytes(CStr(value))
                    End If
                End If
                Return _dataAction.GetDataParameter(paramName, SqlDbType.VarBinary, fieldSize, value)
            Case "VARBINARY(MAX)"
                'check for empty string. This would cause problems for binary columns
                'e.g. User.UserImage
                If Not value Is Nothing AndAlso value.GetType.Equals(GetType(String)) Then
                    If CStr(value).Trim().Length = 0 Then
                        Dim enc As ASCIIEncoding = New ASCIIEncoding()
                        value = enc.GetBytes(CStr(value))
                    End If
                End If
                Return _dataAction.GetDataParameter(paramName, SqlDbType.VarBinary, value)
        End Select
        ' This is reached only when no Case matched, and it returns the unassigned parameter,
        ' which is Nothing.
        Return param
    End Function
    ''' <summary>
    ''' Returns the SQL that will be executed to delete a record in the database when
    ''' the entity is configured to allow direct SQL calls at runtime.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overridable Function GenerateDeleteSQL() As String
        ' Delete does not use a separately configured delete statement. It relies on the entity's
        ' single-record delete stored procedure.
        Dim esp As EntityStoredProcedures = _entityInfo.StoredProcedures
        If Len(esp.spDeleteSingle) <> 0 Then
            ' Produces "<base database><procedure> <key parameter>=<RecordID>". For example, with
            ' RecordID 42 the text ends in "=42". Only the key is sent.
            Return _entityInfo.BaseDatabase & esp.spDeleteSingle & " " & PrimaryKey.ParamName & "=" & RecordID.ToString
        Else
            SetLastError(GEConstants.MissingEntityDatabaseObjectMessage(GEConstants.CRUDActions.Delete.ToString, EntityName))
            SetLastUserError("")
            Throw New MitaNexException(LastError)
        End If
    End Function

    ''' <summary>
    ''' Returns the SQL that will be executed to update an existing record in the database when
    ''' the entity is configured to allow direct SQL calls at runtime.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overridable Function GenerateUpdateSQL() As String
        ' Uses the same missing-configuration guard as the create methods, here with the Update
        ' action name.
        If Len(UpdateSQL) = 0 Then
            SetLastError(GEConstants.MissingEntityDatabaseObjectMessage(GEConstants.CRUDActions.Update.ToString, EntityName))
            SetLastUserError("")
            Throw New MitaNexException(LastError)
        End If
        ' GenerateFieldSQL is called with arguments that differ from the create script's call: no
        ' include flag, an empty temp ID, and the final flag set to True.
        Dim fldSQL As String = GenerateFieldSQL(False, "", True)
        ' When there is field text, the key assignment comes first and the field assignments
        ' follow after a comma. For example, RecordID 42 gives "<key parameter>=42, <fields>".
        If Len(fldSQL) <> 0 Then
            Return (_entityInfo.BaseDatabase & UpdateSQL & " " & PrimaryKey.ParamName & "=" & CStr(RecordID) & ", " & fldSQL)
        Else
            ' With no field text there is nothing to update, so a fixed decoded string is returned
            ' in place of an UPDATE statement. Callers must recognise this value.
            Return StringDecoder.Decode("ᒷᒸᓈᒾᒹᒭᒪᒽᒮ")
        End If

    End Function

    ''' <summary>
    ''' Used only by the DATE branch of CreateParameter. A string passes only if IsDate accepts it.
    ''' </summary>
    Private Function IsValidDateString(ByVal dateString As String) As Boolean
        If IsDate(dateString) Then
            ' Any hyphen after the first character rejects the string even when IsDate accepts it.
            ' A leading hyphen at position 0 is not caught by this check.
            If dateString.IndexOf("-") > 0 Then
                Return False
            End If
            Return True

        End If

        Return False
    End Function

#End Region

End Class
