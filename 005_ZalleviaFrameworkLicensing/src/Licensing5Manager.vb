Imports System.Xml
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.AttributeManagement
Imports Zallevia.Framework.AttributeManagement.Interfaces

''' <summary>
''' Registers an attribute on this class with a Boolean value type and a default of TRUE.
''' GetAttribute, near the end of the class, looks attributes up by name for this type through
''' AttributeManager.
''' </summary>
<Attribute(GetType(Licensing5Manager), "True", GetType(Boolean), DefaultValue:="TRUE")> _
Public Class Licensing5Manager
    Implements ISupportsAttributes

    Private Shared oMetaData As License5MetaData
    ''' <summary>
    ''' The credentials supply the database names used to build every query (EntitiesDatabase,
    ''' UsersDatabase) and the SQL login quoted in error messages. The constructor also hands them
    ''' to _DataAction.
    ''' </summary>
    Private _UserCredentials As UserCredentials
    ''' <summary>
    ''' The one data-access object behind every query, scalar and stored-procedure call in this
    ''' class. It is created once per manager from the same credentials.
    ''' </summary>
    Private _DataAction As DataAction

#Region "Class-Wide Constants"
    ''' <summary>
    ''' These are lazy caches for the names that LoadViewAndDBPropertiese returns. An empty string
    ''' means "not loaded yet". If the lookup finds no row, the field stays empty and every later
    ''' property read repeats the query.
    ''' </summary>
    Private _LicenseView As String = String.Empty
    Private _LicenseDB As String = String.Empty
    Private _ULAView As String = String.Empty
#End Region

    ''' <summary>
    ''' Holds the filtered license table from the last successful non-administrator GetUserLicenses
    ''' call, and PendingExpiration reads it. It stays Nothing until such a call succeeds, so for
    ''' administrators the expiration report is empty.
    ''' </summary>
    Private m_LastLicenses As DataTable
    Private Shared SyncRoot As New Object

    ''' <summary>
    ''' Only the credentials are stored here. View and database names are resolved on first use, not
    ''' in the constructor.
    ''' </summary>
    Public Sub New(ByVal UserCredentials As UserCredentials)
        _UserCredentials = UserCredentials
        _DataAction = New DataAction(UserCredentials)
    End Sub

    Public Shared ReadOnly Property StandardKeyDateFormat() As String
        Get
            Return StringDecoder.Decode("ᒶᒶᒘᓍᓍᒘᓢᓢᓢᓢᒉᓑᓑᒣᓖᓖᒣᓜᓜᒉᓝᓝ")
        End Get
    End Property

    ''' <summary>
    ''' Fills all three name caches with two queries against EntitiesDatabase. The first row of the
    ''' first query supplies both _LicenseDB and _LicenseView, and the first row of the second query
    ''' supplies _ULAView. Later rows are ignored, and a query with no rows leaves its fields
    ''' unchanged.
    ''' </summary>
    Private Sub LoadViewAndDBPropertiese()
        Dim dtLicenseView As DataTable
        Dim vSQL As String

        ' The EntitiesDatabase name is spliced between two fixed fragments, so the lookup always
        ' targets the entities database of the current credentials.
        vSQL = StringDecoder.Decode("ᒼᒮᒵᒮᒬᒽᒉᒫᓊᓜᓎᒭᓊᓝᓊᓋᓊᓜᓎᒕᒫᓊᓜᓎᒿᓒᓎᓠᒉᒯᒻᒸᒶᒉ") & _UserCredentials.EntitiesDatabase & StringDecoder.Decode("ᒗᒗᓟᓠᒮᓗᓝᓒᓝᓒᓎᓜᒉᓀᒱᒮᒻᒮᒉᒷᓊᓖᓎᒦᒐᒵᓒᓌᓎᓗᓜᓎᓜᒐ")
        dtLicenseView = _DataAction.GetDataTable(vSQL)
        If Not IsDBNull(dtLicenseView) Then
            If dtLicenseView.Rows.Count > 0 Then

                _LicenseDB = dtLicenseView.Rows(0)(StringDecoder.Decode("ᒫᓊᓜᓎᒭᓊᓝᓊᓋᓊᓜᓎ")).ToString
                _LicenseView = dtLicenseView.Rows(0)(StringDecoder.Decode("ᒫᓊᓜᓎᒿᓒᓎᓠ")).ToString

            End If
        End If

        ' The second lookup has the same shape as the first but reads only the view column, which
        ' becomes _ULAView.
        vSQL = StringDecoder.Decode("ᒼᒮᒵᒮᒬᒽᒉᒫᓊᓜᓎᒿᓒᓎᓠᒉᒯᒻᒸᒶᒉ") & _UserCredentials.EntitiesDatabase & StringDecoder.Decode("ᒗᒗᓟᓠᒮᓗᓝᓒᓝᓒᓎᓜᒉᓀᒱᒮᒻᒮᒉᒷᓊᓖᓎᒦᒐᒾᓜᓎᓛᒉᒵᓒᓌᓎᓗᓜᓎᒉᒪᓜᓜᓒᓐᓗᓖᓎᓗᓝᒐ")
        dtLicenseView = _DataAction.GetDataTable(vSQL)
        If Not IsDBNull(dtLicenseView) Then
            If dtLicenseView.Rows.Count > 0 Then

                _ULAView = dtLicenseView.Rows(0)(StringDecoder.Decode("ᒫᓊᓜᓎᒿᓒᓎᓠ")).ToString

            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns name of View used for defining license information
    ''' </summary>
    Public ReadOnly Property LicenseView() As String
        Get
            ' Reading any of the three properties while its field is empty reloads all three
            ' names. Loading depends only on the credentials, so a repeated load simply overwrites
            ' the fields with the same values.
            If _LicenseView.Length = 0 Then LoadViewAndDBPropertiese()
            Return _LicenseView
        End Get
    End Property
    ''' <summary>
    ''' Returns name of database containing the view used for defining license information
    ''' </summary>
    Public ReadOnly Property LicenseDB() As String
        Get
            If _LicenseDB.Length = 0 Then LoadViewAndDBPropertiese()
            Return _LicenseDB
        End Get
    End Property
    ''' <summary>
    ''' Returns name of View used for relation between License definitions and User
    ''' </summary>
    Public ReadOnly Property ULAView() As String
        Get
            If _ULAView.Length = 0 Then LoadViewAndDBPropertiese()
            Return _ULAView
        End Get
    End Property

    ''' <summary>
    ''' Returns all active user licenses for given userid.
    ''' </summary>
    ''' <param name="UserID">user id for which user licenses are to be returned</param>
    ''' <returns>True indicates successful completion</returns>
    ''' <remarks>Throws exceptions if no active licenses exist.</remarks>
    Public Function GetUserLicenses(ByVal UserID As Long) As Boolean
        Dim dtLicenses As DataTable

        ' Administrators skip every license check. Their package type comes from
        ' GetLicenseInstanceForAdminUser, the metadata is reset, and m_LastLicenses is not
        ' updated. IsCurrentDBUserAdministrator throws when the user row is missing, so an unknown
        ' UserID ends here with LicensingManagerNoUserLicenseException.
        If IsCurrentDBUserAdministrator(UserID) Then
            Dim AdminInstance As String = GetLicenseInstanceForAdminUser()
            ' An empty string from GetLicenseInstanceForAdminUser (no row, a null value or a query
            ' error) is passed to SetLicensePackageType unchanged.
            License5MetaData.Instance.SetLicensePackageType(AdminInstance)
            License5MetaData.Instance.ResetLicense()

        Else
            ' Throws when the check query returns at least one row. If that query itself fails,
            ' the check publishes the error and returns False, so the login continues.
            If HasNoUnauthorizedUsersCheck() Then Throw New LicensingManagerException(StringDecoder.Decode("ᒾᓗᓊᓞᓝᓑᓘᓛᓒᓣᓎᓍᒉᓕᓒᓌᓎᓗᓜᓎᓜᒉᓊᓛᓎᒉᓙᓛᓎᓜᓎᓗᓝᒉᓒᓗᒉᓝᓑᓎᒉᓜᓢᓜᓝᓎᓖᒗᒉᒬᓘᓗᓝᓊᓌᓝᒉᒪᓙᓝᓒᓏᓢᒉᒼᓞᓙᓙᓘᓛᓝᒉᓏᓘᓛᒉᓒᓗᓏᓘᓛᓖᓊᓝᓒᓘᓗᒉᓘᓗᒉᓑᓘᓠᒉᓝᓘᒉᓌᓘᓛᓛᓎᓌᓝᒉᓝᓑᓒᓜᒉᓖᓊᓝᓝᓎᓛᒗ"))

            ' HasInactiveUserAssignment catches its own errors and returns False, so only a
            ' successful query that returns rows blocks the user here.
            If HasInactiveUserAssignment(UserID) Then Throw New LicensingManagerInactiveZalleviaUserLicenseAssignmentException

            ' Passing True makes GetLicenseTableEx drop expired licenses and licenses bound to
            ' another instance, so only usable licenses reach the metadata.
            dtLicenses = GetUserLicenseTable(UserID, True, String.Empty)

            ' return true if at least one active user license was found, otherwise throw an error
            If Not dtLicenses Is Nothing AndAlso dtLicenses.Rows.Count > 0 Then

                ' The table is cached before loading, so PendingExpiration later sees exactly the
                ' table handed to License5MetaData.
                m_LastLicenses = dtLicenses
                ' load these licenses into the meta data object
                License5MetaData.Instance.LoadLicenses(UserID, dtLicenses)

            Else
                ' Reached both when the filtered table is empty and when the query failed and
                ' GetLicenseTableEx returned Nothing.
                Throw New LicensingManagerNoUserLicenseException(_UserCredentials.SQLLogin, String.Concat(StringDecoder.Decode("ᒾᓗᓊᓋᓕᓎᒉᓝᓘᒉᓕᓘᓐᓒᓗᒉᓠᓒᓝᓑᒉᒾᓜᓎᓛᒕᒉ"), _UserCredentials.SQLLogin, StringDecoder.Decode("ᒕᒉᓋᓎᓌᓊᓞᓜᓎᒉᓝᓑᓎᒉᒾᓜᓎᓛᒉᓍᓘᓎᓜᒉᓗᓘᓝᒉᓑᓊᓟᓎᒉᓊᒉᓟᓊᓕᓒᓍᒉᓌᓕᓒᓎᓗᓝᒉᓊᓌᓌᓎᓜᓜᒉᓕᓒᓌᓎᓗᓜᓎᒗᒉᒉᒹᓕᓎᓊᓜᓎᒉᓌᓘᓗᓝᓊᓌᓝᒉᓢᓘᓞᓛᒉᓜᓢᓜᓝᓎᓖᒉᓊᓍᓖᓒᓗᓒᓜᓝᓛᓊᓝᓘᓛᒉᓏᓘᓛᒉᓊᓜᓜᓒᓜᓝᓊᓗᓌᓎᒗ")))
            End If

        End If
        ' True is the only value this method returns. Every failure surfaces as an exception, so
        ' callers must catch rather than test the result.
        Return True
    End Function

    ''' <summary>
    ''' Reads one scalar from the view named by LicenseDB and LicenseView, bypassing the cache.
    ''' Nothing, DBNull, an empty value or any exception all yield an empty string. Exceptions are
    ''' published, not rethrown.
    ''' </summary>
    Private Function GetLicenseInstanceForAdminUser() As String
        Dim oSettingsValue As Object
        Dim sReturn As String = String.Empty
        Dim sSQL As String

        ' Uses the LicenseDB and LicenseView properties, so this call may trigger
        ' LoadViewAndDBPropertiese on first use.
        sSQL = String.Concat(StringDecoder.Decode("ᒼᒮᒵᒮᒬᒽᒉᒽᒸᒹᒉᒚᒉᒵᓒᓌᓎᓗᓜᓎᒹᓊᓌᓔᓊᓐᓎᒽᓢᓙᓎᒉᒯᒻᒸᒶᒉ"), LicenseDB, StringDecoder.Decode("ᒗᒗ"), LicenseView, StringDecoder.Decode("ᒉᓀᒱᒮᒻᒮᒉᒵᓒᓌᓎᓗᓜᓎᒹᓊᓌᓔᓊᓐᓎᒽᓢᓙᓎᒉᒥᒧᒉᒐᒲᓗᓝᓎᓛᓗᓊᓕᒐ"))
        Try
            oSettingsValue = _DataAction.ExecuteScalar(sSQL, IZalleviaDataAction.DSLCacheSetting.BypassCache)
            ' if nothing is found, return an empty string
            If oSettingsValue Is Nothing OrElse IsDBNull(oSettingsValue) OrElse oSettingsValue.ToString.Length <= 0 Then
                sReturn = String.Empty
            Else
                sReturn = oSettingsValue.ToString
            End If

        Catch ex As Exception
            ExceptionManager.Publish(New LicensingManagerException(StringDecoder.Decode("ᒽᓑᓎᒉᒵᓒᓌᓎᓗᓜᓎᒉᒶᓊᓗᓊᓐᓎᓛᒉᓌᓊᓞᓜᓎᓍᒉᓊᓗᒉᓎᓛᓛᓘᓛᒉᓚᓞᓎᓛᓢᓒᓗᓐᒉᓝᓑᓎᒉᓍᓊᓝᓊᓋᓊᓜᓎᒉᓏᓘᓛᒉᒵᓒᓌᓎᓗᓜᓎᓜᒗᒉᒮᓛᓛᓘᓛᒉᒶᓎᓜᓜᓊᓐᓎᒣ") & ex.Message, ex.InnerException))
            sReturn = String.Empty
        End Try

        Return sReturn
    End Function

    ''' <summary>
    ''' Returns the licenses of the given user, without removing invalid licenses.
    ''' </summary>
    ''' <param name="userid">userid for which licenses are to be retrieved</param>
    ''' <returns>a datatable containing license information</returns>
    Public Function GetUserLicenseTable(ByVal userid As Long) As DataTable
        ' Convenience overload with no filtering and no extra condition. Expired or mismatched
        ' licenses are returned, with their columns refreshed from the keys.
        Return GetUserLicenseTable(userid, False, String.Empty)
    End Function

    ''' <summary>
    ''' Return UserLicense Table with given criteria
    ''' </summary>
    ''' <param name="userid">userid for which licenses are to be retrieved</param>
    ''' <param name="RemoveInvalidLicenses">Indicates whether the method applies filtering to remove licenses that are invalid.</param>
    ''' <param name="WhereClause">Additional condition for the query</param>
    ''' <returns>A DataTable with the requested user licenses.</returns>
    Public Function GetUserLicenseTable(ByVal userid As Long, ByVal RemoveInvalidLicenses As Boolean, ByVal WhereClause As String) As DataTable
        Return GetUserLicenseTableEx(userid, RemoveInvalidLicenses, WhereClause)
    End Function

    ''' <summary>
    ''' Passes userid 0, which GetUserLicenseTableEx treats as "no user condition". The result is
    ''' the assigned licenses of all users.
    ''' </summary>
    Public Function GetAllUserLicensesTable(Optional ByVal RemoveInvalidLicenses As Boolean = False, Optional ByVal WhereClause As String = "") As DataTable
        Return GetUserLicenseTableEx(0, RemoveInvalidLicenses, WhereClause)
    End Function
    ''' <summary>
    ''' Returns available licenses across all users
    ''' </summary>
    ''' <returns>A DataTable with all available licenses</returns>
    Public Function GetAllLicensesTable(Optional ByVal RemoveInvalidLicenses As Boolean = False, Optional ByVal WhereClause As String = "") As DataTable
        ' Unlike GetAllUserLicensesTable, this skips the assignment condition and reads every row
        ' of the license table.
        Return GetLicenseTableEx(RemoveInvalidLicenses, WhereClause)
    End Function

    ''' <summary>
    ''' Returns all licenses
    ''' </summary>
    ''' <returns>A DataTable with all available licenses</returns>
    Private Function GetLicenseTableEx(Optional ByVal RemoveInvalidLicenses As Boolean = False, Optional ByVal WhereClause As String = "") As DataTable

        ' This is the core reader behind every license table in this class. It queries the license
        ' table in EntitiesDatabase without the cache and parses each row's license key and
        ' validation key. It overwrites columns that disagree with the keys and stamps the
        ' instance ID into an added column. When RemoveInvalidLicenses is set, it also drops
        ' expired rows and rows belonging to another instance. Rows whose key cannot be parsed are
        ' always dropped.
        Dim dtLicenses As DataTable
        Dim oResult As Object
        Dim valKeyInfo As License5MetaData.LicenseKeyInfo
        Dim account As String
        Dim vSQL As String = String.Concat(StringDecoder.Decode("ᒼᒮᒵᒮᒬᒽᒉᒓᒉᒯᒻᒸᒶᒉ"), _UserCredentials.EntitiesDatabase, StringDecoder.Decode("ᒗᒗᓟᓠᒵᓒᓌᓎᓗᓜᓎᓜᒉ"))

        ' WhereClause is appended verbatim after a fixed keyword, so it must be a bare condition.
        ' GetUserLicenseTableEx passes its whole assignment condition through here.
        If WhereClause.Length > 0 Then
            vSQL = String.Concat(vSQL, StringDecoder.Decode("ᒉᓀᒱᒮᒻᒮᒉ"), WhereClause)
        End If
        Try
            dtLicenses = _DataAction.GetDataTable(vSQL, IZalleviaDataAction.DSLCacheSetting.BypassCache)
        Catch ex As Exception
            ExceptionManager.Publish(New LicensingManagerException(String.Concat(StringDecoder.Decode("ᒽᓑᓎᒉᒵᓒᓌᓎᓗᓜᓎᒉᒶᓊᓗᓊᓐᓎᓛᒉᓌᓊᓞᓜᓎᓍᒉᓊᓗᒉᓎᓛᓛᓘᓛᒉᓚᓞᓎᓛᓢᓒᓗᓐᒉᓝᓑᓎᒉᓍᓊᓝᓊᓋᓊᓜᓎᒉᓏᓘᓛᒉᒵᓒᓌᓎᓗᓜᓎᓜᒗᒉᒮᓛᓛᓘᓛᒉᒶᓎᓜᓜᓊᓐᓎᒣ"), ex.Message), ex.InnerException))
            ' GetUserLicenses treats Nothing as "no licenses". SwitchServerForLicenses and
            ' AuthorizeExistingLicenses loop over the result directly, so for them the failure
            ' surfaces inside their own Try blocks.
            Return Nothing
        End Try

        account = String.Empty
        ' This scalar names the current instance, and the instance filter below compares it with
        ' each validation key's SID. An empty value switches that filter off.
        vSQL = StringDecoder.Decode("ᒼᒮᒵᒮᒬᒽᒉᒩᒩᒼᒮᒻᒿᒮᒻᒷᒪᒶᒮ")
        oResult = _DataAction.ExecuteScalar(vSQL, IZalleviaDataAction.DSLCacheSetting.BypassCache).ToString
        If Not IsDBNull(oResult) AndAlso oResult.ToString.Length > 0 Then
            account = oResult.ToString
        End If

        ' An extra column, added after the query, that receives each row's SID from its validation
        ' key. Rows with a blank license key are not processed and keep DBNull here.
        dtLicenses.Columns.Add(New DataColumn(StringDecoder.Decode("ᒼᒲᒭ"), GetType(String)))

        ' traverse the table backwards as we will delete from out of the table
        ' as we iterate through the collection
        For i As Integer = dtLicenses.Rows.Count - 1 To 0 Step -1
            Dim nLicenseNumber As Int32
            Dim sLicenseExpiration As String
            Dim sMode As String
            Dim sInstanceID As String

            ' retrieve a datarow to make code clearer in following statements
            Dim dr As DataRow = dtLicenses.Rows(i)

            ' Rows with a null or blank license key are left as stored. They are never removed,
            ' even when RemoveInvalidLicenses is True.
            If Not IsDBNull(dr(StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᒴᓎᓢ"))) AndAlso (dr(StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᒴᓎᓢ")).ToString.Trim.Length > 0) Then
                valKeyInfo = License5MetaData.Instance.ParseLicenseKey(dr(StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᒴᓎᓢ")).ToString)

                If Not valKeyInfo Is Nothing Then
                    ' Expiry, SID and mode are read from the validation key column, not the
                    ' license key. An empty result means the validation key did not supply that
                    ' value.
                    sLicenseExpiration = License5MetaData.Instance.GetValidationKeyExpiry(dr(StringDecoder.Decode("ᒿᓊᓕᓒᓍᓊᓝᓒᓘᓗᒴᓎᓢ")).ToString)
                    sInstanceID = License5MetaData.Instance.GetValidationKeySID(dr(StringDecoder.Decode("ᒿᓊᓕᓒᓍᓊᓝᓒᓘᓗᒴᓎᓢ")).ToString)
                    sMode = License5MetaData.Instance.GetValidationKeyMode(dr(StringDecoder.Decode("ᒿᓊᓕᓒᓍᓊᓝᓒᓘᓗᒴᓎᓢ")).ToString)

                    ' nLicenseNumber is reused as the TryParse target for the license number,
                    ' package ID and days-valid columns. When the key's value is not numeric, the
                    ' column keeps its stored value.
                    nLicenseNumber = 0

                    ' Columns are compared as strings and written only when they differ, so a row
                    ' whose values already agree with its key is not modified.
                    If dr(StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᒷᓞᓖᓋᓎᓛ")).ToString <> valKeyInfo.LicenseNumber Then
                        If Int32.TryParse(valKeyInfo.LicenseNumber, nLicenseNumber) Then dr(StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᒷᓞᓖᓋᓎᓛ")) = nLicenseNumber
                    End If

                    If dr(StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᒹᓊᓌᓔᓊᓐᓎᒲᒭ")).ToString <> valKeyInfo.LicensePackageID Then
                        If Int32.TryParse(valKeyInfo.LicensePackageID, nLicenseNumber) Then dr(StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᒹᓊᓌᓔᓊᓐᓎᒲᒭ")) = nLicenseNumber
                    End If

                    If dr(StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᒹᓊᓌᓔᓊᓐᓎᒽᓢᓙᓎ")).ToString <> valKeyInfo.LicensePackageType Then dr(StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᒹᓊᓌᓔᓊᓐᓎᒽᓢᓙᓎ")) = valKeyInfo.LicensePackageType
                    ' Mode is set in two steps: first from the license key, then overwritten by
                    ' the validation key's mode when that is non-empty. The validation key
                    ' therefore wins.
                    If dr(StringDecoder.Decode("ᒶᓘᓍᓎ")).ToString.Trim <> valKeyInfo.LicenseMode.ToString Then dr(StringDecoder.Decode("ᒶᓘᓍᓎ")) = valKeyInfo.LicenseMode.ToString
                    If sMode.Length > 0 Then dr(StringDecoder.Decode("ᒶᓘᓍᓎ")) = sMode

                    If dr(StringDecoder.Decode("ᒽᓢᓙᓎ")).ToString.Trim <> valKeyInfo.LicenseType.ToString Then dr(StringDecoder.Decode("ᒽᓢᓙᓎ")) = valKeyInfo.LicenseType.ToString
                    If dr(StringDecoder.Decode("ᒪᓌᓌᓎᓜᓜ")).ToString.Trim <> valKeyInfo.LicenseAccess.ToString Then dr(StringDecoder.Decode("ᒪᓌᓌᓎᓜᓜ")) = valKeyInfo.LicenseAccess.ToString

                    If dr(StringDecoder.Decode("ᒬᓞᓜᓝᓘᓖᓎᓛᒴᓎᓢ")).ToString <> valKeyInfo.CustomerKey Then dr(StringDecoder.Decode("ᒬᓞᓜᓝᓘᓖᓎᓛᒴᓎᓢ")) = valKeyInfo.CustomerKey
                    If dr(StringDecoder.Decode("ᒬᓞᓜᓝᓘᓖᓎᓛᒷᓊᓖᓎ")).ToString <> valKeyInfo.CustomerName Then dr(StringDecoder.Decode("ᒬᓞᓜᓝᓘᓖᓎᓛᒷᓊᓖᓎ")) = valKeyInfo.CustomerName
                    ' Date columns are written through License5MetaData.ParseLicenseKeyDate, so
                    ' the column holds the parsed result rather than the raw key text.
                    If dr(StringDecoder.Decode("ᒭᓊᓝᓎᒰᓛᓊᓗᓝᓎᓍ")).ToString <> valKeyInfo.DateGranted Then dr(StringDecoder.Decode("ᒭᓊᓝᓎᒰᓛᓊᓗᓝᓎᓍ")) = License5MetaData.ParseLicenseKeyDate(valKeyInfo.DateGranted)

                    ' The validation key's expiry is preferred when it is non-empty, differs from
                    ' the column and passes IsDate. Otherwise the license key's DateExpires is
                    ' used if it differs and passes IsDate. If neither condition holds, the column
                    ' is left as it is.
                    If sLicenseExpiration.Length > 0 AndAlso dr(StringDecoder.Decode("ᒭᓊᓝᓎᒮᓡᓙᓒᓛᓎᓜ")).ToString <> sLicenseExpiration AndAlso IsDate(sLicenseExpiration) Then
                        dr(StringDecoder.Decode("ᒭᓊᓝᓎᒮᓡᓙᓒᓛᓎᓜ")) = License5MetaData.ParseLicenseKeyDate(sLicenseExpiration)

                    ElseIf dr(StringDecoder.Decode("ᒭᓊᓝᓎᒮᓡᓙᓒᓛᓎᓜ")).ToString <> valKeyInfo.DateExpires AndAlso IsDate(valKeyInfo.DateExpires) Then
                        dr(StringDecoder.Decode("ᒭᓊᓝᓎᒮᓡᓙᓒᓛᓎᓜ")) = License5MetaData.ParseLicenseKeyDate(valKeyInfo.DateExpires)

                    End If

                    If dr(StringDecoder.Decode("ᒭᓊᓢᓜᒿᓊᓕᓒᓍ")).ToString <> valKeyInfo.DaysValid Then
                        If Int32.TryParse(valKeyInfo.DaysValid, nLicenseNumber) Then dr(StringDecoder.Decode("ᒭᓊᓢᓜᒿᓊᓕᓒᓍ")) = nLicenseNumber
                    End If

                    ' Written for every parsed row, so the instance filter below and later callers
                    ' can read the SID from the row itself.
                    dr(StringDecoder.Decode("ᒼᒲᒭ")) = sInstanceID

                    ' if it is requested to remove invalid Licenses use the following logic
                    If RemoveInvalidLicenses Then

                        ' licenses with an expiration date prior to today are filtered
                        If Not IsDBNull(dr(StringDecoder.Decode("ᒭᓊᓝᓎᒮᓡᓙᓒᓛᓎᓜ"))) AndAlso dr(StringDecoder.Decode("ᒭᓊᓝᓎᒮᓡᓙᓒᓛᓎᓜ")).ToString <> StringDecoder.Decode("ᒙ") AndAlso dr(StringDecoder.Decode("ᒭᓊᓝᓎᒮᓡᓙᓒᓛᓎᓜ")).ToString.Trim <> StringDecoder.Decode("ᒚᒘᒚᒘᒚᒢᒙᒙᒉᒚᒛᒣᒙᒙᒣᒙᒙᒉᒪᒶ") Then

                            ' Only the date parts are compared, against today's UTC date. A
                            ' license expiring today is kept; one that expired yesterday is
                            ' removed.
                            Dim dtDate As Date = Date.UtcNow
                            ' compare only the date portion
                            If dtDate.Date > License5MetaData.ParseLicenseKeyDate(dr(StringDecoder.Decode("ᒭᓊᓝᓎᒮᓡᓙᓒᓛᓎᓜ")).ToString) Then
                                Dim s() As String = {StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᒉᒿᓊᓕᓒᓍᓊᓝᓒᓘᓗᒉᒮᓛᓛᓘᓛᒣᒉᒪᓜᓜᓒᓐᓗᓎᓍᒉᒵᓒᓌᓎᓗᓜᓎᒉ"), dr(StringDecoder.Decode("ᒲᒭ")).ToString, StringDecoder.Decode("ᒉᓑᓊᓜᒉᓎᓡᓙᓒᓛᓎᓍᒉᓊᓗᓍᒉᓌᓊᓗᓗᓘᓝᒉᓋᓎᒉᓞᓜᓎᓍᒉᓏᓘᓛᒉᒾᓜᓎᓛᒉ"), _UserCredentials.SQLLogin, StringDecoder.Decode("ᒗ")}
                                ExceptionManager.Publish(New LicensingManagerException(String.Concat(s)))
                                ' The expired license is published as an error and removed. The
                                ' loop then moves on, so the instance check never runs for that
                                ' row.
                                dtLicenses.Rows.RemoveAt(i)
                                Continue For

                            End If

                        End If

                        ' licenses that belong to another license server are filtered
                        If account.Length > 0 AndAlso sInstanceID.Length > 0 AndAlso account.ToUpper.Trim <> sInstanceID.ToUpper.Trim Then

                            Dim s() As String = {StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᒉᒿᓊᓕᓒᓍᓊᓝᓒᓘᓗᒉᒮᓛᓛᓘᓛᒣᒉᒪᓜᓜᓒᓐᓗᓎᓍᒉᒵᓒᓌᓎᓗᓜᓎᒉ"), dr(StringDecoder.Decode("ᒲᒭ")).ToString, StringDecoder.Decode("ᒉᓑᓊᓜᒉᓏᓊᓒᓕᓎᓍᒉᒼᓎᓛᓟᓎᓛᒉᒿᓊᓕᓒᓍᓊᓝᓒᓘᓗᒉᓊᓗᓍᒉᓌᓊᓗᓗᓘᓝᒉᓋᓎᒉᓞᓜᓎᓍᒉᓏᓘᓛᒉᒾᓜᓎᓛᒉ"), _UserCredentials.SQLLogin, StringDecoder.Decode("ᒗ")}
                            ExceptionManager.Publish(New LicensingManagerException(String.Concat(s)))
                            dtLicenses.Rows.RemoveAt(i)
                            Continue For

                        End If

                    End If

                Else ' error reading keys

                    ' Reached when ParseLicenseKey returns Nothing. The row is published and
                    ' removed whatever the value of RemoveInvalidLicenses.
                    ExceptionManager.Publish(New LicensingManagerException(String.Concat(StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᒉᒿᓊᓕᓒᓍᓊᓝᓒᓘᓗᒉᒮᓛᓛᓘᓛᒣᒉᒪᓜᓜᓒᓐᓗᓎᓍᒉᒵᓒᓌᓎᓗᓜᓎᒉ"), dr(StringDecoder.Decode("ᒲᒭ")).ToString, StringDecoder.Decode("ᒉᓌᓘᓞᓕᓍᒉᓗᓘᓝᒉᓋᓎᒉᓍᓎᓌᓛᓢᓙᓝᓎᓍᒗᒉᒽᓑᓎᒉᒵᓒᓌᓎᓗᓜᓎᒴᓎᓢᒉᓖᓊᓢᒉᓋᓎᒉᓒᓗᓟᓊᓕᓒᓍᒉᓘᓛᒉᓌᓘᓛᓛᓞᓙᓝᒗ"))))
                    dtLicenses.Rows.RemoveAt(i)

                End If
            End If
            dr = Nothing

        Next

        Return dtLicenses

    End Function


    ''' <summary>
    ''' Builds a condition that limits the license table to rows reached through ULAView in
    ''' LicenseDB. The whole condition is then passed to GetLicenseTableEx as its WhereClause.
    ''' </summary>
    Private Function GetUserLicenseTableEx(Optional ByVal userid As Long = 0, Optional ByVal RemoveInvalidLicenses As Boolean = False, Optional ByVal WhereClause As String = "") As DataTable

        Dim vSQL As String

        vSQL = String.Concat(StringDecoder.Decode("ᒉᒲᒭᒉᒲᒷᒑᒼᒮᒵᒮᒬᒽᒉᒵᓒᓌᓎᓗᓜᓎᒲᒭᒉᒯᒻᒸᒶᒉ"), LicenseDB, StringDecoder.Decode("ᒗᒗ"), ULAView, StringDecoder.Decode("ᒉᓀᒱᒮᒻᒮᒉ"))
        ' A userid of 0 or less leaves out the user condition, giving assignments for all users. A
        ' positive ID is written into the query text directly.
        If userid > 0 Then
            vSQL = vSQL & StringDecoder.Decode("ᒉᒾᓜᓎᓛᒲᒭᒉᒦᒉ") & userid.ToString & StringDecoder.Decode("ᒉᒪᒷᒭᒉ")
        End If
        ' The optional user condition and this fixed tail together form the filter of the inner
        ' query.
        vSQL &= StringDecoder.Decode("ᒉᒼᓝᓊᓛᓝᒭᓊᓝᓎᒥᒦᒰᒮᒽᒾᒽᒬᒭᒪᒽᒮᒑᒒᒉᒪᒷᒭᒉᒑᒉᒉᒲᒼᒷᓞᓕᓕᒑᒮᓗᓍᒭᓊᓝᓎᒕᒐᒐᒒᒦᒐᒐᒉᒸᒻᒉᒮᓗᓍᒭᓊᓝᓎᒦᒙᒉᒸᒻᒉᒮᓗᓍᒭᓊᓝᓎᒧᒦᒰᒮᒽᒾᒽᒬᒭᒪᒽᒮᒑᒒᒉᒉᒒᒉᒪᒷᒭᒉᒑᒉᒉᒲᒼᒷᓞᓕᓕᒑᒭᓊᓝᓎᒮᓡᓙᓒᓛᓎᓜᒕᒐᒐᒒᒦᒐᒐᒉᒸᒻᒉᒭᓊᓝᓎᒮᓡᓙᓒᓛᓎᓜᒦᒙᒉᒸᒻᒉᒭᓊᓝᓎᒮᓡᓙᓒᓛᓎᓜᒧᒦᒬᒸᒷᒿᒮᒻᒽᒑᒭᒪᒽᒮᒕᒰᒮᒽᒾᒽᒬᒭᒪᒽᒮᒑᒒᒒᒉᒉᒒᒒ")

        If WhereClause.Length > 0 Then
            ' The caller's clause is lowercased and one fixed word is removed from it before it is
            ' joined on. Lowercasing applies to the whole clause, including any quoted literals
            ' inside it.
            vSQL = vSQL & StringDecoder.Decode("ᒉᒪᒷᒭᒉ") & WhereClause.ToLower.Replace(StringDecoder.Decode("ᓠᓑᓎᓛᓎ"), "")
        End If

        Return GetLicenseTableEx(RemoveInvalidLicenses, vSQL)
    End Function

    ''' <summary>
    ''' Returns all user licenses for given UserID, but does not load licenses in internal metadata object
    ''' </summary>
    ''' <remarks>Does not check date validity</remarks>
    Public Function GetAllUserLicenses(ByVal UserID As Long) As DataTable

        ' Reads assignments straight from the database. Nothing is parsed, refreshed or filtered,
        ' and License5MetaData is not touched. UserID is written into the query text.
        Dim vSQL As String = StringDecoder.Decode("ᒼᒮᒵᒮᒬᒽᒉᒓᒉᒯᒻᒸᒶᒉᓟᓠᒵᓒᓌᓎᓗᓜᓎᓜᒉᓀᒱᒮᒻᒮᒉᒲᒭᒉᒲᒷᒑᒼᒮᒵᒮᒬᒽᒉᒵᓒᓌᓎᓗᓜᓎᒲᒭᒉᒯᒻᒸᒶᒉ") & _UserCredentials.EntitiesDatabase & StringDecoder.Decode("ᒗᒗᓟᓠᒾᓜᓎᓛᒵᓒᓌᓎᓗᓜᓎᒪᓜᓜᓒᓐᓗᓖᓎᓗᓝᒉᓀᒱᒮᒻᒮᒉᒾᓜᓎᓛᒲᒭᒦ") & UserID & StringDecoder.Decode("ᒒᒉᒸᒻᒭᒮᒻᒉᒫᓂᒉᒽᓢᓙᓎ")

        Return _DataAction.GetDataTable(vSQL, IZalleviaDataAction.DSLCacheSetting.BypassCache)

    End Function

    ''' <summary>
    ''' Counts the parsed licenses of one LicenseType in the result of a fixed database call,
    ''' grouped by package type, mode and access. It returns a table of count, access name and mode
    ''' name, or Nothing when the call returns no rows.
    ''' </summary>
    Public Function GetAllAvailableLicensesByType(ByVal tLicenseType As License5MetaData.LicenseType, Optional ByVal UserID As Integer = 0) As DataTable

        Dim vSQL As String
        vSQL = StringDecoder.Decode("ᒮᓁᒮᒬᒉᓜᓙᒰᓎᓝᒪᓟᓊᓒᓕᓊᓋᓕᓎᒵᓒᓌᓎᓗᓜᓎᓜᒫᓢᒽᓢᓙᓎᒉ")
        ' Only ClientAccess and Module add a quoted type argument. Any other type leaves that
        ' argument out, so the call runs with the UserID alone.
        Select Case tLicenseType
            Case License5MetaData.LicenseType.ClientAccess
                vSQL = String.Concat(vSQL, StringDecoder.Decode("ᒐ"), License5MetaData.LicenseType.ClientAccess.ToString, StringDecoder.Decode("ᒐ"))

            Case License5MetaData.LicenseType.Module
                vSQL = String.Concat(vSQL, StringDecoder.Decode("ᒐ"), License5MetaData.LicenseType.Module.ToString, StringDecoder.Decode("ᒐ"))

        End Select

        ' UserID defaults to 0 and is always appended as the last argument.
        vSQL = String.Concat(vSQL, StringDecoder.Decode("ᒕᒉ"), CStr(UserID))

        Dim h As New Dictionary(Of String, LicenseGroup)
        Dim dtLicenses As DataTable = _DataAction.GetDataTable(vSQL, IZalleviaDataAction.DSLCacheSetting.BypassCache)
        Dim valKeyInfo As License5MetaData.LicenseKeyInfo
        Dim dtAvailableLicenses As DataTable
        Dim nCntr As Integer
        Dim sMode As String
        Dim sKeyMode As String
        Dim sHK As String
        Dim lc As LicenseGroup
        Dim lcTemp As LicenseGroup
        Dim sLicenseKey As String
        Dim r As DataRow
        Dim sNames() As String

        If Not dtLicenses Is Nothing AndAlso dtLicenses.Rows.Count > 0 Then
            For nCntr = dtLicenses.Rows.Count - 1 To 0 Step -1
                r = dtLicenses.Rows(nCntr)

                If Not IsDBNull(r(StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᒴᓎᓢ"))) AndAlso (r(StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᒴᓎᓢ")).ToString.Trim.Length > 0) Then
                    valKeyInfo = License5MetaData.Instance.ParseLicenseKey(r(StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᒴᓎᓢ")).ToString)

                    If Not valKeyInfo Is Nothing Then

                        sKeyMode = License5MetaData.Instance.GetValidationKeyMode(r(StringDecoder.Decode("ᒿᓊᓕᓒᓍᓊᓝᓒᓘᓗᒴᓎᓢ")).ToString)
                        ' Mode comes from the validation key when it has one, otherwise from the
                        ' license key. This is the same rule GetLicenseTableEx uses for its mode
                        ' column.
                        sMode = IIf(sKeyMode <> "", sKeyMode, valKeyInfo.LicenseMode.ToString).ToString

                        ' Licenses of any other type in the result are skipped, as are rows with
                        ' blank or unparsable keys.
                        If valKeyInfo.LicenseType = tLicenseType Then
                            sNames = New String() {valKeyInfo.LicensePackageType, StringDecoder.Decode("ᓥ"), sMode, StringDecoder.Decode("ᓥ"), valKeyInfo.LicenseAccess.ToString}
                            ' The group key joins package type, mode and access with a separator.
                            ' Two packages with the same mode and access therefore form separate
                            ' groups, and so separate output rows with identical access and mode.
                            sHK = String.Concat(sNames)

                            If Not h.ContainsKey(sHK) Then
                                lc = New LicenseGroup
                                lc.LicenseModeName = valKeyInfo.LicenseMode.ToString
                                ' Overwrites the value set on the previous line, so the group
                                ' carries the effective mode from sMode.
                                lc.LicenseModeName = sMode
                                lc.LicenseTypeName = valKeyInfo.LicenseType.ToString
                                lc.LicenseAccessName = valKeyInfo.LicenseAccess.ToString
                                lc.Count = 1

                                h.Add(sHK, lc)
                            Else
                                ' LicenseGroup is a Structure, so h(sHK) returns a copy. The
                                ' incremented copy must be stored back, or the count would stay at
                                ' 1.
                                lcTemp = h(sHK)
                                lcTemp.Count += 1
                                h(sHK) = lcTemp
                            End If
                        End If
                    End If
                End If
                r = Nothing
            Next
            ' Only count, access and mode are output. Package type and LicenseTypeName feed the
            ' grouping but are not returned.
            dtAvailableLicenses = New DataTable
            dtAvailableLicenses.Columns.Add(StringDecoder.Decode("ᒬᓘᓞᓗᓝ"), GetType(Integer))
            dtAvailableLicenses.Columns.Add(StringDecoder.Decode("ᒪᓌᓌᓎᓜᓜ"), GetType(String))
            dtAvailableLicenses.Columns.Add(StringDecoder.Decode("ᒶᓘᓍᓎ"), GetType(String))
            Dim RowArray As Object()

            ' Output rows follow the dictionary's enumeration order, not the order of the source
            ' rows.
            For Each sLicenseKey In h.Keys
                lcTemp = h(sLicenseKey)
                RowArray = New Object() {lcTemp.Count, lcTemp.LicenseAccessName, lcTemp.LicenseModeName}
                dtAvailableLicenses.Rows.Add(RowArray)

            Next
            Return dtAvailableLicenses
        End If
        Return Nothing

    End Function

    ''' <summary>
    ''' Returns TRUE if given Assetkey is licensed, otherwise FALSE
    ''' </summary>
    ''' <param name="AssetKey">The assetkey to check</param>
    ''' <param name="oEntity">For UI-Related Assets, this is the object to check, such as an entity object</param>
    ''' <remarks>This function checks whether the passed in Assetkey is licensed based on the current user's assigned
    ''' licenses. If it is not, an extended asset key (base, object key and identifier, separated by a delimiter)
    ''' is checked against the given object.</remarks>
    Public Function IsLicensed(ByVal AssetKey As String, Optional ByVal oEntity As Object = Nothing) As Boolean

        Dim bReturn As Boolean

        ' Quick check...if current user is admin, then return true as admin always
        ' has permissions
        If License5MetaData.Instance.Type = License5MetaData.LicenseType.SystemAdministrator Then

            Return True
        End If

        ' The primary path looks up the asset key as given among the features enabled by the
        ' loaded licenses, so GetUserLicenses must have run first.
        bReturn = License5MetaData.Instance.IsFeatureEnabled(AssetKey)

        If Not bReturn Then
            ' license not found, so check for extended permissions on objects
            Dim oIdentifier As String
            Dim AssetKeyBase As String
            Dim sObjectKey As String
            Dim AssetType As String
            Dim nPos As Integer

            ' Extended keys have three parts separated by a fixed delimiter character. For a key
            ' X·Y·Z, where · is the delimiter, nPos is 2 and the second delimiter is at position
            ' 4. So sObjectKey is Y, AssetType is X·Y and oIdentifier is Z.
            nPos = InStr(AssetKey, StringDecoder.Decode("ᓈ"))

            If nPos > 0 Then
                AssetKeyBase = Mid(AssetKey, 1, (nPos - 1))
            End If

            ' look for a second delimiter; if it is found,
            ' parse out the next chunk to find the type
            If InStr(nPos + 1, AssetKey, StringDecoder.Decode("ᓈ")) > 0 Then
                sObjectKey = Mid(AssetKey, nPos + 1, InStr(nPos + 1, AssetKey, StringDecoder.Decode("ᓈ")) - nPos - 1)
                AssetType = Mid(AssetKey, 1, InStr(nPos + 1, AssetKey, StringDecoder.Decode("ᓈ")) - 1)
                oIdentifier = Mid(AssetKey, InStr(nPos + 1, AssetKey, StringDecoder.Decode("ᓈ")) + 1)

                ' The identifier must be one of three fixed words, compared in lowercase. Anything
                ' else returns False immediately.
                Select Case oIdentifier.ToLower
                    Case StringDecoder.Decode("ᓞᓙᓍᓊᓝᓎ"), StringDecoder.Decode("ᓜᓊᓟᓎ"), StringDecoder.Decode("ᓍᓎᓕᓎᓝᓎ")

                    Case Else
                        ' invalid type, so short circuit the evaluation
                        Return False

                End Select


                ' convert to lower for compare
                Dim sType As String = AssetType.ToLower
                ' AssetType (the base plus the object key) is matched against two fixed values. A
                ' match with no entity passed returns True, and a match with an entity defers to
                ' the ownership checks. No match leaves the result False.
                Select Case sType
                    Case StringDecoder.Decode("ᒟᒚᒠᓈᒯᓘᓛᓖᒉᒽᓎᓖᓙᓕᓊᓝᓎᓜ").ToLower
                        If Not oEntity Is Nothing Then
                            bReturn = IsEntityEditableByUser(oEntity)
                        Else
                            bReturn = True
                        End If

                    Case StringDecoder.Decode("ᒟᒝᒝᓈᒭᓊᓜᓑᓋᓘᓊᓛᓍᓜ").ToLower
                        If Not oEntity Is Nothing Then
                            bReturn = IsViewEnabledForUser(oEntity)
                        Else
                            bReturn = True
                        End If
                End Select
            End If
        End If

        Return bReturn

    End Function

    ''' <summary>
    ''' Checks whether the given generic entity is available to the current user
    ''' </summary>
    ''' <param name="oEntity">Generic Entity</param>
    ''' <remarks>Will return False if the entity is not a generic entity.</remarks>
    Private Function IsViewEnabledForUser(ByVal oEntity As Object) As Boolean
        ' Returns True only when the entity's fixed scope field, lowercased, equals a fixed word
        ' and its user ID field equals the credentials' ZalleviaUserID. Any exception inside the
        ' Try, such as a missing field or a non-numeric ID, yields False.
        Dim e As MitaNexBase = CType(oEntity, MitaNexBase)

        Try
            If e.GetValue(StringDecoder.Decode("ᒾᓜᓊᓐᓎᒼᓌᓘᓙᓎ")).ToString.ToLower = StringDecoder.Decode("ᓞᓜᓎᓛ") AndAlso CLng(e.GetValue(StringDecoder.Decode("ᒾᓜᓎᓛᒲᒭ"))) = e.UserCredentials.ZalleviaUserID Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Applies the same test as IsViewEnabledForUser, but for the edit asset type. It is a separate
    ''' method, so changing one does not change the other.
    ''' </summary>
    Private Function IsEntityEditableByUser(ByVal oEntity As Object) As Boolean
        Dim e As MitaNexBase = CType(oEntity, MitaNexBase)

        Try
            If e.GetValue(StringDecoder.Decode("ᒾᓜᓊᓐᓎᒼᓌᓘᓙᓎ")).ToString.ToLower = StringDecoder.Decode("ᓞᓜᓎᓛ") AndAlso CLng(e.GetValue(StringDecoder.Decode("ᒾᓜᓎᓛᒲᒭ"))) = e.UserCredentials.ZalleviaUserID Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns a message indicating the licenses that expire within 14 days across all of the user's licenses
    ''' </summary>
    ''' <returns>A message listing the licenses that expire within 14 days. Returns "" if there are none or if the licensemode is permanent.</returns>
    ''' <remarks>This method should be utilized after a call to GetUserLicenses which loads the user's licenses.</remarks>
    Public Function PendingExpiration() As String
        Dim drl As DataRow
        Dim dtLicenseExpiration As DateTime
        Dim Message As String
        ' loop through all user licenses for given user to determine
        ' if any will be expiring within the next 14 days.

        If Not m_LastLicenses Is Nothing AndAlso m_LastLicenses.Rows.Count > 0 Then
            Message = String.Empty

            For Each drl In m_LastLicenses.Rows

                ' Permanent licenses and rows with a null or blank expiry are skipped. The mode
                ' text is compared, trimmed, against the enum name with case-sensitive string
                ' equality.
                If drl(StringDecoder.Decode("ᒶᓘᓍᓎ")).ToString.Trim <> License5MetaData.LicenseMode.Permanent.ToString AndAlso Not IsDBNull(drl(StringDecoder.Decode("ᒭᓊᓝᓎᒮᓡᓙᓒᓛᓎᓜ"))) AndAlso drl(StringDecoder.Decode("ᒭᓊᓝᓎᒮᓡᓙᓒᓛᓎᓜ")).ToString.Trim.Length > 0 Then

                    ' CDate parses with the current culture, so the stored expiry text must be in
                    ' a form that culture accepts.
                    dtLicenseExpiration = CDate(drl(StringDecoder.Decode("ᒭᓊᓝᓎᒮᓡᓙᓒᓛᓎᓜ")).ToString.Trim)

                    ' see if this license expires within 14 days
                    If dtLicenseExpiration.Subtract(DateTime.UtcNow).Days <= 14 Then

                        ' license will expire in <= 14 days, so add to message
                        If Message.Length > 0 Then
                            ' Each entry goes on its own line, with no trailing newline.
                            Message = Message & Environment.NewLine
                        End If
                        ' Each line combines access, type and the expiry's short date in the
                        ' current culture.
                        Message = String.Concat(Message, StringDecoder.Decode("ᓂᓘᓞᓛᒉ"), drl(StringDecoder.Decode("ᒪᓌᓌᓎᓜᓜ")).ToString.Trim, StringDecoder.Decode("ᒉ"), drl(StringDecoder.Decode("ᒽᓢᓙᓎ")).ToString.Trim, StringDecoder.Decode("ᒉᒵᓒᓌᓎᓗᓜᓎᒉᓠᓒᓕᓕᒉᓎᓡᓙᓒᓛᓎᒉᓘᓗᒉ"), dtLicenseExpiration.Date.ToShortDateString)
                    End If
                End If
            Next
            Return Message
        End If

        Return String.Empty

    End Function


    ''' <summary>
    ''' Returns True when the fixed check query yields any row, which GetUserLicenses treats as a
    ''' reason to refuse the login. A failing query is published and counts as False.
    ''' </summary>
    Private Function HasNoUnauthorizedUsersCheck() As Boolean
        Try
            Dim dt As DataTable

            Dim vSQL As String = StringDecoder.Decode("ᒼᒮᒵᒮᒬᒽᒉᒬᒸᒾᒷᒽᒑᒓᒒᒉᒯᒻᒸᒶᒉᓟᓠᒵᓒᓌᓎᓗᓜᓎᓜᒉᒰᒻᒸᒾᒹᒉᒫᓂᒉᒵᓒᓌᓎᓗᓜᓎᒴᓎᓢᒉᒱᒪᒿᒲᒷᒰᒉᒬᒸᒾᒷᒽᒑᒓᒒᒉᒧᒚ")

            dt = _DataAction.GetDataTable(vSQL, IZalleviaDataAction.DSLCacheSetting.BypassCache)

            If (dt.Rows.Count > 0) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ExceptionManager.Publish(New LicensingManagerException(ex.Message, ex.InnerException))
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Returns True when the assignment query for userId returns any row. The query reads the
    ''' assignment table of EntitiesDatabase twice: once for the outer rows and once in the inner
    ''' query filtered by userId.
    ''' </summary>
    Private Function HasInactiveUserAssignment(ByVal userId As Long) As Boolean
        Try
            Dim dt As DataTable
            Dim vSQL As String
            vSQL = String.Concat(StringDecoder.Decode("ᒼᒮᒵᒮᒬᒽᒉᒬᓘᓞᓗᓝᒑᓞᓕᓊᒗᒵᓒᓌᓎᓗᓜᓎᒲᒭᒒᒉᒯᒻᒸᒶᒉ"), _UserCredentials.EntitiesDatabase, StringDecoder.Decode("ᒗᒗᓟᓠᒾᓜᓎᓛᒵᓒᓌᓎᓗᓜᓎᒪᓜᓜᓒᓐᓗᓖᓎᓗᓝᒉᓞᓕᓊᒉᒉᓀᒱᒮᒻᒮᒉᓞᓕᓊᒗᒵᓒᓌᓎᓗᓜᓎᒲᒭᒉᒲᒷᒉᒉᒉᒉᒉᒉᒉᒉᒑᒼᒮᒵᒮᒬᒽᒉᓞᓕᓊᒛᒗᒵᓒᓌᓎᓗᓜᓎᒲᒭᒉᒯᒻᒸᒶᒉ"), _UserCredentials.EntitiesDatabase, StringDecoder.Decode("ᒗᒗᓟᓠᒾᓜᓎᓛᒵᓒᓌᓎᓗᓜᓎᒪᓜᓜᓒᓐᓗᓖᓎᓗᓝᒉᓞᓕᓊᒛᒉᒉᒉᒉᒉᒉᒉᒉᒉᓀᒱᒮᒻᒮᒉᓞᓕᓊᒛᒗᒾᓜᓎᓛᒲᒭᒉᒦᒉ"), CStr(userId), StringDecoder.Decode("ᒒᒉᒉᒪᒷᒭᒉᓞᓕᓊᒗᒼᓝᓊᓛᓝᒭᓊᓝᓎᒥᒦᒰᒮᒽᒾᒽᒬᒭᒪᒽᒮᒑᒒᒉᒉᒪᒷᒭᒉᒑᒲᒼᒷᓞᓕᓕᒑᓞᓕᓊᒗᒮᓗᓍᒭᓊᓝᓎᒕᒐᒐᒒᒦᒐᒐᒉᒸᒻᒉᓞᓕᓊᒗᒮᓗᓍᒭᓊᓝᓎᒦᒙᒉᒸᒻᒉᓞᓕᓊᒗᒮᓗᓍᒭᓊᓝᓎᒧᒦᒰᒮᒽᒾᒽᒬᒭᒪᒽᒮᒑᒒᒒᒉᒉᒰᒻᒸᒾᒹᒉᒫᓂᒉᓞᓕᓊᒗᒵᓒᓌᓎᓗᓜᓎᒲᒭᒉᒱᒪᒿᒲᒷᒰᒉᒬᒸᒾᒷᒽᒑᒓᒒᒉᒧᒚ"))

            dt = _DataAction.GetDataTable(vSQL, IZalleviaDataAction.DSLCacheSetting.BypassCache)
            ' A Nothing table reaches the Throw below, but the Catch publishes that exception and
            ' returns False, so callers never see it.
            If dt IsNot Nothing Then
                If (dt.Rows.Count > 0) Then
                    Return True
                Else
                    Return False
                End If
            End If
            Throw New LicensingManagerInactiveZalleviaUserLicenseAssignmentException
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Looks up the user row in EntitiesDatabase with caching enabled, then compares one trimmed,
    ''' uppercased column with a fixed value. A missing user row throws
    ''' LicensingManagerNoUserLicenseException, which GetUserLicenses does not catch.
    ''' </summary>
    Private Function IsCurrentDBUserAdministrator(ByVal userId As Long) As Boolean
        Dim dt As DataTable

        Dim vSQL As String = StringDecoder.Decode("ᒼᒮᒵᒮᒬᒽᒉᒾᓜᓎᓛᒲᒭᒉᒯᒻᒸᒶᒉ") & _UserCredentials.EntitiesDatabase & StringDecoder.Decode("ᒗᒗᓟᓠᒾᓜᓎᓛᓜᒉᓀᒱᒮᒻᒮᒉᒲᒭᒦ") & CStr(userId)

        dt = _DataAction.GetDataTable(vSQL, IZalleviaDataAction.DSLCacheSetting.UseCache)

        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            If CStr(dt.Rows(0)(StringDecoder.Decode("ᒾᓜᓎᓛᒲᒭ"))).Trim.ToUpper = StringDecoder.Decode("ᒼᒪ") Then
                Return True
            End If
            Return False
        End If
        Throw New LicensingManagerNoUserLicenseException
    End Function

    ''' <summary>
    ''' Assigns a specific license to the given user, if it is available. Then activates the license.
    ''' </summary>
    ''' <param name="UserID">The user id of the user to be assigned a license</param>
    ''' <param name="sMode">The mode of the license</param>
    ''' <param name="sAccess">The access of the license assigned</param>
    ''' <returns>True indicates success</returns>
    Public Function AssignAndActivateUserLicense(ByVal UserID As Long, ByVal sMode As String, ByVal sAccess As String) As Boolean
        ' Passes Nothing as the exclusion list, which the full overload treats like an empty list.
        Return AssignAndActivateUserLicense(UserID, sMode, sAccess, Nothing)
    End Function

    ''' <summary>
    ''' Assigns a specific license to the given user, if it is available. Then activates the license.
    ''' </summary>
    ''' <param name="UserID">The user id of the user to be assigned a license</param>
    ''' <param name="sMode">The mode of the license</param>
    ''' <param name="sAccess">The access of the license assigned</param>
    ''' <param name="ExcludeLicensePackagesList">A comma-separated list of license packages whose licenses will not be considered for a match</param>
    ''' <returns>True indicates success</returns>
    Public Function AssignAndActivateUserLicense(ByVal UserID As Long, ByVal sMode As String, ByVal sAccess As String, ByVal ExcludeLicensePackagesList As String) As Boolean
        ' Passes an empty TransactionID, so the queries and the save run outside any caller
        ' transaction.
        Return AssignAndActivateUserLicense(UserID, sMode, sAccess, ExcludeLicensePackagesList, String.Empty)
    End Function

    ''' <summary>
    ''' Assigns a specific license to the given user, if it is available. Then activates the license.
    ''' </summary>
    ''' <param name="UserID">The user id of the user to be assigned a license</param>
    ''' <param name="sMode">The mode of the license</param>
    ''' <param name="sAccess">The access of the license assigned</param>
    ''' <param name="ExcludeLicensePackagesList">A comma-separated list of license packages whose licenses will not be considered for a match</param>
    ''' <param name="TransactionID">Specify transactionid to use if the assignment is to be called within an existing transaction</param>
    ''' <returns>True indicates success</returns>
    Public Function AssignAndActivateUserLicense(ByVal UserID As Long, ByVal sMode As String, ByVal sAccess As String, ByVal ExcludeLicensePackagesList As String, ByVal TransactionID As String) As Boolean

        ' Finds one available license record matching access and mode, optionally renews its
        ' expiry and validation key, then records the assignment through a stored procedure. It
        ' returns False when nothing matches or on any error, and errors are published, never
        ' rethrown. TransactionID must not be Nothing, because its Length is read.
        Dim bReturn As Boolean = True
        Try

            Dim dtFirstResult, dtSecondResult, dtSearchResult As DataTable
            Dim sql As String
            Dim sNetLicenserIDClause As String
            Dim oExpiration As DateTime
            Dim expirationcomparisonDate As DateTime
            Dim bUpdateLicense As Boolean
            Dim UserLicenseAssignment As System.Data.IDataParameter()
            Dim NewDate As Date
            Dim nDays As Int32
            Dim ent As ZalleviaApplication
            Dim oGE As MitaNexBase
            Dim strErrorMessage, strTransactionID, strNewLicenseExpirationDate, strLicenseValidationKey As String
            Dim ex As Exception

            dtSearchResult = Nothing

            ' The exclusion list is inserted verbatim into a fixed clause, so it must already be a
            ' valid comma-separated list of package IDs.
            If ExcludeLicensePackagesList IsNot Nothing AndAlso ExcludeLicensePackagesList.Length > 0 Then
                sNetLicenserIDClause = String.Concat(StringDecoder.Decode("ᒉᒵᓒᓌᓎᓗᓜᓎᒹᓊᓌᓔᓊᓐᓎᒲᒭᒉᒷᒸᒽᒉᒲᒷᒉᒑ"), ExcludeLicensePackagesList, StringDecoder.Decode("ᒒ"))
            Else
                sNetLicenserIDClause = String.Empty
            End If

            ' Unauthorized requests match on access only, ignoring mode, and take the first row of
            ' a fixed ordering.
            If sMode = License5MetaData.LicenseMode.Unauthorized.ToString Then

                sql = String.Concat(StringDecoder.Decode("ᒼᒮᒵᒮᒬᒽᒉᒽᒸᒹᒉᒚᒉᒓᒕᒉᒰᓎᓝᒾᒽᒬᒭᓊᓝᓎᒑᒒᒉᓊᓜᒉᒾᒽᒬᒼᓝᓊᓛᓝᒭᓊᓝᓎᒉᒯᒻᒸᒶᒉ"), _UserCredentials.UsersDatabase, StringDecoder.Decode("ᒗᒗᓟᓠᒾᓗᓊᓜᓜᓒᓐᓗᓎᓍᒾᓜᓎᓛᒵᓒᓌᓎᓗᓜᓎᓜᒉᒉᓀᒱᒮᒻᒮᒉᒪᓌᓌᓎᓜᓜᒉᒦᒉᒐ"), sAccess, StringDecoder.Decode("ᒐᒉ"))
                If sNetLicenserIDClause.Length > 0 Then
                    sql = String.Concat(sql, StringDecoder.Decode("ᒉᒪᒷᒭᒉ"), sNetLicenserIDClause)
                End If

                sql &= StringDecoder.Decode("ᒉᒸᒻᒭᒮᒻᒉᒫᓂᒉᒶᒸᒭᒮ")
                If TransactionID.Length > 0 Then
                    dtSearchResult = _DataAction.GetDataTable(sql, IZalleviaDataAction.DSLCacheSetting.BypassCache, TransactionID)
                Else
                    dtSearchResult = _DataAction.GetDataTable(sql, IZalleviaDataAction.DSLCacheSetting.BypassCache)
                End If

            ElseIf sMode = License5MetaData.LicenseMode.Permanent.ToString Then

                ' Permanent requests match both access and mode with no ordering, so the database
                ' decides which matching row comes first.
                sql = String.Concat(StringDecoder.Decode("ᒼᒮᒵᒮᒬᒽᒉᒽᒸᒹᒉᒚᒉᒓᒕᒉᒰᓎᓝᒾᒽᒬᒭᓊᓝᓎᒑᒒᒉᓊᓜᒉᒾᒽᒬᒼᓝᓊᓛᓝᒭᓊᓝᓎᒉᒯᒻᒸᒶᒉ"), _UserCredentials.UsersDatabase, StringDecoder.Decode("ᒗᒗᓟᓠᒾᓗᓊᓜᓜᓒᓐᓗᓎᓍᒾᓜᓎᓛᒵᓒᓌᓎᓗᓜᓎᓜᒉᒉᓀᒱᒮᒻᒮᒉᒪᓌᓌᓎᓜᓜᒉᒦᒉᒐ"), sAccess, StringDecoder.Decode("ᒐᒉᒉᒪᒷᒭᒉᒶᓘᓍᓎᒉᒦᒉᒐ"), sMode, StringDecoder.Decode("ᒐᒉ"))
                If sNetLicenserIDClause.Length > 0 Then
                    sql = String.Concat(sql, StringDecoder.Decode("ᒉᒪᒷᒭᒉ"), sNetLicenserIDClause)
                End If

                If TransactionID.Length > 0 Then
                    dtSearchResult = _DataAction.GetDataTable(sql, IZalleviaDataAction.DSLCacheSetting.BypassCache, TransactionID)
                Else
                    dtSearchResult = _DataAction.GetDataTable(sql, IZalleviaDataAction.DSLCacheSetting.BypassCache)
                End If

            Else
                ' Other modes run the same filter twice with two different orderings, then choose
                ' between the two first rows below.
                sql = String.Concat(StringDecoder.Decode("ᒼᒮᒵᒮᒬᒽᒉᒽᒸᒹᒉᒚᒉᒓᒕᒉᒰᓎᓝᒾᒽᒬᒭᓊᓝᓎᒑᒒᒉᓊᓜᒉᒾᒽᒬᒼᓝᓊᓛᓝᒭᓊᓝᓎᒉᒯᒻᒸᒶᒉ"), _UserCredentials.UsersDatabase, StringDecoder.Decode("ᒗᒗᓟᓠᒾᓗᓊᓜᓜᓒᓐᓗᓎᓍᒾᓜᓎᓛᒵᓒᓌᓎᓗᓜᓎᓜᒉᒉᓀᒱᒮᒻᒮᒉᒪᓌᓌᓎᓜᓜᒉᒦᒉᒐ"), sAccess, StringDecoder.Decode("ᒐᒉᒉᒪᒷᒭᒉᒶᓘᓍᓎᒉᒦᒉᒐ"), sMode, StringDecoder.Decode("ᒐᒉ"))
                If sNetLicenserIDClause.Length > 0 Then
                    sql = String.Concat(sql, StringDecoder.Decode("ᒉᒪᒷᒭᒉ"), sNetLicenserIDClause)
                End If

                sql &= StringDecoder.Decode("ᒉᒸᒻᒭᒮᒻᒉᒫᓂᒉᒭᓊᓝᓎᒮᓡᓙᓒᓛᓎᓜᒉᒭᒮᒼᒬ")
                If TransactionID.Length > 0 Then
                    dtFirstResult = _DataAction.GetDataTable(sql, IZalleviaDataAction.DSLCacheSetting.BypassCache, TransactionID)
                Else
                    dtFirstResult = _DataAction.GetDataTable(sql, IZalleviaDataAction.DSLCacheSetting.BypassCache)
                End If

                ' The first ordering's result is used whenever it has rows, though the second
                ' result may replace it.
                If dtFirstResult.Rows IsNot Nothing AndAlso dtFirstResult.Rows.Count > 0 Then
                    dtSearchResult = dtFirstResult
                End If

                sql = String.Concat(StringDecoder.Decode("ᒼᒮᒵᒮᒬᒽᒉᒽᒸᒹᒉᒚᒉᒓᒕᒉᒰᓎᓝᒾᒽᒬᒭᓊᓝᓎᒑᒒᒉᓊᓜᒉᒾᒽᒬᒼᓝᓊᓛᓝᒭᓊᓝᓎᒉᒯᒻᒸᒶᒉ"), _UserCredentials.UsersDatabase, StringDecoder.Decode("ᒗᒗᓟᓠᒾᓗᓊᓜᓜᓒᓐᓗᓎᓍᒾᓜᓎᓛᒵᓒᓌᓎᓗᓜᓎᓜᒉᒉᓀᒱᒮᒻᒮᒉᒪᓌᓌᓎᓜᓜᒉᒦᒉᒐ"), sAccess, StringDecoder.Decode("ᒐᒉᒉᒪᒷᒭᒉᒶᓘᓍᓎᒉᒦᒉᒐ"), sMode, StringDecoder.Decode("ᒐᒉ"))
                If sNetLicenserIDClause.Length > 0 Then
                    sql = String.Concat(sql, StringDecoder.Decode("ᒉᒪᒷᒭᒉ"), sNetLicenserIDClause)
                End If

                sql &= StringDecoder.Decode("ᒉᒸᒻᒭᒮᒻᒉᒫᓂᒉᒭᓊᓢᓜᒿᓊᓕᓒᓍᒉᒭᒮᒼᒬ")
                If TransactionID.Length > 0 Then
                    dtSecondResult = _DataAction.GetDataTable(sql, IZalleviaDataAction.DSLCacheSetting.BypassCache, TransactionID)
                Else
                    dtSecondResult = _DataAction.GetDataTable(sql, IZalleviaDataAction.DSLCacheSetting.BypassCache)
                End If

                If dtSecondResult.Rows IsNot Nothing AndAlso dtSecondResult.Rows.Count > 0 Then
                    ' The second result wins when the first is empty or its first row has no
                    ' expiry. Otherwise it wins when that expiry is earlier than UTC now plus the
                    ' second row's days-valid: a record expiring in 10 days loses to one granting
                    ' 30 days.
                    If dtFirstResult.Rows Is Nothing OrElse dtFirstResult.Rows.Count = 0 OrElse IsDBNull(dtFirstResult.Rows(0)(StringDecoder.Decode("ᒭᓊᓝᓎᒮᓡᓙᓒᓛᓎᓜ"))) Then
                        dtSearchResult = dtSecondResult
                    Else
                        If Not IsDBNull(dtFirstResult.Rows(0)(StringDecoder.Decode("ᒭᓊᓝᓎᒮᓡᓙᓒᓛᓎᓜ"))) Then
                            ' CDate parses the stored expiry text with the current culture.
                            oExpiration = CDate(dtFirstResult.Rows(0)(StringDecoder.Decode("ᒭᓊᓝᓎᒮᓡᓙᓒᓛᓎᓜ")).ToString)
                        End If
                        expirationcomparisonDate = Date.UtcNow.AddDays(CInt(dtSecondResult.Rows(0)(StringDecoder.Decode("ᒭᓊᓢᓜᒿᓊᓕᓒᓍ"))))
                        If oExpiration < expirationcomparisonDate Then
                            dtSearchResult = dtSecondResult
                        End If

                    End If
                End If

            End If


            If Not dtSearchResult Is Nothing AndAlso dtSearchResult.Rows.Count > 0 Then
                bUpdateLicense = False

                ' Unauthorized and Permanent matches skip the record update, but both still reach
                ' the assignment call below.
                If sMode = License5MetaData.LicenseMode.Unauthorized.ToString Then
                    ' don't update since record already set as unauthorized
                ElseIf sMode <> License5MetaData.LicenseMode.Permanent.ToString Then
                    ' A positive days-valid starts a fresh period from UTC now. Zero or a negative
                    ' value keeps the record's stored expiry.
                    nDays = CInt(dtSearchResult.Rows(0)(StringDecoder.Decode("ᒭᓊᓢᓜᒿᓊᓕᓒᓍ")).ToString)
                    If nDays > 0 Then
                        NewDate = Date.UtcNow.AddDays(nDays)
                    Else
                        NewDate = CDate(dtSearchResult.Rows(0)(StringDecoder.Decode("ᒭᓊᓝᓎᒮᓡᓙᓒᓛᓎᓜ")))
                    End If
                    bUpdateLicense = True
                End If

                If bUpdateLicense Then

                    ' The license record is loaded as an entity so the new expiry and the
                    ' re-encrypted validation key are saved together under one transaction.
                    ent = New ZalleviaApplication(_UserCredentials)
                    oGE = ent.GetEntityObject(StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᓜ"), CInt(dtSearchResult.Rows(0)(StringDecoder.Decode("ᒲᒭ"))))

                    strErrorMessage = String.Empty
                    Try
                        strTransactionID = String.Empty
                        ' Joins the caller's transaction when TransactionID is set. The returned
                        ' ID is the one passed to Save.
                        strTransactionID = oGE.BeginTransaction(TransactionID)

                        strLicenseValidationKey = dtSearchResult.Rows(0)(StringDecoder.Decode("ᒿᓊᓕᓒᓍᓊᓝᓒᓘᓗᒴᓎᓢ")).ToString()
                        ' The date is written as month, day and year without zero padding, joined
                        ' by a fixed separator. AuthorizeExistingLicenses and GetAuthCodeEx build
                        ' their date text the same way.
                        strNewLicenseExpirationDate = NewDate.Month.ToString() & StringDecoder.Decode("ᒘ") & CStr(NewDate.Day) & StringDecoder.Decode("ᒘ") & CStr(NewDate.Year)

                        ' The validation key is re-encrypted with the new expiry so the key and
                        ' the expiry column agree. Otherwise GetLicenseTableEx would later rewrite
                        ' the column from the key.
                        strLicenseValidationKey = License5MetaData.Instance.ReEncryptWithExpiry(strLicenseValidationKey, strNewLicenseExpirationDate)
                        oGE.SetValue(StringDecoder.Decode("ᒭᓊᓝᓎᒮᓡᓙᓒᓛᓎᓜ"), License5MetaData.ParseLicenseKeyDate(strNewLicenseExpirationDate))
                        oGE.SetValue(StringDecoder.Decode("ᒿᓊᓕᓒᓍᓊᓝᓒᓘᓗᒴᓎᓢ"), strLicenseValidationKey)

                        If oGE.Save(False, strErrorMessage, strTransactionID) Then
                            bReturn = True
                        Else
                            bReturn = False
                            Throw New Exception(String.Concat(StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᒉᒶᓊᓗᓊᓐᓎᓛᒉᓏᓊᓒᓕᓎᓍᒉᓝᓘᒉᓜᓎᓝᒉᒮᓡᓙᓒᓛᓊᓝᓒᓘᓗᒉᒭᓊᓝᓎᒉᓘᓏᒉᒪᓜᓜᓒᓐᓗᓎᓍᒉᒵᓒᓌᓎᓗᓜᓎᒗᒉ"), strErrorMessage))
                        End If


                    Catch ex2 As Exception
                        ex = ex2
                        bReturn = False
                        ' The Finally runs first and rolls back, because bReturn is False. The
                        ' exception then reaches the outer Catch, which publishes it and returns
                        ' False before the assignment is made.
                        Throw ex
                    Finally
                        ' Commit or rollback depends only on bReturn, which every failure path
                        ' inside the Try sets to False.
                        If bReturn Then
                            oGE.CommitTransaction()
                        Else
                            oGE.RollbackRecordID()
                        End If
                    End Try
                End If

                ' The assignment procedure runs for every license found here, after the record
                ' update when there is one.
                sql = String.Concat(_UserCredentials.UsersDatabase, StringDecoder.Decode("ᒗᒗᓜᓙᒬᓛᓎᓊᓝᓎᒾᓜᓎᓛᒵᓒᓌᓎᓗᓜᓎᒪᓜᓜᓒᓐᓗᓖᓎᓗᓝ"))
                ' ReDim with an upper bound of 5 gives six slots: an output BigInt, the chosen
                ' row's ID, UserID, a DateTime from the chosen row, a DBNull DateTime and an empty
                ' NVarChar of size -1.
                ReDim UserLicenseAssignment(5)
                UserLicenseAssignment(0) = _DataAction.GetDataParameter(StringDecoder.Decode("ᒩᒲᒭ"), SqlDbType.BigInt)
                UserLicenseAssignment(0).Direction = ParameterDirection.Output
                UserLicenseAssignment(1) = _DataAction.GetDataParameter(StringDecoder.Decode("ᒩᒵᓒᓌᓎᓗᓜᓎᒲᒭ"), SqlDbType.Int, dtSearchResult.Rows(0)(StringDecoder.Decode("ᒲᒭ")))
                UserLicenseAssignment(2) = _DataAction.GetDataParameter(StringDecoder.Decode("ᒩᒾᓜᓎᓛᒲᒭ"), SqlDbType.Int, UserID)
                UserLicenseAssignment(3) = _DataAction.GetDataParameter(StringDecoder.Decode("ᒩᒼᓝᓊᓛᓝᒭᓊᓝᓎ"), SqlDbType.DateTime, dtSearchResult.Rows(0)(StringDecoder.Decode("ᒾᒽᒬᒼᓝᓊᓛᓝᒭᓊᓝᓎ")))
                UserLicenseAssignment(4) = _DataAction.GetDataParameter(StringDecoder.Decode("ᒩᒮᓗᓍᒭᓊᓝᓎ"), SqlDbType.DateTime, DBNull.Value)
                UserLicenseAssignment(5) = _DataAction.GetDataParameter(StringDecoder.Decode("ᒩᒬᓘᓖᓖᓎᓗᓝᓜ"), SqlDbType.NVarChar, -1, "")

                ' Runs inside the caller's transaction when TransactionID is set, otherwise on its
                ' own.
                If TransactionID.Length > 0 Then
                    _DataAction.ExecuteNonQueryParametrized(sql, CommandType.StoredProcedure, UserLicenseAssignment, TransactionID)
                Else
                    _DataAction.ExecuteNonQueryParametrized(sql, CommandType.StoredProcedure, UserLicenseAssignment)
                End If
            Else
                ' did not find available license
                bReturn = False
            End If

            Return bReturn


        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Rewrites the validation key of every license in one package so its SID becomes the current
    ''' instance value, keeping the license number, expiry and mode from the old key. Each row is
    ''' saved in its own transaction. The first failure stops the loop and returns False, leaving
    ''' rows already saved committed.
    ''' </summary>
    Public Function SwitchServerForLicenses(ByVal LicensePackageID As String) As Boolean

        Dim bReturn As Boolean = True

        Try

            Dim dtLicenses As DataTable
            Dim obLicenseInstance As Object
            Dim sLicenseInstance As String
            Dim sLicenseExpiration As String
            Dim row As DataRow
            Dim sMode As String
            Dim sLicenseNumber As String
            Dim ent As ZalleviaApplication
            Dim oGE As MitaNexBase
            Dim strErrorMessage As String
            Dim sValidationKey As String
            Dim ex As Exception

            sLicenseInstance = String.Empty
            ' This is the same instance scalar that GetLicenseTableEx reads. An empty value makes
            ' every rebuilt key carry an empty SID.
            obLicenseInstance = _DataAction.ExecuteScalar(StringDecoder.Decode("ᒼᒮᒵᒮᒬᒽᒉᒩᒩᒼᒮᒻᒿᒮᒻᒷᒪᒶᒮ"), IZalleviaDataAction.DSLCacheSetting.BypassCache).ToString
            If Not IsDBNull(obLicenseInstance) AndAlso obLicenseInstance.ToString.Length > 0 Then
                sLicenseInstance = obLicenseInstance.ToString
            End If

            ' No filtering is applied, so expired licenses and those of other instances are
            ' included. LicensePackageID is inserted into the condition directly.
            dtLicenses = GetLicenseTableEx(False, String.Concat(StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᒹᓊᓌᓔᓊᓐᓎᒲᒭᒉᒦᒉ"), LicensePackageID))


            For Each row In dtLicenses.Rows

                sValidationKey = row(StringDecoder.Decode("ᒿᓊᓕᓒᓍᓊᓝᓒᓘᓗᒴᓎᓢ")).ToString

                ' get mode from validationkey
                sMode = License5MetaData.Instance.GetValidationKeyMode(sValidationKey)
                ' get license expiration from validationkey
                sLicenseExpiration = License5MetaData.Instance.GetValidationKeyExpiry(sValidationKey)
                ' get license number from validationkey
                sLicenseNumber = License5MetaData.Instance.GetValidationKeyLicenseNumber(sValidationKey)
                ' create new validationkey using license number, expiration, license instance and mode
                sValidationKey = License5MetaData.Instance.BuildValidationKeyXml(sLicenseNumber, sLicenseExpiration, sLicenseInstance, sMode)

                ' A new ZalleviaApplication per row loads the license record as an entity by the
                ' row's ID column.
                ent = New ZalleviaApplication(_UserCredentials)
                oGE = ent.GetEntityObject(StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᓜ"), CInt(row(StringDecoder.Decode("ᒲᒭ"))))


                strErrorMessage = String.Empty
                Try

                    oGE.BeginTransaction()

                    oGE.SetValue(StringDecoder.Decode("ᒿᓊᓕᓒᓍᓊᓝᓒᓘᓗᒴᓎᓢ"), sValidationKey)

                    If oGE.Save(False, strErrorMessage) Then
                        bReturn = True
                    Else
                        bReturn = False
                        Throw New Exception(String.Concat(StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᒉᒶᓊᓗᓊᓐᓎᓛᒉᓏᓊᓒᓕᓎᓍᒉᓝᓘᒉᓜᓎᓝᒉᓞᓙᓍᓊᓝᓎᒉᓝᓑᓎᒉᒼᓎᓛᓟᓎᓛᒉᒲᒭᒉᓘᓏᒉᒵᓒᓌᓎᓗᓜᓎᒉ"), oGE.RecordID.ToString, StringDecoder.Decode("ᒗᒉ"), strErrorMessage))
                    End If


                Catch ex2 As Exception
                    ex = ex2
                    bReturn = False
                    ' Rethrown after the Finally rolls back, so the outer Catch publishes it and
                    ' returns False.
                    Throw ex
                Finally
                    If bReturn Then
                        oGE.CommitTransaction()
                    Else
                        oGE.RollbackRecordID()
                    End If
                End Try


            Next

            Return bReturn

        Catch ex As Exception
            ExceptionManager.Publish(ex)

            Return False
        End Try

    End Function

    ''' <summary>
    ''' For each license of a package whose Mode column reads Unauthorized, restores the mode from
    ''' the license key and rebuilds the validation key. Temporary and Trial licenses whose
    ''' assignment lookup returns a positive value also get a new expiry. Rows in any other mode are
    ''' loaded but not saved. The first failure returns False.
    ''' </summary>
    Public Function AuthorizeExistingLicenses(ByVal LicensePackageID As String) As Boolean

        Dim bReturn As Boolean = True

        Try

            Dim dtLicenses As DataTable
            Dim oExpiration As Object
            Dim cgeLicense As MitaNexBase
            Dim vSQL As String
            Dim dr As DataRow
            Dim sValidationKeyType As String
            Dim ent As ZalleviaApplication
            Dim lic As License5MetaData.LicenseKeyInfo
            Dim bAuthorizeUser As Boolean
            Dim strErrorMessage As String
            Dim dExpiry As DateTime
            Dim nValue As Integer
            Dim sLicenseNumber As String
            Dim sTempKey As String
            Dim strSID As String
            Dim sNewValidationKey As String
            Dim ex As Exception

            vSQL = String.Empty
            oExpiration = Nothing

            ' GetLicenseTableEx has already refreshed each row's Mode column from the keys. The
            ' Unauthorized test below therefore sees the validation key's mode whenever the key
            ' has one.
            dtLicenses = GetLicenseTableEx(False, String.Concat(StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᒹᓊᓌᓔᓊᓐᓎᒲᒭᒉᒦᒉ"), LicensePackageID))

            For Each dr In dtLicenses.Rows

                ent = New ZalleviaApplication(_UserCredentials)
                cgeLicense = ent.GetEntityObject(StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᓜ"), CInt(dr(StringDecoder.Decode("ᒲᒭ"))))

                ' calculate new expiration date and validationkey and then update,
                ' determined from the mode value on the record and its key
                lic = License5MetaData.Instance.ParseLicenseKey(dr(StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᒴᓎᓢ")).ToString)
                sValidationKeyType = dr(StringDecoder.Decode("ᒶᓘᓍᓎ")).ToString

                ' Compared case-insensitively. The mode to store then comes from the license key.
                If sValidationKeyType.ToLower = License5MetaData.LicenseMode.Unauthorized.ToString.ToLower Then
                    sValidationKeyType = lic.LicenseMode.ToString
                    bAuthorizeUser = False

                    If sValidationKeyType = License5MetaData.LicenseMode.Temporary.ToString OrElse sValidationKeyType = License5MetaData.LicenseMode.Trial.ToString Then

                        ' Reads a scalar for this license ID from ULAView in LicenseDB, with a
                        ' fixed condition appended. Only a positive integer result authorizes the
                        ' license.
                        vSQL = String.Concat(StringDecoder.Decode("ᒼᒮᒵᒮᒬᒽᒉᒬᒸᒾᒷᒽᒑᒲᒭᒒᒉᒯᒻᒸᒶᒉ"), LicenseDB, StringDecoder.Decode("ᒗᒗ"), ULAView, StringDecoder.Decode("ᒉᓀᒱᒮᒻᒮᒉᒉᒵᓒᓌᓎᓗᓜᓎᒲᒭᒉᒦᒉ"), dr(StringDecoder.Decode("ᒲᒭ")).ToString)

                        vSQL &= StringDecoder.Decode("ᒉᒪᒷᒭᒉᒼᓝᓊᓛᓝᒭᓊᓝᓎᒥᒦᒰᒮᒽᒾᒽᒬᒭᒪᒽᒮᒑᒒᒉᒪᒷᒭᒉᒑᒲᒼᒷᓞᓕᓕᒑᒮᓗᓍᒭᓊᓝᓎᒕᒐᒐᒒᒦᒐᒐᒉᒸᒻᒉᒮᓗᓍᒭᓊᓝᓎᒦᒙᒉᒸᒻᒉᒮᓗᓍᒭᓊᓝᓎᒧᒦᒰᒮᒽᒾᒽᒬᒭᒪᒽᒮᒑᒒᒒ")

                        oExpiration = _DataAction.ExecuteScalar(vSQL, IZalleviaDataAction.DSLCacheSetting.BypassCache)

                        If Not oExpiration Is Nothing AndAlso Not IsDBNull(oExpiration) AndAlso CInt(oExpiration) > 0 Then

                            ' A positive days-valid gives UTC now plus that many days; otherwise
                            ' the stored expiry is kept.
                            nValue = CInt(dr(StringDecoder.Decode("ᒭᓊᓢᓜᒿᓊᓕᓒᓍ")).ToString)
                            If nValue > 0 Then
                                dExpiry = DateTime.UtcNow.AddDays(nValue)
                            Else
                                dExpiry = CDate(dr(StringDecoder.Decode("ᒭᓊᓝᓎᒮᓡᓙᓒᓛᓎᓜ")))
                            End If

                            bAuthorizeUser = True
                        End If
                    End If

                    strErrorMessage = String.Empty

                    Try
                        ' begin a transaction here
                        cgeLicense.BeginTransaction()

                        ' An empty sTempKey means no new expiry. The rebuilt key then gets an
                        ' empty expiry, and the column receives a fixed default date instead.
                        sTempKey = String.Empty
                        ' update expiration in validationkey, if necessary
                        If bAuthorizeUser Then
                            sTempKey = dExpiry.Month.ToString() & StringDecoder.Decode("ᒘ") & CStr(dExpiry.Day) & StringDecoder.Decode("ᒘ") & CStr(dExpiry.Year)
                        End If
                        sNewValidationKey = dr(StringDecoder.Decode("ᒿᓊᓕᓒᓍᓊᓝᓒᓘᓗᒴᓎᓢ")).ToString

                        strSID = License5MetaData.Instance.GetValidationKeySID(sNewValidationKey)
                        sLicenseNumber = License5MetaData.Instance.GetValidationKeyLicenseNumber(sNewValidationKey)

                        ' The mode argument is empty here. The Mode column below is set to the
                        ' license key's mode instead.
                        sNewValidationKey = License5MetaData.Instance.BuildValidationKeyXml(sLicenseNumber, sTempKey, strSID, String.Empty)

                        cgeLicense.SetValue(StringDecoder.Decode("ᒿᓊᓕᓒᓍᓊᓝᓒᓘᓗᒴᓎᓢ"), sNewValidationKey)
                        If sTempKey <> "" Then
                            cgeLicense.SetValue(StringDecoder.Decode("ᒭᓊᓝᓎᒮᓡᓙᓒᓛᓎᓜ"), License5MetaData.ParseLicenseKeyDate(sTempKey))
                        Else
                            ' if no expiration date, then put a standard date
                            cgeLicense.SetValue(StringDecoder.Decode("ᒭᓊᓝᓎᒮᓡᓙᓒᓛᓎᓜ"), License5MetaData.ParseLicenseKeyDate(StringDecoder.Decode("ᒙᒚᒘᒙᒚᒘᒚᒢᒙᒙ")))
                        End If
                        ' sValidationKeyType now holds lic.LicenseMode as text, set when the row
                        ' was found Unauthorized.
                        cgeLicense.SetValue(StringDecoder.Decode("ᒶᓘᓍᓎ"), sValidationKeyType)

                        If cgeLicense.Save(False, strErrorMessage) Then
                            bReturn = True
                        Else
                            bReturn = False
                            Throw New Exception(String.Concat(StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᒉᒶᓊᓗᓊᓐᓎᓛᒉᓏᓊᓒᓕᓎᓍᒉᓝᓘᒉᓊᓞᓝᓑᓘᓛᓒᓣᓎᒉᒵᓒᓌᓎᓗᓜᓎᒉᓗᓞᓖᓋᓎᓛᒉ"), sLicenseNumber, StringDecoder.Decode("ᒗᒉ"), strErrorMessage))
                        End If


                    Catch ex2 As Exception
                        ex = ex2
                        bReturn = False
                        ' Rethrown after the Finally rolls back, so the outer Catch publishes it
                        ' and returns False.
                        Throw ex
                    Finally
                        If bReturn Then
                            cgeLicense.CommitTransaction()
                        Else
                            cgeLicense.RollbackRecordID()
                        End If
                    End Try

                End If


            Next

            Return bReturn

        Catch ex As Exception
            ExceptionManager.Publish(ex)

            Return False
        End Try

    End Function

    ''' <summary>
    ''' Assembles a license key XML document from the fields of a LicenseKeyInfo plus a SID, one
    ''' element per field in a fixed order. Loading the text into an XmlDocument throws XmlException
    ''' for malformed markup; otherwise the document's OuterXml is returned.
    ''' </summary>
    Private Function CreateLicenseValidatationKeyFromLicense(ByVal oInfo As License5MetaData.LicenseKeyInfo, ByVal sSID As String) As String
        Dim k As XmlDocument
        Dim xml As String = String.Empty
        k = New XmlDocument
        xml &= StringDecoder.Decode("ᒥᒵᓒᓌᓎᓗᓜᓎᒴᓎᓢᒧᑶᑳ")
        xml = xml & StringDecoder.Decode("ᒉᒉᒉᒥᒵᓒᓌᓎᓗᓜᓎᒷᓞᓖᓋᓎᓛᒧ") & oInfo.LicenseNumber & StringDecoder.Decode("ᒥᒘᒵᓒᓌᓎᓗᓜᓎᒷᓞᓖᓋᓎᓛᒧᑶᑳ")
        xml = xml & StringDecoder.Decode("ᒉᒉᒉᒥᒵᓒᓌᓎᓗᓜᓎᒹᓊᓌᓔᓊᓐᓎᒲᒭᒧ") & oInfo.LicensePackageID & StringDecoder.Decode("ᒥᒘᒵᓒᓌᓎᓗᓜᓎᒹᓊᓌᓔᓊᓐᓎᒲᒭᒧᑶᑳ")
        xml = xml & StringDecoder.Decode("ᒉᒉᒉᒥᒵᓒᓌᓎᓗᓜᓎᒹᓊᓌᓔᓊᓐᓎᒽᓢᓙᓎᒧ") & oInfo.LicensePackageType & StringDecoder.Decode("ᒥᒘᒵᓒᓌᓎᓗᓜᓎᒹᓊᓌᓔᓊᓐᓎᒽᓢᓙᓎᒧᑶᑳ")
        xml = xml & StringDecoder.Decode("ᒉᒉᒉᒥᒵᓒᓌᓎᓗᓜᓎᒶᓘᓍᓎᒧ") & oInfo.LicenseMode.ToString & StringDecoder.Decode("ᒥᒘᒵᓒᓌᓎᓗᓜᓎᒶᓘᓍᓎᒧᑶᑳ")
        xml = xml & StringDecoder.Decode("ᒉᒉᒉᒥᒵᓒᓌᓎᓗᓜᓎᒽᓢᓙᓎᒧ") & oInfo.LicenseType.ToString & StringDecoder.Decode("ᒥᒘᒵᓒᓌᓎᓗᓜᓎᒽᓢᓙᓎᒧᑶᑳ")
        xml = xml & StringDecoder.Decode("ᒉᒉᒉᒥᒵᓒᓌᓎᓗᓜᓎᒪᓌᓌᓎᓜᓜᒧ") & oInfo.LicenseAccess.ToString & StringDecoder.Decode("ᒥᒘᒵᓒᓌᓎᓗᓜᓎᒪᓌᓌᓎᓜᓜᒧᑶᑳ")
        xml = xml & StringDecoder.Decode("ᒉᒉᒉᒥᒬᓞᓜᓝᓘᓖᓎᓛᒴᓎᓢᒧ") & oInfo.CustomerKey & StringDecoder.Decode("ᒥᒘᒬᓞᓜᓝᓘᓖᓎᓛᒴᓎᓢᒧᑶᑳ")
        ' One character in CustomerName is replaced by a longer fixed sequence so the name can sit
        ' inside element text. The other fields are inserted as they are.
        xml = xml & StringDecoder.Decode("ᒉᒉᒉᒥᒬᓞᓜᓝᓘᓖᓎᓛᒷᓊᓖᓎᒧ") & oInfo.CustomerName.Replace(StringDecoder.Decode("ᒏ"), StringDecoder.Decode("ᒏᓊᓖᓙᒤ")) & StringDecoder.Decode("ᒥᒘᒬᓞᓜᓝᓘᓖᓎᓛᒷᓊᓖᓎᒧᑶᑳ")
        xml = xml & StringDecoder.Decode("ᒉᒉᒉᒥᒼᓘᓏᓝᓠᓊᓛᓎᒿᓎᓛᓜᓒᓘᓗᒧ") & oInfo.SoftwareVersion & StringDecoder.Decode("ᒥᒘᒼᓘᓏᓝᓠᓊᓛᓎᒿᓎᓛᓜᓒᓘᓗᒧᑶᑳ")
        xml = xml & StringDecoder.Decode("ᒉᒉᒉᒥᒭᓊᓝᓎᒰᓛᓊᓗᓝᓎᓍᒧ") & oInfo.DateGranted & StringDecoder.Decode("ᒥᒘᒭᓊᓝᓎᒰᓛᓊᓗᓝᓎᓍᒧᑶᑳ")
        xml = xml & StringDecoder.Decode("ᒉᒉᒉᒥᒭᓊᓝᓎᒮᓡᓙᓒᓛᓎᓜᒧ") & oInfo.DateExpires & StringDecoder.Decode("ᒥᒘᒭᓊᓝᓎᒮᓡᓙᓒᓛᓎᓜᒧᑶᑳ")
        xml = xml & StringDecoder.Decode("ᒉᒉᒉᒥᒭᓊᓢᓜᒿᓊᓕᓒᓍᒧ") & oInfo.DaysValid & StringDecoder.Decode("ᒥᒘᒭᓊᓢᓜᒿᓊᓕᓒᓍᒧᑶᑳ")
        xml = xml & StringDecoder.Decode("ᒉᒉᒉᒥᒵᓒᓌᓎᓗᓜᓎᒼᓝᓛᓒᓗᓐᒧ") & sSID & StringDecoder.Decode("ᒥᒘᒵᓒᓌᓎᓗᓜᓎᒼᓝᓛᓒᓗᓐᒧᑶᑳ")
        xml &= StringDecoder.Decode("ᒥᒘᒵᓒᓌᓎᓗᓜᓎᒴᓎᓢᒧ")

        k.LoadXml(xml)
        Return k.OuterXml

    End Function


    ''' <summary>
    ''' Finds this user's assignment of the license through ULAView. If one exists, it closes it
    ''' with a stored-procedure call that passes the assignment's ID and UTC now as the end date.
    ''' Returns True whether or not an assignment was found.
    ''' </summary>
    Public Function DeactivateUserLicense(ByVal UserID As Long, ByVal LicenseID As Long) As Boolean

        Dim retVal As Object = Nothing
        Dim UserLicenseAssignment(1) As System.Data.IDataParameter
        Dim sql As String
        sql = String.Concat(StringDecoder.Decode("ᒼᒮᒵᒮᒬᒽᒉᒲᒭᒉᒯᒻᒸᒶᒉ"), LicenseDB, StringDecoder.Decode("ᒗᒗ"), ULAView, StringDecoder.Decode("ᒉᓞᓕᓊᒉᒉᓀᒱᒮᒻᒮᒉᓞᓕᓊᒗᒾᓜᓎᓛᒲᒭᒉᒦᒉ"), UserID.ToString, StringDecoder.Decode("ᒉᒪᓗᓍᒉᒵᓒᓌᓎᓗᓜᓎᒲᒭᒉᒦᒉ"), LicenseID.ToString)
        ' Only the first column of the first row is used, so when several assignments match, one
        ' call closes only one of them.
        retVal = _DataAction.ExecuteScalar(sql, IZalleviaDataAction.DSLCacheSetting.BypassCache)
        If Not retVal Is Nothing AndAlso Not IsDBNull(retVal) Then
            sql = _UserCredentials.UsersDatabase & StringDecoder.Decode("ᒗᒗᓜᓙᒾᓙᓍᓊᓝᓎᒾᓜᓎᓛᒵᓒᓌᓎᓗᓜᓎᒪᓜᓜᓒᓐᓗᓖᓎᓗᓝ")
            UserLicenseAssignment(0) = _DataAction.GetDataParameter(StringDecoder.Decode("ᒩᒲᒭ"), SqlDbType.BigInt, CLng(retVal))
            UserLicenseAssignment(1) = _DataAction.GetDataParameter(StringDecoder.Decode("ᒩᒮᓗᓍᒭᓊᓝᓎ"), SqlDbType.DateTime, Date.UtcNow)
            _DataAction.ExecuteNonQueryParametrized(sql, CommandType.StoredProcedure, UserLicenseAssignment)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Works like the ID overload, but locates the assignment with a query over both ULAView and
    ''' LicenseView that matches UserID, Mode and Access. Only the first match is closed, and True
    ''' is always returned.
    ''' </summary>
    Public Function DeactivateUserLicense(ByVal UserID As Long, ByVal Mode As String, ByVal Access As String) As Boolean

        Dim retVal As Object = Nothing
        Dim UserLicenseAssignment(1) As System.Data.IDataParameter
        Dim sql As String
        ' Mode and Access are inserted into the query text exactly as given.
        sql = String.Concat(New String() {StringDecoder.Decode("ᒼᒮᒵᒮᒬᒽᒉᓞᓕᓊᒗᒲᒭᒉᒯᒻᒸᒶᒉ"), LicenseDB, StringDecoder.Decode("ᒗᒗ"), ULAView, StringDecoder.Decode("ᒉᓞᓕᓊᒉᒉᒲᒷᒷᒮᒻᒉᒳᒸᒲᒷᒉ"), LicenseDB, StringDecoder.Decode("ᒗᒗ"), LicenseView, StringDecoder.Decode("ᒉᓕᒉᒸᒷᒉᓕᒗᒲᒭᒉᒦᒉᓞᓕᓊᒗᒵᓒᓌᓎᓗᓜᓎᒲᒭᒉᒉᓀᒱᒮᒻᒮᒉᓞᓕᓊᒗᒾᓜᓎᓛᒲᒭᒉᒦᒉ"), UserID.ToString, StringDecoder.Decode("ᒉᒪᓗᓍᒉᓕᒗᒶᓘᓍᓎᒉᒦᒉ"), Mode, StringDecoder.Decode("ᒉᒪᒷᒭᒉᓕᒗᒪᓌᓌᓎᓜᓜᒉᒦᒉ"), Access})
        retVal = _DataAction.ExecuteScalar(sql, IZalleviaDataAction.DSLCacheSetting.BypassCache)
        If Not retVal Is Nothing AndAlso Not IsDBNull(retVal) Then

            sql = _UserCredentials.UsersDatabase & StringDecoder.Decode("ᒗᒗᓜᓙᒾᓙᓍᓊᓝᓎᒾᓜᓎᓛᒵᓒᓌᓎᓗᓜᓎᒪᓜᓜᓒᓐᓗᓖᓎᓗᓝ")
            UserLicenseAssignment(0) = _DataAction.GetDataParameter(StringDecoder.Decode("ᒩᒲᒭ"), SqlDbType.BigInt, CLng(retVal))
            UserLicenseAssignment(1) = _DataAction.GetDataParameter(StringDecoder.Decode("ᒩᒮᓗᓍᒭᓊᓝᓎ"), SqlDbType.DateTime, Date.UtcNow)
            _DataAction.ExecuteNonQueryParametrized(sql, CommandType.StoredProcedure, UserLicenseAssignment)
        End If
        Return True
    End Function
#Region "iSupportsAttributes"
    ''' <summary>
    ''' Gets the attribute with the given name for this licensing manager.
    ''' </summary>
    ''' <param name="Name">attribute name</param>
    ''' <returns>the attribute</returns>
    Public Function GetAttribute(ByVal Name As String) As Attribute Implements ISupportsAttributes.GetAttribute
        ' Looks attributes up by the runtime type, so a subclass would resolve attributes declared
        ' on itself.
        Return AttributeManager.GetAttribute(Me.GetType(), Name)
    End Function
#End Region

    ''' <summary>
    ''' Verifies the specified authorization code against the information specified.
    ''' </summary>
    ''' <param name="AuthorizationCode">String containing the authorization code to validate.</param>
    ''' <param name="Params">Params(0) is the authorization code type, Params(1) the extra data for the code.</param>
    ''' <returns>True if the code is valid for today or the previous day.</returns>
    Public Function ValidateAuthCode(ByVal AuthorizationCode As String, ByVal ParamArray Params() As String) As Boolean

        Dim sValidAuth As String = String.Empty

        ' first, check using the current date
        sValidAuth = GetAuthCodeEx(False, True, Params)
        ' The comparison is case-insensitive. The first try uses the date from
        ' GetCurrentDateMinusADay and the second the day before it, so a code is accepted for two
        ' consecutive dates.
        If AuthorizationCode.ToUpper = sValidAuth.ToUpper Then Return True

        ' else try the previous date
        sValidAuth = GetAuthCodeEx(False, False, Params)
        Return (AuthorizationCode.ToUpper = sValidAuth.ToUpper)

    End Function

    ''' <summary>
    ''' Applies the same two-date check as ValidateAuthCode. Here the instance name, instance ID and
    ''' license number come from Params(2) to Params(4) instead of a license document.
    ''' </summary>
    Public Function ValidateInternalAuthCode(ByVal AuthorizationCode As String, ByVal ParamArray Params() As String) As Boolean

        Dim sValidAuth As String = String.Empty

        ' first, check using the current date
        sValidAuth = GetAuthCodeEx(True, True, Params)
        If AuthorizationCode.ToUpper = sValidAuth.ToUpper Then Return True

        ' else try the previous date
        sValidAuth = GetAuthCodeEx(True, False, Params)
        Return (AuthorizationCode.ToUpper = sValidAuth.ToUpper)

    End Function

    ''' <summary>
    ''' Produces the code for the date from GetCurrentDateMinusADay, the first of the two dates that
    ''' ValidateAuthCode accepts.
    ''' </summary>
    Public Function GetAuthCode(ByVal ParamArray Params() As String) As String
        Return GetAuthCodeEx(False, True, Params)
    End Function

    Public Function GetInternalAuthCode(ByVal ParamArray Params() As String) As String
        Return GetAuthCodeEx(True, True, Params)
    End Function

    ''' <summary>
    ''' Params(0) and Params(1) are always required. With bInternalAuthCode, Params(2) to Params(4)
    ''' are required too; otherwise IndexOutOfRangeException is thrown. iDateRule True uses the
    ''' database date, and False the day before it.
    ''' </summary>
    Private Function GetAuthCodeEx(ByVal bInternalAuthCode As Boolean, ByVal iDateRule As Boolean, ByVal ParamArray Params() As String) As String

        Dim dt As Date
        Dim DayValue As Integer
        Dim MonthValue As Integer
        Dim YearValue As Integer
        Dim nLicenseNumber As Int64
        Dim sTempKey As String = String.Empty
        Dim sInstanceName As String
        Dim sInstanceID As String

        Dim AuthCodeType As String = Params(0)
        Dim ExtraData As String = Params(1)

        sInstanceName = String.Empty
        sInstanceID = String.Empty
        nLicenseNumber = 0

        ' the array will contain instance name, ID and license number
        If bInternalAuthCode Then
            sInstanceName = Params(2)
            sInstanceID = Params(3)
            ' CLng throws when Params(4) is not numeric.
            nLicenseNumber = CLng(Params(4))
        Else
            ' this method will get instance name, id and license number after going thru license information
            nLicenseNumber = SumLicenseNums(AuthCodeType, sInstanceName, sInstanceID)
        End If

        Dim sToday As String = String.Empty

        ' The date comes from the database server, so every caller works from the server's clock
        ' rather than the local one.
        dt = GetCurrentDateMinusADay()

        Dim dtPrevious As Date
        If iDateRule Then
            DayValue = dt.Day
            MonthValue = dt.Month
            YearValue = dt.Year
        Else
            dtPrevious = dt.AddDays(-1)
            DayValue = dtPrevious.Day
            MonthValue = dtPrevious.Month
            YearValue = dtPrevious.Year
        End If

        ' Month and day are not zero-padded, so the length of this text varies with the date.
        ' GetAuthCode3_1 keeps only its first eight characters.
        sToday = String.Concat(MonthValue.ToString, StringDecoder.Decode("ᒘ"), DayValue.ToString, StringDecoder.Decode("ᒘ"), YearValue.ToString)

        GetAuthCodeEx = Me.GetAuthCode3_1(sInstanceName, sInstanceID, nLicenseNumber.ToString, ExtraData, sToday)

    End Function

    ''' <summary>
    ''' Derives a 24-character code. It builds a key string from the date text, instance name, first
    ''' character of the instance ID, license number and extra data. That string is encrypted with
    ''' the internal symmetric key and IV, and fixed slices of the result are joined, uppercased and
    ''' put through four character substitutions.
    ''' </summary>
    Private Function GetAuthCode3_1(ByVal sInstanceName As String, ByVal sInstanceID As String, ByVal nLicenseNumber As String, ByVal sData As String, ByVal sToday As String) As String

        Dim sOut As String
        Dim sKey As String = String.Empty

        ' Throws ArgumentOutOfRangeException when sToday is shorter than eight characters or
        ' sInstanceID is empty.
        sKey = String.Concat(sToday.Substring(0, 8), sInstanceName, sInstanceID.Substring(0, 1), nLicenseNumber.ToString, sData)

        sKey = LicensingManagerConstants.EncryptSymmetric(sKey, LicensingManagerConstants.GetINTERNAL_SYM_KEY(), LicensingManagerConstants.GetINTERNAL_IV())

        sOut = String.Empty

        ' Slices starting at 0 (8 characters) and at 32, 24, 16 and 40 (4 each) give 8+4+4+4+4 =
        ' 24 characters. EncryptSymmetric must therefore return at least 44 characters.
        sOut = String.Concat(sKey.Substring(0, 8), sKey.Substring(32, 4), sKey.Substring(24, 4), sKey.Substring(16, 4), sKey.Substring(40, 4))
        sOut = sOut.ToUpper
        ' Four fixed one-character substitutions run in sequence on the uppercased text.
        ' ValidateAuthCode compares against this final form, uppercasing both sides.
        sOut = sOut.Replace(StringDecoder.Decode("ᒔ"), StringDecoder.Decode("ᒚ"))
        sOut = sOut.Replace(StringDecoder.Decode("ᒦ"), StringDecoder.Decode("ᒛ"))
        sOut = sOut.Replace(StringDecoder.Decode("ᒘ"), StringDecoder.Decode("ᒜ"))
        sOut = sOut.Replace(StringDecoder.Decode("ᓅ"), StringDecoder.Decode("ᒝ"))

        Return sOut
    End Function

    ''' <summary>
    ''' Reads an existing license key and from it, sums up the individual license numbers
    ''' </summary>
    ''' <param name="sLicense"></param>
    ''' <param name="sInstanceName"></param>
    ''' <param name="sInstanceID"></param>
    Private Function SumLicenseNums(ByVal sLicense As String, ByRef sInstanceName As String, ByRef sInstanceID As String) As Int64

        ' Reads a license document by position. Under the first node, child 0 is the instance
        ' name, child 1 the instance ID, and child 3 holds the license key elements whose
        ' LicenseNumber values are summed. Keys numbered 100 and 250 give 350, and any error is
        ' published and yields -1.
        Dim LicXML As XmlDocument
        Dim d As Int64
        Dim oChild As XmlNode
        Dim oChildren As XmlNode
        Dim t As String
        Dim nLicenseType As Int64

        Try
            d = 0
            nLicenseType = 0
            t = String.Empty

            LicXML = New XmlDocument
            LicXML.LoadXml(sLicense)

            ' The layout must match exactly: the first node's first child is the name, its second
            ' child is the ID, and its fourth child holds the keys.
            oChild = LicXML.FirstChild

            oChildren = oChild.ChildNodes(0)

            sInstanceName = oChildren.InnerText

            oChildren = oChild.ChildNodes(1)

            sInstanceID = oChildren.InnerText

            oChild = oChild.ChildNodes(3)

            Dim oGrandChild As XmlNode
            Dim vkInfo As License5MetaData.LicenseKeyInfo
            For Each oGrandChild In oChild.ChildNodes
                ' Element names are compared trimmed and case-insensitively. Other children are
                ' ignored, as are keys that LoadKeyInfo returns as Nothing.
                If String.Compare(oGrandChild.Name.Trim, StringDecoder.Decode("ᒵᓒᓌᓎᓗᓜᓎᒴᓎᓢ"), True) = 0 Then
                    vkInfo = License5MetaData.LoadKeyInfo(oGrandChild)
                    If Not vkInfo Is Nothing Then
                        ' CLng throws on a non-numeric license number, which ends the sum and
                        ' returns -1.
                        d += CLng(vkInfo.LicenseNumber)
                    End If
                End If
            Next

            Return d

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Reads one scalar from the database server, bypassing the cache, and converts it with CDate.
    ''' The returned value must therefore be convertible to a date.
    ''' </summary>
    Private Function GetCurrentDateMinusADay() As Date
        Dim sSQL As String = String.Empty
        Dim oValue As Object = Nothing

        sSQL = StringDecoder.Decode("ᒼᒮᒵᒮᒬᒽᒉᒬᒸᒷᒿᒮᒻᒽᒑᓟᓊᓛᓌᓑᓊᓛᒑᒛᒙᒒᒕᒉᒰᒮᒽᒾᒽᒬᒭᒪᒽᒮᒑᒒᒕᒉᒚᒛᒙᒒ")
        oValue = _DataAction.ExecuteScalar(sSQL, IZalleviaDataAction.DSLCacheSetting.BypassCache)

        Return CDate(oValue)

    End Function

    ''' <summary>
    ''' A value type holding the running count for one package-mode-access group in
    ''' GetAllAvailableLicensesByType. Because it is a Structure, each read from the dictionary is a
    ''' copy.
    ''' </summary>
    Private Structure LicenseGroup
        Public LicenseTypeName As String
        Public LicenseModeName As String
        Public LicenseAccessName As String
        Public Count As Integer
    End Structure

End Class
