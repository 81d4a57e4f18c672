''' <summary>
''' The fields of an entity object in the order they were added, keyed by name without regard to
''' case. Positions run from 1 to Count.
''' </summary>
Public Class ZalleviaDataFieldsBase
    Implements IEnumerable

    Protected m_GE As MitaNexBase
    Private ReadOnly m_Fields As New Collection

    Public Sub New(ByVal GE As MitaNexBase)
        m_GE = GE
    End Sub

    Public Sub Add(ByVal Field As ZalleviaDataFieldBase, ByVal Key As String)
        m_Fields.Add(Field, Key)
    End Sub

    Public Sub Clear()
        m_Fields.Clear()
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Return m_Fields.Count
        End Get
    End Property

    ''' <summary>The position of the named field, or -1.</summary>
    Public Function IndexOf(ByVal Name As String) As Integer
        For i As Integer = 1 To m_Fields.Count
            If String.Compare(Item(i).Name, Name, True) = 0 Then Return i
        Next
        Return -1
    End Function

    ''' <summary>The named field, or Nothing.</summary>
    Default Public ReadOnly Property Item(ByVal Name As String) As ZalleviaDataFieldBase
        Get
            If Name Is Nothing OrElse Not m_Fields.Contains(Name) Then Return Nothing
            Return CType(m_Fields(Name), ZalleviaDataFieldBase)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Index As Integer) As ZalleviaDataFieldBase
        Get
            Return CType(m_Fields(Index), ZalleviaDataFieldBase)
        End Get
    End Property

    Public Sub RemoveAt(ByVal Index As Integer)
        m_Fields.Remove(Index)
    End Sub

    ''' <summary>
    ''' Makes these fields copies of the source's: fields both have are updated in place, the
    ''' source's others are added, and fields the source lacks are removed.
    ''' </summary>
    Public Overridable Sub Clone(ByVal Source As ZalleviaDataFieldsBase)
        For Each sourceField As ZalleviaDataFieldBase In Source
            Dim field As ZalleviaDataFieldBase = Item(sourceField.Name)
            If field Is Nothing Then
                field = New ZalleviaDataField(m_GE, sourceField.Name)
                Add(field, sourceField.Name)
            End If
            field.Clone(sourceField)
        Next
        For i As Integer = Count To 1 Step -1
            If Source.IndexOf(Item(i).Name) = -1 Then RemoveAt(i)
        Next
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return m_Fields.GetEnumerator()
    End Function
End Class
