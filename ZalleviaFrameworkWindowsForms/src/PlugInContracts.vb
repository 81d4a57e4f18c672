Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.BusinessLogic.GenericEntity

''' <summary>
''' Hosts the template forms that show an entity record when the entity has no viewer plug-in.
''' One host is kept per set of credentials until ShutDown.
''' </summary>
Public Interface IZalleviaFormTemplateHost
    Sub Config(ByVal UserCredentials As UserCredentials)
    Sub ShutDown()
    ''' <summary>
    ''' FormName is the command string of the record: the entity name, a period and either the
    ''' record command or the new-record parameters.
    ''' </summary>
    Sub TopLevelEntityShow(ByVal FormName As String, ByVal ParentForm As Form)
    Function TopLevelEntityShowDialog(ByVal FormName As String, ByVal ParentForm As Form) As DialogResult
    Function TopLevelEntityShowDialog(ByVal GE As MitaNexBase, ByVal ParentForm As Form) As DialogResult
    Function SubTypeEntityShowDialog(ByVal CmdString As String, ByVal Caption As String, ByVal SubTypeGE As MitaNexBase, ByVal ParentForm As Form) As DialogResult
End Interface

''' <summary>
''' A viewer plug-in for the records of one entity.
''' </summary>
Public Interface IZalleviaTopLevelViewer
    Sub Config(ByVal UserCredentials As UserCredentials, ByVal FormName As String)
    Sub Config(ByVal GE As MitaNexBase)
    Sub Show(ByVal ParentForm As Form)
    Function ShowDialog(ByVal ParentForm As Form) As DialogResult
End Interface

''' <summary>
''' A viewer plug-in for the records of a subtype entity, shown inside its parent record.
''' </summary>
Public Interface IZalleviaSubTypeViewer
    Sub Config(ByVal SubTypeGE As MitaNexBase, ByVal CmdString As String, ByVal Caption As String)
    Function ShowDialog(ByVal ParentForm As Form) As DialogResult
End Interface
