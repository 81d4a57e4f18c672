Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices

#Region "Singleton"
''' <summary>
''' Singleton class providing utilities for loading Zallevia Country metadata from the database.
''' </summary>
''' <remarks>Intended for internal use only.</remarks>
Public NotInheritable Class CountryMetadataSingleton
    ''' <summary>
    ''' The object is created eagerly with the class. Country data is loaded lazily by LoadTable on
    ''' first use.
    ''' </summary>
    Private Shared m_CountryMetadataSingleton As New CountryMetadataSingleton()
    ''' <summary>
    ''' Means the table was loaded. A failed load leaves it False, so the next call loads again.
    ''' </summary>
    Private Shared m_init As Boolean = False
    Private Shared SingletonLocker As New Object
    Private countriesInternal As DataTable

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Get the singleton instance without forcing a reload of data
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property Instance() As CountryMetadataSingleton
        Get
            Return CountryMetadataSingleton.Instance(False)
        End Get
    End Property

    ''' <summary>
    ''' Provides access to the singleton object
    ''' </summary>
    ''' <param name="Reload">Forces a reload of the data if True</param>
    ''' <value></value>
    ''' <remarks>The object is created once. If the caller specifies reload as True, the
    ''' countries data will be loaded again on its next use.</remarks>
    Public Shared ReadOnly Property Instance(ByVal [reload] As Boolean) As CountryMetadataSingleton
        Get

            ' force a reload if requested by the caller
            If [reload] Then
                ' Only clears the flag. The next LoadTable call reloads, using that call's
                ' credentials.
                m_init = False
            End If
            Return m_CountryMetadataSingleton
        End Get
    End Property

    ''' <summary>
    ''' Encapsulates loading of countries data
    ''' </summary>
    ''' <param name="UserCredentials"></param>
    ''' <returns></returns>
    ''' <remarks>This function uses connection to Entities database based on provided UserCredentials</remarks>
    Friend Overloads Function LoadTable(ByVal UserCredentials As UserCredentials) As DataTable
        ' Unlocked fast path. The flag is checked again after taking the lock, so concurrent first
        ' callers load only once.
        If m_init Then
            Return Me.countriesInternal
        End If
        Dim ctriesLoader As CountriesLoader
        SyncLock (SingletonLocker)
            If m_init Then
                Return countriesInternal
            End If
            Try
                ctriesLoader = New CountriesLoader
                ' The first caller's credentials decide which entities database supplies the
                ' shared table.
                countriesInternal = ctriesLoader.LoadCountriesMetadata(UserCredentials)
                ' Set only after a load, so a failed load is tried again by the next call.
                m_init = True
            Catch ex As Exception
                Throw
            End Try
        End SyncLock
        Return countriesInternal
    End Function

    ''' <summary>
    ''' Returns countries data or null
    ''' </summary>
    ''' <param name="UserCredentials"></param>
    ''' <returns></returns>
    ''' <remarks>The data is returned if it has been loaded before, or from LoadTable
    ''' Otherwise null is returned
    ''' </remarks>
    Private Function GetCountriesMetadata(ByVal UserCredentials As UserCredentials) As DataTable
        ' Nothing here means the loader returned no table. A loader exception propagates instead.
        If LoadTable(UserCredentials) IsNot Nothing Then
            Return Me.countriesInternal
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Function returns CountryMetaData class, corresponding to the ZalleviaCountryID provided. 
    ''' </summary>
    ''' <param name="ZalleviaCountryID">Zallevia Country ID</param>
    ''' <returns>CountryMetadata or null</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function CountryMetaData(ByVal ZalleviaCountryID As Long, ByVal UserCredential As UserCredentials) As CountryMetaData
        Try
            ' Instance is this same shared object. On any exception the flag is cleared and the
            ' call retried once with fresh data, and a second failure propagates.
            Return New CountryMetaData(ZalleviaCountryID, Instance.GetCountriesMetadata(UserCredential))
        Catch
            Return New CountryMetaData(ZalleviaCountryID, Instance(True).GetCountriesMetadata(UserCredential))
        End Try
    End Function

    ''' <summary>
    ''' Function returns CountryMetaData class, corresponding to the ISO code provided. 
    ''' </summary>
    ''' <param name="ISOCode">2 character ISO 3166-1 alpha-2 code</param>
    ''' <returns>CountryMetadata or null</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function CountryMetaData(ByVal ISOCode As String, ByVal UserCredential As UserCredentials) As CountryMetaData
        Try
            ' An unknown ISO code gives ID 0, because CLng(Nothing) is 0. That 0 is passed on
            ' rather than raising.
            Return New CountryMetaData(GetZalleviaCountryIDFromISOCode(ISOCode, UserCredential), Instance.GetCountriesMetadata(UserCredential))
        Catch
            Return New CountryMetaData(GetZalleviaCountryIDFromISOCode(ISOCode, UserCredential), Instance(True).GetCountriesMetadata(UserCredential))
        End Try
    End Function

    ''' <summary>
    ''' Function returns CountryMetaData class, corresponding to the country name provided. 
    ''' </summary>
    ''' <param name="CountryName">Country Name</param>
    ''' <returns>CountryMetadata or null</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function CountryMetaDataFromCountryName(ByVal CountryName As String, ByVal UserCredential As UserCredentials) As CountryMetaData
        Try
            Return New CountryMetaData(GetZalleviaCountryIDFromCountryName(CountryName, UserCredential), Instance.GetCountriesMetadata(UserCredential))
        Catch
            Return New CountryMetaData(GetZalleviaCountryIDFromCountryName(CountryName, UserCredential), Instance(True).GetCountriesMetadata(UserCredential))
        End Try
    End Function

    ''' <summary>
    ''' Function returns CountryMetaData class, corresponding to the telephone code provided. 
    ''' </summary>
    ''' <param name="TelephoneCode">Telephone Code</param>
    ''' <param name="UserCredential">User Credential used to load the data</param>
    ''' <returns>CountryMetadata or null</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function CountryMetaDataFromTelephoneCode(ByVal TelephoneCode As String, ByVal UserCredential As UserCredentials) As CountryMetaData
        Try
            Return New CountryMetaData(GetZalleviaCountryIDFromTelephoneCode(TelephoneCode, UserCredential), Instance.GetCountriesMetadata(UserCredential))
        Catch
            Return New CountryMetaData(GetZalleviaCountryIDFromTelephoneCode(TelephoneCode, UserCredential), Instance(True).GetCountriesMetadata(UserCredential))
        End Try
    End Function

    ''' <summary>
    ''' Function returns the DataRow from the countries dataTable whose value in the given column
    ''' matches the compare value.
    ''' </summary>
    ''' <param name="ColumnName">Name of column containing the value to compare to</param>
    ''' <param name="CompareValue">Value to compare to that found in the table</param>
    ''' <param name="UserCredential">User Credential used to load the data</param>
    ''' <returns>DataRow corresponging to the CompareValue, found in ColumnName column of countries metadata</returns>
    ''' <remarks>
    ''' </remarks>
    Private Function GetCountryDataRow(ByVal ColumnName As String, ByVal CompareValue As String, ByVal UserCredential As UserCredentials) As DataRow
        ' The second LoadTable call below returns the cached table unless a reload was requested
        ' in between.
        If LoadTable(UserCredential) Is Nothing Then
            Return Nothing
        End If

        Dim aCountry As DataRow
        For Each aCountry In LoadTable(UserCredential).Rows
            ' Linear scan where the first match wins. The column value is trimmed and compared
            ' case-insensitively, but CompareValue is not trimmed, so " FR" never matches "FR".
            ' Numeric IDs are compared as text, so CountryID 44 matches only a cell reading "44".
            ' A null cell reads as "", so an empty CompareValue matches the first row with a null
            ' in that column.
            If 0 = String.Compare(aCountry.Item(ColumnName).ToString().Trim(), CompareValue, True) Then
                Return aCountry
            End If
        Next
        Return Nothing 'country not found
    End Function

    ''' <summary>
    ''' Function returns a value constained in the DataRow from the countries dataTable corresponding to the compare value
    ''' </summary>
    ''' <param name="ReturnColumnName">Name of column containing the value to return</param>
    ''' <param name="ColumnName">Name of column containing the value to compare to</param>
    ''' <param name="CompareValue">Value to compare to that found in the table</param>
    ''' <param name="UserCredential">User Credential used to load the data</param>
    ''' <returns>Value as an Object</returns>
    ''' <remarks>
    ''' </remarks>
    Private Function GetCountryDataValue(ByVal ReturnColumnName As String, ByVal ColumnName As String, ByVal CompareValue As String, ByVal UserCredential As UserCredentials) As Object
        Dim drCountry As DataRow = GetCountryDataRow(ColumnName, CompareValue, UserCredential)
        If drCountry IsNot Nothing Then
            ' Can be DBNull.Value when the row exists but the column is null.
            Return drCountry.Item(ReturnColumnName)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Function returns a value constained in the DataRow from the countries dataTable corresponding to the compare value
    ''' </summary>
    ''' <param name="ReturnColumnName">Name of column containing the value to return</param>
    ''' <param name="ColumnName">Name of column containing the value to compare to</param>
    ''' <param name="CompareValue">Value to compare to that found in the table</param>
    ''' <param name="UserCredential">User Credential used to load the data</param>
    ''' <returns>Value as a sting</returns>
    ''' <remarks>
    ''' </remarks>
    Private Function GetCountryDataString(ByVal ReturnColumnName As String, ByVal ColumnName As String, ByVal CompareValue As String, ByVal UserCredential As UserCredentials) As String
        Dim objVal As Object = GetCountryDataValue(ReturnColumnName, ColumnName, CompareValue, UserCredential)
        ' Not found and a null column both end up as "", so callers cannot tell them apart.
        If objVal Is Nothing Then
            Return ""
        Else
            Return objVal.ToString().Trim()
        End If
    End Function

    ''' <summary>
    ''' Returns true if CountryID exists
    ''' </summary>
    ''' <param name="CountryID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ZalleviaCountryIDExists(<ComponentModel.Description("Zallevia Country ID")> ByVal CountryID As Long, ByVal UserCredential As UserCredentials) As Boolean
        ' Not found gives CLng(Nothing) = 0 and so False. IDs of zero or below also report False.
        Return CLng(GetCountryDataValue("ZalleviaCountryID", "ZalleviaCountryID", CountryID.ToString(), UserCredential)) > 0
    End Function

    ''' <summary>
    ''' Given an ISO Code, return the Zallevia Country Record ID
    ''' </summary>
    ''' <param name="ISOCode">2 character ISO code to works with.</param>
    ''' <returns>Long containing Zallevia Country record ID or 0 (zero ) if not found</returns>
    ''' <remarks>
    ''' </remarks>
    Public Function GetZalleviaCountryIDFromISOCode(ByVal ISOCode As String, ByVal UserCredential As UserCredentials) As Long
        ' Returns 0 when no row matches, since CLng(Nothing) is 0.
        Return CLng(GetCountryDataValue("ZalleviaCountryID", "ISOCode", ISOCode, UserCredential))
    End Function
    ''' <summary>
    ''' Given country name, return the Zallevia Country Record ID
    ''' </summary>
    ''' <param name="CountryName"></param>
    ''' <returns>Long containing Zallevia Country record ID or 0 (zero ) if not found</returns>
    ''' <remarks></remarks>
    Public Function GetZalleviaCountryIDFromCountryName(ByVal CountryName As String, ByVal UserCredential As UserCredentials) As Long
        ' Matches the name case-insensitively against trimmed stored names; 0 if none.
        Return CLng(GetCountryDataValue("ZalleviaCountryID", "CountryName", CountryName, UserCredential))
    End Function

    ''' <summary>
    ''' Given Telephone Code, return the Zallevia Country Record ID
    ''' </summary>
    ''' <param name="TelephoneCode"></param>
    ''' <returns>Long containing Zallevia Country record ID or 0 (zero ) if not found</returns>
    ''' <remarks></remarks>
    Public Function GetZalleviaCountryIDFromTelephoneCode(ByVal TelephoneCode As String, ByVal UserCredential As UserCredentials) As Long
        ' Telephone codes match as text, so "044" and "44" are different values; 0 if none.
        Return CLng(GetCountryDataValue("ZalleviaCountryID", "TelephoneCode", TelephoneCode, UserCredential))
    End Function

    ''' <summary>
    ''' Given Zallevia Country Record ID, return country alpha-2 ISO Code, or empty string if not found
    ''' </summary>
    ''' <param name="CountryID">Zallevia Country Record ID</param>
    ''' <returns>corresponsing ISO code or empty string if not found</returns>
    ''' <remarks></remarks>
    Public Function GetISOCode(<ComponentModel.Description("Zallevia Country ID")> ByVal CountryID As Long, ByVal UserCredential As UserCredentials) As String
        Return GetCountryDataString("ISOCode", "ZalleviaCountryID", CountryID.ToString(), UserCredential)
    End Function

    ''' <summary>
    ''' Given Country Name, return alpha-2 ISO Code, or empty string if not found
    ''' </summary>
    ''' <param name="CountryName">Country Name</param>
    ''' <returns>corresponsing ISO code or empty string if not found</returns>
    ''' <remarks></remarks>
    Public Function GetISOCode(ByVal CountryName As String, ByVal UserCredential As UserCredentials) As String
        Return GetCountryDataString("ISOCode", "CountryName", CountryName, UserCredential)
    End Function

    ''' <summary>
    ''' Given Telephone Code, return alpha-2 ISO Code, or empty string if not found
    ''' </summary>
    ''' <param name="TelephoneCode">Telephone Code</param>
    ''' <returns>corresponsing ISO code or empty string if not found</returns>
    ''' <remarks></remarks>
    Public Function GetISOCodeFromTelephoneCode(ByVal TelephoneCode As String, ByVal UserCredential As UserCredentials) As String
        Return GetCountryDataString("ISOCode", "TelephoneCode", TelephoneCode, UserCredential)
    End Function

    ''' <summary>
    ''' Given ISO Code, return Country Name, or empty string if not found
    ''' </summary>
    ''' <param name="ISOCode">alphanumeric-2 ISO Code</param>
    ''' <returns>corresponsing Country Name or empty string if not found</returns>
    ''' <remarks></remarks>
    Public Function GetCountryName(ByVal ISOCode As String, ByVal UserCredential As UserCredentials) As String
        Return GetCountryDataString("CountryName", "ISOCode", ISOCode, UserCredential)
    End Function

    ''' <summary>
    ''' Given Zallevia Country Record ID, return Country Name, or empty string if not found
    ''' </summary>
    ''' <param name="CountryID">Zallevia Country Record ID</param>
    ''' <returns>Corresponsing Country Name or empty string if not found</returns>
    ''' <remarks></remarks>
    Public Function GetCountryName(<ComponentModel.Description("Zallevia Country ID")> ByVal CountryID As Long, ByVal UserCredential As UserCredentials) As String
        Return GetCountryDataString("CountryName", "ZalleviaCountryID", CountryID.ToString(), UserCredential)
    End Function

    ''' <summary>
    ''' Given Telephone Code, return Country Name, or empty string if not found
    ''' </summary>
    ''' <param name="TelephoneCode">Telephone Code</param>
    ''' <returns>corresponsing Country Name or empty string if not found</returns>
    ''' <remarks></remarks>
    Public Function GetCountryNameFromTelephoneCode(ByVal TelephoneCode As String, ByVal UserCredential As UserCredentials) As String
        Return GetCountryDataString("CountryName", "TelephoneCode", TelephoneCode, UserCredential)
    End Function

    ''' <summary>
    ''' Given ISO Code, return Telephone Code, or empty string if not found
    ''' </summary>
    ''' <param name="ISOCode">2 character ISO Code</param>
    ''' <returns>corresponsing Telephone Code or empty string if not found</returns>
    ''' <remarks></remarks>
    Public Function GetTelephoneCode(ByVal ISOCode As String, ByVal UserCredential As UserCredentials) As String
        Return GetCountryDataString("TelephoneCode", "ISOCode", ISOCode, UserCredential)
    End Function

    ''' <summary>
    ''' Given Zallevia Country Record ID, return Telephone Code, or empty string if not found
    ''' </summary>
    ''' <param name="CountryID">Zallevia Country Record ID</param>
    ''' <returns>corresponsing Telephone Code or empty string if not found</returns>
    ''' <remarks></remarks>
    Public Function GetTelephoneCode(<ComponentModel.Description("Zallevia Country ID")> ByVal CountryID As Long, ByVal UserCredential As UserCredentials) As String
        Return GetCountryDataString("TelephoneCode", "ZalleviaCountryID", CountryID.ToString(), UserCredential)
    End Function

    ''' <summary>
    ''' Given Country Name, return Telephone Code, or empty string if not found
    ''' </summary>
    ''' <param name="CountryName">CountryName</param>
    ''' <returns>corresponsing Telephone Code or empty string if not found</returns>
    ''' <remarks></remarks>
    Public Function GetTelephoneCodeFromCountryName(ByVal CountryName As String, ByVal UserCredential As UserCredentials) As String
        Return GetCountryDataString("TelephoneCode", "CountryName", CountryName, UserCredential)
    End Function

    ''' <summary>
    ''' Given ISO Code, return Default Culture ID, or empty string if not found
    ''' </summary>
    ''' <param name="ISOCode">2 character ISO Code</param>
    ''' <returns>corresponsing Default Culture ID or empty string if not found</returns>
    ''' <remarks></remarks>
    Public Function GetDefaultCultureID(ByVal ISOCode As String, ByVal UserCredential As UserCredentials) As String
        ' Returned as trimmed text, not as a number, and "" when not found.
        Return GetCountryDataString("DefaultCultureID", "ISOCode", ISOCode, UserCredential)
    End Function

    ''' <summary>
    ''' Given Zallevia Country Record ID, return Default Culture ID, or empty string if not found
    ''' </summary>
    ''' <param name="CountryID">Zallevia Country Record ID</param>
    ''' <returns>corresponsing Default Culture ID or empty string if not found</returns>
    ''' <remarks></remarks>
    Public Function GetDefaultCultureID(<ComponentModel.Description("Zallevia Country ID")> ByVal CountryID As Long, ByVal UserCredential As UserCredentials) As String
        Return GetCountryDataString("DefaultCultureID", "ZalleviaCountryID", CountryID.ToString(), UserCredential)
    End Function

    ''' <summary>
    ''' Given Country Name, return Default Culture ID, or empty string if not found
    ''' </summary>
    ''' <param name="CountryName">Country Name</param>
    ''' <returns>corresponsing Default Culture ID or empty string if not found</returns>
    ''' <remarks></remarks>
    Public Function GetDefaultCultureIDFromCountryName(ByVal CountryName As String, ByVal UserCredential As UserCredentials) As String
        Return GetCountryDataString("DefaultCultureID", "CountryName", CountryName, UserCredential)
    End Function

End Class
#End Region
