' Caches object repository metadata by object ID in two layers. The first is a DataTable of all
' metadata rows loaded by one stored procedure and keyed on the ID column. The second is a
' dictionary of ObjectRepositoryMetaDataEntry wrappers built from those rows on demand.
' GetObjectEntry checks the dictionary, then the table, then fetches the single row from the
' database and appends it to the table. Changing ObjectContextID or calling ClearCache drops both
' layers, so the next lookup reloads. Errors are published through ExceptionManager and swallowed,
' so callers get Nothing or False instead of exceptions.
Option Explicit On

Imports Zallevia.Framework
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.ObjectRepository.clsObjectRepository
Imports Zallevia.Framework.ObjectRepository.ObjectRepositoryMetaDataEntry

Public Class ObjectRepositoryMetaDataCache

    ''' <summary>
    ''' The shared instance handed out by Instance; later calls return it and do not use their
    ''' DataAction argument.
    ''' </summary>
    Private Shared m_Instance As ObjectRepositoryMetaDataCache
    ''' <summary>
    ''' Guards only the creation of the shared instance; the cache contents are guarded by mLock.
    ''' </summary>
    Private Shared m_LockCache As New Object()
    ''' <summary>
    ''' -1 means no context has been set, so any other first value clears the cache.
    ''' </summary>
    Private m_ContextID As Long = -1
    Private m_CacheTable As New Dictionary(Of Long, ObjectRepositoryMetaDataEntry)
    ''' <summary>
    ''' Nothing means the bulk table is not loaded; the next GetObjectEntry reloads it.
    ''' </summary>
    Private mdtCache As DataTable
    Private mDataAction As DataAction

    Public Sub New(ByVal DataAction As DataAction)
        MyBase.new()
        mDataAction = DataAction
    End Sub

    ''' <summary>
    ''' The check is repeated inside the lock so that two threads racing on the first call create
    ''' only one instance.
    ''' </summary>
    Public Shared Function Instance(ByVal DataAction As DataAction) As ObjectRepositoryMetaDataCache
        If (m_Instance Is Nothing) Then
            SyncLock m_LockCache
                If (m_Instance Is Nothing) Then
                    m_Instance = New ObjectRepositoryMetaDataCache(DataAction)
                End If
            End SyncLock
        End If
        Return m_Instance
    End Function

    Public Property ObjectContextID() As Long
        Get
            Return m_ContextID
        End Get
        Set(ByVal Value As Long)
            ' Setting the current value keeps the cache; for example, 5 then 5 keeps it, while 5
            ' then 6 clears it.
            If Value <> m_ContextID Then
                m_ContextID = Value
                ClearCache()
            End If
        End Set
    End Property

    Public Sub ClearCache()
        Try
            SyncLock mLock
                m_CacheTable.Clear()
                mdtCache = Nothing
            End SyncLock
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Guards m_CacheTable and mdtCache. SyncLock can be re-entered by the thread holding it, so
    ''' RemoveObject can call RefreshDataTableCache while still locked.
    ''' </summary>
    Private mLock As New Object

    ''' <summary>
    ''' Only acts when the ID is in the dictionary; an ID present only in the table leaves
    ''' everything unchanged. On removal the whole table is reloaded past the data-layer cache, so
    ''' later lookups see current database rows.
    ''' </summary>
    Public Sub RemoveObject(ByVal ObjectID As Long)
        Try
            If ContainsObject(ObjectID) Then
                SyncLock mLock
                    ' Checked again under the lock because another thread may have removed the ID
                    ' after the first check.
                    If ContainsObject(ObjectID) Then
                        m_CacheTable.Remove(ObjectID)
                        RefreshDataTableCache(True)
                    End If
                End SyncLock
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Checks only the dictionary of built entries, not the bulk table.
    ''' </summary>
    Public Function ContainsObject(ByVal ObjectID As Long) As Boolean
        Dim RetVal As Boolean
        Try
            RetVal = m_CacheTable.ContainsKey(ObjectID)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
        Return RetVal
    End Function


    Public Function GetObjectEntry(ByVal ObjectID As Long) As ObjectRepositoryMetaDataEntry
        Try
            ' IDs of zero or below return Nothing without touching the database.
            If ObjectID > 0 Then
                SyncLock mLock
                    If mdtCache Is Nothing Then
                        RefreshDataTableCache(False)
                    End If
                    If m_CacheTable.ContainsKey(ObjectID) Then
                        Return m_CacheTable.Item(ObjectID)
                    Else
                        ' Find depends on the primary key set in RefreshDataTableCache. If that
                        ' load failed, mdtCache is still Nothing, and the exception here is
                        ' published and Nothing is returned.
                        Dim dr As DataRow = mdtCache.Rows.Find(ObjectID)
                        If dr Is Nothing Then
                            ' Handles rows added after the table was loaded. For example, ID 42
                            ' missing from the table is fetched alone and appended, so the next
                            ' cache miss finds it with Find.
                            dr = GetRowFromDatabase(ObjectID, True)
                        End If
                        If Not dr Is Nothing Then
                            Dim entry As New ObjectRepositoryMetaDataEntry(dr)
                            ' If this ID is already present the entry is replaced, because Add
                            ' would throw on a duplicate key.
                            If m_CacheTable.ContainsKey(ObjectID) Then
                                m_CacheTable.Item(ObjectID) = entry
                            Else
                                m_CacheTable.Add(ObjectID, entry)
                            End If
                            Return entry
                        End If
                    End If
                End SyncLock
            Else
                Return Nothing
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Return Nothing
        End Try
        ' Reached when the database has no row for the ID either.
        Return Nothing
    End Function


    ''' <summary>
    ''' Runs the per-object procedure in the entities database, bypassing the data-layer cache. It
    ''' returns the row from that query, not the copy appended to mdtCache, so the new entry wraps
    ''' the query's row.
    ''' </summary>
    Private Function GetRowFromDatabase(ByVal ObjectID As Long, ByVal AddToDataTable As Boolean) As DataRow
        Try
            Dim sSQL As String
            sSQL = mDataAction.UserCredentials.EntitiesDatabase & ".spApp_ObjectRepositoryGet " & ObjectID
            Dim dt As DataTable = mDataAction.GetDataTable(sSQL, IZalleviaDataAction.DSLCacheSetting.BypassCache)
            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                If AddToDataTable AndAlso mdtCache IsNot Nothing Then
                    Dim dr As DataRow = mdtCache.NewRow()
                    ' Copies by column position, so the procedure's columns must be in the same
                    ' order as the bulk table's.
                    For intColumn As Integer = 0 To dt.Columns.Count - 1
                        dr(intColumn) = dt.Rows(0)(intColumn)
                    Next
                    mdtCache.Rows.Add(dr)
                End If
                Return dt.Rows(0)
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Return Nothing
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' BypassCache selects the data-layer cache setting: True forces a fresh read, False may reuse
    ''' a cached result.
    ''' </summary>
    Private Sub RefreshDataTableCache(ByVal BypassCache As Boolean)
        Try
            Dim cols(0) As DataColumn
            Dim sql As String = mDataAction.UserCredentials.EntitiesDatabase & ".spApp_ObjectRepositoryGetAllMetaData"
            SyncLock mLock
                Dim dcs As IZalleviaDataAction.DSLCacheSetting = IZalleviaDataAction.DSLCacheSetting.UseCache
                If BypassCache Then
                    dcs = IZalleviaDataAction.DSLCacheSetting.BypassCache
                End If
                mdtCache = mDataAction.GetDataTable(sql, dcs)
                ' A single-column key on ID lets Rows.Find look rows up by object ID.
                cols(0) = mdtCache.Columns(ID)
                mdtCache.PrimaryKey = cols
            End SyncLock
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
    End Sub

End Class
