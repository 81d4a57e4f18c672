#Region "ViewFields class"
''' ****************************************************************************************************
''' <summary>
''' collection class to hold ViewField objects for use in ViewInfo class
''' </summary>
''' ****************************************************************************************************
Public Class ViewFields
    Inherits ZalleviaCollection

#Region "private members"
    ''' <summary>
    ''' Holds ViewField objects, each built from one DataTable row by the Friend constructor and
    ''' stored under its FieldName, with typed indexers and Add overloads that cast to ViewField.
    ''' Stays Nothing when the parameterless constructor is used.
    ''' </summary>
    Dim mView As ViewInfo
#End Region

#Region "Constructors"

    Public Sub New()
        MyBase.New()
    End Sub

    Friend Sub New(ByVal dtFields As DataTable, ByVal View As ViewInfo)
        MyBase.New()
        mView = View
        Dim vf As ViewField
        Dim dr As DataRow
        ' Every row becomes a ViewField tied to the same view, so a three-row table gives three
        ' fields, reachable by position or by name.
        For Each dr In dtFields.Rows
            vf = New ViewField(dr, View)
            Add(vf, vf.FieldName)
        Next
    End Sub

#End Region

#Region "public properties"
    Default Public Shadows ReadOnly Property Item(ByVal Index As Integer) As ViewField
        Get
            ' CType throws if the stored item is not a ViewField.
            Return CType(MyBase.Item(Index), ViewField)
        End Get


    End Property

    Default Public Shadows ReadOnly Property Item(ByVal Key As String) As ViewField
        Get
            Return CType(MyBase.Item(Key), ViewField)
        End Get

    End Property

#End Region

#Region "public methods"
    Public Overloads Function Add(ByVal Value As ViewField) As Integer
        Return MyBase.Add(Value)
    End Function

    Public Overrides Function Add(ByVal Value As Object) As Integer
        ' Casting here sends untyped adds through the typed overload, so a value that is not a
        ' ViewField fails with a cast error before reaching the base collection.
        Return Add(CType(Value, ViewField))
    End Function

    Public Overrides Function Add(ByVal Value As Object, ByVal Key As String) As Integer
        Return MyBase.Add(CType(Value, ViewField), Key)

    End Function
#End Region

End Class
#End Region
