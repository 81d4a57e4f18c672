''' <summary>
''' Holds a search value and the filter that carries it. SearchFilterValue pairs a string with a
''' not-set flag, and the two setters keep them consistent: assigning Value clears the flag, and
''' raising the flag empties the value. SearchFilter bundles a field or full-text name, filter type,
''' operator and value, all read-only after construction. It keeps a reference to the value object
''' it was given, so later changes to that object show through the filter.
''' </summary>
Public Class SearchFilterValue
    Public Sub New()
    End Sub
    ''' <summary>
    ''' A new value counts as not set until Value is assigned, and assigning an empty string still
    ''' marks it set.
    ''' </summary>
    Private m_bValueNotSet As Boolean = True
    Private m_sValue As String = ""
    Property Value() As String
        Get
            Return m_sValue
        End Get
        Set(ByVal Value As String)
            m_sValue = Value
            m_bValueNotSet = False
        End Set
    End Property
    Property ValueNotSet() As Boolean
        Get
            Return m_bValueNotSet
        End Get
        Set(ByVal Value As Boolean)
            m_bValueNotSet = Value
            ' Only True empties the value. False keeps the current text, so an existing value
            ' becomes set again.
            If m_bValueNotSet Then
                m_sValue = ""
            End If
        End Set
    End Property
End Class
Public Class SearchFilter
    ''' <summary>
    ''' A filter is on a field or on a full-text index; the other names are the callers' names
    ''' for the two, including the join (full-text) and where (field) passes of the find dialog.
    ''' </summary>
    Enum FilterTypeInfo
        Field = 1
        FullTextIndex = 2
        NonFullText = Field
        Simple = Field
        Where = Field
        FullText = FullTextIndex
        Expression = FullTextIndex
        Custom = FullTextIndex
        Join = FullTextIndex
    End Enum
    Public ReadOnly Property Name() As String
        Get
            Return m_sName
        End Get
    End Property
    Public ReadOnly Property FilterType() As FilterTypeInfo
        Get
            Return m_eFilterType
        End Get
    End Property
    Public Sub New(ByVal Name As String, ByVal FilterType As FilterTypeInfo, ByVal SearchOp As SearchOperator, ByVal Value As SearchFilterValue)
        ' Both Nothing and a zero-length name are rejected, so every filter's Name has at least
        ' one character.
        If Name Is Nothing OrElse Name.Length = 0 Then Throw New ArgumentOutOfRangeException("Name", "Name must be a valid field name otherwise use a blank string instead of Nothing to indicate a basic search should be allowed.")
        If Value Is Nothing Then Throw New ArgumentNullException("Value")
        m_sName = Name
        m_eFilterType = FilterType
        m_eSearchOperator = SearchOp
        m_Value = Value
    End Sub
    Public ReadOnly Property SearchOperator() As SearchOperator
        Get
            Return m_eSearchOperator
        End Get
    End Property
    Public ReadOnly Property Value() As SearchFilterValue
        Get
            Return m_Value
        End Get
    End Property
    Private m_sName As String
    ''' <summary>
    ''' The constructor always overwrites this default, and the constructor is the only place it is
    ''' set.
    ''' </summary>
    Private m_eFilterType As FilterTypeInfo = FilterTypeInfo.Field
    Private m_eSearchOperator As SearchOperator
    Private m_Value As SearchFilterValue
End Class
