' Runs the transaction lifecycle of a MitaNex object: opening a transaction, committing or rolling
' it back, and clearing transaction state afterwards. SetupTransaction and FinishTransaction each
' branch on SubTypeLevel. A top-level object (level 0) owns the database transaction through
' _dataAction, while nested sub-type objects only snapshot their fields and store their batched
' SQL in a field value. On a top-level commit with SaveSubTypes, the batched sub-type SQL runs
' inside the same transaction, and the rows it returns go to DistributeNewSubTypeRecordInfo to
' give new sub-type records their IDs and sequences. FinishTransaction's Finally block calls
' FinalizeTransaction once the count is zero and the transaction is no longer open, which resets
' state recursively across embedded, extender and sub-type objects.
Option Strict On
Option Explicit On

Imports System.Data.SqlClient
Imports System.Runtime.Serialization

Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.Metadata
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.BusinessLogic.AttributeManagement
Imports Zallevia.Framework.EventFire
Imports System.Text
Imports Zallevia.Framework.Utility
Imports System.Text.RegularExpressions
Imports Zallevia.Framework.ExceptionManagement

Partial Public Class MitaNex
    Inherits MitaNexBase
    Implements ISerializable

#Region "Transaction Methods"



    ''' <summary>
    ''' Finalizes the transaction on the object
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub FinalizeTransaction()
        ' Clears the create-pending and completed flags and the transaction ID; only the top-level
        ' object (SubTypeLevel 0) drops its rollback snapshot, so nested objects leave that value
        ' as it is.
        _isCreatePending = False
        _isCompleted = False
        SetCurrentTransactionID(String.Empty)
        If SubTypeLevel = 0 Then Me.ObjectDataForTransactionRollback = String.Empty
        Dim aptField As ZalleviaDataFieldBase
        ' Cascades only to embedded objects linked as sub-types that already exist, so finalizing
        ' never forces an embedded object to be created.
        For Each aptField In Me.Fields
            If aptField.LinkType = FieldLinkType.SubType Then
                If aptField.EmbeddedObjectExists Then
                    CType(aptField.EmbeddedObject, MitaNexBase).FinalizeTransaction()
                End If
            End If
        Next
        Dim lPos As Long
        Dim lCount As Long
        ' With no extenders lCount is -1 and the loop body never runs.
        lCount = Me.ExtenderObjects.Count - 1
        Dim extObj As ExtenderInstanceBase
        For lPos = 0 To lCount
            extObj = CType(Me.ExtenderObjects, ExtenderObjectList)(CInt(lPos))
            ' Only extenders whose GE is already loaded are finalized.
            If extObj.ExtenderGELoaded Then
                extObj.ExtenderGE.FinalizeTransaction()
            End If
            extObj = Nothing
        Next

        ' Each sub-type collection is enumerated as MitaNexBase objects and each is finalized
        ' recursively, so the whole object tree is reset.
        Dim t As ZalleviaSubTypeBase
        For Each t In SubTypes
            Dim ge As MitaNexBase
            For Each ge In t
                ge.FinalizeTransaction()
            Next ge
        Next t

    End Sub

    ''' <summary>
    ''' Rolls back all changes made to the object in the current transaction
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Function RollbackTransaction() As Boolean
        ' A restore from the snapshot happens only when the object is completed or has an open
        ' transaction count and the snapshot is non-empty; otherwise control falls through to
        ' FinishTransaction with Commit False.
        If _isCompleted OrElse Me.CurrentTransactionCount > 0 Then
            If Me.ObjectDataForTransactionRollback.Length > 0 Then
                Dim sObjectState As String
                'Make a local copy of the update state
                sObjectState = Me.ObjectDataForTransactionRollback
                ' The open transaction is closed first with Commit False, which rolls back the
                ' database work at top level or restores copied fields in a sub-type, before the
                ' in-memory state is rebuilt.
                If Me.CurrentTransactionCount > 0 Then
                    Me.FinishTransaction(False, Me.CurrentTransactionID)
                End If

                Me.RollbackEmbeddedObjects()

                ' Get event fire to restore settings on the ge
                Dim origFiresEvents As MitaNexEvents = Me.EventsToFire
                ' Object events are suppressed while reloading, and the Finally block restores the
                ' original flags even if a load throws.
                Try
                    ' Reset the events flags for the loading process
                    Me.EventsToFire = MitaNexEvents.None
                    If _isCreatePending Then
                        ' Newly added object. Can't just reload as it won't find the record
                        NewRecord()
                    Else
                        ' Defaults are applied before reloading by RecordID so the reload starts
                        ' from reset fields rather than the edited values.
                        Dim aptField As ZalleviaDataField
                        For Each aptField In Me.Fields
                            aptField.ApplyDefaultValue()
                        Next aptField
                        ' Load a record
                        Me.Load(Me.RecordID)
                    End If

                    ' Save the event firing settings for the fields
                    Dim arSavingFiringSetting As New List(Of EventSlot)
                    Dim saving As EventSlot
                    Dim i As ZalleviaDataField
                    ' Field-level event settings are saved by field name and cleared before the
                    ' snapshot is applied, then put back afterwards, so applying the stored state
                    ' raises no field events.
                    For Each i In Me.Fields
                        If i.EventsToFire <> ZalleviaDataFieldBase.ZalleviaDataFieldEvents.None Then
                            'field has events now that we have to restore..
                            saving.Name = i.Name
                            saving.Events = i.EventsToFire
                            arSavingFiringSetting.Add(saving)
                            'set to none before setting object property in update state
                            i.EventsToFire = ZalleviaDataFieldBase.ZalleviaDataFieldEvents.None
                        End If
                    Next
                    ' Reapplies the state captured for rollback by loading the snapshot string
                    ' with a decoded prefix in front and the second argument True, on top of the
                    ' record just reloaded.
                    Me.Load(StringDecoder.Decode("ᓥ") & sObjectState, True)
                    'each field has to have old events setting re-applied after we load up the UpdateState data
                    For Each saving In arSavingFiringSetting
                        Me.Fields.Item(saving.Name).EventsToFire = saving.Events
                    Next

                    ' Reset the class level variable after reloading the object data
                    Me.ObjectDataForTransactionRollback = String.Empty
                Finally
                    Me.EventsToFire = origFiresEvents
                    ' A RecordID of zero or less is treated as a new record and raises the
                    ' after-new-record notification; a positive ID raises the after-load one. Both
                    ' run in Finally, so they also run when the reload throws.
                    If Me.RecordID <= 0 Then
                        Me.OnAfterNewRecord()
                    Else
                        Me.OnAfterLoadRecord()
                    End If
                End Try
                ' Leaving here skips the FinishTransaction call below, which already ran above
                ' when a count was open; the function returns the Boolean default, False.
                Exit Function
            End If
        End If
        ' Without a snapshot, rollback is just FinishTransaction with Commit False, and its result
        ' is returned.
        Return Me.FinishTransaction(False, Me.CurrentTransactionID)
    End Function

    ''' <summary>
    ''' Begins a transaction for the current object, enabling rollback.
    ''' </summary>
    ''' <returns>String, the current transaction ID for the top level object, otherwise an empty string</returns>
    ''' <remarks></remarks>
    Protected Overridable Function SetupTransaction(ByVal CopyFields As Boolean, TransactionID As String) As String
        ' SubTypeLevel 0 marks the top-level object, which owns the database transaction; any
        ' other level only prepares in-memory state.
        If Me.SubTypeLevel = 0 Then
            ' Call functionality to begin transaction for the top level object
            Return Me.SetupTransactionTopLevel(CopyFields, TransactionID)
        Else
            ' Call functionality to begin transaction for the SubType
            Return Me.SetupTransactionSubType(CopyFields, TransactionID)
        End If
    End Function
    Protected Overridable Function SetupTransactionTopLevel(ByVal CopyFields As Boolean, TransactionID As String) As String
        ' The ID returned by BeginTransaction replaces the parameter and becomes the object's
        ' current transaction ID.
        TransactionID = _dataAction.BeginTransaction(TransactionID)
        Me.SetCurrentTransactionID(TransactionID)
        ' The count raised here is lowered on commit or reset on rollback; FinishTransaction
        ' finalizes only once it is back at zero.
        Me.IncrementCurrentTransactionCount()

        ' Give the changeset to a temp variable before saving
        m_sTempRecordChangeXML = Me.RecordChangeXML
        ' The change string is captured only when a version comment is required; otherwise the
        ' temp is emptied so a value from an earlier transaction is not carried over.
        If Me.RequireVersionComment Then
            ' Give the changeset string to a temp variable before saving
            m_sTempRecordChangeString = Me.RecordChangeString
        Else
            m_sTempRecordChangeString = String.Empty
        End If

        ' Returns the stored current ID, so the caller gets the same ID the object will commit or
        ' roll back with.
        Return CurrentTransactionID

    End Function

    Protected Overridable Function SetupTransactionSubType(ByVal CopyFields As Boolean, TransactionID As String) As String
        ' A sub-type opens no database transaction: it enters edit mode and, when CopyFields is
        ' True, snapshots its fields so FinishTransactionSubType can restore them on rollback. The
        ' empty return means it owns no transaction ID.
        InEditMode = True
        If CopyFields Then
            Me.MakeFieldsCopy()
        End If

        Return String.Empty

    End Function

    ''' <summary>
    ''' Completes a transaction by committing changes or rolling them back.
    ''' </summary>
    ''' <param name="Commit">If True, changes are committed, otherwise rolled back.</param>
    ''' <returns>Boolean, indicating whether the operation was successful</returns>
    Protected Overridable Function FinishTransaction(ByVal Commit As Boolean, TransactionID As String, Optional ByVal CheckDirtyAgain As Boolean = False, Optional SaveSubTypes As Boolean = False) As Boolean
        Dim blnSuccess As Boolean
        ' Passed ByRef as InTransaction; the top-level commit path sets it True before working and
        ' clears it on every path it handles, so it stays True only when an exception escapes that
        ' method's own handler.
        Dim blnNeedRollback As Boolean = False

        Try

            If Me.SubTypeLevel = 0 Then
                ' Call functionality to complete transaction for the top level object
                blnSuccess = Me.FinishTransactionTopLevel(Commit, TransactionID, blnNeedRollback, CheckDirtyAgain, SaveSubTypes)
            Else
                ' Call functionality to complete transaction for the SubType
                blnSuccess = Me.FinishTransactionSubType(Commit, TransactionID, blnNeedRollback, CheckDirtyAgain, SaveSubTypes)
            End If

        Catch ex As Exception
            ' Exceptions are recorded as the last error with an empty user error and published
            ' rather than rethrown, so the method returns False.
            Me.SetLastError(ex.Message)
            Me.SetLastUserError(String.Empty)
            ExceptionManager.Publish(ex)
        Finally
            ' Repeats the top-level rollback cleanup, and runs only when the level-specific method
            ' left the flag set.
            If blnNeedRollback Then
                _dataAction.RollbackTransaction(TransactionID)
                Me.RollbackEmbeddedObjects()
                Me.RollbackRecordID()
                Me.ResetCurrentTransactionCount()
            End If

            ' Finalization needs a current transaction ID and a count of zero, and then the passed
            ' ID must be empty or no longer open in the data layer, so state is not cleared while
            ' the data layer still reports the transaction as open.
            If (Me.CurrentTransactionID <> String.Empty AndAlso
                Me.CurrentTransactionCount = 0) Then
                ' If the transaction is completed make sure additional data processing is done here
                If TransactionID Is Nothing OrElse TransactionID.Length = 0 OrElse Not _dataAction.InTransaction(TransactionID) Then
                    ' Call a few methods to complete the transaction tasks
                    Me.SetCurrentTransactionID(String.Empty)
                    Me.FinalizeTransaction()
                End If
            End If
            ' The field snapshot from MakeFieldsCopy is released on every exit, whether committed,
            ' rolled back or failed.
            _fieldsCopy = Nothing
        End Try
        Return blnSuccess
    End Function

    Protected Overridable Function FinishTransactionTopLevel(ByVal Commit As Boolean, TransactionID As String,
        ByRef InTransaction As Boolean, Optional CheckDirtyAgain As Boolean = False, Optional SaveSubTypes As Boolean = False) As Boolean
        Dim blnSuccess As Boolean = False
        Dim sSQL As New StringBuilder
        ' A commit runs in fixed order: version the record, delete pending duplicate records, run
        ' batched sub-type SQL, commit, then delete disconnected embedded objects, clear dirty
        ' flags and broadcast. A failure in either of the first two steps rolls back and returns
        ' False.
        If Commit Then
            Try
                Dim sSubTypeAddTempTable As String
                Dim dtSubTypeInfo As DataTable
                ' Set before any work so that if an exception escapes, FinishTransaction's Finally
                ' performs the rollback.
                InTransaction = True
                'record versioning is always done in a Top-level GE FinishTransactionTopLevel call
                If Me.RecordVersionInfo(TransactionID, CheckDirtyAgain) Then
                    If Me.DeletePendingRecords() Then
                        If SaveSubTypes Then
                            ' When SubTypeAddTempTableName returns a name, decoded text built
                            ' around that name is wrapped around the batch and the script is run
                            ' with GetDataTable to return rows; with no name the script runs with
                            ' ExecuteNonQuery and returns nothing.
                            sSubTypeAddTempTable = Me.SubTypeAddTempTableName(False)
                            If sSubTypeAddTempTable.Length > 0 Then
                                sSQL.Append(StringDecoder.Decode("ᒬᒻᒮᒪᒽᒮᒉᒽᒪᒫᒵᒮᒉ") & sSubTypeAddTempTable & Environment.NewLine &
                                    StringDecoder.Decode("ᒑᒮᓗᓝᓒᓝᓢᒲᒭᒉᒲᒷᒽᒉᒷᒸᒽᒉᒷᒾᒵᒵᒕ") & Environment.NewLine &
                                    StringDecoder.Decode("ᒉᒉᒽᓎᓖᓙᒲᒭᒉᒲᒷᒽᒉᒷᒸᒽᒉᒷᒾᒵᒵᒕ") & Environment.NewLine &
                                    StringDecoder.Decode("ᒉᒉᒻᓎᓊᓕᒲᒭᒉᒫᒲᒰᒲᒷᒽᒉᒷᒸᒽᒉᒷᒾᒵᒵᒕ") & Environment.NewLine &
                                    StringDecoder.Decode("ᒉᒉᒼᓎᓚᓞᓎᓗᓌᓎᒉᒲᒷᒽᒉᒷᒾᒵᒵᒒ") & Environment.NewLine &
                                    Environment.NewLine)
                            End If
                            sSQL.Append(StringDecoder.Decode("ᒭᒮᒬᒵᒪᒻᒮᒉᒩᒪᓙᓝᓒᓏᓢᓈᒫᓊᓝᓌᓑᓈᒮᓛᓛᓘᓛᒉᒲᒷᒽ") & Environment.NewLine &
                                StringDecoder.Decode("ᒼᒮᒽᒉᒩᒪᓙᓝᓒᓏᓢᓈᒫᓊᓝᓌᓑᓈᒮᓛᓛᓘᓛᒉᒦᒉᒙ") & Environment.NewLine &
                                Me.SubTypes.BatchSQL & Environment.NewLine)

                            If sSQL.Length > 0 Then
                                If sSubTypeAddTempTable.Length > 0 Then
                                    sSQL.Append(StringDecoder.Decode("ᒼᒮᒵᒮᒬᒽᒉᒓᒉᒯᒻᒸᒶᒉ") & sSubTypeAddTempTable &
                                        StringDecoder.Decode("ᒉᒸᒻᒭᒮᒻᒉᒫᓂᒉᒽᓎᓖᓙᒲᒭᒉᒪᒼᒬ") & Environment.NewLine &
                                        StringDecoder.Decode("ᒭᒻᒸᒹᒉᒽᒪᒫᒵᒮᒉ") & sSubTypeAddTempTable & Environment.NewLine)

                                    ' Passing TransactionID runs the script inside the open
                                    ' transaction, so sub-type changes commit or roll back
                                    ' together with the parent.
                                    dtSubTypeInfo = Me._dataAction.GetDataTable(sSQL.ToString, IZalleviaDataAction.DSLCacheSetting.RefreshCache, TransactionID)
                                    If Not dtSubTypeInfo Is Nothing AndAlso dtSubTypeInfo.Rows.Count > 0 Then
                                        ' Rows are matched to new sub-type objects before the
                                        ' commit; if distribution throws, the Catch below rolls
                                        ' everything back.
                                        DistributeNewSubTypeRecordInfo(Me.SubTypes, dtSubTypeInfo)
                                    End If
                                    If Not dtSubTypeInfo Is Nothing Then dtSubTypeInfo.Dispose()

                                Else
                                    Me._dataAction.ExecuteNonQuery(sSQL.ToString, TransactionID)
                                End If
                                Me._dataAction.CommitTransaction(TransactionID)
                                Me.DecrementCurrentTransactionCount()
                            End If
                        Else
                            Me._dataAction.CommitTransaction(TransactionID)
                            Me.DecrementCurrentTransactionCount()
                        End If

                        ' These steps run only after a successful commit; an exception here still
                        ' reaches the Catch, which rolls back only if the data layer still reports
                        ' the transaction open.
                        Me.DeleteDisconnectedEmbeddedObjects()

                        Me.ClearDirtyFlags()

                        'Broadcast a change row
                        Me.BroadcastChange()

                        InTransaction = False
                        blnSuccess = True

                    Else
                        ' Reached when DeletePendingRecords returns False; the error text comes
                        ' from GEConstants for this entity.
                        Me.SetLastError(GEConstants.LogDuplicatesFailureMessage(Me.EntityName))
                        Me.SetLastUserError(String.Empty)
                        ' If the save operation failed, rollback and clean up
                        If (Me._dataAction.InTransaction(TransactionID)) Then
                            Me._dataAction.RollbackTransaction(TransactionID)
                        End If
                        Me.RollbackEmbeddedObjects()
                        Me.RollbackRecordID()
                        Me.ResetCurrentTransactionCount()

                        blnSuccess = False
                        InTransaction = False
                    End If
                Else
                    ' If the save operation failed, rollback and clean up
                    If (Me._dataAction.InTransaction()) Then
                        Me._dataAction.RollbackTransaction()
                    End If
                    Me.RollbackEmbeddedObjects()
                    Me.RollbackRecordID()
                    Me.ResetCurrentTransactionCount()

                    blnSuccess = False
                    InTransaction = False
                End If
            Catch EX As Exception
                ' Constraint violations go to HandleConstraintViolation, while other exceptions
                ' expose their message as the user error; the raw message then becomes LastError
                ' in both cases.
                If TypeOf EX Is CheckConstraintViolation Then
                    Dim ccv As CheckConstraintViolation = CType(EX, CheckConstraintViolation)
                    HandleConstraintViolation(ccv)
                Else
                    Me.SetLastUserError(EX.Message)
                End If

                Me.SetLastError(EX.Message.ToString)
                ' If the lower-cased message contains a particular decoded substring, the user
                ' error is replaced by a localized message looked up by key, with a fallback text.
                If EX.Message.ToLower().Contains(StringDecoder.Decode("ᓍᓎᓊᓍᓕᓘᓌᓔ")) Then
                    Me.SetLastUserError(CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒯᓒᓗᓒᓜᓑᒽᓛᓊᓗᓜᓊᓌᓝᓒᓘᓗᒽᓘᓙᒵᓎᓟᓎᓕᒗᒭᓎᓊᓍᓕᓘᓌᓔᒮᓡᓌᓎᓙᓝᓒᓘᓗ"),
                        StringDecoder.Decode("ᒪᒉᓍᓎᓊᓍᓕᓘᓌᓔᒉᓑᓊᓜᒉᓘᓌᓌᓞᓛᓛᓎᓍᒉᓊᓗᓍᒉᓢᓘᓞᓛᒉᓝᓛᓊᓗᓜᓊᓌᓝᓒᓘᓗᒉᓌᓘᓞᓕᓍᒉᓗᓘᓝᒉᓋᓎᒉᓙᓛᓘᓌᓎᓜᓜᓎᓍᒗᒉᒹᓕᓎᓊᓜᓎᒉᓝᓛᓢᒉᓊᓐᓊᓒᓗᒗ"),
                        _userCredentials))
                End If

                ExceptionManager.Publish(EX)

                ' If the save operation failed, rollback and clean up
                If (Me._dataAction.InTransaction(TransactionID)) Then
                    Me._dataAction.RollbackTransaction(TransactionID)
                End If
                Me.RollbackEmbeddedObjects()
                Me.RollbackRecordID()
                Me.ResetCurrentTransactionCount()

                blnSuccess = False
                InTransaction = False
            End Try
        Else
            ' If the save operation failed, rollback and clean up
            If (Me._dataAction.InTransaction(TransactionID)) Then
                Me._dataAction.RollbackTransaction(TransactionID)
            End If
            Me.RollbackEmbeddedObjects()
            Me.RollbackRecordID()
            Me.ResetCurrentTransactionCount()

            InTransaction = False
            blnSuccess = True
        End If

        Return blnSuccess
    End Function

    Protected Overridable Function FinishTransactionSubType(ByVal Commit As Boolean, TransactionID As String,
        ByRef InTransaction As Boolean, Optional CheckDirtyAgain As Boolean = False, Optional SaveSubTypes As Boolean = False) As Boolean
        Dim sSQL As New StringBuilder
        ' Edit mode set in SetupTransactionSubType is left here, and on rollback the copied fields
        ' are restored first.
        If InEditMode Then
            If Not Commit Then
                Me.RestoreCopiedFields()
            End If
            InEditMode = False
        End If

        ' The nested batch SQL is not executed here; it is stored in a decoded field, with any
        ' existing value kept in front and followed by a newline (existing A plus batch B gives A,
        ' newline, B). The method always returns True and never sets InTransaction.
        sSQL.Append(Me.SubTypes.BatchSQL)

        If sSQL.Length > 0 Then
            Dim sFieldValue As String = Convert.ToString(Me.GetValue(StringDecoder.Decode("ᓈᓡᒼᒺᒵ")))
            If sFieldValue.Length > 0 Then
                sSQL.Insert(0, String.Format("{0}{1}", sFieldValue, Environment.NewLine))
            End If
            Me.SetAddValue(StringDecoder.Decode("ᓈᓡᒼᒺᒵ"), sSQL.ToString)
        End If

        Return True
    End Function

    Protected Overridable Sub DistributeNewSubTypeRecordInfo(SubTypesToProcess As ZalleviaSubTypes, dtSubTypeInfo As DataTable)
        If Not dtSubTypeInfo Is Nothing AndAlso dtSubTypeInfo.Rows.Count > 0 Then
            '
            ' To distribute the subtype record info, we traverse all the subtype collections contained
            ' in the collection of subtypes.  All MitaNexBase objects are inspected to determine
            ' if they are candidates for the new (row) subtype info
            '
            For Each t As ZalleviaSubTypeBase In SubTypesToProcess
                For Each ge As MitaNexBase In t
                    ' Only objects with RecordID -1 are treated as new and receive IDs; others are
                    ' skipped, but their nested sub-types are still searched.
                    If ge.RecordID = -1 Then
                        'look for the "info" row for this entity (i.e. match the sequence)
                        Dim nRowCheck As Integer = 0
                        Dim nSubTypeAddSequence As Integer
                        ' The temp record ID value is the sequence used to match this object to a
                        ' row; a non-numeric value throws.
                        If IsNumeric(ge.GetValue(INTEGRATION_ATTRIBUTE_TEMPRECORDID)) Then
                            nSubTypeAddSequence = CInt(ge.GetValue(INTEGRATION_ATTRIBUTE_TEMPRECORDID))
                        Else
                            Throw New MitaNexException(CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒭᓒᓜᓝᓛᓒᓋᓞᓝᓎᒷᓎᓠᒼᓞᓋᒽᓢᓙᓎᒻᓎᓌᓘᓛᓍᒲᓗᓏᓘᒗᒰᒮᒼᓞᓋᒽᓢᓙᓎᒮᓡᓌᓎᓙᓝᓒᓘᓗ"),
                                StringDecoder.Decode("ᒷᓎᓠᒉᒼᓞᓋᒖᒽᓢᓙᓎᒉᓛᓎᓌᓘᓛᓍᒉᓍᓘᓎᓜᒉᓗᓘᓝᒉᓑᓊᓟᓎᒉᓊᒉᓗᓞᓖᓎᓛᓒᓌᒉᓟᓊᓕᓞᓎᒉᓒᓗᒉᓝᓑᓎᒉᓏᓒᓎᓕᓍᒉᓈᓡᒽᓎᓖᓙᒲᒭ"),
                                _userCredentials))
                        End If
                        ' Rows are scanned in order, and a row whose sequence exceeds the object's
                        ' throws, so rows must arrive in ascending sequence. Example: with rows 1,
                        ' 2, 3 an object holding 2 skips row 1 and matches row 2; one holding 0
                        ' throws at row 1. If no row matches, the loop ends without error.
                        Do While nRowCheck < dtSubTypeInfo.Rows.Count
                            Dim dr As DataRow = dtSubTypeInfo.Rows(nRowCheck)
                            Dim nRowSequence As Integer = CInt(dr.Item(StringDecoder.Decode("ᒽᓎᓖᓙᒲᒭ")))
                            If nRowSequence > nSubTypeAddSequence Then
                                Throw New MitaNexException(CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒭᓒᓜᓝᓛᓒᓋᓞᓝᓎᒷᓎᓠᒼᓞᓋᒽᓢᓙᓎᒻᓎᓌᓘᓛᓍᒲᓗᓏᓘᒗᒻᓎᓌᓘᓛᓍᒲᓗᓏᓘᓛᓖᓊᓝᓒᓘᓗᒷᓘᓝᒯᓘᓞᓗᓍ"),
                                    StringDecoder.Decode("ᒷᓎᓠᒉᒼᓞᓋᒖᒽᓢᓙᓎᒉᓛᓎᓌᓘᓛᓍᒉᓒᓗᓏᓘᓛᓖᓊᓝᓒᓘᓗᒉᓌᓘᓞᓕᓍᓗᒐᓝᒉᓋᓎᒉᓏᓘᓞᓗᓍᒉᓊᓏᓝᓎᓛᒉᓝᓑᓎᒉᒼᓊᓟᓎᒉᓘᓙᓎᓛᓊᓝᓒᓘᓗᒗ"),
                                    _userCredentials))
                            End If
                            If nRowSequence = nSubTypeAddSequence Then
                                ' The matched row must carry a positive numeric ID, otherwise an
                                ' exception is thrown.
                                If Not (IsNumeric(dr.Item(StringDecoder.Decode("ᒻᓎᓊᓕᒲᒭ"))) AndAlso CLng(dr.Item(StringDecoder.Decode("ᒻᓎᓊᓕᒲᒭ"))) > 0) Then
                                    Throw New MitaNexException(CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒭᓒᓜᓝᓛᓒᓋᓞᓝᓎᒷᓎᓠᒼᓞᓋᒽᓢᓙᓎᒻᓎᓌᓘᓛᓍᒲᓗᓏᓘᒗᒻᓎᓊᓕᒲᒭᒮᓡᓌᓎᓙᓝᓒᓘᓗ"),
                                        StringDecoder.Decode("ᒼᓞᓋᒖᒽᓢᓙᓎᒐᓜᒉᒻᓎᓊᓕᒲᒭᒉᓠᓊᓜᒉᓗᓘᓝᒉᓟᓊᓕᓒᓍᒗ"),
                                        _userCredentials))
                                End If

                                Dim sequence As Integer
                                ' A missing or non-numeric sequence becomes -1.
                                If IsNumeric(dr.Item(StringDecoder.Decode("ᒼᓎᓚᓞᓎᓗᓌᓎ"))) Then
                                    sequence = CInt(dr.Item(StringDecoder.Decode("ᒼᓎᓚᓞᓎᓗᓌᓎ")))
                                Else
                                    sequence = -1
                                End If

                                ge.SetNewSubTypeIDAndSequence(CLng(dr.Item(StringDecoder.Decode("ᒻᓎᓊᓕᒲᒭ"))), sequence)

                                ' With the ID set, the child's embedded objects waiting for it are
                                ' updated inside the parent's transaction; on failure both errors
                                ' are built from the child's errors and an exception is thrown.
                                If Not ge.UpdateEmbeddedObjectsNeedingRecordID(Me.CurrentTransactionID) Then
                                    Me.SetLastError(Me.EntityName & StringDecoder.Decode("ᒉᒼᓞᓋᒖᒽᓢᓙᓎᒉᒾᓙᓍᓊᓝᓎᒉᒯᓊᓒᓕᓎᓍᒣ") & Environment.NewLine & ge.LastError)
                                    Me.SetLastUserError(String.Format(CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒭᓒᓜᓝᓛᓒᓋᓞᓝᓎᒷᓎᓠᒼᓞᓋᒽᓢᓙᓎᒻᓎᓌᓘᓛᓍᒲᓗᓏᓘᒗᒾᓙᓍᓊᓝᓎᒮᓖᓋᓎᓍᓍᓎᓍᒸᓋᓓᓎᓌᓝᓜ"),
                                        StringDecoder.Decode("ᓤᒙᓦᒉᒼᓞᓋᒖᒽᓢᓙᓎᒉᒾᓙᓍᓊᓝᓎᒉᒯᓊᓒᓕᓎᓍᒣ"),
                                        _userCredentials), EntityDisplayNameWCulture) & Environment.NewLine & ge.LastUserError)
                                    Throw New MitaNexException(LastError)
                                End If
                                ' Removing the used row shrinks the table, so later objects and
                                ' recursive calls cannot match it again.
                                dtSubTypeInfo.Rows.Remove(dr)
                                Exit Do
                            End If
                            nRowCheck += 1
                        Loop
                    End If

                    'need to check the embedded subtype here
                    If ge.SubTypes.Count > 0 Then
                        ' The same table is passed down, so nested sub-types draw from the rows
                        ' still left.
                        Me.DistributeNewSubTypeRecordInfo(ge.SubTypes, dtSubTypeInfo)
                    End If
                Next
            Next

        End If
    End Sub
    Public NotOverridable Overrides Sub SetNewSubTypeIDAndSequence(ID As Long, Sequence As Integer)
        ' Only a nested sub-type object without a positive RecordID may accept a new ID; the
        ' top-level object or an already-saved record throws.
        If (Me.SubTypeLevel = 0) OrElse (Me.RecordID > 0) Then
            Throw New MitaNexException(CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒼᓎᓝᒷᓎᓠᒼᓞᓋᒽᓢᓙᓎᒲᒭᒪᓗᓍᒼᓎᓚᓞᓎᓗᓌᓎᒗᒼᓞᓋᒽᓢᓙᓎᒵᓎᓟᓎᓕᒮᓡᓌᓎᓙᓝᓒᓘᓗ"),
                StringDecoder.Decode("ᒼᓎᓝᒷᓎᓠᒼᓞᓋᒽᓢᓙᓎᒲᒭᒪᓗᓍᒼᓎᓚᓞᓎᓗᓌᓎᒉᓌᓊᓗᒉᓘᓗᓕᓢᒉᓋᓎᒉᓌᓊᓕᓕᓎᓍᒉᓏᓘᓛᒉᓗᓎᓠᒉᒼᓞᓋᒖᒽᓢᓙᓎᒉᓛᓎᓌᓘᓛᓍᓜ"),
                _userCredentials))
        Else
            Me.SetRecordID(ID)
            ' The sequence is written only when the object defines a sequence field name.
            Dim nsbk As FieldAndParamName = Me.SequenceField
            If nsbk.Field <> String.Empty Then
                CType(Me.Fields(Me.SequenceField.Field), ZalleviaDataField).ApplyValue(CType(Sequence, Object), True)
            End If

            Dim s As SubTypeLink
            ' Each link copies a value from the parent object into this object's link field, tying
            ' the new child to its parent; then the decoded field holding batch SQL from
            ' FinishTransactionSubType is emptied.
            For Each s In Me.ParentSubType.SubTypeLinks
                Me.SetValue(s.SubTypeField, ParentGE.GetValue(s.ParentLinkedValue))
            Next s
            Me.SetValue(StringDecoder.Decode("ᓈᓡᒼᒺᒵ"), String.Empty)
        End If
    End Sub

    Private Function DeletePendingRecords() As Boolean
        Dim blnSuccess As Boolean
        Dim sSQL As String = Nothing
        ' With no duplicates flagged nothing runs and the result is True. Otherwise one statement
        ' per entry of _duplicateIds is built, joined by a decoded separator, each combining the
        ' entity database, EntityID, RecordID and the duplicate ID, and all run in one call.
        If _hasDuplicates Then
            For i As Integer = 0 To UBound(_duplicateIds, 1)
                If i > 0 Then
                    sSQL &= StringDecoder.Decode("ᑶᑳ")
                End If
                sSQL &= StringDecoder.Decode("ᒮᓁᒮᒬᒉ") & Me.UserCredentials.EntitiesDatabase &
                    StringDecoder.Decode("ᒗᓍᓋᓘᒗᓜᓙᒬᓛᓎᓊᓝᓎᒹᓘᓝᓎᓗᓝᓒᓊᓕᒶᓊᓝᓌᓑᒉᒩᒮᓗᓝᓒᓝᓢᒲᒭᒦ") & Me.EntityID.ToString() &
                    StringDecoder.Decode("ᒕᒩᒷᓎᓠᒻᓎᓌᓘᓛᓍᒲᒭᒦ") & Me.RecordID.ToString() &
                    StringDecoder.Decode("ᒕᒩᒹᓘᓝᓎᓗᓝᓒᓊᓕᒶᓊᓝᓌᓑᒲᒭᒦ") & _duplicateIds(i).ToString()
            Next

            If sSQL <> String.Empty Then
                Try
                    ' On success the duplicates flag is cleared so a later commit does not repeat
                    ' the deletes; on failure the exception is published and False makes the
                    ' caller roll back.
                    Me._dataAction.ExecuteNonQuery(sSQL)
                    _hasDuplicates = False
                    blnSuccess = True
                Catch ex As Exception
                    ' Log the exception
                    ExceptionManager.Publish(ex)
                    blnSuccess = False
                End Try
            Else
                Return True
            End If
        Else
            Return True
        End If

        Return blnSuccess
    End Function
#End Region
End Class
