Imports System.Security.Cryptography
Imports System.Xml
Imports System.Text
Imports System.IO
Imports Zallevia.Framework.ExceptionManagement
Imports System.Data

#Region "LicenseMetaData Class"

Partial Public NotInheritable Class LicenseMetaData

    ''' <summary>
    ''' Key of the licence row this object was built from. The parameterless constructor sets it to
    ''' -1.
    ''' </summary>
    Private mID As Long
    ''' <summary>
    ''' Kept only when the row's type text matches none of the type constants in RestoreMetadata.
    ''' </summary>
    Private mType As LicenseType = LicenseType.ClientAccess
    Private mMode As LicenseMode = LicenseMode.NonProduction
    Private mGranted As DateTime
    ''' <summary>
    ''' Left at Nothing, which is DateTime.MinValue, when the row's expiry cell is DBNull or blank.
    ''' </summary>
    Private mExpires As DateTime
    Private mCustomerName As String
    Private mCustomerKey As String
    ''' <summary>
    ''' Encrypted licence key text, stored untrimmed. GetLicenseKeyInfo decrypts it on each call.
    ''' </summary>
    Private mLicenseKey As String
    Private mLicenseNumber As String
    ''' <summary>
    ''' The table the metadata row came from. Only RestoreMetadata sets it, so the parameterless
    ''' constructor leaves it Nothing.
    ''' </summary>
    Private m_dtLicenseDetails As DataTable
    Private resources As New Resources.ResourceManager(GetType(LicenseMetaData))
    ''' <summary>
    ''' Set by DecryptLicenseKey to record which key pair verified the licence key. It stays False
    ''' until GetLicenseKeyInfo has run.
    ''' </summary>
    Private _IsInternalLicense As Boolean = False
    ' 1 for a licence read from a licence row, 2 for the empty licence of a system administrator.
    Private m_Version As Integer

    ''' <summary>
    ''' constructor for creating a new license instance
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub New(ByVal MetadataRow As DataRow, ByVal Dt As DataTable)
        ' Throws ApplicationException when MetadataRow is Nothing.
        Me.RestoreMetadata(MetadataRow, Dt)
    End Sub

    Friend Sub New(ByVal LicenseID As Long, ByVal Dt As DataTable)
        ' Rows.Find searches by the table's primary key, so Dt must have one set on the licence id
        ' column. An id with no matching row gives Nothing, which RestoreMetadata rejects with an
        ' ApplicationException.
        Me.RestoreMetadata(Dt.Rows.Find(CType(LicenseID, Object)), Dt)
    End Sub

    ''' <summary>
    ''' Builds the empty system-administrator licence. It has no row or table, empty customer and
    ''' key text, Production mode and both dates at DateTime.MinValue.
    ''' </summary>
    Friend Sub New()
        mID = -1
        mMode = LicenseMode.Production
        mGranted = DateTime.MinValue
        mExpires = Nothing
        mCustomerName = ""
        mCustomerKey = ""
        mLicenseNumber = ""
        mLicenseKey = ""
        mType = LicenseType.SystemAdministrator
        m_Version = 2
    End Sub

    ''' <summary>
    ''' Copies one licence row into the fields. Text cells are trimmed, except the licence key. A
    ''' row of Nothing is rejected with an ApplicationException.
    ''' </summary>
    Private Sub RestoreMetadata(ByVal MetadataRow As DataRow, ByVal dt As DataTable)
        If MetadataRow Is Nothing = False Then
            m_dtLicenseDetails = dt
            mID = CType(MetadataRow(LicensingManagerConstants.FIELD_LicensesTable_LicensingID), Long)
            ' The type text is uppercased before an ordinal comparison, so it can only match
            ' constants written in upper case. Text matching no constant leaves mType at its
            ' ClientAccess default.
            Dim sType As String = MetadataRow(LicensingManagerConstants.FIELD_LicensesTable_LicenseType).ToString().Trim().ToUpper()
            If sType = LicensingManagerConstants.FIELD_type_ApplicationServer Then
                mType = LicenseType.ApplicationServer
            ElseIf sType = LicensingManagerConstants.FIELD_type_DatabaseServer Then
                mType = LicenseType.DatabaseServer
            ElseIf sType = LicensingManagerConstants.FIELD_type_WebServer Then
                mType = LicenseType.WebServer
            ElseIf sType = LicensingManagerConstants.FIELD_type_ReplicatedDataBaseServer Then
                mType = LicenseType.ReplicatedDatabaseServer
            ElseIf sType = LicensingManagerConstants.FIELD_type_ClientAccess Then
                mType = LicenseType.ClientAccess
            ElseIf sType = LicensingManagerConstants.FIELD_type_Temporary Then
                mType = LicenseType.Temporary
            End If
            ' Any text other than the production constant becomes NonProduction. This includes
            ' empty text and DBNull, whose ToString is empty.
            Dim sMode As String = MetadataRow(LicensingManagerConstants.FIELD_LicensesTable_LicenseMode).ToString.Trim.ToUpper
            If sMode = LicensingManagerConstants.FIELD_mode_Production Then
                mMode = LicenseMode.Production
            Else
                mMode = LicenseMode.NonProduction
            End If
            ' Unlike the expiry date, the grant date is cast without a DBNull check. The column
            ' must hold a date, or the cast throws.
            mGranted = CType(MetadataRow(LicensingManagerConstants.FIELD_LicensesTable_LicenseDateGranted), DateTime)
            'BUG 9326 as user was not able to get modal dialog box open for license in licensing tool.
            If (IsDBNull(MetadataRow(LicensingManagerConstants.FIELD_LicensesTable_LicenseDateExpires)) = False AndAlso MetadataRow(LicensingManagerConstants.FIELD_LicensesTable_LicenseDateExpires).ToString.Trim <> "") Then
                mExpires = CType(MetadataRow(LicensingManagerConstants.FIELD_LicensesTable_LicenseDateExpires), DateTime)
            End If
            mCustomerName = MetadataRow(LicensingManagerConstants.FIELD_LicensesTable_CustomerName).ToString.Trim
            mCustomerKey = MetadataRow(LicensingManagerConstants.FIELD_LicensesTable_CustomerKey).ToString.Trim
            mLicenseNumber = MetadataRow(LicensingManagerConstants.FIELD_LicensesTable_LicenseNumber).ToString.Trim
            ' Not trimmed, so the encrypted text reaches DecryptLicenseKey exactly as stored.
            mLicenseKey = MetadataRow(LicensingManagerConstants.FIELD_LicensesTable_LicenseKey).ToString
            m_Version = 1
        Else
            Throw New ApplicationException
        End If
    End Sub

    Public ReadOnly Property ID() As Long
        Get
            Return mID
        End Get
    End Property
    Public ReadOnly Property LicenseNumber() As String
        Get
            Return mLicenseNumber
        End Get
    End Property
    Public ReadOnly Property Type() As LicenseType
        Get
            Return mType
        End Get
    End Property
    Public ReadOnly Property Mode() As LicenseMode
        Get
            Return mMode
        End Get
    End Property
    Public ReadOnly Property DateGranted() As Date
        Get
            Return mGranted
        End Get
    End Property
    ''' <summary>
    ''' Returns DateTime.MinValue for a licence without an expiry date.
    ''' </summary>
    Public ReadOnly Property DateExpires() As Date
        Get
            Return mExpires
        End Get
    End Property
    Public ReadOnly Property CustomerKey() As String
        Get
            Return mCustomerKey
        End Get
    End Property
    Public ReadOnly Property CustomerName() As String
        Get
            Return mCustomerName
        End Get
    End Property
    ''' <summary>
    ''' Meaningful only after GetLicenseKeyInfo has decrypted the key. Before that it reads False.
    ''' </summary>
    Public ReadOnly Property IsInternalLicense() As Boolean
        Get
            Return Me._IsInternalLicense
        End Get
    End Property
    ''' <summary>
    ''' Tries the standard key, IV and public key first. On any failure it retries with the internal
    ''' set. It returns the decrypted XML with the signature text still in it, or Nothing if the
    ''' internal signature fails.
    ''' </summary>
    Private Function DecryptLicenseKey(ByVal sEncryptedLicenseString As String) As String
        Dim sDecryptedXML As String
        Dim objLicenseKey As New XmlDocument
        Dim bytSignature As Byte() = Nothing
        Try

            sDecryptedXML = LicensingManagerConstants.DecryptSymmetric(sEncryptedLicenseString, LicensingManagerConstants.GetSYM_KEY(), LicensingManagerConstants.GetIV())

            ' GetSignatureFromString returns the signature bytes and hands back, through
            ' objLicenseKey, the parsed document with the signature element emptied. The hash is
            ' checked over that emptied XML, so signing must have been done the same way.
            bytSignature = GetSignatureFromString(sDecryptedXML, objLicenseKey)
            ' Encoding.Default is the machine's ANSI code page. Non-ASCII characters must encode
            ' to the same bytes that were signed.
            If (VerifySignedHash(LicensingManagerConstants.GetPUBLIC_KEY, System.Text.Encoding.Default.GetBytes(objLicenseKey.OuterXml), bytSignature) = True) Then
                _IsInternalLicense = False
                Return sDecryptedXML
            Else
                'throw exception
                Throw New Exception(resources.GetString("EXCEPTION_UnableToVerifyDigitalSignature"))
            End If

        Catch ex As Exception
            ' Reached on any exception from the first attempt. That covers a decryption failure,
            ' unparsable XML, a missing signature node, or the thrown verification failure.
            ' Exceptions raised here are not caught and go to the caller.
            sDecryptedXML = LicensingManagerConstants.DecryptSymmetric(sEncryptedLicenseString, LicensingManagerConstants.GetINTERNAL_SYM_KEY(), LicensingManagerConstants.GetINTERNAL_IV())
            bytSignature = GetSignatureFromString(sDecryptedXML, objLicenseKey)
            If (VerifySignedHash(LicensingManagerConstants.GetINTNERAL_PUBLIC_KEY, System.Text.Encoding.Default.GetBytes(objLicenseKey.OuterXml), bytSignature) = True) Then
                _IsInternalLicense = True
                Return sDecryptedXML
            Else
                ' GetLicenseKeyInfo cannot load Nothing as a licence document, so it ends up
                ' returning Nothing too.
                Return Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Parses the decrypted XML and returns the signature bytes. The parsed document goes back
    ''' through objLicenseKey with its signature element emptied, ready for hashing. If the document
    ''' has no child nodes, the result is Nothing.
    ''' </summary>
    Private Function GetSignatureFromString(ByVal stringToSplit As String, ByRef objLicenseKey As XmlDocument) As Byte()
        Dim objClearLicenseXMLDoc As New XmlDocument()
        Dim returnValue As Byte() = Nothing
        Dim bytSignature As Byte() = Nothing
        Dim xmlSignature As XmlNode = Nothing

        ' With no resolver, loading never fetches external DTDs or entities.
        objClearLicenseXMLDoc.XmlResolver = Nothing
        objClearLicenseXMLDoc.LoadXml(stringToSplit)
        objLicenseKey = objClearLicenseXMLDoc
        If (objClearLicenseXMLDoc.HasChildNodes = True) Then
            ' Item returns the first child element of that name under the first node, or Nothing.
            ' A missing element then fails on InnerText with a NullReferenceException.
            xmlSignature = objClearLicenseXMLDoc.FirstChild.Item(LicensingManagerConstants.XML_NODE_LicenseMetadata_Signature)
            bytSignature = LicensingManagerConstants.GetByteArrayFromStringList(xmlSignature.InnerText)
            ' This mutates the same document the caller received through objLicenseKey. The
            ' caller's OuterXml therefore no longer contains the signature.
            xmlSignature.InnerText = ""
        End If
        Return bytSignature
    End Function
    ''' <summary>
    ''' Loads the RSA public key from its XML form and checks Signature against a SHA-1 hash of
    ''' DataToVerify. Only CryptographicException is turned into False; any other exception reaches
    ''' the caller.
    ''' </summary>
    Public Function VerifySignedHash(ByVal PublicKey As String, ByVal DataToVerify() As Byte, ByVal Signature() As Byte) As Boolean

        Try
            Dim RSA As New RSACryptoServiceProvider()
            RSA.FromXmlString(PublicKey)

            Return RSA.VerifyData(DataToVerify, New SHA1CryptoServiceProvider(), Signature)

        Catch e As CryptographicException
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Rijndael decryption with RijndaelManaged defaults for mode and padding. A VB array bound is
    ''' the last index, so a 32-byte input gives a 33-byte buffer. The count from Read is not kept,
    ''' and bytes it did not fill stay zero.
    ''' </summary>
    Public Function DecryptSymmetric(ByVal encryptedData() As Byte, ByVal key() As Byte, ByVal IV() As Byte) As Byte()
        Dim myRijndael As New RijndaelManaged
        Dim decrypt As ICryptoTransform = myRijndael.CreateDecryptor(key, IV)
        Dim msDecrypt As New MemoryStream(encryptedData)
        Dim csDecrypt As New CryptoStream(msDecrypt, decrypt, CryptoStreamMode.Read)

        Dim decryptedData(encryptedData.Length) As Byte
        csDecrypt.Read(decryptedData, 0, encryptedData.Length)

        Return decryptedData

    End Function


    ''' <summary>
    ''' Compares the signed key contents with the row metadata. Each mismatch is published through
    ''' ExceptionManager rather than thrown, so every check runs. Returns True only when no check
    ''' failed, and False when the key info cannot be read.
    ''' </summary>
    Private Function VerifyLicenseInfo() As Boolean
        Dim thisException As Exception = Nothing
        Dim objLicenseKeyInfo As LicenseMetaData.LicenseKeyInfo = GetLicenseKeyInfo()
        If (objLicenseKeyInfo Is Nothing = False) Then
            'CHECK CUSTOMER NAME
            If (String.Compare(objLicenseKeyInfo.CustomerName, Me.CustomerName, True) <> 0) Then
                thisException = New LicensingManagerException(resources.GetString("EXCEPTION_LicenseFor") & Me.ID & resources.GetString("EXCEPTION_DoesNotMatch_LicenseKeyCustomerName_And_LicenseMetadataCustomerName"))
                ExceptionManager.Publish(thisException)
            End If
            'CHECK CUSTOMER ID
            If (String.Compare(objLicenseKeyInfo.CustomerKey, Me.CustomerKey, True) <> 0) Then
                thisException = New LicensingManagerException(resources.GetString("EXCEPTION_LicenseFor") & Me.ID & resources.GetString("EXCEPTION_DoesNotMatch_LicenseKeyCustomerKey_And_LicenseMetadataCustomerKey"))
                ExceptionManager.Publish(thisException)
            End If
            'check License Number
            If (String.Compare(objLicenseKeyInfo.LicenseNumber, Me.LicenseNumber, True) <> 0) Then
                thisException = New LicensingManagerException(resources.GetString("EXCEPTION_LicenseFor") & Me.ID & resources.GetString("EXCEPTION_DoesNotMatch_LicenseKeyLicenseNumber_And_LicenseMetadataLicenseNumber"))
                ExceptionManager.Publish(thisException)
            End If

            'check data expires, it is expired, has value
            If (objLicenseKeyInfo.DateExpires.Length <> 0) Then
                If (DateDiff(Microsoft.VisualBasic.DateInterval.Minute, DateTime.Parse(objLicenseKeyInfo.DateExpires, System.Globalization.CultureInfo.GetCultureInfo(LicensingManagerConstants.ct_en_US)), Me.DateExpires) <> 0) Then
                    thisException = New LicensingManagerException(resources.GetString("EXCEPTION_LicenseFor") & Me.ID & resources.GetString("EXCEPTION_DoesNotMatch_LicenseKeyDateExpires_And_LicenseMetadataDateExpires"))
                    ExceptionManager.Publish(thisException)
                End If
            End If

            If (objLicenseKeyInfo.DateExpires.Length <> 0) Then
                ' Expired when the count of seconds from now to the key's expiry is zero or
                ' negative, that is, at or after the expiry moment.
                If (DateDiff(Microsoft.VisualBasic.DateInterval.Second, DateTime.Now, DateTime.Parse(objLicenseKeyInfo.DateExpires, System.Globalization.CultureInfo.GetCultureInfo(LicensingManagerConstants.ct_en_US))) <= 0) Then
                    thisException = New LicensingManagerException(resources.GetString("EXCEPTION_LicenseFor") & Me.ID & resources.GetString("EXCEPTION_HasExpired"))
                    ExceptionManager.Publish(thisException)
                End If
            End If

            'check date granted
            If (DateDiff(Microsoft.VisualBasic.DateInterval.Second, DateTime.Parse(objLicenseKeyInfo.DateGranted, System.Globalization.CultureInfo.GetCultureInfo(LicensingManagerConstants.ct_en_US)), Me.DateGranted) <> 0) Then
                thisException = New LicensingManagerException(resources.GetString("EXCEPTION_LicenseFor") & Me.ID & resources.GetString("EXCEPTION_DoesNotMatch_LicenseKeyDataGranted_And_LicenseMetadataDateGranted"))
                ExceptionManager.Publish(thisException)
            End If
            ' A grant date later than now means the licence is not valid yet.
            If (DateDiff(Microsoft.VisualBasic.DateInterval.Second, DateTime.Parse(objLicenseKeyInfo.DateGranted, System.Globalization.CultureInfo.GetCultureInfo(LicensingManagerConstants.ct_en_US)), DateTime.Now) < 0) Then
                thisException = New LicensingManagerException(resources.GetString("EXCEPTION_LicenseFor") & Me.ID & resources.GetString("EXCEPTION_DateGrantedNotYetValid"))
                ExceptionManager.Publish(thisException)
            End If

            'check License mode
            If (Me.Mode = LicenseMode.Production) Then
                If (String.Compare(objLicenseKeyInfo.LicenseMode, LicensingManagerConstants.FIELD_mode_Production, True) <> 0) Then
                    thisException = New LicensingManagerException(resources.GetString("EXCEPTION_LicenseFor") & Me.ID & resources.GetString("EXCEPTION_DoesNotMatch_LicenseKeyLicenseMode_And_LicenseMetadataLicenseMode"))
                    ExceptionManager.Publish(thisException)
                End If
            End If

            'check licenset type
            Dim strLicenseType As String = ""
            ' Maps the enum back to its text constant. SystemAdministrator has no case, so
            ' strLicenseType stays empty and matches only a key whose type text is empty.
            Select Case Type
                Case LicenseType.ApplicationServer
                    strLicenseType = LicensingManagerConstants.FIELD_type_ApplicationServer
                Case LicenseType.ClientAccess
                    strLicenseType = LicensingManagerConstants.FIELD_type_ClientAccess
                Case LicenseType.DatabaseServer
                    strLicenseType = LicensingManagerConstants.FIELD_type_DatabaseServer
                Case LicenseType.ReplicatedDatabaseServer
                    strLicenseType = LicensingManagerConstants.FIELD_type_ReplicatedDataBaseServer
                Case LicenseType.WebServer
                    strLicenseType = LicensingManagerConstants.FIELD_type_WebServer
                Case LicenseType.Temporary
                    strLicenseType = LicensingManagerConstants.FIELD_type_Temporary
            End Select
            If (String.Compare(strLicenseType, objLicenseKeyInfo.LicenseType, True) <> 0) Then
                thisException = New LicensingManagerException(resources.GetString("EXCEPTION_LicenseFor") & Me.ID & resources.GetString("EXCEPTION_DoesNotMatch_LicenseKeyLicenseType_And_LicenseMetadataLicenseType"))
                ExceptionManager.Publish(thisException)
            End If


            'Check software version
            If (objLicenseKeyInfo.IsVersionCurrent() = False) Then
                thisException = New LicensingManagerException(resources.GetString("EXCEPTION_LicenseFor") & Me.ID & resources.GetString("EXCEPTION_IsInvalidForSoftwareVersion") & objLicenseKeyInfo.SoftwareVersion)
                ExceptionManager.Publish(thisException)
            End If

            ' thisException holds the last published mismatch, so any failed check leaves it set.
            If (thisException Is Nothing) Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Decrypts mLicenseKey and loads it as XML. The first node must be named like the LicenseInfo
    ''' constant, ignoring case; an XML declaration in front of it fails this test. Any error is
    ''' published and the result is Nothing.
    ''' </summary>
    Public Function GetLicenseKeyInfo() As LicenseMetaData.LicenseKeyInfo
        Try
            Dim xmlLicenseKeyDoc As New XmlDocument
            xmlLicenseKeyDoc.XmlResolver = Nothing
            xmlLicenseKeyDoc.LoadXml(DecryptLicenseKey(mLicenseKey))


            If (xmlLicenseKeyDoc.HasChildNodes = True) Then
                If (String.Compare(xmlLicenseKeyDoc.FirstChild.Name.Trim(), LicensingManagerConstants.XML_NODE_LicenseInfo, True) = 0) Then
                    Return LicenseMetaData.LoadKeyInfo(xmlLicenseKeyDoc.FirstChild)
                End If
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Loads into the data structure
    ''' </summary>
    ''' <param name="oXMLNode">The xmlnode.</param>
    ''' <returns>The loaded key info, or Nothing on error.</returns>
    Public Shared Function LoadKeyInfo(ByVal oXMLNode As XmlNode) As LicenseMetaData.LicenseKeyInfo
        ' Copies recognised child elements into a new LicenseKeyInfo. Names are trimmed and
        ' uppercased before an ordinal match, and unknown elements are skipped. A repeated element
        ' overwrites the earlier value. Absent ones leave their field Nothing, except
        ' SoftwareVersion, which stays empty.
        Try
            Dim ms As New LicenseMetaData.LicenseKeyInfo
            Dim Node As XmlNode
            For Each Node In oXMLNode
                Select Case Node.Name.Trim.ToUpper
                    Case LicensingManagerConstants.XML_NODE_LicenseInfo_SoftwareVersion
                        ms.SoftwareVersion = Node.InnerText
                    Case LicensingManagerConstants.XML_NODE_LicenseInfo_LicenseNumber
                        ms.LicenseNumber = Node.InnerText
                    Case LicensingManagerConstants.XML_NODE_LicenseInfo_Mode
                        ms.LicenseMode = Node.InnerText
                    Case LicensingManagerConstants.XML_NODE_LicenseInfo_Type
                        ms.LicenseType = Node.InnerText
                    Case LicensingManagerConstants.XML_NODE_LicenseInfo_CustomerKey
                        ms.CustomerKey = Node.InnerText
                    Case LicensingManagerConstants.XML_NODE_LicenseInfo_CustomerName
                        ms.CustomerName = Node.InnerText
                    Case LicensingManagerConstants.XML_NODE_LicenseInfo_DateGranted
                        ms.DateGranted = Node.InnerText
                    Case LicensingManagerConstants.XML_NODE_LicenseInfo_DateExpires
                        ms.DateExpires = Node.InnerText
                    Case LicensingManagerConstants.XML_NODE_LicenseInfo_LicenseString
                        ms.LicenseString = Node.InnerText
                End Select
            Next
            Return ms
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Return Nothing
        End Try
    End Function

