' Gathers the resource keys, SQL text pieces, entity names and assembly/type name pairs used
' across the application, and turns the keys into user-facing text. Every message property or
' function hands its key to GetResourceString and, where the text has placeholders, fills them
' with String.Format from its own arguments. GetResourceString reads the text from a
' ResourceManager built on ConstantsResource. Once UserCredentials has been assigned, it passes
' the key, that text and the credentials to CultureUtility.GetCultureLocal and returns that result
' instead. All state is Shared, so credentials assigned once affect every later lookup by any
' caller and must be set before messages are requested if the credential-aware text is wanted. A
' lookup that yields Nothing returns the key itself.
Imports System
Imports System.Resources
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.DataServices

''' -----------------------------------------------------------------------------
''' <summary>
''' Contains constants used by the application.
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------
Public Class Constants
    ''' <summary>
    ''' Each value here is identical to its constant name and doubles as a key into the resource
    ''' table; the members below pass these same strings, mostly as local Const copies and in a few
    ''' places by naming the constant directly.
    ''' </summary>
    Public Const CANNOT_CREATE_APPLICATION As String = "CANNOT_CREATE_APPLICATION"
    Public Const INVALID_ENTITY_ID As String = "INVALID_ENTITY_ID"
    Public Const INVALID_ENTITY_NAME As String = "INVALID_ENTITY_NAME"
    Public Const INVALID_VIEW_ID As String = "INVALID_VIEW_ID"
    Public Const EMPTY_STRING_ERROR As String = "EMPTY_STRING_ERROR"
    Public Const NUMBER_LESS_THAN_ONE_ERROR As String = "NUMBER_LESS_THAN_ONE_ERROR"
    Public Const INVALID_COMMAND_TYPE As String = "INVALID_COMMAND_TYPE"
    Public Const INVALID_COMMAND_STRING As String = "INVALID_COMMAND_STRING"
    Public Const COMMAND_STRING_NOT_SPECIFIED As String = "COMMAND_STRING_NOT_SPECIFIED"
    Public Const COMMAND_STRING_NO_ENTITY As String = "COMMAND_STRING_NO_ENTITY"
    Public Const KEY_NOT_IN_COLLECTION As String = "KEY_NOT_IN_COLLECTION"
    Public Const VALUE_TYPE_MISMATCH As String = "VALUE_TYPE_MISMATCH"
    Public Const ENTITY_PERMISSIONS_RETRIEVAL_FAILURE As String = "ENTITY_PERMISSIONS_RETRIEVAL_FAILURE"
    Public Const ENTITY_DEPENDENCY_TOPIC_CODE_FAILURE As String = "ENTITY_DEPENDENCY_TOPIC_CODE_FAILURE"
    Public Const ENTITY_DEPENDENCY_FAILURE As String = "ENTITY_DEPENDENCY_FAILURE"
    ''' <summary>
    ''' Keys for the display name of each plug-in kind, selected by EntityPlugInTypeText; the
    ''' UNKNOWN key is the answer for any enum value not listed there.
    ''' </summary>
    Public Const ENTITY_PLUG_IN_TYPE_DATA As String = "ENTITY_PLUG_IN_TYPE_DATA"
    Public Const ENTITY_PLUG_IN_TYPE_DUPLICATE_CHECK As String = "ENTITY_PLUG_IN_TYPE_DUPLICATE_CHECK"
    Public Const ENTITY_PLUG_IN_TYPE_EXTENSION As String = "ENTITY_PLUG_IN_TYPE_EXTENSION"
    Public Const ENTITY_PLUG_IN_TYPE_VERIFICATION As String = "ENTITY_PLUG_IN_TYPE_VERIFICATION"
    Public Const ENTITY_PLUG_IN_TYPE_VIEWER As String = "ENTITY_PLUG_IN_TYPE_VIEWER"
