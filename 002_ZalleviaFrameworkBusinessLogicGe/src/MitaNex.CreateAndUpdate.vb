' Saves a MitaNex entity: it creates and updates its database record, writes its serialized data
' to a file, and can queue its changes as a pending-change record instead of saving them directly.
' Create and update first check a license for this entity and action. They then split on
' SubTypeLevel: the top level runs SQL through the data layer, while a nested subtype level only
' stores generated SQL under a value key for the caller to pick up. Unique-key violations become
' user and technical error text and a False result, check-constraint violations are rethrown
' unchanged, and other failures are wrapped together with the SQL that caused them. Pending-change
' saving checks license, edit permission and removed subtype rows, fills a new pending-change
' entity and saves it; any failure is published and, when a GUI is allowed, shown in a message
' box.
Option Strict On

Imports System.IO

Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.Licensing


Partial Public Class MitaNex
    Inherits MitaNexBase


#Region "Generating SQL"

    ' runs SQL to create object
    Protected Overridable Function CreateRecord(ByVal TransactionID As String, ByRef ErrorString As String) As Boolean
        Dim sAction As String
        Dim sMessage As String
        ' The license key is built from EntityID, EntityName and decoded separator and action
        ' text. When the check fails, a localized message is filled with the SQL login, the
        ' localized action name and the display name. That message is put in front of any existing
        ' ErrorString, and the method returns False before any SQL runs. Unlike UpdateRecord, this
        ' path leaves LastError and LastUserError unchanged.
        If Not _licenseManager.IsLicensed(EntityID.ToString() & StringDecoder.Decode("ᓈ") & EntityName & StringDecoder.Decode("ᓈᒬᒻᒮᒪᒽᒮ"), Me) Then
            sMessage = ""
            sAction = ""
            sAction = CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒰᓕᓘᓋᓊᓕᒗᒬᓛᓎᓊᓝᓎ"), StringDecoder.Decode("ᒬᓛᓎᓊᓝᓎ"), UserCredentials)
            sMessage = String.Format(CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒰᓕᓘᓋᓊᓕᒗᒵᓒᓌᓎᓗᓜᓒᓗᓐᒹᓎᓛᓖᓒᓜᓜᓒᓘᓗᓜᒯᓊᓒᓕᓞᓛᓎ"), StringDecoder.Decode("ᒽᓑᓎᒉᒾᓜᓎᓛᒕᒉᓤᒙᓦᒕᒉᓒᓜᒉᓗᓘᓝᒉᓕᓒᓌᓎᓗᓜᓎᓍᒉᓝᓘᒉᓙᓎᓛᓏᓘᓛᓖᒉᓝᓑᓎᒉᓊᓝᓝᓎᓖᓙᓝᓎᓍᒉᓤᒚᓦᒉᓊᓌᓝᓒᓘᓗᒉᓘᓗᒉᓝᓑᓎᒉᓤᒛᓦᒉᒮᓗᓝᓒᓝᓢᒗ"), UserCredentials), UserCredentials.SQLLogin, sAction, EntityDisplayNameWCulture)
            ErrorString = sMessage & StringDecoder.Decode("ᑶᑳ") & ErrorString
            Return False
        End If
        ' A SubTypeLevel above zero means this object is being created as part of an outer entity,
        ' so only SQL text is produced and nothing is executed here.
        If Me.SubTypeLevel > 0 Then
            ' this is the recursive call, so generate the insert SQL only
            Return CreateSubTypeRecord(TransactionID, ErrorString)
        Else
            ' generate SQL to run SP.
            Return CreateTopLevelRecord(TransactionID, ErrorString)
        End If
    End Function

    ''' <summary>
    ''' Runs the create as a stored procedure and reads the new key back from the parameter array.
    ''' GenerateCreateParametrizedSQL fills Params through ByRef, and after execution the
    ''' primary-key parameter holds the value the procedure wrote.
    ''' </summary>
    Protected Overridable Function CreateTopLevelRecord(ByVal TransactionID As String, ByRef ErrorString As String) As Boolean

        Dim Params() As IDataParameter
        Dim sql As String
        Dim idpParam As IDataParameter
        Dim idpPK As IDataParameter

        sql = Me.GenerateCreateParametrizedSQL(Params)

        ' An empty SQL string means generation failed, and it is reported as an exception rather
        ' than a False return.
        If Len(sql) = 0 Then
            Throw New MitaNexSQLException(EntityName, StringDecoder.Decode("ᒬᓛᓎᓊᓝᓎ"))
        Else
            Try

                ' Runs inside the transaction named by TransactionID, so the insert commits or
                ' rolls back together with the caller's other work.
                _dataAction.ExecuteNonQueryParametrized(sql, CommandType.StoredProcedure, Params, TransactionID)


                ' This flag is stored right after the procedure succeeds, before the key is
                ' checked, so it is set even when the method later returns False.
                SetAddValue(StringDecoder.Decode("ᓈᓡᒷᒮᓀᒻᒮᒬᒸᒻᒭ"), StringDecoder.Decode("ᒚ"))

                ' String.Compare with True ignores case, so a parameter named "@ID" matches a key
                ' ParamName of "@id"; the first match wins.
                For Each idpParam In Params
                    If String.Compare(idpParam.ParameterName, Me.PrimaryKey.ParamName, True) = 0 Then
                        idpPK = idpParam
                        Exit For
                    End If
                Next
                ' Only a numeric key is accepted. For example, a value of 42 becomes RecordID 42
                ' and the result is True. A DBNull value fails IsNumeric, so the method returns
                ' False without setting ErrorString.
                If IsNumeric(idpPK.Value) Then
                    Me.SetRecordID(CLng(idpPK.Value))
                    Return True
                Else
                    Return False
                End If

            Catch ex As CheckConstraintViolation
                ' A bare Throw keeps the original stack trace and leaves constraint handling to
                ' the caller.
                Throw

            Catch ex As ZalleviaDataUniqueKeyConstraintViolation
                ' Handle it here - this type of exception is raised when a save operation fails due to an
                ' existing (and duplicate) value.  Notify the user here
                SetLastUserError(GEConstants.CreateFailedUniqueKeyViolationMessage(Me.EntityDisplayName))
                ' LastError gets the raw database message and LastUserError the friendly one;
                ' ErrorString is overwritten here, not appended to.
                Me.SetLastError(ex.Message)
                ErrorString = ex.Message
                Return False
            Catch ex As Exception
                ' The exception is wrapped together with the SQL text, so the failing statement
                ' can be seen in the published error.
                Throw New MitaNexDatabaseOperationException(EntityName, StringDecoder.Decode("ᒬᓛᓎᓊᓝᓎ"), sql, ex)
            End Try
        End If
    End Function

    ''' <summary>
    ''' Generates plain SQL text instead of a parameterized call and only stores it under a decoded
    ''' value key for the outer level to collect. Nothing is executed in this method, and it always
    ''' returns True once SQL exists.
    ''' </summary>
    Protected Overridable Function CreateSubTypeRecord(ByVal TransactionID As String, ByRef ErrorString As String) As Boolean
        Dim sql As String = GenerateCreateSQL()
        If GetValue(StringDecoder.Decode("ᓈᓡᒼᒺᒵ")) Is Nothing Then
        End If
        If Len(sql) = 0 Then
            Throw New MitaNexSQLException(EntityName, StringDecoder.Decode("ᒬᓛᓎᓊᓝᓎ"))
        Else
            Me.SetAddValue(StringDecoder.Decode("ᓈᓡᒼᒺᒵ"), sql)
            If GetValue(StringDecoder.Decode("ᓈᓡᒼᒺᒵ")) Is Nothing Then
            End If
            Return True
        End If
    End Function

    ' runs SQL to update the object
    Protected Overridable Function UpdateRecord(ByVal TransactionID As String, ByRef ErrorString As String) As Boolean
        Dim sAction As String
        Dim sMessage As String
        ' The same license check as CreateRecord, except that a failure also sets LastError to the
        ' message and clears LastUserError, so callers that read those properties see the cause.
        If Not _licenseManager.IsLicensed(EntityID.ToString() & StringDecoder.Decode("ᓈ") & EntityName & StringDecoder.Decode("ᓈᒾᒹᒭᒪᒽᒮ"), Me) Then
            sMessage = ""
            sAction = ""
            sAction = CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒰᓕᓘᓋᓊᓕᒗᒾᓙᓍᓊᓝᓎ"), StringDecoder.Decode("ᒾᓙᓍᓊᓝᓎ"), UserCredentials)
            sMessage = String.Format(CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒰᓕᓘᓋᓊᓕᒗᒵᓒᓌᓎᓗᓜᓒᓗᓐᒹᓎᓛᓖᓒᓜᓜᓒᓘᓗᓜᒯᓊᓒᓕᓞᓛᓎ"), StringDecoder.Decode("ᒽᓑᓎᒉᒾᓜᓎᓛᒕᒉᓤᒙᓦᒕᒉᓒᓜᒉᓗᓘᓝᒉᓕᓒᓌᓎᓗᓜᓎᓍᒉᓝᓘᒉᓙᓎᓛᓏᓘᓛᓖᒉᓝᓑᓎᒉᓊᓝᓝᓎᓖᓙᓝᓎᓍᒉᓤᒚᓦᒉᓊᓌᓝᓒᓘᓗᒉᓘᓗᒉᓝᓑᓎᒉᓤᒛᓦᒉᒮᓗᓝᓒᓝᓢᒗ"), UserCredentials), UserCredentials.SQLLogin, sAction, EntityDisplayNameWCulture)
            ErrorString = sMessage & StringDecoder.Decode("ᑶᑳ") & ErrorString
            SetLastError(sMessage)
            SetLastUserError("")
            Return False
        End If
        Dim sql As String
        Dim bReturn As Boolean
        ' until we do some more testing on our bug fixes, default success to true
        bReturn = True

        Try
            ' generate SQL to update our record.
            sql = GenerateUpdateSQL()
            ' An empty result, or one equal to the decoded marker string, runs nothing, and the
            ' method returns True. This lets an entity with nothing to update still succeed.
            If sql.Length > 0 AndAlso sql <> StringDecoder.Decode("ᒷᒸᓈᒾᒹᒭᒪᒽᒮ") Then
                ' the recursive call only returns a SQL Statement and expects us to write it 
                ' to the sub type key, so we need to check for this case and handle it corretly
                If Me.SubTypeLevel > 0 Then
                    ' A subtype level stores a decoded prefix followed by the SQL under the same
                    ' key that CreateSubTypeRecord uses, so the outer level receives text it can
                    ' run as one batch.
                    Me.SetAddValue(StringDecoder.Decode("ᓈᓡᒼᒺᒵ"), StringDecoder.Decode("ᒮᓁᒮᒬᒉ") & sql)
                Else
                    ' ok just a simple update, so use it
                    _dataAction.ExecuteNonQuery(sql, TransactionID)
                End If
            End If

            ' Reached only when generation and any execution finished without an exception.
            bReturn = True
        Catch ex As CheckConstraintViolation
            Throw

        Catch ex As ZalleviaDataUniqueKeyConstraintViolation
            ' Handle it here - this type of exception is raised when a save operation fails due to an
            ' existing (and duplicate) value.  Notify the user here
            SetLastUserError(GEConstants.UpdateFailedUniqueKeyViolationMessage(Me.EntityDisplayName, Me.RecordID))
            Me.SetLastError(ex.Message)
            ErrorString = ex.Message
            bReturn = False
        Catch ex As Exception
            ' If GenerateUpdateSQL itself threw, sql is still Nothing in this wrapper.
            Throw New MitaNexDatabaseOperationException(EntityName, StringDecoder.Decode("ᒾᓙᓍᓊᓝᓎ"), sql, ex)
        End Try
        Return bReturn
    End Function

    ''' <summary>
    ''' Matches a check-constraint exception against the entity's configured constraints by finding
    ''' each constraint's database name, wrapped in decoded delimiters, inside the exception
    ''' message. The first match supplies the failure message for both error properties and adds
    ''' four detail entries to ex.AdditionalInformation. When the entity has no constraints at all,
    ''' the raw message is used for both.
    ''' </summary>
    Private Sub HandleConstraintViolation(ByVal ex As CheckConstraintViolation)
        Dim mEntityInfo As EntityInfo = _entityInfo
        Dim cons() As EntityConstraint = mEntityInfo.GetEntityConstraints()
        Dim c As EntityConstraint
        If cons Is Nothing Then
            SetLastUserError(ex.Message)
            SetLastError(ex.Message)
            Return
        End If


        ' Both the message and each constraint name are upper-cased, so the match ignores case.
        Dim sMsg As String = ex.Message.ToUpper()
        Dim iIndex As Integer


        For Each c In cons
            ' Two delimiter formats are tried in turn because the database may quote the
            ' constraint name either way; a negative index means it was not found.
            iIndex = sMsg.IndexOf(String.Format(StringDecoder.Decode("ᒋᓤᒙᓦᒋ"), c.NameInDatabase.ToUpper()))
            If iIndex < 0 Then
                iIndex = sMsg.IndexOf(String.Format(StringDecoder.Decode("ᒐᓤᒙᓦᒐ"), c.NameInDatabase.ToUpper()))
            End If

            If iIndex >= 0 Then
                Me.SetLastUserError(c.FailureMessage)
                Me.SetLastError(c.FailureMessage)
                ex.AdditionalInformation.Add(StringDecoder.Decode("ᒬᓘᓗᓜᓝᓛᓊᓒᓗᓝᒷᓊᓖᓎᒲᓗᒭᓊᓝᓊᓋᓊᓜᓎ"), c.NameInDatabase)
                ex.AdditionalInformation.Add(StringDecoder.Decode("ᒬᓘᓗᓜᓝᓛᓊᓒᓗᓝᒷᓊᓖᓎ"), c.Name)
                ex.AdditionalInformation.Add(StringDecoder.Decode("ᒬᓘᓗᓜᓝᓛᓊᓒᓗᓝᒽᓎᓡᓝ"), c.ConstraintText)
                ex.AdditionalInformation.Add(StringDecoder.Decode("ᒯᓊᓒᓕᓞᓛᓎᒶᓎᓜᓜᓊᓐᓎ"), c.FailureMessage)
                ' Only the first matching constraint is used, which also keeps duplicate keys out
                ' of AdditionalInformation.
                Exit For
            End If
        Next
        ' The raw message is used as a fallback only while LastError is empty, so an earlier error
        ' text is kept rather than replaced.
        If LastError.Length = 0 Then
            SetLastError(ex.Message)
        End If

    End Sub
#End Region
#Region "File Operations"

    ' save the current contents of this entity object to disk
    Public Overrides Sub SaveToFile(ByVal FileName As String)
        Dim sData As String
        Dim st As StreamWriter
        ' GetObjectData(False) provides the same serialized text that SaveAsPendingChange stores
        ' in the pending-change record.
        sData = GetObjectData(False)
        Try
            ' Any existing file is deleted first, so the file ends up with exactly this data.
            If File.Exists(FileName) Then File.Delete(FileName)
            st = File.CreateText(FileName)
            st.Write(sData)
        Finally
            ' Closing in the Finally block flushes the data and releases the file handle, even
            ' when Write throws.
            If st IsNot Nothing Then
                st.Close()
            End If
        End Try
    End Sub

#End Region
#Region "Pending Change support"
    ''' <summary>
    ''' Returns True only when the new pending-change entity saves. Every failure, including the
    ''' deliberate throws below, ends in the Catch block, which publishes it and returns False. The
    ''' ScheduledDate default of 1/1/1900 means no date, and only later dates are stored.
    ''' </summary>
    Public Overrides Function SaveAsPendingChange(ByVal PendingChangeTypeID As Long, Optional ByVal ScheduledDate As Date = #1/1/1900#, Optional ByVal ConflictReason As String = "", Optional ByVal ConflictType As PendingChangeUpdateType = MitaNexBase.PendingChangeUpdateType.DoNotUpdate, Optional ByVal SourceServerID As Long = -1) As Boolean
        ' make a copy of the Pending change in the pending change table instead

        Dim sMessage As String = ""
        Dim PendingChange As MitaNex = Nothing
        Dim bAllowEditAndSubtypeCreate As Boolean
        Dim sAction As String
        Dim sLicenseMessage As String
        Dim bIsEditChange As Boolean

        Try

            ' The license check applies only to existing records (RecordID > 0); for new records
            ' it is skipped.
            If Me.RecordID > 0 Then
                If Not _licenseManager.IsLicensed(EntityID.ToString() & StringDecoder.Decode("ᓈ") & EntityName & StringDecoder.Decode("ᓈᒾᒹᒭᒪᒽᒮ"), Me) Then
                    sLicenseMessage = ""
                    sAction = ""
                    sAction = CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒰᓕᓘᓋᓊᓕᒗᒾᓙᓍᓊᓝᓎ"), StringDecoder.Decode("ᒾᓙᓍᓊᓝᓎ"), UserCredentials)
                    sLicenseMessage = String.Format(CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒰᓕᓘᓋᓊᓕᒗᒵᓒᓌᓎᓗᓜᓒᓗᓐᒹᓎᓛᓖᓒᓜᓜᓒᓘᓗᓜᒯᓊᓒᓕᓞᓛᓎ"), StringDecoder.Decode("ᒽᓑᓎᒉᒾᓜᓎᓛᒕᒉᓤᒙᓦᒕᒉᓒᓜᒉᓗᓘᓝᒉᓕᓒᓌᓎᓗᓜᓎᓍᒉᓝᓘᒉᓙᓎᓛᓏᓘᓛᓖᒉᓝᓑᓎᒉᓊᓝᓝᓎᓖᓙᓝᓎᓍᒉᓤᒚᓦᒉᓊᓌᓝᓒᓘᓗᒉᓘᓗᒉᓝᓑᓎᒉᓤᒛᓦᒉᒮᓗᓝᓒᓝᓢᒗ"), UserCredentials), UserCredentials.SQLLogin, sAction, EntityDisplayNameWCulture)
                    Throw New SystemException(sLicenseMessage)
                End If
            End If
            ' Edit permission is required for every pending-change type, not just edits.
            If _entityPermissions.Edit <> EntityPermissionType.Allow Then
                Throw New SystemException(CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒼᓊᓟᓎᒪᓜᒹᓎᓗᓍᓒᓗᓐᒬᓑᓊᓗᓐᓎᒗᒹᓎᓗᓍᓒᓗᓐᒰᒮᒼᓢᓜᓝᓎᓖᒮᓡᓌᓎᓙᓝᓒᓘᓗ"), StringDecoder.Decode("ᒾᓜᓎᓛᒉᓍᓘᓎᓜᒉᓗᓘᓝᒉᓑᓊᓟᓎᒉᓙᓎᓛᓖᓒᓜᓜᓒᓘᓗᓜᒉᓝᓘᒉᓜᓊᓟᓎᒉᓝᓑᓒᓜᒉᓛᓎᓌᓘᓛᓍᒉᓊᓜᒉᓙᓎᓗᓍᓒᓗᓐᒗ"), _userCredentials))
            Else

                ' unless this is an edit, refuse when existing subtype rows have been removed
                bIsEditChange = PendingChangeTypeID = 2

                If Not bIsEditChange Then

                    For Each osubtype As ZalleviaSubTypeBase In Me.SubTypes

                        If osubtype.ExistingRowsRemoved Then
                            Throw New SystemException(CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒼᓊᓟᓎᒪᓜᒹᓎᓗᓍᓒᓗᓐᒬᓑᓊᓗᓐᓎᒗᒼᓢᓜᓝᓎᓖᒮᓡᓌᓎᓙᓝᓒᓘᓗᓜ"), StringDecoder.Decode("ᒽᓑᓒᓜᒉᓛᓎᓌᓘᓛᓍᒉᓌᓊᓗᓗᓘᓝᒉᓋᓎᒉᒼᓊᓟᓎᓍᒉᓊᓜᒉᒹᓎᓗᓍᓒᓗᓐᒉᓋᓎᓌᓊᓞᓜᓎᒉᓝᓑᓎᒉᓛᓎᓌᓘᓛᓍᒉᓒᓗᓌᓕᓞᓍᓎᓜᒉᓜᓞᓋᓝᓢᓙᓎᒉᓛᓘᓠᓜᒉᓠᓑᓒᓌᓑᒉᓑᓊᓟᓎᒉᓋᓎᓎᓗᒉᓍᓎᓕᓎᓝᓎᓍᒗᒉᒽᓑᓒᓜᒉᓒᓜᒉᓗᓘᓝᒉᓜᓞᓙᓙᓘᓛᓝᓎᓍᒉᓋᓢᒉᒼᓊᓟᓎᒉᒪᓜᒉᒹᓎᓗᓍᓒᓗᓐᒗ"), _userCredentials))
                        End If
                    Next
                End If
                ' _saveStage is reset before CheckRecordStatus so the status check starts from the
                ' first stage.
                _saveStage = 0
                ' first, get the written statement
                If CheckRecordStatus(PendingChangeTypeID, sMessage, bAllowEditAndSubtypeCreate, ScheduledDate, ConflictReason, ConflictType, SourceServerID) Then
                    ' we have a string, so create our pending change in the Pending Change table
                    PendingChange = CType(_application.GetEntityObject(StringDecoder.Decode("ᒹᓎᓗᓍᓒᓗᓐᒉᒬᓑᓊᓗᓐᓎᓜ"), -1), MitaNex)
                    ' Fills the pending-change row with the entity and record ids, change type,
                    ' RecordChangeString, serialized data, the current user, and the status id
                    ' read from the database. The requester is set only when CheckRecordStatus
                    ' allowed edit and subtype create.
                    With PendingChange
                        .SetValue(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒲᒭ"), EntityID)
                        .SetValue(StringDecoder.Decode("ᒻᓎᓌᓘᓛᓍᒲᒭ"), RecordID)
                        .SetValue(StringDecoder.Decode("ᒽᓢᓙᓎᒲᒭ"), PendingChangeTypeID)
                        .SetValue(StringDecoder.Decode("ᒬᓑᓊᓗᓐᓎᓜ"), RecordChangeString)
                        .SetValue(StringDecoder.Decode("ᒻᓎᓌᓘᓛᓍᒭᓊᓝᓊ"), GetObjectData(False))
                        .SetValue(StringDecoder.Decode("ᓀᓑᓘᒻᓎᓌᓘᓛᓍᒲᒭ"), _application.UserCredentials.ZalleviaUserID)
                        ' ReadChangeStatusId throws when no valid status row exists, and that
                        ' aborts the whole pending save.
                        .SetValue(StringDecoder.Decode("ᒻᓎᓜᓘᓕᓞᓝᓒᓘᓗᒽᓢᓙᓎᒲᒭ"), ReadChangeStatusId())
                        If bAllowEditAndSubtypeCreate Then
                            .SetValue(StringDecoder.Decode("ᒻᓎᓚᓞᓎᓜᓝᓎᓍᒫᓢᒲᒭ"), _application.UserCredentials.ZalleviaUserID)
                        End If
                        .SetValue(StringDecoder.Decode("ᒬᓘᓗᓏᓕᓒᓌᓝᒻᓎᓊᓜᓘᓗ"), ConflictReason)
                        .SetValue(StringDecoder.Decode("ᒬᓘᓗᓏᓕᓒᓌᓝᒽᓢᓙᓎ"), ConflictType.ToString())
                        .SetValue(StringDecoder.Decode("ᒼᓘᓞᓛᓌᓎᒼᓎᓛᓟᓎᓛᒲᒭ"), SourceServerID)
                        ' Only dates after the 1/1/1900 default are stored, so calling without a
                        ' date leaves the column unset.
                        If ScheduledDate > #1/1/1900# Then
                            .SetValue(StringDecoder.Decode("ᒼᓌᓑᓎᓍᓞᓕᓎᓍᒭᓊᓝᓎ"), ScheduledDate)
                        End If
                        If Me.RecordID > 0 Then
                            ' Dirty fields are queued only for existing records, because a new
                            ' record has no stored values to compare against.
                            Me.QueueDirtyFields(CType(PendingChange, MitaNexBase), Me, False, 0)
                        End If
                        ' save, let the calling function decide if the save worked or not and carry on from there.

                        If .Save(_application.UserCredentials.AllowGUI) Then
                            Return True

                        Else
                            ' A failed save is turned into an exception that carries the
                            ' pending-change entity's user error, so the Catch block reports it
                            ' consistently.
                            Throw New System.SystemException(.LastUserError)
                        End If
                    End With
                Else
                    ' exception in writing, so bail here
                    Throw New SystemException(sMessage)
                End If
            End If
        Catch ex As System.Exception
            ' Every failure is published first, whether or not a GUI is available.
            ExceptionManager.Publish(ex)
            If _application.UserCredentials.AllowGUI Then
                ' this part isn't in SaveChanges because of our architecture's layering. 
                ' There is no reference to the Forms application from inside the components at this time, 
                ' so this part of the code has to go here. 
                ' The user already knows this error occured in SaveChanges, so they know the current save operations failed
                If PendingChange Is Nothing Then
                    ' Before the pending-change entity exists, only the exception message is
                    ' available for both the user and technical text.
                    ZalleviaMessageBox.Show(ex.Message, ex.Message, Me.EntityDisplayNameWCulture)
                Else
                    ' Once the pending-change entity exists, its own trimmed errors describe why
                    ' its save failed, which is more specific than the exception.
                    ZalleviaMessageBox.Show(Trim(PendingChange.LastUserError), Trim(PendingChange.LastError), PendingChange.EntityDisplayNameWCulture)
                End If

            End If
            ' Failures are reported through the return value, not by rethrowing.
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Looks up a change type id with a scalar query against a table in the user's
    ''' EntitiesDatabase. The query passes the Allow cache setting to the data layer.
    ''' </summary>
    Private Function ReadChangeTypeId() As Long
        Dim lTypeID As Long
        Dim sSQL As String = StringDecoder.Decode("ᓜᓎᓕᓎᓌᓝᒉᓒᓍᒉᓏᓛᓘᓖᒉ") & _application.UserCredentials.EntitiesDatabase & StringDecoder.Decode("ᒉᒗᓍᓋᓘᒗᓟᓠᒹᓎᓗᓍᓒᓗᓐᒬᓑᓊᓗᓐᓎᒻᓎᓜᓘᓕᓞᓝᓒᓘᓗᒽᓢᓙᓎᓜᒉᓠᓑᓎᓛᓎᒉᓗᓊᓖᓎᒦᒐᒹᓎᓗᓍᓒᓗᓐᒐ")

        Try
            lTypeID = CLng(_dataAction.ExecuteScalar(sSQL, IZalleviaDataAction.DSLCacheSetting.Allow))
            ' An id below 1 raises a SystemException inside the Try block. That exception, like a
            ' failed CLng on a null result, is caught just below and wrapped with the SQL text.
            If lTypeID < 1 Then ' this shouldnt happen, but in case it does
                Throw New System.SystemException(CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒰᓎᓝᒹᒬᒹᓎᓗᓍᓒᓗᓐᒻᓎᓜᒽᓢᓙᓎᒗᓕᒻᓎᓝᒼᓢᓜᓝᓎᓖᒮᓡᓌᓎᓙᓝᓒᓘᓗᓜ"), StringDecoder.Decode("ᒲᓗᓟᓊᓕᓒᓍᒉᒹᓎᓗᓍᓒᓗᓐᒉᒬᓑᓊᓗᓐᓎᒉᒻᓎᓜᓘᓕᓞᓝᓒᓘᓗᒉᒽᓢᓙᓎᒗ"), _userCredentials))
            End If

            Return lTypeID
        Catch ex As System.Exception
            Throw New MitaNexDatabaseOperationException(StringDecoder.Decode("ᒹᓎᓗᓍᓒᓗᓐᒉᒬᓑᓊᓗᓐᓎᓜ"), CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒰᓎᓝᒹᒬᒹᓎᓗᓍᓒᓗᓐᒻᓎᓜᒽᓢᓙᓎᒗᒹᓎᓗᓍᓒᓗᓐᒬᓑᓊᓗᓐᓎᓜᒼᓢᓜᓝᓎᓖᒮᓡᓌᓎᓙᓝᓒᓘᓗᓜ"), StringDecoder.Decode("ᒯᓊᓒᓕᓎᓍᒉᓝᓘᒉᓛᓎᓝᓛᓒᓎᓟᓎᒉᒐᒹᓎᓗᓍᓒᓗᓐᒐᒉᓛᓎᓜᓘᓕᓞᓝᓒᓘᓗᒉᓝᓢᓙᓎᒉᓏᓛᓘᓖᒉᒐᒹᓎᓗᓍᓒᓗᓐᒉᒬᓑᓊᓗᓐᓎᓜᒉᒻᓎᓜᓘᓕᓞᓝᓒᓘᓗᒉᒽᓢᓙᓎᒗ"), _userCredentials), sSQL, ex)
        End Try


    End Function
    ''' <summary>
    ''' Uses the same pattern as ReadChangeTypeId but for the status id that SaveAsPendingChange
    ''' writes to the new row. An id below 1 or a failed query is wrapped into a
    ''' MitaNexDatabaseOperationException that carries the SQL text.
    ''' </summary>
    Private Function ReadChangeStatusId() As Long
        Dim lStatusID As Long
        Dim sSQL As String = StringDecoder.Decode("ᓜᓎᓕᓎᓌᓝᒉᓒᓍᒉᓏᓛᓘᓖᒉ") & _application.UserCredentials.EntitiesDatabase & StringDecoder.Decode("ᒉᒗᓍᓋᓘᒗᓟᓠᒹᓎᓗᓍᓒᓗᓐᒬᓑᓊᓗᓐᓎᒻᓎᓜᓘᓕᓞᓝᓒᓘᓗᒽᓢᓙᓎᓜᒉᓠᓑᓎᓛᓎᒉᓗᓊᓖᓎᒦᒐᒪᓙᓙᓛᓘᓟᓎᓍᒐ")
        Try
            lStatusID = CLng(_dataAction.ExecuteScalar(sSQL, IZalleviaDataAction.DSLCacheSetting.Allow))
            If lStatusID < 1 Then ' this shouldnt happen, but in case it does
                Throw New System.SystemException(CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒰᓎᓝᒹᒬᒹᓎᓗᓍᓒᓗᓐᒻᓎᓜᒽᓢᓙᓎᒗᓕᒻᓎᓝᒼᓢᓜᓝᓎᓖᒮᓡᓌᓎᓙᓝᓒᓘᓗᓜ"), StringDecoder.Decode("ᒲᓗᓟᓊᓕᓒᓍᒉᒹᓎᓗᓍᓒᓗᓐᒉᒬᓑᓊᓗᓐᓎᒉᒻᓎᓜᓘᓕᓞᓝᓒᓘᓗᒉᒽᓢᓙᓎᒗ"), _userCredentials))
            End If

            Return lStatusID
        Catch ex As System.Exception
            Throw New MitaNexDatabaseOperationException(StringDecoder.Decode("ᒹᓎᓗᓍᓒᓗᓐᒉᒬᓑᓊᓗᓐᓎᓜ"), CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒰᓎᓝᒹᒬᒪᓙᓙᓛᓘᓟᓎᓍᒻᓎᓜᒽᓢᓙᓎᒗᒹᓎᓗᓍᓒᓗᓐᒬᓑᓊᓗᓐᓎᓜᒼᓢᓜᓝᓎᓖᒮᓡᓌᓎᓙᓝᓒᓘᓗᓜ"), StringDecoder.Decode("ᒯᓊᓒᓕᓎᓍᒉᓝᓘᒉᓛᓎᓝᓛᓒᓎᓟᓎᒉᒐᒪᓙᓙᓛᓘᓟᓎᓍᒐᒉᓛᓎᓜᓘᓕᓞᓝᓒᓘᓗᒉᓝᓢᓙᓎᒉᓏᓛᓘᓖᒉᒐᒹᓎᓗᓍᓒᓗᓐᒉᒬᓑᓊᓗᓐᓎᓜᒉᒻᓎᓜᓘᓕᓞᓝᓒᓘᓗᒉᒽᓢᓙᓎᒗ"), _userCredentials), sSQL, ex)
        End Try


    End Function
#End Region


End Class