#Region "nested classes"
    'New Class LicenseKeyInfo
    Public Class LicenseKeyInfo
        ''' <summary>
        ''' All values are kept as raw text. VerifyLicenseInfo parses the dates later.
        ''' </summary>
        Public LicenseNumber As String
        Public LicenseMode As String
        Public LicenseType As String
        Public CustomerKey As String
        Public CustomerName As String
        Public DateGranted As String
        Public DateExpires As String
        ''' <summary>
        ''' Starts empty rather than Nothing. A key without a version element therefore fails the
        ''' Long conversion in IsVersionCurrent.
        ''' </summary>
        Public SoftwareVersion As String = ""
        Public LicenseString As String

        ''' <summary>
        ''' Converts SoftwareVersion to Long and compares it with the major version. "4" against
        ''' version 4.2 gives True, "3" gives False. Text that does not convert is published, and
        ''' the function then returns its default of False.
        ''' </summary>
        Friend Function IsVersionCurrent() As Boolean
            Try
                'BUG #10485    Licensing Manager Tool - UI Issue - v4 PROD only.
                Return CType(SoftwareVersion, Long) = My.Application.Info.Version.Major
            Catch ex As Exception
                ExceptionManager.Publish(ex)
            End Try
        End Function

        ''' <summary>
        ''' Sums the character codes from Asc, so "AB" gives 65 + 66 = 131. A Nothing string returns
        ''' 0, the Integer value of Nothing.
        ''' </summary>
        Private Function GetCharCount(ByVal EntireString As String) As Integer
            If EntireString Is Nothing Then Return Nothing
            Dim iCount As Integer = 0
            For Each thisChar As Char In EntireString
                iCount += Asc(thisChar)
            Next
            Return iCount
        End Function

    End Class

#End Region

End Class

#End Region ' LicenseMetaData
