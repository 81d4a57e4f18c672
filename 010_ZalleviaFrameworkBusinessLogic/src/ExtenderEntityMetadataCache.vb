Imports System.ComponentModel
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.Application

''' <summary>
''' Singleton class that provides metadata about extender entities
''' </summary>
''' <remarks>This class loads extender entities information from the specified Entities Database</remarks>

Public Class ExtenderEntityMetaDataCache

    ''' <summary>
    ''' Shared across all callers and replaced, not updated, on refresh. Anyone holding the old
    ''' instance keeps reading the old table.
    ''' </summary>
    Private Shared sm_objInstance As ExtenderEntityMetaDataCache
    Private m_da As DataAction
    Private m_dtExtenderEntityMetadata As DataTable
    Private Shared m_objLock As New Object


    ''' <summary>
    ''' Accesses the singleton instance of ExtenderEntityMetaDataCache
    ''' </summary>
    ''' <param name="UserCredentials"></param>
    ''' <param name="Refresh"></param>
    ''' <value>ExtenderEntityMetaDataCache instance</value>
    ''' <remarks>Setting Refresh to true will force class to reload its data</remarks>

    Public Shared ReadOnly Property Instance(ByVal UserCredentials As UserCredentials, Optional ByVal Refresh As Boolean = False) As ExtenderEntityMetaDataCache
        Get
            ' A new instance is built on first use or whenever Refresh is True. It uses the
            ' credentials of the caller that triggers the build, so later callers get that same
            ' instance whatever credentials they pass.
            If sm_objInstance Is Nothing OrElse Refresh Then
                SyncLock (m_objLock)
                    ' The constructor runs the database load, so the query executes while the lock
                    ' is held.
                    sm_objInstance = New ExtenderEntityMetaDataCache(UserCredentials)
                End SyncLock
            End If
            Return sm_objInstance
        End Get
    End Property

    ''' <summary>
    ''' Private, so instances come only through Instance.
    ''' </summary>
    Private Sub New(ByVal UserCredentials As UserCredentials)
        Me.m_da = New DataAction(UserCredentials)
        LoadExtenderEntitiesMetaData()
    End Sub


    ''' <summary>
    ''' Load extender entity metadata 
    ''' </summary>
    ''' <remarks>Extender entity meta data is fetched from the vwExtenderEntityMetadata view from entities database</remarks>

    Private Sub LoadExtenderEntitiesMetaData()
        ' Load failures are published and swallowed. The table then stays Nothing, Table returns
        ' Nothing, and GetExtenderEntities returns Nothing from its Catch.
        Try
            ' The database name is embedded as a quoted literal, with single quotes doubled: ab'c
            ' becomes ab''c. ORDER BY keeps rows with the same ZalleviaEntityID adjacent, which the
            ' forward walk in GetExtenderEntities relies on.
            Dim strSql As String = "SELECT * FROM [vwExtenderEntityMetadata] " & _
                                    "WHERE [ZalleviaExtenderEntityDatabase] = '" & Me.m_da.UserCredentials.EntitiesDatabase.Replace("'", "''") & _
                                    "' ORDER BY [ZalleviaEntityID]"

            ' An entity may have several extender entities, so ZalleviaEntityID is no key.
            Me.m_dtExtenderEntityMetadata = Me.m_da.GetDataTable(strSql, IZalleviaDataAction.DSLCacheSetting.UseAppCache)

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Return
        End Try
    End Sub


    ''' <summary>
    ''' Provides access to underlying DataAction
    ''' </summary>
    ''' <value></value>
    ''' <remarks>Useful for accessing thing like current cache contents</remarks>

    Public Overridable ReadOnly Property DataAction() As DataAction
        Get
            Return Me.m_da
        End Get
    End Property

    ''' <summary>
    ''' Provides access to underlying Table
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>

    Public Overridable ReadOnly Property Table() As DataTable
        Get
            Return Me.m_dtExtenderEntityMetadata
        End Get
    End Property


    ''' <summary>
    ''' Returns the Extender Entities data for a given Zallevia Entity ID 
    ''' </summary>
    ''' <param name="EntityID">Base Zallevia Entity ID that holds the extender entities</param>
    ''' <returns>List of ExtenderEntityMetaData classes holding metadata of all extender entities for the given Entity ID Or Nothing in case of error</returns>
    ''' <remarks>Since there can be several extender entities defined for a given Zallevia Entity, this function  
    ''' returns a generic List of all extender entities defined. If no extender entities are defined, then returns an empty list</remarks>

    Public Overridable Function GetExtenderEntities(ByVal EntityID As Long) As List(Of ExtenderEntityMetaData)
        Dim lExtenderEntities As New List(Of ExtenderEntityMetaData)
        Try
            ' Reads through the shared instance rather than Me, so after a refresh it sees the
            ' newest table. The credentials matter only if no instance exists yet.
            Dim objExtenderEntityMetaDataCache As ExtenderEntityMetaDataCache = ExtenderEntityMetaDataCache.Instance(Me.DataAction.UserCredentials)
            Dim row As DataRow = objExtenderEntityMetaDataCache.Table.Select("ZalleviaEntityID=" & EntityID).FirstOrDefault()
            If row IsNot Nothing Then
                ' Walks forward from the found row while the ID still matches. It stops at the
                ' first different ID or at the end of the table, and depends on the ORDER BY in
                ' the load query.
                Dim indx As Integer = objExtenderEntityMetaDataCache.Table.Rows.IndexOf(row)
                While indx < objExtenderEntityMetaDataCache.Table.Rows.Count AndAlso CLng(objExtenderEntityMetaDataCache.Table.Rows.Item(indx).Item("ZalleviaEntityID")) = EntityID
                    lExtenderEntities.Add(New ExtenderEntityMetaData(objExtenderEntityMetaDataCache.Table.Rows.Item(indx)))
                    indx += 1
                End While
            End If
            objExtenderEntityMetaDataCache = Nothing
            Return lExtenderEntities
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            ' Nothing signals an error. A missing EntityID gives an empty list instead.
            Return Nothing
        End Try
    End Function

