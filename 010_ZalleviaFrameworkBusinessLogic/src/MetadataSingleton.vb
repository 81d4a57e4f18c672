Imports System.Security
Imports Zallevia.Framework.DataServices
''/ <summary>
''/ Creates a singleton object to hold the metadata.
''/ </summary>
''/ <remarks></remarks>
Public NotInheritable Class MetadataSingleton
    ''/ <summary>
    ''/ DataSet which holds the metadata for the entities.   
    ''/ DataSet has an internal format.
    ''/ </summary>
    ''/ <remarks></remarks>
    Private Shared m_UserCredential As UserCredentials

    Private m_tblMetadata As DataSet

    Private Shared ms_instance As New MetadataSingleton
    ''' <summary>
    ''' True once a load has succeeded. Instance(True) sets it back to False so that the
    ''' next getMetadataDataSet call reloads.
    ''' </summary>
    Private Shared m_reloading As Boolean = False

    Private Shared m_readwritelock As New Object
    Public Shared ReadOnly Property Instance() As MetadataSingleton
        Get
            Return Instance(False)
        End Get
    End Property


    Public Shared ReadOnly Property Instance(ByVal reload As Boolean) As MetadataSingleton
        Get
            'Only reload once when a cache clear happens.  So, if multiple reads are against the table prior to reloading, the table
            'will only get reloaded once.  This is an issue for entities  which are very slow to load.
            If reload Then
                SyncLock m_readwritelock
                    m_reloading = False 'this will force one reload
                End SyncLock
            End If
            Return ms_instance
        End Get
    End Property

    ''/ <summary>
    ''/ Returns the DataSet which holds the metadata for the entities.   
    ''/ </summary>
    ''/ <param name="UserCredential">UserCredentials.</param>
    ''/ <remarks></remarks>
    Friend Function getMetadataDataSet(ByVal UserCredential As UserCredentials) As DataSet
        ' Loads all metadata from db if it hasn't been done yet
        ' Should be locked in a high-use, low-update scenario
        ' otherwise read-write lock needed

        SyncLock m_readwritelock
            ' Unlike the culture string cache, every call takes the lock, even after the data
            ' is loaded.
            If Not m_reloading Then
                Try
                    Dim c As New MetadataSchemaBuilder
                    m_tblMetadata = c.GetMetadataDataSet(UserCredential)
                    c = Nothing
                    ' Set only after a load, so a failed load is tried again by the next caller.
                    m_reloading = True
                Catch ex As Exception
                    Throw
                End Try
            End If
        End SyncLock

        Return m_tblMetadata
    End Function

    Private Function getMetadataDataTable(ByVal UserCredential As UserCredentials) As DataTable
        ' Loads all metadata from db if it hasn't been done yet
        ' Should be locked in a high-use, low-update scenario
        ' otherwise read-write lock needed

        If getMetadataDataSet(UserCredential) Is Nothing Then Return Nothing
        Return m_tblMetadata.Tables(0)
    End Function



    ''/ <summary>
    ''/ Overloaded function so that we could use the 'UserCredential.EntitiesDatabase' instead of CURRENT_ENTITIES_DATABASE_SCHEMA
    ''/ </summary>
    ''/ <param name="EntityName">String - name of the entity.</param>
    ''/ <param name="UserCredential">UserCredentials.</param>
    ''/ <remarks></remarks>
    Public Function EntityMetaData(ByVal EntityName As String, _
                                   ByVal UserCredential As UserCredentials) As EntityLevelMetaData
        ' This field is shared across all callers. The most recent non-null credential wins,
        ' and it is what the UserCredentials property returns.
        If UserCredential IsNot Nothing Then m_UserCredential = UserCredential
        Dim tmpMetaDataData As EntityLevelMetaData
        Try
            tmpMetaDataData = New EntityLevelMetaData(EntityName, Instance.getMetadataDataTable(UserCredential), UserCredential)
        Catch
            ' Reached on any failure to build the entry. The database is queried for the name
            ' so that a reload happens only for names that exist.
            Dim sSQL As String = StringDecoder.Decode("ᒼᒮᒵᒮᒬᒽᒉᒲᒭᒉᒯᒻᒸᒶᒉ") & UserCredential.EntitiesDatabase & StringDecoder.Decode("ᒗᒗᓟᓠᒮᓗᓝᓒᓝᓒᓎᓜᒉᓀᒱᒮᒻᒮᒉᒷᓊᓖᓎᒦᒐ") & EntityName.Replace(StringDecoder.Decode("ᒐ"), StringDecoder.Decode("ᒐᒐ")) & StringDecoder.Decode("ᒐ")
            Dim oAction As New Zallevia.Framework.DataServices.DataAction(UserCredential)
            Dim oData As DataTable
            oData = oAction.GetDataTable(sSQL, IZalleviaDataAction.DSLCacheSetting.Read)
            If oData.Rows.Count > 0 Then
                'The name passed is valid, but we couldn't find it in the cache.  - force a cache reload
                tmpMetaDataData = New EntityLevelMetaData(EntityName, Instance(True).getMetadataDataTable(UserCredential), UserCredential)
            Else
                'The entity name passed in is NOT valid.
                Throw
            End If
        End Try
        Return tmpMetaDataData
    End Function


    ''/ <summary>
    ''/ Overloaded function so that we could use the 'UserCredential.EntitiesDatabase' instead of CURRENT_ENTITIES_DATABASE_SCHEMA
    ''/ </summary>
    ''/ <param name="EntityID">Long - ID of the entity.</param>
    ''/ <param name="UserCredential">UserCredentials.</param>
    ''/ <remarks></remarks>
    Public Function EntityMetaData(ByVal EntityID As Long, _
                                   ByVal UserCredential As UserCredentials, Optional ByVal ForceRefresh As Boolean = False) As EntityLevelMetaData
        If UserCredential IsNot Nothing Then m_UserCredential = UserCredential
        Dim tmpMetaData As EntityLevelMetaData
        Try
            ' Determine if in metadata
            Dim tmpEntityRow As DataRow = Nothing
            ' The flag is needed because a loop that ends without a match still leaves
            ' tmpEntityRow holding the last row scanned.
            Dim blnIsInTable As Boolean = False
            ' Linear scan of table 0. On the retry pass, Instance(ForceRefresh) clears the
            ' load flag, so that call reloads before scanning.
            For Each tmpEntityRow In Instance(ForceRefresh).getMetadataDataTable(UserCredential).Rows()
                If CLng(tmpEntityRow(StringDecoder.Decode("ᒲᒭ"))) = EntityID Then
                    blnIsInTable = True
                    Exit For
                End If
            Next
            ' If in DB, let constructor get it
            If blnIsInTable AndAlso tmpEntityRow IsNot Nothing Then
                tmpMetaData = New EntityLevelMetaData(tmpEntityRow, Instance.getMetadataDataTable(UserCredential), UserCredential)
            Else
                If Not ForceRefresh Then
                    'If not forcing a refresh call this procedure recursively to force a refresh of the metadata once here.
                    tmpMetaData = EntityMetaData(EntityID, UserCredential, True)
                Else
                    tmpMetaData = Nothing
                End If
            End If
        Catch
            ' Any exception, including one raised during a reload, becomes a Nothing result
            ' instead of an error.
            tmpMetaData = Nothing
        End Try
        Return tmpMetaData
    End Function

    ''/ <summary>
    ''/ Accessor methods for the object wide reference to the UserCredentials object
    ''/ </summary>
    ''/ <value></value>
    ''/ <remarks></remarks>
    Public Shared ReadOnly Property UserCredentials() As UserCredentials
        Get
            ' Nothing until some EntityMetaData call has passed a non-null credential.
            If (Not m_UserCredential Is Nothing) Then
                Return m_UserCredential
            Else
                Return Nothing
            End If
        End Get
    End Property

    Private Sub New()
        ' Exists only to defeat instantiation
    End Sub

End Class
