''' <summary>
''' Keeps a list of extender instances. Its Add, Remove and Clear shadow the base members with
''' Friend scope, so through this type only same-assembly code can change it, and each forwards to
''' the base's DoAdd, DoRemove or DoClear.
''' </summary>
Public Class ExtenderObjectList
    Inherits MitaNexBase.ExtenderObjectListBase

#Region " Constructors "

    ''' <summary>
    ''' Creates a new ExtenderObjectList object
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region " Functions "

    Friend Overridable Shadows Sub Add(ByVal Instance As MitaNexBase.ExtenderInstanceBase)
        Me.DoAdd(Instance)
    End Sub

    Friend Overridable Shadows Sub Remove(ByVal Instance As MitaNexBase.ExtenderInstanceBase)
        Me.DoRemove(Instance)
    End Sub

    Friend Overridable Shadows Sub Clear()
        Me.DoClear()
    End Sub

#End Region

End Class
