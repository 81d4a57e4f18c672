''' <summary>
''' Base of the framework's keyed collections. Like the Visual Basic Collection, positions are
''' 1-based and keys are compared without regard to case. A key that is not in the collection
''' reads as Nothing.
''' </summary>
Public Class ZalleviaCollection
    Implements IEnumerable

    Private mValues As New List(Of Object)
    Private mKeys As New List(Of String)

    Public Sub New()
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Return mValues.Count
        End Get
    End Property

    ''' <summary>
    ''' Adds the value without a key and returns its 1-based position.
    ''' </summary>
    Public Overridable Function Add(ByVal Value As Object) As Integer
        mValues.Add(Value)
        mKeys.Add(Nothing)
        Return mValues.Count
    End Function

    ''' <summary>
    ''' Adds the value under the key and returns its 1-based position. A key already in the
    ''' collection is refused.
    ''' </summary>
    Public Overridable Function Add(ByVal Value As Object, ByVal Key As String) As Integer
        If IndexOf(Key) <> -1 Then Throw New ArgumentException("The key """ & Key & """ is already in the collection.", "Key")
        mValues.Add(Value)
        mKeys.Add(Key)
        Return mValues.Count
    End Function

    Default Public Property Item(ByVal Index As Integer) As Object
        Get
            Return mValues(Index - 1)
        End Get
        Set(ByVal Value As Object)
            mValues(Index - 1) = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting a key that is not in the collection adds the value under it.
    ''' </summary>
    Default Public Property Item(ByVal Key As String) As Object
        Get
            Dim i As Integer = IndexOf(Key)
            If i = -1 Then Return Nothing
            Return mValues(i - 1)
        End Get
        Set(ByVal Value As Object)
            Dim i As Integer = IndexOf(Key)
            If i = -1 Then
                mValues.Add(Value)
                mKeys.Add(Key)
            Else
                mValues(i - 1) = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns the 1-based position of the key, or -1 when it is not in the collection.
    ''' </summary>
    Public Function IndexOf(ByVal Key As String) As Integer
        For i As Integer = 0 To mKeys.Count - 1
            If mKeys(i) IsNot Nothing AndAlso String.Compare(mKeys(i), Key, True) = 0 Then Return i + 1
        Next
        Return -1
    End Function

    Public Sub Remove(ByVal Index As Integer)
        mValues.RemoveAt(Index - 1)
        mKeys.RemoveAt(Index - 1)
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return mValues.GetEnumerator()
    End Function
End Class
