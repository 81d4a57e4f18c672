' Implements a modal Windows Forms picker over a two-level repository: the list first shows the
' categories of a folder, and double-clicking one shows the files inside it, optionally filtered
' by an object type. The constructor resolves the base database, loads a default folder and fills
' the list. ApplySelection can preselect a combined category-and-file string, and GetSelectedPath
' rebuilds that string after the dialog closes with OK. The list's mode depends on mlRepositoryID:
' above zero it lists files, otherwise categories. mlCategoryID and mlServerFileID supply the
' other query filters. The new and update buttons store files through the BelteRia instance and
' then reload the list.
Imports System.IO
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.DataServices

Friend Class ObjectFileBrowser

#Region "Private and public variables for the form."

    ' Gets or sets the server file to select
    Private mstrSelectFile As String

    ''' <summary>
    ''' Set to -1 by InitializeDefaults and not read anywhere else in the class.
    ''' </summary>
    Private mlRepositoryItemID As Long
    Private mlCategoryID As Long

    Private mstrCategoryName As String
    Private mstrFolderName As String

    ''' <summary>
    ''' Object type ID used as an extra filter in file mode, applied only when above zero; -1 means
    ''' no filter.
    ''' </summary>
    Private mlServerFileID As Long
    Private mstrServerFileName As String
    ''' <summary>
    ''' ID of the opened category; any value above zero switches RefreshListView, the double-click
    ''' handler and the list icons into file mode.
    ''' </summary>
    Private mlRepositoryID As Long

    Private objCredentials As UserCredentials
    Private mobjObjRep As BelteRia

    Private mobjDA As IZalleviaDataAction
    Private mstrObjectName As String
    ''' <summary>
    ''' Database name prefixed to every query's table names, so it must be set before any query
    ''' runs.
    ''' </summary>
    Private mstrBaseDatabase As String
    ' 0 nothing chosen, 2 a category, 3 a category and a file
    Private miFormSelectionMode As Integer

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Kept private so each public path also sets credentials and data access. The list's
    ''' double-click and the Up button have no Handles clause, so they are wired here.
    ''' </summary>
    Private Sub New()
        ' Initializes a new instance of the class.
        '
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        AddHandler lvwMain.DoubleClick, AddressOf lvwMain_DoubleClick
        AddHandler btnUp.Click, AddressOf btnUp_Click

    End Sub
    ' Initializes a new instance of the class.
    ' Created to be used when called from the client
    ' @Parameters:
    '   UserCredentials - This is the login the user typed in.
    Public Sub New(ByVal UserCredentials As UserCredentials)
        ' Passing Nothing makes the main constructor create its own BelteRia from these
        ' credentials.
        Me.New(UserCredentials, Nothing)
    End Sub

    Public Sub New(ByVal UserCredentials As UserCredentials, ByVal ObjRep As BelteRia)
        ' Initializes a new instance of the class.
        '
        ' Parameters:
        '   ObjRep - Instance of BelteRia to use for all repository access.
        '
        Me.New()

        ' mobjDA and mstrBaseDatabase must be assigned before InitializeDefaults, because its
        ' default-folder query uses both.
        objCredentials = UserCredentials
        mobjDA = New DataAction(UserCredentials)
        mstrBaseDatabase = MetadataSingleton.Instance.EntityMetaData(StringDecoder.Decode("ᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒸᓋᓓᓎᓌᓝᓜ"), objCredentials).BaseDatabase
        ' Set starting values
        Me.InitializeDefaults()
        ' The repository object is chosen after the defaults load; only the button handlers use
        ' it.
        If (ObjRep Is Nothing) Then
            mobjObjRep = New BelteRia(objCredentials)
        Else
            mobjObjRep = ObjRep
        End If

        lvwMain.View = View.Details
        lvwMain.Columns.Clear()
        ' A single column as wide as the list holds the item names.
        lvwMain.Columns.Add(StringDecoder.Decode("ᒷᓊᓖᓎ"), lvwMain.Width, HorizontalAlignment.Left)
        Me.RefreshListView()

    End Sub


#End Region

#Region "Public Methods"

    ' Returns the selected category and server file.
    ' Returns an empty string if the dialog was not confirmed.
    Public Function GetSelectedPath() As String
        ' Anything other than OK, such as closing or cancelling, yields an empty string, so
        ' callers can test for "" to detect no choice.
        If (Me.DialogResult = Windows.Forms.DialogResult.OK) Then
            ' Joins with the same decoded separator that ApplySelection splits on, so the output
            ' of one can be fed back into the other.
            Return Me.mstrCategoryName & StringDecoder.Decode("ᒗ") & mstrSelectFile
        Else
            Return ""
        End If
    End Function

    Public Sub ApplySelection(ByVal Value As String)
        Dim objTable As DataTable
        Dim strTemp As String
        Dim objValue As Object
        Dim objParams() As String
        ' Input without the separator clears both the category and the file, and the list is then
        ' refreshed with the current IDs.
        If (Value <> "") And (InStr(Value, StringDecoder.Decode("ᒗ")) > 0) Then
            ' split the value into category and server file
            mstrSelectFile = Mid(Value, InStr(Value, StringDecoder.Decode("ᒗ")) + 1)
            ' InStr is 1-based while Substring is 0-based. For a separator at position 5, the
            ' category is the first 4 characters and Mid takes the file from position 6 on.
            mstrCategoryName = Value.Substring(0, InStr(Value, StringDecoder.Decode("ᒗ")) - 1)
            If mstrCategoryName <> "" Then
                ' With a known folder, the category lookup is narrowed by mlCategoryID; otherwise
                ' a second decoded subquery supplies the folder condition.
                If (mlCategoryID > 0) Then
                    ' The category name has each single quote doubled before it is concatenated
                    ' into the SQL text.
                    objParams = New String() {StringDecoder.Decode("ᒼᒮᒵᒮᒬᒽᒉᒲᒭᒕᒬᓘᓗᓝᓎᓡᓝᒲᒭᒉᒯᒻᒸᒶᒉ"), mstrBaseDatabase, StringDecoder.Decode("ᒗᓍᓋᓘᒗᓟᓠᒸᓋᓓᓎᓌᓝᒹᓊᓌᓔᓊᓐᓎᓜᒉᓠᓑᓎᓛᓎᒉᒷᓊᓖᓎᒦᒐ"), Replace(Me.mstrCategoryName, "'", "''"), StringDecoder.Decode("ᒐᒉᒪᒷᒭᒉᒬᓘᓗᓝᓎᓡᓝᒲᒭᒦ"), mlCategoryID.ToString}
                Else
                    objParams = New String() {StringDecoder.Decode("ᒼᒮᒵᒮᒬᒽᒉᒲᒭᒕᒬᓘᓗᓝᓎᓡᓝᒲᒭᒉᒯᒻᒸᒶᒉ"), mstrBaseDatabase, StringDecoder.Decode("ᒗᓍᓋᓘᒗᓟᓠᒸᓋᓓᓎᓌᓝᒹᓊᓌᓔᓊᓐᓎᓜᒉᓠᓑᓎᓛᓎᒉᒷᓊᓖᓎᒦᒐ"), Replace(Me.mstrCategoryName, "'", "''"), StringDecoder.Decode("ᒐᒉᒪᒷᒭᒉᒬᓘᓗᓝᓎᓡᓝᒲᒭᒦᒑᒼᒮᒵᒮᒬᒽᒉᒲᒭᒉᒯᒻᒸᒶᒉ"), mstrBaseDatabase, StringDecoder.Decode("ᒗᓍᓋᓘᒗᓟᓠᒸᓋᓓᓎᓌᓝᒬᓘᓗᓝᓎᓡᓝᓜᒉᓠᓑᓎᓛᓎᒉᒭᓎᓏᓊᓞᓕᓝᒬᓘᓗᓝᓎᓡᓝᒦᒚᒒ")}
                End If
                strTemp = String.Concat(objParams)
                objTable = mobjDA.GetDataTable(strTemp, CType(2, IZalleviaDataAction.DSLCacheSetting))
                If (objTable Is Nothing = False) AndAlso (objTable.Rows.Count > 0) Then
                    With objTable.Rows(0)
                        ' The first matching row gives the category ID and the folder ID. The
                        ' folder ID goes to LoadFolderName, which updates mlCategoryID and the
                        ' folder name.
                        Me.mlRepositoryID = CType(.Item(StringDecoder.Decode("ᒲᒭ")), Integer)
                        Me.LoadFolderName(CType(.Item(StringDecoder.Decode("ᒬᓘᓗᓝᓎᓡᓝᒲᒭ")), Integer))
                    End With
                    Me.miFormSelectionMode = 2
                Else
                    ' clear out selected repository
                    mstrCategoryName = ""
                    ' When no category matches, -1 keeps the list in category mode.
                    mlRepositoryID = -1
                End If
            End If
            ' This runs even after a failed category lookup whenever a file name was given. In
            ' that case mlRepositoryID is -1 and is passed into the query as that value.
            If (mstrSelectFile <> "") And (mstrCategoryName <> "") Then
                Me.miFormSelectionMode = 3
                objParams = New String() {StringDecoder.Decode("ᒼᒮᒵᒮᒬᒽᒉᒸᓋᓓᓎᓌᓝᒽᓢᓙᓎᒲᒭᒉᒯᒻᒸᒶᒉ"), mstrBaseDatabase, StringDecoder.Decode("ᒗᓍᓋᓘᒗᓟᓠᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒸᓋᓓᓎᓌᓝᓜᒉᓀᒱᒮᒻᒮᒉᒷᓊᓖᓎᒦᒐ"), Replace(Me.mstrSelectFile, "'", "''"), StringDecoder.Decode("ᒐᒉᓊᓗᓍᒉᒸᓋᓓᓎᓌᓝᒹᓊᓌᓔᓊᓐᓎᒲᒭᒦ"), CStr(mlRepositoryID)}

                strTemp = String.Concat(objParams)
                objValue = mobjDA.ExecuteScalar(strTemp, CType(2, IZalleviaDataAction.DSLCacheSetting))
                If (Not (objValue Is Nothing) AndAlso Not IsDBNull(objValue)) Then
                    ' The first scalar is a type ID; a second query turns it into the type name
                    ' kept in mstrServerFileName.
                    Me.mlServerFileID = CType(objValue, Long)
                    strTemp = String.Concat(StringDecoder.Decode("ᒼᒮᒵᒮᒬᒽᒉᒷᓊᓖᓎᒉᒯᒻᒸᒶᒉ"), mstrBaseDatabase, StringDecoder.Decode("ᒗᓍᓋᓘᒗᓟᓠᒸᓋᓓᓎᓌᓝᒽᓢᓙᓎᓜᒉᓀᒱᒮᒻᒮᒉᒲᒭᒦ"), CType(mlServerFileID, String))
                    objValue = mobjDA.ExecuteScalar(strTemp, CType(2, IZalleviaDataAction.DSLCacheSetting))
                    If (Not (objValue Is Nothing) AndAlso Not IsDBNull(objValue)) Then
                        mstrServerFileName = objValue.ToString.Trim
                    End If
                End If

            End If
        Else
            mstrSelectFile = ""
            mstrCategoryName = ""
        End If
        ' The refresh reflects whatever IDs were resolved. In file mode, the item whose name
        ' matches mstrSelectFile case-insensitively is selected.
        Me.RefreshListView()
    End Sub

    Public Sub LoadFolderName(ByVal Value As Long)
        ' A repeated call with the current ID does nothing, and a null or DBNull result leaves the
        ' previous folder name in place.
        If (Me.mlCategoryID <> Value) Then
            Me.mlCategoryID = Value
            Dim objValue As Object
            Dim strTemp As String = StringDecoder.Decode("ᒼᒮᒵᒮᒬᒽᒉᒷᓊᓖᓎᒉᒯᒻᒸᒶᒉ") & mstrBaseDatabase & StringDecoder.Decode("ᒗᓍᓋᓘᒗᓟᓠᒸᓋᓓᓎᓌᓝᒬᓘᓗᓝᓎᓡᓝᓜᒉᓠᓑᓎᓛᓎᒉᒲᒭᒦ") & CStr(Me.mlCategoryID)
            objValue = mobjDA.ExecuteScalar(strTemp, CType(2, IZalleviaDataAction.DSLCacheSetting))
            If (Not (objValue Is Nothing) AndAlso Not IsDBNull(objValue)) Then
                mstrFolderName = objValue.ToString
            End If
        End If

    End Sub

    Public Sub SetObjectType(ByVal Value As String)
        ' Passing the current name is a no-op. Any new name first resets the ID to -1, so an empty
        ' or unknown name removes the type filter.
        If (Me.mstrServerFileName <> Value) Then
            Me.mstrServerFileName = Value
            Me.mlServerFileID = -1
            If Me.mstrServerFileName <> "" Then
                Dim objParams() As String
                Dim objValue As Object
                Dim strTemp As String
                ' find the server file ID
                objParams = New String() {StringDecoder.Decode("ᒼᒮᒵᒮᒬᒽᒉᒲᒭᒉᒯᒻᒸᒶᒉ"), mstrBaseDatabase, StringDecoder.Decode("ᒗᓍᓋᓘᒗᓟᓠᒸᓋᓓᓎᓌᓝᒽᓢᓙᓎᓜᒉᓀᒱᒮᒻᒮᒉᒷᓊᓖᓎᒦᒐ"), Replace(Me.mstrServerFileName, "'", "''"), StringDecoder.Decode("ᒐ")}
                strTemp = String.Concat(objParams)
                objValue = mobjDA.ExecuteScalar(strTemp, CType(2, IZalleviaDataAction.DSLCacheSetting))
                ' Only a numeric scalar is stored. Null, DBNull and text leave the ID at -1, and
                ' RefreshListView then lists every file of the category.
                If (IsNumeric(objValue)) Then
                    Me.mlServerFileID = CType(objValue, Long)
                End If
            End If
        End If
    End Sub

    Public Sub SetObjectRepository(ByVal Value As BelteRia)
        mobjObjRep = Value
    End Sub

#End Region

#Region "Public Overrides"

    ''' <summary>
    ''' Puts keyboard focus on the list each time the form is activated.
    ''' </summary>
    Protected Overrides Sub OnActivated(ByVal e As System.EventArgs)
        lvwMain.Focus()
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Resets every selection field to "nothing chosen", then loads the default folder if one
    ''' exists.
    ''' </summary>
    Private Sub InitializeDefaults()
        Me.mstrSelectFile = ""
        Me.miFormSelectionMode = 0
        Me.mstrCategoryName = ""
        Me.mlRepositoryItemID = -1
        Me.mlCategoryID = -1
        Me.mlServerFileID = -1
        Me.mstrServerFileName = ""
        Me.mlRepositoryID = -1
        Me.mstrFolderName = ""

        Dim objTable As DataTable
        Dim strTemp As String
        strTemp = String.Concat(StringDecoder.Decode("ᒼᒮᒵᒮᒬᒽᒉᒲᒭᒕᒉᒷᓊᓖᓎᒉᒯᒻᒸᒶᒉ"), mstrBaseDatabase, StringDecoder.Decode("ᒗᓍᓋᓘᒗᓟᓠᒸᓋᓓᓎᓌᓝᒬᓘᓗᓝᓎᓡᓝᓜᒉᓀᒱᒮᒻᒮᒉᒭᓎᓏᓊᓞᓕᓝᒬᓘᓗᓝᓎᓡᓝᒦᒚ"))
        objTable = mobjDA.GetDataTable(strTemp, CType(2, IZalleviaDataAction.DSLCacheSetting))
        ' With no default row, mlCategoryID stays -1 and the category query matches only rows with
        ' that context.
        If (objTable Is Nothing = False) AndAlso (objTable.Rows.Count > 0) Then
            With objTable.Rows(0)
                Me.mlCategoryID = CType(.Item(StringDecoder.Decode("ᒲᒭ")), Long)
                Me.mstrFolderName = .Item(StringDecoder.Decode("ᒷᓊᓖᓎ")).ToString
            End With
        End If
    End Sub

    ''' <summary>
    ''' Runs on the worker thread started by btnNewClick, not on the UI thread.
    ''' </summary>
    Private Sub btnNew_Click()
        Dim strFileToAdd As String
        Dim iPos As Integer
        OpenFileDialog1.CheckFileExists = True
        If (OpenFileDialog1.ShowDialog = DialogResult.OK) Then
            Dim strTempName As String
            strFileToAdd = OpenFileDialog1.FileName
            iPos = Len(strFileToAdd)
            ' Scans backwards for the last occurrence of the decoded character. iPos ends just
            ' after it, or at 0 if it is absent, and Mid then returns the whole path.
            Do While iPos >= 1
                If (Mid(strFileToAdd, iPos, 1) = StringDecoder.Decode("ᓅ")) Then
                    iPos = iPos + 1
                    Exit Do
                End If
                iPos = iPos - 1
            Loop
            strTempName = Mid(strFileToAdd, iPos)
            ' Strips everything from the last decoded separator. For example, a 10-character name
            ' whose separator is at 7 keeps its first 6 characters.
            If (InStrRev(strTempName, StringDecoder.Decode("ᒗ")) > 0) Then
                strTempName = strTempName.Substring(0, InStrRev(strTempName, StringDecoder.Decode("ᒗ")) - 1)
            End If

            Try
                ' The file is created in the currently selected category and type, using the
                ' trimmed name for two of its arguments.
                mobjObjRep.CreateServerObject(Me.mstrServerFileName, Me.mstrCategoryName, strTempName, strTempName, StringDecoder.Decode("ᒚᒗᒙ"), strFileToAdd)
                Me.mstrSelectFile = strTempName
                ' Because this method runs off the UI thread, the list refresh is marshalled back
                ' through Invoke.
                Me.Invoke(New MethodInvoker(Sub() Me.RefreshListView()))
            Catch ex As Exception
                Zallevia.Framework.ExceptionManagement.ExceptionManager.Publish(ex)
                MessageBox.Show(ex.Message, Me.Name, MessageBoxButtons.OK)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' The file dialog is run on a new single-threaded apartment thread, which OpenFileDialog
    ''' requires, and the handler returns immediately.
    ''' </summary>
    Private Sub btnNewClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        Try
            Dim updateThread As New System.Threading.Thread(AddressOf btnNew_Click)
            updateThread.SetApartmentState(Threading.ApartmentState.STA)
            updateThread.Start()
        Catch ex As Exception
            Zallevia.Framework.ExceptionManagement.ExceptionManager.Publish(ex)
            MessageBox.Show(ex.Message, Me.Name, MessageBoxButtons.OK)
        End Try

    End Sub

    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click

        ' Updating replaces an existing item, so a selected list item is required first.
        If lvwMain.SelectedItems.Count = 0 Then
            MsgBox(StringDecoder.Decode("ᒼᓎᓕᓎᓌᓝᒉᓊᓗᒉᓘᓋᓓᓎᓌᓝᒉᓋᓎᓏᓘᓛᓎᒉᓌᓕᓒᓌᓔᓒᓗᓐᒉᓝᓑᓒᓜᒉᓋᓞᓝᓝᓘᓗᒗ"), MsgBoxStyle.Information, StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒉᒮᓡᓙᓕᓘᓛᓎᓛ"))
            Exit Sub
        End If

        OpenFileDialog1.CheckFileExists = True
        If (OpenFileDialog1.ShowDialog = DialogResult.OK) Then
            Dim strFileToUpdate As String
            Dim bDoIt As Boolean
            Dim objValue As Object
            Dim strName As String
            Dim strSQL As String
            Dim strTemp As String
            Dim objFI As FileInfo
            Dim x As DialogResult
            Dim e1 As BelteRiaException

            strFileToUpdate = OpenFileDialog1.FileName
            Try
                ' The tag holds a two-character prefix and the ID, so Mid from position 3 yields
                ' the ID; for example, "O:42" gives 42.
                strSQL = StringDecoder.Decode("ᒼᒮᒵᒮᒬᒽᒉᒵᓘᓌᓊᓕᒷᓊᓖᓎᒉᒯᒻᒸᒶᒉ") & mstrBaseDatabase & StringDecoder.Decode("ᒗᒗᓟᓠᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒸᓋᓓᓎᓌᓝᓜᒉᓀᒱᒮᒻᒮᒉᒲᒭᒦ") & CStr(CInt(Mid(CStr(lvwMain.SelectedItems(0).Tag), 3)))
                objValue = mobjDA.ExecuteScalar(strSQL, CType(2, IZalleviaDataAction.DSLCacheSetting))
                bDoIt = True
                strName = lvwMain.SelectedItems(0).Text
                ' The confirmation appears only when a stored name exists and differs
                ' case-insensitively from the chosen file's name. Otherwise bDoIt stays True and
                ' the update runs without asking.
                If Not (objValue Is Nothing) AndAlso IsDBNull(objValue) = False Then
                    strTemp = objValue.ToString
                    If (strTemp.Length > 0) Then
                        objFI = New FileInfo(strFileToUpdate)
                        If (String.Compare(objFI.Name, strTemp, True) <> 0) Then
                            x = MessageBox.Show(String.Concat(StringDecoder.Decode("ᒽᓑᓎᒉᓘᓛᓒᓐᓒᓗᓊᓕᒉᓏᓒᓕᓎᓗᓊᓖᓎᒉᓏᓘᓛᒉ"), strName, StringDecoder.Decode("ᒉᓠᓊᓜᒉ"), strTemp, StringDecoder.Decode("ᒕᒉᓠᓑᓒᓌᓑᒉᓍᓒᓏᓏᓎᓛᓜᒉᓏᓛᓘᓖᒉᓝᓑᓎᒉᓜᓎᓕᓎᓌᓝᓎᓍᒉᓏᓒᓕᓎᓗᓊᓖᓎᒕᒉ"), objFI.Name, StringDecoder.Decode("ᒗ"), Environment.NewLine, Environment.NewLine, StringDecoder.Decode("ᒪᓛᓎᒉᓢᓘᓞᒉᓜᓞᓛᓎᒉᓢᓘᓞᒉᓠᓊᓗᓝᒉᓝᓘᒉᓞᓙᓍᓊᓝᓎᒉ"), strName, StringDecoder.Decode("ᒨ")), StringDecoder.Decode("ᒾᓙᓍᓊᓝᓎᒉᒸᓋᓓᓎᓌᓝᒉᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢ"), _
                              MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                            If (x = DialogResult.Yes) Then
                                bDoIt = True
                            Else
                                bDoIt = False
                            End If
                        End If
                    End If
                End If
                If bDoIt Then
                    ' The list reloads after storing, then the item is found again by its earlier
                    ' text and reselected.
                    mobjObjRep.StoreObject(CType(Mid(CStr(lvwMain.SelectedItems(0).Tag), 3), Integer), strFileToUpdate, False)
                    Me.RefreshListView()
                    ' Make new item selected
                    Dim lvItem As ListViewItem = lvwMain.FindItemWithText(strName)
                    lvItem.Selected = True
                    lvItem.EnsureVisible()
                    lvItem = Nothing
                End If
            Catch e1
                Zallevia.Framework.ExceptionManagement.ExceptionManager.Publish(e1)
                MessageBox.Show(e1.Message, Me.Name, MessageBoxButtons.OK)
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Lists the categories (packages) of the current folder, or, once a category is open, its
    ''' files (objects), of the chosen object type if one is set. Tags are a two-character prefix and
    ''' the ID. The file named by mstrSelectFile is selected.
    ''' </summary>
    Private Sub RefreshListView()
        Dim objParams As New List(Of IDataParameter)
        Dim strSQL As String
        ' Values are passed as parameters; only the database name is concatenated into the text.
        If mlRepositoryID > 0 Then
            strSQL = "SELECT ID, Name FROM " & mstrBaseDatabase & ".dbo.vwObjectRepositoryObjects WHERE ObjectPackageID = @PackageID"
            objParams.Add(mobjDA.GetDataParameter("@PackageID", SqlDbType.BigInt, mlRepositoryID))
            If mlServerFileID > 0 Then
                strSQL &= " AND ObjectTypeID = @ObjectTypeID"
                objParams.Add(mobjDA.GetDataParameter("@ObjectTypeID", SqlDbType.BigInt, mlServerFileID))
            End If
        Else
            strSQL = "SELECT ID, Name FROM " & mstrBaseDatabase & ".dbo.vwObjectPackages WHERE ContextID = @ContextID"
            objParams.Add(mobjDA.GetDataParameter("@ContextID", SqlDbType.BigInt, mlCategoryID))
        End If
        lvwMain.Items.Clear()
        ' Every refresh clears and refills the list, so an empty result leaves it empty.
        For Each row As DataRow In mobjDA.GetDataTableParametrized(strSQL & " ORDER BY Name", CommandType.Text, objParams.ToArray()).Rows
            ' Image index 1 marks files and 0 marks categories. The tag prefix records the same
            ' mode so handlers can parse the ID back.
            Dim lvItem As ListViewItem = lvwMain.Items.Add(row("Name").ToString.Trim, If(mlRepositoryID > 0, 1, 0))
            lvItem.Tag = If(mlRepositoryID > 0, "O:", "P:") & row("ID").ToString
            ' Selection is applied only in file mode; categories are never preselected.
            lvItem.Selected = mlRepositoryID > 0 AndAlso String.Compare(lvItem.Text, mstrSelectFile, True) = 0
        Next
    End Sub

    ''' <summary>
    ''' A category opens; a file is chosen and closes the dialog with OK.
    ''' </summary>
    Private Sub lvwMain_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        If lvwMain.SelectedItems.Count = 0 Then
            Exit Sub
        End If
        ' In file mode, setting DialogResult closes the modal form with OK, and GetSelectedPath
        ' then reads mstrSelectFile.
        If mlRepositoryID > 0 Then
            mstrSelectFile = lvwMain.SelectedItems(0).Text
            Me.DialogResult = DialogResult.OK
        Else
            mstrCategoryName = lvwMain.SelectedItems(0).Text
            ' Opening a category parses its ID from the "P:" tag, which flips RefreshListView into
            ' file mode.
            mlRepositoryID = CLng(Mid(CStr(lvwMain.SelectedItems(0).Tag), 3))
            Me.RefreshListView()
        End If
    End Sub

    ''' <summary>
    ''' Goes from the files of a category back to the categories of the folder.
    ''' </summary>
    Private Sub btnUp_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        mstrCategoryName = ""
        ' mlServerFileID is left unchanged, so the type filter still applies when a category is
        ' reopened.
        mlRepositoryID = -1
        Me.RefreshListView()
    End Sub

    Private Sub lvwMain_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvwMain.ColumnClick
        ' The first click moves from the initial order to ascending, and each later click flips
        ' the direction.
        If lvwMain.Sorting = SortOrder.Ascending Then
            lvwMain.Sorting = SortOrder.Descending
        Else
            lvwMain.Sorting = SortOrder.Ascending
        End If
        lvwMain.Sort()
    End Sub

    ''' <summary>
    ''' Runs once when the form is first shown. It scrolls to the item preselected by
    ''' RefreshListView, which may lie below the visible area.
    ''' </summary>
    Private Sub ActivatedFrm(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        If lvwMain.SelectedItems.Count > 0 Then
            lvwMain.SelectedItems(0).EnsureVisible()
        End If
    End Sub

#End Region

End Class
