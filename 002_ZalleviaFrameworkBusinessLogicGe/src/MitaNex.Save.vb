' Saves a MitaNex record with its linked, embedded, sub-type and extender records, and validates
' it beforehand. Save runs a fixed pipeline: a rollback snapshot, the before-save hook and events,
' license and permission checks, validation, sharing preparation, and conflict and duplicate
' checks. Then, inside one transaction, it writes linked embedded objects, the record, its
' sub-types, embedded and extender objects, and commits or rolls back. Errors travel through the
' ByRef ErrorString and through LastError/LastUserError, and most failures are published rather
' than thrown to the caller. RollbackRecordID undoes the ID from a create that Save marked
' pending, and InnerValidate reports failure as a non-empty LastError.
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices

Partial Public Class MitaNex
    Inherits MitaNexBase
    Implements System.Runtime.Serialization.ISerializable

#Region "Member Variables"
#End Region

    ''' <summary>
    ''' Undoes a pending create: when Save set _isCreatePending before CreateRecord, the record
    ''' returns to ID -1 and new status, so a later Save creates it again. The cascade below runs
    ''' even when this record had no pending create.
    ''' </summary>
    Public Overrides Sub RollbackRecordID()
        If _isCreatePending Then
            SetRecordID(-1)
            Me.IsNewRecord = True
            _isCreatePending = False
            _isCompleted = False
        End If

        ' CR 11362 modification - when we cancel a sub-type, then we should also cancel any extender records
        For Each subType As ZalleviaSubTypeBase In SubTypes
            ' Each record in each sub-type collection is rolled back recursively, so extender
            ' records from the same failed save also lose their IDs.
            For Each ge As MitaNexBase In subType
                ge.RollbackRecordID()
            Next
        Next
    End Sub

#Region "Base Save Implementation"

#Region "Virtual Methods to be Implemented by Derived Classes"

    ''' <summary>
    ''' Implementation method to perform the Save logic....this should not be directly overridden, instead, override OnBeforeSaveRecord, OnSaveRecord and OnAfterSaveRecord
    ''' </summary>
    ''' <param name="AllowGUI">True/False whether to allow GUI to be presented (for Conflicts, errors, etc).  If False, then user prompt by derived class should be suppressed</param>
    ''' <param name="ErrorString">String returned by ErrorString if there are errors during save.</param>
    ''' <remarks></remarks>
    Public Overrides Function Save(ByVal AllowGUI As Boolean, ByRef ErrorString As String, ByVal TransactionID As String) As Boolean
        Dim bRet As Boolean
        Dim bErrorHandled As Boolean
        ' True only while a transaction opened by SetupTransaction is unfinished; every commit or
        ' rollback clears it, and the check after the Try rolls back any transaction a failure
        ' left open.
        Dim bFinishTrans As Boolean = False
        ' Remembers whether the record was new before saving, because RecordID can change once
        ' CreateRecord succeeds; it picks which after-save event fires.
        Dim bRecordCreated As Boolean = False
        ' Filled by PrepareDynamicSharing; when set, it receives the final RecordID and drives
        ' ExecuteFlowdownProcedure.
        Dim objRecordIdHolder As RecordIdHolder = Nothing
        Dim bSaveRecord As Boolean = False
        Dim bValid As Boolean

        _latestRecordVersion = 0

        _latestRecordVersion = GetLatestRecordVersion()

        ' Verify that any passed-in Transaction ID matches the current Transaction ID (if both are not blank)
        If TransactionID IsNot Nothing AndAlso TransactionID <> "" Then
            ' The transaction id is not blank, so a current transaction id that is set must be the same
            If CurrentTransactionID <> "" AndAlso CurrentTransactionID <> TransactionID Then
                ' Thrown before the Try, so a mismatch reaches the caller directly, without
                ' setting LastError, publishing or showing a message. Example: current ID A with
                ' passed ID B throws; an empty current ID with passed ID B passes.
                Throw New MitaNexTransactionMismatchException(CurrentTransactionID, _
                 TransactionID)
            End If
        End If
        Try
            ' Only the top-level record keeps a rollback snapshot, since sub-types are saved
            ' through their parent. It is taken once per transaction, when the object is already
            ' in one or the passed ID is active on _dataAction; a stale snapshot is cleared when
            ' no transaction applies.
            If Me.SubTypeLevel = 0 Then
                If CurrentTransactionID <> "" OrElse _
                (TransactionID IsNot Nothing AndAlso TransactionID.Length > 0 AndAlso _dataAction.InTransaction(TransactionID)) Then
                    ' save data state for potential rollback
                    If ObjectDataForTransactionRollback.Length = 0 Then
                        ObjectDataForTransactionRollback = GetObjectData(False)
                    End If
                ElseIf ObjectDataForTransactionRollback.Length > 0 Then
                    ObjectDataForTransactionRollback = ""
                End If
            End If
            ' When OnBeforeSaveRecord returns False, control goes to the final Else branch, which
            ' returns False with a default message if the hook left ErrorString empty.
            If OnBeforeSaveRecord(AllowGUI, ErrorString, TransactionID) = True Then
                ' fire "before save" Event
                If Me.FireEvent(StringDecoder.Decode("ᒫᓎᓏᓘᓛᓎᒼᓊᓟᓎ")) = False Then
                    ErrorString = Me.LastUserError
                    ' Event failures throw into the Catch, which publishes them and shows
                    ' LastError when AllowGUI is set; no transaction is open at this point.
                    Throw New MitaNexEventFailureException(Me.EntityName, StringDecoder.Decode("ᒫᓎᓏᓘᓛᓎᒼᓊᓟᓎ"), StringDecoder.Decode("ᒾᓗᓜᓙᓎᓌᓒᓏᓒᓎᓍ"), Me.LastError)
                End If
                ' ID -1 marks a new record; any other value, including 0, fires the update event
                ' here.
                If Me.RecordID = -1 Then
                    ' fire "before create" event
                    If Me.FireEvent(StringDecoder.Decode("ᒫᓎᓏᓘᓛᓎᒻᓎᓌᓘᓛᓍᒬᓛᓎᓊᓝᓎᓍ")) = False Then
                        ErrorString = Me.LastUserError
                        Throw New MitaNexEventFailureException(Me.EntityName, StringDecoder.Decode("ᒫᓎᓏᓘᓛᓎᒻᓎᓌᓘᓛᓍᒬᓛᓎᓊᓝᓎᓍ"), StringDecoder.Decode("ᒾᓗᓜᓙᓎᓌᓒᓏᓒᓎᓍ"), Me.LastError)
                    End If
                    bRecordCreated = True
                Else
                    ' fire "before update" event
                    If Me.FireEvent(StringDecoder.Decode("ᒫᓎᓏᓘᓛᓎᒻᓎᓌᓘᓛᓍᒾᓙᓍᓊᓝᓎᓍ")) = False Then
                        ErrorString = Me.LastUserError
                        Throw New MitaNexEventFailureException(Me.EntityName, StringDecoder.Decode("ᒫᓎᓏᓘᓛᓎᒻᓎᓌᓘᓛᓍᒾᓙᓍᓊᓝᓎᓍ"), StringDecoder.Decode("ᒾᓗᓜᓙᓎᓌᓒᓏᓒᓎᓍ"), Me.LastError)
                    End If
                End If

                bRet = True
                ' Dirty state is sampled before the field reset below, so the save decision rests
                ' on the state before that reset. A clean record skips everything below, and Save
                ' returns True without opening a transaction or firing after-save events.
                Dim bDirty As Boolean = Me.IsDirty

                If Fields.IndexOf(StringDecoder.Decode("ᓈᓡᒼᒺᒵ")) >= 0 Then
                    SetValue(StringDecoder.Decode("ᓈᓡᒼᒺᒵ"), "")
                End If

                If bDirty Then
                    ' For a sub-type in edit mode the sub-type transaction message is put in front
                    ' of ErrorString; if ErrorString is still non-empty after a validated attempt,
                    ' the block further down turns it into LastError.
                    If Me.SubTypeLevel > 0 AndAlso Me.InEditMode Then
                        ErrorString = GEConstants.GESaveSubTypeTransactionErrorMessage(Me.EntityDisplayName) & StringDecoder.Decode("ᑶᑳ") & ErrorString
                    End If

                    ' License checks use a key built from the entity ID, the name and an action
                    ' suffix; the create check applies only to ID -1 and the update check only to
                    ' IDs above 0.
                    If Me.RecordID = -1 Then
                        If Not _licenseManager.IsLicensed(Me.EntityID.ToString + StringDecoder.Decode("ᓈ") + Me.EntityName + StringDecoder.Decode("ᓈᒬᒻᒮᒪᒽᒮ"), Me) Then

                            Dim msg As String = ""
                            Dim cultureName As String = ""

                            cultureName = CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒰᓕᓘᓋᓊᓕᒗᒬᓛᓎᓊᓝᓎ"), StringDecoder.Decode("ᒬᓛᓎᓊᓝᓎ"), UserCredentials)

                            ' A localized format string filled with the SQL login, the localized
                            ' action name and the entity display name.
                            msg = String.Format(CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒰᓕᓘᓋᓊᓕᒗᒵᓒᓌᓎᓗᓜᓒᓗᓐᒹᓎᓛᓖᓒᓜᓜᓒᓘᓗᓜᒯᓊᓒᓕᓞᓛᓎ"), StringDecoder.Decode("ᒽᓑᓎᒉᒾᓜᓎᓛᒕᒉᓤᒙᓦᒕᒉᓒᓜᒉᓗᓘᓝᒉᓕᓒᓌᓎᓗᓜᓎᓍᒉᓝᓘᒉᓙᓎᓛᓏᓘᓛᓖᒉᓝᓑᓎᒉᓊᓝᓝᓎᓖᓙᓝᓎᓍᒉᓤᒚᓦᒉᓊᓌᓝᓒᓘᓗᒉᓘᓗᒉᓝᓑᓎᒉᓤᒛᓦᒉᒮᓗᓝᓒᓝᓢᒗ"), UserCredentials), Me.UserCredentials.SQLLogin, cultureName, Me.EntityDisplayNameWCulture)

                            ErrorString = msg + StringDecoder.Decode("ᑶᑳ") + ErrorString
                            Me.SetLastError(msg)
                            Me.SetLastUserError("")
                            Throw New ZalleviaEntityPermissionDeniedException(Me.EntityName, CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒼᓊᓟᓎᒗᒹᓎᓛᓖᓒᓜᓜᓒᓘᓗᓍᓎᓗᓒᓎᓍᒮᓡᓌᓎᓙᓝᓒᓘᓗ"), StringDecoder.Decode("ᒬᓛᓎᓊᓝᓎ"), _userCredentials))
                        End If
                    End If

                    ' A record with ID 0 passes neither this check nor the edit check below; the
                    ' create branch later tests Create permission again for it.
                    If (Me.RecordID = -1 AndAlso _entityPermissions.Create <> EntityPermissionType.Allow) Then

                        'check if user has permissions to save entity

                        ErrorString = GEConstants.PermissionDeniedRecordMessage(CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒼᓊᓟᓎᒗᒹᓎᓛᓖᓒᓜᓜᓒᓘᓗᓍᓎᓗᓒᓎᓍᒻᓎᓌᓘᓛᓍᒮᓡᓌᓎᓙᓝᓒᓘᓗ"), StringDecoder.Decode("ᒬᓛᓎᓊᓝᓎ"), _userCredentials), Me.EntityName) + StringDecoder.Decode("ᑶᑳ") + ErrorString
                        MyBase.SetLastError(GEConstants.PermissionDeniedRecordMessage(StringDecoder.Decode("ᒬᓛᓎᓊᓝᓎ"), Me.EntityName))
                        MyBase.SetLastUserError("")
                        Throw New ZalleviaEntityPermissionDeniedException(Me.EntityName, CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒼᓊᓟᓎᒗᒹᓎᓛᓖᓒᓜᓜᓒᓘᓗᓍᓎᓗᓒᓎᓍᒮᓡᓌᓎᓙᓝᓒᓘᓗ"), StringDecoder.Decode("ᒬᓛᓎᓊᓝᓎ"), _userCredentials))


                    End If

                    If Me.RecordID > 0 Then
                        If Not _licenseManager.IsLicensed(Me.EntityID.ToString + StringDecoder.Decode("ᓈ") + Me.EntityName + StringDecoder.Decode("ᓈᒾᒹᒭᒪᒽᒮ"), Me) Then
                            Dim msg As String = ""
                            Dim cultureName As String = ""

                            cultureName = CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒰᓕᓘᓋᓊᓕᒗᒾᓙᓍᓊᓝᓎ"), StringDecoder.Decode("ᒾᓙᓍᓊᓝᓎ"), UserCredentials)

                            msg = String.Format(CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒰᓕᓘᓋᓊᓕᒗᒵᓒᓌᓎᓗᓜᓒᓗᓐᒹᓎᓛᓖᓒᓜᓜᓒᓘᓗᓜᒯᓊᓒᓕᓞᓛᓎ"), StringDecoder.Decode("ᒽᓑᓎᒉᒾᓜᓎᓛᒕᒉᓤᒙᓦᒕᒉᓒᓜᒉᓗᓘᓝᒉᓕᓒᓌᓎᓗᓜᓎᓍᒉᓝᓘᒉᓙᓎᓛᓏᓘᓛᓖᒉᓝᓑᓎᒉᓊᓝᓝᓎᓖᓙᓝᓎᓍᒉᓤᒚᓦᒉᓊᓌᓝᓒᓘᓗᒉᓘᓗᒉᓝᓑᓎᒉᓤᒛᓦᒉᒮᓗᓝᓒᓝᓢᒗ"), UserCredentials), Me.UserCredentials.SQLLogin, cultureName, Me.EntityDisplayNameWCulture)

                            ErrorString = msg + StringDecoder.Decode("ᑶᑳ") + ErrorString
                            Me.SetLastError(msg)
                            Me.SetLastUserError("")
                            Throw New ZalleviaEntityPermissionDeniedException(Me.EntityName, CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒼᓊᓟᓎᒗᒹᓎᓛᓖᓒᓜᓜᓒᓘᓗᓍᓎᓗᓒᓎᓍᒮᓡᓌᓎᓙᓝᓒᓘᓗ"), StringDecoder.Decode("ᒮᓍᓒᓝ"), _userCredentials))
                        End If
                    End If

                    If (Me.RecordID > 0) AndAlso _entityPermissions.Edit <> EntityPermissionType.Allow Then

                        ErrorString = GEConstants.PermissionDeniedRecordMessage(CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒼᓊᓟᓎᒗᒹᓎᓛᓖᓒᓜᓜᓒᓘᓗᓍᓎᓗᓒᓎᓍᒻᓎᓌᓘᓛᓍᒮᓡᓌᓎᓙᓝᓒᓘᓗ"), StringDecoder.Decode("ᒮᓍᓒᓝ"), _userCredentials), Me.EntityName) + StringDecoder.Decode("ᑶᑳ") + ErrorString
                        MyBase.SetLastError(GEConstants.PermissionDeniedRecordMessage(StringDecoder.Decode("ᒮᓍᓒᓝ"), Me.EntityName))
                        MyBase.SetLastUserError("")

                        Throw New ZalleviaEntityPermissionDeniedException(Me.EntityName, CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒼᓊᓟᓎᒗᒮᓍᓒᓝᒹᓎᓛᓖᓒᓜᓜᓒᓘᓗᓍᓎᓗᓒᓎᓍᒮᓡᓌᓎᓙᓝᓒᓘᓗ"), StringDecoder.Decode("ᒮᓍᓒᓝ"), _userCredentials))


                    End If

                    ' Sub-types are not validated on their own here; InnerValidate on the parent
                    ' validates them through ValidateSubTypes.
                    If Me.SubTypeLevel > 0 Then
                        bValid = True
                    Else
                        bValid = Me.Validate(ErrorString)
                    End If

                    If bValid Then

                        ' if the record is dirty, and we can validate, then try to save
                        ' The transaction is set up only after validation, so that a failed validation
                        ' does not leave a transaction open.
                        If Not PrepareDynamicSharing(objRecordIdHolder) Then
                            ' Returning here needs no cleanup because no transaction has been
                            ' opened yet; nothing is published and no message is shown.
                            Return False
                        End If

                        ' Transaction setup waits until the conflict and duplicate checks pass, so
                        ' neither failure leaves a transaction to finish.
                        If ResolveVersionConflict(ErrorString, AllowGUI) Then
                            If CheckForDuplicates(AllowGUI) = True Then

                                ' transaction setup after check for duplicates
                                TransactionID = Me.SetupTransaction(False, TransactionID)
                                ' SetupTransaction may return a new ID, which replaces
                                ' TransactionID for all later calls; from here on a failure must
                                ' end with FinishTransaction(False).
                                bFinishTrans = True

                                If VerifyObject(AllowGUI) Then
                                    SetAddValue(StringDecoder.Decode("ᓈᓡᒷᒮᓀᒻᒮᒬᒸᒻᒭ"), "")
                                    ' Linked embedded objects are written before the record,
                                    ' inside the same transaction; if that fails, bRet becomes
                                    ' False and the record is not written.
                                    If Me.SaveLinkedEmbeddedObjects(False, ErrorString, TransactionID) = True Then
                                        ' if this is a brand new record, then create it
                                        bSaveRecord = True
                                        ' IDs of 0 or below take the create path, so 0 counts as
                                        ' new here even though the earlier checks treated only -1
                                        ' as new.
                                        If (Me.RecordID <= 0) Then
                                            ' Check permission to create entity before processing
                                            If _entityPermissions.Create = EntityPermissionType.Allow Then
                                                ' Set before CreateRecord so that RollbackRecordID
                                                ' can undo any ID assigned if the transaction is
                                                ' later rolled back.
                                                _isCreatePending = True
                                                bRet = Me.CreateRecord(TransactionID, ErrorString)
                                            Else
                                                ' throw exception for permission denied error
                                                MyBase.SetLastError(GEConstants.PermissionDeniedRecordMessage(StringDecoder.Decode("ᒬᓛᓎᓊᓝᓎ"), Me.EntityName))
                                                MyBase.SetLastUserError("")
                                                ' Thrown after SetupTransaction while bFinishTrans
                                                ' is still True, so the check after the Try rolls
                                                ' the transaction back.
                                                Throw New ZalleviaEntityPermissionDeniedException(Me.EntityName, CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒼᓊᓟᓎᒗᒻᓎᓌᓘᓛᓍᒲᒭᒹᓎᓛᓖᓒᓜᓜᓒᓘᓗᒭᓎᓗᓒᓎᓍ"), StringDecoder.Decode("ᒬᓛᓎᓊᓝᓎ"), _userCredentials))
                                            End If
                                        Else
                                            ' Check permission to update entity before processing
                                            If _entityPermissions.Edit = EntityPermissionType.Allow Then
                                                bRet = Me.UpdateRecord(TransactionID, ErrorString)
                                            Else
                                                ' throw exception for permission denied error
                                                MyBase.SetLastError(GEConstants.PermissionDeniedRecordMessage(StringDecoder.Decode("ᒮᓍᓒᓝ"), Me.EntityName))
                                                MyBase.SetLastUserError("")
                                                Throw New ZalleviaEntityPermissionDeniedException(Me.EntityName, CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒼᓊᓟᓎᒗᒮᓍᓒᓝᒹᓎᓛᓖᓒᓜᓜᓒᓘᓗ"), StringDecoder.Decode("ᒮᓍᓒᓝ"), _userCredentials))
                                            End If
                                        End If
                                    Else
                                        bRet = False
                                    End If
                                    ' Sub-types are saved after the record, inside the same
                                    ' transaction, and only when the record write succeeded.
                                    If bRet Then
                                        ' save the subtypes here
                                        bRet = Me.SubTypes.Save(ErrorString, TransactionID)
                                    End If
                                    ' if the record was successfully saved, now see if we should save any embedded objects 
                                    If bRet Then
                                        ' AndAlso means extender objects are saved only when the
                                        ' embedded objects waiting for this record's ID were
                                        ' updated successfully.
                                        If Me.UpdateEmbeddedObjectsNeedingRecordID(TransactionID) AndAlso Me.SaveExtenderObjects(AllowGUI, _
                                         ErrorString, TransactionID) Then
                                            bRet = True
                                        Else
                                            bRet = False
                                        End If
                                    End If
                                    ' The flowdown procedure runs whether or not the steps above
                                    ' succeeded, with whatever RecordID the record has at this
                                    ' point.
                                    If Not objRecordIdHolder Is Nothing Then
                                        objRecordIdHolder.RecordId = Me.RecordID
                                        ExecuteFlowdownProcedure(objRecordIdHolder)
                                    End If
                                    If bRet = True Then
                                        ' The before-commit event gets a last veto. On success the
                                        ' commit result becomes the return value; on failure the
                                        ' transaction is rolled back and the exception reaches the
                                        ' Catch with bFinishTrans already cleared, so no second
                                        ' rollback happens.
                                        If Me.FireEvent(StringDecoder.Decode("ᒫᓎᓏᓘᓛᓎᒬᓘᓖᓖᓒᓝᒽᓛᓊᓗᓜᓊᓌᓝᓒᓘᓗ")) = True Then
                                            bRet = Me.FinishTransaction(True, TransactionID, False, True)
                                            bFinishTrans = False
                                        Else
                                            Dim sEvent As String = Me.LastError
                                            ErrorString = Me.LastUserError
                                            bRet = False
                                            Me.FinishTransaction(False, TransactionID, False, True)
                                            bFinishTrans = False
                                            Throw New MitaNexEventFailureException(Me.EntityName, StringDecoder.Decode("ᒫᓎᓏᓘᓛᓎᒬᓘᓖᓖᓒᓝᒽᓛᓊᓗᓜᓊᓌᓝᓒᓘᓗ"), StringDecoder.Decode("ᒾᓗᓜᓙᓎᓌᓒᓏᓒᓎᓍ"), sEvent)
                                        End If
                                    Else
                                        ' failure on save (new or update) of this ge object or one of the sub-objects
                                        Me.FinishTransaction(False, TransactionID, False, True)
                                        bFinishTrans = False
                                    End If
                                    ' After-create or after-update events fire only when the
                                    ' commit returned True, chosen by bRecordCreated rather than
                                    ' the current RecordID.
                                    If bRet Then
                                        If bRecordCreated Then
                                            Me.FireEvent(StringDecoder.Decode("ᒪᓏᓝᓎᓛᒻᓎᓌᓘᓛᓍᒬᓛᓎᓊᓝᓎᓍ"))
                                        Else
                                            Me.FireEvent(StringDecoder.Decode("ᒪᓏᓝᓎᓛᒻᓎᓌᓘᓛᓍᒾᓙᓍᓊᓝᓎᓍ"))
                                        End If
                                    End If
                                Else
                                    ' When VerifyObject fails, the transaction is rolled back and
                                    ' no LastError is set here.
                                    bRet = False
                                    Me.FinishTransaction(False, TransactionID, False, True)
                                    bFinishTrans = False
                                End If
                            Else
                                ' we found duplicate records that fail duplicate checking for this entity
                                bRet = False
                                ' Throwing and catching in place publishes the exception and
                                ' records its message without leaving Save; bErrorHandled then
                                ' keeps the message box below from showing it.
                                Try
                                    Throw New MitaNexDuplicateCheckFailureException(Me.EntityName, _duplicateIds)
                                Catch e As Exception
                                    ExceptionManager.Publish(e)
                                    Me.SetLastError(e.Message)
                                    Me.SetLastUserError("")
                                End Try
                                bErrorHandled = True
                            End If
                        Else
                            Try
                                Throw New MitaNexConflictException(Me.EntityName, ErrorString)
                            Catch e As Exception
                                ExceptionManager.Publish(e)
                            End Try
                            ' sets to empty string so we don't throw another exception
                            ErrorString = ""
                            bRet = False
                        End If
                    Else
                        ' A validation failure is published the same way; because bValid is False,
                        ' the later ErrorString block does not replace LastError with the raw
                        ' ErrorString.
                        Try
                            Throw New MitaNexValidationException(Me.EntityName, ErrorString)
                        Catch e As Exception
                            ExceptionManager.Publish(e)
                            Me.SetLastError(e.Message)
                            Me.SetLastUserError("")
                        End Try
                        bRet = False
                    End If

                    ' Len returns an Integer that VB converts to Boolean, so any non-empty
                    ' ErrorString counts. This runs whether bRet is True or False, but only when
                    ' validation passed.
                    If Len(ErrorString) Then
                        If bValid Then
                            Try
                                Throw New MitaNexException(ErrorString)
                            Catch e As Exception
                                ExceptionManager.Publish(e)
                            End Try
                            Me.SetLastError(ErrorString)
                            Me.SetLastUserError("")
                        End If
                    End If

                    If bRet = False Then
                        ' check for the user error message, if one exists, and display it
                        If AllowGUI AndAlso Len(LastError) AndAlso bErrorHandled = False Then
                            ' Shown only with AllowGUI, a non-empty LastError and no earlier
                            ' handling, pairing the user message with the technical one.
                            ZalleviaMessageBox.Show(Trim(LastUserError), _
                              Trim(LastError), EntityDisplayNameWCulture)
                        End If
                    Else
                        ' save succeeded....fire "after save" Event
                        Me.OnAfterSaveRecord(AllowGUI, TransactionID)
                        ' OnAfterSaveRecord runs before the after-save event, and both run only
                        ' after a dirty record saved successfully.
                        Me.FireEvent(StringDecoder.Decode("ᒪᓏᓝᓎᓛᒼᓊᓟᓎ"))
                    End If
                End If

            Else            ' Before Save rejected

                ' A localized default is used only when the hook left no message, so a message
                ' from OnBeforeSaveRecord is kept.
                If ErrorString Is Nothing OrElse ErrorString.Length = 0 Then
                    ErrorString = CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒼᓊᓟᓎᒗᒿᓎᓛᓒᓏᓢᒸᓋᓓᓎᓌᓝᒮᓛᓛᓘᓛ"), StringDecoder.Decode("ᒸᓙᓎᓛᓊᓝᓒᓘᓗᒉᓌᓊᓗᓌᓎᓕᓕᓎᓍᒉᓋᓢᒉᓞᓜᓎᓛᒗ"), _userCredentials)
                End If
                Me.SetLastError(ErrorString)
                Me.SetLastUserError("")
                Return False

            End If
        Catch ex As Exception
            ' A constraint violation may arise inside the open transaction, so that transaction is
            ' rolled back and bFinishTrans cleared before HandleConstraintViolation runs.
            If TypeOf ex Is CheckConstraintViolation Then
                FinishTransaction(False, TransactionID, False, True)
                bFinishTrans = False
                HandleConstraintViolation(CType(ex, CheckConstraintViolation))
            ElseIf ex.Message <> LastUserError OrElse LastError.Length <= 0 Then
                ' LastError takes the exception message unless that message only repeats
                ' LastUserError while LastError already holds text, which keeps the error already
                ' recorded.
                SetLastError(ex.Message)
            End If
            ExceptionManager.Publish(ex)
            bRet = False
            If AllowGUI AndAlso Len(LastError) AndAlso bErrorHandled = False Then
                ZalleviaMessageBox.Show(Trim(LastUserError), _
                  Trim(LastError), EntityDisplayNameWCulture)
            End If
        End Try

        ' Catches any failure that left the transaction open, such as a permission exception
        ' thrown after SetupTransaction, and rolls it back once.
        If bRet = False AndAlso bFinishTrans = True Then
            Me.FinishTransaction(False, TransactionID, False, True)
            bFinishTrans = False
        End If

        Return bRet
    End Function

#End Region

#End Region

    ''' <summary>
    ''' Passes only when LastError ends empty. Text the caller passes in ErrorString is copied into
    ''' LastError, so it counts as an error unless the before-validate event changes it.
    ''' </summary>
    Protected Overrides Function InnerValidate(ByRef ErrorString As String) As Boolean
        ' AndAlso binds tighter than OrElse, so this reads: this record has a non-empty value in
        ' the field read here, or a parent exists and the parent has one.
        If Not GetValue(StringDecoder.Decode("ᓈᓡᒲᓗᒶᓎᓛᓐᓎ")) Is Nothing AndAlso GetValue(StringDecoder.Decode("ᓈᓡᒲᓗᒶᓎᓛᓐᓎ")).ToString.Length > 0 _
         OrElse Not ParentGE Is Nothing AndAlso Not ParentGE.GetValue(StringDecoder.Decode("ᓈᓡᒲᓗᒶᓎᓛᓐᓎ")) Is Nothing AndAlso ParentGE.GetValue(StringDecoder.Decode("ᓈᓡᒲᓗᒶᓎᓛᓐᓎ")).ToString.Length > 0 Then

            ' Starts from a default parent entity name, replaced by this entity's attribute if
            ' that is set, otherwise by the same attribute on the shared entity entry.
            Dim ParentEntityName As String = StringDecoder.Decode("ᒪᓕᓠᓊᓢᓜ")
            If Not Me.Application.GetEntityAttribute(EntityName, StringDecoder.Decode("ᒿᓊᓕᓒᓍᓊᓝᓎᒶᓎᓛᓐᓎ")) Is Nothing AndAlso Me.Application.GetEntityAttribute(EntityName, StringDecoder.Decode("ᒿᓊᓕᓒᓍᓊᓝᓎᒶᓎᓛᓐᓎ")).Length > 0 Then
                ParentEntityName = Me.Application.GetEntityAttribute(EntityName, StringDecoder.Decode("ᒿᓊᓕᓒᓍᓊᓝᓎᒶᓎᓛᓐᓎ"))

            ElseIf Not Me.Application.GetEntityAttribute(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓒᓎᓜ"), StringDecoder.Decode("ᒿᓊᓕᓒᓍᓊᓝᓎᒶᓎᓛᓐᓎ")) Is Nothing AndAlso Me.Application.GetEntityAttribute(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓒᓎᓜ"), StringDecoder.Decode("ᒿᓊᓕᓒᓍᓊᓝᓎᒶᓎᓛᓐᓎ")).Length > 0 Then
                ParentEntityName = Me.Application.GetEntityAttribute(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓒᓎᓜ"), StringDecoder.Decode("ᒿᓊᓕᓒᓍᓊᓝᓎᒶᓎᓛᓐᓎ"))
            End If

            ' Compared trimmed and upper-cased. VB Select Case does not fall through: a match on
            ' the first Case does nothing and validation continues, while only the second Case
            ' returns True and skips every check below.
            Dim option_Nn As String = ParentEntityName.ToString.Trim.ToUpper
            Select Case option_Nn
                Case StringDecoder.Decode("ᒪᒵᓀᒪᓂᒼ")
                Case StringDecoder.Decode("ᒷᒮᒿᒮᒻ")
                    Return True
            End Select
        End If


        ' Normalised to empty so the Length check in the rejection branch works.
        If ErrorString Is Nothing Then
            ErrorString = ""
        End If


        ' allow for before validate fire failing
        If OnBeforeValidateRecord(ErrorString) Then
            ' Seeds LastError with the incoming text; the before-validate event below may change
            ' ErrorString, and LastError and LastUserError are then reset from it.
            SetLastError(ErrorString)
            '  Check all the fields for validity at the data entry level
            Dim fld As ZalleviaDataFieldBase
            Dim bValidationFired As Boolean = FireValidationEvent(StringDecoder.Decode("ᒫᓎᓏᓘᓛᓎᒿᓊᓕᓒᓍᓊᓝᓎ"), ErrorString)
            SetLastError(ErrorString)
            SetLastUserError(LastError)

            ' When the before-validate event reports False, field checks, sub-type validation and
            ' after-validate hooks are skipped, and the result depends only on the text left in
            ' ErrorString.
            If bValidationFired Then
                'Performs Individual field validation.
                For Each fld In Fields

                    ' Each failing field with a message adds one line. Example: LastError Bad A
                    ' plus field error Bad B gives Bad A, a newline, the prefix and Bad B. If
                    ' LastError already ends with a newline, none is added; an empty but non-null
                    ' LastError takes the last branch and starts with a newline.
                    If Not fld.Validate AndAlso Not fld.GetLastError Is Nothing Then
                        If LastError Is Nothing Then
                            ' handles null error message in LastError
                            SetLastError(StringDecoder.Decode("ᒉᒉ") & fld.GetLastError)
                        ElseIf LastError.EndsWith(Environment.NewLine) Then
                            ' handles newline in LastError msg
                            SetLastError(LastError & StringDecoder.Decode("ᒉᒉ") & fld.GetLastError)

                        Else
                            SetLastError(LastError & Environment.NewLine & StringDecoder.Decode("ᒉᒉ") & fld.GetLastError)
                        End If
                    End If
                Next

                ' ErrorString is taken from LastError so that sub-type validation and the
                ' after-validate steps start from the field errors.
                ErrorString = LastError


                ' sub types are validated before the post validate event fires
                MyBase.ValidateSubTypes(ErrorString)

                SetLastError(ErrorString)
                SetLastUserError(LastError)

                ' OnAfterValidateRecord and the after-validate event both work on ErrorString,
                ' which then becomes both LastError and LastUserError.
                OnAfterValidateRecord(ErrorString)

                FireValidationEvent(StringDecoder.Decode("ᒪᓏᓝᓎᓛᒿᓊᓕᓒᓍᓊᓝᓎ"), ErrorString)

                SetLastError(ErrorString)
                SetLastUserError(ErrorString)
            End If
        Else
            ' Rejection by OnBeforeValidateRecord gets a localized default message only when the
            ' hook left none, so the failure is still reported.
            If ErrorString Is Nothing OrElse ErrorString.Length = 0 Then
                ErrorString = CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒪᓙᓝᓒᓏᓢᒭᓊᓝᓊᒯᓒᓎᓕᓍᒗᒲᓗᓗᓎᓛᒿᓊᓕᓒᓍᓊᓝᓎᒗᒿᓊᓕᓒᓍᓊᓝᓎᒸᓙᓎᓛᓊᓝᓒᓘᓗ"), StringDecoder.Decode("ᒿᓊᓕᓒᓍᓊᓝᓎᒉᓘᓙᓎᓛᓊᓝᓒᓘᓗᒉᓌᓊᓗᓌᓎᓕᓕᓎᓍᒉᓋᓢᒉᓞᓜᓎᓛᒗ"), _userCredentials)
            End If
            SetLastError(ErrorString)

        End If
        ' True only when no step left text in LastError.
        Return (LastError = "")
    End Function

End Class
