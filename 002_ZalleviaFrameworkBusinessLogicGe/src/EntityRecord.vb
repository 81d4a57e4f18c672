' Pairs an entity name with a record ID, both fixed at construction and exposed read-only;
' EntityGroup collects these in the list returned by CascadeDeletes.
Option Strict On
Option Explicit On
''' <summary>
''' Identifies a single record of an entity
''' </summary>
''' <remarks></remarks>
Friend Class EntityRecord
    Private mEntityName As String
    Private mRecordID As Long

    ''' <summary>
    ''' Nothing is checked here, so a null name or a zero ID is stored as given.
    ''' </summary>
    Friend Sub New(ByVal EntityName As String, ByVal RecordID As Long)
        mEntityName = EntityName
        mRecordID = RecordID
    End Sub

    Public ReadOnly Property EntityName() As String
        Get
            Return mEntityName
        End Get
    End Property

    Public ReadOnly Property RecordID() As Long
        Get
            Return mRecordID
        End Get
    End Property
End Class
