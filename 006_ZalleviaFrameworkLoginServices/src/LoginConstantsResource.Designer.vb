
'''<summary>
'''  A strongly-typed resource class, for looking up localized strings, etc.
'''</summary>
<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "2.0.0.0"),  _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
Friend Class LoginConstantsResource
    
    Private Shared resourceMan As Global.System.Resources.ResourceManager
    
    Private Shared resourceCulture As Global.System.Globalization.CultureInfo
    
    Friend Sub New()
        MyBase.New
    End Sub
    
    '''<summary>
    '''  Returns the cached ResourceManager instance used by this class.
    '''</summary>
    Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("Zallevia.Framework.LoginServices.LoginConstantsResource", GetType(LoginConstantsResource).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property
    
    '''<summary>
    '''  Overrides the current thread's CurrentUICulture property for all
    '''  resource lookups using this strongly typed resource class.
    '''</summary>
    Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set
            resourceCulture = value
        End Set
    End Property
    
    Friend Shared ReadOnly Property LocalizedMessage04() As String
        Get
            Return ResourceManager.GetString("LOGIN_CANCELLED_EXCEPTION_MESSAGE", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property LocalizedMessage05() As String
        Get
            Return ResourceManager.GetString("LOGIN_INACTIVE_ZALLEVIA_USER_EXCEPTION_MESSAGE", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property LocalizedMessage06() As String
        Get
            Return ResourceManager.GetString("LOGIN_NO_USER_EXCEPTION_MESSAGE", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property LocalizedMessage08() As String
        Get
            Return ResourceManager.GetString("MISSING_LOGIN_INFORMATION_MESSAGE", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property LocalizedMessage10() As String
        Get
            Return ResourceManager.GetString("MISSING_SERVER_MESSAGE", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property LocalizedMessage12() As String
        Get
            Return ResourceManager.GetString("MISSING_USER_MESSAGE", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property LocalizedMessage09() As String
        Get
            Return ResourceManager.GetString("MISSING_PASSWORD_MESSAGE", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property LocalizedMessage13() As String
        Get
            Return ResourceManager.GetString("MISSING_USERS_DATABASE_MESSAGE", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property LocalizedMessage07() As String
        Get
            Return ResourceManager.GetString("MISSING_ENTITIES_DATABASE_MESSAGE", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property LocalizedMessage11() As String
        Get
            Return ResourceManager.GetString("MISSING_USER_ID_OR_PASSWORD_MESSAGE", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property LocalizedMessage02() As String
        Get
            Return ResourceManager.GetString("GENERAL_LOGIN_EXCEPTION_MESSAGE", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property LocalizedMessage15() As String
        Get
            Return ResourceManager.GetString("PAST_MAXIMUM_ATTEMPTS_EXCEPTION_MESSAGE", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property LocalizedMessage03() As String
        Get
            Return ResourceManager.GetString("INSUFFICIENT_PERMISSIONS_MESSAGE", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property LocalizedMessage26() As String
        Get
            Return ResourceManager.GetString("UNEXPECTED_VERIFY_ENTITYDB_RESULT_MESSAGE", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property DATABASE_EXCEPTION_OCCURED() As String
        Get
            Return ResourceManager.GetString("DATABASE_EXCEPTION_OCCURED", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property LocalizedMessage18() As String
        Get
            Return ResourceManager.GetString("UNABLE_TO_CONNECT_TO_DBSERVER", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property LocalizedMessage19() As String
        Get
            Return ResourceManager.GetString("UNABLE_TO_LOGIN_TO_DBSERVER", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property LocalizedMessage25() As String
        Get
            Return ResourceManager.GetString("UNABLE_TO_VERIFY_TO_USERDB", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property LocalizedMessage24() As String
        Get
            Return ResourceManager.GetString("UNABLE_TO_VERIFY_TO_ENTITYDB", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property LocalizedMessage20() As String
        Get
            Return ResourceManager.GetString("UNABLE_TO_VALIDATE_ZALLEVIA_USERID", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property LocalizedMessage21() As String
        Get
            Return ResourceManager.GetString("UNABLE_TO_VALIDATE_CULTUREID", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property LocalizedMessage23() As String
        Get
            Return ResourceManager.GetString("UNABLE_TO_VALIDATE_SYSADMINFLAG", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property LocalizedMessage22() As String
        Get
            Return ResourceManager.GetString("UNABLE_TO_VALIDATE_LICENSE", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property LocalizedMessage16() As String
        Get
            Return ResourceManager.GetString("SAVE_PASSWORD_TO_FILE_WARNING_PROMPT", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property LocalizedMessage17() As String
        Get
            Return ResourceManager.GetString("SERVER_PROMPT", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property LocalizedMessage28() As String
        Get
            Return ResourceManager.GetString("USER_PROMPT", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property LocalizedMessage14() As String
        Get
            Return ResourceManager.GetString("PASSWORD_PROMPT", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property LocalizedMessage27() As String
        Get
            Return ResourceManager.GetString("USER_DATABASE_PROMPT", resourceCulture)
        End Get
    End Property
    
    Friend Shared ReadOnly Property LocalizedMessage01() As String
        Get
            Return ResourceManager.GetString("ENTITY_DATABASE_PROMPT", resourceCulture)
        End Get
    End Property
End Class
