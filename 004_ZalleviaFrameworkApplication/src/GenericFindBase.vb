Imports System.Windows.Forms
Imports Zallevia.Framework.DataServices

''' <summary>
''' The SearchType enumeration of values is used to set options on the standard search dialog
''' </summary>
Public Enum SearchType
    ''' <summary>
    ''' Use the default setting to determine Advanced or Basic search dialog
    ''' </summary>
    UseDefault
    ''' <summary>
    ''' Show only the Basic search dialog
    ''' </summary>
    ShowBasic
    ''' <summary>
    ''' Show only the Advanced search dialog
    ''' </summary>
    ShowAdvanced
    Unspecified = UseDefault
    SimpleSearch = ShowBasic
    AdvancedSearch = ShowAdvanced
    Advanced = ShowAdvanced
End Enum
''' <summary>
''' NotSpecified is the zero value, so an unset field reads as NotSpecified; it is also what the
''' shorter ShowDialog overloads pass.
''' </summary>
Public Enum ExecuteSearchImmediately
    [NotSpecified]
    [WaitForUser]
    [ExecuteImmediately]
    Unspecified = NotSpecified
    [False] = WaitForUser
    [True] = ExecuteImmediately
End Enum
''' <summary>
''' Abstract base class for standard find drop down control
''' </summary>
Public MustInherit Class GenericFindBase
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Optional.  Returns a list of search filters to search on when performing a basic search instead of searching only the names field
    ''' </summary>
    Overridable ReadOnly Property SearchFilters() As List(Of SearchFilter)
        Get
            ' Throws rather than returning Nothing or an empty list, so reading this on a class
            ' that does not override it raises NotImplementedException.
            Throw New NotImplementedException("The GenericFindBase.SearchFilters property is optional, and has not been implemented in a derived class.")
        End Get
    End Property
    ''' <summary>
    ''' Both shorter GetFindSQL overloads end in the three-argument overload with Fields as Nothing,
    ''' so an override of that one must accept a null field list and an empty JoinSQL.
    ''' </summary>
    Overridable Function GetFindSQL(ByVal WhereSQL As String) As String
        Return GetFindSQL(WhereSQL, "", Nothing)
    End Function
    Overridable Function GetFindSQL(ByVal WhereSQL As String, ByVal JoinSQL As String) As String
        Return GetFindSQL(WhereSQL, JoinSQL, Nothing)
    End Function
    ''' <summary>
    ''' No other overload calls this one; it throws unless overridden itself.
    ''' </summary>
    Overridable Function GetFindSQL(ByVal WhereSQL As String, ByVal Fields As List(Of String)) As String
        Throw New NotImplementedException("The GenericFindBase.GetFindSQL(WhereSQL, Fields()) method is optional, and has not been implemented in a derived class.")
    End Function
    Overridable Function GetFindSQL(ByVal WhereSQL As String, ByVal JoinSQL As String, ByVal Fields As List(Of String)) As String
        Throw New NotImplementedException("The GenericFindBase.GetFindSQL(WhereSQL, JoinSQL, Fields()) method is optional, and has not been implemented in a derived class.")
    End Function

    Overridable Function GetFindFields(ByVal Fields As List(Of String)) As String
        Throw New NotImplementedException("The GenericFindBase.GetFindFields(Fields()) method is optional, and has not been implemented in a derived class.")
    End Function
    ''' <summary>
    ''' Every ShowDialog overload here ends in the four-argument overload, which throws unless
    ''' overridden. Omitted arguments become an empty hidden where clause, no parent form,
    ''' SearchType.UseDefault and ExecuteSearchImmediately.NotSpecified. None of them call the
    ''' abstract one-argument ShowDialog.
    ''' </summary>
    Overridable Function ShowDialog() As System.Windows.Forms.DialogResult
        ' A String cannot bind to the Form parameter, so this resolves to the (HiddenWhereClause,
        ' ParentForm) overload.
        Return Me.ShowDialog("", Nothing)
    End Function
    Overridable Function ShowDialog(ByVal SearchType As SearchType) As System.Windows.Forms.DialogResult
        Return Me.ShowDialog("", Nothing, SearchType)
    End Function
    Overridable Function ShowDialog(ByVal ParentForm As Form) As DialogResult
        Return Me.ShowDialog("", ParentForm)
    End Function
    Overridable Function ShowDialog(ByVal ParentForm As Form, ByVal SearchType As SearchType) As DialogResult
        Return Me.ShowDialog("", ParentForm, SearchType)
    End Function
    Overridable Function ShowDialog(ByVal HiddenWhereClause As String, ByVal ParentForm As Form) As DialogResult
        Return Me.ShowDialog(HiddenWhereClause, ParentForm, SearchType.UseDefault)
    End Function
    Overridable Function ShowDialog(ByVal HiddenWhereClause As String, ByVal ParentForm As Form, ByVal SearchType As SearchType) As DialogResult
        Return Me.ShowDialog(HiddenWhereClause, ParentForm, SearchType, ExecuteSearchImmediately.NotSpecified)
    End Function
    Overridable Function ShowDialog(ByVal HiddenWhereClause As String, ByVal ParentForm As Form, ByVal SearchType As SearchType, ByVal ExecuteSearchImmediately As ExecuteSearchImmediately) As DialogResult
        Throw New NotImplementedException("The GenericFindBase.ShowDialog(HiddenWhereClause, ParentForm, SearchType, ExecuteSearchImmediately) method is optional, and has not been implemented in a derived class.")
    End Function

    ''' <summary>
    ''' All FindByName overloads here route to the five-argument overload. Omitted arguments become
    ''' an empty hidden where clause, no parent form and SearchType.UseDefault. The abstract
    ''' three-argument FindByName is a separate entry point and is not called from them.
    ''' </summary>
    Overridable Function FindByName(ByVal NameToFind As String, ByRef DisplayNameResult As String) As Long
        Return Me.FindByName(NameToFind, DisplayNameResult, "", SearchType.UseDefault)
    End Function
    Overridable Function FindByName(ByVal NameToFind As String, ByRef DisplayNameResult As String, ByVal SearchType As SearchType) As Long
        Return Me.FindByName(NameToFind, DisplayNameResult, "", SearchType)
    End Function
    Overridable Function FindByName(ByVal NameToFind As String, ByRef DisplayNameResult As String, ByVal ParentForm As Form) As Long
        Return Me.FindByName(NameToFind, DisplayNameResult, "", ParentForm, SearchType.UseDefault)
    End Function
    Overridable Function FindByName(ByVal NameToFind As String, ByRef DisplayNameResult As String, ByVal ParentForm As Form, ByVal SearchType As SearchType) As Long
        Return Me.FindByName(NameToFind, DisplayNameResult, "", ParentForm, SearchType)
    End Function
    Overridable Function FindByName(ByVal NameToFind As String, ByRef DisplayNameResult As String, ByVal HiddenWhereClause As String, ByVal SearchType As SearchType) As Long
        Return Me.FindByName(NameToFind, DisplayNameResult, HiddenWhereClause, Nothing, SearchType)
    End Function
    Overridable Function FindByName(ByVal NameToFind As String, ByRef DisplayNameResult As String, ByVal HiddenWhereClause As String, ByVal ParentForm As Form) As Long
        Return Me.FindByName(NameToFind, DisplayNameResult, HiddenWhereClause, ParentForm, SearchType.UseDefault)
    End Function
    Overridable Function FindByName(ByVal NameToFind As String, ByRef DisplayNameResult As String, ByVal HiddenWhereClause As String, ByVal ParentForm As Form, ByVal SearchType As SearchType) As Long
        Throw New NotImplementedException("The GenericFindBase.FindByName(NameToFind, DisplayNameResult, HiddenWhereClause, ParentForm, SearchType) method is optional, and has not been implemented in a derived class.")
    End Function

    ''' <summary>
    ''' Retrieves the current full SQL query of entities
    ''' </summary>
    ''' <returns>Current full SQL query of entities</returns>
    Public MustOverride ReadOnly Property SQL() As String
    ''' <summary>
    ''' Returns the selected entity record id
    ''' </summary>
    ''' <returns>Selected record id</returns>
    Public MustOverride ReadOnly Property SelectedID() As Long
    ''' <summary>
    ''' Returns the name of the selected record
    ''' </summary>
    ''' <returns>Selected record name</returns>
    Public MustOverride ReadOnly Property SelectedName() As String

    ''' <summary>
    ''' Configures the GenericFindBase object
    ''' </summary>
    ''' <param name="UserCredentials">UserCredentials object containing a valid Zallevia username and password or current credentials</param>
    ''' <param name="EntityName">Entity of the object to browse</param>
    ''' <param name="Mode">One of the FindMode values indicating the mode of operation</param>
    Public MustOverride Sub Config(ByVal UserCredentials As UserCredentials, ByVal EntityName As String, ByVal Mode As FindMode)

    ''' <summary>
    ''' Displays the dialog to the user that allows them to select a record for the given entity
    ''' </summary>
    ''' <returns>DialogResult enumeration</returns>
    Public MustOverride Function ShowDialog(ByVal HiddenWhereClause As String) As System.Windows.Forms.DialogResult

    ''' <summary>
    ''' Displays the dialog to the user that allows them to select a record for the given entity
    ''' </summary>
    ''' <returns>DialogResult enumeration</returns>
    Public MustOverride Function FindByName(ByVal NameToFind As String, ByRef DisplayNameResult As String, ByVal HiddenWhereClause As String) As Long

End Class
