Option Strict Off

Imports System.IO
Imports System.Xml
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.BusinessLogic.ProcessPipeline
Imports Zallevia.Framework.ExceptionManagement
#Region "MitaNex"
''' <summary>
''' The Mitanex provides a loosely typed .NET object for any Zallevia Entity
''' </summary>
''' <remarks>This object wraps a sql record from an entity in the entity table objects.
''' The Mitanex provides most of the supporting functions found in the SQL server Zallevia component
''' This includes events, validation hooks, caching and transactions
''' </remarks>
Partial Public Class MitaNex
    Inherits MitaNexBase

#Region "Public Function Declarations"

#Region "Set Methods"
    Public Overrides Sub SetAddValue(ByVal FieldName As String, ByVal SQLDataType As String, ByVal Value As Object)
        Dim fld As ZalleviaDataFieldBase
        Dim idx As Integer
        idx = Fields.IndexOf(FieldName)
        ' IndexOf returns -1 when no field of that name exists in the record.
        If idx = -1 Then
            'the field is not in our record, so we're adding it
            'typically this will be in the case where we have custom fields
            fld = New ZalleviaDataField(Me, FieldName, True, SQLDataType, Value)
            Fields.Add(fld, FieldName)
        Else
            ' For an existing field, SQLDataType is ignored and only the value is set.
            SetValue(FieldName, Value)
        End If
    End Sub
#End Region

#End Region

#Region "Private Member Variables"
    'this is used to keep track of the key counter for new subtype records 
#End Region

#Region "Private Functions"
    Private Function CheckRecordStatus( _
        ByVal lEntityID As Long, _
        ByRef sError As String, _
        ByRef bIsAudit As Boolean, _
        ByVal dtRecordCreated As Date, _
        ByVal sFieldsToCheck As String, _
        ByVal ChangeType As PendingChangeUpdateType, _
        ByVal lRecordID As Long) As Boolean
        Dim dr As IDataReader
        Dim strQuery As String

        'first check required fields at the entity level
        strQuery = "spGetRequiredFields " & _application.UserCredentials.EntitiesDatabase & ".dbo.," & _
                    lEntityID.ToString
        Try
            ' CloseConnection means closing the reader in Finally also releases the
            ' connection.
            dr = _dataAction.ExecuteDataReader(strQuery, CommandBehavior.CloseConnection)
            If dr.Read Then

                ' Messages are appended with a leading newline, so an error text built up by
                ' the caller keeps growing. Any non-empty result makes the function return
                ' False.
                If CBool(dr.Item("RequiredAtEntity")) Then
                    If sFieldsToCheck = "" Then
                        sError = sError & vbCrLf & CultureUtility.GetCultureLocal(97, "", _userCredentials)
                    End If

                    If lRecordID < 1 Then
                        sError = sError & vbCrLf & CultureUtility.GetCultureLocal(120, "", _userCredentials)
                    End If

                End If

                ' A creation date of 1 January 1900 is treated as "record not yet created" for
                ' this check.
                If CBool(dr.Item("RequiredAtEntityFieldSets")) AndAlso _
                  dtRecordCreated = DateSerial(1900, 1, 1) Then
                    sError = sError & vbCrLf & CultureUtility.GetCultureLocal(67, "", _userCredentials)
                End If

                ' bIsAudit is always overwritten when a row is read, never left at the
                ' caller's value.
                If CBool(dr.Item("IsAudit")) Then
                    'set flag to true for now indicating this validation takes place later
                    bIsAudit = True
                Else
                    bIsAudit = False
                End If
            Else
                ' When no row comes back, sError is replaced rather than appended to, so any
                ' earlier text is lost.
                sError = CultureUtility.GetCultureLocal(122, "", _userCredentials)
            End If

            'now return how we did.
            CheckRecordStatus = (sError = "")
        Catch ex As Exception
            ' On an exception the result is False even if sError is still empty.
            ExceptionManager.Publish(ex)
            CheckRecordStatus = False
        Finally
            ' dr stays Nothing if the query throws before a reader is returned.
            If Not dr Is Nothing Then
                dr.Close()
                dr.Dispose()
            End If
        End Try
    End Function
#End Region


    ''' <summary>
    ''' Recursive sub that queues the dirty fields of a record and its sub-types
    ''' </summary>
    ''' <param name="RootEntity"></param>
    ''' <param name="ChildEntity"></param>
    ''' <param name="AllowNew"></param>
    ''' <remarks></remarks>
    Private Sub QueueDirtyFields(ByRef RootEntity As MitaNexBase, ByVal ChildEntity As MitaNexBase, Optional ByVal AllowNew As Boolean = False, Optional ByVal ParentEntityID As Long = 0)
        Dim fld As ZalleviaDataFieldBase
        Dim TempField As ZalleviaDataFieldBase
        Dim ChildValue As Object
        Dim NewSubType As MitaNexBase
        Dim CurrentSubType As ZalleviaSubTypeBase
        Dim RootRecordID As Long

        Try

            ' Each new, unsaved record visited with AllowNew lowers _saveStage by one, so it
            ' gets its own negative key. Starting from 0, the first new child gets -1 and the
            ' next gets -2, and no negative key can clash with a saved RecordID of 1 or more.
            If AllowNew AndAlso ChildEntity.RecordID < 1 Then
                'decrement the ID
                _saveStage -= 1
            End If

            For Each fld In ChildEntity.Fields
                With fld
                    If .IsDirty Then
                        'add a new subtype record
                        If fld.EmbeddedObjectExists Then
                            ' An embedded object is flattened into one detail row per dirty
                            ' inner field, named "Outer.Inner". The outer field's own value is
                            ' not queued.
                            For Each TempField In fld.EmbeddedObject.Fields
                                If TempField.IsDirty Then
                                    NewSubType = RootEntity.SubTypes("RecordFieldDetails").Add
                                    If AllowNew Then
                                        If ChildEntity.RecordID < 1 Then
                                            ' The record has no database RecordID yet, so the
                                            ' current negative counter is used as
                                            ' ParentRecordID. That groups all detail rows of
                                            ' this new record under one shared key.
                                            NewSubType.SetValue("ParentRecordID", _saveStage)
                                        Else
                                            NewSubType.SetValue("ParentRecordID", ChildEntity.RecordID)
                                        End If
                                        NewSubType.SetValue("EntityDocumentID", ChildEntity.EntityID)
                                        NewSubType.SetValue("ParentEntityID", ParentEntityID)
                                    Else
                                        ' Rows queued for the top record (AllowNew False)
                                        ' carry EntityDocumentID -1 and get no ParentRecordID
                                        ' or ParentEntityID.
                                        NewSubType.SetValue("EntityDocumentID", -1)
                                    End If
                                    ChildValue = TempField.Value
                                    ' A Nothing value is queued as an empty string, so the
                                    ' Value column always receives a string.
                                    If ChildValue Is Nothing Then
                                        ChildValue = ""
                                    End If
                                    NewSubType.SetValue("FieldName", fld.Name & "." & TempField.Name)
                                    NewSubType.SetValue("Value", ChildValue)
                                    NewSubType = Nothing
                                End If
                            Next
                        Else
                            ChildValue = .Value
                            If ChildValue Is Nothing Then
                                ChildValue = ""
                            End If
                            NewSubType = RootEntity.SubTypes("RecordFieldDetails").Add
                            If AllowNew Then
                                If ChildEntity.RecordID < 1 Then
                                    NewSubType.SetValue("ParentRecordID", _saveStage)
                                Else
                                    NewSubType.SetValue("ParentRecordID", ChildEntity.RecordID)
                                End If
                                NewSubType.SetValue("EntityDocumentID", ChildEntity.EntityID)
                                NewSubType.SetValue("ParentEntityID", ParentEntityID)
                            Else
                                NewSubType.SetValue("EntityDocumentID", -1)
                            End If

                            NewSubType.SetValue("FieldName", .Name)
                            NewSubType.SetValue("Value", ChildValue)
                            NewSubType = Nothing
                        End If
                    End If
                End With
            Next
            'Saving those sub type records which are open in the 
            'sub type grid because RecordID in sub type table will 
            'be -1 and this RecordID will not be available in
            'RecordFieldDetails
            For Each CurrentSubType In ChildEntity.SubTypes
                ' This runs after the field loop, so for a new record it reads the counter
                ' value already taken at the top. Sub-records therefore point at the same
                ' negative key that this record's own detail rows used.
                If ChildEntity.RecordID < 1 Then
                    RootRecordID = _saveStage
                Else
                    RootRecordID = ChildEntity.RecordID
                End If
                If CurrentSubType.IsDirty Then
                    ' RootEntity is passed on unchanged, so every level of recursion adds its
                    ' rows to the one RecordFieldDetails collection of the top record.
                    QueueDirtySubTypeEntities(RootEntity, CurrentSubType, RootRecordID)
                End If
            Next
        Catch ex As Exception
            ' Errors are published with the entity name and RecordID, then swallowed rather
            ' than rethrown. Rows queued before the failure stay in RecordFieldDetails.
            Dim Exp As New Exception(ChildEntity.EntityName & " " & _
                ChildEntity.RecordID.ToString, ex)
            ExceptionManager.Publish(Exp)
        End Try
    End Sub

    ''' <summary>
    ''' This function saves those sub types which are in edit state 
    ''' in the sub type grid.
    ''' Value of RecordID for new sub type records will be -1 so in that 
    ''' case RootRecordID will contain the negative incremental value
    ''' </summary>
    ''' <param name="RootEntity"></param>
    ''' <param name="SubTypeToBeSaved"></param>
    ''' <param name="RootRecordID"></param>
    ''' <remarks></remarks>
    Private Sub QueueDirtySubTypeEntities(ByRef RootEntity As MitaNexBase, ByVal SubTypeToBeSaved As ZalleviaSubTypeBase, Optional ByVal RootRecordID As Long = 0)
        Dim SubRecord As MitaNexBase
        'Save child records for each subtype
        For Each SubRecord In SubTypeToBeSaved
            ' Only dirty sub-records are queued. Each is walked with AllowNew True, and
            ' RootRecordID is passed into the ParentEntityID parameter of that call.
            If SubRecord.IsDirty Then
                'Start recursion on child subtype record
                QueueDirtyFields(RootEntity, SubRecord, True, RootRecordID)
            End If
        Next
    End Sub

