Option Strict Off
Option Explicit On 

Imports System.IO
Imports System.Text
Imports System.Xml
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.BusinessLogic

''' <summary>
''' Class specializes in reading Xml via XmlReader and pushing values into a Generic Entity, and/or generating Xml via XmlWriter from the values within a Generic Entity
''' </summary>
Public Class XMLParser

    ''' <summary>
    ''' User credentials. Added to assist in the localization of exception messages
    ''' </summary>
    ''' <remarks>due to XMLParser only having access to GenericEntityBase, User credentials are not populated explicitly.
    ''' If the value is not set, a default en-US culture info will be used during localization
    ''' </remarks>
    Property UserCredential As UserCredentials

    ''' <summary>
    ''' Loads XML into a GE from the specified XmlReader
    ''' </summary>
    Public Function LoadGEFromXMLReader(ByVal XMLReader As XmlReader, ByRef GE As MitaNexBase) As Boolean
        ' Replaces existing sub-records rather than merging them, the same default as the
        ' string overload.
        Return LoadGEFromXMLReader(XMLReader, GE, False)
    End Function

    ''' <summary>
    ''' loads Xml into a GE from the specified XmlReader
    ''' </summary>
    ''' <param name="XMLReader">Xml to be parsed</param>
    ''' <param name="GE">GE to be loaded</param>
    ''' <param name="MergeSubTypes">If True, SubType/Field records in the database which are not 
    ''' in the XML will remain in the GE.  If False, they will be deleted when the GE is saved. 
    ''' For existing SubType records, the XML does not need to contain values for all fields 
    ''' in that record - only those to be changed.</param>
    Public Function LoadGEFromXMLReader(ByVal XMLReader As XmlReader, ByRef GE As MitaNexBase, ByVal MergeSubTypes As Boolean) As Boolean
        Dim b As Boolean
        b = False
        ' ensure reader is at beginning
        If XMLReader.NodeType = XmlNodeType.None Then
            If XMLReader.Read = False Then
                Return b
            End If
        End If
        ' check root element and call appropriate reading subroutine
        If XMLReader.NodeType = XmlNodeType.Element Then
            ' root tag to denote a ge in the xml stream
            If UCase(XMLReader.Name) = StringDecoder.Decode("ᒸᒫᒳᒮᒬᒽ") Then
                ' Only a root element matching the decoded root tag (compared after UCase) is
                ' loaded. Any other root returns False without reading further.
                b = LoadXMLFromReader(XMLReader, GE, MergeSubTypes)
            End If
        End If

        ' False here means nothing was loaded. It is not an exception, so the string overload
        ' does not fall back to the legacy parser for it.
        Return b
    End Function

    ''' <summary>
    ''' recursive, non-xml-schema Xmlreader -> GE assignment
    ''' </summary>
    ''' <param name="MergeSubTypes">If True, SubType/Field records in the database which are not 
    ''' in the XML will remain in the GE.  If False, they will be deleted when the GE is saved. 
    ''' For existing SubType records, the XML does not need to contain values for all fields 
    ''' in that record - only those to be changed.</param>
    Private Function LoadXMLFromReader(ByVal XMLReader As XmlReader, ByVal GE As MitaNexBase, ByVal MergeSubTypes As Boolean) As Boolean
        ' A record counts as new when the decoded flag field holds the decoded marker on this
        ' GE. The same check is made on its parent when SubTypeLevel > 0 and on its
        ' grandparent when SubTypeLevel > 1. Deeper ancestors are not consulted.
        Dim blnNewRecord As Boolean
        blnNewRecord = False
        'check for new record flag
        If GE.GetValue(StringDecoder.Decode("ᓈᓡᒲᓗᒾᓗᓙᓊᓌᓔ")) IsNot Nothing AndAlso GE.GetValue(StringDecoder.Decode("ᓈᓡᒲᓗᒾᓗᓙᓊᓌᓔ")).ToString = StringDecoder.Decode("ᒚ") Then
            blnNewRecord = True
        ElseIf GE.SubTypeLevel > 0 AndAlso GE.ParentGE IsNot Nothing Then
            If GE.ParentGE.GetValue(StringDecoder.Decode("ᓈᓡᒲᓗᒾᓗᓙᓊᓌᓔ")) IsNot Nothing AndAlso GE.ParentGE.GetValue(StringDecoder.Decode("ᓈᓡᒲᓗᒾᓗᓙᓊᓌᓔ")).ToString = StringDecoder.Decode("ᒚ") Then
                blnNewRecord = True
            ElseIf GE.SubTypeLevel > 1 AndAlso GE.ParentGE.ParentGE IsNot Nothing Then
                If GE.ParentGE.ParentGE.GetValue(StringDecoder.Decode("ᓈᓡᒲᓗᒾᓗᓙᓊᓌᓔ")) IsNot Nothing Then
                    If GE.ParentGE.ParentGE.GetValue(StringDecoder.Decode("ᓈᓡᒲᓗᒾᓗᓙᓊᓌᓔ")).ToString = StringDecoder.Decode("ᒚ") Then
                        blnNewRecord = True
                    End If
                End If
            End If
        End If

        ' Each call consumes nodes only up to its own closing tag, so a recursive call hands
        ' the reader back just past the nested element.
        Do While XMLReader.Read
            If XMLReader.NodeType = XmlNodeType.Element Then
                Select Case UCase(XMLReader.Name)
                    Case StringDecoder.Decode("ᒯᒲᒮᒵᒭ")
                        ' The name is captured now because the inner reads move the reader off
                        ' this element and its attributes.
                        Dim strFieldName As String = XMLReader.GetAttribute(StringDecoder.Decode("ᒷᒪᒶᒮ"))

                        ' An empty element has no end tag, so entering the inner loop would
                        ' consume sibling nodes.
                        If XMLReader.IsEmptyElement = False Then
                            While XMLReader.Read
                                ' The first end tag closes this field. Any embedded object's
                                ' end tag has already been consumed by the recursive call.
                                If XMLReader.NodeType = XmlNodeType.EndElement Then
                                    Exit While
                                End If

                                'if text node, process the text data
                                If XMLReader.NodeType = XmlNodeType.Text OrElse XMLReader.NodeType = XmlNodeType.CDATA Then
                                    ' do not set values for newly added records
                                    If blnNewRecord Then
                                        ' For new records this one field on this one entity is
                                        ' never taken from XML.
                                        If String.Compare(GE.EntityName, StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒯᓒᓎᓕᓍᓜ"), True) = 0 AndAlso String.Compare(strFieldName, StringDecoder.Decode("ᒿᓊᓕᓒᓍᓊᓝᓒᓘᓗᒼᓌᓛᓒᓙᓝᒲᒭ"), True) = 0 Then
                                            ' do nothing, this field is not updateable via xml
                                        Else
                                            ' Field names not in the collection, and
                                            ' table-backed fields, are always passed to
                                            ' SetAddValue.
                                            If (GE.Fields.IndexOf(strFieldName) < 0) OrElse (GE.Fields(strFieldName).InTable) Then
                                                GE.SetAddValue(strFieldName, XMLReader.Value)
                                            ElseIf GE.Fields(strFieldName).InTable = False AndAlso GE.Fields(strFieldName).VirtualFieldType.ToUpper = StringDecoder.Decode("ᒳᒸᒲᒷᒮᒭ") Then
                                                ' if the field is a linked field and its value is dependent on another field
                                                Dim strFKfieldname As String = CStr(GE.Fields(strFieldName).JoinForeignKey)
                                                ' A linked field with no foreign key name, or whose
                                                ' key field is absent, gets no value from XML.
                                                If strFKfieldname.Length > 0 Then
                                                    If GE.Fields.IndexOf(CStr(strFKfieldname)) >= 0 Then
                                                        ' if the fk field mode is 'UseSourceValue' then we
                                                        ' can set the value here
                                                        If GE.Fields(strFKfieldname).LinkType = FieldLinkType.UseSourceValue Then
                                                            GE.SetAddValue(strFieldName, XMLReader.Value)
                                                        Else
                                                            ' if numeric, we can set the value only if the pk field allows it
                                                            Dim oPkValue As Object = GE.Fields(strFKfieldname).Value
                                                            ' The XML value is taken only while the key is
                                                            ' non-numeric or not positive, as with 0 or -1. A
                                                            ' positive key such as 42 leaves the linked field
                                                            ' unchanged. OrElse keeps CLng from seeing a
                                                            ' non-numeric value.
                                                            If IsNumeric(oPkValue) = False OrElse CLng(oPkValue) <= 0 Then
                                                                GE.SetAddValue(strFieldName, XMLReader.Value)
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            Else
                                                ' Non-table fields that are not of the linked
                                                ' virtual type are set as usual.
                                                GE.SetAddValue(strFieldName, XMLReader.Value)
                                            End If
                                        End If
                                    Else
                                        ' not a new record - set value
                                        GE.SetAddValue(strFieldName, XMLReader.Value)
                                    End If
                                ElseIf XMLReader.NodeType = XmlNodeType.Element AndAlso String.Compare(XMLReader.Name, StringDecoder.Decode("ᒮᒶᒫᒮᒭᒭᒮᒭᓈᒸᒫᒳᒮᒬᒽ"), True) = 0 Then
                                    ' is a linked ge type field
                                    Me.LoadXMLFromReader(XMLReader, GE.Fields(strFieldName).EmbeddedObject, MergeSubTypes)
                                Else
                                    'do nothing, we do not process anything else at this time
                                End If
                            End While
                        Else
                            ' empty element - use it if the value is supposed to equal an empty string
                            If GE.GetValue(StringDecoder.Decode("ᓈᓡᒲᓗᒾᓗᓙᓊᓌᓔ")) IsNot Nothing AndAlso GE.GetValue(StringDecoder.Decode("ᓈᓡᒲᓗᒾᓗᓙᓊᓌᓔ")).ToString = StringDecoder.Decode("ᒚ") Then
                                ' Unlike the text path, only this GE's own flag is checked
                                ' here. For new records, virtual fields keep their current
                                ' values.
                                If (GE.Fields.IndexOf(strFieldName) < 0) OrElse (GE.Fields(strFieldName).InTable) Then
                                    ' empty field without a closing tag, set to empty string
                                    GE.SetAddValue(strFieldName, "")
                                End If
                            Else
                                ' For existing records an empty element clears the field to an
                                ' empty string.
                                GE.SetAddValue(strFieldName, "")
                            End If
                        End If
                    Case StringDecoder.Decode("ᒼᒾᒫᒽᓂᒹᒮ")
                        ' A subtype element without attributes is not loaded.
                        If XMLReader.AttributeCount > 0 Then
                            ' get name of attribute
                            Dim strTempName As String
                            If XMLReader.GetAttribute(StringDecoder.Decode("ᒷᒪᒶᒮ")).Length > 0 Then
                                strTempName = XMLReader.GetAttribute(StringDecoder.Decode("ᒷᒪᒶᒮ"))
                                ' An unknown subtype name publishes an XmlException, but
                                ' loading continues with the next node.
                                If GE.SubTypes.IndexOf(strTempName) <> -1 Then
                                    Dim aptSubType As ZalleviaSubTypeBase = GE.SubTypes.Item(strTempName)

                                    ' if merge flag is not set, delete current records
                                    If Not MergeSubTypes Then
                                        ' Without merging, the existing records are discarded
                                        ' first, so only records present in the XML remain.
                                        aptSubType.Clear()
                                    End If
                                    ' call into a routine to handle the elements
                                    ' the elements may be object records.
                                    If XMLReader.IsEmptyElement = False Then
                                        ' An empty subtype element has no children or end tag,
                                        ' so nothing is read. Without merging, that leaves the
                                        ' subtype empty. A failure in any sub-record aborts
                                        ' the whole load with False.
                                        If LoadGEFromXMLReader(XMLReader, aptSubType, MergeSubTypes) = False Then
                                            Return False
                                        End If
                                    End If
                                Else
                                    ' The message text is localized using UserCredential's
                                    ' culture when it is set.
                                    Dim xeEx As New XmlException(String.Format(CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᓁᒶᒵᒹᓊᓛᓜᓎᓛᒗᒹᓛᓘᓌᓎᓜᓜᒸᓋᓓᓎᓌᓝᒮᓕᓎᓖᓎᓗᓝᒗᒼᓞᓋᒽᓢᓙᓎᒽᓎᓡᓝ"), StringDecoder.Decode("ᒽᓑᓎᒉᒼᓞᓋᒖᒽᓢᓙᓎᒉᓤᒙᓦᒉᓒᓜᒉᓗᓘᓝᒉᓊᒉᒼᓞᓋᒖᒽᓢᓙᓎᒉᓘᓏᒉᓤᒚᓦᒗ"), UserCredential), strTempName, GE.EntityName))
                                    ExceptionManager.Publish(xeEx)
                                    ' Its records are passed over, so that their fields and end
                                    ' tags are not taken as this record's own.
                                    XMLReader.ReadSubtree().Close()
                                End If
                            End If
                        End If
                    Case Else
                        ' Unrecognized elements are only published. Reading continues, so
                        ' their child nodes are visited as if they sat at this level.
                        Dim xeEx As New XmlException(CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᓁᒶᒵᒹᓊᓛᓜᓎᓛᒗᒹᓛᓘᓌᓎᓜᓜᒸᓋᓓᓎᓌᓝᒮᓕᓎᓖᓎᓗᓝᒗᒾᓗᓔᓗᓘᓠᓗᒮᓕᓎᓖᓎᓗᓝ"), StringDecoder.Decode("ᒾᓗᓔᓗᓘᓠᓗᒉᓎᓕᓎᓖᓎᓗᓝᒣᒉ"), UserCredential) & XMLReader.Name)
                        ExceptionManager.Publish(xeEx)
                End Select
            ElseIf XMLReader.NodeType = XmlNodeType.EndElement Then
                ' End tags are compared exactly, without the UCase used for start tags.
                If XMLReader.Name = StringDecoder.Decode("ᒸᒫᒳᒮᒬᒽ") OrElse XMLReader.Name = StringDecoder.Decode("ᒮᒶᒫᒮᒭᒭᒮᒭᓈᒸᒫᒳᒮᒬᒽ") Then
                    Return True
                End If
            End If
        Loop

        ' Running out of input before the closing tag still counts as success.
        Return True
    End Function

    ''' <summary>
    ''' handles processing within a SubType within the XmlReader loop
    ''' </summary>
    ''' <param name="MergeSubTypes">If True, SubType/Field records in the database which are not 
    ''' in the XML will remain in the GE.  If False, they will be deleted when the GE is saved. 
    ''' For existing SubType records, the XML does not need to contain values for all fields 
    ''' in that record - only those to be changed.</param>
    ''' <returns>Returns True if successful, False if not.</returns>
    Private Function LoadGEFromXMLReader(ByVal XMLReader As XmlReader, ByVal aptSubType As ZalleviaSubTypeBase, ByVal MergeSubTypes As Boolean) As Boolean
        ' Reads record elements until the subtype end tag. Without merging, it then removes stored
        ' records the XML did not mention; with merging, they remain.
        Dim glRecordID As Long
        Dim ge As MitaNexBase

        Do While XMLReader.Read
            If XMLReader.NodeType = XmlNodeType.Element Then
                Select Case UCase(XMLReader.Name)
                    Case StringDecoder.Decode("ᒸᒫᒳᒮᒬᒽ")
                        ' create new element of subtype and process
                        glRecordID = -1
                        ' A missing or non-numeric id attribute leaves -1, which always
                        ' creates a new record.
                        If IsNumeric(XMLReader.GetAttribute(StringDecoder.Decode("ᒲᒭ"))) Then
                            glRecordID = CLng(XMLReader.GetAttribute(StringDecoder.Decode("ᒲᒭ")))
                        End If

                        If glRecordID = -1 Then
                            ' new record required
                            ge = aptSubType.Add()
                        Else
                            ' attempt to locate recordid in existing elements within aptsubtype collection
                            Dim blnLoaded As Boolean
                            blnLoaded = False
                            ' Without merging, the collection was already cleared, so every
                            ' record is added as new. The search is linear per record.
                            If MergeSubTypes Then
                                For nIdx As Integer = 0 To aptSubType.Count - 1
                                    ge = aptSubType.Item(nIdx)
                                    ' Setting the decoded marker field is what exempts this
                                    ' record from the removal pass below.
                                    If ge.RecordID = glRecordID Then
                                        ' mark the record as present in the xml
                                        ge.SetAddValue(StringDecoder.Decode("ᓈᓡᒾᒹᒭᒪᒽᒮᒭᓈᒫᓂᓈᒸᒫᒳᒮᒬᒽᓈᒭᒪᒽᒪ"), StringDecoder.Decode("ᒚ"))
                                        blnLoaded = True
                                        Exit For
                                    End If
                                Next nIdx
                            End If

                            ' An id with no matching record is added as a new record. The id
                            ' from the XML is not assigned to it here.
                            If blnLoaded = False Then
                                ge = aptSubType.Add
                            End If
                        End If

                        ' A failing record publishes an exception and stops the subtype,
                        ' returning False to the caller.
                        If LoadXMLFromReader(XMLReader, ge, MergeSubTypes) = False Then
                            Dim xeEx As New XmlException(CultureUtility.GetCultureLocal(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᓁᒶᒵᒹᓊᓛᓜᓎᓛᒗᒹᓛᓘᓌᓎᓜᓜᒸᓋᓓᓎᓌᓝᒮᓕᓎᓖᓎᓗᓝᒗᒾᓗᓔᓗᓘᓠᓗᒮᓕᓎᓖᓎᓗᓝ"), StringDecoder.Decode("ᒾᓗᓔᓗᓘᓠᓗᒉᓎᓕᓎᓖᓎᓗᓝᒣᒉ"), UserCredential) & XMLReader.Name)
                            ExceptionManager.Publish(xeEx)
                            Return False
                        End If
                End Select
            ElseIf XMLReader.NodeType = XmlNodeType.EndElement Then
                ' The subtype's end tag ends this level. Record end tags are consumed by
                ' LoadXMLFromReader.
                If UCase(XMLReader.Name) = StringDecoder.Decode("ᒼᒾᒫᒽᓂᒹᒮ") Then
                    Exit Do
                End If
            End If
        Loop

        ' remove any existing records which were not marked while reading the xml
        ' iterate the collection in reverse
        For nIdx As Integer = aptSubType.Count - 1 To 0 Step -1
            ' Iterating in reverse keeps RemoveAt from shifting indexes not yet visited. Only
            ' the marker field's presence is tested, not its value, and records with RecordID
            ' <= 0 are always kept, as is every record when merging.
            ge = aptSubType.Item(nIdx)
            If Not MergeSubTypes AndAlso ge.RecordID > 0 AndAlso ge.Fields.IndexOf(StringDecoder.Decode("ᓈᓡᒾᒹᒭᒪᒽᒮᒭᓈᒫᓂᓈᒸᒫᒳᒮᒬᒽᓈᒭᒪᒽᒪ")) < 0 Then
                ' a record which existed but was not part of the xml - delete it
                aptSubType.RemoveAt(nIdx)
            End If
        Next nIdx

        Return True

    End Function

    ''' <summary>
    ''' Loads XML into a GE from the specified string XML
    ''' </summary>
    ''' <param name="XML">Data to be parsed.</param>
    ''' <param name="GE">GenericEntity that will be loaded with the data from the XML</param>
    Public Function LoadGEFromXMLString(ByVal XML As String, ByRef GE As MitaNexBase) As Boolean
        ' Defaults to replacing sub-records rather than merging them.
        Return LoadGEFromXMLString(XML, GE, False)
    End Function

    ''' <summary>
    ''' loads Xml into a GE from the specified string xml value
    ''' </summary>
    ''' <param name="XML">Xml to be parsed.</param>
    ''' <param name="GE">GE which will be loaded with data from the XML</param>
    ''' <param name="MergeSubTypes">If True, SubType/Field records in the database which are not 
    ''' in the XML will remain in the GE.  If False, they will be deleted when the GE is saved. 
    ''' For existing SubType records, the XML does not need to contain values for all fields 
    ''' in that record - only those to be changed.</param>
    ''' <returns>Returns True if successful else returns False</returns>
    Public Function LoadGEFromXMLString(ByVal XML As String, ByRef GE As MitaNexBase, ByVal MergeSubTypes As Boolean) As Boolean
        Try
            ' No name table or namespace manager is supplied, and whitespace handling is
            ' XmlSpace.None.
            Dim xpcParser As New XmlParserContext(Nothing, Nothing, Nothing, XmlSpace.None)
            Dim xrReader As New XmlTextReader(XML, XmlNodeType.Document, xpcParser)
            ' With no resolver, external resources referenced by the document are not fetched.
            xrReader.XmlResolver = Nothing
            ' Only an exception leads to the legacy fallback. A False result is returned as
            ' is.
            Return LoadGEFromXMLReader(xrReader, GE, MergeSubTypes)

        Catch ex As Exception
            ' an exception may have been thrown as a result of the parsing of the xml 
            ' into a .net generic entity standard.
            ' fallback on legacy generic entity stream parsing
            ExceptionManager.Publish(ex)
            ' Values already set by the failed XML pass are not rolled back before the legacy
            ' parser runs on the same GE.
            Dim lgcParser As New LegacyParser
            Try
                lgcParser.InitParser(XML)
                lgcParser.RunParser(GE)

                ' Any legacy run that does not throw is reported as success.
                Return True
            Catch ex1 As Exception
                ' log error, return false
                ExceptionManager.Publish(ex1)
                Return False
            End Try
        End Try
    End Function

    ''' <summary>
    ''' generates an XML string off of a GE
    ''' </summary>
    Public Function CreateXMLStream(ByRef XML As String, ByVal GE As MitaNexBase, _
    ByVal IncludeObject As Boolean, ByVal IncrementVersion As Boolean) As Boolean

        Dim XMLString As MemoryStream

        If CreateXMLStream(XMLString, GE, IncludeObject, IncrementVersion) Then

            If XMLString Is Nothing Then
                XML = ""
                Return False
            Else
                ' The writer was created with no encoding, which XmlTextWriter writes as
                ' UTF-8, so UTF-8 is used to turn the bytes back into text.
                XML = New String(System.Text.Encoding.UTF8.GetChars(XMLString.ToArray()))
                Return True
            End If
        Else
            XML = ""
            Return False
        End If
    End Function

    ''' <summary>
    ''' generates an XML stream off of a GE
    ''' </summary>
    Public Function CreateXMLStream(ByRef XML As MemoryStream, ByVal GE As MitaNexBase, ByVal IncludeObjectTag As Boolean, _
    ByVal IncrementVersion As Boolean) As Boolean

        ' A new stream is created on every call and handed to the caller. ToArray ignores the
        ' stream position, which is left at the end.
        XML = New MemoryStream
        ' No WriteStartDocument is called, so the output has no XML declaration.
        Dim xwWriter As New XmlTextWriter(XML, Nothing)
        Return CreateXMLStream(xwWriter, GE, IncludeObjectTag, IncrementVersion)

    End Function

    ''' <summary>
    ''' With IncludeObjectTag False, only field and subtype elements are written. This is used
    ''' for embedded objects, whose wrapper element the caller writes.
    ''' </summary>
    Private Function CreateXMLStream(ByVal xwWriter As XmlWriter, ByVal ge As MitaNexBase, _
    ByVal IncludeObjectTag As Boolean, ByVal blnIncrementVersion As Boolean) As Boolean
        ' function to use XML writer to move ge xml to a stream

        Try
            Dim glVersion As Long
            If IncludeObjectTag Then
                ' root element for ge in this stream
                xwWriter.WriteStartElement(StringDecoder.Decode("ᒸᒫᒳᒮᒬᒽ"))
                xwWriter.WriteAttributeString(StringDecoder.Decode("ᒬᒵᒪᒼᒼ"), ge.EntityName)
                ' The reading side uses this id to match existing sub-records when merging.
                xwWriter.WriteAttributeString(StringDecoder.Decode("ᒲᒭ"), ge.RecordID.ToString)
                ' The attribute name and its value are the same decoded string.
                xwWriter.WriteAttributeString(StringDecoder.Decode("ᒯᒾᒵᒵ"), StringDecoder.Decode("ᒯᒾᒵᒵ"))
                ' get record version. if flag was passed to increment it, do so here
                glVersion = ge.GetRecordVersion()
                If blnIncrementVersion Then
                    glVersion = glVersion + 1
                End If
                ' The incremented version is only written, not stored back. For example,
                ' stored version 4 with the increment flag writes 5.
                xwWriter.WriteAttributeString(StringDecoder.Decode("ᒿᒮᒻᒼᒲᒸᒷ"), glVersion.ToString)
            End If

            ' write fields
            WriteFields(xwWriter, ge.Fields)

            ' write subtypes
            WriteSubTypes(xwWriter, ge.SubTypes)

            If IncludeObjectTag Then
                xwWriter.WriteEndElement()
            End If

            ' flush parser to ensure contents are generated in the stream
            xwWriter.Flush()

            ' The writer is flushed but not closed, so the caller's stream stays open.
            Return True
        Catch ex As Exception
            ' A failure part way through leaves partial output in the stream and returns
            ' False.
            ExceptionManager.Publish(ex)
            Return False
        End Try
    End Function

    Private Sub WriteFields(ByVal xwWriter As XmlWriter, ByVal ef As ZalleviaDataFieldsBase)
        ' writes out all fields in fcollection
        Dim f As ZalleviaDataFieldBase
        ' The new-record flag and the merge marker field share the two-character prefix
        ' skipped below, so they are never written out.
        For Each f In ef
            ' skip system field
            If f.Name.StartsWith(StringDecoder.Decode("ᓈᓡ"), StringComparison.Ordinal) Then
                Continue For
            End If

            ' write field node and name attribute
            xwWriter.WriteStartElement(StringDecoder.Decode("ᒯᒲᒮᒵᒭ"))
            xwWriter.WriteAttributeString(StringDecoder.Decode("ᒷᒪᒶᒮ"), f.Name)
            ' write either the cdata data or the value itself
            If Not (f.Value Is Nothing) Then
                ' A Nothing or empty value produces an empty field element. On reading, that
                ' sets an existing record's field to an empty string.
                If f.Value.ToString.Length > 0 Then
                    'Is the field a text field that can contain binary data use <![CDATA[]]> instead of the value in order to preserve original text
                    If f.TextInterpretationMode = TextInterpretationMode.Text OrElse f.TextInterpretationMode = TextInterpretationMode.BusinessDocument Then
                        ' CDATA keeps the text exactly as stored.
                        xwWriter.WriteCData(f.ParentGE.GetValue(f.Name).ToString)
                    ElseIf f.SQLDataType.ToLower.Contains(StringDecoder.Decode("ᓍᓊᓝᓎ")) = True Then
                        ' Writes year, month and day run together. Hour and minute are added
                        ' only when the time is not midnight, and seconds only when they are
                        ' non-zero. For example, 14:30:00 gets hour and minute but no seconds.
                        If IsDate(f.ParentGE.GetValue(f.Name)) Then
                            Dim dt As Date = CDate(f.ParentGE.GetValue(f.Name))
                            ' write DTS for date field
                            Dim strDT As String = dt.Year.ToString(StringDecoder.Decode("ᒙᒙᒙᒙ")) & dt.Month.ToString(StringDecoder.Decode("ᒙᒙ")) & dt.Day.ToString(StringDecoder.Decode("ᒙᒙ"))
                            If dt.Hour <> 0 OrElse dt.Minute <> 0 OrElse dt.Second <> 0 Then
                                strDT &= dt.Hour.ToString(StringDecoder.Decode("ᒙᒙ")) & dt.Minute.ToString(StringDecoder.Decode("ᒙᒙ"))
                                If dt.Second > 0 Then
                                    strDT &= dt.Second.ToString(StringDecoder.Decode("ᒙᒙ"))
                                End If
                            End If
                            xwWriter.WriteString(strDT)
                        Else
                            xwWriter.WriteString(f.ParentGE.GetValue(f.Name).ToString)
                        End If
                        ' field not of a date type and not of a special type which needs to be
                        ' treated differently - just write the value using WriteString
                    Else
                        xwWriter.WriteString(f.ParentGE.GetValue(f.Name).ToString)
                    End If

                    ' An embedded object is written only for TranslateCode links with an
                    ' existing object, and only when the field value is non-empty.
                    If f.LinkType = FieldLinkType.TranslateCode AndAlso f.EmbeddedObjectExists Then
                        ' write embedded object - the referenced GE is stored in EmbeddedObject
                        xwWriter.WriteStartElement(StringDecoder.Decode("ᒮᒶᒫᒮᒭᒭᒮᒭᓈᒸᒫᒳᒮᒬᒽ"))

                        ' No root tag and no version increment apply here. The result is
                        ' ignored, so the outer write continues even if this part fails.
                        CreateXMLStream(xwWriter, f.EmbeddedObject, False, False)

                        ' end embedded object tag
                        xwWriter.WriteEndElement()
                    End If
                End If
            End If
            ' end field tag
            xwWriter.WriteEndElement()
        Next
    End Sub

    ''' <summary>
    ''' Recurses through nested subtypes and skips Nothing entries.
    ''' </summary>
    Private Sub WriteSubTypes(ByVal xwWriter As XmlWriter, ByVal sc As ZalleviaSubTypes)
        ' writes out all subtype objects for ge within a subtype tag

        For Each rs As ZalleviaSubTypeBase In sc
            ' begin subtype tag for each subtype 
            xwWriter.WriteStartElement(StringDecoder.Decode("ᒼᒾᒫᒽᓂᒹᒮ"))
            xwWriter.WriteAttributeString(StringDecoder.Decode("ᒷᒪᒶᒮ"), rs.Name)
            ' for each subtype, store each record in the collection
            For Each ge As MitaNexBase In rs
                If ge IsNot Nothing Then
                    xwWriter.WriteStartElement(StringDecoder.Decode("ᒸᒫᒳᒮᒬᒽ"))
                    ' Each record element carries the subtype name, but the reading side uses
                    ' only the id attribute.
                    xwWriter.WriteAttributeString(StringDecoder.Decode("ᒷᒪᒶᒮ"), rs.Name)
                    xwWriter.WriteAttributeString(StringDecoder.Decode("ᒲᒭ"), ge.RecordID.ToString)

                    ' write fields
                    WriteFields(xwWriter, ge.Fields)

                    ' write subtypes
                    WriteSubTypes(xwWriter, ge.SubTypes)

                    xwWriter.WriteEndElement()
                End If
            Next
            ' end subtype tag
            xwWriter.WriteEndElement()
        Next

    End Sub
End Class
