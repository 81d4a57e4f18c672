Imports System.IO
Imports Zallevia.Framework.ExceptionManagement


'*****************************************************************************
' COMMENTS: This class provides properties and methods for managing entity
' attachments
'*****************************************************************************
Public Class ZalleviaAttachments

    Private m_lEntityRecordID As Long
    Private m_lEntityID As Long
    Private m_sEntityName As String
    Private m_sEntityRecordName As String
    Private m_dtEntityAttachments As DataTable
    Private m_sTBPrefix As String
    Private m_sAttachmentsSP As String
    Private m_sAttachmentFileSP As String
    Private m_lCategoryFilter As Long
    Private m_App As ValroVan
    Private m_da As Zallevia.Framework.DataServices.DataAction

    ''' <summary>
    ''' PercentComplete runs from 0 to 100 within one Operation. SubOperation names the step in
    ''' progress.
    ''' </summary>
    Public Delegate Sub StatusUpdateEventHandler(ByVal Operation As AttachmentOperation, ByVal SubOperation As AttachmentSubOperation, ByVal PercentComplete As Integer)
    Public Event StatusUpdate As StatusUpdateEventHandler

    '*****************************************************************************
    ' COMMENTS: This constructor sets the ValroVan variable and gets
    ' the attachment data for the entity and record specified as input
    ' PARMETERS: EntityName, String, the entity name for which to work with attachments
    '            RecordID, Long, the record id
    ' NOTES: none
    '*****************************************************************************
    Sub New(ByVal Application As ValroVan, ByVal EntityName As String, ByVal RecordID As Long)
        ' The record name defaults to an empty string.
        Me.New(Application, EntityName, RecordID, "")
    End Sub
    '*****************************************************************************
    ' COMMENTS: This constructor sets the ValroVan variable and gets
    ' the attachment data for the entity and record specified as input
    ' PARMETERS: EntityName, String, the entity name for which to work with attachments
    '            RecordID, Long, the record id
    '            RecordName, String,  the record name of the record for which to work with attachments
    ' NOTES: none
    '*****************************************************************************
    Sub New(ByVal Application As ValroVan, ByVal EntityName As String, ByVal RecordID As Long, ByVal RecordName As String)
        m_App = Application
        ' The database prefix for attachments is looked up once and reused in every stored
        ' procedure call, as "database..procedure".
        m_sTBPrefix = m_App.GetEntityBaseDatabase("Entity Attachments")
        m_sAttachmentsSP = "spGetEntityAttachments"
        m_sAttachmentFileSP = "spGetEntityAttachmentFileData"
        m_sEntityName = EntityName
        m_lEntityID = m_App.GetEntityID(EntityName)
        m_lEntityRecordID = RecordID
        m_sEntityRecordName = RecordName
        m_da = New Zallevia.Framework.DataServices.DataAction(m_App.UserCredentials)
        ' Attachments load at construction. Load errors are published, not thrown, so the object
        ' can exist with no table.
        Refresh()
    End Sub
    '*****************************************************************************
    ' COMMENTS: This constructor sets the credentials, gets the app entity object
    '           to work with attachments
    '  PARMETERS: EntityName, String, the entity name for which to work with attachments
    '            RecordID, Long, the record id
    ' NOTES: none
    '*****************************************************************************
    Sub New(ByVal UserCredentials As Zallevia.Framework.DataServices.UserCredentials, ByVal EntityName As String, ByVal RecordID As Long)
        Me.New(UserCredentials, EntityName, RecordID, "")
    End Sub
    '*****************************************************************************
    ' COMMENTS: This constructor sets the credentials, gets the app entity object
    '           to work with attachments
    '  PARMETERS: EntityName, String, the entity name for which to work with attachments
    '            RecordID, Long, the record id
    '            RecordName, String,  the record name of the record for which to work with attachments
    ' NOTES: none
    '*****************************************************************************
    Sub New(ByVal UserCredentials As Zallevia.Framework.DataServices.UserCredentials, ByVal EntityName As String, ByVal RecordID As Long, ByVal RecordName As String)
        ' Each instance built from credentials gets its own ValroVan.
        Me.New(New ValroVan(UserCredentials), EntityName, RecordID, RecordName)
    End Sub
    Public ReadOnly Property UserCredentials() As Zallevia.Framework.DataServices.UserCredentials
        Get
            Return Me.m_App.UserCredentials
        End Get
    End Property
    Public ReadOnly Property EntityID() As Long
        Get
            Return m_lEntityID
        End Get
    End Property
    Public ReadOnly Property Entity() As String
        Get
            Return m_sEntityName
        End Get
    End Property
    Public ReadOnly Property RecordID() As Long
        Get
            Return Me.m_lEntityRecordID
        End Get
    End Property
    Public ReadOnly Property RecordName() As String
        Get
            Return Me.m_sEntityRecordName
        End Get
    End Property
    Public Property CategoryFilter() As Long
        Get
            Return m_lCategoryFilter
        End Get
        Set(ByVal Value As Long)
            ' Every value of zero or below is stored as -1. The field starts at 0 until this
            ' setter runs. AddAttachment treats both 0 and -1 as no filter, because it checks for
            ' a value above 0.
            If Value <> 0 AndAlso Value > 0 Then
                m_lCategoryFilter = Value
            Else
                m_lCategoryFilter = -1
            End If
        End Set
    End Property
    '*****************************************************************************
    ' COMMENTS: This method reloads the entity attachments for the current entity/record.
    '
    ' PARMETERS: none
    '
    ' NOTES: none
    '*****************************************************************************
    Public Sub Refresh()
        Dim sSQL As String
        Dim params(1) As System.Data.IDataParameter
        sSQL = m_sTBPrefix & ".." & m_sAttachmentsSP
        Try
            params(0) = m_da.GetDataParameter("EntityID", SqlDbType.BigInt, EntityID)
            params(1) = m_da.GetDataParameter("EntityRecordID", SqlDbType.BigInt, Me.RecordID)
            m_dtEntityAttachments = m_da.GetDataTableParametrized(sSQL, CommandType.StoredProcedure, params)
            ' The primary key on ID is what lets Rows.Find(ID) in UpdateFile and DeleteAttachment
            ' work on the cached table.
            Dim ColPk(0) As DataColumn
            ColPk(0) = m_dtEntityAttachments.Columns("ID")
            m_dtEntityAttachments.PrimaryKey = ColPk
        Catch oExp As Exception
            ' Clearing the table on failure makes the next read of Attachments call Refresh again.
            ' If that call also fails, Attachments returns Nothing.
            m_dtEntityAttachments = Nothing
            ExceptionManager.Publish(oExp)
        End Try
    End Sub
    '*****************************************************************************
    ' COMMENTS: This property returns the attachment data table
    ' PARMETERS: none
    ' NOTES: none
    '*****************************************************************************
    Public ReadOnly Property Attachments() As DataTable
        Get
            ' The table loads lazily after a failed Refresh. It is not reloaded when the database
            ' changes by other means.
            If m_dtEntityAttachments Is Nothing Then
                Me.Refresh()
            End If
            Return m_dtEntityAttachments
        End Get
    End Property
    '*****************************************************************************
    ' COMMENTS: This property returns attachments for a given category
    ' PARMETERS: long, the category ID for which to get attachments
    ' NOTES: none
    '*****************************************************************************
    Default Public ReadOnly Property AttachmentsByCategory(ByVal CategoryID As Long) As DataRow()
        Get
            ' CategoryID is a Long, so the filter text needs no quoting. The rows come from the
            ' cached table, sorted by name.
            Return Me.Attachments.Select("CategoryID=" & CategoryID.ToString, "name")
        End Get
    End Property
    '*****************************************************************************
    ' COMMENTS: This method adds the given file as a new attachment within the main
    ' Zallevia entity and updates the DataTable object with the same information
    ' so as to reflect the addition in any data bound objects. Optionally displays
    ' status to the user
    ' PARMETERS: File, the file name that needs to be added as the attachment
    '             Description, optional description corresponding to the attachment
    ' NOTES: none
    '*****************************************************************************
    Public Function AddAttachment(ByVal File As String, ByVal Description As String) As Boolean
        ' -1 means no category was given, which lets AddAttachment substitute CategoryFilter.
        Return Me.AddAttachment(File, -1, Description)
    End Function

    '*****************************************************************************
    ' COMMENTS: This method adds the given file as a new attachment within the main
    ' Zallevia entity and updates the DataTable object with the same information
    ' so as to reflect the addition in any data bound objects. Optionally displays
    ' status to the user
    ' PARMETERS: File, the file name that needs to be added as the attachment
    '             CategoryID, the id of the category for which the attachment is being added, Optonal.
    '             Description, optional description corresponding to the attachment
    ' NOTES: none
    '*****************************************************************************
    Public Function AddAttachment(ByVal File As String, ByVal CategoryID As Long, ByVal Description As String) As Boolean
        Dim lTransactionID As String
        ' Progress for an add runs 0, 10 and 25 here, then 33, 50, 55 and 90 inside
        ' AddAttachmentFile, then 100 after commit.
        RaiseEvent StatusUpdate(AttachmentOperation.AddAttachment, AttachmentSubOperation.ProcessingAttachment, 0)
        Dim obj As Zallevia.Framework.BusinessLogic.GenericEntity.MitaNexBase = m_App.GetEntityObject("Entity Attachments", -1)
        Try
            With obj
                .SetValue("Name", GetFileNameFromFile(File))
                .SetValue("EntityID", m_lEntityID)
                .SetValue("EntityRecordID", m_lEntityRecordID)
                ' Only the -1 default is replaced by the filter. An explicit 0 or other negative
                ' CategoryID is stored as given.
                If CategoryID = -1 AndAlso m_lCategoryFilter > 0 Then
                    CategoryID = m_lCategoryFilter
                End If
                .SetValue("CategoryID", CategoryID)
                .SetValue("FilePath", File)
                .SetValue("Description", Description)
                RaiseEvent StatusUpdate(AttachmentOperation.AddAttachment, AttachmentSubOperation.ProcessingAttachment, 10)
                ' The transaction starts after the values are set and before Save. Save(False) and
                ' the file data write in AddAttachmentFile then share one transaction ID.
                lTransactionID = .BeginTransaction()
                If .Save(False) Then
                    RaiseEvent StatusUpdate(AttachmentOperation.AddAttachment, AttachmentSubOperation.ProcessingAttachment, 25)
                    If AddAttachmentFile(AttachmentOperation.AddAttachment, .RecordID, File, lTransactionID) = True Then
                        If Not .CommitTransaction Then
                            .RollbackTransaction()
                            lTransactionID = ""
                            Return False
                        End If
                        ' Cleared after commit so the Finally block does not roll back a finished
                        ' transaction.
                        lTransactionID = ""
                        RaiseEvent StatusUpdate(AttachmentOperation.AddAttachment, AttachmentSubOperation.StoreAttachmentInDB, 100)
                        'now update DS
                        'setup new row in dt
                        Dim aRow As DataRow = Me.Attachments.NewRow()
                        aRow("ID") = .RecordID
                        aRow("CategoryID") = .GetValue("CategoryID")
                        aRow("Name") = .GetValue("Name")
                        aRow("Description") = .GetValue("Description")
                        aRow("EntityID") = m_lEntityID
                        aRow("EntityRecordID") = m_lEntityRecordID
                        aRow("__CreatedOn") = Now
                        aRow("__CreatedBy") = m_App.UserCredentials.SQLLogin
                        aRow("__UpdatedOn") = Now
                        aRow("__UpdatedBy") = m_App.UserCredentials.SQLLogin
                        aRow("__RecordCreatedOn") = .GetValue("__RecordCreatedOn")
                        aRow("FilePath") = .GetValue("FilePath")
                        Dim fi As New FileInfo(File)
                        aRow("FileSize") = fi.Length

                        Me.Attachments.Rows.Add(aRow)
                        Return True
                    Else
                        .RollbackTransaction()
                        lTransactionID = ""
                        Return False
                    End If
                Else
                    .RollbackTransaction()
                    lTransactionID = ""
                    Return False
                End If
            End With
        Catch oExp As System.Exception
            ' lTransactionID is Nothing when the exception happens before BeginTransaction. In VB,
            ' Nothing = "" for strings, so no rollback is tried then. Clearing it here keeps the
            ' Finally block from rolling back a second time.
            If lTransactionID <> "" Then
                obj.RollbackTransaction()
                lTransactionID = ""
            End If
            Throw
        Finally
            ' Covers exits that leave a transaction open without passing through a branch that
            ' clears lTransactionID.
            If lTransactionID <> "" Then obj.RollbackTransaction()
        End Try
    End Function
    '*****************************************************************************
    ' COMMENTS: This method stores the contents of the given file for the
    ' attachment with the given ID in the database
    ' PARMETERS: File, the file that needs to be added as the attachment
    '*****************************************************************************
    Private Function AddAttachmentFile(ByVal Operation As AttachmentOperation, ByVal ID As Long, ByVal File As String, ByVal TransactionID As String) As Boolean
        Dim fstream As FileStream
        Dim params(2) As System.Data.IDataParameter
        params(0) = m_da.GetDataParameter("", SqlDbType.Int)
        params(0).Direction = ParameterDirection.ReturnValue
        params(1) = m_da.GetDataParameter("ID", SqlDbType.BigInt, ID)
        Dim Bytes() As Byte
        Dim nBytes As Integer
        Try
            RaiseEvent StatusUpdate(Operation, AttachmentSubOperation.ReadAttachmentFromFile, 33)
            fstream = New FileStream(File, IO.FileMode.Open, FileAccess.Read)
            ' Length is a Long narrowed to Integer. A file over Integer.MaxValue bytes throws
            ' OverflowException here; the Catch publishes it and returns False, so the caller
            ' rolls back.
            nBytes = fstream.Length
            ' VB ReDim takes the upper bound, not the length, so one is subtracted first. A
            ' 1000-byte file gives ReDim Bytes(999), which is 1000 elements. An empty file keeps
            ' nBytes at 0 and gives a one-element array.
            If nBytes > 0 Then
                nBytes -= 1
            End If
            ReDim Bytes(nBytes)
            fstream.Read(Bytes, 0, fstream.Length)
            fstream.Close()
            params(2) = m_da.GetDataParameter("FileData", SqlDbType.Image, Integer.MaxValue, Bytes)
            RaiseEvent StatusUpdate(Operation, AttachmentSubOperation.ReadAttachmentFromFile, 50)
        Catch oExp As Exception
            ' Read errors are published and reported as False rather than thrown, so the caller
            ' can roll back.
            ExceptionManager.Publish(oExp)
            Return False
        Finally
            ' After Close, CanRead is False, so this only closes a stream left open by an
            ' exception. fstream is Nothing if the constructor threw.
            If fstream IsNot Nothing AndAlso fstream.CanRead Then
                fstream.Close()
            End If
        End Try
        Try
            RaiseEvent StatusUpdate(Operation, AttachmentSubOperation.StoreAttachmentInDB, 55)
            ' Runs under the caller's transaction ID, so the file data and the attachment record
            ' are committed or rolled back together.
            m_da.ExecuteNonQueryParametrized(Me.m_sTBPrefix & "..spupdEntityAttachmentFileData", CommandType.StoredProcedure, params, TransactionID)
            RaiseEvent StatusUpdate(Operation, AttachmentSubOperation.StoreAttachmentInDB, 90)
            ' Only a procedure return value of exactly 1 counts as stored. Any other number, or a
            ' non-numeric value, returns False, and AddAttachment and UpdateFile then roll back
            ' the record saved in the same transaction.
            If IsNumeric(params(0).Value) AndAlso CInt(params(0).Value) = 1 Then
                Return True
            Else
                Return False
            End If
        Catch oExp As Exception
            ExceptionManager.Publish(oExp)
            Return False
        End Try
    End Function
    '*****************************************************************************
    ' COMMENTS: This method gets the file for the given ID and opens it using the
    ' registered program.
    ' PARMETERS: ID, the ID of the entity attachments that needs to be opened
    ' NOTES: none
    '*****************************************************************************
    Public Function OpenAttachment(ByVal ID As Long) As Boolean
        'retrieve the file
        Dim sProgram As String = ""
        RaiseEvent StatusUpdate(AttachmentOperation.OpenAttachment, AttachmentSubOperation.RetrieveAttachmentFromDB, 0)
        ' The file is written to TEMP under its stored name before it is opened.
        Dim sLocalFile As String = Me.GetAttachmentFile(ID)
        If sLocalFile <> "" Then
            'check if we have to handle the file type ourselves
            If sProgram = "" Then
                Try
                    Dim psi As New System.Diagnostics.ProcessStartInfo
                    With psi
                        .FileName = sLocalFile
                        ' With UseShellExecute and the open verb, Windows picks the program
                        ' registered for the file extension. True means the program was started,
                        ' not that it has finished. The temporary file stays in place afterwards.
                        .UseShellExecute = True
                        .Verb = "open"
                        .WindowStyle = ProcessWindowStyle.Normal
                    End With

                    System.Diagnostics.Process.Start(psi)

                    Return True
                Catch oExp As Exception
                    ExceptionManager.Publish(oExp)
                    Return False
                End Try
            Else
                Try
                    Shell(sProgram, AppWinStyle.NormalFocus, False, -1)
                    Return True
                Catch oExp As Exception
                    ExceptionManager.Publish(oExp)
                    Return False
                End Try
            End If
        Else
            Return False
        End If

    End Function
    '*****************************************************************************
    ' COMMENTS: This method retrieves the file from the database using the ID
    ' specified and writes it to the temp directory under its stored name.
    ' Returns empty string in case of error.
    '*****************************************************************************
    Public Function GetAttachmentFile(ByVal ID As Long) As String
        Return GetAttachmentFile(ID, "")
    End Function
    '*****************************************************************************
    ' COMMENTS: This method retrieves the file from the database using the ID
    ' specified and writes it to LocalFileName, or to the temp directory under
    ' its stored name if LocalFileName is empty. Returns empty string in case
    ' of error.
    '*****************************************************************************
    Public Function GetAttachmentFile(ByVal ID As Long, ByVal LocalFileName As String) As String
        Dim ds As DataTable
        Dim params(0) As System.Data.IDataParameter
        params(0) = m_da.GetDataParameter("ID", SqlDbType.BigInt, ID)
        Dim sSQL As String = m_sTBPrefix & ".." & m_sAttachmentFileSP
        'run the stored procedure
        Try
            ds = m_da.GetDataTableParametrized(sSQL, CommandType.StoredProcedure, params)
        Catch oExp As Exception
            ExceptionManager.Publish(oExp)
            Return ""
        End Try

        Dim nLength As Integer
        Dim sFileName As String
        Dim Bytes() As Byte

        ' Always reported as an OpenAttachment step, whichever public method asked for the file.
        RaiseEvent StatusUpdate(AttachmentOperation.OpenAttachment, AttachmentSubOperation.WriteAttachmentToFile, 50)

        If ds.Rows.Count > 0 Then
            ' Only the last name part of the stored Name is used, so the written file lands
            ' directly in TEMP.
            sFileName = GetStoredFileName(ds.Rows(0)("Name").ToString)
            ' A row with no FileSize returns "" even when FileData is present.
            If Not (IsDBNull(ds.Rows(0)("FileSize"))) Then
                nLength = CInt(ds.Rows(0)("FileSize"))
            Else
                Return ""
            End If
            If LocalFileName = "" Then
                'auto assign TEMP
                LocalFileName = Environment.GetEnvironmentVariable("TEMP") & "\" & sFileName
            End If
            Try
                ' This array is replaced by the FileData value on the next line; only nLength
                ' limits the write.
                ReDim Bytes(nLength)
                Bytes = ds.Rows(0)("FileData")
                ' FileMode.Create overwrites an existing file of the same name in the target
                ' folder.
                Using fstream As New FileStream(LocalFileName, IO.FileMode.Create, FileAccess.Write)
                    ' Exactly FileSize bytes are written from the FileData array. If FileData is
                    ' shorter than FileSize, Write throws, and the method returns "".
                    fstream.Write(Bytes, 0, nLength)
                    fstream.Close()
                End Using
            Catch oExp As Exception
                ExceptionManager.Publish(oExp)
                Return ""
            End Try
            Return LocalFileName
        Else
            RaiseEvent StatusUpdate(AttachmentOperation.OpenAttachment, AttachmentSubOperation.WriteAttachmentToFile, 100)
        End If
    End Function
    '*****************************************************************************
    ' COMMENTS: This method updates the given file as a new file within the DB
    ' and updates the DataTable object with the same information so as to reflect
    ' the changes in any data bound objects. Optionally displays status to the user
    ' PARMETERS: File, the file name that needs to be updated
    '*****************************************************************************
    Public Function UpdateFile(ByVal ID As Long, ByVal File As String) As Boolean
        Dim lTransactionID As String
        RaiseEvent StatusUpdate(AttachmentOperation.UpdateAttachment, AttachmentSubOperation.ProcessingAttachment, 0)
        Dim obj As Zallevia.Framework.BusinessLogic.GenericEntity.MitaNexBase = m_App.GetEntityObject("Entity Attachments", ID)
        ' Throws before any transaction starts. The event has already reported 0 for this
        ' operation.
        If obj Is Nothing Then Throw New ArgumentOutOfRangeException("ID", ID, "Entity ID was not found for Entity: Entity Attachments, ID: " & ID.ToString & ".")
        Try
            With obj
                ' Only Name and FilePath change. The category and description of the attachment
                ' are kept.
                .SetValue("Name", GetFileNameFromFile(File))
                .SetValue("FilePath", File)
                RaiseEvent StatusUpdate(AttachmentOperation.UpdateAttachment, AttachmentSubOperation.ProcessingAttachment, 10)
                lTransactionID = .BeginTransaction()
                If .Save(False) Then
                    RaiseEvent StatusUpdate(AttachmentOperation.UpdateAttachment, AttachmentSubOperation.ProcessingAttachment, 25)
                    If AddAttachmentFile(AttachmentOperation.UpdateAttachment, .RecordID, File, lTransactionID) = True Then
                        If Not .CommitTransaction Then
                            .RollbackTransaction()
                            lTransactionID = ""
                            Return False
                        End If
                        lTransactionID = ""
                        RaiseEvent StatusUpdate(AttachmentOperation.UpdateAttachment, AttachmentSubOperation.StoreAttachmentInDB, 100)
                        ' Find depends on the primary key set in Refresh.
                        Dim aRow As DataRow = Me.Attachments.Rows.Find(ID)
                        If aRow IsNot Nothing Then
                            aRow.BeginEdit()
                            aRow("Name") = .GetValue("Name")
                            aRow("__UpdatedOn") = Now
                            aRow("__UpdatedBy") = obj.UserCredentials.SQLLogin
                            aRow("FilePath") = .GetValue("FilePath")
                            Dim fi As New FileInfo(File)
                            aRow("FileSize") = fi.Length
                            aRow("__UpdatedBy") = m_App.UserCredentials.SQLLogin
                            aRow("__UpdatedOn") = Now
                            aRow.EndEdit()
                        End If
                        Return True
                    Else
                        .RollbackTransaction()
                        lTransactionID = ""
                        Return False
                    End If
                Else
                    .RollbackTransaction()
                    lTransactionID = ""
                    Return False
                End If
            End With
        Catch oExp As Exception
            If lTransactionID <> "" Then
                obj.RollbackTransaction()
                lTransactionID = ""
            End If
            Throw
        Finally
            If lTransactionID <> "" Then obj.RollbackTransaction()
        End Try
    End Function
    '*****************************************************************************
    ' COMMENTS: This method deletes the attachment from the DB
    ' PARMETERS: ID, the unique attachID that needs to be deleted
    ' NOTES: none
    '*****************************************************************************
    Public Function DeleteAttachment(ByVal ID As Long) As Boolean
        Dim bReturn As Boolean
        Try
            RaiseEvent StatusUpdate(AttachmentOperation.DeleteAttachment, AttachmentSubOperation.ProcessingAttachment, 0)
            ' Failures are published and turned into a False return, not thrown.
            bReturn = m_App.DeleteEntityRecord("Entity Attachments", ID)
            RaiseEvent StatusUpdate(AttachmentOperation.DeleteAttachment, AttachmentSubOperation.ProcessingAttachment, 75)
        Catch oExp As Exception
            bReturn = False
            ExceptionManager.Publish(oExp)
        End Try
        ' The cached row is removed only after the database delete reports success.
        If bReturn Then
            Dim aRow As DataRow = Me.Attachments.Rows.Find(ID)
            ' A row loaded from the database is only marked Deleted and stays in Rows until
            ' AcceptChanges. A row added by AddAttachment is removed outright. Default data views
            ' hide both.
            aRow.Delete()
        End If
        ' 100 is reported whether or not the delete succeeded; the return value tells which.
        RaiseEvent StatusUpdate(AttachmentOperation.DeleteAttachment, AttachmentSubOperation.ProcessingAttachment, 100)
        Return bReturn
    End Function
    '*****************************************************************************
    ' COMMENTS: This helper method gets the file name from the file path
    ' PARMETERS: the Full path to file
    ' NOTES: The method returns just the file name
    '*****************************************************************************
    Public Function GetFileNameFromFile(ByVal sFile As String) As String
        Dim objFile As System.IO.FileInfo
        ' FileInfo throws for an empty path or one with invalid characters; AddAttachment and
        ' UpdateFile let that propagate.
        objFile = New System.IO.FileInfo(sFile)

        Return objFile.Name
    End Function
    '*****************************************************************************
    ' COMMENTS: This helper method returns the file name part of a stored
    ' attachment name, without any directory or drive parts
    '*****************************************************************************
    Private Function GetStoredFileName(ByVal Name As String) As String
        ' Keeps only the text after the last \, / or :. For example, "dir/sub\report.pdf" gives
        ' "report.pdf" and "x:y.txt" gives "y.txt". With no separator, LastIndexOfAny returns -1,
        ' so +1 keeps the whole name.
        Return Name.Substring(Name.LastIndexOfAny(New Char() {Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar, Path.VolumeSeparatorChar}) + 1)
    End Function
    '*****************************************************************************
    ' COMMENTS: This helper method delete the said file
    ' PARMETERS: full path to the file
    ' NOTES: The method returns false on failure
    '*****************************************************************************
    Public Function KillFile(ByVal File As String) As Boolean
        Try
            ' Kill accepts the * and ? wildcards, so a pattern can remove several files. Every
            ' error is swallowed and reported only as False.
            Kill(File)
            Return True
        Catch
            Return False
        End Try
    End Function
    '*****************************************************************************
    ' COMMENTS: This helper method gets the program associated to open the file
    ' based on the file extension
    ' PARMETERS: the full path to file
    ' NOTES: The method returns the associated program, or an empty string
    '*****************************************************************************
    Public Function GetFileAssociatedProgram(ByVal File As String) As String
        Dim FileExt As String
        Dim AssociatedFile As String
        FileExt = GetFileExtension(File)
        ' Trim turns a Nothing result into "", so callers always get a string.
        AssociatedFile = Trim(GetPathFromExtension(FileExt))
        Return AssociatedFile
    End Function
    '*****************************************************************************
    ' COMMENTS: This helper method gets the file extension
    ' PARMETERS: the full path to file
    ' NOTES: The method returns just the extension of the file
    '*****************************************************************************
    Public Function GetFileExtension(ByVal file As String) As String
        Dim objFile As System.IO.FileInfo
        objFile = New System.IO.FileInfo(file)

        ' The extension includes the leading dot, e.g. ".pdf", which is the form used for subkeys
        ' under HKEY_CLASSES_ROOT.
        Return objFile.Extension
    End Function
    '*****************************************************************************
    ' COMMENTS:  Helper function to get the fully qualified path to the program to
    ' open the file
    ' PARMETERS: file extension
    ' NOTES: The method returns full file path
    '*****************************************************************************
    Private Function GetPathFromExtension(ByVal FileExt As String) As String
        Dim Type As String
        Dim AppName As String
        Dim hk As Microsoft.Win32.RegistryKey
        Try
            'The RootKey will return a null string
            hk = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(FileExt, False)
            'Check to see whether a key was found or not.
            If hk Is Nothing Then
                AppName = ""
                ' Exit Try skips to the type check below. Type is still Nothing there, so Nothing
                ' is returned.
                Exit Try
            Else
                'Get the value that's stored in the unnamed RegValue for the subkey.
                If hk.GetValue("") Is Nothing Then
                    AppName = ""
                Else
                    Type = hk.GetValue("").ToString
                    hk.Close()
                    ' The extension key's default value names a file type. That type's
                    ' shell\open\command default value holds the command line.
                    hk = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(Type & "\shell\open\command", False)
                    'Check to see whether a key was found or not.
                    If hk Is Nothing Then
                        AppName = Nothing
                    Else
                        AppName = hk.GetValue("").ToString
                        ' The quoted "%1" placeholder is replaced by the TEMP folder path. For
                        ' example, prog.exe "%1" becomes prog.exe followed by the TEMP path.
                        AppName = Replace(AppName, """%1""", System.Environment.GetEnvironmentVariable("TEMP"))
                    End If
                End If
            End If
        Catch ex As Exception
            ' The extension is published with the error. A command key with no default value ends
            ' up here.
            Dim oExp As New System.Collections.Specialized.NameValueCollection(1)
            oExp.Add("FileExt", FileExt)
            ExceptionManager.Publish(ex, oExp)
            AppName = ""
        Finally
            If hk IsNot Nothing Then hk.Close()
        End Try
        ' The type names are compared case-insensitively after trimming. For these types, and for
        ' an unknown extension, Nothing is returned instead of a command line.
        If IsNothing(Type) OrElse Type.Trim.ToUpper = "UNKNOWN" _
        OrElse Type.Trim.ToUpper = "TEXTFILE" OrElse Type.Trim.ToUpper = "WORDPADDOCUMENT" Then
            Return Nothing
        Else
            Return AppName
        End If
    End Function
    '*****************************************************************************
    ' COMMENTS: This method returns all attachment categories
    ' PARMETERS: none
    ' NOTES: The method returns collection with attachment categories
    '*****************************************************************************
    Public Function GetAllCategories() As ZalleviaAttachmentCategories
        ' The categories share this object's DataAction, database prefix and entity.
        Return New ZalleviaAttachmentCategories(m_App, m_da, m_sTBPrefix, m_lEntityID, m_sEntityName)
    End Function

    '*****************************************************************************
    ' COMMENTS: This method returns the child categories of the given category
    ' PARMETERS: ParentCategoryID, the ID of the parent category
    ' NOTES: The method returns collection with attachment categories
    '*****************************************************************************
    Public Function GetChildCategories(ByVal ParentCategoryID As Long) As ZalleviaAttachmentCategories
        Return New ZalleviaAttachmentCategories(m_App, m_da, m_sTBPrefix, m_lEntityID, m_sEntityName, ParentCategoryID)
    End Function

    '*****************************************************************************
    ' COMMENTS: This method gets the category for the given entity attachment id
    ' PARMETERS: AttachmentID, ID of the attachment
    ' NOTES: The method returns the category or nothing
    '*****************************************************************************
    Public Function GetCategory(ByVal AttachmentID As Long) As ZalleviaAttachmentCategory
        Dim oatt As Zallevia.Framework.BusinessLogic.GenericEntity.MitaNexBase = m_App.GetEntityObject("Entity Attachments", AttachmentID)
        If oatt Is Nothing OrElse Not IsNumeric(oatt.GetValue("CategoryID")) Then
            Return Nothing
        End If
        Dim ogen As Zallevia.Framework.BusinessLogic.GenericEntity.MitaNexBase = m_App.GetEntityObject("Entity Attachment Categories", CLng(oatt.GetValue("CategoryID")))
        ' Returns Nothing when no record is found for the given ID.
        If ogen Is Nothing Then
            Return Nothing
        End If
        Return New ZalleviaAttachmentCategory(ogen.RecordID, CLng(ogen.GetValue("EntityID")), ogen.GetValue("Name").ToString, ogen.GetValue("Description").ToString, CBool(ogen.GetValue("SingleAttachmentOnly")))
    End Function
    '*****************************************************************************
    ' COMMENTS: This method gets the file based on ID and file name
    ' PARMETERS: ID, the ID of the attachment to retrieve
    '              FileName, the name of the file to write it as
    ' NOTES: none
    '*****************************************************************************
    Public Function GetAttachmentFileFromFileName(ByVal ID As Long, ByVal FileName As String) As String
        Dim ds As DataTable
        Dim params(0) As System.Data.IDataParameter
        ' Files from this method go to a ZalleviaAttachDocs folder under TEMP, which is created on
        ' first use.
        Dim sFilePath As String = System.Environment.GetEnvironmentVariable("TEMP") & "\ZalleviaAttachDocs"
        If System.IO.Directory.Exists(sFilePath) = False Then
            System.IO.Directory.CreateDirectory(sFilePath)
        End If
        params(0) = m_da.GetDataParameter("ID", SqlDbType.BigInt, ID)
        Dim sLocalFile As String
        Dim sSQL As String = m_sTBPrefix & ".." & m_sAttachmentFileSP
        'run the stored procedure
        Try
            ds = m_da.GetDataTableParametrized(sSQL, CommandType.StoredProcedure, params)
        Catch oExp As Exception
            ExceptionManager.Publish(oExp)
            Return ""
        End Try

        Dim nLength As Integer
        Dim Bytes() As Byte

        RaiseEvent StatusUpdate(AttachmentOperation.OpenAttachment, AttachmentSubOperation.WriteAttachmentToFile, 50)

        If ds.Rows.Count > 0 Then
            ' A non-empty FileName is joined to the folder as given. Only the stored name passes
            ' through GetStoredFileName.
            If FileName = "" Then
                'use the stored file name
                FileName = GetStoredFileName(ds.Rows(0)("Name").ToString)
            End If
            If Not (IsDBNull(ds.Rows(0)("FileSize"))) Then
                nLength = CInt(ds.Rows(0)("FileSize"))
            Else
                Return ""
            End If
            sLocalFile = sFilePath & "\" & FileName
            Try
                ReDim Bytes(nLength)
                Bytes = ds.Rows(0)("FileData")
                Using fstream As New FileStream(sLocalFile, IO.FileMode.Create, FileAccess.Write)
                    fstream.Write(Bytes, 0, nLength)
                    fstream.Close()
                End Using
            Catch oExp As Exception
                ExceptionManager.Publish(oExp)
                Return ""
            End Try
            Return sLocalFile
        Else
            RaiseEvent StatusUpdate(AttachmentOperation.OpenAttachment, AttachmentSubOperation.WriteAttachmentToFile, 100)
        End If
    End Function
End Class
