Imports System.Security
Imports Zallevia.Framework.DataServices

''' <summary>
''' Process-wide cache of the culture string metadata. One instance is shared by every caller
''' and every credential.
''' </summary>
Public NotInheritable Class CultureStringMetadataSingleton
    ''/ <summary>
    ''/ DataSet which holds the metadata for CultureString.   
    ''/ </summary>
    ''/ <remarks></remarks>
    Private m_tblMetadata As DataSet
    ''/ <summary>
    ''/ This is the primary table from the m_tblMetadata DataSet
    ''/ </summary>
    ''/ <remarks></remarks>

    Private m_tmpdvMetaData As DataView

    Private Shared ms_instance As New CultureStringMetadataSingleton

    ''' <summary>
    ''' True once a load has succeeded. Setting it back to False makes the next
    ''' getMetadataDataSet call load again.
    ''' </summary>
    Private Shared m_reloading As Boolean = False

    Private Shared m_readwritelock As New Object

    Public Shared ReadOnly Property Instance() As CultureStringMetadataSingleton
        Get
            Return Instance(False)
        End Get
    End Property

    ''' <summary>
    ''' Passing True only clears the flag. The load itself waits for the next getMetadataDataSet
    ''' call, so many reload requests made before then still cause a single load.
    ''' </summary>
    Public Shared ReadOnly Property Instance(ByVal reload As Boolean) As CultureStringMetadataSingleton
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
    ''/ Returns the DataSet which holds the metadata for CultureString.   
    ''/ </summary>
    ''/ <param name="UserCredential">UserCredentials.</param>
    ''/ <remarks></remarks>
    Friend Function getMetadataDataSet(ByVal UserCredential As UserCredentials) As DataSet
        ' Loads all metadata from db if it hasn't been done yet
        ' Should be locked in a high-use, low-update scenario
        ' otherwise read-write lock needed

        If m_reloading Then
            ' Once a load has succeeded, this path returns without taking the lock.
            Return m_tblMetadata
        End If

        SyncLock m_readwritelock
            ' The flag is checked again inside the lock, so threads that queued while another
            ' thread was loading do not load a second time.
            If Not m_reloading Then
                Try
                    ' Cleared first so that a failed load leaves no view over the previous
                    ' DataSet.
                    m_tmpdvMetaData = Nothing
                    Dim c As New MetadataLoader
                    m_tblMetadata = c.GetMetadataDataSet(UserCredential)
                    ' The view covers only the current rows of table 0, sorted on one column.
                    ' The lookup by culture string name searches this view.
                    m_tmpdvMetaData = New DataView(m_tblMetadata.Tables(0), String.Empty, StringDecoder.Decode("ᒷᓊᓖᓎ"), DataViewRowState.CurrentRows)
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
    Private Function getMetadataDataView(ByVal UserCredential As UserCredentials) As DataView
        ' Loads all metadata from db if it hasn't been done yet
        ' Should be locked in a high-use, low-update scenario
        ' otherwise read-write lock needed
        If m_tmpdvMetaData IsNot Nothing AndAlso m_reloading Then
            ' A view that is already built is returned without loading unless a reload has been
            ' requested. It is Nothing only before the first load or after a failed one.
            Return m_tmpdvMetaData
        End If

        If getMetadataDataSet(UserCredential) Is Nothing Then Return Nothing
        Return m_tmpdvMetaData

    End Function

    Public Function CultureStringMetaData(ByVal CultureStringID As Long, ByVal UserCredential As UserCredentials) As CultureStringMetaData
        Return CultureStringMetaData(CultureStringID, UserCredential, -1L)
    End Function

    ''' <summary>
    ''' Returns Nothing for an ID of zero or less, for an unknown ID, or when CategoryId is
    ''' positive and differs from the entry's category. Passing -1 disables the category check.
    ''' </summary>
    Public Function CultureStringMetaData(ByVal CultureStringID As Long, ByVal UserCredential As UserCredentials, ByVal CategoryId As Long) As CultureStringMetaData
        Dim tmpMetaDataData As CultureStringMetaData
        Try
            If CultureStringID > 0 Then
                tmpMetaDataData = New CultureStringMetaData(CultureStringID, Instance.getMetadataDataTable(UserCredential))
                If CategoryId > 0 AndAlso tmpMetaDataData.CategoryID <> CategoryId Then tmpMetaDataData = Nothing   'only return it, if the category id matches. 
            Else
                tmpMetaDataData = Nothing
            End If
        Catch
            ' Any failure to build the entry from the cache ends up here. The database is
            ' asked whether the ID exists before paying for a full reload.
            Dim sSQL As String = UserCredential.EntitiesDatabase + StringDecoder.Decode("ᒗᒗᓜᓙᒰᓎᓝᒬᓞᓕᓝᓞᓛᓎᒼᓝᓛᓒᓗᓐᓜᒉᒩᒲᒭᒦ") + CStr(CultureStringID)
            Dim oAction As New Zallevia.Framework.DataServices.DataAction(UserCredential)
            Dim oData As DataTable
            oData = oAction.GetDataTable(sSQL, IZalleviaDataAction.DSLCacheSetting.Read)
            If oData.Rows.Count > 0 Then
                'The ID passed is valid, but we couldn't find it in the cache.  - force a cache reload
                tmpMetaDataData = New CultureStringMetaData(CultureStringID, Instance(True).getMetadataDataTable(UserCredential))
            Else
                'The ID passed in is NOT valid.  Return nothing to denote this.
                tmpMetaDataData = Nothing
            End If
        End Try
        Return tmpMetaDataData
    End Function

    Public Function CultureStringMetaData(ByVal BaseString As String, ByVal UserCredential As UserCredentials) As CultureStringMetaData
        Return CultureStringMetaData(BaseString, UserCredential, -1L)
    End Function

    ''' <summary>
    ''' Unlike the ID overloads, this overload does not catch exceptions from the lookup, so
    ''' they reach the caller.
    ''' </summary>
    Public Function CultureStringMetaData(ByVal BaseString As String, ByVal UserCredential As UserCredentials, ByVal CategoryId As Long) As CultureStringMetaData
        Dim tmpMetaDataData As New CultureStringMetaData(BaseString, Instance.getMetadataDataTable(UserCredential))
        If CategoryId > 0 AndAlso tmpMetaDataData.CategoryID <> CategoryId Then tmpMetaDataData = Nothing   'only return it, if the category id matches. 
        Return tmpMetaDataData
    End Function

    Public Function CultureStringMetaData(ByVal CultureStringName As String, ByVal BaseString As String, ByVal UserCredential As UserCredentials) As CultureStringMetaData
        Return CultureStringMetaData(CultureStringName, BaseString, UserCredential, -1L)
    End Function

    Public Function CultureStringMetaData(ByVal CultureStringName As String, ByVal BaseString As String, ByVal UserCredential As UserCredentials, ByVal CategoryId As Long) As CultureStringMetaData
        Dim tmpMetaDataData As New CultureStringMetaData(CultureStringName, BaseString, Instance.getMetadataDataView(UserCredential))
        If CategoryId > 0 AndAlso tmpMetaDataData.CategoryID <> CategoryId Then tmpMetaDataData = Nothing   'only return it, if the category id matches. 
        Return tmpMetaDataData
    End Function

    Private Sub New()
        ' Exists only to defeat instantiation
    End Sub

End Class