#Region "Public Properties"
    Public Overrides ReadOnly Property SubTypes() As ZalleviaSubTypes
        Get
            'Sub types are loaded lazily, when requested, so that they are not
            'loaded during initial load. That either wastes time/space when HasSubTypes
            'is true but no data has been requested or it results in unnecessary SQL
            'calls when HasSubTypes is false.

            If _subTypeList Is Nothing Then
                LoadSubTypes()
            End If
            Return _subTypeList
        End Get
    End Property

#End Region


#Region "Validation"
    ''' <summary>
    ''' Verify a record before save and delete operations
    ''' </summary>
    ''' <param name="AllowGUI">True to display visual messages to the user, false to hide them</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function VerifyObject(ByVal AllowGUI As Boolean) As Boolean

        Dim bResult As Boolean
        Dim verifier As IZalleviaVerify
        Dim sError As String

        'sub-types are verified by the base object
        If Me.SubTypeLevel > 0 Then
            ' For sub-types this returns True without running any verifier.
            Return True
        End If

        verifier = Me.GetVerifyObject

        If verifier Is Nothing Then
            ' An entity with no configured verify plug-in always passes verification.
            Return True
        End If
        bResult = verifier.VerifyRecord(Me, sError)
        ' sError starts as Nothing and Len(Nothing) is 0. A verifier that fails without a
        ' message still leaves a localized last error, and the user error is cleared.
        If Len(sError) <= 0 AndAlso Not bResult Then
            SetLastError(CultureUtility.GetCultureLocal(137, "", _userCredentials))
            SetLastUserError("")
        End If

        Return bResult

    End Function

    ''' <summary>
    ''' Ensures that a message is broadcast for an entity if its variable is set.
    ''' </summary>
    ''' <remarks>This method broadcasts an integration message for this Generic Entity. Integration messages
    ''' can be received programmatically by a GUI application or toolbar add-in. They enable real-time data syncrhonization
    ''' to occur between multiple Zallevia Applications. The format of the message is as follows:
    ''' System.Entity.OperationType.RecordID.PrimaryKeyValue, where:
    ''' - System is the name of the call Zallevia integration system name, typically Zallevia.
    ''' - Entity is the name of the entity affected by the message, such as Companies.
    ''' - OperationType indicates if the record was saved (add or modify) or deleted.
    ''' - RecordID holds the record ID of the affected record
    ''' - PrimaryKeyValue is the value of the record's name field (typically FirstName or CompanyName)
    ''' </remarks>
    Protected Overrides Sub BroadcastChange()

        'Cannot broadcast unless the associated Application is set
        If _application Is Nothing Then
            Throw New InvalidOperationException(CultureUtility.GetCultureLocal(164))
        End If

        'if the flag has been set to false, then do nothing
        If _application.GlobalBroadcastChangeFlag = False Then Exit Sub


        Dim sMessage As String
        Dim sKey As String
        Dim f As ZalleviaDataFieldBase

        sKey = ""
        ' Only the first name field is used. If its value is Nothing, the key stays empty and
        ' the message ends with a trailing dot.
        For Each f In Fields
            If f.IsNameField Then
                If f.Value Is Nothing Then Exit For
                sKey = f.Value.ToString
                Exit For
            End If
        Next

        If _isCreatePending Then
            sMessage = "ADD"
        ElseIf _deleteStarted Then
            sMessage = "DELETE"
        Else
            sMessage = "MODIFY"
        End If

        'the userecords collection is not passed as a param in the message. Instead, each client can
        'capture the integration message as if it were a record added/changed event. If the message received is
        'a record added/changed event, then the GUI needs to check its userecords collection for all like this RecordID.
        Try
            ' For example, RecordID 42 with the name field set to "North" on the Companies
            ' entity gives "MODIFY.42.North", sent on "ZALLEVIA.COMPANIES".
            sMessage = sMessage & "." & RecordID.ToString & "." & sKey
            _application.GlobalMessageCoordinator.SendMessage(Nothing, "ZALLEVIA." & UCase(EntityName), sMessage)
        Catch ee As Exception
            ' A failed send is published and swallowed, so broadcasting never raises to the
            ' caller.
            ExceptionManager.Publish(ee)
        End Try
    End Sub

    Protected Overridable Function FireEvent(ByVal EventName As String) As Boolean

        Dim sError As String
        Dim bResult As Boolean

        'If we are running in console mode (ie without the normal toolbar-integrated UI) then the event
        'pipeline will not process events properly. The pipeline has to do with SendKeys calls that drive the UI.
        'In this case, the application's command-line loadsettings action can be used to configure that this flag is enabled.

        'Cannot fire events unless the associated Application is set
        If _application Is Nothing Then
            Throw New InvalidOperationException(CultureUtility.GetCultureLocal(164))
        End If


        If Not _application.GlobalFireEventsFlag Then
            'if we're not supposed to fire events because we're in console mode, then we don't doing anything
            Return True
        End If

        ' Sub-type records report success without any event being fired.
        If Me.SubTypeLevel > 0 Then
            'firing events for subtypes at this time turns out to be a really bad idea
            Return True
        End If

        'fire the event
        bResult = GetEventFire.FireEntityEvent(EventName, Me, sError)
        ' The pipeline's own error text becomes the last error, while the user sees a
        ' localized generic message.
        If Not bResult Then
            'an error occured
            SetLastError(sError)
            SetLastUserError(CultureUtility.GetCultureLocal(115, "", _userCredentials))
        End If

        Return bResult

    End Function

    Protected Overridable Function FireValidationEvent(ByVal EventName As String, ByRef ValidationMessage As String) As Boolean

        'If we are running in console mode (ie without the normal toolbar-integrated UI) then the event
        'pipeline will not process events properly. The pipeline has to do with SendKeys calls that drive the UI.
        'In this case, the application's command-line loadsettings action can be used to configure that this flag is enabled.

        If _application Is Nothing Then
            Throw New InvalidOperationException(CultureUtility.GetCultureLocal(164, _application.UserCredentials.CultureID, _application.UserCredentials))
        End If

        If Not _application.GlobalFireEventsFlag Then
            'if we're not supposed to fire events because we're in console mode, then we don't doing anything
            Return True
        End If


        'fire the event
        Return GetEventFire.FireEntityValidationEvent(EventName, Me, ValidationMessage)

    End Function



    Private ReadOnly Property GetEventFire() As ZalleviaEventFire
        Get
            ' Created once on first use and reused for the life of this record. It needs
            ' _application to be set.
            If _eventFire Is Nothing Then
                _eventFire = New ZalleviaEventFire(_application.UserCredentials)
            End If
            Return _eventFire
        End Get
    End Property



#End Region

    ''' <summary>
    ''' Both getter and setter act on the application-wide flag, so changing it affects every
    ''' record sharing the same application.
    ''' </summary>
    Public Overloads Overrides Property BroadcastState() As Boolean
        Get
            Return _application.GlobalBroadcastChangeFlag
        End Get
        Set(ByVal State As Boolean)
            'we need to actually set the Message Coordinator state to reflect the current
            'broadcast state and not just the record state.
            _application.GlobalBroadcastChangeFlag = State
        End Set
    End Property

    Public Overrides Sub ClearDirtyFlags()
        Dim fld As ZalleviaDataFieldBase
        Dim st As ZalleviaSubTypeBase
        For Each fld In Me.Fields
            fld.ClearDirty()
        Next
        ' Reading SubTypes here triggers the lazy load if the sub-types were not loaded yet.
        For Each st In Me.SubTypes
            st.ClearDirtyFlags()
        Next
        ' After this the record counts as existing and unchanged.
        Me.IsNewRecord = False
    End Sub
    ''' <summary>
    ''' Returns the verify object configured for the entity, which provides custom validation.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides ReadOnly Property GetVerifyObject() As IZalleviaVerify
        Get

            Dim IZalleviaVerify As IZalleviaVerify
            Dim ePlugIn As EntityPlugIn

            'Get any existing plug-ins. The verify object is a class that implements the IZalleviaVerify interface
            'and is used to provided custom validation
            ePlugIn = _entityInfo.GetEntityPlugIn(EntityPlugInType.VerifyObject, True)

            ' An empty assembly name or class name means no custom validation is configured.
            If ePlugIn.AssemblyName = "" OrElse ePlugIn.ClassName = "" Then
                Return Nothing
            End If
            ' A new verifier instance is created on every call. The object handle returned by
            ' Activator is unwrapped before the cast.
            IZalleviaVerify = CType(Activator.CreateInstance(ePlugIn.AssemblyName, _
                                                        ePlugIn.ClassName).Unwrap, _
                                                        IZalleviaVerify)
            Return IZalleviaVerify

        End Get

    End Property


    ''' <summary>
    ''' Directory in which this Entity object is cached, locally on the disk.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>This property can be set by code to use another directory besides
    ''' the default entity directory for any individual record. If no directory is set and the entity has no
    ''' cache directory attribute, a folder below the user's local application data directory is used.</remarks>
    Public Overrides Property CacheDirectory() As String
        Get
            ' The path is computed once and then kept. Setting CacheDirectory to an empty
            ' string forces it to be recomputed on the next read.
            If _cachePath = "" Then
                'need to compute a folder we can write to that has access to
                'first, try the specified cache location for this entity, stored in the attributes
                _cachePath = UCase(_application.GetEntityAttribute(EntityName, "CACHE_DIR"))
                If _cachePath = "" Then
                    'didn't get a location, so use the local application data dir
                    _cachePath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData) & _
                                        "\Zallevia\" & EntityName
                End If


            End If

            Return _cachePath

        End Get
        Set(ByVal Value As String)
            _cachePath = Value
        End Set
    End Property

    ''' <summary>
    ''' Verifies the cache
    ''' </summary>
    ''' <param name="RecordID">Record ID</param>
    ''' <returns>True if the cached file of the record exists and has the current record version</returns>
    Public Overrides ReadOnly Property CacheUpToDate(ByVal RecordID As Long) As Boolean
        Get
            Dim xmlr As XmlTextReader
            Dim strFileName As String

            If Directory.Exists(CacheDirectory) Then
                'we have a chance here
                strFileName = CacheDirectory & "\" & RecordID.ToString & ".xml"
                If Not File.Exists(strFileName) Then
                    Return False
                Else
                    Try
                        xmlr = New XmlTextReader(strFileName)
                        Return IsCacheVersionCurrent(xmlr)
                    Catch ex As Exception
                        ' Publish the exception.
                        ExceptionManager.Publish(ex)
                        Return False
                    Finally
                        If Not xmlr Is Nothing Then
                            xmlr.Close()
                        End If
                    End Try
                End If
            Else
                'directory does not exist, so no cache
                Return False
            End If

        End Get
    End Property
    Private Function IsCacheVersionCurrent(ByVal xtr As XmlTextReader) As Boolean
        Dim versionStr As String
        Dim version As Integer

        Try
            'find the record element
            xtr.MoveToContent()

            If Not xtr Is Nothing Then

                ' check version of the record
                versionStr = xtr.GetAttribute(StringDecoder.Decode("ᒿᒮᒻᒼᒲᒸᒷ"))

                ' if this attribute doesn't exist, then
                ' the XML is from a previous version of Zallevia.  
                If Not IsNumeric(versionStr) Then
                    Return False 'old version
                Else
                    version = CInt(versionStr)
                    ' Only an exact match with GetLatestRecordVersion counts as current. Both
                    ' older and newer versions return False.
                    If version <= 0 Then
                        Return False 'unsupported version
                    ElseIf version = Me.GetLatestRecordVersion Then
                        Return True 'current version
                    Else
                        Return False
                    End If
                End If
            Else
                'could not read the XML file, so cache is invalid
                Return False
            End If
        Catch ex As Exception
            ' Publish the exception.
            ExceptionManager.Publish(ex)
            Return False
        End Try

    End Function
    Public Overrides WriteOnly Property UseCache() As Boolean
        Set(ByVal Value As Boolean)
            If Value Then
                ' This setter only ever writes 2 or 1 into m_UseCache.
                m_UseCache = 2
            Else
                m_UseCache = 1
            End If
        End Set
    End Property

    Private Sub SaveToCache()

        Dim sPath As String
        Dim sCacheFile As String

        If m_UseCache = 2 Then
            sPath = Me.CacheDirectory
            Try
                ' CreateDirectory does nothing if the folder already exists. Any failure while
                ' writing the cache is published and does not stop the caller.
                Directory.CreateDirectory(sPath)
                sCacheFile = sPath & "\" & RecordID.ToString & ".xml"
                SaveToFile(sCacheFile)

            Catch ex As Exception
                ' Publish the exception.
                ExceptionManager.Publish(ex)
            End Try
        End If
    End Sub

    Private Function LoadFromCache(Optional ByVal xtr As XmlTextReader = Nothing) As Boolean

        Dim parser As XMLParser

        If xtr Is Nothing Then
            Try
                ' A failed file load returns False before the dirty flags are cleared.
                Me.Load(Me.CacheDirectory & "\" & RecordID.ToString & ".xml")

            Catch ex As Exception
                ' Publish the exception.
                ExceptionManager.Publish(ex)
                Return False

            End Try
        Else
            'We are loading the GE from the record in XML format. 
            'We create XMLParser object and set the properties
            'After setting the properties, we call LoadGEFromXMLReader function to 
            'load the GE from the record in XML format.
            'If some errors are found in reading from XMLReader then the function sets the error messages and
            'returns False which we have then captured in calling function
            parser = New XMLParser()
            If Not IsNothing(Me.Application) Then
                parser.UserCredential = Me.Application.UserCredentials
            End If
            ' The parser reports its own errors. Here False is just passed back to the caller.
            If Not parser.LoadGEFromXMLReader(xtr, Me) Then
                Return False
            End If
        End If

        ' Dirty flags are cleared after loading, so loaded values are not queued as changes on
        ' the next save.
        ClearDirtyFlags()

        Return True

    End Function

    Private Sub ClearSubTypes()
        Dim st As ZalleviaSubTypeBase
        ' Enumerating SubTypes loads them first if needed, only to clear them.
        For Each st In Me.SubTypes
            st.Clear()
        Next
    End Sub
#Region "Transaction Management"


    ''' <summary>
    ''' Begins the transaction on the entity level and on the SQL server level using the datasource's transaction 
    ''' </summary>
    ''' <returns>Returns the transaction ID if it is successful. If the function fails, empty string is returned</returns>
    ''' <remarks> Calling Begin more than once is allowed only if the transaction ID is same. Multiple
    ''' transactions on different threads are supported with this method. Each thread can have one transaction open at a time,
    ''' however transaction IDs must match. If begin transaction is called on the same thread again, with a different transaction ID,
    ''' then an MitaNexTransactionMismatchException will be raised.
    ''' When calling BeginTransaction, the caller may either specify a specific transaction ID, or pass an empty
    ''' string. In the latter case, a unique transaction identifier will automatically be generated and returned for you.</remarks>        
    Public Overloads Overrides Function BeginTransaction(ByVal TransactionID As String) As String
        ' If we are already in a transaction, the transaction IDs must match.
        If (Not TransactionID Is Nothing AndAlso TransactionID <> "") AndAlso CurrentTransactionID <> "" AndAlso CurrentTransactionID <> TransactionID Then
            ' The mismatch is raised only when both the requested ID and the current ID are
            ' non-empty and differ. A Nothing or empty ID skips the check.
            Throw New MitaNexTransactionMismatchException(CurrentTransactionID, TransactionID)
        End If
        ' otherwise, start the transaction (specifying true to start or join the SQL transaction at the database level.            
        Return SetupTransaction(True, TransactionID)
    End Function
    ''' <summary>
    ''' Commits the transaction at the entity level and SQL level.
    ''' </summary>
    ''' <returns>  Returns TRUE in case of successful transaction and
    ''' FALSE in case of error </returns>
    ''' <remarks>   Calling Commit without a transaction ID in place will cause the current
    ''' transaction (if any) to be completed. If a transaction is already registered with the data source for a specific
    ''' transaction ID, then your call to either Commit or Rollback must specify the same transaction ID. As such, this 
    ''' method is most useful for GUI applications where you are not using begin/commit/rollback across multiple methods.
    '''  </remarks>
    Public Overrides Function CommitTransaction() As Boolean

        Dim strStack As String

        'get the stack id of the current stack
        strStack = CurrentTransactionID

        ' The ID was read into strStack before FinishTransaction runs, so the check below uses
        ' the ID that was in effect at commit time.
        If FinishTransaction(True, CurrentTransactionID, True, False) Then
            If strStack.Length > 0 Then
                ' While the data source still reports the SQL transaction as open, finalizing
                ' is deferred and only flagged through _isCompleted.
                If _dataAction.InTransaction(strStack) = False Then
                    'if we are done with the physical SQL transaction, call FinalizeTransaction
                    FinalizeTransaction()
                Else
                    'ok, we can't finalize yet. Set the flag to let finalize the transaction later
                    _isCompleted = True
                End If
            Else
                'When there is no transaction ID, it indicates that transaction did not start from this 
                'level instead it is started from client code. So when we try to commit transaction for a generic entity 
                'we set _isCreatePending to False and ObjectDataForTransactionRollback to empty sting.
                'That way if commit fails we don't send rollback message from entity level as client code will
                'handle start/commit/rollback of transaction
                _isCreatePending = False
                ' Clearing the saved XML snapshot means later comparisons see no stored state
                ' from before this transaction.
                ObjectDataForTransactionRollback = ""
            End If
            Return True
        End If
        ' On failure none of the pending flags are touched, so rollback state from this level
        ' is kept.
        Return False
    End Function

#End Region

End Class
#End Region
