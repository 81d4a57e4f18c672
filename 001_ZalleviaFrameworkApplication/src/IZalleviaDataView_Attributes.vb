Imports System
#Region "Enumerations"

''' <summary>
''' The ShowHyperlinkSettings Enumeration is used to determine whether or not a DataGrid displays a Hyperlink so to navigate
''' to another entity form within a field's entity relationship.
''' </summary>
''' <remarks></remarks>
Public Enum ShowHyperlinkSettings
    ''' <summary>
    ''' The values are implicit: DoNotShow is 0, Show is 1 and Default is 2. An unset variable
    ''' therefore hides the hyperlink rather than using the default.
    ''' </summary>
    DoNotShow
    Show
    [Default]
End Enum

''' <summary>
''' The alignment of a field within a data grid.
''' </summary>
''' <remarks></remarks>
Public Enum ViewFieldAlignment
    ''' <summary>
    ''' The values are set explicitly, and 0 stands for the grid's default alignment.
    ''' </summary>
    DefaultAlignment = 0
    Left = 1
    Center = 2
    Right = 3
End Enum

''' <summary>
''' The Zallevia Framework generates a single numeric value that represents the border style
''' around a field within a data grid.
''' </summary>
''' <remarks></remarks>
Public Enum ViewFieldBorderStyle
    ''' <summary>
    ''' Default and Double are bracketed because both are Visual Basic keywords. The implicit
    ''' values run from 0 to 8, so inserting or reordering members changes the stored number.
    ''' </summary>
    [Default]
    None
    Flat
    [Double]
    Raised
    Inset
    Groove
    Fillet
    Dotted
End Enum


''' <summary>
''' The Zallevia Framework generates a single numeric value that represents how a numeric value
''' is formated within a Data Grid.
''' <para>The FormatCategory alters the look and feel of numeric information.&nbsp;&nbsp;For
''' example, you can designate a field as a &quot;number&quot; and alter the number of decimal
''' places; you can also designate the field as a &quot;currency&quot; where you can alter the forgien
''' currency symbol as well as the number of decimal places.</para>
''' </summary>
''' <remarks></remarks>
Public Enum ViewFieldFormatCategory
    ''' <summary>
    ''' The values are implicit, with General as 0 and Custom as 7. Reordering the members
    ''' changes the stored number.
    ''' </summary>
    General
    Number
    Currency
    DateFormat
    TimeFormat
    DateAndTimeFormat
    Percentage
    Custom
End Enum

''' <summary>
''' The Zallevia Framework generates a single numeric value that represents how a numeric value
''' is formated within a Data Grid when it is a negative value.&nbsp;&nbsp;Reference: Objectivity's
''' Numeric formating fields.
''' </summary>
''' <remarks></remarks>
Public Enum ViewFieldFormatNegativeNum
    ''' <summary>
    ''' UseMinusSign is 0, so it applies when no negative format is set.
    ''' </summary>
    UseMinusSign
    UseParenthesis
End Enum
#End Region
