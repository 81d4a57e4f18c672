Imports System
Imports System.Data
Imports System.Resources
Imports Zallevia.Framework.Application
Imports System.Text
Imports System.IO
Imports System.Security.Cryptography

''' <summary>
''' Holds the licensing resource keys, column and node names and error codes. It also reads key
''' material from the assembly resources and runs Rijndael encryption and decryption over strings.
''' The exception classes below resolve their messages through its LookupResource.
''' </summary>
Public Class LicensingManagerConstants
  ''' <summary>
  ''' Resource keys for the Get... functions below, which pass the same texts as literals, so
  ''' renaming a resource entry means changing both the constant and the literal.
  ''' </summary>
  Public Const PUBLIC_KEY As String = "PUBLIC_KEY"
  Public Const SYM_KEY As String = "SYM_KEY"
  Public Const IV As String = "IV"
  Public Const INTERNAL_PUBLIC_KEY As String = "INTERNAL_PUBLIC_KEY"
  Public Const INTERNAL_SYM_KEY As String = "INTERNAL_SYM_KEY"
  Public Const INTERNAL_IV As String = "INTERNAL_IV"
  Public Const ENABLE_ATTRIBUTE As String = "True"

  ' Columns of the licence rows (vwZalleviaLicenseData, vwZalleviaLicense) that LicenseMetaData reads.
  Public Const FIELD_LicensesTable_LicensingID As String = "ID"
  Public Const FIELD_LicensesTable_LicenseType As String = "LicenseType"
  Public Const FIELD_LicensesTable_LicenseMode As String = "LicenseMode"
  Public Const FIELD_LicensesTable_LicenseDateGranted As String = "DateGranted"
  Public Const FIELD_LicensesTable_LicenseDateExpires As String = "ExpirationDate"
  Public Const FIELD_LicensesTable_CustomerName As String = "CustomerName"
  Public Const FIELD_LicensesTable_CustomerKey As String = "CustomerKey"
  Public Const FIELD_LicensesTable_LicenseNumber As String = "LicenseNumber"
  Public Const FIELD_LicensesTable_LicenseKey As String = "LicenseKey"

  ' LicenseType and LicenseMode texts, upper case: the row's text is compared after ToUpper.
  Public Const FIELD_type_ApplicationServer As String = "APPLICATION SERVER"
  Public Const FIELD_type_DatabaseServer As String = "DATABASE SERVER"
  Public Const FIELD_type_WebServer As String = "WEB SERVER"
  Public Const FIELD_type_ReplicatedDataBaseServer As String = "REPLICATED DATABASE SERVER"
  Public Const FIELD_type_ClientAccess As String = "CLIENT ACCESS"
  Public Const FIELD_type_Temporary As String = "TEMPORARY"
  Public Const FIELD_mode_Production As String = "PRODUCTION"

  ' Nodes of the decrypted licence key; the child names are compared after ToUpper.
  Public Const XML_NODE_LicenseMetadata_Signature As String = "Signature"
  Public Const XML_NODE_LicenseInfo As String = "LicenseInfo"
  Public Const XML_NODE_LicenseInfo_SoftwareVersion As String = "SOFTWAREVERSION"
  Public Const XML_NODE_LicenseInfo_LicenseNumber As String = "LICENSENUMBER"
  Public Const XML_NODE_LicenseInfo_Mode As String = "MODE"
  Public Const XML_NODE_LicenseInfo_Type As String = "TYPE"
  Public Const XML_NODE_LicenseInfo_CustomerKey As String = "CUSTOMERKEY"
  Public Const XML_NODE_LicenseInfo_CustomerName As String = "CUSTOMERNAME"
  Public Const XML_NODE_LicenseInfo_DateGranted As String = "DATEGRANTED"
  Public Const XML_NODE_LicenseInfo_DateExpires As String = "DATEEXPIRES"
  Public Const XML_NODE_LicenseInfo_LicenseString As String = "LICENSESTRING"

  ' Culture of the dates inside a licence key.
  Public Const ct_en_US As String = "en-US"


  ''' <summary>
  ''' The message constants hold their own names as text because they are resource keys, and the
  ''' exception constructors pass the same literal texts to LookupResource or as the base message.
  ''' Both inactive-user exceptions share error number 11950 and severity 300.
  ''' </summary>
  Public Const LICENSE_MANAGER_INACTIVE_ZALLEVIA_USER_LICENSE_ASSIGNMENT_EXCEPTION_MESSAGE As String = "LICENSE_MANAGER_INACTIVE_ZALLEVIA_USER_LICENSE_ASSIGNMENT_EXCEPTION_MESSAGE"
  Public Const LICENSE_MANAGER_INACTIVE_ZALLEVIA_USER_LICENSE_ASSIGNMENT_EXCEPTION_NUMBER As Integer = 11950
  Public Const LICENSE_MANAGER_INACTIVE_ZALLEVIA_USER_LICENSE_ASSIGNMENT_EXCEPTION_SEVERITY As Integer = 300

  Public Const LICENSE_MANAGER_INACTIVE_ZALLEVIA_USER_LICENSE_EXCEPTION_MESSAGE As String = "LICENSE_MANAGER_INACTIVE_ZALLEVIA_USER_LICENSE_EXCEPTION_MESSAGE"
  Public Const LICENSE_MANAGER_INACTIVE_ZALLEVIA_USER_LICENSE_EXCEPTION_NUMBER As Integer = 11950
  Public Const LICENSE_MANAGER_INACTIVE_ZALLEVIA_USER_LICENSE_EXCEPTION_SEVERITY As Integer = 300

  ''' <summary>
  ''' The missing-licence case has its own error number, 11900, with the same severity 300.
  ''' </summary>
  Public Const LICENSE_MANAGER_NO_USER_LICENSE_EXCEPTION_MESSAGE As String = "LICENSE_MANAGER_NO_USER_LICENSE_EXCEPTION_MESSAGE"
  Public Const LICENSE_MANAGER_NO_USER_LICENSE_EXCEPTION_NUMBER As Integer = 11900
  Public Const LICENSE_MANAGER_NO_USER_LICENSE_EXCEPTION_SEVERITY As Integer = 300


  ''' <summary>
  ''' Built from the type, so it looks in the resource set named after this class's full name in
  ''' this assembly; GetString resolves with the current UI culture and its fallbacks.
  ''' </summary>
  Private Shared ENGLISH_RESOURCE_MANAGER As ResourceManager = New ResourceManager(GetType(LicensingManagerConstants))
  ''' <summary>
  ''' Turns a pipe-separated list of decimal numbers into bytes, the inverse of
  ''' GetStringListFromByteArray; for example "10|20|255" gives {10, 20, 255}. Each piece must parse
  ''' as an integer from 0 to 255: text that is not a number throws FormatException, and a value
  ''' such as 256 fails when narrowed to Byte. An empty input splits into one empty piece and so
  ''' fails to parse.
  ''' </summary>
  Public Shared Function GetByteArrayFromStringList(ByVal StringList As String) As Byte()
    Dim arrstring() As String
    Dim i As Integer
    Dim ByteArray As Byte()
    ' String.Format with no arguments leaves plain text as is but turns doubled braces into single
    ' ones and throws FormatException on a placeholder, so the list must not contain braces.
    arrstring = Split(String.Format(StringList), "|")
    ' One slot per piece, because the upper bound is the count minus one.
    ReDim ByteArray(arrstring.GetLength(0) - 1)
    For i = 0 To arrstring.GetLength(0) - 1
      ByteArray(i) = System.Convert.ToInt32(arrstring(i))
    Next
    Return ByteArray
  End Function


  ''' <summary>
  ''' Writes each byte as a decimal number joined by pipes, so {10, 20, 255} gives "10|20|255" and
  ''' an empty array gives an empty string; GetByteArrayFromStringList reads this form back.
  ''' </summary>
  Public Shared Function GetStringListFromByteArray(ByVal ByteArray() As Byte) As String
    Dim i As Integer
    Dim result As String = ""
    For i = 0 To ByteArray.GetLength(0) - 1
      If i = 0 Then
        result = System.Convert.ToInt32(ByteArray(i))
      Else
        result = result & "|" & ByteArray(i)
      End If
    Next
    Return result
  End Function

  ''' <summary>
  ''' Returns the resource text unchanged apart from the brace handling of String.Format; if the
  ''' entry is missing, LookupResource hands back the key name itself.
  ''' </summary>
  Public Shared Function GetPUBLIC_KEY() As String
    Return String.Format(LookupResource("PUBLIC_KEY"))
  End Function

  ''' <summary>
  ''' The resource text must be a pipe list of bytes; a missing entry yields the key name "SYM_KEY",
  ''' which fails to parse as a number. The key and IV lengths must suit Rijndael when passed to
  ''' DecryptSymmetric or EncryptSymmetric.
  ''' </summary>
  Public Shared Function GetSYM_KEY() As Byte()
    Return GetByteArrayFromStringList(String.Format(LookupResource("SYM_KEY")))
  End Function

  Public Shared Function GetIV() As Byte()
    Return GetByteArrayFromStringList(String.Format(LookupResource("IV")))
  End Function
  ''' <summary>
  ''' Same lookup as GetPUBLIC_KEY, but for the INTERNAL_ set of entries.
  ''' </summary>
  Public Shared Function GetINTNERAL_PUBLIC_KEY() As String
    Return String.Format(LookupResource("INTERNAL_PUBLIC_KEY"))
  End Function

  Public Shared Function GetINTERNAL_SYM_KEY() As Byte()
    Return GetByteArrayFromStringList(String.Format(LookupResource("INTERNAL_SYM_KEY")))
  End Function

  Public Shared Function GetINTERNAL_IV() As Byte()
    Return GetByteArrayFromStringList(String.Format(LookupResource("INTERNAL_IV")))
  End Function

  ''' <summary>
  ''' Returns the key itself when the resource set has no entry for it, so callers get a string
  ''' rather than Nothing. It also means a message text that is not a key passes through the
  ''' exception Message properties unchanged.
  ''' </summary>
  Friend Shared Function LookupResource(ByVal Key As String) As String
    Dim result As String = ENGLISH_RESOURCE_MANAGER.GetString(Key)
    If result Is Nothing Then
      Return Key
    End If
    Return result
  End Function

  ''' <summary>
  ''' Decrypts with Unicode first and, only on CryptographicException, retries with the system
  ''' default encoding and then ASCII. An exception from the ASCII try, or any other exception type,
  ''' reaches the caller. The encoding picks the bytes used when the input is not Base64 and decodes
  ''' the plaintext, so for Base64 input the ciphertext is the same in all three tries.
  ''' </summary>
  Public Shared Function DecryptSymmetric(ByVal EncryptedString As String, ByVal key() As Byte, ByVal IV() As Byte) As String
    Dim result As String
    Try
      result = DecryptSymmetric(EncryptedString, key, IV, System.Text.Encoding.Unicode)
    Catch ex As CryptographicException
      Try
        ' try with default
        result = DecryptSymmetric(EncryptedString, key, IV, System.Text.Encoding.Default)
      Catch ex2 As CryptographicException
        ' try with Ascii
        result = DecryptSymmetric(EncryptedString, key, IV, System.Text.Encoding.ASCII)
      End Try
    End Try
    Return result
  End Function

  ''' <summary>
  ''' Decrypts with Rijndael at its default settings (128-bit block, CBC, PKCS7 padding), so the key
  ''' must be 16, 24 or 32 bytes and the IV 16 bytes, matching EncryptSymmetric.
  ''' </summary>
  Public Shared Function DecryptSymmetric(ByVal EncryptedString As String, ByVal key() As Byte, ByVal IV() As Byte, ByVal Encoding As Text.Encoding) As String
    Dim EncryptedBytes() As Byte
    Dim len As Integer
    Dim csDecrypt As CryptoStream
    Dim DecryptedBytes() As Byte
    Dim r As String
    Dim tmpMemoryStream As MemoryStream
    Dim DES As RijndaelManaged = New RijndaelManaged()
    Try

      ' Text that is not valid Base64 is taken as raw ciphertext bytes in the given encoding
      ' instead.
      EncryptedBytes = Convert.FromBase64String(EncryptedString)
    Catch e As Exception
      EncryptedBytes = Encoding.GetBytes(EncryptedString)


    End Try
    Dim ct As ICryptoTransform = DES.CreateDecryptor(key, IV)
    tmpMemoryStream = New MemoryStream(EncryptedBytes)
    csDecrypt = New CryptoStream(tmpMemoryStream, ct, CryptoStreamMode.Read)
    ' ReDim gives Length plus one slots; padded plaintext never exceeds the ciphertext length, so
    ' one buffer is enough.
    ReDim DecryptedBytes(EncryptedBytes.Length)
    Try
      ' The CryptoStream removes the padding, so len is the plaintext length: for 32 bytes of
      ' ciphertext holding 20 bytes of text, len is 20 and only those bytes are decoded. A wrong
      ' key or corrupt data usually shows here as CryptographicException when the padding is
      ' checked, which the three-argument overload uses for its retries.
      len = csDecrypt.Read(DecryptedBytes, 0, EncryptedBytes.Length)
      r = Encoding.GetString(DecryptedBytes, 0, len)
    Finally
      csDecrypt.Close()
      tmpMemoryStream.Close()
    End Try
    Return r
  End Function

  ''' <summary>
  ''' Unicode matches the first encoding the three-argument DecryptSymmetric tries, so its output
  ''' decrypts on the first attempt.
  ''' </summary>
  Public Shared Function EncryptSymmetric(ByVal DecryptedString As String, ByVal key() As Byte, ByVal IV() As Byte) As String
    Return EncryptSymmetric(DecryptedString, key, IV, System.Text.Encoding.Unicode)
  End Function


  ''' <summary>
  ''' Encodes the text, encrypts it with Rijndael defaults and returns Base64. For example, five
  ''' characters in Unicode are 10 bytes, padded to one 16-byte block, which is 24 Base64
  ''' characters.
  ''' </summary>
  Public Shared Function EncryptSymmetric(ByVal DecryptedString As String, ByVal key() As Byte, ByVal IV() As Byte, ByVal Encoding As Text.Encoding) As String

    Dim DES As RijndaelManaged = New RijndaelManaged()
    Dim bDecrypted() As Byte
    'transform strings into byte arrays
    bDecrypted = Encoding.GetBytes(DecryptedString)

    'Create Encryptor
    Dim ct As ICryptoTransform = DES.CreateEncryptor(key, IV)

    'Create MemoryStream - a quick and easy way to handle this
    Dim msEncrypt As MemoryStream = New MemoryStream()
    'Create the CryptoStream
    Dim csEncrypt As CryptoStream = New CryptoStream(msEncrypt, ct, CryptoStreamMode.Write)
    Dim result As String
    Try
      csEncrypt.Write(bDecrypted, 0, bDecrypted.Length)
      ' FlushFinalBlock writes the padded last block; without it the output would lack that block
      ' and decryption would fail on padding.
      csEncrypt.FlushFinalBlock()
      ' ToArray is read before the streams are closed in Finally.
      result = Convert.ToBase64String(msEncrypt.ToArray())
    Finally
      csEncrypt.Close()
      msEncrypt.Close()
    End Try
    Return result
  End Function


