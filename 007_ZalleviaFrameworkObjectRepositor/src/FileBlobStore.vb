' Moves object BLOBs between the repository database and local files, using the shared
' DataExecutor and schema owner from DatabaseContext. ReadBlobFromDB first calls
' VerifyRepositoryService, which writes a request file through CommitChangesToCache and waits on
' the repository service. It then reads a single row by ID and writes its BLOB column to the given
' file. StoreBlob reads a local file into memory, then runs two statements inside one transaction:
' one replaces the BLOB, the other records timestamp, version, local name and size. Any failure in
' that transaction rolls it back and rethrows.
Imports Zallevia.Framework.DataServices

''' <summary>
''' Reads and writes object BLOBs of the object repository
''' </summary>
Module FileBlobStore

    ''' <summary>
    ''' Writes the BLOB of a repository object to a local file
    ''' </summary>
    ''' <returns>Returns the file name, or an empty string if no record was found</returns>
    Public Function ReadBlobFromDB(ByVal ID As Long, ByVal FileName As String) As String
        Dim fs As IO.FileStream = Nothing
        Dim params As IDataParameter() = New IDataParameter(0) {}
        ' The service request comes before any query, and a failed service control throws, so no
        ' database read happens in that case.
        VerifyRepositoryService(FileName)
        Dim reader As IDataReader
        Dim sRet As String
        Dim IDParam As IDataParameter
        ' Reading GetObjectRepositoryOwner looks up the owner on first use, so that lookup can
        ' itself throw here.
        Dim sProc As String = DatabaseContext.GetObjectRepositoryOwner & StringDecoder.Decode("ᒗᓍᓋᓘᒗᓜᓙᒰᓎᓝᒸᓋᓓᓎᓌᓝᒹᓛᓎᓏᓎᓛᓛᓎᓍᒫᒵᒸᒫ")
        IDParam = DatabaseContext.DataExecutor.GetDataParameter(StringDecoder.Decode("ᒩᒲᒭ"), SqlDbType.Int)
        Dim behavior As CommandBehavior
        Dim iLength As Integer
        Dim bytes As Byte()
        With IDParam
            .Direction = ParameterDirection.Input
            .Value = ID
        End With
        params(0) = IDParam
        Try
            behavior = CommandBehavior.SingleRow
            ' Outside a transaction, CloseConnection makes reader.Close release the connection.
            ' Inside one, the connection must stay open for the caller's other statements.
            If Not DatabaseContext.DataExecutor.InTransaction() Then
                behavior = behavior Or CommandBehavior.CloseConnection
            End If
            reader = DatabaseContext.DataExecutor.ExecuteDataReaderParametrized(sProc, CommandType.StoredProcedure, params, behavior)
        Catch ex As ZalleviaDataException
            Throw New BelteRiaException(ex.ErrorNumber, ex.Severity, String.Format(Constants.GetLocalString(StringDecoder.Decode("ᒼᒺᒵᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ")), sProc, ""), ex)
        End Try
        Try
            ' An empty result returns an empty string and leaves FileName unwritten, though the
            ' service request has already been sent.
            If reader Is Nothing Then
                Return ""
            End If
            If Not reader.Read() Then
                Return ""
            End If
            bytes = CType(reader(StringDecoder.Decode("ᒫᒵᒸᒫᒭᓊᓝᓊ")), Byte())
            ' FileMode.Create truncates any existing file of that name, so the old contents are
            ' fully replaced by the BLOB.
            fs = New IO.FileStream(FileName, IO.FileMode.Create, IO.FileAccess.Write)
            iLength = bytes.Length
            fs.Write(bytes, 0, iLength)
            sRet = FileName
        Finally
            ' This Finally also runs on both early returns, so the reader is closed whatever the
            ' outcome.
            If reader IsNot Nothing Then
                reader.Close()
                reader.Dispose()
            End If
            If fs IsNot Nothing Then
                fs.Close()
            End If
        End Try
        Return sRet
    End Function

    ''' <summary>
    ''' Asks the object repository service to handle the given file
    ''' </summary>
    Private Function VerifyRepositoryService(ByRef FileName As String) As Boolean
        ' Per CommitChangesToCache, action 6 prepares a blob download. It returns 128 + 6 = 134,
        ' so ControlService waits until the service has deleted the request.
        Dim iCommand As Integer = 6
        Dim iRequest As Short
        Dim sMachineName As String
        Dim sValue1 As String = ""
        Dim sValue2 As String = ""
        Dim sValue3 As String = ""
        Dim sValue4 As String = ""
        Dim lValue As Long = -1
        Dim sValue5 As String = ""
        ' sMachineName is filled ByRef with the request file's path and passed on to
        ' ControlService. lValue of -1 goes through as the user ID unchanged.
        iRequest = DatabaseContext.CommitChangesToCache(iCommand, sMachineName, FileName, sValue1, sValue2, sValue3, sValue4, lValue, sValue5)
        If Not ServiceHelper.ControlService(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒼᓎᓛᓟᓒᓌᓎ"), iRequest, True, sMachineName) Then
            Throw New BelteRiaException(Constants.GetLocalString(StringDecoder.Decode("ᒸᒫᒳᒮᒬᒽᒻᒮᒹᒸᒼᒲᒽᒸᒻᓂᒼᒮᒻᒿᒲᒬᒮᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ")))
        End If
        Return True
    End Function

    ''' <summary>
    ''' Plain copy. The destination path is returned, typed as Object.
    ''' </summary>
    Public Function ReadBlobFromFile(ByRef Source As String, ByRef Destination As String) As Object
        FileCopy(Source, Destination)
        Return Destination
    End Function

    ''' <summary>
    ''' Stores the contents of a local file as the BLOB of a repository object
    ''' </summary>
    Friend Function StoreBlob(ByVal ID As Long, ByVal FileName As String, ByVal bOverwrite As Boolean) As Boolean
        Dim bInTransaction As Boolean
        Dim params As IDataParameter() = New IDataParameter(2) {}
        Dim bRet As Boolean
        Dim lSize As Long
        Dim BlobParam, IDParam, ReturnParam As IDataParameter
        Dim fs As IO.FileStream = Nothing
        Dim textReader As IO.TextReader = Nothing
        ' Name and size come from the path before the file is opened. GetFileSize yields -1 if the
        ' file cannot be read.
        Dim sLocalName As String = DatabaseContext.GetFileNameFromPath(FileName)
        lSize = DatabaseContext.GetFileSize(FileName)
        Dim sSQL, sTimestamp As String
        ' An empty file version is replaced by a fixed text so the version column always gets a
        ' value.
        Dim sVersion As String = CStr(IIf(FileVersionInfo.GetVersionInfo(FileName).FileVersion = "", StringDecoder.Decode("ᒷᓘᒉᓟᓎᓛᓜᓒᓘᓗ"), FileVersionInfo.GetVersionInfo(FileName).FileVersion))
        sTimestamp = DatabaseContext.GetTimestamp()
        ReturnParam = DatabaseContext.DataExecutor.GetDataParameter(StringDecoder.Decode("ᒩᒻᓎᓝᓞᓛᓗ"), SqlDbType.Int)
        IDParam = DatabaseContext.DataExecutor.GetDataParameter(StringDecoder.Decode("ᒩᒲᒭ"), SqlDbType.Int, ID)
        BlobParam = DatabaseContext.DataExecutor.GetDataParameter(StringDecoder.Decode("ᒩᒫᒵᒸᒫᒭᓊᓝᓊ"), SqlDbType.VarBinary, Integer.MaxValue, Nothing)
        Dim bytes As Byte()
        With ReturnParam
            .Direction = ParameterDirection.ReturnValue
        End With
        With BlobParam
            .Direction = ParameterDirection.Input
            Try
                ' The whole file is read into one array sized from its length. CInt limits this to
                ' files within Integer range.
                fs = New IO.FileStream(FileName, IO.FileMode.Open, IO.FileAccess.Read)
                bytes = New Byte(CInt(fs.Length) - 1) {}
                fs.Read(bytes, 0, CInt(fs.Length))
                .Value = bytes
                If .Value Is Nothing OrElse .Value Is DBNull.Value Then
                    textReader = New IO.StreamReader(FileName)
                    .Value = textReader.ReadToEnd()
                End If
            Finally
                If fs IsNot Nothing Then
                    fs.Close()
                End If
                If textReader IsNot Nothing Then
                    textReader.Close()
                End If
            End Try
        End With
        params(0) = ReturnParam
        params(1) = IDParam
        params(2) = BlobParam
        ' The transaction starts only after the file is read, so file errors never leave a
        ' transaction open.
        DatabaseContext.DataExecutor.BeginTransaction()
        bInTransaction = True
        Try
            Try
                DatabaseContext.DataExecutor.ExecuteNonQueryParametrized(DatabaseContext.GetObjectRepositoryOwner & StringDecoder.Decode("ᒗᓍᓋᓘᒗᓜᓙᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒸᓋᓓᓎᓌᓝᓈᒾᓙᓍᓊᓝᓎᒸᓋᓓᓎᓌᓝ"), CommandType.StoredProcedure, params)
            Catch ex As ZalleviaDataException
                Throw New BelteRiaException(ex.ErrorNumber, ex.Severity, String.Format(Constants.GetLocalString(StringDecoder.Decode("ᒭᒲᒻᒮᒬᒽᒼᒽᒸᒻᒮᒸᒫᒳᒮᒬᒽᒫᒵᒸᒫᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ")), FileName), ex)
            End Try
            ReturnParam = params(0)
            ' The procedure's return value must be 1. Any other value throws, and the outer Catch
            ' rolls back.
            If CInt(ReturnParam.Value) <> 1 Then
                Throw New BelteRiaException(StringDecoder.Decode("ᒾᓙᓍᓊᓝᓒᓗᓐᒉᒫᒵᒸᒫᒭᓊᓝᓊᒉᓠᓊᓜᒉᓗᓘᓝᒉᓜᓞᓌᓌᓎᓜᓜᓏᓞᓕᒗᒉᒑ") & FileName & StringDecoder.Decode("ᒕᒉ") & CStr(ReturnParam.Value) & StringDecoder.Decode("ᒒ"))
            End If
            ' This statement is built as text, so single quotes in the version and local name are
            ' doubled to keep the literals intact. The timestamp is the UTC text from
            ' GetTimestamp.
            sSQL = DatabaseContext.GetObjectRepositoryOwner & StringDecoder.Decode("ᒗᓍᓋᓘᒗᓜᓙᒾᓙᓍᓊᓝᓎᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒸᓋᓓᓎᓌᓝᓜᒉᒩᒲᒭᒦ") & CStr(ID) & StringDecoder.Decode("ᒕᒩᒾᓙᓍᓊᓝᓎᓍᒦᒐ") & sTimestamp & StringDecoder.Decode("ᒐᒕᒩᒿᓎᓛᓜᓒᓘᓗᒦᒐ") & Replace(sVersion, "'", "''") & StringDecoder.Decode("ᒐᒕᒩᒵᓘᓌᓊᓕᒷᓊᓖᓎᒦᒐ") & Replace(sLocalName, "'", "''") & StringDecoder.Decode("ᒐᒕᒩᒫᓢᓝᓎᓜᒦ") & CStr(lSize)
            Try
                DatabaseContext.DataExecutor.ExecuteNonQuery(sSQL)
            Catch ex As ZalleviaDataException
                Throw New BelteRiaException(ex.ErrorNumber, ex.Severity, String.Format(Constants.GetLocalString(StringDecoder.Decode("ᒭᒲᒻᒮᒬᒽᒼᒽᒸᒻᒮᒸᒫᒳᒮᒬᒽᓈᒮᓁᒬᒮᒹᒽᒲᒸᒷᓈᒶᒮᒼᒼᒪᒰᒮ")), FileName, CStr(ReturnParam.Value)), ex)
            End Try
            DatabaseContext.DataExecutor.CommitTransaction()
            bInTransaction = False
            bRet = True
        Catch ex As Exception
            ' The flag limits rollback to an open transaction. Throw then rethrows the original
            ' exception with its stack intact.
            If bInTransaction Then
                DatabaseContext.DataExecutor.RollbackTransaction()
                bInTransaction = False
            End If
            Throw
        End Try
        Return bRet
    End Function

End Module
