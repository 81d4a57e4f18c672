''' <summary>
''' Declares a named setting on a class or module: its owner, name, value type and default, given as
''' text. AttributeManager reads these declarations; AttributeValue holds the value in effect.
''' </summary>
<AttributeUsage(AttributeTargets.Class Or AttributeTargets.Module, AllowMultiple:=True, Inherited:=True)> _
Public Class Attribute
    Inherits System.Attribute

    Private mOwnerType As Type
    Private mName As String
    Private mValueType As Type
    Private mDefaultValue As String = ""
    Private mIsReadOnly As Boolean
    Private mValue As AttributeValue

    Public Sub New(ByVal OwnerType As Type, ByVal Name As String, ByVal ValueType As Type)
        mOwnerType = OwnerType
        mName = Name
        mValueType = ValueType
    End Sub

    Public ReadOnly Property OwnerType() As Type
        Get
            Return mOwnerType
        End Get
    End Property

    Public ReadOnly Property Name() As String
        Get
            Return mName
        End Get
    End Property

    Public ReadOnly Property ValueType() As Type
        Get
            Return mValueType
        End Get
    End Property

    Public Property DefaultValue() As String
        Get
            Return mDefaultValue
        End Get
        Set(ByVal value As String)
            mDefaultValue = value
        End Set
    End Property

    Public Property IsReadOnly() As Boolean
        Get
            Return mIsReadOnly
        End Get
        Set(ByVal value As Boolean)
            mIsReadOnly = value
        End Set
    End Property

    ''' <summary>
    ''' The value in effect: the in-memory override when one was set, otherwise the default converted
    ''' to the value type.
    ''' </summary>
    Public ReadOnly Property AttributeValue() As AttributeValue
        Get
            If mValue Is Nothing Then mValue = New AttributeValue(AttributeValue.Convert(mDefaultValue, mValueType))
            Return mValue
        End Get
    End Property

    Friend Function WithValue(ByVal Value As Object) As Attribute
        Dim copy As Attribute = DirectCast(MemberwiseClone(), Attribute)
        copy.mValue = New AttributeValue(AttributeValue.Convert(Value, mValueType))
        Return copy
    End Function
End Class

''' <summary>
''' The value of a setting; ToString gives it as text.
''' </summary>
Public Class AttributeValue
    Private mValue As Object

    Public Sub New(ByVal Value As Object)
        mValue = Value
    End Sub

    Public ReadOnly Property Value() As Object
        Get
            Return mValue
        End Get
    End Property

    Public Overrides Function ToString() As String
        If mValue Is Nothing Then Return ""
        Return mValue.ToString()
    End Function

    Friend Shared Function Convert(ByVal Value As Object, ByVal ValueType As Type) As Object
        If Value Is Nothing OrElse ValueType Is Nothing OrElse ValueType.IsInstanceOfType(Value) Then Return Value
        Try
            Return CTypeDynamic(Value, ValueType)
        Catch ex As Exception
            ' A value that does not convert stays as given, as text.
            Return Value
        End Try
    End Function
End Class
