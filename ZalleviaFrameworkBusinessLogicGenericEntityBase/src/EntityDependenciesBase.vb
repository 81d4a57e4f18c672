''' <summary>
''' The records that depend on one record, in the order they were found. The Application part
''' fills it.
''' </summary>
Public MustInherit Class EntityDependenciesBase
    Implements IEnumerable

    Private m_Dependants As New List(Of EntityDependant)

    Public MustOverride ReadOnly Property Entity() As String
    Public MustOverride ReadOnly Property RecordID() As Long
    Public MustOverride ReadOnly Property ForeignKeysExcluded() As Boolean
    Public MustOverride ReadOnly Property ExistenceCheck() As Boolean

    Public ReadOnly Property Count() As Integer
        Get
            Return m_Dependants.Count
        End Get
    End Property

    ''' <summary>
    ''' Adds a dependant record. SubType is the sub-type the link goes through, or "" for a
    ''' top-level link; RecordID is -1 when only the existence of dependants is known.
    ''' </summary>
    Protected Sub Add(ByVal Entity As String, ByVal EntityDisplayName As String, ByVal SubType As String, ByVal SubTypeDisplayName As String, ByVal Field As String, ByVal FieldDisplayName As String, ByVal RecordID As Long)
        m_Dependants.Add(New EntityDependant(Entity, EntityDisplayName, SubType, SubTypeDisplayName, Field, FieldDisplayName, RecordID))
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return m_Dependants.GetEnumerator()
    End Function
End Class

''' <summary>
''' One record that depends on another, and the field that links it.
''' </summary>
Public Class EntityDependant
    Private ReadOnly m_Entity, m_EntityDisplayName, m_SubType, m_SubTypeDisplayName, m_Field, m_FieldDisplayName As String
    Private ReadOnly m_RecordID As Long

    Friend Sub New(ByVal Entity As String, ByVal EntityDisplayName As String, ByVal SubType As String, ByVal SubTypeDisplayName As String, ByVal Field As String, ByVal FieldDisplayName As String, ByVal RecordID As Long)
        m_Entity = Entity
        m_EntityDisplayName = EntityDisplayName
        m_SubType = SubType
        m_SubTypeDisplayName = SubTypeDisplayName
        m_Field = Field
        m_FieldDisplayName = FieldDisplayName
        m_RecordID = RecordID
    End Sub

    Public ReadOnly Property Entity() As String
        Get
            Return m_Entity
        End Get
    End Property

    Public ReadOnly Property EntityDisplayName() As String
        Get
            Return m_EntityDisplayName
        End Get
    End Property

    Public ReadOnly Property SubType() As String
        Get
            Return m_SubType
        End Get
    End Property

    Public ReadOnly Property SubTypeDisplayName() As String
        Get
            Return m_SubTypeDisplayName
        End Get
    End Property

    Public ReadOnly Property Field() As String
        Get
            Return m_Field
        End Get
    End Property

    Public ReadOnly Property FieldDisplayName() As String
        Get
            Return m_FieldDisplayName
        End Get
    End Property

    Public ReadOnly Property RecordID() As Long
        Get
            Return m_RecordID
        End Get
    End Property

    ''' <summary>The dependants of this record, when they were looked up; otherwise Nothing.</summary>
    Public Property EntityDependencies() As EntityDependenciesBase
End Class
