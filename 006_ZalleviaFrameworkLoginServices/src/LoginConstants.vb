' Holds the fixed names of login settings, the resource keys of login messages and prompts, and
' the error numbers and severities for login failures, plus helpers that turn these into
' LoginException objects. Message constants hold their own names as values, so each one is both a
' resource key and the text shown when no translation is found. Every helper resolves its text
' through GetLocalizedString, which reads from one shared ResourceManager. The exception classes
' that derive from LoginException reuse these constants for their numbers, severities and message
' keys.
Imports System.Resources


''' <summary>
''' Classifications, labels and default values used by all login com
''' </summary>
Public Class LoginConstants
''' <summary>
''' Setting names. Each value is the plain spelling of the setting, so callers never build these
''' strings by hand.
''' </summary>
Public Const APPLICATION_ATTRIBUTE As String = "Application"
Public Const SERVER_ATTRIBUTE As String = "Server"
Public Const USERS_DATABASE_ATTRIBUTE As String = "UsersDatabase"
Public Const ENTITIES_DATABASE_ATTRIBUTE As String = "EntitiesDatabase"
Public Const TRUSTED_ATTRIBUTE As String = "Trusted"
Public Const ZALLEVIA_USER_ID_ATTRIBUTE As String = "ZalleviaUserID"
Public Const CULTURE_ID_ATTRIBUTE As String = "CultureID"
Public Const SYS_ADMIN_USER_ATTRIBUTE As String = "SysAdminUser"
Public Const SQL_LOGIN_ATTRIBUTE As String = "SQLLogin"
Public Const PASSWORD_ATTRIBUTE As String = "Password"
Public Const MAX_LOGIN_ATTEMPTS_ATTRIBUTE As String = "MaxLoginAttempts"
Public Const ALLOW_GUI_ATTRIBUTE As String = "AllowGUI"

Public Const LOGIN_CAPTION_ATTRIBUTE As String = "LoginCaption"
Public Const DISPLAY_SERVER_IN_LOGIN_CAPTION_ATTRIBUTE As String = "DisplayServerInLoginCaption"
Public Const DISPLAY_ENTITIES_DB_IN_LOGIN_CAPTION_ATTRIBUTE As String = "DisplayEntitiesDbInLoginCaption"

Public Const SUGGESTED_SERVER_ATTRIBUTE As String = "SuggestedServer"
Public Const SUGGESTED_USERS_DATABASE_ATTRIBUTE As String = "SuggestedUsersDatabase"
Public Const SUGGESTED_ENTITIES_DATABASE_ATTRIBUTE As String = "SuggestedEntitiesDatabase"
Public Const SUGGESTED_TRUSTED_ATTRIBUTE As String = "SuggestedTrusted"
Public Const SUGGESTED_SQL_LOGIN_ATTRIBUTE As String = "SuggestedSQLLogin"
Public Const SUGGESTED_PASSWORD_ATTRIBUTE As String = "SuggestedPassword"
Public Const VALIDATE_USER_LICENSE_ATTRIBUTE As String = "ValidateUserLicense"
Public Const BRANDING_IMAGE_ATTRIBUTE As String = "BrandingImage"

''' <summary>
''' CreateUnknownLoginException also looks up this key, although it pairs it with number 11500
''' rather than 11000.
''' </summary>
Public Const LOGIN_CANCELLED_EXCEPTION_MESSAGE As String = "LOGIN_CANCELLED_EXCEPTION_MESSAGE"
Public Const LOGIN_CANCELLED_EXCEPTION_NUMBER As Integer = 11000
Public Const LOGIN_CANCELLED_EXCEPTION_SEVERITY As Integer = 200

''' <summary>
''' Used by LoginInActiveZalleviaUserException. Its Message property localizes this key and puts the
''' user name into {0}.
''' </summary>
Public Const LOGIN_INACTIVE_ZALLEVIA_USER_EXCEPTION_MESSAGE As String = "LOGIN_INACTIVE_ZALLEVIA_USER_EXCEPTION_MESSAGE"
Public Const LOGIN_INACTIVE_ZALLEVIA_USER_EXCEPTION_NUMBER As Integer = 11950
    Public Const LOGIN_INACTIVE_ZALLEVIA_USER_EXCEPTION_SEVERITY As Integer = 300

''' <summary>
''' Used by LoginNoUserException, which formats the localized text with the user name in {0}.
''' </summary>
Public Const LOGIN_NO_USER_EXCEPTION_MESSAGE As String = "LOGIN_NO_USER_EXCEPTION_MESSAGE"
Public Const LOGIN_NO_USER_EXCEPTION_NUMBER As Integer = 11900
Public Const LOGIN_NO_USER_EXCEPTION_SEVERITY As Integer = 300

