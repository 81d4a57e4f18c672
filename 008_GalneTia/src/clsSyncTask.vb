Option Strict On

Imports ZalleviaApplication
Imports Microsoft.VisualBasic
Imports ZalleviaObjectRepository

''' <summary>
''' Possible synchronization status values
''' </summary>
Public Enum SynchronizationStatus As Integer
    ''' <summary>
    ''' Pending has the implicit value 0, so an unset status defaults to Pending.
    ''' </summary>
    Pending
    Complete
    Failed
End Enum

''' <summary>
''' possible synchronization ItemType vaues
''' </summary>
Public Enum ItemType
    ''' <summary>
    ''' Numbering starts at 1, so an unset ItemType (0) matches no member.
    ''' </summary>
    AllObjects = 1
    Package = 2
    SingleObject = 3
End Enum

''' <summary>
''' One entry of the synchronizer's queue: all objects, a package or a single object, named by
''' Identifier (an ID or a "Package.Object" name; empty for all objects).
''' </summary>
Public Class SynchronizationItem
    Public ReadOnly Property Type As ItemType
    Public ReadOnly Property Identifier As String
    Public Property Status As SynchronizationStatus

    Public Sub New(ByVal Type As ItemType, ByVal Identifier As String)
        Me.Type = Type
        Me.Identifier = Identifier
    End Sub
End Class
