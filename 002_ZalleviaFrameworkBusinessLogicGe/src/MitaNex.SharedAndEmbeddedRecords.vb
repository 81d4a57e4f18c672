Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.BusinessLogic

Partial Public Class MitaNex
    Inherits MitaNexBase

#Region "Members and Properties"

#End Region

    ''' <summary>
    ''' Returns True if this record is locked, False if not.
    ''' </summary>
    Protected Overrides ReadOnly Property IsSharedRecordLocked() As Boolean
        Get
            'We have to have a field named Locked to work, if it isn't there, throw an error.
            If (Fields.IndexOf(StringDecoder.Decode("ᒵᓘᓌᓔᓎᓍ")) < 0) Then
                ' A missing lock field is treated as a setup error, not as an unlocked record.
                Throw New MitaNexException(String.Format(CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒲᓜᒼᓑᓊᓛᓎᓍᒻᓎᓌᓘᓛᓍᒵᓘᓌᓔᓎᓍᒗᒮᓡᓌᓎᓙᓝᓒᓘᓗᒶᓎᓜᓜᓊᓐᓎ"), StringDecoder.Decode("ᒽᓑᓎᒉᒮᓗᓝᓒᓝᓢᒕᒉᓤᒙᓦᒕᒉᓍᓘᓎᓜᒉᓗᓘᓝᒉᓜᓞᓙᓙᓘᓛᓝᒉᓜᓑᓊᓛᓒᓗᓐᒗ"), _userCredentials), EntityName))
            End If

            ' A lock field holding Nothing counts as unlocked.
            If GetValue(StringDecoder.Decode("ᒵᓘᓌᓔᓎᓍ")) Is Nothing Then
                Return False
            End If

            ' The database is read again only when a later version was recorded and it differs
            ' from the loaded one. Otherwise the in-memory lock value stands.
            If (_latestRecordVersion > 0) AndAlso (_latestRecordVersion <> GetRecordVersion()) Then
                'get the latest value of the lock field from the database
                Dim obj As Object = DataAction.ExecuteScalar(StringDecoder.Decode("ᒼᒮᒵᒮᒬᒽᒉᒵᓘᓌᓔᓎᓍᒉᒯᒻᒸᒶᒉ") & Me.Application.GetEntityBaseDatabase(EntityName) & StringDecoder.Decode("ᒗᒗ") & Me.Application.GetEntityBaseView(EntityName) & StringDecoder.Decode("ᒉᓀᒱᒮᒻᒮᒉᒲᒭᒉᒦᒉ") & CStr(Me.RecordID), IZalleviaDataAction.DSLCacheSetting.BypassCache)
                ' If the query returns Nothing, the lock value in memory is used instead.
                If Not obj Is Nothing Then
                    Return CBool(obj)
                Else
                    Return CBool(GetValue(StringDecoder.Decode("ᒵᓘᓌᓔᓎᓍ")))
                End If
            Else
                Return CBool(GetValue(StringDecoder.Decode("ᒵᓘᓌᓔᓎᓍ")))
            End If
        End Get
    End Property

#Region "Misc overrides and small methods"

    ''' <summary>
    ''' Looks at the owner of this record.  A record owned by its container is initialized with the
    ''' owner information.  A shared record is linked to the field of its owner object that points to it,
    ''' and the flowdown data is prepared when the shared data has changed.
    ''' </summary>
    ''' <returns>False if the owner of a shared record could not be resolved, True otherwise.</returns>
    Private Function PrepareDynamicSharing(ByRef spFlowDatas As RecordIdHolder) As Boolean
        ' Only new records get owner values here. Existing container-owned records keep
        ' theirs.
        If (ContainerOwnsRecord) AndAlso (Not IsSharedRecordLocked) Then 'Container of linked object owns the record
            If (Me.IsNewRecord) Then
                ' With a container link, the new record points at the parent record and starts
                ' unlocked. Without one, it gets an empty entity, owner ID -1 and starts
                ' locked.
                If Me.ContainerLinkedDataField IsNot Nothing Then
                    SetValue(StringDecoder.Decode("ᒸᓠᓗᓎᓛᒮᓗᓝᓒᓝᓢ"), ContainerLinkedDataField.ParentGE.EntityName)
                    SetValue(StringDecoder.Decode("ᒸᓠᓗᓎᓛᒻᓎᓌᓘᓛᓍᒲᒭ"), ContainerLinkedDataField.ParentGE.RecordID)
                    SetValue(StringDecoder.Decode("ᒵᓘᓌᓔᓎᓍ"), 0)
                Else
                    SetValue(StringDecoder.Decode("ᒸᓠᓗᓎᓛᒮᓗᓝᓒᓝᓢ"), "")
                    SetValue(StringDecoder.Decode("ᒸᓠᓗᓎᓛᒻᓎᓌᓘᓛᓍᒲᒭ"), -1)
                    SetValue(StringDecoder.Decode("ᒵᓘᓌᓔᓎᓍ"), 1)
                End If
            End If
        Else  'Container does not own record
            If Me.SupportsDynamicSharing Then
                ' A link that is already known skips the lookup of the owner object.
                If ContainerLinkedDataField Is Nothing Then
                    If (Me.SharedRecordHasNoOwner) Then
                        Me.SetLastError(String.Format(CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒹᓛᓎᓙᓛᓘᓌᓎᓜᓜᒼᓑᓊᓛᓎᓍᒮᓖᓋᓎᓍᓍᓎᓍᒸᓋᓓᓎᓌᓝᒗᒼᓑᓊᓛᓎᓍᒻᓎᓌᓘᓛᓍᒱᓊᓜᒷᓘᒸᓠᓗᓎᓛ"), StringDecoder.Decode("ᒽᓑᓎᒉᓤᒙᓦᒉᒮᓗᓝᓒᓝᓢᒉᓜᓞᓙᓙᓘᓛᓝᓜᒉᒭᓢᓗᓊᓖᓒᓌᒉᒼᓑᓊᓛᓒᓗᓐᒉᓋᓞᓝᒉᓝᓑᓒᓜᒉᓛᓎᓌᓘᓛᓍᒉᓑᓊᓜᒉᓗᓘᒉᒸᓠᓗᓎᓛᒉᓊᓗᓍᒉᓌᓊᓗᒉᓗᓘᓝᒉᓋᓎᒉᓞᓙᓍᓊᓝᓎᓍᒉᓊᓜᒉᓊᒉᓜᓝᓊᓗᓍᒖᓊᓕᓘᓗᓎᒉᓘᓋᓓᓎᓌᓝᒗ"), _userCredentials), EntityName))
                        Me.SetLastUserError("")
                        Return False
                    End If
                    'This is a shared entity (exists in multiple places as a linked object)
                    'Therefore, we need to fetch the owner object and then find ourselves
                    'in the linked field of the owner object.
                    Dim ge As MitaNexBase = Me.Application.GetEntityObject(Convert.ToString(GetValue(StringDecoder.Decode("ᒸᓠᓗᓎᓛᒮᓗᓝᓒᓝᓢ"))), CLng(GetValue(StringDecoder.Decode("ᒸᓠᓗᓎᓛᒻᓎᓌᓘᓛᓍᒲᒭ"))))
                    If (ge Is Nothing) Then
                        Me.SetLastError(String.Format(CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒹᓛᓎᓙᓛᓘᓌᓎᓜᓜᒼᓑᓊᓛᓎᓍᒮᓖᓋᓎᓍᓍᓎᓍᒸᓋᓓᓎᓌᓝᒗᒰᒮᒸᓠᓗᓎᓛᒮᓛᓛᓘᓛ"), StringDecoder.Decode("ᒽᓑᓎᒉᓤᒙᓦᒉᒮᓗᓝᓒᓝᓢᒉᓜᓞᓙᓙᓘᓛᓝᓜᒉᒭᓢᓗᓊᓖᓒᓌᒉᒼᓑᓊᓛᓒᓗᓐᒉᓋᓞᓝᒉᓝᓑᓎᒉᓘᓠᓗᓎᓛᒉᓘᓏᒉᓝᓑᓒᓜᒉᓛᓎᓌᓘᓛᓍᒕᒉᓤᒚᓦᒑᓤᒛᓦᒒᒉᓌᓘᓞᓕᓍᒉᓗᓘᓝᒉᓋᓎᒉᓕᓘᓊᓍᓎᓍᒗ"), _userCredentials), EntityName, Convert.ToString(GetValue(StringDecoder.Decode("ᒸᓠᓗᓎᓛᒮᓗᓝᓒᓝᓢ"))), Convert.ToString(GetValue(StringDecoder.Decode("ᒸᓠᓗᓎᓛᒻᓎᓌᓘᓛᓍᒲᒭ")))))
                        Me.SetLastUserError("")
                        Return False
                    Else
                        Dim linkedField As ZalleviaDataFieldBase = Nothing
                        For Each field As ZalleviaDataFieldBase In ge.Fields
                            ' The owner entity is matched case-insensitively, and the numeric
                            ' test runs first so CLng never sees a non-numeric value. The
                            ' first matching field wins.
                            If (String.Compare(field.LinkedEntity, EntityName, True) = 0) AndAlso _
                            IsNumeric(field.Value) AndAlso (CLng(field.Value) = Me.RecordID) Then
                                'Found a link to me.
                                linkedField = field
                                Exit For
                            End If
                        Next
                        If linkedField Is Nothing Then
                            Me.SetLastError(String.Format(CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒹᓛᓎᓙᓛᓘᓌᓎᓜᓜᒼᓑᓊᓛᓎᓍᒮᓖᓋᓎᓍᓍᓎᓍᒸᓋᓓᓎᓌᓝᒗᒯᓒᓎᓕᓍᒵᓒᓗᓔ"), StringDecoder.Decode("ᒽᓑᓎᒉᓤᒙᓦᒉᒮᓗᓝᓒᓝᓢᒉᓜᓞᓙᓙᓘᓛᓝᓜᒉᒭᓢᓗᓊᓖᓒᓌᒉᒼᓑᓊᓛᓒᓗᓐᒉᓋᓞᓝᒉᓝᓑᓎᒉᓕᓒᓗᓔᓎᓍᒉᓏᓒᓎᓕᓍᒉᓌᓘᓞᓕᓍᒉᓗᓘᓝᒉᓋᓎᒉᓏᓘᓞᓗᓍᒉᓒᓗᒉᓝᓑᓎᒉᓘᓠᓗᓎᓛᒉᓘᓏᒉᓝᓑᓒᓜᒉᓛᓎᓌᓘᓛᓍᒕᒉᓤᒚᓦᒑᓤᒛᓦᒒᒉᓌᓘᓞᓕᓍᒉᓗᓘᓝᒉᓋᓎᒉᓕᓘᓊᓍᓎᓍᒗ"), _userCredentials), EntityName, Convert.ToString(GetValue(StringDecoder.Decode("ᒸᓠᓗᓎᓛᒮᓗᓝᓒᓝᓢ"))), Convert.ToString(GetValue(StringDecoder.Decode("ᒸᓠᓗᓎᓛᒻᓎᓌᓘᓛᓍᒲᒭ")))))
                            Me.SetLastUserError("")
                            Return False
                        Else
                            Me.SetContainerLinkedDataField(linkedField)
                        End If
                    End If
                End If
                If (ContainerLinkedDataField IsNot Nothing) Then
                    ' Flowdown data is built only when the shared data changed and the link
                    ' field names a procedure. CommitSharedRecordState runs whenever the
                    ' shared data changed, with or without a procedure.
                    If (SharedObjectDataIsDirty) Then
                        If (ContainerLinkedDataField.spDynamicFlowdown.Length > 0) Then
                            spFlowDatas = New RecordIdHolder
                            With spFlowDatas
                                .Key = ContainerLinkedDataField.spDynamicFlowdown
                                ' Position and IsSaved are read before CommitSharedRecordState
                                ' turns this object into a new record.
                                .Position = Me.RecordID
                                .IsSaved = Me.ContainerOwnsRecord
                                .Sequence = Me.ContainerLinkedDataField.ParentGE.RecordID
                            End With
                        End If
                        CommitSharedRecordState()
                    End If
                Else
                    Me.SetLastError(StringDecoder.Decode("ᒽᓑᓎᒉ") & EntityName & StringDecoder.Decode("ᒉᒮᓗᓝᓒᓝᓢᒉᓜᓞᓙᓙᓘᓛᓝᓜᒉᒭᓢᓗᓊᓖᓒᓌᒉᒼᓑᓊᓛᓒᓗᓐᒉᓋᓞᓝᒉᓝᓑᓎᒉᓕᓒᓗᓔᓎᓍᒉᓏᓒᓎᓕᓍᒉᓌᓘᓞᓕᓍᒉᓗᓘᓝᒉᓋᓎᒉᓏᓘᓞᓗᓍᒉᓒᓗᒉᓝᓑᓎᒉᓘᓠᓗᓎᓛᒉᓘᓏᒉᓝᓑᓒᓜᒉᓛᓎᓌᓘᓛᓍᒕᒉ") & _
                        Convert.ToString(GetValue(StringDecoder.Decode("ᒸᓠᓗᓎᓛᒮᓗᓝᓒᓝᓢ"))) & StringDecoder.Decode("ᒉᒑ") & _
                        Convert.ToString(GetValue(StringDecoder.Decode("ᒸᓠᓗᓎᓛᒻᓎᓌᓘᓛᓍᒲᒭ"))) & StringDecoder.Decode("ᒒᒉᓌᓘᓞᓕᓍᒉᓗᓘᓝᒉᓋᓎᒉᓕᓘᓊᓍᓎᓍᒗ"))
                    Me.SetLastUserError("")
                    Return False
                End If
            End If
        End If
        ' Also reached when nothing needed to be done.
        Return True
    End Function

    ''' <summary>
    ''' Releases the owner link of this record in the database and turns this object into a new
    ''' record holding a copy of the current values, with its field events preserved.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CommitSharedRecordState()
        ' The database update runs only for a saved record that its container owns. A new
        ' record has nothing to release.
        If (Me.RecordID > 0) AndAlso Me.ContainerOwnsRecord Then
            Try
                If (Fields.IndexOf(StringDecoder.Decode("ᒸᓠᓗᓎᓛᒻᓎᓌᓘᓛᓍᒲᒭ")) >= 0) Then
                    Dim sSql As String

                    sSql = _entityInfo.BaseDatabase & StringDecoder.Decode("ᒗᓍᓋᓘᒗ") & UpdateSQL & StringDecoder.Decode("ᒉ") & PrimaryKey.ParamName & StringDecoder.Decode("ᒦ") & CStr(Me.RecordID) & StringDecoder.Decode("ᒕ") & _
                           Fields(StringDecoder.Decode("ᒸᓠᓗᓎᓛᒻᓎᓌᓘᓛᓍᒲᒭ")).ParamName & StringDecoder.Decode("ᒦᒖᒚ")

                    'Run the update here.
                    _dataAction.ExecuteNonQuery(sSql, Me.CurrentTransactionID)
                End If
            Catch e As Exception
                ' Outside a transaction the failure propagates. Inside one it is published and
                ' the state change goes on, leaving the outcome to whoever owns the
                ' transaction.
                If Not (_dataAction.InTransaction(CurrentTransactionID)) Then
                    Throw e
                Else
                    'Error is being ignored because we are in transaction mode.
                    ExceptionManager.Publish(e)
                End If
            End Try
        End If

        ' The template is a fresh object for the same entity with record ID -1. It keeps a
        ' copy of the current values while NewRecord resets this object.
        Dim template As MitaNexBase = _application.GetEntityObject(EntityName, -1)
        template.Clone(Me)
        Dim savedEvents As MitaNexBase.MitaNexEvents = EventsToFire
        Dim fieldEvents As New List(Of EventSlot)
        Dim linkedFieldEvents As ZalleviaDataFieldBase.ZalleviaDataFieldEvents
        Dim slot As EventSlot
        ' Record, container link and field events are switched off so NewRecord and Clone
        ' raise none. The Finally block restores them even if Clone throws.
        Try
            EventsToFire = MitaNexBase.MitaNexEvents.None
            If (ContainerLinkedDataField IsNot Nothing) Then
                linkedFieldEvents = ContainerLinkedDataField.EventsToFire
                ContainerLinkedDataField.EventsToFire = ZalleviaDataFieldBase.ZalleviaDataFieldEvents.None
            End If
            For Each field As ZalleviaDataField In Fields
                ' Only fields with events set are recorded, so only those are restored
                ' afterwards.
                If field.EventsToFire <> ZalleviaDataFieldBase.ZalleviaDataFieldEvents.None Then
                    slot.Name = field.Name
                    slot.Events = field.EventsToFire
                    fieldEvents.Add(slot)
                    field.EventsToFire = ZalleviaDataFieldBase.ZalleviaDataFieldEvents.None
                End If
            Next
            NewRecord()
            Clone(template)
        Finally
            For Each savedSlot As EventSlot In fieldEvents
                Fields(savedSlot.Name).EventsToFire = savedSlot.Events
            Next
            If (ContainerLinkedDataField IsNot Nothing) Then
                ContainerLinkedDataField.EventsToFire = linkedFieldEvents
            End If
            EventsToFire = savedEvents
        End Try

        ' Once reset, the record is unlocked (0) when a container link or a positive owner
        ' record ID exists, and locked (1) otherwise.
        If (ContainerLinkedDataField IsNot Nothing) Then
            SetAddValue(StringDecoder.Decode("ᒸᓠᓗᓎᓛᒮᓗᓝᓒᓝᓢ"), ContainerLinkedDataField.ParentGE.EntityName)
            SetAddValue(StringDecoder.Decode("ᒸᓠᓗᓎᓛᒻᓎᓌᓘᓛᓍᒲᒭ"), ContainerLinkedDataField.ParentGE.RecordID)
            SetAddValue(StringDecoder.Decode("ᒵᓘᓌᓔᓎᓍ"), 0)
        ElseIf IsNumeric(GetValue(StringDecoder.Decode("ᒸᓠᓗᓎᓛᒻᓎᓌᓘᓛᓍᒲᒭ"))) AndAlso CLng(GetValue(StringDecoder.Decode("ᒸᓠᓗᓎᓛᒻᓎᓌᓘᓛᓍᒲᒭ"))) > 0 Then
            SetAddValue(StringDecoder.Decode("ᒵᓘᓌᓔᓎᓍ"), 0)
        Else
            SetAddValue(StringDecoder.Decode("ᒵᓘᓌᓔᓎᓍ"), 1)
        End If
    End Sub

    ''' <summary>
    ''' Runs the dynamic flowdown stored procedure with the data given.
    ''' </summary>
    ''' <param name="spFlowDatas">Flowdown data.</param>
    ''' <remarks></remarks>
    Private Sub ExecuteFlowdownProcedure( _
        ByVal spFlowDatas As RecordIdHolder)
        If (spFlowDatas Is Nothing) Then
            Throw New ArgumentNullException(StringDecoder.Decode("ᓏᓕᓘᓠᓍᓘᓠᓗᒲᓗᓏᓘ"))
        Else
            Dim da As DataAction
            ' params(3) declares four elements, indices 0 to 3.
            Dim params(3) As IDataParameter
            Dim con As String = Me.Application.GetEntityBaseDatabase(EntityName)
            Dim sSql As String = con & StringDecoder.Decode("ᒗᓍᓋᓘᒗ") & spFlowDatas.Key
            ' A separate DataAction is used and no transaction ID is passed, so the procedure
            ' does not run under CurrentTransactionID.
            da = New DataAction(UserCredentials)
            params(0) = da.GetDataParameter(StringDecoder.Decode("ᒩᒸᓛᓒᓐᓒᓗᓊᓕᒲᒭ"), SqlDbType.BigInt, spFlowDatas.Position)
            params(1) = da.GetDataParameter(StringDecoder.Decode("ᒩᒯᓕᓘᓠᓍᓘᓠᓗᒲᒭ"), SqlDbType.BigInt, spFlowDatas.RecordId)
            params(2) = da.GetDataParameter(StringDecoder.Decode("ᒩᒾᓙᓍᓊᓝᓎᓍᒫᓢᒸᓠᓗᓎᓛ"), SqlDbType.Bit, spFlowDatas.IsSaved)
            params(3) = da.GetDataParameter(StringDecoder.Decode("ᒩᒯᓒᓕᓝᓎᓛᒲᒭ"), SqlDbType.BigInt, spFlowDatas.Sequence)
            da.ExecuteNonQueryParametrized(sSql, CommandType.StoredProcedure, params)
        End If
    End Sub

    ''' <summary>
    ''' Saves the embedded objects of this record.  Shared records that only changed their link
    ''' are handled by the dynamic flowdown procedure instead of a save.
    ''' </summary>
    ''' <returns>True if success, False otherwise.</returns>
    ''' <remarks></remarks>
    Private Function SaveLinkedEmbeddedObjects(ByVal UseTransaction As Boolean, ByRef ErrorString As String, ByVal TransactionID As String) As Boolean
        ' The embedded object lists are reset at the start of every save.
        ResetEmbeddedObjectLists()
        For Each field As ZalleviaDataFieldBase In Fields
            Dim flowdownDone As Boolean = False
            If (field.LinkType = FieldLinkType.Embedded) Then
                ' Flowdown applies only to a saved parent whose embedded field changed and
                ' names a procedure.
                If (Me.RecordID > 0) AndAlso field.IsDirty AndAlso (field.spDynamicFlowdown.Length > 0) Then
                    Dim newID As Long
                    Dim oldID As Long = -1
                    newID = -1
                    ' An old or new value that is not numeric stays -1. For example, an empty
                    ' old value sends Position -1.
                    If IsNumeric(field.GetOldValue()) Then
                        oldID = CLng(field.GetOldValue())
                    End If
                    If IsNumeric(field.Value) Then
                        newID = CLng(field.Value)
                    End If
                    If (newID > 0) Then
                        ' If the embedded object has its own changed shared data, it goes
                        ' through the normal save path instead.
                        If (Not field.EmbeddedObjectExists) OrElse (Not field.EmbeddedObject.SharedObjectDataIsDirty) Then
                            If Me.Application.Entity(field.LinkedEntity).EntityMetaData.SupportsDynamicSharing Then
                                Dim spFlowDatas As New RecordIdHolder
                                With spFlowDatas
                                    .Position = oldID
                                    .RecordId = newID
                                    .Key = field.spDynamicFlowdown
                                    .Sequence = Me.RecordID
                                    .IsSaved = field.EmbeddedObject.ContainerOwnsRecord
                                End With
                                ExecuteFlowdownProcedure(spFlowDatas)
                                flowdownDone = True
                            End If
                        End If
                    End If
                End If
                ' A save that fails is reported only when an embedded object exists. Otherwise
                ' it is passed over and the loop goes on. The error is prefixed with the
                ' field's display name.
                If (Not flowdownDone) AndAlso (Not field.SaveEmbeddedObject(UseTransaction, ErrorString, TransactionID)) AndAlso field.EmbeddedObjectExists Then
                    Me.SetLastError(field.DisplayNameWCulture & StringDecoder.Decode("ᒣᒉ") & field.EmbeddedObject.LastError)
                    Me.SetLastUserError(field.DisplayNameWCulture & StringDecoder.Decode("ᒣᒉ") & field.EmbeddedObject.LastUserError)
                    Return False
                End If
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Deletes the records of embedded objects that were disconnected from this record.
    ''' </summary>
    ''' <remarks>Errors are published and not rethrown.</remarks>
    Private Sub DeleteDisconnectedEmbeddedObjects()
        Try
            ' Only the top-level record (SubTypeLevel 0) deletes disconnected records.
            If (Me.SubTypeLevel = 0) Then
                For Each item As KeyValuePair(Of String, Long) In DisconnectedEmbeddedObjects
                    Me.Application.DeleteEntityRecord(item.Key, item.Value)
                Next
                ' The list is cleared only after every delete succeeds. If one throws, the
                ' error is published and all entries stay, so the next call tries them again.
                DisconnectedEmbeddedObjects.Clear()
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Assigns the record ID of this object to the embedded objects waiting for it and saves them.
    ''' </summary>
    ''' <param name="TransactionID">Transaction to save the embedded objects in.</param>
    ''' <returns>True if success, False otherwise.</returns>
    Public Overrides Function UpdateEmbeddedObjectsNeedingRecordID(ByVal TransactionID As String) As Boolean
        If EmbeddedObjectsNeedingRecordID(False) IsNot Nothing Then
            Dim errorString As String = ""
            Dim ge As MitaNexBase
            Dim waitForOwner As Boolean
            ' Runs backwards because a saved entry is removed with RemoveAt(i). Running
            ' forward would skip the element that moves into the freed index.
            For i As Integer = EmbeddedObjectsNeedingRecordID(False).Count - 1 To 0 Step -1
                ge = EmbeddedObjectsNeedingRecordID(False)(i)
                Dim ownerRecordID As Long = Me.RecordID
                waitForOwner = False
                ' A sub type record without its own record ID yet takes the owner ID from
                ' another of its fields. The child is not saved and stays in the list for a
                ' later call.
                If (Me.SubTypeLevel > 0) AndAlso (ownerRecordID <= 0) Then
                    ownerRecordID = CInt(GetValue(INTEGRATION_ATTRIBUTE_TEMPRECORDID))
                    waitForOwner = True
                End If
                ge.SetAddValue(StringDecoder.Decode("ᒸᓠᓗᓎᓛᒻᓎᓌᓘᓛᓍᒲᒭ"), ownerRecordID)
                If Not waitForOwner Then
                    If Not ge.Save(False, errorString, TransactionID) Then
                        Me.SetLastError(CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒾᓙᓍᓊᓝᓎᒮᓖᓋᓎᓍᓍᓎᓍᒸᓋᓓᓎᓌᓝᓜᒷᓎᓎᓍᓒᓗᓐᒻᓎᓌᓘᓛᓍᒲᒭᒗᒭᓎᓏᓎᓛᒼᓊᓟᓎ"), StringDecoder.Decode("ᒮᓖᓋᓎᓍᓍᓎᓍᒉᒸᓋᓓᓎᓌᓝᒉᒼᓊᓟᓎᒉᒯᓊᓒᓕᓎᓍᒣ"), _userCredentials) & Environment.NewLine & errorString)
                        Me.SetLastUserError("")
                        Return False
                    End If
                    ' An entry is removed only after its save succeeds. On failure the method
                    ' returns at once, so that entry and all lower indices stay queued.
                    EmbeddedObjectsNeedingRecordID(False).RemoveAt(i)
                End If
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Rolls back the transactions of the embedded objects of this record and of its sub types.
    ''' </summary>
    Protected Overridable Sub RollbackEmbeddedObjects()
        ' This record's embedded objects are rolled back first, then those of every record in
        ' every sub type.
        For Each field As ZalleviaDataFieldBase In Fields
            If (field.LinkType = FieldLinkType.Embedded) AndAlso field.EmbeddedObjectExists Then
                field.EmbeddedObject.RollbackTransaction()
            End If
        Next
        For Each subType As ZalleviaSubTypeBase In SubTypes
            For Each ge As MitaNexBase In subType
                For Each subField As ZalleviaDataFieldBase In ge.Fields
                    If (subField.LinkType = FieldLinkType.Embedded) AndAlso subField.EmbeddedObjectExists Then
                        subField.EmbeddedObject.RollbackTransaction()
                    End If
                Next
            Next
        Next
    End Sub

#End Region

#Region "Saving New Records to the Database and Checking for Conflicts"

    ''' <summary>
    ''' Checks for a conflict with other users\processes.  If a conflict is detected,
    ''' the user is informed and must either approve the save or cancel
    ''' Returns True if: there is no conflict or the user approved the save despite the conflict
    ''' Returns False if: a conflict is detected and the user cancels the save
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' This function is only called when saving the entity
    ''' </remarks>
    Private Function ResolveVersionConflict( _
        ByRef ErrorMessage As String, _
        ByVal ShowUI As Boolean) As Boolean

        ' Entities without version tracking never raise a conflict.
        If (Me.Application.Entity(EntityName).EntityMetaData.TrackVersions = False) Then 'Handle non-versioned entities here
            Return True
        Else 'Handle entities with version changes here
            'We only need latest version of the record if the record exists
            Dim lngRecentVersion As Long
            If RecordID > 0 Then
                lngRecentVersion = _latestRecordVersion
            Else
                lngRecentVersion = GetLatestRecordVersion()
            End If

            ' The dialog can appear only for an existing top-level record whose compared
            ' values differ.
            If (_loadedRecordVersion <> lngRecentVersion) AndAlso (RecordID > 0) AndAlso
           (Me.SubTypeLevel = 0) Then
                ' Without a UI, a detected conflict does not block the save.
                If (ShowUI) Then
                    Dim swf As New ConflictForm
                    Try
                        swf.Initialize(_application, Me)
                        swf.ShowDialog()
                        If (swf.IsOverwriteChosen()) Then
                            Return True
                        Else
                            ' ErrorMessage is set only when the user declines to overwrite.
                            ErrorMessage = GEConstants.ConflictWizardUnresolvedMessage
                            Return False
                        End If
                    Finally
                        ' The dialog is disposed on every return path, including the early
                        ' returns above.
                        swf.Dispose()
                    End Try
                Else
                    'Do not have a UI, return without showing UI.
                    Return True
                End If
            Else
                Return True
            End If
        End If

    End Function

#End Region

End Class 'MitaNex