End Class

''' <summary>
''' Licensing Exceptions
''' </summary>
<Serializable()> Public Class LicensingManagerException
  Inherits Zallevia.Framework.ExceptionManagement.BaseApplicationException

  ''' <summary>
  ''' Override Message property to return your custom composite string.
  ''' </summary>
  Public Overrides ReadOnly Property Message() As String
    Get
      ' The stored message is treated as a resource key: a known key becomes its resource text,
      ' and any other text is returned as is.
      Return LicensingManagerConstants.LookupResource(MyBase.Message)
    End Get
  End Property

  Public Sub New()
    MyBase.New()
  End Sub


  Public Sub New(ByVal ErrorNumber As Integer, ByVal Severity As Integer)
    MyBase.New(ErrorNumber, Severity)
  End Sub
  Public Sub New(ByVal ErrorNumber As Integer)
    MyBase.New(ErrorNumber)
  End Sub
  Public Sub New(ByVal ErrorNumber As Integer, ByVal Severity As Integer, ByVal Message As String)
    MyBase.New(ErrorNumber, Severity, Message)
  End Sub

  Public Sub New(ByVal ErrorNumber As Integer, ByVal Severity As Integer, ByVal Message As String, ByVal InnerException As Exception)
    MyBase.New(ErrorNumber, Severity, Message, InnerException)
  End Sub

  Public Sub New(ByVal Message As String)
    MyBase.New(Message)
  End Sub

  Public Sub New(ByVal Message As String, ByVal InnerException As Exception)
    MyBase.New(Message, InnerException)
  End Sub

  ''' <summary>
  ''' Deserialization constructor; subclasses with extra fields read them after calling it.
  ''' </summary>
  Public Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
    MyBase.New(info, context)
  End Sub

  <Security.Permissions.SecurityPermissionAttribute(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
  Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
    MyBase.GetObjectData(info, context)
  End Sub
End Class

<Serializable()> Public Class LicensingManagerInactiveZalleviaUserLicenseAssignmentException
  Inherits LicensingManagerException

  ''' <summary>
  ''' MyBase.Message has already gone through LookupResource in LicensingManagerException, so this
  ''' second lookup returns that text unchanged unless the text is itself a resource key.
  ''' </summary>
  Public Overrides ReadOnly Property Message() As String
    Get
      Return LicensingManagerConstants.LookupResource(MyBase.Message)
    End Get
  End Property

  ''' <summary>
  ''' Resolves the message text here and passes it with the fixed number and severity; the Message
  ''' property then looks the resolved text up again, which leaves it as it is.
  ''' </summary>
  Public Sub New()
    Me.New(LicensingManagerConstants.LICENSE_MANAGER_INACTIVE_ZALLEVIA_USER_LICENSE_ASSIGNMENT_EXCEPTION_NUMBER, _
           LicensingManagerConstants.LICENSE_MANAGER_INACTIVE_ZALLEVIA_USER_LICENSE_ASSIGNMENT_EXCEPTION_SEVERITY, _
           LicensingManagerConstants.LookupResource("LICENSE_MANAGER_INACTIVE_ZALLEVIA_USER_LICENSE_ASSIGNMENT_EXCEPTION_MESSAGE"))
  End Sub


  Public Sub New(ByVal ErrorNumber As Integer, ByVal Severity As Integer)
    MyBase.New(ErrorNumber, Severity)
  End Sub
  Public Sub New(ByVal ErrorNumber As Integer)
    MyBase.New(ErrorNumber)
  End Sub
  Public Sub New(ByVal ErrorNumber As Integer, ByVal Severity As Integer, ByVal Message As String)
    MyBase.New(ErrorNumber, Severity, Message)
  End Sub

  Public Sub New(ByVal ErrorNumber As Integer, ByVal Severity As Integer, ByVal Message As String, ByVal InnerException As Exception)
    MyBase.New(ErrorNumber, Severity, Message, InnerException)
  End Sub

  Public Sub New(ByVal Message As String)
    MyBase.New(Message)
  End Sub

  Public Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
    MyBase.New(info, context)
  End Sub

  <Security.Permissions.SecurityPermissionAttribute(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
  Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
    MyBase.GetObjectData(info, context)
  End Sub
End Class


<Serializable()> Public Class LicensingManagerInactiveZalleviaUserLicenseException
  Inherits LicensingManagerException
  ''' <summary>
  ''' Used for the Message text and for serialization; only the constructors taking a user name set
  ''' these, and the others leave them Nothing and zero.
  ''' </summary>
  Private m_UserName As String
  Private m_ZalleviaUserID As Long

  Public Sub New()
    MyBase.New()
  End Sub


  Public Sub New(ByVal ErrorNumber As Integer, ByVal Severity As Integer)
    MyBase.New(ErrorNumber, Severity)
  End Sub
  Public Sub New(ByVal ErrorNumber As Integer)
    MyBase.New(ErrorNumber)
  End Sub
  Public Sub New(ByVal ErrorNumber As Integer, ByVal Severity As Integer, ByVal Message As String)
    MyBase.New(ErrorNumber, Severity, Message)
  End Sub

  Public Sub New(ByVal ErrorNumber As Integer, ByVal Severity As Integer, ByVal Message As String, ByVal InnerException As Exception)
    MyBase.New(ErrorNumber, Severity, Message, InnerException)
  End Sub

  Public Sub New(ByVal Message As String)
    MyBase.New(Message)
  End Sub

  Public Overrides ReadOnly Property Message As String
    Get
      ' The resolved text is used as a format string with the user name as argument {0}. When
      ' m_UserName is Nothing the placeholder becomes empty, and a text with stray braces throws
      ' FormatException here.
      Return String.Format(LicensingManagerConstants.LookupResource(MyBase.Message), m_UserName)
    End Get
  End Property


  Public Sub New(ByVal UserName As String, ByVal ZalleviaUserID As Long)
    ' Uses the resource key as the message, so Message turns it into the resource text with the
    ' user name filled in.
    Me.New(UserName, ZalleviaUserID, "LICENSE_MANAGER_INACTIVE_ZALLEVIA_USER_LICENSE_EXCEPTION_MESSAGE")
  End Sub


  Public Sub New(ByVal UserName As String, ByVal ZalleviaUserID As Long, ByVal Message As String)
    MyBase.New(LicensingManagerConstants.LICENSE_MANAGER_INACTIVE_ZALLEVIA_USER_LICENSE_EXCEPTION_NUMBER, LicensingManagerConstants.LICENSE_MANAGER_INACTIVE_ZALLEVIA_USER_LICENSE_EXCEPTION_SEVERITY, Message)
    m_UserName = UserName
    m_ZalleviaUserID = ZalleviaUserID
  End Sub

  Public Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
    MyBase.New(info, context)
    ' Reads the entries under the same names that GetObjectData writes; renaming one side breaks
    ' the round trip.
    Me.m_UserName = info.GetString("UserName")
    Me.m_ZalleviaUserID = info.GetInt64("ZalleviaUserID")
  End Sub

  <Security.Permissions.SecurityPermissionAttribute(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
  Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
    ' Adds the two fields before the base data, under the names the deserialization constructor
    ' reads.
    info.AddValue("UserName", m_UserName, GetType(String))
    info.AddValue("ZalleviaUserID", m_ZalleviaUserID, GetType(Long))
    MyBase.GetObjectData(info, context)
  End Sub

  Public ReadOnly Property UserName As String
    Get
      Return m_UserName
    End Get
  End Property

  Public ReadOnly Property ZalleviaUserID As Long
    Get
      Return m_ZalleviaUserID
    End Get
  End Property


End Class

<Serializable()> Public Class LicensingManagerNoUserLicenseException
  Inherits LicensingManagerException
  ''' <summary>
  ''' Set only by the user-name constructors; the others leave it Nothing, so the {0} in Message
  ''' formats as empty.
  ''' </summary>
  Private m_UserName As String

  Public Sub New()
    MyBase.New()
  End Sub


  Public Sub New(ByVal ErrorNumber As Integer, ByVal Severity As Integer)
    MyBase.New(ErrorNumber, Severity)
  End Sub
  Public Sub New(ByVal ErrorNumber As Integer)
    MyBase.New(ErrorNumber)
  End Sub
  Public Sub New(ByVal ErrorNumber As Integer, ByVal Severity As Integer, ByVal Message As String)
    MyBase.New(ErrorNumber, Severity, Message)
  End Sub

  Public Sub New(ByVal ErrorNumber As Integer, ByVal Severity As Integer, ByVal Message As String, ByVal InnerException As Exception)
    MyBase.New(ErrorNumber, Severity, Message, InnerException)
  End Sub

  Public Overrides ReadOnly Property Message As String
    Get
      ' Same resolve-then-format step as the inactive-user exception, with the user name as
      ' argument {0}.
      Return String.Format(LicensingManagerConstants.LookupResource(MyBase.Message), m_UserName)
    End Get
  End Property

  Public Sub New(ByVal UserName As String)
    ' Passes the resource key as the message, with number 11900 and severity 300 from the
    ' constants.
    Me.New(UserName, "LICENSE_MANAGER_NO_USER_LICENSE_EXCEPTION_MESSAGE")
  End Sub


  Public Sub New(ByVal UserName As String, ByVal Message As String)
    MyBase.New(LicensingManagerConstants.LICENSE_MANAGER_NO_USER_LICENSE_EXCEPTION_NUMBER, LicensingManagerConstants.LICENSE_MANAGER_NO_USER_LICENSE_EXCEPTION_SEVERITY, Message)
    m_UserName = UserName
  End Sub

  Public Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
    MyBase.New(info, context)
    ' Must read the same name "UserName" that GetObjectData writes below.
    Me.m_UserName = info.GetString("UserName")
  End Sub

  <Security.Permissions.SecurityPermissionAttribute(Security.Permissions.SecurityAction.Demand, SerializationFormatter:=True)> _
  Public Overrides Sub GetObjectData(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
    info.AddValue("UserName", m_UserName, GetType(String))
    MyBase.GetObjectData(info, context)
  End Sub

  Public ReadOnly Property UserName As String
    Get
      Return m_UserName
    End Get
  End Property
End Class
