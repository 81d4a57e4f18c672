Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement
Imports Microsoft.Win32

''' <summary>
''' Common module for misc shared functions
''' </summary>
Module DatabaseContext
#Region " Structures "
    ''' <summary>
    ''' Structure that stores information about a File BLOB value
    ''' </summary>
    Public Structure FileMetadata
        Dim Size As Long
        Dim IsValid As Boolean
    End Structure
#End Region

#Region " Constants "
    ''' <summary>
    ''' The ANSI entry point writes into lpReturnedString, so the caller must pass a string already
    ''' at least nSize characters long. Short caps nSize at 32767.
    ''' </summary>
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Short, ByVal lpFileName As String) As Integer
    Private m_SharedLock As New Object
#End Region
#Region " Member Variables "
    Private m_sConnectionString As String
    Private m_sSchemaOwner As String
    Private m_sAppName As String
    Private m_bEnabled As Boolean
    ' cache of FileBlobIDs
    Private m_hDBCachedFileBlobIDs As Hashtable
    ' cache of file IDs by record ID
    Private m_hDBCachedRecordFileIDs As Hashtable
    Private m_hDBEntityRecIDs As Hashtable
    Private m_hFileDBKeys As Hashtable
    Private m_hFileBlobVersionStamps As Hashtable
    Private m_hBlobFileName As Hashtable
    'object for caching PowerObject IDs
    Private m_htPowerObjectIDs As Hashtable
    'object for caching File BLOB Information
    Private m_hFileBLOBInfo As Hashtable
    'object for accessing user credentials
    Private m_oUser As UserCredentials
    'object for database access
    Private m_dao As DataAction
