' Loads one user's field-level permissions for one entity from a stored procedure and keeps them
' in a collection keyed by field name. The constructor runs the query through DataAction with
' smart caching and turns each row's flags into Allow or Deny values. The typed Item and Add
' members cast between EntityFieldPermission and the base collection's objects.
Imports Zallevia.Framework.DataServices
''' <summary>
''' Collection of permissions for individual fields assigned to a specific user and entity.
''' </summary>
Public Class EntityFieldPermissions
    Inherits ZalleviaCollection

    Private mEntityID As Long
    Private mUserID As Long
    Friend Sub New(ByVal UserCredentials As UserCredentials, ByVal EntityID As Long, ByVal ZalleviaUserID As Long)
        Dim da As New DataAction(UserCredentials)
        Dim strSQL As String
        Dim perm As EntityFieldPermission
        Dim DT As DataTable
        Try
            mEntityID = EntityID
            mUserID = ZalleviaUserID
            ' The procedure name gets the entities database prefix and both ids are appended as
            ' text, so EntityID 5 and user 12 give "...spGetFieldPermissionsForUser @EntityID=5,
            ' @ZalleviaUserID=12".
            strSQL = UserCredentials.EntitiesDatabase & "..spGetFieldPermissionsForUser" _
              & " @EntityID=" & EntityID _
              & ", @ZalleviaUserID=" & ZalleviaUserID
            DT = da.GetDataTable(strSQL, IZalleviaDataAction.DSLCacheSetting.Smart)
            For Each rowTemp As DataRow In DT.Rows
                perm.Field = rowTemp("Field").ToString
                ' CBool raises an exception when a flag column holds DBNull, and the Catch passes
                ' that exception on to the caller.
                If CBool(rowTemp("CanRead")) = True Then
                    perm.Read = EntityPermissionType.Allow
                Else
                    perm.Read = EntityPermissionType.Deny
                End If
                If CBool(rowTemp("CanEdit")) = True Then
                    perm.Edit = EntityPermissionType.Allow
                Else
                    perm.Edit = EntityPermissionType.Deny
                End If
                'If inplace edit is enabled on procedure field permission record
                'and the read/write permissions are both allowed, set the inplace edit permission
                'to allowed.  Otherwise set it to the owner/entity in place edit permission
                If CBool(rowTemp("CanInplaceEdit")) = True Then
                    ' In-place edit is allowed only when both CanInplaceEdit and Edit allow it. A
                    ' field named ISNEW, matched ignoring case and outer spaces, then copies Edit,
                    ' while any other field also needs Editable. For example, with both flags set
                    ' and Editable false, "Name" gets Deny but " isNew " gets Allow.
                    If perm.Edit = EntityPermissionType.Allow Then
                        If Trim(UCase(CStr(rowTemp("Field")))) = "ISNEW" Then
                            perm.InPlaceEdit = perm.Edit
                        ElseIf CBool(rowTemp("Editable")) Then
                            'field-level input permission is already checked for in scripts.vb to determine whether
                            'field-level in-place edit permission is allowed.
                            perm.InPlaceEdit = EntityPermissionType.Allow
                        Else
                            perm.InPlaceEdit = EntityPermissionType.Deny
                        End If
                    Else
                        perm.InPlaceEdit = EntityPermissionType.Deny
                    End If
                Else
                    perm.InPlaceEdit = EntityPermissionType.Deny
                End If
                ' Each entry is keyed by its Field value, so Item(Key) finds a permission by its
                ' field name.
                Add(perm, perm.Field)
            Next
        Catch ex As Exception
            'pass back exception to the caller
            Throw
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' The entity and user ids are kept from the constructor arguments.
    ''' </summary>
    Public ReadOnly Property EntityID() As Long
        Get
            Return mEntityID
        End Get
    End Property
    Public ReadOnly Property ZalleviaUserID() As Long
        Get
            Return mUserID
        End Get
    End Property
    Public Shadows Property Item(ByVal Index As Integer) As EntityFieldPermission
        Get
            Return CType(MyBase.Item(Index), EntityFieldPermission)
        End Get
        Set(ByVal Value As EntityFieldPermission)
            MyBase.Item(Index) = Value
        End Set
    End Property
    Public Shadows Property Item(ByVal Key As String) As EntityFieldPermission
        Get
            Return CType(MyBase.Item(Key), EntityFieldPermission)
        End Get
        Set(ByVal Value As EntityFieldPermission)
            MyBase.Item(Key) = Value
        End Set
    End Property
    Public Overloads Function Add(ByVal Value As EntityFieldPermission) As Integer
        Return MyBase.Add(Value)
    End Function
    Public Overloads Function Add(ByVal Value As EntityFieldPermission, ByVal Key As String) As Integer
        Return MyBase.Add(Value, Key)

    End Function
    ''' <summary>
    ''' This Object overload casts and forwards to the typed overload, so a value that is not an
    ''' EntityFieldPermission raises InvalidCastException and is never stored.
    ''' </summary>
    Public Overrides Function Add(ByVal Value As Object) As Integer
        Return Add(CType(Value, EntityFieldPermission))
    End Function
    ''' <summary>
    ''' This keyed Object overload casts the same way before the typed keyed Add.
    ''' </summary>
    Public Overrides Function Add(ByVal Value As Object, ByVal Key As String) As Integer
        Return Add(CType(Value, EntityFieldPermission), Key)
    End Function

End Class
