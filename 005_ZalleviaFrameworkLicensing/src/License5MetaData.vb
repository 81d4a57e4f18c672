Imports System.IO
Imports System.Security.Cryptography
Imports System.Xml
Imports Zallevia.Framework.ExceptionManagement

#Region " LicenseMetaData class "


''' <summary>
''' License5MetaData data encapsulates information about a specific license.  This class is 
''' for internal use by the licensing manager only.  
''' </summary>
Partial Public NotInheritable Class License5MetaData


#Region " Public Enumerations "

    ''' <summary>
    ''' These are the various high level License types. Currently only client access and system administrator 
    ''' are used.  In the future these values can be extended to indicate more specific license types.
    ''' </summary>
    Public Enum LicenseType As Integer
        ''' <summary>
        ''' LoadLicenses reads the license fields only from rows whose trimmed type text equals this
        ''' member's name, so renaming ClientAccess changes which rows fill ID, dates, customer and
        ''' key fields. The numeric values also matter, because Enum.Parse in LoadLicenses and
        ''' LoadKeyInfo accepts numeric strings as well as names: a stored "5" parses to
        ''' SystemAdministrator, and "1" parses to Module.
        ''' </summary>
        ClientAccess = 0
        [Module] = 1
        ''' <summary>
        ''' ResetLicense assigns SystemAdministrator. GetLicenseTypeFromAccess never returns it or
        ''' Internal, because no access value maps to them.
        ''' </summary>
        SystemAdministrator = 5
        Internal = 6
    End Enum


    ''' <summary>
    ''' Definitions of license mode
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum LicenseMode As Integer
        ''' <summary>
        ''' Permanent license mode
        ''' </summary>
        Permanent = 0
        ''' <summary>
        ''' Temporary license mode
        ''' </summary>
        Temporary = 1
        ''' <summary>
        ''' Trial, like Temporary and Unauthorized, has a non-zero value. In LoadLicenses any row
        ''' carrying a non-zero mode overrides the current mode, even when that row is not a
        ''' ClientAccess row. Only Permanent (0) is passed over by that override.
        ''' </summary>
        Trial = 2
        ''' <summary>
        ''' Unauthorized license mode
        ''' </summary>
        Unauthorized = 3
    End Enum

    ''' <summary>
    ''' Definition of Package Type
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum LicensePackageType As Integer
        ''' <summary>
        ''' PackageType returns Production only when the stored package text matches one resolved
        ''' value and the license is not internal. Every other case reports NonProduction, including
        ''' an internal license with matching text.
        ''' </summary>
        Production = 0
        NonProduction = 1
    End Enum


    ' these are the various license access modes.
    ' Licensing managers will use these values to limit access to applications and features

    Public Enum LicenseAccess As Integer
        ''' <summary>
        ''' GetLicenseTypeFromAccess turns these values into a LicenseType: EndUser, Administrator
        ''' and Developer give ClientAccess, and the rest give Module. LoadLicenses matches the
        ''' access text against resolved names rather than these numbers. LoadKeyInfo parses either
        ''' the names or the numbers with Enum.Parse.
        ''' </summary>
        EndUser = 0
        Administrator = 1
        Developer = 2
        CRM = 3
        Advertising = 4
        Commissions = 5
        EBusiness = 6
        Education = 7
        Fundraising = 8
        LMS = 9
    End Enum

#Region " Methods to translate license type and access between data types (string, enumeration, etc) "

    ''' <summary>
    ''' Using the license access, return the license type
    ''' </summary>
    ''' <param name="Access"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetLicenseTypeFromAccess(ByVal Access As LicenseAccess) As LicenseType
        ' There is no Case Else. A value cast from an Integer outside the declared members leaves
        ' licenseRet at its default of 0, which is ClientAccess. Example: CType(42, LicenseAccess)
        ' returns ClientAccess, while LicenseAccess.LMS (9) returns Module.
        Dim licenseRet As LicenseType

        ' for each access enumeration, set the appropriate value
        Select Case Access
            Case License5MetaData.LicenseAccess.EndUser
                licenseRet = License5MetaData.LicenseType.ClientAccess
            Case License5MetaData.LicenseAccess.Administrator
                licenseRet = License5MetaData.LicenseType.ClientAccess
            Case License5MetaData.LicenseAccess.Developer
                licenseRet = License5MetaData.LicenseType.ClientAccess
            ' Every module access maps to the single Module type, so the result no longer says
            ' which module was granted. Callers that need that detail must keep the LicenseAccess
            ' value itself.
            Case License5MetaData.LicenseAccess.CRM
                licenseRet = License5MetaData.LicenseType.Module
            Case License5MetaData.LicenseAccess.Advertising
                licenseRet = License5MetaData.LicenseType.Module
            Case License5MetaData.LicenseAccess.Commissions
                licenseRet = License5MetaData.LicenseType.Module
            Case License5MetaData.LicenseAccess.EBusiness
                licenseRet = License5MetaData.LicenseType.Module
            Case License5MetaData.LicenseAccess.Education
                licenseRet = License5MetaData.LicenseType.Module
            Case License5MetaData.LicenseAccess.Fundraising
                licenseRet = License5MetaData.LicenseType.Module
            Case License5MetaData.LicenseAccess.LMS
                licenseRet = License5MetaData.LicenseType.Module
        End Select
        Return licenseRet
    End Function

#End Region

#End Region

#Region " Initialization & Constructor code "

    ''' <summary>
    ''' This field is Shared, so the user ID from the most recent LoadLicenses call is what UserID
    ''' returns on any instance. A load for a second user replaces it for everyone reading it.
    ''' </summary>
    Private Shared mnUserID As Long
    Private moDataSet As DataSet
    Private mnID As Long
    Private meType As LicenseType
    Private meMode As LicenseMode
    ''' <summary>
    ''' Holds the raw text from the ClientAccess row or from SetLicensePackageType. PackageType
    ''' trims and lower-cases it on every read without a null check, so it has to be assigned before
    ''' PackageType is called.
    ''' </summary>
    Private msPackageType As String
    ''' <summary>
    ''' Set only from a row value passed through ParseLicenseKeyDate, so it always has a midnight
    ''' time. An unparsable row value becomes 1 January 1900 instead of raising an error.
    ''' </summary>
    Private mdtDateGranted As DateTime
    Private mdtDateExpires As DateTime
    Private msLicenseNumber As String
    Private msCustomerName As String
    ''' <summary>
    ''' Holds the encrypted key text of the last ClientAccess row loaded. GetLicenseKeyInfo decrypts
    ''' and parses it only when asked, so a bad key shows up there, not during loading.
    ''' </summary>
    Private msEncryptedLicenseKey As String
    Private msCustomerKey As String
    Private msCustomerSID As String
    Private moLicenseTable As DataTable
    Private moResourceManager As System.Resources.ResourceManager
    ''' <summary>
    ''' ReadLicenseXml sets this to True when a license verifies only with the internal keys. The
    ''' normal-key path ORs it with a local False, so once it is True no later verification clears
    ''' it. ResetLicense leaves it unchanged.
    ''' </summary>
    Private mbIsInternalLicense As Boolean
    ' 1 while the licence is as constructed, 2 once ResetLicense has made it the administrator's.
    Private mnLicenseState As Integer

    ''' <summary>
    ''' The single shared instance that both Instance properties return. It is created with the
    ''' class's shared fields, so it starts with the defaults set in New.
    ''' </summary>
    Private Shared moInstance As New License5MetaData()
    ''' <summary>
    ''' Maps upper-cased component names to an allowed flag and is shared by all instances. The
    ''' Set...Access methods fill it through AddRemovePermittedComponent, and IsFeatureEnabled reads
    ''' it. Names that were never added count as allowed.
    ''' </summary>
    Private Shared _userPermittedComponents As New Dictionary(Of String, Boolean)
    Private Shared mbIsLoaded As Boolean = False
    Private Shared moLock As New Object()
    ''' <summary>
    ''' Collects the license key strings found by LoadLicenses, one entry per row with a non-blank
    ''' key, in row order. A key that appears twice is added twice.
    ''' IsCurrentEntityLicensedFromServer parses and checks each entry.
    ''' </summary>
    Private Shared _appEntityNames As New List(Of String)

    ''' <summary>
    ''' A fresh instance is a permanent client-access license in state 1 with the internal flag off.
    ''' ID, dates and strings keep their type defaults (0, DateTime.MinValue, Nothing) until
    ''' LoadLicenses or ResetLicense assigns them.
    ''' </summary>
    Public Sub New()
        meType = LicenseType.ClientAccess
        meMode = LicenseMode.Permanent
        mnLicenseState = 1
        moResourceManager = New System.Resources.ResourceManager(GetType(License5MetaData))
        mbIsInternalLicense = False
    End Sub

    Public Shared ReadOnly Property Instance() As License5MetaData
        Get
            Return Instance(False)
        End Get
    End Property

    ''' <summary>
    ''' Passing True only clears mbIsLoaded before returning. The same shared instance comes back
    ''' either way; nothing here rebuilds it, so fields loaded earlier remain until LoadLicenses or
    ''' ResetLicense changes them.
    ''' </summary>
    Public Shared ReadOnly Property Instance(ByVal reload As Boolean) As License5MetaData
        Get
            If reload Then
                mbIsLoaded = False
            End If
            Return moInstance
        End Get
    End Property

#End Region


#Region " Instance Methods "

