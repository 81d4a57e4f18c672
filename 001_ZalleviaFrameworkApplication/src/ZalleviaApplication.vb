Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ObjectRepository

''' <summary>
''' The application object: the entities of the Zallevia database as EntityInfo wrappers, and the
''' application-wide message coordinator. The project imports ValroVan as an alias of this class.
''' </summary>
Public Class ZalleviaApplication
    Private Shared sMessageCoordinator As New ZalleviaMessageCoordinator
    Private Shared sBroadcastChangeFlag As Boolean = True
    Private Shared sFireEventsFlag As Boolean = True

    Private mUserCredentials As UserCredentials
    ''' <summary>
    ''' One wrapper per entity name for the life of this object, so each keeps its own caches.
    ''' </summary>
    Private mEntities As New Dictionary(Of String, EntityInfo)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' Without credentials nothing can be read from the database.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal UserCredentials As UserCredentials)
        mUserCredentials = UserCredentials
    End Sub

    Public ReadOnly Property UserCredentials() As UserCredentials
        Get
            Return mUserCredentials
        End Get
    End Property

    ''' <summary>
    ''' The wrapper of the entity, or Nothing when the metadata holds no such entity (the
    ''' metadata refuses an unknown name with an exception).
    ''' </summary>
    Public ReadOnly Property Entity(ByVal EntityName As String) As EntityInfo
        Get
            Dim ei As EntityInfo = Nothing
            If Not mEntities.TryGetValue(EntityName, ei) Then
                Try
                    ei = New EntityInfo(Me, EntityName)
                Catch
                    Return Nothing
                End Try
                If ei.EntityMetaData Is Nothing Then Return Nothing
                mEntities(EntityName) = ei
            End If
            Return ei
        End Get
    End Property

    Public ReadOnly Property Entities(ByVal EntityName As String) As EntityInfo
        Get
            Return Entity(EntityName)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal EntityName As String) As EntityInfo
        Get
            Return Entity(EntityName)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal EntityID As Long) As EntityInfo
        Get
            Dim ei As New EntityInfo(Me, EntityID)
            If ei.EntityMetaData Is Nothing Then Return Nothing
            Return Entity(ei.EntityName)
        End Get
    End Property

    Public ReadOnly Property GlobalMessageCoordinator() As ZalleviaMessageCoordinator
        Get
            Return sMessageCoordinator
        End Get
    End Property

    ''' <summary>
    ''' Whether saved records announce their changes through the message coordinator; shared by
    ''' every application object of the process.
    ''' </summary>
    Public Property GlobalBroadcastChangeFlag() As Boolean
        Get
            Return sBroadcastChangeFlag
        End Get
        Set(ByVal Value As Boolean)
            sBroadcastChangeFlag = Value
        End Set
    End Property

    ''' <summary>
    ''' Whether entity objects fire their events; turned off for console runs.
    ''' </summary>
    Public Property GlobalFireEventsFlag() As Boolean
        Get
            Return sFireEventsFlag
        End Get
        Set(ByVal Value As Boolean)
            sFireEventsFlag = Value
        End Set
    End Property

    ''' <summary>
    ''' The database name alone; callers add the separator and the object name.
    ''' </summary>
    Public Function GetEntityBaseDatabase(ByVal EntityName As String) As String
        Return Entity(EntityName).BaseDatabase
    End Function

    Public Function GetEntityBaseView(ByVal EntityName As String) As String
        Return Entity(EntityName).BaseView
    End Function

    Public Function GetEntityBaseView(ByVal EntityID As Long) As String
        Return Item(EntityID).BaseView
    End Function

    ''' <summary>
    ''' The FROM source of the one record of a base view whose ID is the Criteria parameter.
    ''' </summary>
    Public Shared Function GetEntityBaseView(ByVal BaseDatabase As String, ByVal BaseView As String, ByVal Criteria As String) As String
        Return BaseDatabase & ".." & BaseView & " WHERE " & Constants.ID_FIELD & "=" & Criteria
    End Function

    ''' <summary>
    ''' -1 for an entity that the metadata does not hold.
    ''' </summary>
    Public Function GetEntityID(ByVal EntityName As String) As Long
        Dim ei As EntityInfo = Entity(EntityName)
        If ei Is Nothing Then Return -1
        Return ei.EntityID
    End Function

    ''' <summary>
    ''' An empty string for an ID that the metadata does not hold.
    ''' </summary>
    Public Function GetEntityName(ByVal EntityID As Long) As String
        Dim ei As EntityInfo = Item(EntityID)
        If ei Is Nothing Then Return ""
        Return ei.EntityName
    End Function

    ''' <summary>
    ''' An empty string when the entity has no such attribute.
    ''' </summary>
    Public Function GetEntityAttribute(ByVal EntityName As String, ByVal AttributeName As String) As String
        Dim attr As EntityAttribute = Entity(EntityName).EntityAttributes(AttributeName)
        If attr Is Nothing Then Return ""
        Return attr.Value
    End Function

    ''' <summary>
    ''' The entity object of the record, made by the entity's data plug-in; -1 for a new record.
    ''' </summary>
    Public Function GetEntityObject(ByVal EntityName As String, ByVal RecordID As Long) As MitaNexBase
        Return Entity(EntityName).GetEntityObject(RecordID)
    End Function

    Public Function GetEntityPermissions(ByVal EntityName As String) As EntityPermissions
        Return Entity(EntityName).GetPermissions()
    End Function

    Public Function GetEntityRecordName(ByVal EntityName As String, ByVal RecordID As Long) As String
        Return Entity(EntityName).GetEntityRecordName(RecordID)
    End Function

    ''' <summary>
    ''' -1 when no record has the name or the lookup fails.
    ''' </summary>
    Public Function GetEntityRecordIDFromRecordName(ByVal EntityName As String, ByVal RecordName As String) As Long
        Return Entity(EntityName).GetRecordIDFromRecordName(RecordName)
    End Function

    Public Function GetEntityDependencies(ByVal EntityName As String, ByVal RecordID As Long) As EntityDependenciesBase
        Return Entity(EntityName).GetEntityDependencies(RecordID)
    End Function

    Public Function GetEntityDependencies(ByVal EntityName As String, ByVal RecordID As Long, ByVal TransactionID As String, ByVal ExcludeForeignKeys As Boolean, ByVal OnlyExistenceCheck As Boolean, ByVal DependenciesTableName As String) As EntityDependenciesBase
        Return Entity(EntityName).GetEntityDependencies(RecordID, TransactionID, ExcludeForeignKeys, OnlyExistenceCheck, DependenciesTableName)
    End Function

    Public Function GetEntityStoredProcedures(ByVal EntityName As String) As EntityStoredProcedures
        Return Entity(EntityName).StoredProcedures
    End Function

    Public Function GetEntityPlugIn(ByVal EntityName As String, ByVal PlugInType As EntityPlugInType, ByVal DownloadObject As Boolean) As EntityPlugIn
        Return Entity(EntityName).GetEntityPlugIn(PlugInType, DownloadObject)
    End Function

    ''' <summary>
    ''' The entity object's own delete rules apply; False when they refuse.
    ''' </summary>
    Public Function DeleteEntityRecord(ByVal EntityName As String, ByVal RecordID As Long) As Boolean
        Return Entity(EntityName).DeleteEntityRecord(RecordID, "")
    End Function

    Public Sub DisplayEntityRecord(ByVal EntityName As String, ByVal RecordID As Long)
        Entity(EntityName).DisplayEntityRecord(RecordID)
    End Sub

    Public Sub DisplayEntityRecord(ByVal EntityName As String, ByVal RecordID As Long, ByVal UseObjectViewer As Boolean, ByVal ParentForm As Form)
        Entity(EntityName).DisplayEntityRecord(RecordID, UseObjectViewer, ParentForm)
    End Sub

    Public Sub DisplayEntityRecord(ByVal GE As MitaNexBase, ByVal UseObjectViewer As Boolean)
        Entity(GE.EntityName).DisplayEntityRecord(GE, UseObjectViewer)
    End Sub

    ''' <summary>
    ''' Lists the records by name; a double-click opens one.
    ''' </summary>
    Public Sub DisplayEntityPopupList(ByVal EntityName As String, ByVal Caption As String, ByVal RecordIDs() As Long)
        Dim ei As EntityInfo = Entity(EntityName)
        Using frm As New Form(), lst As New ListBox()
            frm.Text = Caption
            frm.StartPosition = FormStartPosition.CenterParent
            lst.Dock = DockStyle.Fill
            For Each id As Long In RecordIDs
                lst.Items.Add(New KeyValuePair(Of Long, String)(id, ei.GetEntityRecordName(id)))
            Next
            lst.DisplayMember = "Value"
            AddHandler lst.DoubleClick, Sub() If lst.SelectedItem IsNot Nothing Then ei.DisplayEntityRecord(CType(lst.SelectedItem, KeyValuePair(Of Long, String)).Key, frm)
            frm.Controls.Add(lst)
            LoadBrandIcon(frm, "")
            frm.ShowDialog()
        End Using
    End Sub

    ''' <summary>
    ''' Shows the record in the object viewer, which allows no change.
    ''' </summary>
    Public Sub DisplayReadOnlyObjectViewerDialog(ByVal GE As MitaNexBase, ByVal ParentForm As Form)
        Dim viewer As IZalleviaObjectViewer = CType(Activator.CreateInstance(Constants.IAPTIFY_OBJECTVIEWER_ASSEMBLY, Constants.IAPTIFY_OBJECTVIEWER_CLASS).Unwrap(), IZalleviaObjectViewer)
        viewer.ShowReadOnlyDialog(GE, ParentForm)
    End Sub

    ''' <summary>
    ''' Gives the form the product's icon, or the icon resource of that name.
    ''' </summary>
    Public Sub LoadBrandIcon(ByVal Form As Form, ByVal Name As String)
        If Name = "" Then
            Form.Icon = My.Resources.BrandIcon
        Else
            Form.Icon = CType(My.Resources.ResourceManager.GetObject(Name), Icon)
        End If
    End Sub

    ''' <summary>
    ''' Fetches the object from the object repository, as the entity plug-ins are fetched, and
    ''' creates an instance of the class.
    ''' </summary>
    Public Function CreateInstanceFromRepository(ByVal ObjectName As String, ByVal AssemblyName As String, ByVal ClassName As String) As Object
        If ObjectName <> "" Then Call New ZalleviaObjectRepository(mUserCredentials).RetrieveObjectByName(ObjectName)
        Return Activator.CreateInstance(AssemblyName, ClassName).Unwrap()
    End Function
End Class
