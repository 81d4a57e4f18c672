''' <summary>
''' The kind of a scanned token. Whitespace and comments are skipped by the scanners, so they
''' have no kind.
''' </summary>
Public Enum TokenBaseType
    Keyword
    Identifier
    Variable
    StringLiteral
    NumberLiteral
    [Operator]
    Separator
    LParen
    RParen
End Enum

''' <summary>
''' What a token is, apart from where it stands.
''' </summary>
Public Class TokenBase
    Private mBaseType As TokenBaseType

    Public Sub New(ByVal BaseType As TokenBaseType)
        mBaseType = BaseType
    End Sub

    Public ReadOnly Property BaseType() As TokenBaseType
        Get
            Return mBaseType
        End Get
    End Property
End Class

''' <summary>
''' One token found in a TokenStream. EndPosition is one past its last character, so
''' EndPosition - StartPosition is the length of Text.
''' </summary>
Public Class TokenInstanceBase
    Private mToken As TokenBase
    Private mText As String
    Private mStart As Integer
    Private mEnd As Integer

    Public Sub New(ByVal Token As TokenBase, ByVal Text As String, ByVal StartPosition As Integer, ByVal EndPosition As Integer)
        mToken = Token
        mText = Text
        mStart = StartPosition
        mEnd = EndPosition
    End Sub

    Public ReadOnly Property Token() As TokenBase
        Get
            Return mToken
        End Get
    End Property

    Public ReadOnly Property Text() As String
        Get
            Return mText
        End Get
    End Property

    Public ReadOnly Property StartPosition() As Integer
        Get
            Return mStart
        End Get
    End Property

    Public ReadOnly Property EndPosition() As Integer
        Get
            Return mEnd
        End Get
    End Property
End Class