#Region " Utility Methods "


    ''' <summary>
    ''' Loads the license information for the user from the license data rows.
    ''' </summary>
    ''' <param name="nUserID"></param>
    ''' <param name="dt"></param>
    ''' <remarks></remarks>
    Friend Sub LoadLicenses(ByVal nUserID As Long, ByVal dt As DataTable)

        ' Stored in a Shared field, so every instance's UserID reports this value from now on.
        mnUserID = nUserID

        ' initialize all access to false
        SetEndUserAccess(False)
        SetAdministratorAccess(False)
        SetDeveloperAccess(False)
        SetCRMModuleAccess(False)
        SetAdvertisingModuleAccess(False)
        SetCommissionsModuleAccess(False)
        SetEducationModuleAccess(False)
        SetFundraisingModuleAccess(False)

        ' now, loop through all data rows

        For Each R As DataRow In dt.Rows

            ' A row whose key column is DBNull or blank after trimming is skipped completely. Its
            ' access, type and mode are ignored, and nothing is added to _appEntityNames.
            If IsDBNull(R(StringResolver.Resolve("ᒵᓒᓌᓎᓗᓜᓎᒴᓎᓢ"))) = False Then

                If R(StringResolver.Resolve("ᒵᓒᓌᓎᓗᓜᓎᒴᓎᓢ")).ToString.Trim().Length > 0 Then

                    ' keep the license key of this row
                    _appEntityNames.Add(R(StringResolver.Resolve("ᒵᓒᓌᓎᓗᓜᓎᒴᓎᓢ")).ToString())

                    ' The access column must also be non-null and non-blank. Otherwise the key has
                    ' already been recorded, but neither access nor any license field is read from
                    ' this row, and the mode override is skipped too.
                    If IsDBNull(R(StringResolver.Resolve("ᒪᓌᓌᓎᓜᓜ"))) = False Then
                        If R(StringResolver.Resolve("ᒪᓌᓌᓎᓜᓜ")).ToString.Trim().Length > 0 Then

                            ' set appropriate access depending on the setting.
                            Select Case R(StringResolver.Resolve("ᒪᓌᓌᓎᓜᓜ")).ToString.ToUpper().Trim()
                                Case StringResolver.Resolve("ᒮᓗᓍᒾᓜᓎᓛ").ToUpper()
                                    SetEndUserAccess(True)
                                Case StringResolver.Resolve("ᒪᓍᓖᓒᓗᓒᓜᓝᓛᓊᓝᓘᓛ").ToUpper()
                                    SetAdministratorAccess(True)
                                Case StringResolver.Resolve("ᒭᓎᓟᓎᓕᓘᓙᓎᓛ").ToUpper()
                                    SetDeveloperAccess(True)
                                Case StringResolver.Resolve("ᒬᒻᒶ").ToUpper()
                                    SetCRMModuleAccess(True)
                                Case StringResolver.Resolve("ᒪᓍᓟᓎᓛᓝᓒᓜᓒᓗᓐ").ToUpper()
                                    SetAdvertisingModuleAccess(True)
                                Case StringResolver.Resolve("ᒬᓘᓖᓖᓒᓜᓜᓒᓘᓗᓜ").ToUpper()
                                    SetCommissionsModuleAccess(True)
                                Case StringResolver.Resolve("ᒮᒫᓞᓜᓒᓗᓎᓜᓜ").ToUpper()
                                    ' no module access is set for this value
                                Case StringResolver.Resolve("ᒮᓍᓞᓌᓊᓝᓒᓘᓗ").ToUpper()
                                    SetEducationModuleAccess(True)
                                Case StringResolver.Resolve("ᒯᓞᓗᓍᓛᓊᓒᓜᓒᓗᓐ").ToUpper()
                                    SetFundraisingModuleAccess(True)
                                Case StringResolver.Resolve("ᒵᒶᒼ").ToUpper()
                                    ' no module access is set for this value
                                Case Else
                                    ' unknown access name.  ignore it
                            End Select

                            ' if this row has a license type of client access, set our license type and name
                            If R(StringResolver.Resolve("ᒽᓢᓙᓎ")).ToString.Trim() = License5MetaData.LicenseType.ClientAccess.ToString() Then

                                ' Get the ID associated with this row.
                                Me.mnID = CLng(R(StringResolver.Resolve("ᒲᒭ")).ToString.Trim())

                                ' Get the License Type associated with this client access row.
                                Me.meType = CType(System.Enum.Parse(GetType(License5MetaData.LicenseType), R(StringResolver.Resolve("ᒽᓢᓙᓎ")).ToString.Trim()), LicenseType)

                                ' The mode is first taken from the ClientAccess row itself. The
                                ' override check after this block then runs for the same row
                                ' again. Enum.Parse throws on text that is neither a mode name nor
                                ' a number.
                                Me.meMode = CType(System.Enum.Parse(GetType(License5MetaData.LicenseMode), R(StringResolver.Resolve("ᒶᓘᓍᓎ")).ToString.Trim()), LicenseMode)

                                ' Set the DateGranted associated with this client access row.
                                Me.mdtDateGranted = License5MetaData.ParseLicenseKeyDate(R(StringResolver.Resolve("ᒭᓊᓝᓎᒰᓛᓊᓗᓝᓎᓍ")).ToString)

                                ' Set the DateExpired associated with this client access row.
                                If (Not IsDBNull(R(StringResolver.Resolve("ᒭᓊᓝᓎᒮᓡᓙᓒᓛᓎᓜ")).ToString)) AndAlso _
                                    R(StringResolver.Resolve("ᒭᓊᓝᓎᒮᓡᓙᓒᓛᓎᓜ")).ToString.Trim() <> "" Then
                                    ' A DBNull expiry becomes an empty string through ToString, so
                                    ' the blank test is what actually skips it. When it is
                                    ' skipped, mdtDateExpires keeps whatever it held before, from
                                    ' an earlier row or an earlier load.
                                    Me.mdtDateExpires = License5MetaData.ParseLicenseKeyDate(R(StringResolver.Resolve("ᒭᓊᓝᓎᒮᓡᓙᓒᓛᓎᓜ")).ToString.Trim())
                                End If 'If (Not IsDBNull(...

                                ' Set the LicenseNumber associated with this client access row.
                                Me.msLicenseNumber = R(StringResolver.Resolve("ᒵᓒᓌᓎᓗᓜᓎᒷᓞᓖᓋᓎᓛ")).ToString.Trim()

                                ' Set the CustomerKey associated with this client access row.
                                Me.msCustomerKey = R(StringResolver.Resolve("ᒬᓞᓜᓝᓘᓖᓎᓛᒴᓎᓢ")).ToString.Trim()

                                ' Set the CustomerName associated with this license.
                                Me.msCustomerName = R(StringResolver.Resolve("ᒬᓞᓜᓝᓘᓖᓎᓛᒷᓊᓖᓎ")).ToString.Trim()

                                ' Set the encrypted LicenseKey associated with this client access row.
                                Me.msEncryptedLicenseKey = R(StringResolver.Resolve("ᒵᓒᓌᓎᓗᓜᓎᒴᓎᓢ")).ToString.Trim()

                                ' Set the package type associated with this client access row.
                                Me.msPackageType = R(StringResolver.Resolve("ᒵᓒᓌᓎᓗᓜᓎᒹᓊᓌᓔᓊᓐᓎᒽᓢᓙᓎ")).ToString.Trim()

                            End If 'If R(...

                            ' This override runs for every row that reached this point,
                            ' ClientAccess or not: any mode whose numeric value is not 0 replaces
                            ' meMode. Example: a ClientAccess row with Permanent followed by a
                            ' Module row with Trial ends as Trial. If another ClientAccess row
                            ' with Permanent follows, the assignment above resets the mode to
                            ' Permanent and this check leaves it, so the final mode depends on row
                            ' order.
                            If CInt(System.Enum.Parse(GetType(License5MetaData.LicenseMode), R(StringResolver.Resolve("ᒶᓘᓍᓎ")).ToString.Trim())) <> 0 Then
                                meMode = CType(System.Enum.Parse(GetType(License5MetaData.LicenseMode), R(StringResolver.Resolve("ᒶᓘᓍᓎ")).ToString.Trim()), LicenseMode)
                            End If

                        End If
                    End If

                End If 'If R(...
            End If 'If IsDBNull(...

        Next 'For Each R As DataRow..

    End Sub

    ''' <summary>
    ''' Returns true if the specified component name is allowed for the user, false otherwise
    ''' </summary>
    ''' <param name="compName">An component name string</param>
    ''' <returns>True if the user has access to the component, or if the component name is not a key in the dictionary.</returns>
    ''' <remarks></remarks>
    Friend Function IsFeatureEnabled(ByVal compName As String) As Boolean
        ' If the name is a known key, its value decides the access.  If it is not a key,
        ' access to it is not explicitly restricted.
        compName = compName.ToUpper()
        ' The lookup uses the upper-cased name, matching how AddRemovePermittedComponent stores
        ' keys. Example: if key "ABC" is stored as False, IsFeatureEnabled("abc") returns False,
        ' while a name no group ever registered returns True. compName must not be Nothing, since
        ' ToUpper is called on it first.
        If _userPermittedComponents.ContainsKey(compName) Then
            ' the name is a "known" name.  This means that if the value is true, we
            ' allow access.  If it is false, we DO NOT allow access
            Return _userPermittedComponents(compName)
        Else
            ' the value is NOT a key, so we don't explicitly restrict/allow access.
            Return True
        End If
    End Function

    ''' <summary>
    ''' End-user access covers two keys. The administrator and developer groups register the same
    ''' two keys, so through the OR rule any one of the three access values enables them, and
    ''' switching off one group does not disable them while another is on.
    ''' </summary>
    Private Sub SetEndUserAccess(ByVal AllowedVal As Boolean)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒵᓘᓐᓒᓗᒼᓖᓊᓛᓝᒬᓕᓒᓎᓗᓝ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒵᓘᓐᓒᓗᒪᓀᒪ").ToUpper(), AllowedVal)
    End Sub
    ''' <summary>
    ''' Administrator group: each call registers one upper-cased component key with the given flag.
    ''' A key shared with another group ends up True if any group listing it was enabled. Taking a
    ''' name out of this list does not revoke it while another enabled group still lists it.
    ''' </summary>
    Private Sub SetAdministratorAccess(ByVal AllowedVal As Boolean)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒵᓘᓐᓒᓗᒼᓖᓊᓛᓝᒬᓕᓒᓎᓗᓝ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒵᓘᓐᓒᓗᒪᓀᒪ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒲᓗᓜᓝᓊᓕᓕᒪᓙᓙᓕᓒᓌᓊᓝᓒᓘᓗ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒾᓙᓐᓛᓊᓍᓎᓈᒮᓡᓎᓌᓞᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒚᒠᓈᒯᓘᓛᓖᒉᒽᓎᓖᓙᓕᓊᓝᓎᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒝᒝᓈᒭᓊᓜᓑᓋᓘᓊᓛᓍᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒝᒜᓈᒪᓙᓙᓕᓒᓌᓊᓝᓒᓘᓗᒉᒮᓗᓝᓒᓝᓒᓎᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒝᒜᓈᒪᓙᓙᓕᓒᓌᓊᓝᓒᓘᓗᒉᒮᓗᓝᓒᓝᓒᓎᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒝᒜᓈᒪᓙᓙᓕᓒᓌᓊᓝᓒᓘᓗᒉᒮᓗᓝᓒᓝᓒᓎᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒝᒜᓈᒪᓙᓙᓕᓒᓌᓊᓝᓒᓘᓗᒉᒮᓗᓝᓒᓝᓒᓎᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒞᒠᒠᓈᒪᓙᓙᓕᓒᓌᓊᓝᓒᓘᓗᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒞᒠᒠᓈᒪᓙᓙᓕᓒᓌᓊᓝᓒᓘᓗᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒞᒠᒠᓈᒪᓙᓙᓕᓒᓌᓊᓝᓒᓘᓗᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒞᒠᒠᓈᒪᓙᓙᓕᓒᓌᓊᓝᓒᓘᓗᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒠᒡᒙᓈᒪᓛᓌᓑᓒᓟᓎᒉᒻᓞᓗᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒠᒡᒙᓈᒪᓛᓌᓑᓒᓟᓎᒉᒻᓞᓗᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒠᒡᒙᓈᒪᓛᓌᓑᓒᓟᓎᒉᒻᓞᓗᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒠᒡᒙᓈᒪᓛᓌᓑᓒᓟᓎᒉᒻᓞᓗᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒡᒙᓈᒮᓗᓝᓒᓝᓒᓎᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒠᒢᓈᒰᓛᓘᓞᓙᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒠᒢᓈᒰᓛᓘᓞᓙᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒠᒢᓈᒰᓛᓘᓞᓙᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒠᒢᓈᒰᓛᓘᓞᓙᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒢᒝᓈᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒸᓋᓓᓎᓌᓝᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒢᒝᓈᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒸᓋᓓᓎᓌᓝᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒢᒝᓈᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒸᓋᓓᓎᓌᓝᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒢᒝᓈᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒸᓋᓓᓎᓌᓝᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒞᒡᒚᓈᒹᓛᓘᓌᓎᓜᓜᒉᒯᓕᓘᓠᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒞᒢᒜᓈᒹᓛᓘᓌᓎᓜᓜᒉᒯᓕᓘᓠᒉᒼᓝᓎᓙᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒞᒢᒜᓈᒹᓛᓘᓌᓎᓜᓜᒉᒯᓕᓘᓠᒉᒼᓝᓎᓙᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒞᒢᒜᓈᒹᓛᓘᓌᓎᓜᓜᒉᒯᓕᓘᓠᒉᒼᓝᓎᓙᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒞᒢᒜᓈᒹᓛᓘᓌᓎᓜᓜᒉᒯᓕᓘᓠᒉᒼᓝᓎᓙᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒠᒜᒚᓈᒼᓎᓌᓞᓛᓒᓝᓢᒉᒴᓎᓢᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒠᒜᒚᓈᒼᓎᓌᓞᓛᓒᓝᓢᒉᒴᓎᓢᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒠᒜᒚᓈᒼᓎᓌᓞᓛᓒᓝᓢᒉᒴᓎᓢᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒠᒜᒚᓈᒼᓎᓌᓞᓛᓒᓝᓢᒉᒴᓎᓢᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒡᒙᓈᒾᓜᓎᓛᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒡᒙᓈᒾᓜᓎᓛᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒡᒙᓈᒾᓜᓎᓛᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒜᒢᒟᓈᓀᓒᓣᓊᓛᓍᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
    End Sub
    ''' <summary>
    ''' The developer group overlaps with the administrator group but is not identical. Each has
    ''' some keys the other lacks, so a key found in only one of them depends on that access alone.
    ''' </summary>
    Private Sub SetDeveloperAccess(ByVal AllowedVal As Boolean)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒵᓘᓐᓒᓗᒼᓖᓊᓛᓝᒬᓕᓒᓎᓗᓝ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒵᓘᓐᓒᓗᒪᓀᒪ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒲᓗᓜᓝᓊᓕᓕᒪᓙᓙᓕᓒᓌᓊᓝᓒᓘᓗ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒾᓙᓐᓛᓊᓍᓎᓈᒮᓡᓎᓌᓞᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒚᒠᓈᒯᓘᓛᓖᒉᒽᓎᓖᓙᓕᓊᓝᓎᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒚᒠᓈᒯᓘᓛᓖᒉᒽᓎᓖᓙᓕᓊᓝᓎᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒝᒝᓈᒭᓊᓜᓑᓋᓘᓊᓛᓍᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒝᒝᓈᒭᓊᓜᓑᓋᓘᓊᓛᓍᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒝᒜᓈᒪᓙᓙᓕᓒᓌᓊᓝᓒᓘᓗᒉᒮᓗᓝᓒᓝᓒᓎᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒝᒜᓈᒪᓙᓙᓕᓒᓌᓊᓝᓒᓘᓗᒉᒮᓗᓝᓒᓝᓒᓎᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒝᒜᓈᒪᓙᓙᓕᓒᓌᓊᓝᓒᓘᓗᒉᒮᓗᓝᓒᓝᓒᓎᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒝᒜᓈᒪᓙᓙᓕᓒᓌᓊᓝᓒᓘᓗᒉᒮᓗᓝᓒᓝᓒᓎᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒞᒠᒠᓈᒪᓙᓙᓕᓒᓌᓊᓝᓒᓘᓗᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒞᒠᒠᓈᒪᓙᓙᓕᓒᓌᓊᓝᓒᓘᓗᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒞᒠᒠᓈᒪᓙᓙᓕᓒᓌᓊᓝᓒᓘᓗᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒞᒠᒠᓈᒪᓙᓙᓕᓒᓌᓊᓝᓒᓘᓗᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒠᒡᒙᓈᒪᓛᓌᓑᓒᓟᓎᒉᒻᓞᓗᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒠᒡᒙᓈᒪᓛᓌᓑᓒᓟᓎᒉᒻᓞᓗᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒠᒡᒙᓈᒪᓛᓌᓑᓒᓟᓎᒉᒻᓞᓗᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒠᒡᒙᓈᒪᓛᓌᓑᓒᓟᓎᒉᒻᓞᓗᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒛᒚᓈᒫᓊᓜᓎᒉᒯᓒᓎᓕᓍᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒛᒚᓈᒫᓊᓜᓎᒉᒯᓒᓎᓕᓍᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒛᒚᓈᒫᓊᓜᓎᒉᒯᓒᓎᓕᓍᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒛᒚᓈᒫᓊᓜᓎᒉᒯᓒᓎᓕᓍᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒡᒙᓈᒮᓗᓝᓒᓝᓒᓎᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒡᒙᓈᒮᓗᓝᓒᓝᓒᓎᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒡᒙᓈᒮᓗᓝᓒᓝᓒᓎᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒠᒢᓈᒰᓛᓘᓞᓙᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒠᒢᓈᒰᓛᓘᓞᓙᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒠᒢᓈᒰᓛᓘᓞᓙᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒠᒢᓈᒰᓛᓘᓞᓙᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒢᒝᓈᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒸᓋᓓᓎᓌᓝᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒢᒝᓈᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒸᓋᓓᓎᓌᓝᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒢᒝᓈᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒸᓋᓓᓎᓌᓝᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒢᒝᓈᒸᓋᓓᓎᓌᓝᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒸᓋᓓᓎᓌᓝᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒞᒡᒚᓈᒹᓛᓘᓌᓎᓜᓜᒉᒯᓕᓘᓠᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒞᒡᒚᓈᒹᓛᓘᓌᓎᓜᓜᒉᒯᓕᓘᓠᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒞᒡᒚᓈᒹᓛᓘᓌᓎᓜᓜᒉᒯᓕᓘᓠᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒞᒢᒜᓈᒹᓛᓘᓌᓎᓜᓜᒉᒯᓕᓘᓠᒉᒼᓝᓎᓙᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒞᒢᒜᓈᒹᓛᓘᓌᓎᓜᓜᒉᒯᓕᓘᓠᒉᒼᓝᓎᓙᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒞᒢᒜᓈᒹᓛᓘᓌᓎᓜᓜᒉᒯᓕᓘᓠᒉᒼᓝᓎᓙᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒞᒢᒜᓈᒹᓛᓘᓌᓎᓜᓜᒉᒯᓕᓘᓠᒉᒼᓝᓎᓙᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒠᒜᒚᓈᒼᓎᓌᓞᓛᓒᓝᓢᒉᒴᓎᓢᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒠᒜᒚᓈᒼᓎᓌᓞᓛᓒᓝᓢᒉᒴᓎᓢᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒠᒜᒚᓈᒼᓎᓌᓞᓛᓒᓝᓢᒉᒴᓎᓢᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒠᒜᒚᓈᒼᓎᓌᓞᓛᓒᓝᓢᒉᒴᓎᓢᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒡᒙᓈᒾᓜᓎᓛᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒡᒙᓈᒾᓜᓎᓛᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒟᒡᒙᓈᒾᓜᓎᓛᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒜᒢᒟᓈᓀᓒᓣᓊᓛᓍᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒜᒢᒟᓈᓀᓒᓣᓊᓛᓍᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒜᒢᒟᓈᓀᓒᓣᓊᓛᓍᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
    End Sub
    ''' <summary>
    ''' CRM module group. Like the other module groups, it is switched on by a single recognised
    ''' access value and reset to False at the start of each load, subject to the OR rule. The order
    ''' of calls inside the group does not matter, because each key is set on its own.
    ''' </summary>
    Private Sub SetCRMModuleAccess(ByVal AllowedVal As Boolean)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒚᒙᒜᓈᒬᓘᓗᓝᓊᓌᓝᒉᒵᓘᓐᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒚᒙᒜᓈᒬᓘᓗᓝᓊᓌᓝᒉᒵᓘᓐᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒚᒙᒜᓈᒬᓘᓗᓝᓊᓌᓝᒉᒵᓘᓐᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒚᒙᒜᓈᒬᓘᓗᓝᓊᓌᓝᒉᒵᓘᓐᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒙᒙᒟᓈᒹᓎᓛᓜᓘᓗᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒙᒙᒟᓈᒹᓎᓛᓜᓘᓗᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒙᒙᒟᓈᒹᓎᓛᓜᓘᓗᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒙᒙᒟᓈᒹᓎᓛᓜᓘᓗᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒙᒚᒟᓈᒪᓌᓌᓘᓞᓗᓝᒉᒶᓊᓗᓊᓐᓎᓛᒉᒯᓞᓗᓌᓝᓒᓘᓗᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒙᒚᒟᓈᒪᓌᓌᓘᓞᓗᓝᒉᒶᓊᓗᓊᓐᓎᓛᒉᒯᓞᓗᓌᓝᓒᓘᓗᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒙᒚᒟᓈᒪᓌᓌᓘᓞᓗᓝᒉᒶᓊᓗᓊᓐᓎᓛᒉᒯᓞᓗᓌᓝᓒᓘᓗᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒙᒚᒟᓈᒪᓌᓌᓘᓞᓗᓝᒉᒶᓊᓗᓊᓐᓎᓛᒉᒯᓞᓗᓌᓝᓒᓘᓗᓜᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒡᒢᒠᓈᒬᓘᓖᓙᓊᓗᓒᓎᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒡᒢᒠᓈᒬᓘᓖᓙᓊᓗᓒᓎᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒡᒢᒠᓈᒬᓘᓖᓙᓊᓗᓒᓎᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒡᒢᒠᓈᒬᓘᓖᓙᓊᓗᓒᓎᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒡᒡᒚᓈᒸᓛᓐᓊᓗᓒᓣᓊᓝᓒᓘᓗᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒡᒡᒚᓈᒸᓛᓐᓊᓗᓒᓣᓊᓝᓒᓘᓗᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒡᒡᒚᓈᒸᓛᓐᓊᓗᓒᓣᓊᓝᓒᓘᓗᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒡᒡᒚᓈᒸᓛᓐᓊᓗᓒᓣᓊᓝᓒᓘᓗᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒡᒡᒟᓈᒮᓖᓙᓕᓘᓢᓎᓎᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒡᒡᒟᓈᒮᓖᓙᓕᓘᓢᓎᓎᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒡᒡᒟᓈᒮᓖᓙᓕᓘᓢᓎᓎᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒡᒡᒟᓈᒮᓖᓙᓕᓘᓢᓎᓎᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒛᒞᓈᒬᓘᓖᓖᓒᓝᓝᓎᓎᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒛᒞᓈᒬᓘᓖᓖᓒᓝᓝᓎᓎᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒛᒞᓈᒬᓘᓖᓖᓒᓝᓝᓎᓎᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒛᒞᓈᒬᓘᓖᓖᓒᓝᓝᓎᓎᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒚᒙᓈᒫᓊᓝᓌᓑᓎᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒚᒙᓈᒫᓊᓝᓌᓑᓎᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒚᒙᓈᒫᓊᓝᓌᓑᓎᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒚᒙᓈᒫᓊᓝᓌᓑᓎᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒟᒢᓈᒸᓛᓍᓎᓛᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒟᒢᓈᒸᓛᓍᓎᓛᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒟᒢᓈᒸᓛᓍᓎᓛᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒟᒢᓈᒸᓛᓍᓎᓛᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒝᒞᓈᒹᓊᓢᓖᓎᓗᓝᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒝᒞᓈᒹᓊᓢᓖᓎᓗᓝᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒝᒞᓈᒹᓊᓢᓖᓎᓗᓝᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒝᒞᓈᒹᓊᓢᓖᓎᓗᓝᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒛᒝᓈᒬᓊᓜᓎᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒛᒝᓈᒬᓊᓜᓎᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒛᒝᓈᒬᓊᓜᓎᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒛᒝᓈᒬᓊᓜᓎᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒛᒜᓈᒲᓜᓜᓞᓎᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒛᒜᓈᒲᓜᓜᓞᓎᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒛᒜᓈᒲᓜᓜᓞᓎᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒛᒜᓈᒲᓜᓜᓞᓎᓜᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒢᒟᓈᒿᓎᓗᓞᓎᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒢᒟᓈᒿᓎᓗᓞᓎᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒢᒟᓈᒿᓎᓗᓞᓎᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒢᒟᓈᒿᓎᓗᓞᓎᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒙᒢᒜᓈᒫᓘᓘᓝᓑᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒙᒢᒜᓈᒫᓘᓘᓝᓑᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒙᒢᒜᓈᒫᓘᓘᓝᓑᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒙᒢᒜᓈᒫᓘᓘᓝᓑᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒢᒡᓈᒯᓕᓘᓘᓛᓙᓕᓊᓗᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒢᒡᓈᒯᓕᓘᓘᓛᓙᓕᓊᓗᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒢᒡᓈᒯᓕᓘᓘᓛᓙᓕᓊᓗᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒢᒡᓈᒯᓕᓘᓘᓛᓙᓕᓊᓗᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒢᒞᓈᒮᓡᓙᓘᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒢᒞᓈᒮᓡᓙᓘᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒢᒞᓈᒮᓡᓙᓘᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒢᒞᓈᒮᓡᓙᓘᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒢᒠᓈᒼᓔᓒᓕᓕᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒢᒠᓈᒼᓔᓒᓕᓕᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒢᒠᓈᒼᓔᓒᓕᓕᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒢᒠᓈᒼᓔᓒᓕᓕᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒛᒢᒠᓈᒽᓊᓜᓔᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒛᒢᒠᓈᒽᓊᓜᓔᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒛᒢᒠᓈᒽᓊᓜᓔᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒛᒢᒠᓈᒽᓊᓜᓔᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒛᒡᒡᓈᒼᓞᓋᓜᓌᓛᓒᓙᓝᓒᓘᓗᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒛᒡᒡᓈᒼᓞᓋᓜᓌᓛᓒᓙᓝᓒᓘᓗᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒛᒡᒡᓈᒼᓞᓋᓜᓌᓛᓒᓙᓝᓒᓘᓗᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒛᒡᒡᓈᒼᓞᓋᓜᓌᓛᓒᓙᓝᓒᓘᓗᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒛᒡᒞᓈᒼᓞᓋᓜᓌᓛᓒᓙᓝᓒᓘᓗᒉᒯᓞᓕᓏᓒᓕᓕᓖᓎᓗᓝᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒛᒡᒞᓈᒼᓞᓋᓜᓌᓛᓒᓙᓝᓒᓘᓗᒉᒯᓞᓕᓏᓒᓕᓕᓖᓎᓗᓝᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒛᒡᒞᓈᒼᓞᓋᓜᓌᓛᓒᓙᓝᓒᓘᓗᒉᒯᓞᓕᓏᓒᓕᓕᓖᓎᓗᓝᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒛᒡᒞᓈᒼᓞᓋᓜᓌᓛᓒᓙᓝᓒᓘᓗᒉᒯᓞᓕᓏᓒᓕᓕᓖᓎᓗᓝᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒢᒚᓈᒹᓞᓋᓕᓒᓌᓊᓝᓒᓘᓗᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒢᒚᓈᒹᓞᓋᓕᓒᓌᓊᓝᓒᓘᓗᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒢᒚᓈᒹᓞᓋᓕᓒᓌᓊᓝᓒᓘᓗᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒢᒚᓈᒹᓞᓋᓕᓒᓌᓊᓝᓒᓘᓗᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒡᒙᓈᒶᓎᓎᓝᓒᓗᓐᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒡᒙᓈᒶᓎᓎᓝᓒᓗᓐᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒡᒙᓈᒶᓎᓎᓝᓒᓗᓐᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒡᒙᓈᒶᓎᓎᓝᓒᓗᓐᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒡᒞᓈᒻᓎᓜᓘᓞᓛᓌᓎᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒡᒞᓈᒻᓎᓜᓘᓞᓛᓌᓎᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒡᒞᓈᒻᓎᓜᓘᓞᓛᓌᓎᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒡᒞᓈᒻᓎᓜᓘᓞᓛᓌᓎᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒛᒙᒠᓈᒱᓘᓞᓜᓒᓗᓐᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒛᒙᒠᓈᒱᓘᓞᓜᓒᓗᓐᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒛᒙᒠᓈᒱᓘᓞᓜᓒᓗᓐᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒛᒙᒠᓈᒱᓘᓞᓜᓒᓗᓐᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒛᒙᒟᓈᒱᓘᓞᓜᓒᓗᓐᒉᒽᓛᓊᓗᓜᓏᓎᓛᒉᒭᓎᓝᓊᓒᓕᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒛᒙᒟᓈᒱᓘᓞᓜᓒᓗᓐᒉᒽᓛᓊᓗᓜᓏᓎᓛᒉᒭᓎᓝᓊᓒᓕᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒛᒙᒟᓈᒱᓘᓞᓜᓒᓗᓐᒉᒽᓛᓊᓗᓜᓏᓎᓛᒉᒭᓎᓝᓊᓒᓕᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒛᒙᒟᓈᒱᓘᓞᓜᓒᓗᓐᒉᒽᓛᓊᓗᓜᓏᓎᓛᒉᒭᓎᓝᓊᓒᓕᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒛᒙᒜᓈᒱᓘᓞᓜᓒᓗᓐᒉᒻᓎᓜᓎᓛᓟᓊᓝᓒᓘᓗᓜᒉᒭᓎᓝᓊᓒᓕᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒛᒙᒜᓈᒱᓘᓞᓜᓒᓗᓐᒉᒻᓎᓜᓎᓛᓟᓊᓝᓒᓘᓗᓜᒉᒭᓎᓝᓊᓒᓕᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒛᒙᒜᓈᒱᓘᓞᓜᓒᓗᓐᒉᒻᓎᓜᓎᓛᓟᓊᓝᓒᓘᓗᓜᒉᒭᓎᓝᓊᓒᓕᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒛᒙᒜᓈᒱᓘᓞᓜᓒᓗᓐᒉᒻᓎᓜᓎᓛᓟᓊᓝᓒᓘᓗᓜᒉᒭᓎᓝᓊᓒᓕᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒛᒟᓈᒹᓛᓘᓍᓞᓌᓝᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒛᒟᓈᒹᓛᓘᓍᓞᓌᓝᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒛᒟᓈᒹᓛᓘᓍᓞᓌᓝᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒛᒟᓈᒹᓛᓘᓍᓞᓌᓝᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒠᒛᓈᒹᓛᓘᓍᓞᓌᓝᒉᒲᓗᓟᓎᓗᓝᓘᓛᓢᒉᒵᓎᓍᓐᓎᓛᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒠᒛᓈᒹᓛᓘᓍᓞᓌᓝᒉᒲᓗᓟᓎᓗᓝᓘᓛᓢᒉᒵᓎᓍᓐᓎᓛᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒠᒛᓈᒹᓛᓘᓍᓞᓌᓝᒉᒲᓗᓟᓎᓗᓝᓘᓛᓢᒉᒵᓎᓍᓐᓎᓛᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒠᒛᓈᒹᓛᓘᓍᓞᓌᓝᒉᒲᓗᓟᓎᓗᓝᓘᓛᓢᒉᒵᓎᓍᓐᓎᓛᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒙᒢᒟᓈᒬᓊᓕᓕᒉᒵᓒᓜᓝᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒙᒢᒟᓈᒬᓊᓕᓕᒉᒵᓒᓜᓝᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒙᒢᒟᓈᒬᓊᓕᓕᒉᒵᓒᓜᓝᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒙᒢᒟᓈᒬᓊᓕᓕᒉᒵᓒᓜᓝᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒙᒢᒝᓈᒬᓊᓕᓕᒉᒼᓌᓛᓒᓙᓝᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒙᒢᒝᓈᒬᓊᓕᓕᒉᒼᓌᓛᓒᓙᓝᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒙᒢᒝᓈᒬᓊᓕᓕᒉᒼᓌᓛᓒᓙᓝᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒙᒢᒝᓈᒬᓊᓕᓕᒉᒼᓌᓛᓒᓙᓝᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒛᒞᒞᓈᒸᓙᓙᓘᓛᓝᓞᓗᓒᓝᓒᓎᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒛᒞᒞᓈᒸᓙᓙᓘᓛᓝᓞᓗᓒᓝᓒᓎᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒛᒞᒞᓈᒸᓙᓙᓘᓛᓝᓞᓗᓒᓝᓒᓎᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒛᒞᒞᓈᒸᓙᓙᓘᓛᓝᓞᓗᓒᓝᓒᓎᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒜᒟᒙᓈᒼᓊᓕᓎᓜᒉᒽᓊᓛᓐᓎᓝᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒜᒟᒙᓈᒼᓊᓕᓎᓜᒉᒽᓊᓛᓐᓎᓝᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒜᒟᒙᓈᒼᓊᓕᓎᓜᒉᒽᓊᓛᓐᓎᓝᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒜᒟᒙᓈᒼᓊᓕᓎᓜᒉᒽᓊᓛᓐᓎᓝᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒜᒞᒡᓈᒻᓎᓏᓎᓛᓛᓊᓕᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒜᒞᒡᓈᒻᓎᓏᓎᓛᓛᓊᓕᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒜᒞᒡᓈᒻᓎᓏᓎᓛᓛᓊᓕᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒜᒞᒡᓈᒻᓎᓏᓎᓛᓛᓊᓕᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒟᒞᓈᒬᓊᓖᓙᓊᓒᓐᓗᒉᒭᓘᓌᓞᓖᓎᓗᓝᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒟᒞᓈᒬᓊᓖᓙᓊᓒᓐᓗᒉᒭᓘᓌᓞᓖᓎᓗᓝᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒟᒞᓈᒬᓊᓖᓙᓊᓒᓐᓗᒉᒭᓘᓌᓞᓖᓎᓗᓝᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒟᒞᓈᒬᓊᓖᓙᓊᓒᓐᓗᒉᒭᓘᓌᓞᓖᓎᓗᓝᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒚᒚᒙᓈᒬᓊᓖᓙᓊᓒᓐᓗᒉᒲᓖᓙᓘᓛᓝᒉᒻᓞᓗᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒚᒚᒙᓈᒬᓊᓖᓙᓊᓒᓐᓗᒉᒲᓖᓙᓘᓛᓝᒉᒻᓞᓗᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒚᒚᒙᓈᒬᓊᓖᓙᓊᓒᓐᓗᒉᒲᓖᓙᓘᓛᓝᒉᒻᓞᓗᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒚᒚᒙᓈᒬᓊᓖᓙᓊᓒᓐᓗᒉᒲᓖᓙᓘᓛᓝᒉᒻᓞᓗᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒚᒚᒠᓈᒬᓊᓖᓙᓊᓒᓐᓗᒉᒵᓒᓜᓝᒉᒭᓎᓝᓊᓒᓕᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒚᒚᒠᓈᒬᓊᓖᓙᓊᓒᓐᓗᒉᒵᓒᓜᓝᒉᒭᓎᓝᓊᓒᓕᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒚᒚᒠᓈᒬᓊᓖᓙᓊᓒᓐᓗᒉᒵᓒᓜᓝᒉᒭᓎᓝᓊᓒᓕᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒚᒚᒠᓈᒬᓊᓖᓙᓊᓒᓐᓗᒉᒵᓒᓜᓝᒉᒭᓎᓝᓊᓒᓕᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒞᒢᓈᒬᓊᓖᓙᓊᓒᓐᓗᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒞᒢᓈᒬᓊᓖᓙᓊᓒᓐᓗᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒞᒢᓈᒬᓊᓖᓙᓊᓒᓐᓗᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒢᒞᒢᓈᒬᓊᓖᓙᓊᓒᓐᓗᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒚᒚᒝᓈᒬᓊᓖᓙᓊᓒᓐᓗᒉᒼᓎᓐᓖᓎᓗᓝᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒚᒚᒝᓈᒬᓊᓖᓙᓊᓒᓐᓗᒉᒼᓎᓐᓖᓎᓗᓝᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒚᒚᒝᓈᒬᓊᓖᓙᓊᓒᓐᓗᒉᒼᓎᓐᓖᓎᓗᓝᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒚᒚᒝᓈᒬᓊᓖᓙᓊᓒᓐᓗᒉᒼᓎᓐᓖᓎᓗᓝᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
    End Sub
    ''' <summary>
    ''' Fundraising module group, enabled by its own access value in LoadLicenses. No other group
    ''' shown registers these keys, so access to them comes only from that access value.
    ''' </summary>
    Private Sub SetFundraisingModuleAccess(ByVal AllowedVal As Boolean)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒠᒟᓈᒹᓕᓎᓍᓐᓎᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒠᒟᓈᒹᓕᓎᓍᓐᓎᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒠᒟᓈᒹᓕᓎᓍᓐᓎᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒠᒟᓈᒹᓕᓎᓍᓐᓎᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒟᒢᓈᒯᓞᓗᓍᓛᓊᓒᓜᓒᓗᓐᒉᒬᓊᓖᓙᓊᓒᓐᓗᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒟᒢᓈᒯᓞᓗᓍᓛᓊᓒᓜᓒᓗᓐᒉᒬᓊᓖᓙᓊᓒᓐᓗᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒟᒢᓈᒯᓞᓗᓍᓛᓊᓒᓜᓒᓗᓐᒉᒬᓊᓖᓙᓊᓒᓐᓗᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒟᒢᓈᒯᓞᓗᓍᓛᓊᓒᓜᓒᓗᓐᒉᒬᓊᓖᓙᓊᓒᓐᓗᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒡᒞᓈᒰᓛᓊᓗᓝᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒡᒞᓈᒰᓛᓊᓗᓝᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒡᒞᓈᒰᓛᓊᓗᓝᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒡᒞᓈᒰᓛᓊᓗᓝᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒢᒜᓈᒭᓘᓗᓘᓛᒉᒪᓍᓟᓒᓜᓎᓍᒉᒯᓞᓗᓍᒉᒪᓕᓕᓘᓌᓊᓝᓒᓘᓗᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒢᒜᓈᒭᓘᓗᓘᓛᒉᒪᓍᓟᓒᓜᓎᓍᒉᒯᓞᓗᓍᒉᒪᓕᓕᓘᓌᓊᓝᓒᓘᓗᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒢᒜᓈᒭᓘᓗᓘᓛᒉᒪᓍᓟᓒᓜᓎᓍᒉᒯᓞᓗᓍᒉᒪᓕᓕᓘᓌᓊᓝᓒᓘᓗᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒢᒜᓈᒭᓘᓗᓘᓛᒉᒪᓍᓟᓒᓜᓎᓍᒉᒯᓞᓗᓍᒉᒪᓕᓕᓘᓌᓊᓝᓒᓘᓗᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒡᒝᓈᒭᓘᓗᓘᓛᒉᒪᓍᓟᓒᓜᓎᓍᒉᒯᓞᓗᓍᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒡᒝᓈᒭᓘᓗᓘᓛᒉᒪᓍᓟᓒᓜᓎᓍᒉᒯᓞᓗᓍᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒡᒝᓈᒭᓘᓗᓘᓛᒉᒪᓍᓟᓒᓜᓎᓍᒉᒯᓞᓗᓍᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒡᒝᓈᒭᓘᓗᓘᓛᒉᒪᓍᓟᓒᓜᓎᓍᒉᒯᓞᓗᓍᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒠᒞᓈᒰᓒᓏᓝᓜᒉᒲᓗᒉᒴᓒᓗᓍᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒠᒞᓈᒰᓒᓏᓝᓜᒉᒲᓗᒉᒴᓒᓗᓍᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒠᒞᓈᒰᓒᓏᓝᓜᒉᒲᓗᒉᒴᓒᓗᓍᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒠᒞᓈᒰᓒᓏᓝᓜᒉᒲᓗᒉᒴᓒᓗᓍᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
    End Sub
    ''' <summary>
    ''' Education module group, registered with the same OR rule. LoadLicenses resets it together
    ''' with the others before the rows are read.
    ''' </summary>
    Private Sub SetEducationModuleAccess(ByVal AllowedVal As Boolean)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒞᒚᒛᓈᒬᓘᓞᓛᓜᓎᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒞᒚᒛᓈᒬᓘᓞᓛᓜᓎᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒞᒚᒛᓈᒬᓘᓞᓛᓜᓎᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒞᒚᒛᓈᒬᓘᓞᓛᓜᓎᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒞᒛᒠᓈᒬᓕᓊᓜᓜᓎᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒞᒛᒠᓈᒬᓕᓊᓜᓜᓎᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒞᒛᒠᓈᒬᓕᓊᓜᓜᓎᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒞᒛᒠᓈᒬᓕᓊᓜᓜᓎᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒞᒜᒢᓈᒬᓞᓛᓛᓒᓌᓞᓕᓞᓖᒉᒭᓎᓏᓒᓗᓒᓝᓒᓘᓗᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒞᒜᒢᓈᒬᓞᓛᓛᓒᓌᓞᓕᓞᓖᒉᒭᓎᓏᓒᓗᓒᓝᓒᓘᓗᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒞᒜᒢᓈᒬᓞᓛᓛᓒᓌᓞᓕᓞᓖᒉᒭᓎᓏᓒᓗᓒᓝᓒᓘᓗᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒞᒜᒢᓈᒬᓞᓛᓛᓒᓌᓞᓕᓞᓖᒉᒭᓎᓏᓒᓗᓒᓝᓒᓘᓗᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒞᒚᒞᓈᒮᓡᓊᓖᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒞᒚᒞᓈᒮᓡᓊᓖᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒞᒚᒞᓈᒮᓡᓊᓖᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒞᒚᒞᓈᒮᓡᓊᓖᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
    End Sub
    ''' <summary>
    ''' Commissions module group. Its keys become True only when a row's access text matches the
    ''' commissions case in LoadLicenses.
    ''' </summary>
    Private Sub SetCommissionsModuleAccess(ByVal AllowedVal As Boolean)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒜᒚᓈᒬᓘᓖᓖᓒᓜᓜᓒᓘᓗᒉᒹᓕᓊᓗᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒜᒚᓈᒬᓘᓖᓖᓒᓜᓜᓒᓘᓗᒉᒹᓕᓊᓗᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒜᒚᓈᒬᓘᓖᓖᓒᓜᓜᓒᓘᓗᒉᒹᓕᓊᓗᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒜᒚᓈᒬᓘᓖᓖᓒᓜᓜᓒᓘᓗᒉᒹᓕᓊᓗᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒚᒝᒙᓈᒬᓘᓖᓖᓒᓜᓜᓒᓘᓗᒉᒹᓊᓢᓖᓎᓗᓝᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒚᒝᒙᓈᒬᓘᓖᓖᓒᓜᓜᓒᓘᓗᒉᒹᓊᓢᓖᓎᓗᓝᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒚᒝᒙᓈᒬᓘᓖᓖᓒᓜᓜᓒᓘᓗᒉᒹᓊᓢᓖᓎᓗᓝᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒚᒝᒙᓈᒬᓘᓖᓖᓒᓜᓜᓒᓘᓗᒉᒹᓊᓢᓖᓎᓗᓝᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒜᒙᓈᒬᓘᓖᓖᓒᓜᓜᓒᓘᓗᒉᒼᓘᓞᓛᓌᓎᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒜᒙᓈᒬᓘᓖᓖᓒᓜᓜᓒᓘᓗᒉᒼᓘᓞᓛᓌᓎᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒜᒙᓈᒬᓘᓖᓖᓒᓜᓜᓒᓘᓗᒉᒼᓘᓞᓛᓌᓎᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒜᒙᓈᒬᓘᓖᓖᓒᓜᓜᓒᓘᓗᒉᒼᓘᓞᓛᓌᓎᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒜᒝᓈᒬᓘᓖᓖᓒᓜᓜᓒᓘᓗᒉᒪᓐᓛᓎᓎᓖᓎᓗᓝᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒜᒝᓈᒬᓘᓖᓖᓒᓜᓜᓒᓘᓗᒉᒪᓐᓛᓎᓎᓖᓎᓗᓝᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒜᒝᓈᒬᓘᓖᓖᓒᓜᓜᓒᓘᓗᒉᒪᓐᓛᓎᓎᓖᓎᓗᓝᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒜᒝᓈᒬᓘᓖᓖᓒᓜᓜᓒᓘᓗᒉᒪᓐᓛᓎᓎᓖᓎᓗᓝᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
    End Sub
    ''' <summary>
    ''' Advertising module group. Like every group, its keys are upper-cased both here and again
    ''' inside the helper, so the stored form does not depend on the case of the resolved strings.
    ''' </summary>
    Private Sub SetAdvertisingModuleAccess(ByVal AllowedVal As Boolean)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒝᒡᓈᒪᓍᓟᓎᓛᓝᓒᓜᓒᓗᓐᒉᒬᓘᓗᓝᓛᓊᓌᓝᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒝᒡᓈᒪᓍᓟᓎᓛᓝᓒᓜᓒᓗᓐᒉᒬᓘᓗᓝᓛᓊᓌᓝᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒝᒡᓈᒪᓍᓟᓎᓛᓝᓒᓜᓒᓗᓐᒉᒬᓘᓗᓝᓛᓊᓌᓝᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒝᒡᓈᒪᓍᓟᓎᓛᓝᓒᓜᓒᓗᓐᒉᒬᓘᓗᓝᓛᓊᓌᓝᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒟᒜᓈᒪᓍᓟᓎᓛᓝᓒᓜᓒᓗᓐᒉᒲᓗᓜᓎᓛᓝᓒᓘᓗᒉᒸᓛᓍᓎᓛᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒟᒜᓈᒪᓍᓟᓎᓛᓝᓒᓜᓒᓗᓐᒉᒲᓗᓜᓎᓛᓝᓒᓘᓗᒉᒸᓛᓍᓎᓛᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒟᒜᓈᒪᓍᓟᓎᓛᓝᓒᓜᓒᓗᓐᒉᒲᓗᓜᓎᓛᓝᓒᓘᓗᒉᒸᓛᓍᓎᓛᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒟᒜᓈᒪᓍᓟᓎᓛᓝᓒᓜᓒᓗᓐᒉᒲᓗᓜᓎᓛᓝᓒᓘᓗᒉᒸᓛᓍᓎᓛᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒞᒟᓈᒪᓍᓟᓎᓛᓝᓒᓜᓒᓗᓐᒉᒸᓙᓝᓒᓘᓗᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒞᒟᓈᒪᓍᓟᓎᓛᓝᓒᓜᓒᓗᓐᒉᒸᓙᓝᓒᓘᓗᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒞᒟᓈᒪᓍᓟᓎᓛᓝᓒᓜᓒᓗᓐᒉᒸᓙᓝᓒᓘᓗᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒞᒟᓈᒪᓍᓟᓎᓛᓝᓒᓜᓒᓗᓐᒉᒸᓙᓝᓒᓘᓗᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒝᒢᓈᒪᓍᓟᓎᓛᓝᓒᓜᓒᓗᓐᒉᒻᓊᓝᓎᒉᒬᓊᓛᓍᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒝᒢᓈᒪᓍᓟᓎᓛᓝᓒᓜᓒᓗᓐᒉᒻᓊᓝᓎᒉᒬᓊᓛᓍᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒝᒢᓈᒪᓍᓟᓎᓛᓝᓒᓜᓒᓗᓐᒉᒻᓊᓝᓎᒉᒬᓊᓛᓍᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒝᒢᓈᒪᓍᓟᓎᓛᓝᓒᓜᓒᓗᓐᒉᒻᓊᓝᓎᒉᒬᓊᓛᓍᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒞᒝᓈᒪᓍᓟᓎᓛᓝᓒᓜᓒᓗᓐᒉᒾᓗᓒᓝᒉᒭᓎᓏᓒᓗᓒᓝᓒᓘᓗᓜᓈᒻᓎᓊᓍ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒞᒝᓈᒪᓍᓟᓎᓛᓝᓒᓜᓒᓗᓐᒉᒾᓗᓒᓝᒉᒭᓎᓏᓒᓗᓒᓝᓒᓘᓗᓜᓈᒾᓙᓍᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒞᒝᓈᒪᓍᓟᓎᓛᓝᓒᓜᓒᓗᓐᒉᒾᓗᓒᓝᒉᒭᓎᓏᓒᓗᓒᓝᓒᓘᓗᓜᓈᒬᓛᓎᓊᓝᓎ").ToUpper(), AllowedVal)
        AddRemovePermittedComponent(_userPermittedComponents, StringResolver.Resolve("ᒚᒝᒞᒝᓈᒪᓍᓟᓎᓛᓝᓒᓜᓒᓗᓐᒉᒾᓗᓒᓝᒉᒭᓎᓏᓒᓗᓒᓝᓒᓘᓗᓜᓈᒭᓎᓕᓎᓝᓎ").ToUpper(), AllowedVal)
    End Sub
    ''' <summary>
    ''' Every access group goes through this method. A new key is stored with the given flag; an
    ''' existing key gets its stored flag OR the new one, so True sticks. Examples: False then True
    ''' gives True, True then False stays True, and False then False stays False. The dictionary is
    ''' passed ByRef, but only its contents change; the object itself is never replaced.
    ''' </summary>
    Private Sub AddRemovePermittedComponent(ByRef components As Dictionary(Of String, Boolean), ByVal componentName As String, ByVal allowedVal As Boolean)
        componentName = componentName.ToUpper()

        ' Add component to collection if it isn't there, 
        ' Combine with previous value for key, if present

        If components.ContainsKey(componentName) Then
            components(componentName) = components(componentName) Or allowedVal
        Else
            components.Add(componentName, allowedVal)
        End If
    End Sub


#End Region

#Region " Properties "

    ''' <summary>
    ''' Comes from the last ClientAccess row loaded. ResetLicense sets it to -1, and a fresh
    ''' instance reports 0.
    ''' </summary>
    Public ReadOnly Property ID() As Long
        Get
            Return Me.mnID
        End Get
    End Property
    ''' <summary>
    ''' Defines the license number
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property LicenseNumber() As String
        Get
            Return msLicenseNumber
        End Get
    End Property


    ''' <summary>
    ''' Defines the license type
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Type() As LicenseType
        Get
            Return meType
        End Get
    End Property

    ''' <summary>
    ''' Defines the license mode
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Mode() As LicenseMode
        Get
            Return meMode
        End Get
    End Property

    ''' <summary>
    ''' Defines the license package type
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property PackageType() As LicensePackageType
        Get
            ' msPackageType is trimmed and lower-cased, then compared with a resolved value.
            ' Because of the IsInternalLicense test, an internal license is never reported as
            ' Production whatever its stored text. The property throws if msPackageType was never
            ' assigned.
            If msPackageType.Trim().ToLower() = StringResolver.Resolve("ᓙᓛᓘᓍᓞᓌᓝᓒᓘᓗ") AndAlso Not IsInternalLicense _
            Then
                Return LicensePackageType.Production
            End If
            Return LicensePackageType.NonProduction
        End Get
    End Property

    Public ReadOnly Property DateGranted() As DateTime
        Get
            Return mdtDateGranted
        End Get
    End Property

    Public ReadOnly Property DateExpires() As DateTime
        Get
            Return mdtDateExpires
        End Get
    End Property

    Public ReadOnly Property CustomerKey() As String
        Get
            Return msCustomerKey
        End Get
    End Property

    Public ReadOnly Property CustomerName() As String
        Get
            Return msCustomerName
        End Get
    End Property

    Public Property CustomerSID() As String
        Get
            Return msCustomerSID
        End Get
        Set(ByVal Value As String)
            msCustomerSID = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns True regardless of any loaded field. The expiry, grant and match checks live in
    ''' IsCurrentEntityLicensedFromServer and are not consulted here.
    ''' </summary>
    Public ReadOnly Property IsLicenseValid() As Boolean
        Get
            Return True
        End Get
    End Property
    ''' <summary>
    ''' Indicates whether the license was verified with the internal keys.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsInternalLicense() As Boolean
        Get
            ' Changed only by ReadLicenseXml, which runs during ParseLicenseKey, so parsing any
            ' key can flip this value.
            Return mbIsInternalLicense
        End Get
    End Property
    ''' <summary>
    ''' gets the User Identifier attached to the currently initialized license 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property UserID() As Long
        Get
            ' Reads the Shared mnUserID, so every instance reports the user of the most recent
            ' LoadLicenses call.
            Return mnUserID
        End Get
    End Property

#End Region ' Properties


#End Region ' Instance Methods

#Region " Public Shared Methods "

#Region " Utility Methods "

    ''' <summary>
    ''' Convert the date of a license key to a date without time.
    ''' </summary>
    ''' <param name="sDate"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ParseLicenseKeyDate(ByVal sDate As String) As DateTime
        ' IsDate is checked first, so text that is not a date returns 1 January 1900 rather than
        ' throwing. Otherwise the value is rewritten by forBuildTime, parsed again with CDate, and
        ' rebuilt from year, month and day, so the time is always midnight. Example: a value
        ' parsing to 5 March 2020 14:30:00 returns 5 March 2020 00:00:00.
        If IsDate(sDate) Then
            Dim nDay, nMonth, nYear As Integer

            'Set all of the values from the string
            Dim dtVal As DateTime = CDate(forBuildTime(sDate))
            nMonth = Month(dtVal)
            nDay = Day(dtVal)
            nYear = Year(dtVal)

            Return DateSerial(nYear, nMonth, nDay)
        End If

        Return DateSerial(1900, 1, 1)
    End Function


    ''' <summary>
    ''' Rewrites a date string with its fields in the order year, month, day, using resolved format
    ''' strings and separators, so later parsing does not depend on the layout of the original text.
    ''' Time fields are appended only when hour, minute or second is non-zero, so a midnight value
    ''' produces the date part alone. Text that IsDate rejects is returned unchanged.
    ''' </summary>
    Private Shared Function forBuildTime(ByVal sdate As String) As String
        If IsDate(sdate) Then
            Dim dtval As DateTime = CDate(sdate)
            Dim sRet As String
            If dtval.Hour <> 0 OrElse dtval.Minute <> 0 OrElse dtval.Second <> 0 Then
                sRet = dtval.Year.ToString(StringResolver.Resolve("ᒙᒙᒙᒙ")) & StringResolver.Resolve("ᒖ") & dtval.Month.ToString(StringResolver.Resolve("ᒙᒙ")) & StringResolver.Resolve("ᒖ") & dtval.Day.ToString(StringResolver.Resolve("ᒙᒙ")) & StringResolver.Resolve("ᒽ") & dtval.Hour.ToString(StringResolver.Resolve("ᒙᒙ")) & StringResolver.Resolve("ᒣ") & dtval.Minute.ToString(StringResolver.Resolve("ᒙᒙ")) & StringResolver.Resolve("ᒣ") & dtval.Second.ToString(StringResolver.Resolve("ᒙᒙ"))
            Else
                sRet = dtval.Year.ToString(StringResolver.Resolve("ᒙᒙᒙᒙ")) & StringResolver.Resolve("ᒖ") & dtval.Month.ToString(StringResolver.Resolve("ᒙᒙ")) & StringResolver.Resolve("ᒖ") & dtval.Day.ToString(StringResolver.Resolve("ᒙᒙ"))
            End If
            Return sRet
        End If
        Return sdate

    End Function
    ''' <summary>
    ''' Decrypts the license string and verifies its signature, first with the standard keys and then with the internal keys.
    ''' </summary>
    ''' <param name="sLicense"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function ReadLicenseXml(ByVal sLicense As String) As String
        ' bIsInternalLicense is never set to True in this method, so the OR on the normal-key path
        ' leaves mbIsInternalLicense exactly as it was.
        Dim bIsInternalLicense As Boolean = False
        Dim sDecryptedLicense As String
        Dim oKeyDoc As New XmlDocument
        Dim abSignature As Byte() = Nothing
        'try to validate with our normal keys
        Try
            ' The first attempt uses the standard symmetric key and IV. Any failure in this block
            ' sends control to the Catch, which retries with the internal keys. That covers
            ' decryption errors, XML that will not load, a missing signature element, and an
            ' unverified signature, which is thrown on purpose below.
            sDecryptedLicense = LicensingManagerConstants.DecryptSymmetric(sLicense, LicensingManagerConstants.GetSYM_KEY(), LicensingManagerConstants.GetIV())
            ' extract the signature from the decrypted license
            abSignature = GetSignatureFromString(sDecryptedLicense, oKeyDoc)
            ' The data checked is the document's OuterXml after GetSignatureFromString has emptied
            ' the signature element, so the signature is checked against the license with that
            ' element blank. The text is turned into bytes with Encoding.Default, the system code
            ' page on .NET Framework, so the exact bytes verified depend on that setting.
            If VerifySignedHash(LicensingManagerConstants.GetPUBLIC_KEY(), _
                                    System.Text.Encoding.Default.GetBytes(oKeyDoc.OuterXml), _
                                    abSignature) Then
                mbIsInternalLicense = mbIsInternalLicense Or bIsInternalLicense
                Return sDecryptedLicense
            End If
            ' Throwing here sends a license that decrypted but did not verify into the
            ' internal-key attempt in the Catch.
            Throw New Exception(StringResolver.Resolve("ᒬᓘᓞᓕᓍᒉᓗᓘᓝᒉᓟᓊᓕᓒᓍᓊᓝᓎᒉᓔᓎᓢᒉᓠᓒᓝᓑᒉᓎᓡᓝᓎᓛᓗᓊᓕᒉᓙᓞᓋᓕᓒᓌᒉᓔᓎᓢᒗ"))
        Catch ex As Exception
            ' The second attempt uses the internal key and IV. Exceptions raised inside this Catch
            ' are not handled, so text that decrypts with neither key set reaches the caller.
            ' ParseLicenseKey catches and publishes such errors.
            sDecryptedLicense = LicensingManagerConstants.DecryptSymmetric(sLicense, LicensingManagerConstants.GetINTERNAL_SYM_KEY(), LicensingManagerConstants.GetINTERNAL_IV())
            ' extract the signature from the decrypted license
            abSignature = GetSignatureFromString(sDecryptedLicense, oKeyDoc)
            If VerifySignedHash(LicensingManagerConstants.GetINTNERAL_PUBLIC_KEY(), _
                                    System.Text.Encoding.Default.GetBytes(oKeyDoc.OuterXml), _
                                    abSignature) Then
                ' Only this path marks the license internal. From then on PackageType reports
                ' NonProduction for this instance.
                mbIsInternalLicense = True
                Return sDecryptedLicense
            End If
            ' The license decrypted with the internal keys but failed verification, so Nothing is
            ' returned instead of raising an exception. Callers that pass the result on to LoadXml
            ' will fail there.
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Extracts the signature from an XML-based string
    ''' </summary>
    ''' <param name="sLicense">The entire XML document, including the signature XML</param>
    ''' <param name="oKeyDoc">When this function returns, contains the XmlDocument object created by loading the license string.</param>
    ''' <returns>Returns a byte array containing the signature.  A return value of Nothing means the signature could not be extracted.</returns>
    ''' <remarks>
    ''' This function returns the signature. 
    ''' </remarks>
    Private Function GetSignatureFromString(ByVal sLicense As String, ByRef oKeyDoc As XmlDocument) As Byte()
        Dim oSigDoc As New XmlDocument
        ' Clearing XmlResolver stops the document from fetching external resources such as DTDs
        ' while loading.
        oSigDoc.XmlResolver = Nothing
        Dim abRet As Byte() = Nothing
        Dim abSignature As Byte() = Nothing

        Dim oSigXmlElement As XmlNode = Nothing
        ' LoadXml throws on text that is not well-formed XML; ReadLicenseXml treats that as a
        ' failed attempt with the current key.
        oSigDoc.LoadXml(sLicense)

        ' assign the output variable the value of the license
        ' document.  this allows the rest of the function
        ' in the calling function to use this result
        oKeyDoc = oSigDoc
        ' The document's first child is indexed by a resolved element name. XmlNode's default Item
        ' property returns the first child element with that name, or Nothing, in which case
        ' reading InnerText throws. If an XML declaration came before the root element, it would
        ' be the first child and the lookup would find nothing.
        If oSigDoc.HasChildNodes Then
            oSigXmlElement = oSigDoc.FirstChild(StringResolver.Resolve("ᒵᓒᓌᓎᓗᓜᓎᒼᓝᓛᓒᓗᓐ"))
            ' The signature text is converted with GetByteArrayFromStringList and then cleared.
            ' Since oKeyDoc refers to this same document object, the caller's OuterXml is
            ' serialised with the element empty. This in-place edit is what the verification step
            ' relies on.
            abSignature = LicensingManagerConstants.GetByteArrayFromStringList(oSigXmlElement.InnerText)
            oSigXmlElement.InnerText = String.Empty
        End If
        ' Returns Nothing only when the loaded document has no child nodes; otherwise the bytes
        ' converted from the signature element.
        Return abSignature
    End Function
    ''' <summary>
    ''' The VerifySignedHash function verifies the signature on a SHA1 hashed message.
    ''' </summary>
    ''' <param name="PublicKey">Contains public key used for verifying the signature</param>
    ''' <param name="DataToVerify">Contains message being verified</param>
    ''' <param name="Signature">Contains signature to be verified</param>
    ''' <returns>True if the signature is verified, False otherwise.</returns>
    ''' <remarks></remarks>
    Public Function VerifySignedHash(ByVal PublicKey As String, ByVal DataToVerify As Byte(), ByVal Signature As Byte()) As Boolean
        ' Only CryptographicException is turned into False, for example from a malformed key XML
        ' string. Other exceptions, such as ArgumentNullException from a Nothing signature, go to
        ' the caller. The hash is SHA-1, so only a signature made with SHA-1 and the matching
        ' private key verifies.
        Try
            ' Create a new RSA object (from the crypto library)
            Dim RSAalg As New RSACryptoServiceProvider()

            ' Import the public key
            RSAalg.FromXmlString(PublicKey)

            ' Verify the signature with the hash
            Return RSAalg.VerifyData(DataToVerify, New SHA1CryptoServiceProvider(), Signature)
        Catch e As CryptographicException
            ' Be sure to catch any possible exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' DecryptSymmetric function decrypts the encryptedData parameter and returns the result.
    ''' This is a symmetric algorithm because the same key is used for both encryption and decryption.
    ''' </summary>
    ''' <param name="encryptedData">The byte array to be decrypted</param>
    ''' <param name="key">The symmetric key to use for the decryption</param>
    ''' <param name="IV">The initialization vector</param>
    ''' <returns>The decrypted form of the input parameter.</returns>
    ''' <remarks></remarks>
    Public Function DecryptSymmetric(ByVal encryptedData As Byte(), ByVal key As Byte(), ByVal IV As Byte()) As Byte()
        ' Create a new Rijndael object
        Dim Rjn As New RijndaelManaged()

        ' Create a Rijndael decryptor
        Dim Decrypt As ICryptoTransform = Rjn.CreateDecryptor(key, IV)

        'wrap the encrypted data in a stream
        Dim EncryptedStream As New MemoryStream(encryptedData)

        'create a CryptoStream to read/decrypt the stream of data
        Dim Reader As New CryptoStream(EncryptedStream, Decrypt, CryptoStreamMode.Read)

        'create an array to hold the decrypted data
        Dim DecryptedData(encryptedData.Length) As Byte
        ' In VB, Dim a(n) declares the upper bound, so the buffer has encryptedData.Length + 1
        ' elements. One Read call copies the decrypted bytes into it, and any positions past the
        ' decrypted output stay zero and are returned too. Example: 32 encrypted bytes give a
        ' 33-byte array whose tail after the plaintext is zero.
        Reader.Read(DecryptedData, 0, encryptedData.Length)
        Return DecryptedData
    End Function

#End Region

#End Region ' Public Shared Members

#Region "Validation Key code "

    ''' <summary>
    ''' This method updates the expiry date in the encrypted validation key and returns the encrypted value
    ''' </summary>
    ''' <param name="sEncryptedValidationKey">The existing validation key</param>
    ''' <param name="sDateExpires">new value of the expiry date</param>
    ''' <returns>The encrypted Validation Key with the updated expiry date</returns>
    ''' <remarks></remarks>
    Friend Function ReEncryptWithExpiry(ByVal sEncryptedValidationKey As String, ByVal sDateExpires As String) As String

        Dim mstrNodeName As String = ""
        Dim oKeyDoc As System.Xml.XmlDocument = New System.Xml.XmlDocument
        oKeyDoc.XmlResolver = Nothing
        Dim sDecryptedKey As String

        ' Decryption uses only the internal key and IV, and no signature is checked on this path.
        ' A key that does not decrypt raises the generic exception from GetValidationKeyXML.
        sDecryptedKey = GetValidationKeyXML(sEncryptedValidationKey)

        oKeyDoc.LoadXml(sDecryptedKey)
        If (oKeyDoc.HasChildNodes) Then
            ' The expiry element must exist under the root; otherwise oNode is Nothing and
            ' assigning InnerText throws. The new value is stored exactly as given, with no date
            ' validation or reformatting.
            Dim oNode As Xml.XmlNode = oKeyDoc.FirstChild(StringResolver.Resolve("ᒭᓊᓝᓎᒮᓡᓙᓒᓛᓎᓜ"))
            oNode.InnerText = sDateExpires
        End If

        ' The whole edited document is encrypted again with the internal keys, so every other
        ' element comes back with its old text, apart from any change XML serialisation makes.
        Return ConvertXmlToEncryptedValidationKey(oKeyDoc.OuterXml)
    End Function


    ''' <summary>
    ''' The license number and SID come from oKey. Expiry and mode default to empty strings, which
    ''' produce empty elements rather than leaving them out.
    ''' </summary>
    Public Function CreateValidationKey(ByVal oKey As LicenseKeyInfo, Optional ByVal DateExpires As String = "", Optional ByVal Mode As String = "") As String
        Return BuildValidationKeyXml(oKey.LicenseNumber, DateExpires, oKey.SID, Mode)
    End Function
    Friend Function BuildValidationKeyXml(Optional ByVal LicenseNumber As String = "", Optional ByVal DateExpires As String = "", Optional ByVal Sid As String = "", Optional ByVal Mode As String = "") As String

        Dim mstrNodeName As String = ""
        Dim oKeyDoc As System.Xml.XmlDocument = New System.Xml.XmlDocument
        ' The text is built by concatenation, with LicenseNumber, DateExpires, Sid and Mode in
        ' that order, each between its own resolved opening and closing text. Values are inserted
        ' as they are, so a value containing markup characters makes LoadXml throw. LoadXml is
        ' also the only check that the assembled text is well-formed before encryption.
        mstrNodeName &= StringResolver.Resolve("ᒥᒿᓊᓕᓒᓍᓊᓝᓒᓘᓗᒴᓎᓢᒧᑶᑳ")
        mstrNodeName = mstrNodeName & StringResolver.Resolve("ᒉᒉᒉᒥᒵᓒᓌᓎᓗᓜᓎᒷᓞᓖᓋᓎᓛᒧ") & LicenseNumber & StringResolver.Resolve("ᒥᒘᒵᓒᓌᓎᓗᓜᓎᒷᓞᓖᓋᓎᓛᒧᑶᑳ")
        mstrNodeName = mstrNodeName & StringResolver.Resolve("ᒉᒉᒉᒥᒭᓊᓝᓎᒮᓡᓙᓒᓛᓎᓜᒧ") & DateExpires & StringResolver.Resolve("ᒥᒘᒭᓊᓝᓎᒮᓡᓙᓒᓛᓎᓜᒧᑶᑳ")
        mstrNodeName = mstrNodeName & StringResolver.Resolve("ᒉᒉᒉᒥᒼᒲᒭᒧ") & Sid & StringResolver.Resolve("ᒥᒘᒼᒲᒭᒧᑶᑳ")
        mstrNodeName = mstrNodeName & StringResolver.Resolve("ᒉᒉᒉᒥᒶᓘᓍᓎᒧ") & Mode & StringResolver.Resolve("ᒥᒘᒶᓘᓍᓎᒧᑶᑳ")
        mstrNodeName &= StringResolver.Resolve("ᒥᒘᒿᓊᓕᓒᓍᓊᓝᓒᓘᓗᒴᓎᓢᒧ")
        oKeyDoc.LoadXml(mstrNodeName)

        ' The result is encrypted with the internal keys but not signed, unlike the license text
        ' that ReadLicenseXml verifies.
        Return ConvertXmlToEncryptedValidationKey(oKeyDoc.OuterXml)
    End Function

    Private Function ConvertXmlToEncryptedValidationKey(ByVal XMLToEncrypt As String) As String

        Dim sEncryptedKey As String
        Dim oKeyDoc As New Xml.XmlDocument
        Dim abSignature As Byte() = Nothing

        Try
            ' Any encryption failure is replaced by a new Exception carrying a resolved message.
            ' The original exception is not attached, so its type and stack trace are lost to the
            ' caller.
            sEncryptedKey = LicensingManagerConstants.EncryptSymmetric(XMLToEncrypt, LicensingManagerConstants.GetINTERNAL_SYM_KEY(), LicensingManagerConstants.GetINTERNAL_IV())

        Catch ex As Exception
            Throw New Exception(StringResolver.Resolve("ᒬᓘᓞᓕᓍᒉᓗᓘᓝᒉᓎᓗᓌᓛᓢᓙᓝᒉᓝᓑᓎᒉᒿᓊᓕᓒᓍᓊᓝᓒᓘᓗᒴᓎᓢᒉᓠᓒᓝᓑᒉᓒᓗᓝᓎᓛᓗᓊᓕᒉᓙᓞᓋᓕᓒᓌᒉᓔᓎᓢᒗ"))
        End Try

        Return sEncryptedKey
    End Function
    Private Function GetValidationKeyXML(ByVal ValidationKeyXML As String) As String
        Dim mstrNodeName As String
        Dim oKeyDoc As New Xml.XmlDocument
        Dim abSignature As Byte() = Nothing

        Try
            ' This is the reverse of ConvertXmlToEncryptedValidationKey: both use the internal key
            ' and IV, so a key made by BuildValidationKeyXml or ReEncryptWithExpiry decrypts here.
            ' Failures are again replaced by a generic Exception.
            mstrNodeName = LicensingManagerConstants.DecryptSymmetric(ValidationKeyXML, LicensingManagerConstants.GetINTERNAL_SYM_KEY(), LicensingManagerConstants.GetINTERNAL_IV())
        Catch ex As Exception
            Throw New Exception(StringResolver.Resolve("ᒬᓘᓞᓕᓍᒉᓗᓘᓝᒉᓟᓊᓕᓒᓍᓊᓝᓎᒉᓝᓑᓎᒉᒿᓊᓕᓒᓍᓊᓝᓒᓘᓗᒴᓎᓢᒉᓠᓒᓝᓑᒉᓒᓗᓝᓎᓛᓗᓊᓕᒉᓙᓞᓋᓕᓒᓌᒉᓔᓎᓢᒗ"))
        End Try
        Return mstrNodeName

    End Function
    Public Function GetValidationKeySID(ByVal EncryptedValidationKey As String) As String
        Dim mstrNodeName As String = ""
        Dim oKeyDoc As Xml.XmlDocument = New Xml.XmlDocument()
        oKeyDoc.XmlResolver = Nothing
        Dim sSID As String = ""
        Dim sDecryptedKey As String
        sDecryptedKey = GetValidationKeyXML(EncryptedValidationKey)

        oKeyDoc.LoadXml(sDecryptedKey)

        ' A decrypted document with no child nodes returns an empty string. If the resolved
        ' element is absent, xNode is Nothing and InnerText throws a NullReferenceException. This
        ' method has no Try around the lookup, unlike the mode and license-number readers.
        If (oKeyDoc.HasChildNodes) Then
            Dim xNode As Xml.XmlNode = oKeyDoc.FirstChild(StringResolver.Resolve("ᒼᒲᒭ"))
            sSID = xNode.InnerText
        End If
        Return sSID
    End Function
    Public Function GetValidationKeyExpiry(ByVal EncryptedValidationKey As String) As String
        Dim mstrNodeName As String = ""
        Dim oKeyDoc As Xml.XmlDocument = New Xml.XmlDocument()
        oKeyDoc.XmlResolver = Nothing
        Dim sExpiry As String = ""
        Dim sDecryptedKey As String
        sDecryptedKey = GetValidationKeyXML(EncryptedValidationKey)

        oKeyDoc.LoadXml(sDecryptedKey)

        If (oKeyDoc.HasChildNodes) Then
            ' Follows the same pattern as GetValidationKeySID: an empty string for a childless
            ' document, an exception for a missing element, and the element text returned raw
            ' rather than parsed as a date.
            Dim xNode As Xml.XmlNode = oKeyDoc.FirstChild(StringResolver.Resolve("ᒭᓊᓝᓎᒮᓡᓙᓒᓛᓎᓜ"))
            sExpiry = xNode.InnerText
        End If
        Return sExpiry

    End Function
    Public Function GetValidationKeyMode(ByVal EncryptedValidationKey As String) As String
        Dim mstrNodeName As String = ""
        Dim oKeyDoc As New Xml.XmlDocument()
        oKeyDoc.XmlResolver = Nothing
        Dim sMode As String = ""
        Dim sDecryptedKey As String
        Dim oNode As System.Xml.XmlNode
        sDecryptedKey = GetValidationKeyXML(EncryptedValidationKey)

        oKeyDoc.LoadXml(sDecryptedKey)
        ' The Try covers only the element lookup. A missing element therefore gives an empty
        ' string, while decryption and LoadXml failures above it still reach the caller.
        Try
            If (oKeyDoc.HasChildNodes) Then
                oNode = oKeyDoc.FirstChild(StringResolver.Resolve("ᒶᓘᓍᓎ"))
                sMode = oNode.InnerText

            End If
            Return sMode
        Catch ex As Exception
            Return ""
        End Try

    End Function
    Public Function GetValidationKeyLicenseNumber(ByVal EncryptedValidationKey As String) As String
        Dim mstrNodeName As String = ""
        Dim oKeyDoc As New Xml.XmlDocument()
        oKeyDoc.XmlResolver = Nothing
        Dim sNumber As String = ""
        Dim sDecryptedKey As String
        Dim oNode As System.Xml.XmlNode
        sDecryptedKey = GetValidationKeyXML(EncryptedValidationKey)
        oKeyDoc.LoadXml(sDecryptedKey)
        ' Same split as GetValidationKeyMode: lookup failures give an empty string, while
        ' decryption or parse failures propagate.
        Try
            If (oKeyDoc.HasChildNodes) Then
                oNode = oKeyDoc.FirstChild(StringResolver.Resolve("ᒵᓒᓌᓎᓗᓜᓎᒷᓞᓖᓋᓎᓛ"))
                sNumber = oNode.InnerText

            End If
            Return sNumber
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Builds the XML representation of the license key information.
    ''' </summary>
    ''' <param name="oKey">Contains license information</param>
    ''' <returns>The license key XML.</returns>
    ''' <remarks></remarks>
    Friend Function BuildLicenseXml(ByVal oKey As LicenseKeyInfo) As String
        Dim mstrNodeName As String = ""
        Dim oKeyDoc As System.Xml.XmlDocument = New System.Xml.XmlDocument
        Dim sKeyDoc As String = ""
        ' Builds the license document as text, from oKey's fields in a fixed element order, and
        ' then round-trips it through LoadXml so that malformed input throws here. Enum fields are
        ' written with ToString, which gives their names, so LoadKeyInfo can read them back with
        ' Enum.Parse. Dates are written as the strings oKey holds.
        mstrNodeName &= StringResolver.Resolve("ᒥᒵᓒᓌᓎᓗᓜᓎᒴᓎᓢᒧᑶᑳ")
        mstrNodeName = mstrNodeName & StringResolver.Resolve("ᒉᒉᒉᒥᒵᓒᓌᓎᓗᓜᓎᒷᓞᓖᓋᓎᓛᒧ") & oKey.LicenseNumber & StringResolver.Resolve("ᒥᒘᒵᓒᓌᓎᓗᓜᓎᒷᓞᓖᓋᓎᓛᒧᑶᑳ")
        mstrNodeName = mstrNodeName & StringResolver.Resolve("ᒉᒉᒉᒥᒵᓒᓌᓎᓗᓜᓎᒹᓊᓌᓔᓊᓐᓎᒲᒭᒧ") & oKey.LicensePackageID & StringResolver.Resolve("ᒥᒘᒵᓒᓌᓎᓗᓜᓎᒹᓊᓌᓔᓊᓐᓎᒲᒭᒧᑶᑳ")
        mstrNodeName = mstrNodeName & StringResolver.Resolve("ᒉᒉᒉᒥᒵᓒᓌᓎᓗᓜᓎᒹᓊᓌᓔᓊᓐᓎᒽᓢᓙᓎᒧ") & oKey.LicensePackageType & StringResolver.Resolve("ᒥᒘᒵᓒᓌᓎᓗᓜᓎᒹᓊᓌᓔᓊᓐᓎᒽᓢᓙᓎᒧᑶᑳ")
        mstrNodeName = mstrNodeName & StringResolver.Resolve("ᒉᒉᒉᒥᒵᓒᓌᓎᓗᓜᓎᒶᓘᓍᓎᒧ") & oKey.LicenseMode.ToString() & StringResolver.Resolve("ᒥᒘᒵᓒᓌᓎᓗᓜᓎᒶᓘᓍᓎᒧᑶᑳ")
        mstrNodeName = mstrNodeName & StringResolver.Resolve("ᒉᒉᒉᒥᒵᓒᓌᓎᓗᓜᓎᒽᓢᓙᓎᒧ") & oKey.LicenseType.ToString() & StringResolver.Resolve("ᒥᒘᒵᓒᓌᓎᓗᓜᓎᒽᓢᓙᓎᒧᑶᑳ")
        mstrNodeName = mstrNodeName & StringResolver.Resolve("ᒉᒉᒉᒥᒵᓒᓌᓎᓗᓜᓎᒪᓌᓌᓎᓜᓜᒧ") & oKey.LicenseAccess.ToString() & StringResolver.Resolve("ᒥᒘᒵᓒᓌᓎᓗᓜᓎᒪᓌᓌᓎᓜᓜᒧᑶᑳ")
        mstrNodeName = mstrNodeName & StringResolver.Resolve("ᒉᒉᒉᒥᒬᓞᓜᓝᓘᓖᓎᓛᒴᓎᓢᒧ") & oKey.CustomerKey & StringResolver.Resolve("ᒥᒘᒬᓞᓜᓝᓘᓖᓎᓛᒴᓎᓢᒧᑶᑳ")
        ' CustomerName is the only value passed through a Replace of one resolved string with
        ' another before insertion. Every other value goes in as it is, so it must already be
        ' valid element text.
        mstrNodeName = mstrNodeName & StringResolver.Resolve("ᒉᒉᒉᒥᒬᓞᓜᓝᓘᓖᓎᓛᒷᓊᓖᓎᒧ") & oKey.CustomerName.Replace(StringResolver.Resolve("ᒏ"), StringResolver.Resolve("ᒏᓊᓖᓙᒤ")) & StringResolver.Resolve("ᒥᒘᒬᓞᓜᓝᓘᓖᓎᓛᒷᓊᓖᓎᒧᑶᑳ")
        mstrNodeName = mstrNodeName & StringResolver.Resolve("ᒉᒉᒉᒥᒼᓘᓏᓝᓠᓊᓛᓎᒿᓎᓛᓜᓒᓘᓗᒧ") & oKey.SoftwareVersion & StringResolver.Resolve("ᒥᒘᒼᓘᓏᓝᓠᓊᓛᓎᒿᓎᓛᓜᓒᓘᓗᒧᑶᑳ")
        mstrNodeName = mstrNodeName & StringResolver.Resolve("ᒉᒉᒉᒥᒭᓊᓝᓎᒰᓛᓊᓗᓝᓎᓍᒧ") & oKey.DateGranted & StringResolver.Resolve("ᒥᒘᒭᓊᓝᓎᒰᓛᓊᓗᓝᓎᓍᒧᑶᑳ")
        mstrNodeName = mstrNodeName & StringResolver.Resolve("ᒉᒉᒉᒥᒭᓊᓝᓎᒮᓡᓙᓒᓛᓎᓜᒧ") & oKey.DateExpires & StringResolver.Resolve("ᒥᒘᒭᓊᓝᓎᒮᓡᓙᓒᓛᓎᓜᒧᑶᑳ")
        mstrNodeName = mstrNodeName & StringResolver.Resolve("ᒉᒉᒉᒥᒭᓊᓢᓜᒿᓊᓕᓒᓍᒧ") & oKey.DaysValid & StringResolver.Resolve("ᒥᒘᒭᓊᓢᓜᒿᓊᓕᓒᓍᒧᑶᑳ")
        ' The signature element is written with empty text, because sKeyDoc stays empty.
        ' GetSignatureFromString also empties its signature element before a license is verified.
        mstrNodeName = mstrNodeName & StringResolver.Resolve("ᒉᒉᒉᒥᒵᓒᓌᓎᓗᓜᓎᒼᓝᓛᓒᓗᓐᒧ") & sKeyDoc & StringResolver.Resolve("ᒥᒘᒵᓒᓌᓎᓗᓜᓎᒼᓝᓛᓒᓗᓐᒧᑶᑳ")
        mstrNodeName &= StringResolver.Resolve("ᒥᒘᒵᓒᓌᓎᓗᓜᓎᒴᓎᓢᒧ")
        oKeyDoc.LoadXml(mstrNodeName)

        ' Returns plain XML text; nothing in this method encrypts or signs it.
        Return oKeyDoc.OuterXml
    End Function

    Private Function IsCurrentEntityLicensedFromServer() As Boolean
        Dim oEx As Exception = Nothing
        Dim bRetVal As Boolean = True
        Dim oLicensedKey As LicenseKeyInfo
        Dim lType As String
        ' Checks every key collected by LoadLicenses against the fields loaded from the
        ' ClientAccess row. Keys that ParseLicenseKey cannot read come back as Nothing and are
        ' skipped without affecting the result. Each mismatch is published through
        ' ExceptionManager rather than thrown, so every check runs, and the return value only says
        ' whether any mismatch was found.
        For Each sKey As String In _appEntityNames
            ' ParseLicenseKey decrypts and verifies each key through ReadLicenseXml, so running
            ' this loop can set mbIsInternalLicense to True.
            oLicensedKey = ParseLicenseKey(sKey)
            If (Not oLicensedKey Is Nothing) Then
                'do the comparisons
                'for the customer name
                If String.Compare(oLicensedKey.CustomerName, CustomerName, True) <> 0 Then
                    ' Each message is made of a resolved prefix, the ID, and a resolved
                    ' description. ID is the loaded ClientAccess row's ID, so every message from
                    ' one call carries the same ID whichever key failed.
                    oEx = New LicensingManagerException(StringResolver.Resolve("ᒵᓒᓌᓎᓗᓜᓎᒉᒲᒭᒑ") _
                    & ID & StringResolver.Resolve("ᒒᒉᒲᓗᓟᓊᓕᓒᓍᒣᒉᒬᓞᓜᓝᓘᓖᓎᓛᒉᒷᓊᓖᓎᒉᓒᓗᒉᒵᓒᓌᓎᓗᓜᓎᒉᒭᓊᓝᓊᓋᓊᓜᓎᒉᒭᓘᓎᓜᒉᒷᒸᒽᒉᒶᓊᓝᓌᓑᒉᒵᓒᓌᓎᓗᓜᓎᒉᒴᓎᓢᒉᒼᓝᓛᓒᓗᓐ"))
                    ' Publishing records the error and execution continues with the next check;
                    ' nothing is thrown from here.
                    ExceptionManager.Publish(oEx)
                End If
                If String.Compare(oLicensedKey.CustomerKey, CustomerKey, True) <> 0 Then
                    oEx = New LicensingManagerException(StringResolver.Resolve("ᒵᓒᓌᓎᓗᓜᓎᒉᒲᒭᒑ") _
                    & ID & StringResolver.Resolve("ᒒᒉᒲᓗᓟᓊᓕᓒᓍᒣᒉᒬᓞᓜᓝᓘᓖᓎᓛᒉᒴᓎᓢᒉᓒᓗᒉᒵᓒᓌᓎᓗᓜᓎᒉᒭᓊᓝᓊᓋᓊᓜᓎᒉᒭᓘᓎᓜᒉᒷᒸᒽᒉᒶᓊᓝᓌᓑᒉᒵᓒᓌᓎᓗᓜᓎᒉᒴᓎᓢᒉᒼᓝᓛᓒᓗᓐ"))
                    ExceptionManager.Publish(oEx)
                End If
                If String.Compare(oLicensedKey.LicenseNumber, LicenseNumber, True) <> 0 Then
                    oEx = New LicensingManagerException(StringResolver.Resolve("ᒵᓒᓌᓎᓗᓜᓎᒉᒲᒭᒑ") _
                    & ID & StringResolver.Resolve("ᒒᒉᒲᓗᓟᓊᓕᓒᓍᒣᒉᒵᓒᓌᓎᓗᓜᓎᒉᒷᓞᓖᓋᓎᓛᒉᓒᓗᒉᒵᓒᓌᓎᓗᓜᓎᒉᒭᓊᓝᓊᓋᓊᓜᓎᒉᒭᓘᓎᓜᒉᒷᒸᒽᒉᒶᓊᓝᓌᓑᒉᒵᓒᓌᓎᓗᓜᓎᒉᒴᓎᓢᒉᒼᓝᓛᓒᓗᓐ"))
                    ExceptionManager.Publish(oEx)
                End If
                ' Expiry is compared to the minute. The key's text is rewritten by forBuildTime
                ' and parsed with a fixed resolved culture, while DateExpires has had its time
                ' dropped by ParseLicenseKeyDate. Example: a key expiry at 10:30 against a stored
                ' expiry for the same day at midnight differs by 630 minutes and is reported. An
                ' empty expiry text skips both expiry checks.
                If oLicensedKey.DateExpires.Length > 0 AndAlso DateDiff(DateInterval.Minute, Date.Parse(forBuildTime(oLicensedKey.DateExpires), Globalization.CultureInfo.GetCultureInfo(StringResolver.Resolve("ᓎᓗᒖᒾᒼ"))), DateExpires) <> 0 Then
                    oEx = New LicensingManagerException(StringResolver.Resolve("ᒵᓒᓌᓎᓗᓜᓎᒉᒲᒭᒑ") _
                    & ID & StringResolver.Resolve("ᒒᒉᒲᓗᓟᓊᓕᓒᓍᒣᒉᒭᓊᓝᓎᒉᒮᓡᓙᓒᓛᓎᓜᒉᓒᓗᒉᒵᓒᓌᓎᓗᓜᓎᒉᒭᓊᓝᓊᓋᓊᓜᓎᒉᒭᓘᓎᓜᒉᒷᒸᒽᒉᒶᓊᓝᓌᓑᒉᒵᓒᓌᓎᓗᓜᓎᒉᒴᓎᓢᒉᒼᓝᓛᓒᓗᓐ"))
                    ExceptionManager.Publish(oEx)
                End If
                ' Verifies that the expiration date has not passed
                If oLicensedKey.DateExpires.Length > 0 AndAlso DateDiff(DateInterval.Second, Date.UtcNow, Date.Parse(forBuildTime(oLicensedKey.DateExpires), Globalization.CultureInfo.GetCultureInfo(StringResolver.Resolve("ᓎᓗᒖᒾᒼ")))) <= 0 Then
                    oEx = New LicensingManagerException(StringResolver.Resolve("ᒵᓒᓌᓎᓗᓜᓎᒉᒲᒭᒑ") _
                    & ID & StringResolver.Resolve("ᒒᒉᒲᓗᓟᓊᓕᓒᓍᒣᒉᒵᓒᓌᓎᓗᓜᓎᒉᓒᓜᒉᓎᓡᓙᓒᓛᓎᓍ"))
                    ExceptionManager.Publish(oEx)
                End If
                ' The grant check works to the second, unlike the expiry check's minutes.
                ' DateGranted is always midnight, so a key whose grant text includes any time of
                ' day is reported as a mismatch.
                If DateDiff(DateInterval.Second, Date.Parse(forBuildTime(oLicensedKey.DateGranted), Globalization.CultureInfo.GetCultureInfo(StringResolver.Resolve("ᓎᓗᒖᒾᒼ"))), DateGranted) <> 0 Then
                    oEx = New LicensingManagerException(StringResolver.Resolve("ᒵᓒᓌᓎᓗᓜᓎᒉᒲᒭᒑ") _
                    & ID & StringResolver.Resolve("ᒒᒉᒲᓗᓟᓊᓕᓒᓍᒣᒉᒭᓊᓝᓎᒉᒰᓛᓊᓗᓝᓎᓍᒉᓒᓗᒉᒵᓒᓌᓎᓗᓜᓎᒉᒭᓊᓝᓊᓋᓊᓜᓎᒉᒭᓘᓎᓜᒉᒷᒸᒽᒉᒶᓊᓝᓌᓑᒉᒵᓒᓌᓎᓗᓜᓎᒉᒴᓎᓢᒉᒼᓝᓛᓒᓗᓐ"))
                    ExceptionManager.Publish(oEx)
                End If
                ' Verifies that grant date is < now
                If DateDiff(DateInterval.Second, Date.Parse(forBuildTime(oLicensedKey.DateGranted), Globalization.CultureInfo.GetCultureInfo(StringResolver.Resolve("ᓎᓗᒖᒾᒼ"))), Date.UtcNow) < 0 Then
                    oEx = New LicensingManagerException(StringResolver.Resolve("ᒵᓒᓌᓎᓗᓜᓎᒉᒲᒭᒑ") _
                    & ID & StringResolver.Resolve("ᒒᒉᒲᓗᓟᓊᓕᓒᓍᒣᒉᓌᓞᓛᓛᓎᓗᓝᒉᓍᓊᓝᓎᒉᓒᓜᒉᓙᓛᓒᓘᓛᒉᓝᓘᒉᒵᓒᓌᓎᓗᓜᓎᒉᒭᓊᓝᓎᒉᒰᓛᓊᓗᓝᓎᓍᒗ"))
                    ExceptionManager.Publish(oEx)
                End If
                lType = ""
                If String.Compare(lType, oLicensedKey.LicenseType.ToString, True) <> 0 Then
                    oEx = New LicensingManagerException(StringResolver.Resolve("ᒵᓒᓌᓎᓗᓜᓎᒉᒲᒭᒑ") _
                    & ID & StringResolver.Resolve("ᒒᒉᒲᓗᓟᓊᓕᓒᓍᒣᒉᒵᓒᓌᓎᓗᓜᓎᒉᒽᓢᓙᓎᒉᓒᓗᒉᒵᓒᓌᓎᓗᓜᓎᒉᒭᓊᓝᓊᓋᓊᓜᓎᒉᒭᓘᓎᓜᒉᒷᒸᒽᒉᒶᓊᓝᓌᓑᒉᒵᓒᓌᓎᓗᓜᓎᒉᒴᓎᓢᒉᒼᓝᓛᓒᓗᓐ"))
                    ExceptionManager.Publish(oEx)
                End If

                ' IsSoftwareVersionMatch compares the key's version number with the running
                ' application's major version. Text that does not convert gives False after the
                ' conversion error is published, and the message appends the key's version text.
                If Not oLicensedKey.IsSoftwareVersionMatch() Then
                    oEx = New LicensingManagerException(StringResolver.Resolve("ᒵᓒᓌᓎᓗᓜᓎᒉᒲᒭᒑ") _
                    & ID & StringResolver.Resolve("ᒒᒉᒲᓗᓟᓊᓕᓒᓍᒉᒼᓘᓏᓝᓠᓊᓛᓎᒉᒿᓎᓛᓜᓒᓘᓗᒉᒖᒉᓝᓑᓒᓜᒉᓕᓒᓌᓎᓗᓜᓎᒉᓒᓜᒉᓏᓘᓛᒉᒿᓎᓛᓜᓒᓘᓗᒉ") & oLicensedKey.SoftwareVersion)
                    ExceptionManager.Publish(oEx)
                End If

                ' oEx is never reset between keys. Once any key has produced a mismatch, this test
                ' stays true for every later key, so bRetVal only ever moves from True to False.
                If (oEx IsNot Nothing) Then
                    bRetVal = False
                End If
            End If
        Next 'sKey
        ' True when no keys were collected, when none of them parsed, or when every parsed key
        ' passed every check.
        Return bRetVal
    End Function

    ''' <summary>
    ''' Get the license information contains in the encrypted license key.
    ''' </summary>
    ''' <returns>Returns an instance of LicenseKeyInfo type of stored encrypted license key.</returns>
    ''' <remarks></remarks>
    Public Function GetLicenseKeyInfo() As LicenseKeyInfo
        Try
            ' Decrypts and parses the key stored from the ClientAccess row. Errors are published
            ' and Nothing is returned, so callers must check for Nothing before using the result.
            Return ParseLicenseKey(msEncryptedLicenseKey)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Return Nothing
        End Try
    End Function
    Friend Function ParseLicenseKey(ByVal LicenseKeyValue As String) As LicenseKeyInfo
        Try
            Dim xdoc As XmlDocument = New XmlDocument()
            xdoc.XmlResolver = Nothing
            ' When verification fails with both keys, ReadLicenseXml returns Nothing, LoadXml
            ' rejects it, and the Catch publishes that error before the method returns Nothing.
            ' Parsing also runs signature verification, so it can set mbIsInternalLicense as a
            ' side effect.
            xdoc.LoadXml(ReadLicenseXml(LicenseKeyValue))
            ' The root must be the document's first child and its name must equal a resolved
            ' value, ignoring case. A leading XML declaration would be the first child, with the
            ' name "xml", and would make this return Nothing.
            If xdoc.HasChildNodes AndAlso _
                String.Compare(xdoc.FirstChild.Name.Trim(), StringResolver.Resolve("ᒵᓒᓌᓎᓗᓜᓎᒴᓎᓢ"), True) = 0 Then
                Return LoadKeyInfo(xdoc.FirstChild)
            End If

        Catch ex As Exception
            ExceptionManager.Publish(ex)
        End Try
        Return Nothing
    End Function
    Public Shared Function LoadKeyInfo(ByVal oXMLNode As System.Xml.XmlNode) As LicenseKeyInfo
        Try
            Dim oKeyInfo As LicenseKeyInfo = New LicenseKeyInfo
            ' Child element names are trimmed and upper-cased before being matched against the
            ' resolved case values, so element names match regardless of case. Unrecognised
            ' elements are ignored, and if an element appears twice the later one wins. A field
            ' with no element keeps Nothing or its enum default of 0.
            For Each xmlChildNode As XmlNode In oXMLNode.ChildNodes
                Select Case xmlChildNode.Name.Trim().ToUpper()
                    Case StringResolver.Resolve("ᒵᒲᒬᒮᒷᒼᒮᒷᒾᒶᒫᒮᒻ")
                        oKeyInfo.LicenseNumber = xmlChildNode.InnerText
                    Case StringResolver.Resolve("ᒵᒲᒬᒮᒷᒼᒮᒹᒪᒬᒴᒪᒰᒮᒲᒭ")
                        oKeyInfo.LicensePackageID = xmlChildNode.InnerText
                    Case StringResolver.Resolve("ᒵᒲᒬᒮᒷᒼᒮᒹᒪᒬᒴᒪᒰᒮᒽᓂᒹᒮ")
                        oKeyInfo.LicensePackageType = xmlChildNode.InnerText
                    Case StringResolver.Resolve("ᒵᒲᒬᒮᒷᒼᒮᒽᓂᒹᒮ")
                        ' Enum.Parse is case-sensitive here and throws on an unknown name. The
                        ' Catch then publishes the error and the whole result becomes Nothing, so
                        ' fields already read are discarded too.
                        oKeyInfo.LicenseType = CType(System.Enum.Parse(GetType(LicenseType), xmlChildNode.InnerText), LicenseType)
                    Case StringResolver.Resolve("ᒵᒲᒬᒮᒷᒼᒮᒶᒸᒭᒮ")
                        oKeyInfo.LicenseMode = CType(System.Enum.Parse(GetType(LicenseMode), xmlChildNode.InnerText), LicenseMode)
                    Case StringResolver.Resolve("ᒵᒲᒬᒮᒷᒼᒮᒪᒬᒬᒮᒼᒼ")
                        oKeyInfo.LicenseAccess = CType(System.Enum.Parse(GetType(LicenseAccess), xmlChildNode.InnerText), LicenseAccess)
                    Case StringResolver.Resolve("ᒬᒾᒼᒽᒸᒶᒮᒻᒴᒮᓂ")
                        oKeyInfo.CustomerKey = xmlChildNode.InnerText
                    Case StringResolver.Resolve("ᒬᒾᒼᒽᒸᒶᒮᒻᒷᒪᒶᒮ")
                        oKeyInfo.CustomerName = xmlChildNode.InnerText
                    Case StringResolver.Resolve("ᒭᒪᒽᒮᒰᒻᒪᒷᒽᒮᒭ")
                        ' Dates and DaysValid are kept as the raw element text. Parsing happens
                        ' later, for example in IsCurrentEntityLicensedFromServer through
                        ' forBuildTime.
                        oKeyInfo.DateGranted = xmlChildNode.InnerText
                    Case StringResolver.Resolve("ᒭᒪᒽᒮᒮᓁᒹᒲᒻᒮᒼ")
                        oKeyInfo.DateExpires = xmlChildNode.InnerText
                    Case StringResolver.Resolve("ᒭᒪᓂᒼᒿᒪᒵᒲᒭ")
                        oKeyInfo.DaysValid = xmlChildNode.InnerText
                    Case StringResolver.Resolve("ᒼᒸᒯᒽᓀᒪᒻᒮᒿᒮᒻᒼᒲᒸᒷ")
                        oKeyInfo.SoftwareVersion = xmlChildNode.InnerText
                    Case StringResolver.Resolve("ᒵᒲᒬᒮᒷᒼᒮᒼᒽᒻᒲᒷᒰ")
                        oKeyInfo.LicenseKey = xmlChildNode.InnerText
                    Case StringResolver.Resolve("ᒿᒪᒵᒲᒭᒪᒽᒲᒸᒷᒴᒮᓂ")
                        oKeyInfo.ValidationKey = xmlChildNode.InnerText
                End Select


            Next

            Return oKeyInfo

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Resets the license information to its default values.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub ResetLicense()
        ' ID becomes -1, which differs from the 0 of a fresh instance.
        mnID = -1
        meMode = LicenseMode.Permanent
        mdtDateGranted = Date.MinValue
        ' Assigning Nothing to a DateTime gives DateTime.MinValue, the same value the grant date
        ' receives above.
        mdtDateExpires = Nothing
        msCustomerName = String.Empty
        msCustomerKey = String.Empty
        msLicenseNumber = String.Empty
        msEncryptedLicenseKey = String.Empty
        ' The type becomes SystemAdministrator and the state 2. The package type, internal flag,
        ' customer SID, user ID, collected keys and permission dictionary are left as they were.
        meType = LicenseType.SystemAdministrator
        mnLicenseState = 2
    End Sub

    Public Sub SetLicensePackageType(ByVal LicensePackageType As String)
        ' Replaces the package text that LoadLicenses read; PackageType evaluates it again on
        ' every call, so the change takes effect immediately.
        msPackageType = LicensePackageType
    End Sub


#Region "License Key Info Class"
    ''' <summary>
    ''' Validation Key Objects
    ''' </summary>
    ''' <remarks></remarks>
    Public Class LicenseKeyInfo
        ''' <summary>
        ''' Plain public fields that LoadKeyInfo fills from element text. The dates and DaysValid
        ''' stay strings, and the enum fields default to their 0 members.
        ''' </summary>
        Public LicenseNumber As String
        Public LicensePackageID As String
        Public LicensePackageType As String
        Public LicenseType As License5MetaData.LicenseType
        Public LicenseMode As License5MetaData.LicenseMode
        Public LicenseAccess As License5MetaData.LicenseAccess
        Public CustomerKey As String
        Public CustomerName As String
        Public DateGranted As String
        Public DateExpires As String
        Public DaysValid As String
        Public SoftwareVersion As String
        Public LicenseKey As String
        Public ValidationKey As String
        ''' <summary>
        ''' CreateValidationKey reads SID; LoadKeyInfo has no case that assigns it.
        ''' </summary>
        Public SID As String

        Friend Function IsSoftwareVersionMatch() As Boolean
            Try
                ' SoftwareVersion is converted to Long and compared with the major part of the
                ' running application's version. On a conversion error the exception is published,
                ' and with no Return on that path the function yields False, the Boolean default.
                Return CType(SoftwareVersion, Long) = My.Application.Info.Version.Major
            Catch ex As Exception
                ExceptionManager.Publish(ex)
            End Try
        End Function

        ''' <summary>
        ''' Adds up the Asc code of every character; Nothing or an empty string gives 0. Example:
        ''' "12" gives 49 + 50 = 99.
        ''' </summary>
        Private Function GetAscChecksum(ByVal verstring As String) As Integer
            If verstring Is Nothing Then Return 0

            Dim retval As Integer = 0

            For Each c As Char In verstring
                retval += Asc(c)
            Next

            Return retval
        End Function
    End Class

#End Region
#End Region

End Class
#End Region