End Class


''' <summary>
''' Provides metadata about extender entities that extend a given Zallevia entity
''' </summary>
''' <remarks>Intended to be created by the ExtenderEntityMetaDataCache cache. Corresponds to a
''' record from vwExtenderEntityMetadata view from the entities database</remarks>

Public Class ExtenderEntityMetaData

    ''' <summary>
    ''' Properties read the row on each call rather than copying values at construction.
    ''' </summary>
    Private m_dtExtenderEntityMetadata As DataRow
    Sub New(ByVal DataRow As DataRow)
        m_dtExtenderEntityMetadata = DataRow
    End Sub

    ''' <summary>
    ''' Returns the ID of the related entity filter rule, or -1 if none is defined
    ''' </summary>

    Public Overridable ReadOnly Property FilterRuleID() As Long
        Get
            ' A database null is mapped to -1, so callers test for -1 rather than DBNull.
            If Not IsDBNull(Me.m_dtExtenderEntityMetadata.Item("FilterRuleID")) Then
                Return CLng(Me.m_dtExtenderEntityMetadata.Item("FilterRuleID"))
            Else
                Return CLng(-1)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the Extender Entity ID in Zallevia
    ''' </summary>
    ''' <value></value>
    ''' <remarks>Related extended entity ID</remarks>

    Public Overridable ReadOnly Property ExtenderEntityID() As Long
        Get
            Return CLng(Me.m_dtExtenderEntityMetadata.Item("ZalleviaExtenderEntityID"))
        End Get
    End Property

    ''' <summary>
    ''' Returns the ID of the entity that is being extended (i.e. the parent entity)
    ''' </summary>
    ''' <value></value>
    ''' <remarks>Same entity id as the one passed into GetExtenderEntities</remarks>

    Public Overridable ReadOnly Property ParentEntityID() As Long
        Get
            Return CLng(Me.m_dtExtenderEntityMetadata.Item("ZalleviaEntityID"))
        End Get
    End Property


    ''' <summary>
    ''' Returns -1 when the entity has no display-name culture string. That -1 is passed unchanged
    ''' to CultureUtility below.
    ''' </summary>
    Public Overridable ReadOnly Property DisplayCultureStringID() As Long
        Get
            If Not IsDBNull(Me.m_dtExtenderEntityMetadata.Item("ZalleviaEntityDisplayNameCultureStringID")) Then
                Return CLng(Me.m_dtExtenderEntityMetadata.Item("ZalleviaEntityDisplayNameCultureStringID"))
            Else
                Return CLng(-1)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the Display Name for the extender entity for the given culture
    ''' </summary>
    ''' <param name="CultureID">Culture ID</param>

    Default Public ReadOnly Property DisplayNameWithCulture(ByVal CultureID As Long, ByVal UserCredentials As UserCredentials) As String
        Get
            ' Both Default overloads pass DisplayCultureStringID, possibly -1, together with
            ' DisplayName. This one omits AutoMapDisplayName.
            Return CultureUtility.GetDisplayNameWithCulture(Me.DisplayCultureStringID, CultureID, Me.DisplayName, UserCredentials)
        End Get
    End Property


    Default Public ReadOnly Property DisplayNameWithCulture(ByVal CultureID As Long, ByVal AutoMapDisplayName As Boolean, ByVal UserCredentials As UserCredentials) As String
        Get
            Return CultureUtility.GetDisplayNameWithCulture(Me.DisplayCultureStringID, CultureID, AutoMapDisplayName, Me.DisplayName, UserCredentials)
        End Get
    End Property

    ''' <summary>
    ''' The numeric values must match those stored in the ZalleviaExtenderEntityType column.
    ''' </summary>
    Public Enum ExtenderEntityType
        ''' <summary>
        ''' Required
        ''' </summary>
        Required = 0
        ''' <summary>
        ''' Optional
        ''' </summary>
        [Optional] = 1
    End Enum

    Public Overridable ReadOnly Property ExtenderType() As ExtenderEntityType
        Get
            ' Enum.Parse accepts either the number as text or the member name. "0" and "Required"
            ' both give Required. An undefined number such as "5" is returned as an unnamed value
            ' without error, while an unknown name throws.
            Return CType([Enum].Parse(GetType(ExtenderEntityType), Me.m_dtExtenderEntityMetadata.Item("ZalleviaExtenderEntityType")), ExtenderEntityType)
        End Get
    End Property

    Public Overridable ReadOnly Property Entity() As String
        Get
            ' There is no DBNull check here, unlike the ID properties. A null column fails the
            ' implicit conversion to String.
            Return Me.m_dtExtenderEntityMetadata.Item("ZalleviaExtenderEntityName")
        End Get
    End Property

    Public Overridable ReadOnly Property DisplayName() As String
        Get
            ' Same as Entity: a null display name fails the conversion instead of returning a
            ' default.
            Return Me.m_dtExtenderEntityMetadata.Item("ZalleviaEntityDisplayName")
        End Get
    End Property


    ''' <summary>
    ''' Determine Filed Name on extender entity that is used to link to the parent entity.
    ''' </summary>
    ''' <returns>Field name or null in case of error or no link field is defined</returns>
    Public Overridable Function GetExtenderEntityParentLinkField(ByVal ExtenderEntityMetaData As EntityLevelMetaData) As String
        ' Uses only the metadata passed in, not this row. Any exception, including a Nothing
        ' argument, is published and yields Nothing.
        Try

            For Each field As EntityFieldMetaData In ExtenderEntityMetaData.Fields
                ' The first field whose ParentLinkedValue is "PK", compared case-insensitively,
                ' wins. Later matches are ignored.
                If String.Compare(field.ParentLinkedValue, "PK", True) = 0 Then Return field.Name
            Next
            'field was not found
            Return Nothing
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Return Nothing
        End Try
    End Function

