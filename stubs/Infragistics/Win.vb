' Stand-in for the Infragistics Windows Forms library (namespace Infragistics.Win), which no
' package registry serves. It is not the vendor's code: these are the shared look settings, enums
' and the mouse-element lookup that the framework's forms use, and nothing else. Appearance
' objects only hold their values; the stand-in controls read the few that change behaviour.

''' <summary>A set of look settings (colours, image, alignment) a control part can use.</summary>
Public Class Appearance
    Public Property BackColor() As Color = Color.Empty
    Public Property BackColor2() As Color = Color.Empty
    Public Property BackGradientStyle() As GradientStyle
    Public Property Image() As Object
    Public Property ImageHAlign() As HAlign
    Public Property TextVAlign() As VAlign
    Public Property ThemedElementAlpha() As Alpha
End Class

''' <summary>A Boolean setting that can also be left to its default.</summary>
Public Enum DefaultableBoolean
    [Default] = 0
    [True] = 1
    [False] = 2
End Enum

Public Enum EmbeddableElementDisplayStyle
    [Default] = 0
    Office2007 = 1
End Enum

Public Enum UIElementBorderStyle
    [Default] = 0
    None = 1
    Solid = 2
End Enum

Public Enum UIElementButtonStyle
    [Default] = 0
    Office2007RibbonButton = 1
End Enum

Public Enum GradientStyle
    [Default] = 0
    None = 1
    Horizontal = 2
    Vertical = 3
End Enum

Public Enum HAlign
    [Default] = 0
    Left = 1
    Center = 2
    Right = 3
End Enum

Public Enum VAlign
    [Default] = 0
    Top = 1
    Middle = 2
    Bottom = 3
End Enum

Public Enum Alpha
    [Default] = 0
    Opaque = 1
    Transparent = 2
End Enum

''' <summary>
''' A part of a control under the mouse. A control's main element tells, through
''' LastElementEntered, which part the mouse last entered; GetContext gives the object that part
''' shows (such as an editor button) when it is of the asked type.
''' </summary>
Public Class UIElement
    Private ReadOnly m_context As Object
    Private m_lastElementEntered As UIElement

    Friend Sub New(ByVal context As Object)
        m_context = context
    End Sub

    Public Property LastElementEntered() As UIElement
        Get
            Return m_lastElementEntered
        End Get
        Friend Set(ByVal value As UIElement)
            m_lastElementEntered = value
        End Set
    End Property

    Public Function GetContext(ByVal type As Type) As Object
        If m_context IsNot Nothing AndAlso type IsNot Nothing AndAlso type.IsInstanceOfType(m_context) Then
            Return m_context
        End If
        Return Nothing
    End Function
End Class

Namespace UltraWinScrollBar

    ''' <summary>Look of a grid's scroll bars; stored only.</summary>
    Public Class ScrollBarLook
        Public Property Appearance() As Appearance = New Appearance()
        Public Property ButtonAppearance() As Appearance = New Appearance()
    End Class

End Namespace