Public Const ENTITY_PLUG_IN_TYPE_FIND As String = "ENTITY_PLUG_IN_TYPE_FIND"
Public Const ENTITY_PLUG_IN_TYPE_MERGE As String = "ENTITY_PLUG_IN_TYPE_MERGE"
    Public Const ENTITY_PLUG_IN_TYPE_UNKNOWN As String = "ENTITY_PLUG_IN_TYPE_UNKNOWN"
    Public Const ENTITY_PLUG_IN_MISSING_ASSEMBLY As String = "ENTITY_PLUG_IN_MISSING_ASSEMBLY"
    Public Const ENTITY_PLUG_IN_MISSING_CLASS As String = "ENTITY_PLUG_IN_MISSING_CLASS"
    ''' <summary>
    ''' Keys for the permission word inserted into the two permission-denied messages, chosen from
    ''' PermissionRequested text such as "Read" or "Object Viewer".
    ''' </summary>
    Public Const PERMISSION_READ As String = "PERMISSION_READ"
    Public Const PERMISSION_CREATE As String = "PERMISSION_CREATE"
    Public Const PERMISSION_EDIT As String = "PERMISSION_EDIT"
    Public Const PERMISSION_DELETE As String = "PERMISSION_DELETE"
    Public Const PERMISSION_OBJECT_VIEWER As String = "PERMISSION_OBJECT_VIEWER"
    Public Const PERMISSION_MERGE As String = "PERMISSION_MERGE"
    Public Const ENTITY_PERMISSION_DENIED As String = "ENTITY_PERMISSION_DENIED"
    Public Const RECORD_PERMISSION_DENIED As String = "RECORD_PERMISSION_DENIED"
    Public Const FIND_ERROR As String = "FIND_ERROR"
    Public Const FIND_ERROR_CAPTION As String = "FIND_ERROR_CAPTION"
    Public Const FIND_NO_RECORDS As String = "FIND_NO_RECORDS"
    Public Const FIND_RESULTS_CAPTION As String = "FIND_RESULTS_CAPTION"
    ''' <summary>
    ''' Caption keys chosen by DependencyCaptionMessage from a field name.
    ''' </summary>
    Public Const DEPENDENCY_ENTITY_CAPTION As String = "DEPENDENCY_ENTITY_CAPTION"
    Public Const DEPENDENCY_SUBTYPE_CAPTION As String = "DEPENDENCY_SUBTYPE_CAPTION"
    Public Const DEPENDENCY_FIELD_CAPTION As String = "DEPENDENCY_FIELD_CAPTION"
    Public Const DEPENDENCY_RECORD_ID_CAPTION As String = "DEPENDENCY_RECORD_ID_CAPTION"
    Public Const DEPENDENCY_HAS_DEPENDENCIES_CAPTION As String = "DEPENDENCY_HAS_DEPENDENCIES_CAPTION"
    Public Const RECORD_HISTORY_NO_PERMISSION_MESSAGE As String = "RECORD_HISTORY_NO_PERMISSION_MESSAGE"
    Public Const RECORD_HISTORY_SHOW_ERROR_MESSAGE As String = "RECORD_HISTORY_SHOW_ERROR_MESSAGE"
    ''' <summary>
    ''' Caption keys chosen by RecordHistoryCaptionMessage from a field name.
    ''' </summary>
    Public Const RECORD_HISTORY_VERSION_CAPTION As String = "RECORD_HISTORY_VERSION_CAPTION"
    Public Const RECORD_HISTORY_DATE_UPDATED_CAPTION As String = "RECORD_HISTORY_DATE_UPDATED_CAPTION"
    Public Const RECORD_HISTORY_WHO_UPDATED_CAPTION As String = "RECORD_HISTORY_WHO_UPDATED_CAPTION"
    Public Const RECORD_HISTORY_CHANGES_CAPTION As String = "RECORD_HISTORY_CHANGES_CAPTION"
    Public Const RECORD_HISTORY_COMMENTS_CAPTION As String = "RECORD_HISTORY_COMMENTS_CAPTION"
    Public Const RECORD_HISTORY_CONFIRM_RESTORE As String = "RECORD_HISTORY_CONFIRM_RESTORE"
    Public Const RECORD_HISTORY_MSG_BOX_CAPTION As String = "RECORD_HISTORY_MSG_BOX_CAPTION"
    Public Const DISPLAY_SUBTYPE_DIALOG_PARAMETER_ERROR As String = "DISPLAY_SUBTYPE_DIALOG_PARAMETER_ERROR"
    Public Const VIEWER_FAILURE As String = "VIEWER_FAILURE"
    Public Const MESSAGE_BOX_CAPTION As String = "MESSAGE_BOX_CAPTION"
    Public Const VIEW_FORM_CAPTION_CREATE As String = "VIEW_FORM_CAPTION_CREATE"
    Public Const VIEW_FORM_CAPTION_LOAD As String = "VIEW_FORM_CAPTION_LOAD"
    ''' <summary>
    ''' These come in pairs: an assembly name without the .dll extension, followed by a full type
    ''' name within it. The two halves of a pair must be changed together.
    ''' </summary>
    Public Const GENERIC_ENTITY_ASSEMBLY As String = "MitaNex" ' Assembly name for MitaNex.dll
    Public Const GENERIC_ENTITY_TYPE As String = "Zallevia.Framework.BusinessLogic.GenericEntity.MitaNex" ' Type name for MitaNex
    Public Const GENERIC_FIND_ASSEMBLY As String = "ZalleviaGenericFind" ' Assembly name for ZalleviaGenericFind.dll
    Public Const GENERIC_FIND_TYPE As String = "Zallevia.Framework.Application.GenericFind" ' Type name for GenericFind
    Public Const FORM_TEMPLATE_HOST_ASSEMBLY As String = "ZalleviaFormTemplateHost" ' Assembly name for ZalleviaFormTemplateHost.dll
    Public Const FORM_TEMPLATE_HOST_TYPE As String = "Zallevia.Framework.WindowsForms.ZalleviaFormTemplateHost" ' Type name for ZalleviaFormTemplateHost
    Public Const IAPTIFY_OBJECTVIEWER_ASSEMBLY As String = "ZalleviaObjectViewer"
    Public Const IAPTIFY_OBJECTVIEWER_CLASS As String = "Zallevia.Framework.WindowsForms.ZalleviaObjectViewer"
    Public Const IAPTIFY_VIEWDIALOG_ASSEMBLY As String = "ZalleviaViewDialog"
    Public Const IAPTIFY_VIEWDIALOG_CLASS As String = "Zallevia.Framework.WindowsForms.ZalleviaViewDialog"
    ''' <summary>
    ''' Text pieces of SQL and names. DOT joins a database and an object of its default schema.
    ''' </summary>
    Public Const EMPTY_STRING As String = ""
    Public Const SPACE As String = " "
    Public Const PERIOD As String = "."
    Public Const DOT As String = ".."
    Public Const COLON As String = ":"
    Public Const COMMA As String = ","
    ''' <summary>
    ''' Shadows lets the constant take the name of the Equals methods inherited from Object. Inside
    ''' this class the name resolves to the string "=", not to those methods.
    ''' </summary>
    Public Shadows Const EQUALS As String = "="
    Public Const OPENBRACKET As String = "("
    ''' <summary>
    ''' The same CR+LF pair as the runtime's vbNewLine. References qualified by this class, or made
    ''' from inside it, get this constant.
    ''' </summary>
    Public Const vbNewLine As String = ControlChars.CrLf
    ''' <summary>
    ''' Tokens carry no surrounding spaces, so joining them needs SPACE. For example, SELECT_KEYWORD
    ''' &amp; SPACE &amp; ID_FIELD gives "SELECT ID".
    ''' </summary>
    Public Const SELECT_KEYWORD As String = "SELECT"
    Public Const FROM_KEYWORD As String = "FROM"
    Public Const WHERE_KEYWORD As String = "WHERE"
    Public Const ID_FIELD As String = "ID"
    Public Const FldRecordID As String = "RecordID"
    ''' <summary>
    ''' Entity names.
    ''' </summary>
    Public Const ENTITIES_ENTITY_NAME As String = "Entities"
    ''' <summary>
    ''' Several values differ from their constant names, for example ENTITYDYNAMICVIEWS_ENTITY_NAME
    ''' is "Views", and some contain spaces, so search by value as well as by name when changing
    ''' one.
    ''' </summary>
    Public Const ENTITYDYNAMICVIEWS_ENTITY_NAME As String = "Views"
    Public Const ENTITYMONITORS_ENTITY_NAME As String = "Entity Monitors"
    Public Const EntityTopicCodes As String = "Topic Code Links"
    Public Const EntityCompanyRelations As String = "Entity Company Relations"
    Public Const EntityOrganizationAccess As String = "Organization Access Links"
    Public Const EntityCoPromoTypes As String = "CoPromo Types"


    ''' <summary>
    ''' Built from the ConstantsResource type, so it reads the resources named after that type's
    ''' full name in that type's assembly. GetString uses the current UI culture and returns Nothing
    ''' for an unknown key.
    ''' </summary>
    Private Shared mResourceManager As New ResourceManager(GetType(ConstantsResource))
    ''' <summary>
    ''' Stays Nothing until UserCredentials is assigned; while Nothing, GetResourceString skips the
    ''' culture lookup entirely.
    ''' </summary>
    Private Shared mUserCredentials As UserCredentials
    ''' <summary>
    ''' Holds a key only during one GetResourceString call, which sets it before the credential
    ''' check and resets it to String.Empty before returning. Being Shared, it is a single slot for
    ''' every caller.
    ''' </summary>
    Private Shared mstrResourceKey As String = ""

    ''' <summary>
    ''' Write-only and shared: one assignment switches every later GetResourceString call to the
    ''' credential-aware path, and assigning Nothing switches it back.
    ''' </summary>
    Public Shared WriteOnly Property UserCredentials() As UserCredentials
        Set(ByVal Value As UserCredentials)
            mUserCredentials = Value
        End Set
    End Property

    ''' <summary>
    ''' The date fills placeholder {0} of the resource text. String.Format formats it under the
    ''' current culture, unless the text carries its own specifier such as {0:d}.
    ''' </summary>
    Public Shared Function RecordHistoryConfirmRestoreMessage(ByVal DateUpdated As Date) As String
        Const RESOURCE_KEY As String = "RECORD_HISTORY_CONFIRM_RESTORE"

        Return String.Format(GetResourceString(RESOURCE_KEY), DateUpdated)
    End Function
    Public Shared ReadOnly Property RecordHistoryMsgBoxCaption() As String
        Get
            Const RESOURCE_KEY As String = "RECORD_HISTORY_MSG_BOX_CAPTION"

            Return GetResourceString(RESOURCE_KEY)
        End Get
    End Property
    Public Shared ReadOnly Property RecordHistoryNoPermissionMessage() As String
        Get
            Const RESOURCE_KEY As String = "RECORD_HISTORY_NO_PERMISSION_MESSAGE"

            Return GetResourceString(RESOURCE_KEY)
        End Get
    End Property
    Public Shared ReadOnly Property RecordHistoryShowErrorMessage() As String
        Get
            Const RESOURCE_KEY As String = "RECORD_HISTORY_SHOW_ERROR_MESSAGE"

            Return GetResourceString(RESOURCE_KEY)
        End Get
    End Property
    Public Shared ReadOnly Property ViewFormCaptionCreate() As String
        Get
            Const RESOURCE_KEY As String = "VIEW_FORM_CAPTION_CREATE"

            Return GetResourceString(RESOURCE_KEY)
        End Get
    End Property
    ''' <summary>
    ''' A parameterized ReadOnly property, used like a function; ViewFormCaptionLoad("Sales") fills
    ''' {0} of the resource text with "Sales".
    ''' </summary>
    Public Shared ReadOnly Property ViewFormCaptionLoad(ByVal ViewName As String) As String
        Get
            Const RESOURCE_KEY As String = "VIEW_FORM_CAPTION_LOAD"

            Return String.Format(GetResourceString(RESOURCE_KEY), ViewName)
        End Get
    End Property
    Public Shared ReadOnly Property CannotCreateApplicationMessage() As String
        Get
            Const RESOURCE_KEY As String = "CANNOT_CREATE_APPLICATION"

            Return GetResourceString(RESOURCE_KEY)
        End Get
    End Property
    ''' <summary>
    ''' Overloaded on argument type: a Long picks the INVALID_ENTITY_ID text and is converted with
    ''' CStr first, so InvalidEntityMessage(42) fills {0} with "42". The String overload below picks
    ''' INVALID_ENTITY_NAME instead.
    ''' </summary>
    Public Shared ReadOnly Property InvalidEntityMessage(ByVal EntityID As Long) As String
        Get
            Const RESOURCE_KEY As String = "INVALID_ENTITY_ID"

            Return String.Format(GetResourceString(RESOURCE_KEY), CStr(EntityID))
        End Get
    End Property
    Public Shared ReadOnly Property InvalidEntityMessage(ByVal EntityName As String) As String
        Get
            Const RESOURCE_KEY As String = "INVALID_ENTITY_NAME"

            Return String.Format(GetResourceString(RESOURCE_KEY), EntityName)
        End Get
    End Property
    Public Shared ReadOnly Property EmptyStringErrorMessage(ByVal ParameterName As String) As String
        Get
            Const RESOURCE_KEY As String = "EMPTY_STRING_ERROR"

            Return String.Format(GetResourceString(RESOURCE_KEY), ParameterName)
        End Get
    End Property
    ''' <summary>
    ''' Both values arrive as strings. If the resource text were "{0} is {1}", then calling with
    ''' ("Count", "0") would give "Count is 0".
    ''' </summary>
    Public Shared ReadOnly Property NumberLessThanOneErrorMessage(ByVal ParameterName As String, ByVal ParameterValue As String) As String
        Get
            Const RESOURCE_KEY As String = "NUMBER_LESS_THAN_ONE_ERROR"

            Return String.Format(GetResourceString(RESOURCE_KEY), ParameterName, ParameterValue)
        End Get
    End Property
    ''' <summary>
    ''' The ID goes to String.Format as a Long, not converted first, so a numeric specifier in the
    ''' resource text such as {0:N0} would apply to it.
    ''' </summary>
    Public Shared ReadOnly Property InvalidViewIDMessage(ByVal ViewID As Long) As String
        Get
            Const RESOURCE_KEY As String = "INVALID_VIEW_ID"

            Return String.Format(GetResourceString(RESOURCE_KEY), ViewID)
        End Get
    End Property
    Public Shared ReadOnly Property InvalidCommandType(ByVal CommandType As String) As String
        Get
            Const RESOURCE_KEY As String = "INVALID_COMMAND_TYPE"

            Return String.Format(GetResourceString(RESOURCE_KEY), CommandType)
        End Get
    End Property
    Public Shared ReadOnly Property InvalidCommandString(ByVal CommandString As String) As String
        Get
            Const RESOURCE_KEY As String = "INVALID_COMMAND_STRING"

            Return String.Format(GetResourceString(RESOURCE_KEY), CommandString)
        End Get
    End Property
    Public Shared ReadOnly Property CommandStringNotSpecifiedMessage(ByVal Method As String) As String
        Get
            Const RESOURCE_KEY As String = "COMMAND_STRING_NOT_SPECIFIED"

            Return String.Format(GetResourceString(RESOURCE_KEY), Method)
        End Get
    End Property
    Public Shared ReadOnly Property CommandStringNoEntityMessage(ByVal Method As String) As String
        Get
            Const RESOURCE_KEY As String = "COMMAND_STRING_NO_ENTITY"

            Return String.Format(GetResourceString(RESOURCE_KEY), Method)
        End Get
    End Property
    Public Shared ReadOnly Property KeyNotInCollectionMessage() As String
        Get
            Const RESOURCE_KEY As String = "KEY_NOT_IN_COLLECTION"

            ' String.Format receives no arguments here, so the resource text must contain no
            ' placeholder such as {0}, or a FormatException is thrown; literal braces must be
            ' doubled.
            Return String.Format(GetResourceString(RESOURCE_KEY))
        End Get
    End Property
    Public Shared ReadOnly Property ValueTypeMismatchMessage(ByVal DataType As String) As String
        Get
            Const RESOURCE_KEY As String = "VALUE_TYPE_MISMATCH"

            Return String.Format(GetResourceString(RESOURCE_KEY), DataType)
        End Get
    End Property
    ''' <summary>
    ''' Argument order must match the resource text: the entity name fills {0} and the user ID,
    ''' turned into a string, fills {1}.
    ''' </summary>
    Public Shared ReadOnly Property EntityPermissionsRetrievalFailureMessage( _
      ByVal EntityName As String, _
      ByVal ZalleviaUserID As Long) As String
        Get
            Const RESOURCE_KEY As String = "ENTITY_PERMISSIONS_RETRIEVAL_FAILURE"

            Return String.Format( _
              GetResourceString(RESOURCE_KEY), _
              EntityName, _
              ZalleviaUserID.ToString)
        End Get
    End Property
    ''' <summary>
    ''' Same layout as EntityDependencyFailureMessage below, with the entity name in {0} and the
    ''' record ID as text in {1}; only the resource key differs.
    ''' </summary>
    Public Shared ReadOnly Property EntityDependencyTopicCodeFailureMessage(ByVal EntityName As String, ByVal RecordID As Long) As String
        Get
            Const RESOURCE_KEY As String = "ENTITY_DEPENDENCY_TOPIC_CODE_FAILURE"

            Return String.Format(GetResourceString(RESOURCE_KEY), EntityName, RecordID.ToString)
        End Get
    End Property
    Public Shared ReadOnly Property EntityDependencyFailureMessage(ByVal EntityName As String, ByVal RecordID As Long) As String
        Get
            Const RESOURCE_KEY As String = "ENTITY_DEPENDENCY_FAILURE"

            Return String.Format(GetResourceString(RESOURCE_KEY), EntityName, RecordID.ToString)
        End Get
    End Property
    Public Shared ReadOnly Property EntityPlugInTypeText(ByVal PlugInType As EntityPlugInType) As String
        Get
            ' Maps each listed EntityPlugInType member to its own key. The Else branch takes any
            ' other value, including an integer cast to the enum that matches no member.
            Select Case PlugInType
                Case EntityPlugInType.Entity
                    Return GetResourceString("ENTITY_PLUG_IN_TYPE_DATA")
                Case EntityPlugInType.DuplicateCheck
                    Return GetResourceString("ENTITY_PLUG_IN_TYPE_DUPLICATE_CHECK")
                Case EntityPlugInType.Extension
                    Return GetResourceString("ENTITY_PLUG_IN_TYPE_EXTENSION")
                Case EntityPlugInType.Verification
                    Return GetResourceString("ENTITY_PLUG_IN_TYPE_VERIFICATION")
                Case EntityPlugInType.Viewer
                    Return GetResourceString("ENTITY_PLUG_IN_TYPE_VIEWER")
	Case EntityPlugInType.Find
		Return GetResourceString("ENTITY_PLUG_IN_TYPE_FIND")
	Case EntityPlugInType.Merge
		Return GetResourceString("ENTITY_PLUG_IN_TYPE_MERGE")
                Case Else
                    Return GetResourceString("ENTITY_PLUG_IN_TYPE_UNKNOWN")
            End Select
        End Get
    End Property
    Public Shared ReadOnly Property EntityPlugInMissingDataMessage( _
      ByVal EntityName As String, _
      ByVal PlugInType As EntityPlugInType, _
      ByVal AssemblyName As String, _
      ByVal ClassName As String) As String
        Get
            Const ASSEMBLY_RESOURCE_KEY As String = "ENTITY_PLUG_IN_MISSING_ASSEMBLY"
            Const CLASS_RESOURCE_KEY As String = "ENTITY_PLUG_IN_MISSING_CLASS"

            ' The assembly test comes first, so when both names are empty the missing-assembly
            ' text is chosen; VB's string = treats Nothing as equal to "". PlugInType is handed to
            ' String.Format as the enum value itself, so its placeholder shows the member name
            ' from ToString, not the text from EntityPlugInTypeText.
            If AssemblyName = "" Then
                Return String.Format(GetResourceString(ASSEMBLY_RESOURCE_KEY), EntityName, PlugInType)
            ElseIf ClassName = "" Then
                Return String.Format(GetResourceString(CLASS_RESOURCE_KEY), EntityName, PlugInType)
            End If
        End Get
    End Property
    Public Shared Function EntityPermissionDeniedException( _
      ByVal EntityName As String, _
      ByVal ZalleviaUserID As Long, _
      ByVal PermissionRequested As String) As String
        Const RESOURCE_KEY As String = "ENTITY_PERMISSION_DENIED"
        Dim strTemp As String

        ' Turns the requested permission, given as one of the six English names listed, into its
        ' resource text for insertion below.
        Select Case PermissionRequested
            Case "Read"
                strTemp = GetResourceString("PERMISSION_READ")
            Case "Create"
                strTemp = GetResourceString("PERMISSION_CREATE")
            Case "Edit"
                strTemp = GetResourceString("PERMISSION_EDIT")
            Case "Delete"
                strTemp = GetResourceString("PERMISSION_DELETE")
            Case "Object Viewer"
                strTemp = GetResourceString("PERMISSION_OBJECT_VIEWER")
            Case "Merge"
                strTemp = GetResourceString("PERMISSION_MERGE")
        End Select

        ' Placeholders are user ID {0}, permission word {1} and entity name {2}. For example, user
        ' 7 asking "Edit" on "Orders" supplies "7", the PERMISSION_EDIT text and "Orders".
        Return String.Format( _
          GetResourceString(RESOURCE_KEY), _
          ZalleviaUserID.ToString, _
          strTemp, _
          EntityName)
    End Function
    ''' <summary>
    ''' Uses the same permission-name lookup as EntityPermissionDeniedException, but the message
    ''' carries no user ID.
    ''' </summary>
    Public Shared Function RecordPermissionDeniedMessage(ByVal EntityName As String, ByVal PermissionRequested As String) As String
        Const RESOURCE_KEY As String = "RECORD_PERMISSION_DENIED"
        Dim strTemp As String

        Select Case PermissionRequested
            Case "Read"
                strTemp = GetResourceString("PERMISSION_READ")
            Case "Create"
                strTemp = GetResourceString("PERMISSION_CREATE")
            Case "Edit"
                strTemp = GetResourceString("PERMISSION_EDIT")
            Case "Delete"
                strTemp = GetResourceString("PERMISSION_DELETE")
            Case "Object Viewer"
                strTemp = GetResourceString("PERMISSION_OBJECT_VIEWER")
            Case "Merge"
                strTemp = GetResourceString("PERMISSION_MERGE")
        End Select

        ' Here the permission word is {0} and the entity name {1}, a different order from the
        ' entity-level message above.
        Return String.Format(GetResourceString(RESOURCE_KEY), strTemp, EntityName)
    End Function
    Public Shared Function FindErrorMessage() As String
        Const RESOURCE_KEY As String = "FIND_ERROR"

        Return GetResourceString(RESOURCE_KEY)
    End Function
    Public Shared Function FindErrorCaption() As String
        Const RESOURCE_KEY As String = "FIND_ERROR_CAPTION"

        Return GetResourceString(RESOURCE_KEY)
    End Function
    Public Shared Function FindNoRecordsMessage() As String
        Const RESOURCE_KEY As String = "FIND_NO_RECORDS"

        Return GetResourceString(RESOURCE_KEY)
    End Function
    Public Shared Function FindResultsCaption(ByVal EntityDisplayName As String) As String
        Const RESOURCE_KEY As String = "FIND_RESULTS_CAPTION"

        Return String.Format(GetResourceString(RESOURCE_KEY), EntityDisplayName)
    End Function
    ''' <summary>
    ''' Field is a column name; each case passes the matching caption constant, whose value is
    ''' itself the resource key.
    ''' </summary>
    Public Shared Function DependencyCaptionMessage(ByVal Field As String) As String

        Select Case Field

            Case "EntityName"
                Return GetResourceString(DEPENDENCY_ENTITY_CAPTION)

            Case "SubTypeDisplayName"
                Return GetResourceString(DEPENDENCY_SUBTYPE_CAPTION)

            Case "FieldDisplayName"
                Return GetResourceString(DEPENDENCY_FIELD_CAPTION)

            Case "RecordId"
                Return GetResourceString(DEPENDENCY_RECORD_ID_CAPTION)

            Case "HasDependencies"
                Return GetResourceString(DEPENDENCY_HAS_DEPENDENCIES_CAPTION)

        End Select

    End Function

    ''' <summary>
    ''' Field is a column name; each case passes the matching RECORD_HISTORY caption constant as the
    ''' resource key.
    ''' </summary>
    Public Shared Function RecordHistoryCaptionMessage(ByVal Field As String) As String

        Select Case Field

            Case "VersionNum"
                Return GetResourceString(Constants.RECORD_HISTORY_VERSION_CAPTION)

            Case "DateUpdated"
                Return GetResourceString(Constants.RECORD_HISTORY_DATE_UPDATED_CAPTION)

            ' Both field names receive the same caption text.
            Case "WhoUpdatedDisplay", "WhoUpdated"
                Return GetResourceString(Constants.RECORD_HISTORY_WHO_UPDATED_CAPTION)

            Case "Changes"
                Return GetResourceString(Constants.RECORD_HISTORY_CHANGES_CAPTION)

            Case "Comments"
                Return GetResourceString(Constants.RECORD_HISTORY_COMMENTS_CAPTION)

        End Select

    End Function
    Public Shared Function GetDisplaySubTypeDialogParameterErrorMessage() As String
        Const RESOURCE_KEY As String = "DISPLAY_SUBTYPE_DIALOG_PARAMETER_ERROR"

        Return GetResourceString(RESOURCE_KEY)
    End Function
    Public Shared Function ViewerFailureMessage(ByVal EntityName As String) As String
        Const RESOURCE_KEY As String = "VIEWER_FAILURE"

        Return String.Format(GetResourceString(RESOURCE_KEY), EntityName)
    End Function
    Public Shared Function MessageBoxCaption() As String
        Const RESOURCE_KEY As String = "MESSAGE_BOX_CAPTION"

        Return GetResourceString(RESOURCE_KEY)
    End Function
    ''' <summary>
    ''' Every text in this class is produced here. A missing resource comes back as its own key
    ''' rather than Nothing, so callers formatting the result never receive a null format string
    ''' from a missing entry.
    ''' </summary>
    Public Shared Function GetResourceString(ByVal ResourceKey As String) As String
        Dim strReturn As String
        ' Read first, so the plain text is ready both as the answer when no credentials are set
        ' and as the result if the later branch is skipped.
        strReturn = mResourceManager.GetString(ResourceKey)
        ' Copied into the shared field for the duration of this call; the blank-key test below
        ' checks this copy.
        mstrResourceKey = ResourceKey
        'when user credentials are known, check for a culture specific version of the key
        If Not IsNothing(mUserCredentials) Then
            'if for some reason we cannot find the key as specified, use the plain resource string
            If Not IsNothing(mstrResourceKey) AndAlso mstrResourceKey.Trim.Length > 0 Then
                ' Receives the key, the plain text read again from the ResourceManager, and the
                ' credentials; whatever GetCultureLocal returns, Nothing included, becomes the
                ' result.
                strReturn = CultureUtility.GetCultureLocal(mstrResourceKey, mResourceManager.GetString(ResourceKey), mUserCredentials)
            Else
                ' A key that is empty or only spaces keeps the ResourceManager's own text.
                strReturn = mResourceManager.GetString(ResourceKey)
            End If
        End If
        ' Cleared so the shared field holds no key between calls.
        mstrResourceKey = String.Empty
        ' ReferenceEquals with Nothing is true only for a null result, so an empty string from the
        ' resources is returned unchanged. A key with no entry, such as an absent "FIND_ERROR",
        ' yields "FIND_ERROR".
        If ReferenceEquals(strReturn, Nothing) Then
            Return ResourceKey
        Else
            Return strReturn
        End If
    End Function

End Class