#End Region
#Region " Properties "
    ''' <summary>
    ''' The folder of the local object cache, set by the repository's constructor.
    ''' </summary>
    Public Property DefaultObjectCachePath() As String
        Get
            Return m_sConnectionString
        End Get
        Set(ByVal nValue As String)
            m_sConnectionString = nValue
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the path of the entry assembly
    ''' </summary>
    Public Property ZalleviaPath() As String
        Get
            ' An empty value counts as unset, so assigning "" reverts to the entry assembly
            ' location.
            If m_sAppName Is Nothing OrElse m_sAppName.Length = 0 Then
                m_sAppName = System.Reflection.Assembly.GetEntryAssembly.Location
            End If
            Return m_sAppName
        End Get
        Set(ByVal Value As String)
            m_sAppName = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets the owner of the object repository schema
    ''' </summary>
    ''' <returns>Returns the owner of the object repository schema</returns>
    Public ReadOnly Property GetObjectRepositoryOwner() As String
        Get
            ' In Visual Basic, Nothing equals "", so the first read triggers the lookup. An empty
            ' owner is never kept, so the lookup repeats until it returns a name.
            If m_sSchemaOwner = "" Then
                m_sSchemaOwner = GetSchemaOwner(StringDecoder.Decode("ᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒸᓋᓓᓎᓌᓝᓜ"))
            End If
            Return m_sSchemaOwner
        End Get
    End Property

    Public Property IsEnabled() As Boolean
        Get
            Return m_bEnabled
        End Get
        Set(ByVal nValue As Boolean)
            m_bEnabled = nValue
        End Set
    End Property

    ''' <summary>
    ''' This is created on first access. Writers on more than one thread must serialize, since a
    ''' Hashtable allows only one writer at a time.
    ''' </summary>
    Public ReadOnly Property DBEntityRecIDs() As Hashtable
        Get
            If m_hDBEntityRecIDs Is Nothing Then
                m_hDBEntityRecIDs = New Hashtable
            End If
            Return m_hDBEntityRecIDs
        End Get
    End Property

    Public ReadOnly Property FileBlobVersionStamps() As Hashtable
        Get
            If m_hFileBlobVersionStamps Is Nothing Then
                m_hFileBlobVersionStamps = New Hashtable
            End If
            Return m_hFileBlobVersionStamps
        End Get
    End Property

    Public ReadOnly Property BlobFileNames() As Hashtable
        Get
            If m_hBlobFileName Is Nothing Then
                m_hBlobFileName = New Hashtable
            End If
            Return m_hBlobFileName
        End Get
    End Property

    Public ReadOnly Property m_hPowerObjectIDs() As Hashtable
        Get
            If m_htPowerObjectIDs Is Nothing Then
                m_htPowerObjectIDs = New Hashtable
            End If
            Return m_htPowerObjectIDs
        End Get
    End Property

    ''' <summary>
    ''' This always throws NotSupportedException.
    ''' </summary>
    Public ReadOnly Property GetEntityClasses() As Hashtable
        Get
            Throw New System.NotSupportedException(StringDecoder.Decode("ᒽᓑᓒᓜᒉᓘᓋᓓᓎᓌᓝᒉᓑᓊᓜᒉᓋᓎᓎᓗᒉᓍᓎᓙᓛᓎᓌᓊᓝᓎᓍᒕᒉᓞᓜᓎᒉᓝᓑᓎᒉᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒶᓎᓝᓊᒭᓊᓝᓊᒬᓊᓌᓑᓎᒉᒲᓗᓜᓝᓎᓊᓍ"))
        End Get
    End Property

    ''' <summary>
    ''' Gets a directory from an environment variable
    ''' </summary>
    ''' <returns>Returns the directory named by the environment variable</returns>
    Public ReadOnly Property GetAppPath() As String
        Get
            ' This returns Nothing when the environment variable is not defined.
            Return Environment.GetEnvironmentVariable(StringDecoder.Decode("ᒼᓢᓜᓝᓎᓖᒻᓘᓘᓝ"))
        End Get
    End Property

    Public ReadOnly Property GetWindowsDir() As String
        Get
            Return Environment.SystemDirectory
        End Get
    End Property

    ''' <summary>
    ''' Gets the Personal Zallevia Files Location
    ''' </summary>
    ''' <returns>Returns the personal file location for this user if it BLOBs were not used for files</returns>
    ''' <remarks>Note that the return value will always end with a backslash.</remarks>
    Public ReadOnly Property GetPersonalZalleviaFilesLocation() As String
        Get
            Dim regkey As RegistryKey = Nothing

            Try
                regkey = Registry.LocalMachine.OpenSubKey(StringDecoder.Decode("ᒼᓂᒼᒽᒮᒶᓅᓅᒬᓞᓛᓛᓎᓗᓝᒬᓘᓗᓝᓛᓘᓕᒼᓎᓝᓅᓅᒬᓘᓗᓝᓛᓘᓕᓅᓅᒼᓎᓜᓜᓒᓘᓗᒉᒶᓊᓗᓊᓐᓎᓛᓅᓅᒮᓗᓟᓒᓛᓘᓗᓖᓎᓗᓝ"))
                ' The second value is read only when the first is missing or empty. The "" default
                ' keeps GetValue from returning Nothing.
                Dim strValue As String = ""
                If regkey IsNot Nothing Then
                    strValue = regkey.GetValue(StringDecoder.Decode("ᒽᒶᒹ"), "").ToString
                    If strValue = "" Then
                        strValue = regkey.GetValue(StringDecoder.Decode("ᒽᒮᒶᒹ"), "").ToString
                    End If
                End If

                'retrieve the application path from the environment
                Dim AppPath As String = System.Environment.GetEnvironmentVariable(StringDecoder.Decode("ᒼᓢᓜᓝᓎᓖᒻᓘᓘᓝ"))
                ' Replace starts at position 1 and uses count -1, so every occurrence is
                ' substituted. CompareMethod.Text makes the match case-insensitive.
                If strValue <> "" Then
                    'there was a registry entry, so replace the special app path
                    'variable with the actual path
                    strValue = Replace(strValue, StringDecoder.Decode("ᒎᒼᓢᓜᓝᓎᓖᒻᓘᓘᓝᒎ"), AppPath, 1, -1, CompareMethod.Text)
                Else
                    'there was no registry entry, so create a default name in 
                    'the app path directory
                    strValue = AppPath & StringDecoder.Decode("ᓅᒽᓎᓖᓙ")
                End If
                'now if it doesn't have backslash at end and we have a path, add one
                If InStrRev(strValue, StringDecoder.Decode("ᓅ")) <> Len(strValue) And strValue <> "" Then
                    strValue = strValue & StringDecoder.Decode("ᓅ")
                End If
                Return strValue
            Catch ex As System.Exception
                ' Any failure is published, and the property then returns Nothing.
                ExceptionManager.Publish(ex)
            Finally
                ' This runs after Return as well, so the key is always closed once opened.
                If regkey IsNot Nothing Then
                    regkey.Close()
                End If
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Gets the personnal directory based on a SpecialFolder enumeration value.
    ''' </summary>
    ''' <returns>The directory associated with the MyDocuments value of the SpecialFolder enumeration.</returns>
    Public ReadOnly Property GetPersonalDir() As String
        Get
            Return Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        End Get
    End Property

    ''' <summary>
    ''' The database that holds the object repository's procedures: the credentials' entities
    ''' database.
    ''' </summary>
    Public ReadOnly Property ConfigPath() As String
        Get
            Return m_oUser.EntitiesDatabase
        End Get
    End Property

    ''' <summary>
    ''' The folder of temporary downloads. It ends with a separator, since callers append a file
    ''' name to it directly.
    ''' </summary>
    Public ReadOnly Property TemporaryPath() As String
        Get
            Return IO.Path.GetTempPath()
        End Get
    End Property

    Public ReadOnly Property LocalObjectRepositoryPath() As String
        Get
            Return GetPersonalZalleviaFilesLocation
        End Get
    End Property

    Public ReadOnly Property GlobalAssemblyCachePath() As String
        Get
            Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Windows), "assembly")
        End Get
    End Property

    Public ReadOnly Property RuntimeEngineNetPath() As String
        Get
            Return Runtime.InteropServices.RuntimeEnvironment.GetRuntimeDirectory()
        End Get
    End Property

    Public ReadOnly Property CurrentSystemTime() As String
        Get
            Return GetTimestamp()
        End Get
    End Property

    Public ReadOnly Property CurrentUserID() As Long
        Get
            Return m_oUser.ZalleviaUserID
        End Get
    End Property

    ' ID caches of the repository, keyed as their callers build the keys
    Public ReadOnly Property PackageIDs As New Hashtable
    Public ReadOnly Property ObjectPackageIDs As New Hashtable
    Public ReadOnly Property AccessMethodIDs As New Hashtable
    Public ReadOnly Property ObjectTypeIDs As New Hashtable
    Public ReadOnly Property PackageProcesses As New Hashtable