Public Const MISSING_SERVER_MESSAGE As String = "MISSING_SERVER_MESSAGE"
Public Const MISSING_USER_MESSAGE As String = "MISSING_USER_MESSAGE"
Public Const MISSING_PASSWORD_MESSAGE As String = "MISSING_PASSWORD_MESSAGE"
Public Const MISSING_USERS_DATABASE_MESSAGE As String = "MISSING_USERS_DATABASE_MESSAGE"
Public Const MISSING_ENTITIES_DATABASE_MESSAGE As String = "MISSING_ENTITIES_DATABASE_MESSAGE"
Public Const MISSING_USER_ID_OR_PASSWORD_MESSAGE As String = "MISSING_USER_ID_OR_PASSWORD_MESSAGE"
''' <summary>
''' CreateMissingInformationException puts this header's text at index 0, then a Nothing, then the
''' caller's entries, and joins them with new lines. String.Join writes Nothing as empty, so
''' ["Server"] becomes header, a blank line, then "Server". The caller's ArrayList is changed in
''' place.
''' </summary>
Public Const MISSING_LOGIN_INFORMATION_MESSAGE As String = "MISSING_LOGIN_INFORMATION_MESSAGE"
Public Const MISSING_LOGIN_INFORMATION_SEVERITY As Integer = 11100
Public Const MISSING_LOGIN_INFORMATION_NUMBER As Integer = 300

''' <summary>
''' CreateGeneralLoginException uses these, giving error number 11300 with severity 300.
''' </summary>
Public Const GENERAL_LOGIN_EXCEPTION_MESSAGE As String = "GENERAL_LOGIN_EXCEPTION_MESSAGE"
Public Const GENERAL_LOGIN_EXCEPTION_SEVERITY As Integer = 300
Public Const GENERAL_LOGIN_EXCEPTION_NUMBER As Integer = 11300

Public Const PAST_MAXIMUM_ATTEMPTS_EXCEPTION_MESSAGE As String = "PAST_MAXIMUM_ATTEMPTS_EXCEPTION_MESSAGE"
Public Const INSUFFICIENT_PERMISSIONS_MESSAGE As String = "INSUFFICIENT_PERMISSIONS_MESSAGE"
Public Const UNEXPECTED_VERIFY_ENTITYDB_RESULT_MESSAGE As String = "UNEXPECTED_VERIFY_ENTITYDB_RESULT_MESSAGE"

''' <summary>
''' Resource keys for database failures. CreateFormattedLoginException uses
''' UNABLE_TO_VERIFY_TO_ENTITYDB as a format string, so its translation needs a {0} placeholder.
''' </summary>
Public Const DATABASE_EXCEPTION_OCCURED As String = "DATABASE_EXCEPTION_OCCURED"
Public Const UNABLE_TO_CONNECT_TO_DBSERVER As String = "UNABLE_TO_CONNECT_TO_DBSERVER"
Public Const UNABLE_TO_LOGIN_TO_DBSERVER As String = "UNABLE_TO_LOGIN_TO_DBSERVER"
Public Const UNABLE_TO_VERIFY_TO_USERDB As String = "UNABLE_TO_VERIFY_TO_USERDB"
Public Const UNABLE_TO_VERIFY_TO_ENTITYDB As String = "UNABLE_TO_VERIFY_TO_ENTITYDB"
Public Const UNABLE_TO_VALIDATE_ZALLEVIA_USERID As String = "UNABLE_TO_VALIDATE_ZALLEVIA_USERID"
Public Const UNABLE_TO_VALIDATE_CULTUREID As String = "UNABLE_TO_VALIDATE_CULTUREID"
Public Const UNABLE_TO_VALIDATE_SYSADMINFLAG As String = "UNABLE_TO_VALIDATE_SYSADMINFLAG"
Public Const UNABLE_TO_VALIDATE_LICENSE As String = "UNABLE_TO_VALIDATE_LICENSE"

Public Const SAVE_PASSWORD_TO_FILE_WARNING_PROMPT As String = "SAVE_PASSWORD_TO_FILE_WARNING_PROMPT"
Public Const SERVER_PROMPT As String = "SERVER_PROMPT"
Public Const USER_PROMPT As String = "USER_PROMPT"
Public Const PASSWORD_PROMPT As String = "PASSWORD_PROMPT"
Public Const USER_DATABASE_PROMPT As String = "USER_DATABASE_PROMPT"
Public Const ENTITY_DATABASE_PROMPT As String = "ENTITY_DATABASE_PROMPT"

''' <summary>
''' Built once per AppDomain and shared by all lookups. Its resources come from the manifest named
''' after LoginConstantsResource.
''' </summary>
Private Shared mResources As New ResourceManager(GetType(LoginConstantsResource))

''' <summary>
''' The message is stored as given and is not localized. Pass text that is already localized, or a
''' key that a later reader will resolve.
''' </summary>
Friend Shared Function CreateGeneralLoginException(ByVal Message As String, ByVal InnerException As Exception) As Zallevia.Framework.LoginServices.LoginException
    Return New Zallevia.Framework.LoginServices.LoginException(LoginConstants.GENERAL_LOGIN_EXCEPTION_NUMBER, _
     LoginConstants.GENERAL_LOGIN_EXCEPTION_SEVERITY, _
     Message, _
     InnerException)
End Function

''' <summary>
''' The number is fixed at 11400. exceptionMessage fills {0} of the localized template. If no
''' resource exists, the template is the bare key, which has no {0}, so exceptionMessage is dropped
''' from the text while InnerException is still kept.
''' </summary>
Friend Shared Function CreateFormattedLoginException(ByVal exceptionMessage As String, ByVal InnerException As Exception) As Zallevia.Framework.LoginServices.LoginException
    Return New Zallevia.Framework.LoginServices.LoginException(11400, _
     LoginConstants.GENERAL_LOGIN_EXCEPTION_SEVERITY, _
     String.Format(GetLocalizedString("UNABLE_TO_VERIFY_TO_ENTITYDB"), exceptionMessage), _
     InnerException)
