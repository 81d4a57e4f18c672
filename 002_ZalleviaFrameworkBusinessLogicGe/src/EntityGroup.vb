Option Strict On
Option Explicit On
''' <summary>
''' A named group of entity records
''' </summary>
''' <remarks></remarks>
Friend Class EntityGroup
    Private mID As Long
    Private mName As String
    ''' <summary>
    ''' The list is created with the group and handed out directly by CascadeDeletes, so callers
    ''' add and remove records through it.
    ''' </summary>
    Private mRecords As New List(Of EntityRecord)

    Friend Sub New(ByVal ID As Long, ByVal Name As String)
        mID = ID
        mName = Name
    End Sub

    Public ReadOnly Property ID() As Long
        Get
            Return mID
        End Get
    End Property

    Public ReadOnly Property KeyString() As String
        Get
            Return mName
        End Get
    End Property

    Public ReadOnly Property CascadeDeletes() As List(Of EntityRecord)
        Get
            Return mRecords
        End Get
    End Property
End Class
