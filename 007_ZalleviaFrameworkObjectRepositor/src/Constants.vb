' Holds the resource keys for the repository's localized messages, plus a shared resource manager
' that turns any key into text for the current UI culture. Callers pass either one of these
' constants or their own key string to GetLocalString, which returns the key itself when no
' resource exists.
Imports System
Imports System.Resources

''' <summary>
''' Contains the constant resource IDs for the localization items.
''' </summary>
Public Class Constants
    ' Translatable Strings
    Public Const ITEM_DELETED_MESSAGE As String = "ITEM_DELETED_MESSAGE"
    ''' <summary>
    ''' The values are resource lookup keys, not the text users see; pass them through
    ''' GetLocalString to get the translated message.
    ''' </summary>
    Public Const CONFIGURATION_EXCEPTION_MESSAGE As String = "CONFIGURATION_EXCEPTION_MESSAGE"
    Public Const GETENTITYOBJECT_EXCEPTION_MESSAGE As String = "GETENTITYOBJECT_EXCEPTION_MESSAGE"
    Public Const SAVEENTITYOBJECT_EXCEPTION_MESSAGE As String = "SAVEENTITYOBJECT_EXCEPTION_MESSAGE"
    Public Const DELETEENTITYOBJECT_EXCEPTION_MESSAGE As String = "DELETEENTITYOBJECT_EXCEPTION_MESSAGE"
    Public Const SQL_EXCEPTION_MESSAGE As String = "SQL_EXCEPTION_MESSAGE"
    Public Const INFOFILEREGISTER_EXCEPTION_MESSAGE As String = "INFOFILEREGISTER_EXCEPTION_MESSAGE"
    Public Const INFOFILECOPY_EXCEPTION_MESSAGE As String = "INFOFILECOPY_EXCEPTION_MESSAGE"
    Public Const INFOFILETRANSFER_EXCEPTION_MESSAGE As String = "INFOFILETRANSFER_EXCEPTION_MESSAGE"
    Public Const INFOFILECONTEXT_EXCEPTION_MESSAGE As String = "INFOFILECONTEXT_EXCEPTION_MESSAGE"
    Public Const INFOFILEDELETE_EXCEPTION_MESSAGE As String = "INFOFILEDELETE_EXCEPTION_MESSAGE"
    Public Const INFOFILEPACKAGE_EXCEPTION_MESSAGE As String = "INFOFILEPACKAGE_EXCEPTION_MESSAGE"
    Public Const OBJECTREPOSITORYSERVICE_EXCEPTION_MESSAGE As String = "OBJECTREPOSITORYSERVICE_EXCEPTION_MESSAGE"
    Public Const DELETEOBJECTBYNAME_EXCEPTION_MESSAGE As String = "DELETEOBJECTBYNAME_EXCEPTION_MESSAGE"
    Public Const OBJECT_NOT_FOUND_EXCEPTION_MESSAGE As String = "OBJECT_NOT_FOUND_EXCEPTION_MESSAGE"
    Public Const PACKAGE_NOT_FOUND_EXCEPTION_MESSAGE As String = "PACKAGE_NOT_FOUND_EXCEPTION_MESSAGE"
    Public Const NOTYETIMPLEMENTED_EXCEPTION_MESSAGE As String = "NOTYETIMPLEMENTED_EXCEPTION_MESSAGE"
    Public Const GETOBJECTIDBYNAME_EXCEPTION_MESSAGE As String = "GETOBJECTIDBYNAME_EXCEPTION_MESSAGE"
    Public Const GETCONFIGURATION_EXCEPTION_MESSAGE As String = "GETCONFIGURATION_EXCEPTION_MESSAGE"
    Public Const GETDATABASEFROMENTITY_EXCEPTION_MESSAGE As String = "GETDATABASEFROMENTITY_EXCEPTION_MESSAGE"
    Public Const DIRECTSTOREOBJECTBLOB_EXCEPTION_MESSAGE As String = "DIRECTSTOREOBJECTBLOB_EXCEPTION_MESSAGE"
    Public Const DIRECTSTOREOBJECTUPDATE_EXCEPTION_MESSAGE As String = "DIRECTSTOREOBJECT_EXCEPTION_MESSAGE"
    Public Const GETENTITYATTRIBUTE_EXCEPTION_MESSAGE As String = "GETENTITYATTRIBUTE_EXCEPTION_MESSAGE"

    ''' <summary>
    ''' The manager finds resources by the full name of the Constants type in its own assembly. It
    ''' is shared, so it is built once when the class is first used.
    ''' </summary>
    Private Shared ResMan As New ResourceManager(GetType(Constants))

    ''' <summary>
    ''' Looks the key up for the current UI culture. A missing resource never yields Nothing: if
    ''' "ABC" has no entry, the result is "ABC".
    ''' </summary>
    Public Shared Function GetLocalString(ByVal LocalString As String) As String
        ' This is just a convenient wrapper around getting the translated resource for a string.
        Dim ResourceString As String = ResMan.GetString(LocalString)
        ' Falling back to the key keeps String.Format callers from receiving Nothing as the format
        ' string.
        If ResourceString Is Nothing Then
            Return LocalString
        Else
            Return ResourceString
        End If
    End Function

End Class
