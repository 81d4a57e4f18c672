Imports System.Xml
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.BusinessLogic.AttributeManagement
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.Security


Partial Public Class MitaNex
    Inherits MitaNexBase

#Region "Private Member Variables"
#End Region

    ''' <summary>Logs the record version info to the record history when TrackRecordHistory is true and the record is dirty.</summary>
    ''' <remarks>Returns False only if a version comment is required and none was given, otherwise True.</remarks>
    Protected Overridable Function RecordVersionInfo(ByVal TransactionID As String, Optional ByVal bCheckDirtyAgain As Boolean = False) As Boolean
        ' The delete path logs a fixed marker XML, while every other path logs the change XML
        ' captured earlier in m_sTempRecordChangeXML. Both pass through ReplaceFieldValuesInXml
        ' before LogRecordHistory writes them. versionComments and the four contact strings stay
        ' empty unless the comment dialog fills them.
        Dim versionComments As String = ""
        Dim fld As ZalleviaDataFieldBase
        Dim bDirty As Boolean
        Dim sRecordVersionXML As String
        Dim sPerson As String = ""
        Dim sTitle As String = ""
        Dim sPhone As String = ""
        Dim sEmail As String = ""
        Dim sObjectData As String = ""

        ' With the default False the record counts as dirty without being checked again. Only a
        ' True argument makes IsDirty decide whether anything is logged.
        If bCheckDirtyAgain = True Then
            bDirty = Me.IsDirty
        Else
            bDirty = True
        End If

        If TrackRecordHistory = True Then

            If bDirty Then
                Dim sNameFieldValue As String = ""

                sRecordVersionXML = ""
                sPerson = ""
                sTitle = ""
                sEmail = ""
                sPhone = ""
                sObjectData = ""
                ' While a delete is under way, no change XML is used and no comment dialog is
                ' shown. A marker element naming the record is logged instead.
                If _deleteStarted = True Then
                    ' The record id is the fallback name. It stays the name when no field is
                    ' marked as the name field or when that field's value is Nothing.
                    sNameFieldValue = RecordID.ToString
                    For Each fld In Me.Fields
                        If fld.IsNameField Then
                            If Not fld.Value Is Nothing Then
                                sNameFieldValue = fld.Value.ToString
                                ' Typographic single quotes are each replaced by two straight
                                ' apostrophes. For example, "O’Neil" becomes "O''Neil".
                                sNameFieldValue = sNameFieldValue.Replace("’", "''")
                                sNameFieldValue = sNameFieldValue.Replace("‘", "''")
                            Else
                                Exit For
                            End If
                            Exit For
                        End If

                    Next

                    ' A top-level record logs the entity name and id. A sub-type record logs its
                    ' id and name, escaped with SecurityElement.Escape, so "A&B" is written as
                    ' "A&amp;B".
                    If Me.SubTypeLevel = 0 Then
                        sRecordVersionXML = "<NewEntityRecord><Entity>" & Me.EntityName & "</Entity><RecordId>" & RecordID.ToString & "</RecordId></NewEntityRecord>"
                    Else
                        sRecordVersionXML = "<NewSubtypeRecord><RecordId>" & RecordID.ToString & "</RecordId><RecordName>" & Global.System.Security.SecurityElement.Escape(sNameFieldValue) & "</RecordName></NewSubtypeRecord>"
                    End If
                Else
                    ' Only carriage returns and line feeds are stripped, and only at the ends;
                    ' TrimWhitespace keeps spaces and tabs.
                    sRecordVersionXML = TrimWhitespace(Me.m_sTempRecordChangeXML)
                    ' A cancelled dialog or an empty comment returns False before anything is
                    ' logged. The caller can use that False to stop the save.
                    If Me.RequireVersionComment Then
                        versionComments = ShowVersionCommentsDialog(m_sTempRecordChangeString, sPerson, sTitle, sPhone, sEmail)
                        If Len(versionComments) = 0 Then
                            Return False
                        End If
                    End If
                End If

                ' True asks GetObjectData for a snapshot with an incremented version. When object
                ' data is omitted, an empty snapshot is logged and the replacement step is
                ' skipped.
                If Me.RecordHistoryOmitObjectData = False Then
                    sObjectData = GetObjectData(True)
                Else
                    sObjectData = ""
                End If

                If sObjectData.Length > 0 Then
                    ' The snapshot is searched by each element's first attribute, with InnerText
                    ' as the value. The change XML below is searched by the second attribute, with
                    ' InnerXml as the value.
                    ReplaceFieldValuesInXml(sObjectData, False)

                End If

                ReplaceFieldValuesInXml(sRecordVersionXML, True)

                LogRecordHistory(TransactionID, EntityID, RecordID, sRecordVersionXML, sObjectData, versionComments, sPerson, sEmail, sTitle, sPhone)

                Return True
            End If
        End If

        ' Reached when history tracking is off or the record is not dirty; True is returned
        ' without logging.
        Return True

    End Function
    ''' <summary>Replaces the values of one field with those of another field in the passed XML.</summary>
    Private Sub ReplaceFieldValuesInXml(ByRef sXML As String, ByVal bIncludesNewRecord As Boolean)
        ' Swaps the text of one decoded field's value for another's throughout sXML. It first
        ' tries the values found inside the XML, then the fields' current values, then their old
        ' values. bRemoved is set only by the first strategy, so the second and third can both
        ' run.
        Try
            Dim bRemoved As Boolean
            Dim nodelist As Xml.XmlNodeList
            Dim xDoc As Xml.XmlDocument
            Dim sNewDateModified As String = ""
            Dim sOLDDateModified As String = ""

            xDoc = New Xml.XmlDocument
            ' This marker replacement happens before parsing, so sXML is changed even if LoadXml
            ' later fails.
            If sXML.Contains(StringDecoder.Decode("ᒏ")) Then
                If Not sXML.Contains(StringDecoder.Decode("ᒏᓊᓖᓙᒤ")) Then
                    sXML = sXML.Replace(StringDecoder.Decode("ᒏ"), StringDecoder.Decode("ᒏᓊᓖᓙᒤ"))
                End If
            End If
            ' LoadXml throws on an empty or malformed string. The Catch below publishes the error
            ' and leaves sXML with only the marker replacement.
            xDoc.LoadXml(sXML)
            nodelist = xDoc.GetElementsByTagName(StringDecoder.Decode("ᒬᒬᒹᓊᓛᓝᓒᓊᓕ"))
            bRemoved = False
            ' Each top-level node with children is searched in turn. The search stops at the first
            ' non-empty value.
            For i As Integer = 0 To xDoc.ChildNodes.Count - 1
                If xDoc.ChildNodes(i).HasChildNodes Then
                    sNewDateModified = FindXmlValue(xDoc.ChildNodes(i), StringDecoder.Decode("ᒬᒬᒪᓌᓌᓘᓞᓗᓝᒷᓞᓖᓋᓎᓛ"), bIncludesNewRecord)
                    If sNewDateModified.Length > 0 Then Exit For
                End If
            Next


            For i As Integer = 0 To xDoc.ChildNodes.Count - 1
                If xDoc.ChildNodes(i).HasChildNodes Then
                    sOLDDateModified = FindXmlValue(xDoc.ChildNodes(i), StringDecoder.Decode("ᒬᒬᒹᓊᓛᓝᓒᓊᓕ"), bIncludesNewRecord)
                    If sOLDDateModified.Length > 0 Then Exit For
                End If
            Next


            ' Every occurrence of the first value's text is replaced, not only the one inside its
            ' element. A value that also appears elsewhere in the XML is replaced there too.
            If sNewDateModified.Length > 0 AndAlso sOLDDateModified.Length > 0 Then
                sXML = sXML.Replace(sNewDateModified, sOLDDateModified)
                bRemoved = True
            End If

            ' This fallback runs when either value was missing from the XML. It needs both fields
            ' to exist and both current values to be non-empty.
            If bRemoved = False AndAlso Not GetField(StringDecoder.Decode("ᒬᒬᒪᓌᓌᓘᓞᓗᓝᒷᓞᓖᓋᓎᓛ")) Is Nothing _
                    AndAlso GetField(StringDecoder.Decode("ᒬᒬᒪᓌᓌᓘᓞᓗᓝᒷᓞᓖᓋᓎᓛ")).Value.ToString.Length > 0 _
                    AndAlso Not GetField(StringDecoder.Decode("ᒬᒬᒹᓊᓛᓝᓒᓊᓕ")) Is Nothing _
                    AndAlso GetField(StringDecoder.Decode("ᒬᒬᒹᓊᓛᓝᓒᓊᓕ")).Value.ToString.Length > 0 Then
                sXML = sXML.Replace(GetField(StringDecoder.Decode("ᒬᒬᒪᓌᓌᓘᓞᓗᓝᒷᓞᓖᓋᓎᓛ")).Value.ToString, _
                    GetField(StringDecoder.Decode("ᒬᒬᒹᓊᓛᓝᓒᓊᓕ")).Value.ToString)
            End If

            ' The old values are tried in the same way. If both fallbacks qualify, the old-value
            ' replacement runs on text already changed by the current-value one.
            If bRemoved = False AndAlso Not GetField(StringDecoder.Decode("ᒬᒬᒪᓌᓌᓘᓞᓗᓝᒷᓞᓖᓋᓎᓛ")) Is Nothing _
                    AndAlso GetField(StringDecoder.Decode("ᒬᒬᒪᓌᓌᓘᓞᓗᓝᒷᓞᓖᓋᓎᓛ")).GetOldValue.ToString.Length > 0 _
                    AndAlso Not GetField(StringDecoder.Decode("ᒬᒬᒹᓊᓛᓝᓒᓊᓕ")) Is Nothing _
                    AndAlso GetField(StringDecoder.Decode("ᒬᒬᒹᓊᓛᓝᓒᓊᓕ")).GetOldValue.ToString.Length > 0 Then
                sXML = sXML.Replace(GetField(StringDecoder.Decode("ᒬᒬᒪᓌᓌᓘᓞᓗᓝᒷᓞᓖᓋᓎᓛ")).GetOldValue.ToString, _
                    GetField(StringDecoder.Decode("ᒬᒬᒹᓊᓛᓝᓒᓊᓕ")).GetOldValue.ToString)
            End If


        Catch Ex As Exception
            ExceptionManager.Publish(Ex)
        End Try
    End Sub
    ''' <summary>
    ''' Depth-first search for the child element whose chosen attribute equals sFieldName. With
    ''' bIsUpdatedField True it checks the second attribute and returns InnerXml; otherwise it
    ''' checks the first attribute and returns InnerText. A match returns at once, even when its
    ''' value is empty. An empty result from a nested search lets the parent try later siblings.
    ''' </summary>
    Private Function FindXmlValue(ByVal xNode As XmlNode, ByVal sFieldName As String, ByVal bIsUpdatedField As Boolean) As String
        Dim sDateModified As String = ""

        For iChild As Integer = 0 To xNode.ChildNodes.Count - 1
            If bIsUpdatedField Then
                If Not xNode.ChildNodes(iChild).Attributes Is Nothing AndAlso xNode.ChildNodes(iChild).Attributes.Count > 1 AndAlso xNode.ChildNodes(iChild).Attributes(1).InnerText = sFieldName Then
                    Return xNode.ChildNodes(iChild).InnerXml

                End If
            ElseIf Not xNode.ChildNodes(iChild).Attributes Is Nothing AndAlso xNode.ChildNodes(iChild).Attributes.Count > 0 AndAlso xNode.ChildNodes(iChild).Attributes(0).InnerText = sFieldName Then
                Return xNode.ChildNodes(iChild).InnerText

            End If
            If xNode.ChildNodes(iChild).HasChildNodes Then
                sDateModified = FindXmlValue(xNode.ChildNodes(iChild), sFieldName, bIsUpdatedField)
                If sDateModified.Length > 0 Then Return sDateModified
            End If


        Next

        Return sDateModified
    End Function

    ''' <summary>
    ''' Used on each generated history statement, with the top-level record's Fields. The old value
    ''' text of the first decoded field becomes the second field's old value, then the current value
    ''' text is swapped the same way. Nothing happens unless the text contains the first field's
    ''' name and both fields exist.
    ''' </summary>
    Private Sub ReplaceFieldValues(ByRef sRecordXML As String, ByRef oFields As ZalleviaDataFieldsBase)
        If sRecordXML.Contains(StringDecoder.Decode("ᒬᒬᒪᓌᓌᓘᓞᓗᓝᒷᓞᓖᓋᓎᓛ")) Then
            If Not oFields(StringDecoder.Decode("ᒬᒬᒪᓌᓌᓘᓞᓗᓝᒷᓞᓖᓋᓎᓛ")) Is Nothing AndAlso Not oFields(StringDecoder.Decode("ᒬᒬᒹᓊᓛᓝᓒᓊᓕ")) Is Nothing Then
                If oFields(StringDecoder.Decode("ᒬᒬᒪᓌᓌᓘᓞᓗᓝᒷᓞᓖᓋᓎᓛ")).GetOldValue.ToString.Length > 0 Then
                    sRecordXML = sRecordXML.Replace(oFields(StringDecoder.Decode("ᒬᒬᒪᓌᓌᓘᓞᓗᓝᒷᓞᓖᓋᓎᓛ")).GetOldValue.ToString, _
                        oFields(StringDecoder.Decode("ᒬᒬᒹᓊᓛᓝᓒᓊᓕ")).GetOldValue.ToString)
                End If
                If oFields(StringDecoder.Decode("ᒬᒬᒪᓌᓌᓘᓞᓗᓝᒷᓞᓖᓋᓎᓛ")).Value.ToString.Length > 0 Then
                    sRecordXML = sRecordXML.Replace(oFields(StringDecoder.Decode("ᒬᒬᒪᓌᓌᓘᓞᓗᓝᒷᓞᓖᓋᓎᓛ")).Value.ToString, _
                        oFields(StringDecoder.Decode("ᒬᒬᒹᓊᓛᓝᓒᓊᓕ")).Value.ToString)
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Uses 1-based Mid$ positions. For vbCrLf &amp; "&lt;x/&gt;" &amp; vbLf (7 characters), the
    ''' front scan stops at 3 and the back scan at 6, giving Mid$(s, 3, 4) = "&lt;x/&gt;". An empty
    ''' string or one made only of CR/LF returns "".
    ''' </summary>
    Private Function TrimWhitespace(ByVal sInput As String) As String
        Dim StopPos As Integer
        Dim i As Integer
        StopPos = Len(sInput)
        For i = 1 To StopPos
            If Asc(Mid$(sInput, i, 1)) <> 13 AndAlso Asc(Mid$(sInput, i, 1)) <> 10 Then Exit For
        Next
        If i > StopPos Then Return ""
        Dim iFrontTrimStop As Integer
        iFrontTrimStop = i
        For i = StopPos To 1 Step -1
            If Asc(Mid$(sInput, i, 1)) <> 13 AndAlso Asc(Mid$(sInput, i, 1)) <> 10 Then Exit For
        Next
        Return Mid$(sInput, iFrontTrimStop, i - iFrontTrimStop + 1)
    End Function
    ''' <summary>
    ''' When the form is not closed with OK, the ByRef values are left as they are and the function
    ''' returns Nothing. Len(Nothing) is 0, so RecordVersionInfo treats that the same as an empty
    ''' comment.
    ''' </summary>
    Private Function ShowVersionCommentsDialog(ByVal sInput As String, ByRef Person As String, ByRef Title As String, ByRef Phone As String, ByRef Email As String) As String
        Using frm As New VersionCommentsForm(sInput)
            If frm.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                Person = frm.NameValue
                Title = frm.TitleValue
                Phone = frm.PhoneValue
                Email = frm.EmailValue
                Return frm.CommentsValue
            End If
        End Using

    End Function

    ''' <summary>Return string representation of the current record changes, prefixed with the optionally passed line prefix.</summary>
    Public Overrides ReadOnly Property RecordChangeString(ByVal sLinePrefix As String) As String
        Get
            ' A missing or empty change XML returns "" without calling the database.
            Dim sRecChangeXml As String = Me.RecordChangeXML
            If (sRecChangeXml IsNot Nothing) AndAlso (sRecChangeXml.Length > 0) Then
                Dim sTargetDS As String = UserCredentials.EntitiesDatabase + StringDecoder.Decode("ᒗᓍᓋᓘᒗᓜᓙᒽᓛᓊᓗᓜᓕᓊᓝᓎᓁᒶᒵᒬᓑᓊᓗᓐᓎᓜᒲᓗᓝᓘᒬᓑᓊᓗᓐᓎᒼᓝᓛᓒᓗᓐ")
                Dim paramAry(2) As IDataParameter
                Dim sRecString As String = ""
                ' The change XML and entity id go in, and the readable text comes back through the
                ' third, output parameter.
                paramAry(0) = _dataAction.GetDataParameter(StringDecoder.Decode("ᒩᓁᒶᒵᒬᓑᓊᓗᓐᓎᓜ"), SqlDbType.NVarChar, -1, sRecChangeXml)
                paramAry(1) = _dataAction.GetDataParameter(StringDecoder.Decode("ᒩᒮᓗᓝᓒᓝᓢᒲᒭ"), SqlDbType.BigInt, EntityID)
                paramAry(2) = _dataAction.GetDataParameter(StringDecoder.Decode("ᒩᒬᓑᓊᓗᓐᓎᒼᓝᓛᓒᓗᓐ"), SqlDbType.NVarChar, -1, Nothing)
                paramAry(2).Direction = ParameterDirection.Output

                _dataAction.ExecuteNonQueryParametrized(sTargetDS, CommandType.StoredProcedure, paramAry)
                ' A NULL output value leaves the result as "".
                If paramAry(2).Value IsNot Nothing AndAlso paramAry(2).Value IsNot Convert.DBNull Then
                    sRecString = paramAry(2).Value.ToString
                End If

                ' The prefix is added once, before the whole text, and not before each line inside
                ' it.
                If Not sLinePrefix Is Nothing AndAlso sLinePrefix.Length > 0 Then
                    Return sLinePrefix + sRecString
                Else
                    Return sRecString
                End If
            End If
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Low level method - uses the database directly to log changes to a record.
    ''' </summary>
    ''' <param name="TransactionID">Transaction ID if applicable</param>
    ''' <param name="EntityID">Entity ID of the record</param>
    ''' <param name="RecordID">Record ID of the record</param>
    ''' <param name="Changes">XML string containing specific changes.</param>
    ''' <param name="VersionComments">String containing the version comments for this record change.</param>
    ''' <param name="RecordData">Full XML data in snapshot format for the entire record.</param>
    Public Overrides Sub LogRecordHistory(ByVal TransactionID As String, ByVal EntityID As Long, ByVal RecordID As Long, ByVal Changes As String, ByVal RecordData As String, _
    ByVal VersionComments As String, ByVal Person As String, ByVal Email As String, ByVal Title As String, ByVal Phone As String)
        ' Writes one changeset row through spcLogRecordChangeset, reading back the new version id.
        ' It then refreshes the loaded version, and only when object data is kept writes per-field
        ' history and updates the cache.
        Dim sSQL As String = ""
        Dim sTargetDS As String = ""
        Dim vParms(9) As IDataParameter

        sTargetDS = UserCredentials.EntitiesDatabase + ".dbo.spcLogRecordChangeset"

        vParms(0) = _dataAction.GetDataParameter(DataAction.tsParameterPrefix & "EntityID", SqlDbType.BigInt, EntityID)
        vParms(1) = _dataAction.GetDataParameter(DataAction.tsParameterPrefix & "RecordID", SqlDbType.BigInt, RecordID)
        vParms(2) = _dataAction.GetDataParameter(DataAction.tsParameterPrefix & "Changes", SqlDbType.NText, Changes)
        vParms(3) = _dataAction.GetDataParameter(DataAction.tsParameterPrefix & "VersionComments", SqlDbType.NText, VersionComments)
        vParms(4) = _dataAction.GetDataParameter(DataAction.tsParameterPrefix & "RecordData", SqlDbType.NText, RecordData)
        vParms(5) = _dataAction.GetDataParameter(DataAction.tsParameterPrefix & "Person", SqlDbType.NVarChar, 100, Person)
        vParms(6) = _dataAction.GetDataParameter(DataAction.tsParameterPrefix & "Title", SqlDbType.NVarChar, 100, Title)
        vParms(7) = _dataAction.GetDataParameter(DataAction.tsParameterPrefix & "Email", SqlDbType.NVarChar, 100, Email)
        vParms(8) = _dataAction.GetDataParameter(DataAction.tsParameterPrefix & "Phone", SqlDbType.NVarChar, 100, Phone)
        ' VersionID is an output parameter seeded with 0. After the call it holds the id that
        ' UpdateRecordHistoryVersion receives.
        vParms(9) = _dataAction.GetDataParameter(DataAction.tsParameterPrefix & "VersionID", SqlDbType.BigInt)
        vParms(9).Direction = ParameterDirection.Output
        vParms(9).Value = 0
        _dataAction.ExecuteNonQueryParametrized(sTargetDS, CommandType.StoredProcedure, vParms)
        ' Re-read after logging, so _loadedRecordVersion matches the version just written.
        _loadedRecordVersion = Me.GetLatestRecordVersion

        If Me.RecordHistoryOmitObjectData = False Then
            ' _isCreatePending is passed as bUseVarChar, so while a create is pending no per-field
            ' history SQL is run. SaveToCache still runs in this branch.
            UpdateRecordHistoryVersion(CLng(vParms(9).Value), _isCreatePending)
            SaveToCache()
        End If

    End Sub
    ''' <summary>Builds the change history SQL for the given record version and executes it, unless bUseVarChar is True.</summary>
    Private Sub UpdateRecordHistoryVersion(ByVal lVersionID As Long, ByVal bUseVarChar As Boolean)
        ' With bUseVarChar True nothing is built or executed.
        If bUseVarChar = False Then
            Dim sSQL As String
            Dim sHeader As String = StringDecoder.Decode("ᒮᓁᒮᒬᒉ") + UserCredentials.EntitiesDatabase + StringDecoder.Decode("ᒗᓍᓋᓘᒗᓜᓙᒬᓛᓎᓊᓝᓎᒮᓗᓝᓒᓝᓢᒻᓎᓌᓘᓛᓍᒿᓎᓛᒬᓑᓊᓗᓐᓎᒉᒩᒮᓗᓝᓒᓝᓢᒻᓎᓌᓘᓛᓍᒿᓎᓛᓜᓒᓘᓗᒲᒭᒦ") + lVersionID.ToString
            ' Starts with no sub-type name, index -1 and a field counter of 0. The counter then
            ' numbers fields across the whole record tree.
            sSQL = Me.BuildChangeHistorySql(sHeader, "", -1, Me, 0)
            If Len(sSQL) <> 0 Then
                _dataAction.ExecuteNonQuery(sSQL)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns one statement per dirty field of oEntity, followed by statements from dirty sub-type
    ''' records. When nothing is dirty, sSQL is never assigned and Nothing is returned; Len(Nothing)
    ''' is 0, so callers execute nothing.
    ''' </summary>
    Private Function BuildChangeHistorySql(ByVal sHeader As String, ByVal sSubTypeName As String, ByVal iSubTypeIndex As Integer, _
                ByVal oEntity As MitaNexBase, ByRef iFieldsCounter As Integer) As String
        Dim sSQL As String
        Dim sFieldSQL As String
        Dim sFieldHeader As String
        ' Sub-type statements carry the sub-type name and the record's 1-based index. Within the
        ' name, one decoded character is doubled.
        If Len(sSubTypeName) > 0 Then
            sFieldHeader = sHeader & StringDecoder.Decode("ᒕᒩᒼᓞᓋᒽᓢᓙᓎᒦᒐ") & _
                Replace(sSubTypeName, StringDecoder.Decode("ᒐ"), StringDecoder.Decode("ᒐᒐ")) & _
                StringDecoder.Decode("ᒐᒕᒩᒼᓞᓋᒽᓢᓙᓎᒼᓎᓚᒦ") & iSubTypeIndex.ToString
        Else
            sFieldHeader = sHeader
        End If
        sFieldHeader &= StringDecoder.Decode("ᒕᒩᒼᓎᓚᓞᓎᓗᓌᓎᒦ")
        For Each oField As ZalleviaDataFieldBase In oEntity.Fields
            With oField
                ' Only dirty fields produce a statement; clean fields leave the counter unchanged.
                If .IsDirty = True Then

                    Dim vTempOldValue As Object
                    Dim vTempNewValue As Object

                    vTempOldValue = .GetOldValue

                    If vTempOldValue Is Nothing Then
                        vTempOldValue = ""
                    Else
                        If vTempOldValue.ToString() = "" Then
                        Else
                            ' Cut to 255 characters before quotes are doubled. "O'Brien" becomes
                            ' "O''Brien", and the doubling can make the text longer than 255.
                            vTempOldValue = Replace(Left(vTempOldValue.ToString(), 255), "'", "''")
                        End If
                    End If

                    vTempNewValue = .Value
                    If vTempNewValue Is Nothing Then
                        vTempNewValue = ""
                    Else
                        If vTempNewValue.ToString() = "" Then
                        Else
                            vTempNewValue = Replace(Left(vTempNewValue.ToString(), 255), "'", "''")
                        End If
                    End If
                    ' iFieldsCounter is ByRef and shared with sub-type calls. Two dirty parent
                    ' fields followed by one dirty sub-type field are numbered 1, 2 and 3.
                    iFieldsCounter += 1
                    sFieldSQL = sFieldHeader & iFieldsCounter.ToString & _
                        StringDecoder.Decode("ᒕᒩᒯᓒᓎᓕᓍᒷᓊᓖᓎᒦᒷᒐ") & .Name & _
                        StringDecoder.Decode("ᒐᒕᒩᒸᓕᓍᒿᓊᓕᓞᓎᒦᒷᒐ") & vTempOldValue.ToString & _
                        StringDecoder.Decode("ᒐᒕᒩᒷᓎᓠᒿᓊᓕᓞᓎᒦᒷᒐ") & vTempNewValue.ToString & _
                        StringDecoder.Decode("ᒐ")
                    ' Types in the listed set get no extra values. Any other type also sends
                    ' numeric forms of both values through Val: Val("12.5x") gives 12.5 and
                    ' Val("") gives 0.
                    Select Case LCase(.SQLDataType)
                        Case StringDecoder.Decode("ᓟᓊᓛᓌᓑᓊᓛ"), StringDecoder.Decode("ᓌᓑᓊᓛ"), StringDecoder.Decode("ᓝᓎᓡᓝ"), _
                            StringDecoder.Decode("ᓍᓊᓝᓎᓝᓒᓖᓎ"), StringDecoder.Decode("ᓜᓖᓊᓕᓕᓍᓊᓝᓎᓝᓒᓖᓎ"), StringDecoder.Decode("ᓗᓟᓊᓛᓌᓑᓊᓛ"), _
                            StringDecoder.Decode("ᓗᓌᓑᓊᓛ"), StringDecoder.Decode("ᓗᓝᓎᓡᓝ"), StringDecoder.Decode("ᓗᓟᓊᓛᓌᓑᓊᓛᒑᓖᓊᓡᒒ"), _
                            StringDecoder.Decode("ᓟᓊᓛᓌᓑᓊᓛᒑᓖᓊᓡᒒ")
                        Case Else
                            sFieldSQL = sFieldSQL & StringDecoder.Decode("ᒕᒩᒸᓕᓍᒿᓊᓕᓞᓎᒷᓞᓖᒦ") & Val(vTempOldValue).ToString & _
                                StringDecoder.Decode("ᒕᒩᒷᓎᓠᒿᓊᓕᓞᓎᒷᓞᓖᒦ") & Val(vTempNewValue).ToString
                    End Select

                    ' Fields here belongs to the record running this method, not oEntity. Sub-type
                    ' statements are therefore rewritten with the top-level record's values.
                    ReplaceFieldValues(sFieldSQL, Fields)

                    ' The decoded separator is placed before every statement, including the first.
                    sSQL = sSQL & StringDecoder.Decode("ᑶᑳ") & sFieldSQL
                End If
            End With
        Next 'Field loop

        ' Only dirty sub-types are visited. Each one recurses back into this method through
        ' BuildSubTypeChangeSql with the same counter.
        For Each oSubType As ZalleviaSubTypeBase In oEntity.SubTypes
            If oSubType.IsDirty Then
                sFieldSQL = BuildSubTypeChangeSql(sHeader, oSubType, iFieldsCounter)
                If Len(sFieldSQL) <> 0 Then
                    sSQL = sSQL & Environment.NewLine & sFieldSQL
                End If
            End If
        Next
        Return sSQL
    End Function

    Private Function BuildSubTypeChangeSql(ByVal sHeader As String, ByVal oSubType As ZalleviaSubTypeBase, ByRef iFieldsCounter As Integer) As String
        Dim iIndex As Integer
        Dim sSQL As String
        Dim sSubTypeSQL As String = ""
        sSQL = ""
        iIndex = 0

        ' iIndex counts every record in the sub-type, clean or dirty. A dirty third record gets
        ' index 3 even if the first two are clean.
        For Each oRecord As MitaNexBase In oSubType
            iIndex += 1
            If oRecord.IsDirty = True Then
                sSQL = BuildChangeHistorySql(sHeader, oSubType.Name, iIndex, oRecord, iFieldsCounter)
                If Len(sSQL) Then
                    sSubTypeSQL = sSubTypeSQL & Environment.NewLine & Environment.NewLine & sSQL
                End If
            End If
        Next
        Return sSubTypeSQL
    End Function
    ''' <summary>Returns string containing the current record data serialized as an XML stream.</summary>
    Public Overrides Function GetObjectData(ByVal bIncrementVersion As Boolean) As String
        ' True in the third argument and the version flag distinguish this snapshot from
        ' GetDataString. Credentials are attached only when an Application exists, and "" is
        ' returned when CreateXMLStream fails.
        Dim xmlObjects As XMLParser
        Dim vData As String
        xmlObjects = New XMLParser
        vData = ""
        If Not IsNothing(Me.Application) Then
            xmlObjects.UserCredential = Me.Application.UserCredentials
        End If
        If xmlObjects.CreateXMLStream(vData, Me, True, bIncrementVersion) Then
            Return vData
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Same serializer as GetObjectData, with both flags False, so the version is never incremented
    ''' here.
    ''' </summary>
    Public Overrides Function GetDataString() As String
        Dim xmlObjects As XMLParser
        Dim vData As String
        xmlObjects = New XMLParser
        vData = ""
        If Not IsNothing(Me.Application) Then
            xmlObjects.UserCredential = Me.Application.UserCredentials
        End If
        If xmlObjects.CreateXMLStream(vData, Me, False, False) Then
            Return vData
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Refresh the values contained within this record for the linked fields (fields with their JoinForeignKey pointing at the passed in field)
    ''' </summary>
    ''' <param name="oFKeyField">DataField whose value points to the primary key of a record containing values that should be reloaded.  oFKeyField.Value must be a valid Primary Key value.</param>
    Public Overrides Sub RefreshLinkedFields(ByVal oFKeyField As ZalleviaDataFieldBase)
        ' Every exception is swallowed by the empty Catch, including a key value that CLng cannot
        ' convert. Fields keep whatever values were set before the failure.
        Try
            Dim arLinkedFields As ArrayList
            Dim sSQL As String
            Dim dt As DataTable
            Dim ent As EntityLevelMetaData
            Dim i As Integer
            Dim oField As ZalleviaDataFieldBase
            Dim sParamPrefix As String = DataAction.tsParameterPrefix
            arLinkedFields = New ArrayList()
            CollectJoinedVirtualFields(oFKeyField, arLinkedFields)
            ' A key of zero or less clears each linked field instead of querying.
            If CLng(oFKeyField.Value) > 0 Then
                ent = _application.Entity(oFKeyField.LinkedEntity).EntityMetaData
                sSQL = "SELECT "
                For Each oField In arLinkedFields
                    ' Each linked field's JoinedField is aliased by the field's own name. With two
                    ' fields the list reads "SELECT X A,Y B" once the trailing comma is cut. The
                    ' aliases become the column names used to write back below.
                    sSQL += oField.JoinedField + " " + oField.Name + ","
                Next
                sSQL = sSQL.Substring(0, sSQL.Length - 1)
                sSQL += " FROM " + ZalleviaApplication.GetEntityBaseView(ent.BaseDatabase, ent.BaseView, sParamPrefix & "Criteria")
                Dim params As IDataParameter() = New IDataParameter() {}

                params = DataAction.CreateParams(1)
                ' The key value goes in as a parameter, not as text joined into the SQL.
                params(0) = DataAction.GetDataParameter(sParamPrefix & "Criteria", SqlDbType.NVarChar, 5000, oFKeyField.Value.ToString, ParameterDirection.Input)

                dt = DataAction.GetDataTableParameterized(sSQL, params, Zallevia.Framework.DataServices.IZalleviaDataAction.DSLCacheSetting.BaseDataOnly)

                ' Only a result of exactly one row is applied. Zero or several rows leave the
                ' fields unchanged, and each value is written as trimmed text.
                If Not dt Is Nothing AndAlso dt.Rows.Count = 1 Then
                    For i = 0 To dt.Columns.Count - 1
                        Me.Fields.Item(dt.Columns(i).ColumnName).Value = dt.Rows(0)(i).ToString.Trim()
                    Next
                End If
            Else
                For Each oField In arLinkedFields
                    oField.SetValue("")
                Next
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Build up an arraylist of LinkedFields
    ''' </summary>
    ''' <param name="oFKeyField"><see cref="Zallevia.Framework.BusinessLogic.ZalleviaDataFieldBase">ZalleviaDataFieldBase</see>Parent field to derived fields</param>
    ''' <param name="arLinkedFields">ArrayList containing the derived fields</param>
    Private Sub CollectJoinedVirtualFields(ByVal oFKeyField As ZalleviaDataFieldBase, ByVal arLinkedFields As ArrayList)
        ' Comparisons ignore case. The key field itself is excluded even if it would otherwise
        ' match, and the list is cleared first so it holds only this key's fields.
        Dim oField As ZalleviaDataFieldBase
        arLinkedFields.Clear()
        For Each oField In Fields
            If String.Compare(oField.Name, oFKeyField.Name, True) <> 0 Then
                If String.Compare(oField.VirtualFieldType, "LINKEDFIELD", True) = 0 Then
                    If String.Compare(oField.JoinForeignKey, oFKeyField.Name, True) = 0 Then
                        arLinkedFields.Add(oField)
                    End If
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns the stored _application without checking it. GetObjectData and GetDataString test it
    ''' for Nothing before use.
    ''' </summary>
    Public Shadows ReadOnly Property Application() As ZalleviaApplication
        Get
            Return _application
        End Get
    End Property ' Application
    ''' <summary>Gets the object's DataAction for the same database as that of the Application object.</summary>
    Public Shadows ReadOnly Property DataAction() As IZalleviaDataAction
        Get
            ' Returns the stored _dataAction, the same object the history methods above use for
            ' their database calls.
            Return _dataAction
        End Get
    End Property

    ''' <summary>ExtenderObjects collection contains references to client side objects that can take action upon events that occur in this object.</summary>
    Public Overrides ReadOnly Property ExtenderObjects() As ExtenderObjectListBase
        Get
            ' Once built, the list is reused. Later calls never reread the extender metadata, even
            ' when the first read returned Nothing and left the list empty.
            If _extenderList Is Nothing Then
                ' One extender instance per extender entity of this entity; each makes its record on
                ' first use.
                _extenderList = New ExtenderObjectList
                Dim extenders As List(Of ExtenderEntityMetaData) = ExtenderEntityMetaDataCache.Instance(UserCredentials).GetExtenderEntities(EntityID)
                If extenders IsNot Nothing Then
                    For Each md As ExtenderEntityMetaData In extenders
                        ' Each instance is created with Nothing as its first argument and this
                        ' record as its second.
                        _extenderList.Add(CreateExtenderInstance(Nothing, Me, md))
                    Next
                End If
            End If
            Return _extenderList
        End Get
    End Property
End Class ' MitaNex