End Class


''' <summary>
''' Metadata information for a given extender entity Link field 
''' </summary>

Public Class LinkedEntityFieldMetaData
    ''' <summary>
    ''' Shorter overload. It delegates to the full constructor with HasForeignKey False.
    ''' </summary>
    Public Sub New(ByVal EntityID As Long, ByVal EntityName As String, ByVal EntityDisplayName As String, ByVal EntityBaseTable As String, ByVal EntityBaseView As String, _
                ByVal EntityBaseDatabase As String, ByVal EntityParentID As Long, ByVal Name As String, ByVal Sequence As Integer, ByVal DisplayName As String, ByVal SQLDataType As String, _
                ByVal ParentLinkedValue As String, ByVal LinkedEntityField As String)
        Me.New(EntityID, EntityName, EntityDisplayName, EntityBaseTable, EntityBaseView, EntityBaseDatabase, EntityParentID, Name, Sequence, DisplayName, SQLDataType, ParentLinkedValue, LinkedEntityField, False)
    End Sub

    Private m_lEntityID As Long
    Private m_strEntityName As String
    Private m_strEntityDisplayName As String
    Private m_strEntityBaseTable As String
    Private m_strEntityBaseView As String
    Private m_strEntityBaseDatabase As String
    Private m_lEntityParentID As Long
    Private m_strName As String
    Private m_nSequence As Integer
    Private m_strDisplayName As String
    Private m_strSQLDataType As String
    Private m_strParentLinkedValue As String
    Private m_strLinkedEntityField As String
    ''' <summary>
    ''' Every constructor ends in the full one, which always assigns this field.
    ''' </summary>
    Private m_bHasForeignKey As Boolean = False

    ''' <summary>
    ''' Stores each argument as given, with no checks, so Nothing strings pass through to the
    ''' properties.
    ''' </summary>
    Public Sub New(ByVal EntityID As Long, ByVal EntityName As String, ByVal EntityDisplayName As String, ByVal EntityBaseTable As String, ByVal EntityBaseView As String, _
              ByVal EntityBaseDatabase As String, ByVal EntityParentID As Long, ByVal Name As String, ByVal Sequence As Integer, ByVal DisplayName As String, ByVal SQLDataType As String, _
              ByVal ParentLinkedValue As String, ByVal LinkedEntityField As String, ByVal HasForeignKey As Boolean)
        m_lEntityID = EntityID
        m_strEntityName = EntityName
        m_strEntityDisplayName = EntityDisplayName
        m_strEntityBaseTable = EntityBaseTable
        m_strEntityBaseView = EntityBaseView
        m_strEntityBaseDatabase = EntityBaseDatabase
        m_lEntityParentID = EntityParentID
        m_strName = Name
        m_nSequence = Sequence
        m_strDisplayName = DisplayName
        m_strSQLDataType = SQLDataType
        m_strParentLinkedValue = ParentLinkedValue
        m_strLinkedEntityField = LinkedEntityField
        m_bHasForeignKey = HasForeignKey
    End Sub

    Public ReadOnly Property EntityID() As Long
        Get
            Return m_lEntityID
        End Get
    End Property

    Public ReadOnly Property EntityName() As String
        Get
            Return m_strEntityName
        End Get
    End Property

    Public ReadOnly Property EntityDisplayName() As String
        Get
            Return m_strEntityDisplayName
        End Get
    End Property

    Public ReadOnly Property EntityBaseTable() As String
        Get
            Return m_strEntityBaseTable
        End Get
    End Property

    Public ReadOnly Property EntityBaseView() As String
        Get
            Return m_strEntityBaseView
        End Get
    End Property

    Public ReadOnly Property EntityBaseDatabase() As String
        Get
            Return m_strEntityBaseDatabase
        End Get
    End Property

    Public ReadOnly Property EntityParentID() As Long
        Get
            Return m_lEntityParentID
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return m_strName
        End Get
    End Property

    Public ReadOnly Property Sequence() As Integer
        Get
            Return m_nSequence
        End Get
    End Property

    Public ReadOnly Property DisplayName() As String
        Get
            Return m_strDisplayName
        End Get
    End Property

    Public ReadOnly Property SQLDataType() As String
        Get
            Return m_strSQLDataType
        End Get
    End Property

    Public ReadOnly Property ParentLinkedValue() As String
        Get
            Return m_strParentLinkedValue
        End Get
    End Property

    Public ReadOnly Property LinkedEntityField() As String
        Get
            Return m_strLinkedEntityField
        End Get
    End Property

End Class