End Function

''' <summary>
''' Has no inner exception. The message is resolved at creation time, so it follows the UI culture
''' in effect at the moment of the throw.
''' </summary>
Friend Shared Function CreateUnknownLoginException() As Zallevia.Framework.LoginServices.LoginException
    Return New Zallevia.Framework.LoginServices.LoginException(11500, _
     LoginConstants.GENERAL_LOGIN_EXCEPTION_SEVERITY, _
     GetLocalizedString("LOGIN_CANCELLED_EXCEPTION_MESSAGE"))
End Function

''' <summary>
''' Returns a LoginException with a string containing missing login properties joined with Environment.NewLine.
''' </summary>
''' <param name="MissingPropertyMessages">Collection of localized strings identifying the missing properties</param>
Friend Shared Function CreateMissingInformationException(ByVal MissingPropertyMessages As System.Collections.ArrayList) As Zallevia.Framework.LoginServices.LoginException
    'The MissingLoginException message consists of a localized header and list of the missing properties
    'Make room in the array for the localized header at element 0
    MissingPropertyMessages.Insert(0, Nothing)
    'Add the localized header to the array
    MissingPropertyMessages.Insert(0, GetLocalizedString("MISSING_LOGIN_INFORMATION_MESSAGE"))
    'Create the LoginException with message parsed from list of messages
    Return New Zallevia.Framework.LoginServices.LoginException(LoginConstants.MISSING_LOGIN_INFORMATION_SEVERITY, _
     LoginConstants.MISSING_LOGIN_INFORMATION_NUMBER, _
     String.Join(Environment.NewLine, CType(MissingPropertyMessages.ToArray(GetType(String)), String())))

End Function

''' <summary>
''' ResourceManager.GetString reads CurrentUICulture and returns Nothing when no culture or fallback
''' has the key. The If operator then returns the key unchanged. For example, an absent
''' "SERVER_PROMPT" shows as "SERVER_PROMPT" rather than failing. A Nothing key makes GetString
''' throw ArgumentNullException.
''' </summary>
Friend Shared Function GetLocalizedString(ByVal ResourceKey As String) As String
    ' CR 15052 Pass through ResourceKey if the resource lookup returns Nothing
    Return If(mResources.GetString(ResourceKey), ResourceKey)
End Function

End Class
