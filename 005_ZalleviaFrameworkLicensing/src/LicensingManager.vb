Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.AttributeManagement
Imports Zallevia.Framework.AttributeManagement.Interfaces
Imports Zallevia.Framework.DataServices

<Framework.AttributeManagement.Attribute(GetType(LicensingManager), "True", GetType(Boolean), DefaultValue:="TRUE")> _
Public Class LicensingManager
    Implements ISupportsAttributes
    ' object to control synchronization
    Private Shared mobjSyncLock As New Object
    ' reference the base license or enterprise license
    Private Shared mCurrentUserLicense As LicenseMetaData
    ' user credentials we will be using to connect to the database 
    Private mUserCredentials As UserCredentials

    ' discrete data action object we will be using
    Private mDataAction As DataAction

    Public Sub New(ByVal UserCredentials As UserCredentials)
        ' set the owning class
        mUserCredentials = UserCredentials
        ' All queries in this instance run through this DataAction, built from the same
        ' credentials whose database names prefix the SQL.
        mDataAction = New DataAction(UserCredentials)
    End Sub
    ''' <summary>
    ''' Day comes before month, so a key must be parsed with this same pattern. Swapping to
    ''' yyyy-MM-dd would misread keys written this way.
    ''' </summary>
    Public Shared ReadOnly Property StandardKeyDateFormat() As String

        Get
            Return "yyyy-dd-MM"
        End Get

    End Property
    ''' <summary>
    ''' The cached license is Shared, so the first instance to read this fixes the value for
    ''' every instance in the process, whatever credentials the others hold. If the lookup
    ''' throws, the field stays Nothing and the next read tries again.
    ''' </summary>
    Public ReadOnly Property CurrentUserLicense() As LicenseMetaData

        ' return the current base user license 
        Get
            ' see if the variable has not been set
            If mCurrentUserLicense Is Nothing Then
                ' yes, but be sure we are thread safe, so lock it 
                SyncLock mobjSyncLock
                    ' call it and store the result
                    mCurrentUserLicense = Me.GetLicenseByUser(mUserCredentials.ZalleviaUserID)
                End SyncLock
            End If

            Return mCurrentUserLicense
        End Get

    End Property
    ''' <summary>
    ''' Returns Nothing both when no row matches and after any error, which is published rather
    ''' than thrown.
    ''' </summary>
    Public Function GetLicenseByID(ByVal LicenseID As Long) As LicenseMetaData
        Try

            Dim sSQL As String = "SELECT * FROM " _
                & mUserCredentials.EntitiesDatabase _
                & ".[dbo].[vwZalleviaLicenseData] WHERE ID = " _
                 & LicenseID
            Dim dt As DataTable
            ' execute the SQL, bypass the cache
            ' to ensure that we get the most current data
            dt = mDataAction.GetDataTable(sSQL, IZalleviaDataAction.DSLCacheSetting.BypassCache)

            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then

                ' return a valid license object
                Return New LicenseMetaData(dt.Rows(0), dt)
            Else
                ' no data
                Return Nothing
            End If
        Catch objException As Exception
            ' publish the error
            ExceptionManager.Publish(objException)
            Return Nothing
        Finally

        End Try
    End Function
    ''' <summary>
    ''' Counts licenses of the given type that are active, unexpired, unassigned and not public.
    ''' A null or DBNull result counts as 0.
    ''' </summary>
    Public Function GetAvailableLicenseCount(ByVal tLicenseType As LicenseType, ByVal bIncludeTemporary As Boolean) As Long
        Dim objResult As Object
        ' {0} takes the type name built below and {1} an optional extra clause. This query has
        ' no database prefix, so it runs against the connection's default database.
        Dim sSQL As String = "SELECT COUNT(ID) FROM [dbo].[vwZalleviaLicense] WHERE IsActive = 1 AND ExpirationDate > GETDATE() AND LicenseUserID IS NULL " _
             & " AND IsPublic = 0 AND LicenseType = '{0}' {1}"

        ' default to a string the we can
        ' append to the above sql to filter
        ' temporary licenses based upon the bIncludeTemporary
        ' parameter
        Dim sTempLicense As String = ""

        Dim sFilter As String = ""
        ' An enum value not listed leaves sFilter empty, so the query matches LicenseType = ''
        ' only.
        Select Case tLicenseType
            Case LicenseType.ApplicationServer
                sFilter = "Application Server"
            Case LicenseType.ClientAccess
                sFilter = "Client Access"
            Case LicenseType.DatabaseServer
                sFilter = "Database Server"
            Case LicenseType.ReplicatedDatabaseServer
                sFilter = "Replicated Database Server"
            Case LicenseType.SystemAdministrator
                sFilter = "System Administrator"
            Case LicenseType.Temporary
                sFilter = "Temporary"
            Case LicenseType.WebServer
                sFilter = "Web Server"

        End Select

        If Not bIncludeTemporary Then
            sTempLicense = "AND LicenseType <> 'Temporary'"
        End If

        objResult = mDataAction.ExecuteScalar(String.Format(sSQL, sFilter, sTempLicense), IZalleviaDataAction.DSLCacheSetting.BypassCache)
        If objResult Is Nothing OrElse objResult Is System.DBNull.Value Then
            Return 0
        Else
            Return CLng(objResult)
        End If

    End Function

    ''' <summary>
    ''' The duplicate check covers all users, not just UserID. Any user with more than one
    ''' active assignment makes this throw for every caller. A user with no row gets an empty
    ''' LicenseMetaData when flagged as system admin and an exception otherwise.
    ''' </summary>
    Public Function GetLicenseByUser(ByVal UserID As Long) As LicenseMetaData

        ' need to determine if the user has multiple licenses
        Dim dt As System.Data.DataTable
        Dim sSQL As String = "SELECT LicenseUserID FROM [dbo].[vwZalleviaLicenseUserAssignments] WHERE LicenseIsActive = 1 " _
            & "GROUP BY LicenseUserID HAVING COUNT(ID) > 1"

        ' execute the SQL, bypass the cache
        ' since we do not want an old license object
        dt = mDataAction.GetDataTable(sSQL, IZalleviaDataAction.DSLCacheSetting.BypassCache)
        If dt.Rows.Count > 0 Then
            ' multiple licenses applied to user
            Throw New LicensingManagerException("License Manager is unable to identify the user's license, more than one license applied to the user's Zallevia user account.  Contact your Zallevia administrator to resolve this issue.")
            ' system does not support this.
        End If

        sSQL = "SELECT * FROM " _
            & mUserCredentials.EntitiesDatabase _
            & ".[dbo].[vwZalleviaLicenseUserAssignments] WHERE LicenseUserID = " _
            & UserID _
            & " AND LicenseIsActive = 1"


        ' execute the SQL
        ' execute the SQL, bypass the cache
        ' to ensure that we get the most current data
        dt = mDataAction.GetDataTable(sSQL, IZalleviaDataAction.DSLCacheSetting.BypassCache)

        ' Only the first row is used. The check above means no user can have more than one
        ' active assignment at this point.
        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
            ' ensure the the user license is not marked 
            ' inactive due to an upgraded license key.
            If IsInActiveUserLicense(CLng(dt.Rows(0).Item("ID"))) Then
                Throw New LicensingManagerInactiveZalleviaUserLicenseAssignmentException
            End If
            ' we have a user license for the user.
            Return New LicenseMetaData(dt.Rows(0), dt)
        Else
            ' license may be connected to administration user account
            ' or.. the user has no license.   Either way, just return
            If UserIsAdminSystemUser(UserID) Then
                ' user has admin permissions, user is not required to have a 
                ' user license.
                Return New LicenseMetaData()
            Else
                ' user does not have user license, throw exception
                Throw New LicensingManagerNoUserLicenseException
            End If
        End If

    End Function
    Private Function DoesUserLicenseBelongToProperAdministrativeLicense() As Boolean
    End Function
    ''' <summary>
    ''' Counts every assignment for the license that has a user, active or not. A count above
    ''' one is treated as inactive.
    ''' </summary>
    Private Function IsInActiveUserLicense(ByVal LicenseID As Long) As Boolean
        Dim dtLicenses As System.Data.DataTable
        Dim sSQL As String = "SELECT COUNT(ID) FROM " _
               & mUserCredentials.EntitiesDatabase _
               & ".[dbo].[vwZalleviaLicenseUserAssignments] WHERE LicenseID = " & LicenseID _
               & " AND LicenseUserID IS NOT NULL"

        dtLicenses = mDataAction.GetDataTable(sSQL, IZalleviaDataAction.DSLCacheSetting.BypassCache)

        ' COUNT always yields one row, so the throw is reached only when no table comes back.
        If dtLicenses IsNot Nothing AndAlso dtLicenses.Rows.Count > 0 Then
            ' we have user license data
            If CLng(dtLicenses.Rows(0).Item(0)) > 1 Then
                ' license has at least one inactive user license assignment
                Return True
            Else
                ' assume only one license
                Return False
            End If
        Else
            Throw New LicensingManagerInactiveZalleviaUserLicenseAssignmentException()
        End If
    End Function
    ''' <summary>
    ''' Unlike the other lookups this reads through the cache, so a changed AdminSystem flag may
    ''' be seen late. An unknown user throws the same no-license exception as an unlicensed one.
    ''' </summary>
    Private Function UserIsAdminSystemUser(ByVal UserID As Long) As Boolean
        Dim dt As System.Data.DataTable
        ' the users SQL
        Dim sSQL As String = "SELECT  * FROM " _
            & mUserCredentials.EntitiesDatabase _
            & ".[dbo].[vwZalleviaUsers] WHERE ID = " & UserID

        ' execute the SQL
        dt = mDataAction.GetDataTable(sSQL, IZalleviaDataAction.DSLCacheSetting.UseCache)

        If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then

            ' does the user have admin permissions on system
            If CStr(dt.Rows(0).Item("AdminSystem")).Trim.ToUpper = "TRUE" Then
                ' YES!
                Return True
            Else
                ' not admin
                Return False

            End If
        Else
            Throw New LicensingManagerNoUserLicenseException

        End If
    End Function

    ''' <summary>
    ''' Only the no-license exception is swallowed here. Duplicate or inactive assignment
    ''' exceptions from GetLicenseByUser reach the caller. An admin user's empty LicenseMetaData
    ''' is not Nothing, so it is returned and no assignment is made.
    ''' </summary>
    Public Function AssignUserLicense(ByVal UserID As Long) As LicenseMetaData

        Try

            ' attempt to open the license
            Dim objLicense As LicenseMetaData = Me.GetLicenseByUser(UserID)

            If objLicense IsNot Nothing Then
                ' return the object, user already has a user license
                Return objLicense
            End If
        Catch exLicense As LicensingManagerNoUserLicenseException
            ' do nothing, we are assigning a user license
        End Try

        Try
            Dim dt As DataTable
            Dim objLicense As LicenseMetaData
            Dim sSQL As String = "SELECT * FROM [" & mUserCredentials.UsersDatabase _
            & "].[dbo].[vwZalleviaUsersDataASPNet] WHERE AvailableForUserLicenseAssignment = 1"


            dt = mDataAction.GetDataTable(sSQL, IZalleviaDataAction.DSLCacheSetting.BypassCache)

            ' Falls back to the hierarchical view when the first view returns no table or no
            ' open license.
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then
                sSQL = "SELECT * FROM [" & mUserCredentials.UsersDatabase _
               & "].[dbo].[vwZalleviaUsersHierarchical]  WHERE AvailableForUserLicenseAssignment = 1"

                dt = mDataAction.GetDataTable(sSQL, IZalleviaDataAction.DSLCacheSetting.BypassCache)
            End If

            If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then

                ' The first open row is taken; nothing here orders the candidates.
                objLicense = New LicenseMetaData(dt.Rows(0), dt)

                ' assign the user license
                sSQL = mUserCredentials.UsersDatabase & ".[dbo].[spZalleviaInsertLicenseUserAssignment]"
                ' set up the parameters
                Dim mParams(5) As IDataParameter
                ' ID is written back by the stored procedure and is not read afterwards.
                mParams(0) = mDataAction.GetDataParameter("ID", SqlDbType.BigInt)
                mParams(0).Direction = ParameterDirection.Output
                mParams(1) = mDataAction.GetDataParameter("LicenseID", SqlDbType.Int, objLicense.ID)
                mParams(2) = mDataAction.GetDataParameter("LicenseUserID", SqlDbType.Int, UserID)
                mParams(3) = mDataAction.GetDataParameter("ActivationDate", SqlDbType.DateTime, Date.Now)
                ' A new assignment starts active, with no deactivation date and an empty
                ' reason.
                mParams(4) = mDataAction.GetDataParameter("DeactivationDate", SqlDbType.DateTime, System.DBNull.Value)
                mParams(5) = mDataAction.GetDataParameter("DeactivationReason", SqlDbType.NVarChar, -1, "")

                ' execute the non query
                mDataAction.ExecuteNonQueryParametrized(sSQL, CommandType.StoredProcedure, mParams)

                ' The assignment is already stored at this point. Publishing only records the
                ' event, and the temporary license is still returned.
                If String.Compare(dt.Rows(0).Item("LicenseType").ToString.Trim, "Temporary", True) = 0 Then
                    ' notify a temporary license has assigned to a user
                    ExceptionManager.Publish(New Exception("A temporary license has been assigned to a user profile, " _
                            & "to avoid user from being redirected to the license entry form.  This should be a very temporary " _
                            & "situation, solution has already been introduced to avoid this issue.  User ID = " & UserID))
                End If
                Return objLicense

            Else
                Return Nothing
            End If

        Catch objException As Exception
            ' publish the error
            ExceptionManager.Publish(objException)
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Every assignment returned for the user is deactivated, one stored procedure call per
    ''' row. The same two-slot parameter array is refilled on each pass. Errors are not caught
    ''' and reach the caller, but the table is disposed either way. Returns True even when the
    ''' user had no assignment.
    ''' </summary>
    Public Function DeactivateUserLicense(ByVal UserID As Long) As Boolean
        Dim sSQL As String
        Dim mParams(1) As IDataParameter
        Dim dtUserAssigmnent As DataTable = Nothing

        Try
            ' get the user license assignment related to the user
            ' this is based upon user id
            sSQL = mUserCredentials.UsersDatabase _
                & ".[dbo].[spZalleviaGetLicenseUserAssignmentForUser] " _
                & UserID
            ' execute the SQL
            ' execute the SQL, bypass the cache
            ' to ensure that we get the most current data
            dtUserAssigmnent = mDataAction.GetDataTable(sSQL, IZalleviaDataAction.DSLCacheSetting.BypassCache)

            ' is there one
            If dtUserAssigmnent IsNot Nothing AndAlso dtUserAssigmnent.Rows.Count > 0 Then

                For Each dr As DataRow In dtUserAssigmnent.Rows


                    ' turn it off
                    sSQL = mUserCredentials.UsersDatabase & ".[dbo].[spZalleviaDeactivateLicenseUserAssignment]"
                    mParams(0) = mDataAction.GetDataParameter("ID", SqlDbType.BigInt, dr.Item("ID"))
                    mParams(1) = mDataAction.GetDataParameter("DeactivationDate", SqlDbType.DateTime, Date.Now)

                    ' execute the stored procedure
                    mDataAction.ExecuteNonQueryParametrized(sSQL, CommandType.StoredProcedure, mParams)
                Next


            End If

            Return True
        Finally
            If dtUserAssigmnent IsNot Nothing Then
                dtUserAssigmnent.Dispose()
            End If
        End Try

    End Function

    Public Function GetAttribute(ByVal Name As String) As Framework.AttributeManagement.Attribute Implements ISupportsAttributes.GetAttribute
        ' return an attribute from the attributes manager
        Return AttributeManager.GetAttribute(Me.GetType, Name)
    End Function


End Class
