''' <summary>
''' A caller of the framework: one library call or form per name, against a SQL Server (here the
''' stand-in of stubs/SqlServerStandIn). It prints what each call returns; forms are shown modally.
''' </summary>
Module Program

    ''' <summary>
    ''' Main prints this text and returns 2 in two cases: when fewer than seven arguments are given,
    ''' and when the first argument matches no case below.
    ''' </summary>
    Private Const Usage As String =
        "Usage: ZalleviaExample <name> <server> <users db> <entities db> <SQL login> <password> <user id> [argument]" & vbLf &
        "  Starts behind the login: TorroVo.Login stops at the licence check (no licence key ships), so the" & vbLf &
        "  credentials are built here as Login builds them. Names, with [argument] and its default:" & vbLf &
        "  applications           ApplicationsForm" & vbLf &
        "  services [app id=1]    ApplicationServicesForm" & vbLf &
        "  properties [entity]    EntityInfo.DisplayEntityProperties (entity Applications)" & vbLf &
        "  find [entity]          EntityInfo.GetFindObject and DisplayEntityFindDialog" & vbLf &
        "  simplefind [entity]    SimpleFindDialog over the entity's find object" & vbLf &
        "  options                ZalleviaConfigurationOptions" & vbLf &
        "  browser                ZalleviaObjectRepository.DisplayObjectSelectionDialog" & vbLf &
        "  login                  TorroVo.Login with its LoginDialog (the licence check refuses)" & vbLf &
        "  licences               Licensing5Manager listings and PendingExpiration" & vbLf &
        "  countries [ISO=NZ]     CountryMetadataSingleton" & vbLf &
        "  culture [text=Cancel]  CultureUtility.GetCultureLocal" & vbLf &
        "  asyncreader [SQL]      AsyncRetrieveData.BeginGetDataReader (SELECT ID, Name FROM <entities db>..vwApplications)" & vbLf &
        "  currency [type id=1]   CurrencyTypeCache" & vbLf &
        "  attachments [entity]   ZalleviaAttachments of record 1"

    ''' <summary>
    ''' Main returns 0 when the chosen call finishes, 1 when it throws inside the Try, and 2 on bad
    ''' arguments. Args(0) picks the call, Args(1) to Args(6) build the credentials, and Args(7) is
    ''' the optional argument.
    ''' </summary>
    Function Main(ByVal Args() As String) As Integer
        If Args.Length < 7 Then
            Console.WriteLine(Usage)
            Return 2
        End If
        ' A missing eighth argument becomes the empty string, and each case tests for that to
        ' choose its default. For example, "properties" with seven arguments uses the entity
        ' Applications.
        Dim argument As String = If(Args.Length > 7, Args(7), "")
        Dim entity As String = If(argument = "", "Applications", argument)
        ' As TorroVo.Login builds them: SQL login, the Zallevia user's ID, GUI allowed, default culture.
        Dim cred As New UserCredentials(Args(1), Args(2), Args(3), False, CLng(Args(6)), Args(4), Args(5), New CredentialParameters(), True, -1, False)
        ' The credentials and this application object are built before the Try. A user id that
        ' CLng cannot convert therefore throws out of Main instead of being printed by the handler
        ' with exit code 1.
        Dim app As New ZalleviaApplication(cred)
        Try
            Select Case Args(0)
                Case "applications"
                    Using form As New ApplicationsForm()
                        form.Config(app)
                        Console.WriteLine("ApplicationsForm: " & form.ShowDialog().ToString())
                        ' When ApplicationIDs is Nothing, the If gives an empty array, so the loop
                        ' runs zero times instead of throwing.
                        For Each info As ApplicationsForm.oApplicationInfo In If(form.ApplicationIDs, {})
                            Console.WriteLine("  application " & info.i64ApplicationID & " ribbon=" & info.bInRibbon & " toolbar=" & info.bInAppTool)
                        Next
                    End Using
                Case "services"
                    Using form As New ApplicationServicesForm()
                        ' The application id defaults to 1. An argument that CLng cannot convert
                        ' throws inside the Try, so it is reported and returns 1.
                        form.Config(app, If(argument = "", 1, CLng(argument)))
                        Console.WriteLine("ApplicationServicesForm: " & form.ShowDialog().ToString())
                        For Each info As ApplicationServicesForm.oApplicationUserInfo In If(form.UserEntitys, {})
                            Console.WriteLine("  service " & info.i64ServiceID & " ribbon=" & info.bInRibbon)
                        Next
                    End Using
                Case "properties"
                    EntityOf(app, entity).DisplayEntityProperties()
                Case "find"
                    ' Each use calls EntityOf again. An unknown entity name stops here with an
                    ' ArgumentException before any dialog opens.
                    Console.WriteLine("find object: " & EntityOf(app, entity).GetFindObject(FindMode.FindRecord).GetType().FullName)
                    Dim name As String = ""
                    ' name starts empty and is printed after the dialog returns, so the output
                    ' shows whatever the dialog left in it.
                    Console.WriteLine("record " & EntityOf(app, entity).DisplayEntityFindDialog("", "", name) & " " & name)
                Case "simplefind"
                    Using dialog As New SimpleFindDialog()
                        ' The same FindMode.SelectOnly goes to GetFindObject and to Config, so the
                        ' find object and the dialog are set up for one mode.
                        dialog.Config(EntityOf(app, entity).GetFindObject(FindMode.SelectOnly), cred, entity, FindMode.SelectOnly)
                        Console.WriteLine("SimpleFindDialog: " & dialog.ShowFindDialog(Nothing, False, False).ToString() & " record " & dialog.SelectedID & " " & dialog.SelectedName)
                    End Using
                Case "options"
                    Using form As New ZalleviaConfigurationOptions()
                        form.Config(app)
                        Console.WriteLine("ZalleviaConfigurationOptions: " & form.ShowDialog().ToString())
                    End Using
                Case "browser"
                    Dim picked As String = ""
                    Console.WriteLine("selected: " & New ZalleviaObjectRepository(cred).DisplayObjectSelectionDialog(picked) & " " & picked)
                Case "login"
                    Dim login As New TorroVo()
                    login.Server = Args(1)
                    login.UsersDatabase = Args(2)
                    login.EntitiesDatabase = Args(3)
                    login.Trusted = False
                    login.SQLLogin = Args(4)
                    login.Password(False) = Args(5)
                    login.MaxLoginAttempts = 1
                    ' A failing login throws into the Catch, so the user id is printed only when
                    ' Login returns.
                    Console.WriteLine("logged in as user " & login.Login().ZalleviaUserID)
                Case "licences"
                    Dim licences As New Licensing5Manager(cred)
                    Print("all licences", licences.GetAllLicensesTable())
                    ' The quotes make an empty result visible in the output.
                    Console.WriteLine("pending expiration: """ & licences.PendingExpiration() & """")
                    Print("licences of user " & cred.ZalleviaUserID, licences.GetUserLicenseTable(cred.ZalleviaUserID))
                Case "countries"
                    Dim iso As String = If(argument = "", "NZ", argument)
                    Dim country As CountryMetaData = CountryMetadataSingleton.Instance.CountryMetaData(iso, cred)
                    Console.WriteLine(iso & ": ID " & country.ID & ", " & country.Country & ", telephone +" & country.TelephoneCode & ", default culture " & country.DefaultCulture)
                    ' This looks the country up the other way, from the telephone code just read,
                    ' as a round trip of the two singleton lookups.
                    Console.WriteLine("country of +" & country.TelephoneCode & ": " & CountryMetadataSingleton.Instance.GetCountryNameFromTelephoneCode(country.TelephoneCode, cred))
                Case "culture"
                    Dim text As String = If(argument = "", "Cancel", argument)
                    Console.WriteLine("user's culture: " & CultureUtility.GetCultureLocal(text, text, cred))
                    Console.WriteLine("culture 2: " & CultureUtility.GetCultureLocal(text, 2, cred))
                Case "asyncreader"
                    ' The delegate runs when the asynchronous read completes. Main blocks on this
                    ' event so the process does not reach its Return before the rows are printed.
                    Dim done As New Threading.ManualResetEvent(False)
                    Dim reader As New AsyncRetrieveData(cred)
                    ' The default query reads vwApplications through a three-part name in the
                    ' entities database given as Args(3).
                    reader.BeginGetDataReader(If(argument = "", "SELECT ID, Name FROM " & Args(3) & "..vwApplications", argument), CommandBehavior.CloseConnection,
                        Sub(records As Integer, data As IDataReader, message As String)
                            Console.WriteLine("delegate: records " & records & ", error """ & message & """")
                            ' data is checked for Nothing before each Read, so a call that reports
                            ' an error with no reader prints only its message line.
                            Do While data IsNot Nothing AndAlso data.Read()
                                Console.WriteLine("  " & data(0).ToString() & " " & data(1).ToString())
                            Loop
                            ' The event is set only after the last row is printed, so the wait
                            ' ends after all output from the delegate.
                            done.Set()
                        End Sub)
                    ' WaitOne gives up after 30000 ms and then prints False. LastError is read
                    ' after the wait either way.
                    Console.WriteLine("completed: " & done.WaitOne(30000) & ", last error """ & reader.LastError & """")
                Case "currency"
                    Dim currencies As CurrencyTypeCache = CurrencyTypeCache.Instance(app)
                    ' The cache is indexed by currency type id and can return Nothing, which the
                    ' next line prints as "none".
                    Dim currency As CurrencyTypeData = currencies(If(argument = "", 1, CInt(argument)))
                    Console.WriteLine("currency: " & If(currency Is Nothing, "none", currency.Name & " " & currency.CurrencySymbol))
                    Console.WriteLine("multiple currencies: " & currencies.MultipleCurrenciesInUse & ", max digits " & currencies.MaxNumDigitsAfterDecimal)
                Case "attachments"
                    ' The record id is fixed at 1, so only the entity name can be chosen.
                    Dim attachments As New ZalleviaAttachments(app, entity, 1)
                    Print("attachments of " & entity & " 1", attachments.Attachments)
                    Console.WriteLine("categories: " & attachments.GetAllCategories().Count)
                Case Else
                    Console.WriteLine(Usage)
                    Return 2
            End Select
        Catch ex As Exception
            ' The loop walks the InnerException chain and prints one line per level. For example,
            ' a wrapper exception holding one inner exception prints two lines, outer first.
            Do While ex IsNot Nothing
                Console.WriteLine(ex.GetType().FullName & ": " & ex.Message)
                ex = ex.InnerException
            Loop
            Return 1
        End Try
        Return 0
    End Function

    ''' <summary>ZalleviaApplication.Entity is Nothing when the entity metadata holds no such entity.</summary>
    Private Function EntityOf(ByVal App As ZalleviaApplication, ByVal Name As String) As EntityInfo
        ' A name that the metadata lacks becomes an ArgumentException naming the entity. The Catch
        ' in Main then prints a readable message instead of a null reference error from a later
        ' call.
        Dim info As EntityInfo = App.Entity(Name)
        If info Is Nothing Then Throw New ArgumentException("The entity metadata has no entity """ & Name & """.")
        Return info
    End Function

    Private Sub Print(ByVal Title As String, ByVal Table As DataTable)
        ' A Nothing table prints "no table" and, through the empty array below, no rows.
        Console.WriteLine(Title & ": " & If(Table Is Nothing, "no table", Table.Rows.Count & " rows"))
        ' Select with no filter returns every row as an array.
        For Each row As DataRow In If(Table Is Nothing, {}, Table.Select())
            ' String.Join calls ToString on each item, so DBNull values print as empty text
            ' between the commas.
            Console.WriteLine("  " & String.Join(", ", row.ItemArray))
        Next
    End Sub
End Module
