Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement

''' <summary>
''' This class is used to cache information about currency types to limit the lookups
''' against the tbl_CurrencyTypes table to only the first time the currency type ID is
''' validated.
''' </summary>
Public Class CurrencyTypeCache

	Private Shared s_instance As CurrencyTypeCache
	Private Shared ReadOnly s_oInstanceLock As New Object

	Private m_application As ValroVan
	Private m_dataAction As DataAction
	Private m_strDBPrefix As String

	Private Shared s_hshCurrencyTypes As New Dictionary(Of Integer, CurrencyTypeData)
	' organizationID , currency type ID
	Private Shared s_hshOrgFunctionalCurrencyType As New Dictionary(Of Long, Integer)
	Private m_oSyncLock As New Object


	''' <summary>
	''' Returns the shared currency type cache, creating it on first use
	''' </summary>
	''' <param name="Application">The application object</param>
    Public Shared Function Instance(ByVal Application As ValroVan) As CurrencyTypeCache
		' Created on the first call only; the Application passed on later calls is ignored.
		SyncLock s_oInstanceLock
			If s_instance Is Nothing Then
				s_instance = New CurrencyTypeCache(Application)
			End If
		End SyncLock

		Return s_instance
	End Function

    Public Sub New(ByVal Application As ValroVan)
        If Not Application Is Nothing Then
            m_application = Application
            ' Credentials come from the application, so every query runs as that user.
            m_dataAction = New DataAction(m_application.UserCredentials)
            ' This prefix is put in front of every procedure and table name below.
            m_strDBPrefix = m_application.GetEntityBaseDatabase("tbl_CurrencyTypes") & ".."
            ' add filter for when the data cache is refreshed 
            m_oListener.AddFilter(MessageFilters.m_tblCurrencyTypes)
            m_oListener.AddFilter(MessageFilters.m_vwOrganizations)
            ' add this listener to the global message listener.
            m_application.GlobalMessageCoordinator.RegisterListener(m_oListener)
        Else
            ' A cache cannot be built without an application to supply credentials and the
            ' database prefix.
            Throw New System.ArgumentNullException("Application")
        End If
    End Sub

    ''' <summary>
    ''' Message listener for the CurrencyTypeCache class.
    ''' </summary>
    Private WithEvents m_oListener As New ZalleviaMessage


    Public Overridable Default ReadOnly Property CurrencyType(ByVal CurrencyTypeID As Integer, Optional ByVal ForceRefresh As Boolean = False) As CurrencyTypeData
		Get
			Dim Type As CurrencyTypeData = Nothing
			Dim dt As DataTable
			Dim params() As IDataParameter
			Dim strSQL As String

			Try
				' Cheap check outside the lock; the key is checked again inside the lock so that
				' two threads that both miss load the row only once.
				If ForceRefresh OrElse Not s_hshCurrencyTypes.ContainsKey(CurrencyTypeID) Then
                    SyncLock m_oSyncLock
                        If ForceRefresh Then
                            ' SyncLock is re-entrant on the same thread, so
                            ' RemoveCurrencyTypeFromCache can take m_oSyncLock again here. The
                            ' removal makes the check below miss, which forces a fresh read.
                            RemoveCurrencyTypeFromCache(CurrencyTypeID)
                        End If
                        If s_hshCurrencyTypes.ContainsKey(CurrencyTypeID) = False Then
                            strSQL = m_strDBPrefix & "spGetOneCurrencyType"
                            ReDim params(0)
                            params(0) = m_dataAction.GetDataParameter("@ID", SqlDbType.Int, CurrencyTypeID)
                            dt = m_dataAction.GetDataTableParametrized(strSQL, CommandType.StoredProcedure, params)
                            ' An unknown ID throws, but the Catch below publishes it and returns
                            ' Nothing, so callers see Nothing rather than an exception.
                            If dt.Rows.Count = 0 Then
                                Throw New ArgumentOutOfRangeException("CurrencyTypeID", "Unable to retrieve the requested currency type with ID " & CurrencyTypeID.ToString & ".")
                            End If
                            Type = New CurrencyTypeData(dt.Rows(0))
                            ' Make sure this isn't already in the list
                            If Not s_hshCurrencyTypes.ContainsKey(Type.ID) Then
                                s_hshCurrencyTypes.Add(Type.ID, Type)
                            End If
                        End If
                    End SyncLock
                End If
                ' Type is set only when this call loaded the row; otherwise the cached entry is
                ' returned.
                If (Type Is Nothing) Then
                    SyncLock m_oSyncLock
                        s_hshCurrencyTypes.TryGetValue(CurrencyTypeID, Type)
                    End SyncLock
                    If (Type Is Nothing) Then
                        Type = Me.CurrencyType(CurrencyTypeID, False)
                    End If
                End If
                Return Type

            Catch e As Exception
                ' Any failure, including a failed database call, yields Nothing after it is
                ' published.
                ExceptionManager.Publish(e)
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns the functional currency for the master organization.
    ''' </summary>
    Public Overridable ReadOnly Property FunctionalCurrencyType() As CurrencyTypeData
        Get
            ' -1 is the organization ID that stands for the master organization.
            Return Me.FunctionalCurrencyType(-1)
        End Get
    End Property

    Private m_blnMultipleCurrenciesInUse As Boolean
    Private m_blnMultipleCurrenciesInUseCalculated As Boolean = False
    ''' <summary>
    ''' Returns true if more than one currency type is defined in tbl_CurrencyTypes, else False.
    ''' </summary>
    Public Overridable ReadOnly Property MultipleCurrenciesInUse() As Boolean
        Get
            If Not (m_blnMultipleCurrenciesInUseCalculated) Then
                ' If the cache already holds two or more types, the count query is skipped.
                If Me.s_hshCurrencyTypes.Count > 1 Then
                    Me.m_blnMultipleCurrenciesInUse = True
                Else
                    ' A database count is used only when fewer than two types are cached.
                    Dim oTemp As Object = m_dataAction.ExecuteScalar("SELECT Count(*) FROM " & Me.m_strDBPrefix & "tbl_CurrencyTypes", DataServices.IZalleviaDataAction.DSLCacheSetting.BaseOnEntityEvents)
                    If IsNumeric(oTemp) Then
                        If CInt(oTemp) > 1 Then
                            Me.m_blnMultipleCurrenciesInUse = True
                        Else
                            Me.m_blnMultipleCurrenciesInUse = False
                        End If
                    Else
                        ' A non-numeric count is treated as a single currency.
                        Me.m_blnMultipleCurrenciesInUse = False
                    End If
                End If
                ' Cached until Clear resets the flag; later inserts do not change it.
                Me.m_blnMultipleCurrenciesInUseCalculated = True
            End If
            Return Me.m_blnMultipleCurrenciesInUse
        End Get
    End Property


    Private m_intMaxNumDigitsAfterDecimal As Integer = -1
    ''' <summary>
    ''' Returns the maximum number of significant digits to the right of the significant 
    ''' digit for any currency in tbl_CurrencyTypes
    ''' </summary>
    Public Overridable ReadOnly Property MaxNumDigitsAfterDecimal() As Integer
        Get
            ' -1 means not yet calculated; Clear resets it to -1, so the value is computed once
            ' per clear.
            If m_intMaxNumDigitsAfterDecimal = -1 Then
                If Not (Me.MultipleCurrenciesInUse) Then
                    ' only one currency type, just get the num digits from that
                    Dim oFunctionalType As CurrencyTypeData = Me.FunctionalCurrencyType
                    If oFunctionalType Is Nothing Then
                        ' No functional currency found; use the 2 digit fallback without caching it.
                        Return 2
                    End If
                    m_intMaxNumDigitsAfterDecimal = oFunctionalType.NumDigitsAfterDecimal
                Else
                    ' multiple currency types, get the max from them all
                    Dim oTemp As Object = m_dataAction.ExecuteScalar("SELECT MAX(NumDigitsAfterDecimal) FROM " & Me.m_strDBPrefix & "tbl_CurrencyTypes", DataServices.IZalleviaDataAction.DSLCacheSetting.BaseOnEntityEvents)
                    If IsNumeric(oTemp) Then
                        m_intMaxNumDigitsAfterDecimal = CInt(oTemp)
                    End If
                    ' An empty table gives a non-numeric MAX, leaving -1, so the value falls back
                    ' to 2 digits. A stored MAX of 4 gives 4.
                    If m_intMaxNumDigitsAfterDecimal < 0 Then
                        m_intMaxNumDigitsAfterDecimal = 2
                    End If
                End If
            End If
            Return Me.m_intMaxNumDigitsAfterDecimal
        End Get
    End Property

    ''' <summary>
    ''' Returns the functional currency for the given organization.
    ''' </summary>
    ''' <param name="OrganizationID">The OrganizationID of the organization to obtain the functional currency for. If not provide, must be -1</param>
    Public Overridable ReadOnly Property FunctionalCurrencyType(ByVal OrganizationID As Long) As CurrencyTypeData
        Get
            Dim intCurrencyTypeID As Integer = -1
            Dim oTemp As Object
            Dim params() As IDataParameter
            ' Checked again inside the lock so that concurrent callers query the database only
            ' once per organization.
            If Not (s_hshOrgFunctionalCurrencyType.ContainsKey(OrganizationID)) Then
                SyncLock (Me.m_oSyncLock)
                    If Not (s_hshOrgFunctionalCurrencyType.ContainsKey(OrganizationID)) Then
                        ' recheck within lock just in case multiple threads tried to access this method at once
                        ' calling this method will push the functional currency for this org into the cache
                        ReDim params(0)
                        params(0) = Me.m_dataAction.GetDataParameter("@OrganizationID", SqlDbType.BigInt, OrganizationID)
                        oTemp = Me.m_dataAction.ExecuteScalarParametrized(Me.m_strDBPrefix & "spGetFunctionalCurrencyTypeIDForOrganization", CommandType.StoredProcedure, params)
                        If IsNumeric(oTemp) Then
                            intCurrencyTypeID = CInt(oTemp)
                        End If
                        ' A missing, non-numeric, zero or negative ID is not cached, so it is
                        ' looked up again on each call and the property returns Nothing.
                        If (intCurrencyTypeID <= 0) Then
                            ' Nothing found for this OrganizationID, so find it when we need to in case it changes.
                        Else
                            If Not s_hshOrgFunctionalCurrencyType.ContainsKey(OrganizationID) Then
                                ' add the value to the shared cache
                                s_hshOrgFunctionalCurrencyType.Add(OrganizationID, intCurrencyTypeID)
                            End If
                        End If
                    Else
                        ' another thread already cached the functional currency type id for this org
                        intCurrencyTypeID = s_hshOrgFunctionalCurrencyType(OrganizationID)
                    End If
                End SyncLock
            Else
                ' functional currency type id for this org is already cached
                SyncLock (Me.m_oSyncLock)
                    s_hshOrgFunctionalCurrencyType.TryGetValue(OrganizationID, intCurrencyTypeID)
                End SyncLock
                If (intCurrencyTypeID <= 0) Then
                    Return Me.FunctionalCurrencyType(OrganizationID)
                End If
            End If
            ' Only a positive ID reaches CurrencyType, and always without ForceRefresh, so cached
            ' data is reused.
            If (intCurrencyTypeID > 0) Then
                ' only call this if found something to pass in, cant let ForceRefresh flag default to true
                ' as it would endlessly loop as this property might be called repeatedly to set it!
                Return Me.CurrencyType(intCurrencyTypeID, False)
            End If
            Return Nothing
        End Get
    End Property

    Public Sub RemoveCurrencyTypeFromCache(ByVal CurrencyTypeID As Integer)
        If (s_hshCurrencyTypes.ContainsKey(CurrencyTypeID)) Then
            SyncLock (Me.m_oSyncLock)
                s_hshCurrencyTypes.Remove(CurrencyTypeID)
            End SyncLock
        End If
    End Sub
    ''' <summary>
    ''' Removes all cached currency type data
    ''' </summary>
    ''' <remarks>You can call this method to flush all cached currency type data</remarks>
    Public Sub Clear()
		If s_hshCurrencyTypes.Count > 0 OrElse s_hshOrgFunctionalCurrencyType.Count > 0 OrElse m_blnMultipleCurrenciesInUseCalculated OrElse m_intMaxNumDigitsAfterDecimal <> -1 Then
            SyncLock (Me.m_oSyncLock)
                s_hshCurrencyTypes.Clear()
                Me.s_hshOrgFunctionalCurrencyType.Clear()
                Me.m_blnMultipleCurrenciesInUseCalculated = False
                Me.m_intMaxNumDigitsAfterDecimal = -1
            End SyncLock
        End If
    End Sub

    Private Sub m_oListener_MessageReceived(ByVal MessageFilter As String, ByVal MessageText As String) Handles m_oListener.MessageReceived
        ' Only messages longer than six characters that begin with Update or Insert evict
        ' anything; all other messages leave the cache as it is.
        If (MessageText.Length > 6) Then
            ' check type of change
            Dim strEntity As String = MessageText.Substring(0, 6)
            If (String.Compare(strEntity, "Update", True) = 0) OrElse (String.Compare(strEntity, "Insert", True) = 0) Then
                ' find ID in message text
                Dim intIndex1, intIndex2 As Integer
                intIndex1 = MessageText.IndexOf(ZalleviaMessage.m_IDDelim)
                intIndex2 = MessageText.IndexOf(ZalleviaMessage.m_IDDelim, intIndex1 + 1)
                If (intIndex1 >= 0) AndAlso (intIndex2 >= 0) Then
                    ' The ID is the text between the first two delimiters. With delimiters at
                    ' positions 6 and 9, this takes 2 characters from position 7.
                    Dim strID As String = MessageText.Substring(intIndex1 + 1, intIndex2 - (intIndex1 + 1))
                    If IsNumeric(strID) Then
                        Dim intID As Integer = CInt(strID)
                        ' Non-numeric and non-positive IDs are ignored.
                        If intID > 0 Then
                            ' make sure this record is removed from that entity's cache
                            If MessageFilter = MessageFilters.m_tblCurrencyTypes Then
                                ' Only the changed type is dropped; it is reloaded on its next
                                ' lookup.
                                Me.RemoveCurrencyTypeFromCache(intID)
                            ElseIf MessageFilter = MessageFilters.m_vwOrganizations Then
                                ' need to clear the functional currency array cache global variable
                                If (Me.s_hshOrgFunctionalCurrencyType.ContainsKey(intID)) Then
                                    ' The organization ID is the key, so that organization's
                                    ' functional currency is looked up again on the next request.
                                    SyncLock (Me.m_oSyncLock)
                                        Me.s_hshOrgFunctionalCurrencyType.Remove(intID)
                                    End SyncLock
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

End Class
