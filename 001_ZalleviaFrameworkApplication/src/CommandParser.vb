''' <summary>
''' Used internally to parse and validate Command Strings used to execute Zallevia Frame
''' </summary>
Public Class CommandParser

    Private m_strCommandString As String, mstrEntityName As String = "", mstrCommandType As String = ""
    Private mlngRecordID As Long = -1
    Private mParameters As ZalleviaCollection

    ''' <summary>
    ''' Constructor that accepts a command string
    ''' </summary>
    Friend Sub New(ByVal CommandString As String)
        Call ParseCommandString(CommandString, "")
    End Sub

    ''' <summary>
    ''' Constructor that accepts both a command string and an entity name
    ''' </summary>
    Friend Sub New(ByVal CommandString As String, ByVal EntityName As String)
        ' A name passed here is replaced if the string begins with its own entity name.
        Call ParseCommandString(CommandString, EntityName)
    End Sub

    ''' <summary>
    ''' Read only. Returns the full Command String after parsing: the Entity Name (if any) followed by the Command Type
    ''' and either the Record ID or the Parameter String, depending on the Command Type.
    ''' </summary>
    Public ReadOnly Property CommandString() As String
        Get
            ' An unset string concatenates as empty, so with no entity name only the command
            ' part is returned.
            Dim strFull As String

            If mstrEntityName <> "" Then
                strFull = mstrEntityName & MSI_COMMAND_SEPARATOR
            End If
            With Me
                Select Case .CommandType
                    ' Record and Entity commands rebuild as keyword, separator and ID,
                    ' including -1 when no ID was parsed.
                    Case CMD_RECORD, CMD_ENTITY
                        strFull = strFull & .CommandType & MSI_PARAMETER_SEPARATOR & mlngRecordID
                    Case CMD_PARAM
                        strFull = strFull & .ParameterString
                End Select
            End With

            CommandString = strFull

        End Get
    End Property

    ''' <summary>
    ''' Read only. Returns a single-line full parameter string formatted and ready to be passed to a Execute Zallevia Frame command
    ''' Returns an empty string if the Command Type is not CMD_PARAM.
    ''' </summary>
    Public ReadOnly Property ParameterString() As String
        Get
            If Me.CommandType = CMD_PARAM Then
                Dim strFull As String
                Dim item As CommandStringParameter

                strFull = ""
                ' With no parameters the result is empty, not a bare Param keyword.
                If Me.Parameters.Count > 0 Then
                    strFull = Me.CommandType & PARAM_START_CHAR
                    For Each item In Me.Parameters
                        strFull = strFull & item.Name & PARAM_EQUALS_CHAR & _
                            item.Value & MSI_COMMAND_SEPARATOR
                    Next
                    ' The loop leaves one separator after the last value, and this replaces it
                    ' with the closing char.
                    strFull = Left(strFull, Len(strFull) - 1) & PARAM_END_CHAR
                End If
                ParameterString = strFull

            Else
                'no params to return
                ParameterString = ""
            End If

        End Get
    End Property

    ''' <summary>
    ''' The name of the Zallevia Entity (table) that the command operates against.
    ''' </summary>
    Public Property EntityName() As String
        Get
            EntityName = mstrEntityName
        End Get
        Set(ByVal Value As String)
            mstrEntityName = Value
        End Set
    End Property

    ''' <summary>
    ''' The type of Command. May be one of:
    ''' Record - A command to open a specific record
    ''' Entity - A command that operates against a specific record of an Entity
    ''' Param - A command that is designed to pass Parameters to a pre-existing Entity Document.
    ''' You will get an error if you attempt to set this value programatically to anything other than these values or an empty string.
    ''' </summary>
    Public Property CommandType() As String
        Get
            CommandType = mstrCommandType
        End Get
        Set(ByVal Value As String)
            ' Matching ignores case and the value is stored uppercased, so the CMD_ constants
            ' must be uppercase to ever match.
            Select Case UCase(Value)
                Case CMD_RECORD, CMD_ENTITY, CMD_PARAM, ""
                    mstrCommandType = UCase(Value)
                    ' Any change of type, even to the same value, discards the parameter
                    ' collection, so set the type before adding parameters.
                    mParameters = Nothing
                Case Else
                    Throw New ValroVanInvalidCommandTypeException(Value)
            End Select

        End Set
    End Property

    ''' <summary>
    ''' If the CommandType is set to CMD_RECORD (Record) then use this value to determine what Record ID to open
    ''' </summary>
    Public Property RecordID() As Long
        Get
            RecordID = mlngRecordID
        End Get
        Set(ByVal Value As Long)
            mlngRecordID = Value
        End Set
    End Property

    ''' <summary>
    ''' If the CommandType is set to CMD_PARAM then these value will contain the Params derived from a String Command. Not used
    ''' with other Command Types.
    ''' </summary>
    Public ReadOnly Property Parameters() As ZalleviaCollection
        Get
            ' The collection is created on first read, so this property never returns Nothing.
            If mParameters Is Nothing Then
                mParameters = New ZalleviaCollection
            End If
            Parameters = mParameters
        End Get
    End Property

    Private Sub ParseCommandString(ByVal strString As String, ByVal strEntityName As String)
        Dim intPos As Integer, intNext As Integer, strItem As String, x As Integer
        Dim aryItem() As String, tmpParam As CommandStringParameter
        Dim intPos2 As Integer

        ' Removing from the last index down keeps the indexes still to visit from shifting.
        If Not mParameters Is Nothing Then
            For x = mParameters.Count To 1 Step -1
                mParameters.Remove(x)
            Next
        End If
        mstrEntityName = strEntityName

        'see if there is an EntityName in String - if so strip it out first
        intPos = InStr(strString, CMD_RECORD & MSI_PARAMETER_SEPARATOR, vbTextCompare)
        ' The keywords are tried in the order Record, Entity, Param, and the first one found
        ' sets the split point.
        If intPos = 0 Then
            intPos = InStr(strString, CMD_ENTITY & MSI_PARAMETER_SEPARATOR, vbTextCompare)
            If intPos = 0 Then
                intPos = InStr(strString, CMD_PARAM & PARAM_START_CHAR, vbTextCompare)
            End If
        End If


        ' No keyword means the whole string is at most an entity name, with no command type.
        If intPos = 0 Then
            mstrCommandType = ""
            strItem = strString
        Else
            ' Whatever comes before the keyword is a candidate entity name.
            strItem = Left(strString, intPos - 1)
            If strItem <> "" Then
                'we have a EntityName in the String
                x = 0
                intPos2 = 1
                Do While intPos2 <= Len(strItem)
                    intPos = InStr(intPos2, strItem, MSI_COMMAND_SEPARATOR)
                    If intPos > 0 Then
                        intPos = intPos + 1
                        x = x + 1
                        If x > 1 Then
                            'they have passed a command string with an EntityName and a CMD_ key word
                            strItem = Mid(strString, intPos)
                            Exit Do
                        End If
                    Else
                        Exit Do
                    End If
                    intPos2 = intPos + 1
                Loop
                If x < 2 Then
                    strItem = strString
                End If
            Else
                strItem = strString
            End If

        End If

        ' For blank or whitespace input the entity name from the constructor and the record ID
        ' of -1 are left as they are.
        If Len(Trim(strItem)) = 0 Then
            'nothing to do
        Else
            ' The lengths 5, 6 and 7 here and in the Mid offsets below must equal the lengths
            ' of the keyword-plus-separator prefixes they are compared with.
            If Len(strItem) <> 0 And UCase(Left(strItem, 5)) <> CMD_RECORD & MSI_PARAMETER_SEPARATOR _
                    And UCase(Left(strItem, 6)) <> CMD_ENTITY & MSI_PARAMETER_SEPARATOR _
                    And UCase(Left(strItem, 7)) <> CMD_PARAM & PARAM_START_CHAR Then
                'no EntityName passed, if we have record, entity or param, then just use strItem
                If InStr(strItem, MSI_COMMAND_SEPARATOR) > 0 Then
                    ' Text before the first separator becomes the entity name and replaces any
                    ' name passed to the constructor. Without a separator the whole trimmed
                    ' text is the name and no command follows.
                    mstrEntityName = Left(strItem, InStr(strItem, MSI_COMMAND_SEPARATOR) - 1)
                    strItem = Mid(strItem, InStr(strItem, MSI_COMMAND_SEPARATOR) + 1)
                Else
                    mstrEntityName = Trim(strItem)
                    strItem = ""
                End If
            End If

            ' This reset happens before the keyword checks, so Param commands and entity-only
            ' strings report -1.
            mlngRecordID = -1

            If UCase(Left(strItem, 5)) = CMD_RECORD & MSI_PARAMETER_SEPARATOR Then
                If IsWholeNumber(Mid(strItem, 6)) Then
                    mlngRecordID = CLng(Mid(strItem, 6))
                ElseIf UCase(strItem).Contains(CMD_PARAM) Then
                    If IsWholeNumber(Mid(Left(strItem, InStr(strItem, MSI_COMMAND_SEPARATOR) - 1), 6)) Then
                        mlngRecordID = CLng(Mid(Left(strItem, InStr(strItem, MSI_COMMAND_SEPARATOR) - 1), 6))
                        strItem = Mid(strItem, InStr(strItem, MSI_COMMAND_SEPARATOR) + 1)     ' Chop off CMD_RECORD
                        If UCase(Left(strItem, 7)) = CMD_PARAM & PARAM_START_CHAR Then
                            ' This drops the 7-character Param prefix and the final character,
                            ' which is taken to be the closing char without checking it.
                            If Len(Mid(strItem, 8)) = 0 Then
                                Throw New ValroVanInvalidCommandStringException(strString)
                            End If
                            aryItem = Split(Left(Mid(strItem, 8), Len(Mid(strItem, 8)) - 1), MSI_COMMAND_SEPARATOR)
                            For intPos = 0 To UBound(aryItem)
                                intNext = InStr(aryItem(intPos), PARAM_EQUALS_CHAR)
                                If intNext = 0 Then
                                    ' Every parameter needs an equals char; one item without
                                    ' it rejects the whole command string.
                                    Throw New ValroVanInvalidCommandStringException(strString)
                                Else
                                    tmpParam.Name = Left(aryItem(intPos), intNext - 1)
                                    tmpParam.Value = Mid(aryItem(intPos), intNext + 1)
                                    Me.Parameters.Add(tmpParam, tmpParam.Name)
                                End If
                            Next intPos
                        End If
                    End If
                Else
                    Throw New ValroVanInvalidCommandStringException(strString)
                End If
                mstrCommandType = CMD_RECORD
            ElseIf UCase(Left(strItem, 6)) = CMD_ENTITY & MSI_PARAMETER_SEPARATOR Then
                mstrCommandType = CMD_ENTITY
                ' An Entity command must carry a numeric record ID, otherwise the string is
                ' rejected.
                If IsWholeNumber(Mid(strItem, 7)) Then
                    mlngRecordID = CLng(Mid(strItem, 7))
                Else
                    Throw New ValroVanInvalidCommandStringException(strString)
                End If
            ElseIf UCase(Left(strItem, 7)) = CMD_PARAM & PARAM_START_CHAR Then
                mstrCommandType = CMD_PARAM
                If Len(Mid(strItem, 8)) = 0 Then
                    Throw New ValroVanInvalidCommandStringException(strString)
                End If
                aryItem = Split(Left(Mid(strItem, 8), Len(Mid(strItem, 8)) - 1), MSI_COMMAND_SEPARATOR)
                For intPos = 0 To UBound(aryItem)
                    intNext = InStr(aryItem(intPos), PARAM_EQUALS_CHAR)
                    If intNext = 0 Then
                        Throw New ValroVanInvalidCommandStringException(strString)
                    Else
                        tmpParam.Name = Left(aryItem(intPos), intNext - 1)
                        tmpParam.Value = Mid(aryItem(intPos), intNext + 1)
                        Me.Parameters.Add(tmpParam, tmpParam.Name)
                    End If
                Next intPos
            End If
        End If

    End Sub

    Private Function IsWholeNumber(ByVal strValue As String) As Boolean
        Return IsNumeric(strValue) AndAlso CDbl(strValue) = Int(CDbl(strValue))
    End Function

End Class