#End Region

    ''' <summary>
    ''' The prefix of the version file's sections for the given user.
    ''' </summary>
    Public Function UserPrefix(ByVal UserID As Long) As String
        Return CStr(UserID) & "_"
    End Function

    ''' <summary>
    ''' Writes a request for the object repository service into the temporary folder and returns
    ''' the service command that carries it out: 128 plus the action, so that ControlService waits
    ''' until the service has deleted the request. RequestFile gets the request's path. Actions: 1
    ''' commits a downloaded object (Data1 its local name, Data2 its cache folder), 2 registers a
    ''' file, 3 records a package version, 6 prepares a blob download. UserID is passed on unchanged.
    ''' </summary>
    Public Function CommitChangesToCache(ByVal Action As Integer, ByRef RequestFile As String, ByVal Data1 As String, ByVal Data2 As String, ByVal Data3 As String, ByVal Data4 As String, ByVal Data5 As String, ByRef UserID As Long, ByVal Data6 As String) As Short
        RequestFile = TemporaryPath & "ObjectRepository-" & Guid.NewGuid().ToString() & ".request"
        IO.File.WriteAllLines(RequestFile, New String() {CStr(Action), Data1, Data2, Data3, Data4, Data5, CStr(UserID), Data6})
        Return CShort(128 + Action)
    End Function

    ''' <summary>
    '''  Uses a cache to store associated file Id for record Id
    ''' </summary>
    Public Function GetFileIDFromRecordID(ByVal RecID As Long) As String

        Dim params As IDataParameter() = New IDataParameter(1) {}
        Dim sSQL As String = ""
        If m_hDBCachedRecordFileIDs Is Nothing Then
            m_hDBCachedRecordFileIDs = New Hashtable
        End If
        ' Keys are a one-character prefix plus the number. Record IDs use their own table, apart
        ' from the blob IDs that GetCurrentFileBLOBAND caches.
        If m_hDBCachedRecordFileIDs.Contains(StringDecoder.Decode("ᓧ") & RecID.ToString) Then
            sSQL = m_hDBCachedRecordFileIDs(StringDecoder.Decode("ᓧ") & RecID.ToString).ToString
        End If

        If sSQL = "" Then
            ' Credentials and DataExecutor must be set before this is called.
            Dim sProc As String = m_oUser.UsersDatabase & StringDecoder.Decode("ᒗᓍᓋᓘᒗᓜᓙᒰᓎᓝᒬᓑᓊᓛᒾᓜᓎᓛᒲᒭ")
            Dim RecIDParam As IDataParameter = m_dao.GetDataParameter(StringDecoder.Decode("ᒩᒾᓜᓎᓛᒲᒭ"), SqlDbType.BigInt, RecID)
            With RecIDParam
                .Direction = ParameterDirection.Input
                .Value = RecID
            End With
            ' The output is limited to 256 characters.
            Dim SQLParam As IDataParameter = m_dao.GetDataParameter(StringDecoder.Decode("ᒩᒬᓑᓊᓛᒾᓜᓎᓛᒲᒭ"), SqlDbType.NVarChar, 256)
            With SQLParam
                .Direction = ParameterDirection.Output
            End With
            params(0) = RecIDParam
            params(1) = SQLParam

            Try
                m_dao.ExecuteNonQueryParametrized(sProc, CommandType.StoredProcedure, params)
            Catch ex As ZalleviaDataException
                Throw New BelteRiaException(ex.ErrorNumber, ex.Severity, String.Format(Constants.GetLocalString(StringDecoder.Decode("ᒼᒺᒵᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ")), sProc, ""), ex)
            End Try
            SQLParam = params(1)
            ' A DBNull result leaves sSQL empty, and the caller gets "".
            If Not SQLParam.Value Is DBNull.Value Then
                sSQL = CType(SQLParam.Value, String)
            End If
            ' Only non-empty results are cached, so a record with no file ID queries the database
            ' on every call.
            If sSQL <> "" Then
                m_hDBCachedRecordFileIDs(StringDecoder.Decode("ᓧ") & CType(RecID, String)) = sSQL
            End If
        End If
        Return sSQL
    End Function

    ''' <summary>
    ''' Gets the current file BLOB value
    ''' </summary>
    ''' <returns>Returns the current file BLOB value</returns>
    Public Function GetCurrentFileBLOBAND() As Long
        Dim params As IDataParameter() = New IDataParameter(2) {}
        Dim lBlobID As Long
        Dim hBlobIDParam As IDataParameter = m_dao.GetDataParameter(StringDecoder.Decode("ᒩᒲᒭ"), SqlDbType.BigInt)
        hBlobIDParam.Direction = ParameterDirection.Output
        Dim hBlobCompressFlagParam As IDataParameter
        Dim hBlobFileNameParam As IDataParameter = m_dao.GetDataParameter(StringDecoder.Decode("ᒩᒾᓜᓎᓛᒲᒭ"), SqlDbType.NVarChar, 50)
        hBlobFileNameParam.Direction = ParameterDirection.Output
        hBlobCompressFlagParam = m_dao.GetDataParameter(StringDecoder.Decode("ᒩᒲᓜᒽᓛᓞᓜᓝᓎᓍ"), SqlDbType.Bit)
        hBlobCompressFlagParam.Direction = ParameterDirection.Output

        params(0) = hBlobIDParam
        params(1) = hBlobFileNameParam
        params(2) = hBlobCompressFlagParam

        ' This reads GetObjectRepositoryOwner, so the owner is looked up if not yet known.
        Dim sSQL As String = GetObjectRepositoryOwner & StringDecoder.Decode("ᒗᓍᓋᓘᒗᓜᓙᒰᓎᓝᒾᓜᓎᓛᒯᓛᓘᓖᒭᒫᒾᓜᓎᓛ")
        Try
            m_dao.ExecuteNonQueryParametrized(sSQL, CommandType.StoredProcedure, params)
        Catch ex As ZalleviaDataException
            Throw New BelteRiaException(ex.ErrorNumber, ex.Severity, String.Format(Constants.GetLocalString(StringDecoder.Decode("ᒼᒺᒵᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ")), sSQL, ""), ex)
        End Try


        hBlobIDParam = params(0)

        ' IsNumeric is False for DBNull, so lBlobID keeps its default and the function returns 0.
        If IsNumeric(hBlobIDParam.Value) Then

            If m_hDBCachedFileBlobIDs Is Nothing Then
                m_hDBCachedFileBlobIDs = New Hashtable
            End If

            'add it to file blob cache, if it doesn't already exist
            If Not m_hDBCachedFileBlobIDs.Contains(StringDecoder.Decode("ᓧ") & CType(hBlobIDParam.Value, String)) Then
                hBlobFileNameParam = params(1)

                ' Prefixing with "" turns a Nothing result into an empty string before it is
                ' cached.
                m_hDBCachedFileBlobIDs.Add(StringDecoder.Decode("ᓧ") & CType(hBlobIDParam.Value, String), "" & CType(hBlobFileNameParam.Value, String))

            End If

            lBlobID = CType(hBlobIDParam.Value, Long)

        End If
        Return lBlobID

    End Function

    ''' <summary>
    ''' Gets or sets the user credentials object
    ''' </summary>
    ''' <returns>Returns the current UserCredentials object</returns>
    ''' <remarks>This object is used to access information about a user</remarks>
    Public Property Credentials() As UserCredentials
        Get
            Return m_oUser
        End Get
        Set(ByVal value As UserCredentials)
            m_oUser = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the DataAction objects
    ''' </summary>
    ''' <returns>Returns the current DataAction object</returns>
    ''' <remarks>This object is used for data access tasks</remarks>
    Public Property DataExecutor() As DataAction
        Get
            Return m_dao
        End Get
        Set(ByVal value As DataAction)
            m_dao = value
        End Set
    End Property

    Public ReadOnly Property FileDBKeys() As Hashtable
        Get
            If m_hFileDBKeys Is Nothing Then
                m_hFileDBKeys = New Hashtable
            End If
            Return m_hFileDBKeys
        End Get
    End Property

    ''' <summary>
    ''' Gets the owner of the schema of an entity
    ''' </summary>
    Private Function GetSchemaOwner(ByVal EntityName As String) As String
        Dim params As IDataParameter() = New IDataParameter(1) {}
        Dim DBParam As IDataParameter
        Dim EntityParam As IDataParameter = m_dao.GetDataParameter(StringDecoder.Decode("ᒩᒮᓗᓝᓒᓝᓢ"), SqlDbType.NVarChar, 50, EntityName)
        Dim sProc As String
        With EntityParam
            .Direction = ParameterDirection.Input
        End With
        DBParam = m_dao.GetDataParameter(StringDecoder.Decode("ᒩᒭᓊᓝᓊᓋᓊᓜᓎ"), SqlDbType.NVarChar, 50, "")
        With DBParam
            .Direction = ParameterDirection.Output
        End With
        params(0) = EntityParam
        params(1) = DBParam
        sProc = m_oUser.EntitiesDatabase & StringDecoder.Decode("ᒗᓍᓋᓘᒗᓜᓙᒰᓎᓝᒭᓊᓝᓊᓋᓊᓜᓎᒯᓛᓘᓖᒮᓗᓝᓒᓝᓢ")
        Try
            m_dao.ExecuteNonQueryParametrized(sProc, CommandType.StoredProcedure, params)
        Catch ex As ZalleviaDataException
            Throw New BelteRiaException(ex.ErrorNumber, ex.Severity, String.Format(Constants.GetLocalString(StringDecoder.Decode("ᒼᒺᒵᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ")), sProc, StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒦ") & EntityName), ex)
        End Try
        DBParam = params(1)
        ' A DBNull owner throws with the entity name. Any other value, including an empty string,
        ' is returned.
        If IsDBNull(DBParam.Value) Then
            Throw New BelteRiaException(String.Format(Constants.GetLocalString(StringDecoder.Decode("ᒰᒮᒽᒭᒪᒽᒪᒫᒪᒼᒮᒯᒻᒸᒶᒮᒷᒽᒲᒽᓂᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ")), EntityName))
        End If
        Return CStr(DBParam.Value)
    End Function

#Region " Generic Shared Functions "

    Public Function GetTimestamp() As String
        ' ToString uses the current culture's format, so the text varies by machine. It has
        ' whole-second precision and no UTC marker.
        Return DateTime.UtcNow.ToString
    End Function

    ''' <summary>
    ''' Gets the filename from a path
    ''' </summary>
    ''' <param name="fullPath">the qualified filename</param>
    ''' <returns>filename</returns>
    ''' <remarks>The full filepath is parsed and the filename is returned.</remarks>
    Public Function GetFileNameFromPath(ByRef fullPath As String) As String
        Dim lpos As Integer
        Dim lLastPos As Integer
        If InStr(fullPath, StringDecoder.Decode("ᓅ")) > 0 Then
            ' loop until we find the last one and return everything after that
            lpos = 0
            Dim bDone As Boolean = False
            While bDone = False
                lLastPos = lpos
                ' The loop records each separator position until InStr returns 0. For a
                ' 12-character path with separators at 3 and 8, lLastPos ends at 8 and Mid returns
                ' characters 9 to 12. A trailing separator yields "".
                lpos = InStr(lpos + 1, fullPath, StringDecoder.Decode("ᓅ"))
                bDone = (lpos = 0)
            End While
            Return Mid(fullPath, lLastPos + 1)
        Else
            Return fullPath
        End If
    End Function

    ' checks for the existence of the give file
    Public Function FileExists(ByRef path As String) As Boolean
        ' Any exception is reported as False instead of being raised.
        Try
            Return IO.File.Exists(path)
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function GetFileSize(ByRef path As String) As Long
        Try
            Dim fi As New IO.FileInfo(path)
            Return fi.Length
        Catch ex As Exception
            ' -1 signals a missing file, a bad path or denied access; a real length is never
            ' negative.
            Return -1
        End Try
    End Function
#End Region

End Module
