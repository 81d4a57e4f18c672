Imports Zallevia.Framework.DataServices

#Region "Enumerations"
''' <summary>
'''   Represents the data type of a field.
''' </summary>
Public Enum ZalleviaDataFieldType
    ''' <summary>
    ''' The values are set explicitly, so reordering the members leaves each field type's number
    ''' unchanged.
    ''' </summary>
    Number = 0
    Character = 1
    DateTime = 2
    Time = 3
End Enum

''' ------------------------------------------------------------------------
''' <summary>
'''   Represents a specific operation that involves attachment data.
''' </summary>
''' ------------------------------------------------------------------------
Public Enum AttachmentOperation
    ''' <summary>
    ''' Only the first value is set, so the others follow on: Open is 2, Update is 3 and Delete
    ''' is 4. No member is 0, so an unset variable matches no operation.
    ''' </summary>
    AddAttachment = 1
    OpenAttachment
    UpdateAttachment
    DeleteAttachment
End Enum

''' ------------------------------------------------------------------------
''' <summary>
'''   Represents a specific suboperation done when performing a specific
'''   operation that involves attachment data.
''' </summary>
''' ------------------------------------------------------------------------
Public Enum AttachmentSubOperation
    ''' <summary>
    ''' No values are set, so ProcessingAttachment is 0 and is what an unset variable holds.
    ''' </summary>
    ProcessingAttachment
    RetrieveAttachmentFromDB
    StoreAttachmentInDB
    ReadAttachmentFromFile
    WriteAttachmentToFile
End Enum

''' <summary>
'''   Represents the permission setting of an entity operation.
''' </summary>
Public Enum EntityPermissionType
    ''' <summary>
    ''' NotSet is 0, so every permission field in the structures below starts as NotSet. Deny is
    ''' 4, not 3, and the enum carries no Flags attribute.
    ''' </summary>
    NotSet = 0
    Allow = 1
    Conditional = 2
    Deny = 4
    ''' <summary>
    ''' The generic entity's names for a granted permission.
    ''' </summary>
    [True] = Allow
    Read = Allow
    ptReadOK = Allow
End Enum

''' <summary>
'''   Represents the kind of plug-in attached to an entity.
''' </summary>
Public Enum EntityPlugInType
    ''' <summary>
    ''' Only None is 0, so an unset PlugInType is None. Other stays 99 whatever is
    ''' added before it.
    ''' </summary>
    Viewer = 1
    Entity = 2
    DuplicateCheck = 3
    Extension = 4
    Verification = 5
    Find = 6
    Merge = 7
    Other = 99
    ''' <summary>
    ''' None is the value of a plug-in not yet looked up. A subtype's data class and viewer, and
    ''' the object verification, are the entity's own data, viewer and verification plug-ins.
    ''' </summary>
    None = 0
    SubTypeData = Entity
    SubTypeViewer = Viewer
    VerifyObject = Verification
End Enum

#End Region 'Enumerations

#Region "Structures"
''' <summary>
''' 	allows the user to see the command line information and overided options
''' 	a developer may pass specific parameters to their forms/modules and reference this to extract
''' </summary>
Public Structure CommandStringParameter
    ''' <summary>
    ''' Members declared with Dim in a Structure are Public. Being a value type, it is copied on
    ''' assignment, and unset strings are Nothing rather than "".
    ''' </summary>
    Dim Name As String
    Dim Value As String
End Structure

''' <summary>
''' 	a possible value of an entity attribute and its description
''' </summary>
Public Structure EntityAttributePossibleValue
    Dim Value As String
    Dim Description As String
End Structure

''' <summary>
''' 	the permissions that apply to a single field of an entity
''' </summary>
Public Structure EntityFieldPermission
    Dim Field As String
    Dim Read As EntityPermissionType
    Dim Edit As EntityPermissionType
    Dim InPlaceEdit As EntityPermissionType
End Structure

''' <summary>
''' 	the permissions that apply to an entity
''' </summary>
Public Structure EntityPermissions
    Dim Read As EntityPermissionType
    Dim Create As EntityPermissionType
    Dim Edit As EntityPermissionType
    Dim Delete As EntityPermissionType
    Dim Merge As EntityPermissionType
    Dim ObjectViewer As EntityPermissionType
    Dim AllowInPlaceEditing As EntityPermissionType
End Structure

''' <summary>
''' 	a plug-in that is attached to an entity
''' </summary>
Public Structure EntityPlugIn
    Dim PlugInType As EntityPlugInType
    Dim PlugInTypeName As String
    Dim ObjectName As String
    Dim ObjectTypeID As Integer
    Dim AssemblyName As String
    Dim ClassName As String
End Structure

''' <summary>
''' 	the names of the stored procedures used by an entity
''' </summary>
Public Structure EntityStoredProcedures
    ''' <summary>
    ''' Each name is Nothing until assigned.
    ''' </summary>
    Dim spGetSingle As String
    Dim spGetRelated As String
    Dim spCreate As String
    Dim spUpdate As String
    Dim spDeleteSingle As String
    Dim spDeleteRelated As String
    Dim spAddToList As String
    Dim spGetDependants As String
    Dim spRelinkDependants As String
End Structure
#End Region 'Structures
