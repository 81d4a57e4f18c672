Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement

''' <summary> 
''' Entity level metadata object.  
''' This class provides access to various properties of an entity.
''' </summary> 
Public NotInheritable Class EntityLevelMetaData
  Inherits ReadDataRow
  ''' <summary> 
  ''' Constructor for EntityLevelMetaData class.
  ''' </summary> 
  ''' <param name="MetadataRow">DataRow object containing one (1) row of entity information.</param>
  ''' <param name="Dt">DataTable object containing entity information.</param>
  ''' <remarks>Class is typically referenced through the ZalleviaEntities
  ''' class.</remarks>
  Friend Sub New(ByVal MetadataRow As DataRow, ByVal Dt As DataTable, ByVal UserCredentials As UserCredentials)
    ' MetadataRow should belong to Dt. Children searches MetadataRow's own table, while the child
    ' list and the lazy field, view and filter lists are built from Dt and its DataSet.
    InitEntityMetaData(MetadataRow, Dt, UserCredentials)
  End Sub
  ''' <summary> 
  ''' Constructor for EntityLevelMetaData class.
  ''' Locates entity info for EntityName in the Dt datatable provided
  ''' </summary> 
  ''' <param name="EntityName">String containing name of an entity</param>
  ''' <param name="Dt">DataTable object containing entity information.</param>
  ''' <remarks>
  ''' </remarks>
  Friend Sub New(ByVal EntityName As String, ByVal Dt As DataTable, ByVal UserCredentials As UserCredentials)
    ' When FindEntityRow returns Nothing, InitEntityMetaData throws, so an unknown entity name
    ' always ends in an ApplicationException. Any earlier lookup error has already been published
    ' by then.
    InitEntityMetaData(FindEntityRow(EntityName, Dt), Dt, UserCredentials)
  End Sub

  ''' <summary>
  ''' Child entities are rows in the same table whose ParentID equals this row's ID. For example, ID
  ''' 12 gives the filter "ParentID=12". A row with no children gives an empty array, not Nothing.
  ''' </summary>
  Friend Shared Function SelectChildRows(ByVal RowToSearch As DataRow) As DataRow()
    Dim FilterString As String
    ' filter to look for related rows based on the ID (RowToSeach["ID"])
    FilterString = "ParentID=" & RowToSearch("ID").ToString
    Return RowToSearch.Table.Select(FilterString)
  End Function

  Private Sub InitEntityMetaData(ByVal MetadataRow As DataRow, ByVal Dt As DataTable, ByVal UserCredentials As UserCredentials)
    ' Rejects a missing row before any state is stored, so a constructed instance always has a
    ' CurrentRow.
    If (MetadataRow Is Nothing) Then
      Throw New ApplicationException(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒉᓗᓘᓝᒉᓏᓘᓞᓗᓍᒗ"))
    End If

    ' Every property read through the indexer comes from this row, so later changes to the row
    ' show up on the next read.
    Me.CurrentRow = MetadataRow
    ' initialize our child list so that all children of this row are maintained:
    Me.EntitiesDataTable = Dt

    ' Kept only to hand on to the child entity list built in Children.
    Me.mUserCredentials = UserCredentials
  End Sub

  ''' <summary>
  ''' Looks up the entity by primary key through Rows.Find, so dt must have a primary key set;
  ''' without one Find throws. Any exception, including a null dt or EntityName, is published and
  ''' turned into Nothing instead of being rethrown.
  ''' </summary>
  Protected Function FindEntityRow(ByVal EntityName As String, ByVal dt As DataTable) As DataRow
    Dim drFound As DataRow
    Dim iLBound As Integer
    Dim iMid As Integer
    Dim iUBound As Integer
    Try
      iUBound = dt.Rows.Count - 1
      iLBound = 0
      iMid = 0

      Dim s As String = EntityName.Replace(Chr(160), " "c)

      ' Rows.Find returns Nothing when no row has this key, so a missing entity and a failed
      ' lookup look the same to the caller.
      drFound = dt.Rows.Find(s)

    Catch ex As Exception
      ExceptionManager.Publish(ex)
      drFound = Nothing
    End Try
    Return drFound
  End Function

  ''' <summary> 
  ''' Child entities of the current entity. Used for composite entities. 
  ''' </summary> 
  Public ReadOnly Property Children() As EntityLevelMetaDataList
    Get
      ' no child list, so that needs done:
      If mSubEntitiesSet = False Then
        ' use the static utility method in this class for this:
        mSubEntities = New EntityLevelMetaDataList(EntityLevelMetaData.SelectChildRows(Me.CurrentRow), Me.mEntitiesDataTable, Me.mUserCredentials)
        mSubEntitiesSet = True
      End If
      Return mSubEntities
    End Get
  End Property

  ''' <summary> ID of current entity </summary> 
  Public ReadOnly Property ID() As Long
    Get
      Return Me("ID", TypeCode.Int64)
    End Get
  End Property
  ''' <summary> If current entity is a composite entity, returns ID of parent composite entity. Otherwise, returns 0 </summary> 
  Public ReadOnly Property ParentID() As Long
    Get
      Return Me("ParentID", TypeCode.Int64)
    End Get
  End Property
  ''' <summary> Name of current entity </summary> 
  Public ReadOnly Property Name() As String
    Get
      ' VB's Trim returns an empty string when given Nothing, so the trimmed text properties give
      ' "" rather than Nothing in that case.
      Return Trim(Me("Name", TypeCode.String))
    End Get
  End Property
  ''' <summary> User-configurable Display Name (alias) of current entity </summary> 
  Public ReadOnly Property DisplayName() As String
    Get
      Return Trim(Me("DisplayName", TypeCode.String))
    End Get
  End Property
  ''' <summary> 
  ''' Return a display name in the specified culture.
  ''' </summary>
  ''' <param name="CultureID">ID of the culture</param>
  ''' <param name="UserCredentials">Credentials to use to obtain the display name.</param>
  ''' <returns>Empty string if no display name string is available</returns>
  ''' <remarks></remarks>
  ''' <seealso cref="CultureUtility"></seealso>
  Public ReadOnly Property DisplayNameWithCulture(ByVal CultureID As Long, ByVal UserCredentials As UserCredentials) As String
    Get
      ' DisplayName is passed as the base value, and DisplayCultureStringID selects the localized
      ' string set to look in.
      Return CultureUtility.GetDisplayNameWithCulture(Me.DisplayCultureStringID, CultureID, Me.DisplayName, UserCredentials)
    End Get
  End Property
  ''' <summary> 
  ''' Return a display name for an entity in the specified culture, optionally automatically
  ''' generating the name based on the entity name.  If the EntityLevelMetadata doesn't contain
  ''' a local value for the specified CultureID, and if AutoMapDisplayName is true, then the 
  ''' base display name will be retrieved ("DisplayNameWithCulture(CultureID, false)" will be 
  ''' called, passing false for the AutoMapDisplayName parameter). This value will then be
  ''' automatically converted to the base value using the <see cref="CultureUtility"></see> class's 
  ''' MapOrganizationDisplayName method.
  ''' </summary>
  ''' <param name="CultureID">ID of the culture.</param>
  ''' <param name="AutoMapDisplayName">Boolean value indicating if values should be automatically mapped.</param>
  ''' <param name="UserCredentials">Credentials to use to obtain the display name.</param>
  ''' <returns>Display name in the specified culture, or empty string if not found and if AutoMapDisplayName
  ''' is false, or if no base name value can be located.</returns>
  ''' <remarks></remarks>
  ''' <seealso cref="CultureUtility"></seealso>
  Public ReadOnly Property DisplayNameWithCulture(ByVal CultureID As Long, ByVal AutoMapDisplayName As Boolean, ByVal UserCredentials As UserCredentials) As String
    Get
      ' Same lookup as the two-argument overload, but AutoMapDisplayName controls whether a
      ' missing culture value is derived from the base display name.
      Return CultureUtility.GetDisplayNameWithCulture(Me.DisplayCultureStringID, CultureID, AutoMapDisplayName, Me.DisplayName, UserCredentials)
    End Get
  End Property
  ''' <summary> Plural Name of current entity </summary> 
  Public ReadOnly Property PluralName() As String
    Get
      Return Trim(Me("PluralName", TypeCode.String))
    End Get
  End Property
  ''' <summary> Text description of Entity </summary> 
  Public ReadOnly Property Description() As String
    Get
      Return Trim(Me("Description", TypeCode.String))
    End Get
  End Property
  ''' <summary> Name of BaseView </summary> 
  Public ReadOnly Property BaseView() As String
    Get
      Return Trim(Me("BaseView", TypeCode.String))
    End Get
  End Property
  ''' <summary> Name of BaseTable for Entity </summary> 
  Public ReadOnly Property BaseTable() As String
    Get
      Return Trim(Me("BaseTable", TypeCode.String))
    End Get
  End Property
  ''' <summary> SQL filter applied to entity </summary> 
  Public ReadOnly Property Filter() As String
    Get
      Return Trim(Me("Filter", TypeCode.String))
    End Get
  End Property
  ''' <summary> Fully qualified name of .NET class that acts as custom filter for entity. </summary> 
  Public ReadOnly Property FilterClass() As String
    Get
      Return Trim(Me("FilterClass", TypeCode.String))
    End Get
  End Property
  ''' <summary> Filename of icon used to represent entity </summary> 
  Public ReadOnly Property Icon() As String
    Get
      Return Trim(Me("Icon", TypeCode.String))
    End Get
  End Property
  ''' <summary> Filename of large icon used to represent entity </summary> 
  Public ReadOnly Property IconLarge() As String
    Get
      Return Trim(Me("IconLarge", TypeCode.String))
    End Get
  End Property
  ''' <summary> Text help for the entity </summary> 
  Public ReadOnly Property HelpText() As String
    Get
      Return Trim(Me("HelpText", TypeCode.String))
    End Get
  End Property
  ''' <summary> URL for online help page for entity </summary> 
  Public ReadOnly Property HelpUrl() As String
    Get
      Return Trim(Me("HelpUrl", TypeCode.String))
    End Get
  End Property
  ''' <summary> Name of object used to display help information for the entity </summary> 
  Public ReadOnly Property HelpObject() As String
    Get
      Return Trim(Me("HelpObject", TypeCode.String))
    End Get
  End Property
  ''' <summary> Number of Users licensed for this entity </summary> 
  Public ReadOnly Property LicensedUsers() As Long
    Get
      Return Me("LicensedUsers", TypeCode.Int64)
    End Get
  End Property
  ''' <summary> Number of users licensed and configured for this entity </summary> 
  Public ReadOnly Property ConfiguredUsers() As Long
    Get
      Return Me("ConfiguredUsers", TypeCode.Int64)
    End Get
  End Property
  ''' <summary> ID of default record type for the records within this entity </summary>
  ''' <remarks>This property will return 0 if the default record type
  '''   has not been set or if the entity does not have any record types configured</remarks>
  Public ReadOnly Property DefaultViewTypeID() As Long
    Get
      Return Me("DefaultViewTypeID", TypeCode.Int64)
    End Get
  End Property

  ''' <summary> Default file extension for files stored for this entity </summary> 
  Public ReadOnly Property FileExtension() As String
    Get
      Return Trim(Me("FileExtension", TypeCode.String))
    End Get
  End Property
  ''' <summary> DLL for custom application that is tied to this entity </summary> 
  Public ReadOnly Property AppDLL() As String
    Get
      Return Trim(Me("AppDLL", TypeCode.String))
    End Get
  End Property
  ''' <summary> Fully qualified name of .NET class that acts as custom application for entity. </summary> 
  Public ReadOnly Property AppDLLClass() As String
    Get
      Return Trim(Me("AppDLLClass", TypeCode.String))
    End Get
  End Property

  ''' <summary> DLL for custom extension to the application for this entity </summary> 
  Public ReadOnly Property ExtensionApp() As String
    Get
      Return Trim(Me("ExtensionApp", TypeCode.String))
    End Get
  End Property
  ''' <summary> Fully qualified name of .NET class that acts as custom extension application for entity. </summary> 
  Public ReadOnly Property ExtensionAppClass() As String
    Get
      Return Trim(Me("ExtensionAppClass", TypeCode.String))
    End Get
  End Property
  ''' <summary> Name of data-entry object for this entity </summary> 
  Public ReadOnly Property DataObject() As String
    Get
      Return Trim(Me("DataObject", TypeCode.String))
    End Get
  End Property
  ''' <summary> Name of OLE Server for the Data Object </summary> 
  Public ReadOnly Property DataOLEClass() As String
    Get
      Return Trim(Me("DataOLEClass", TypeCode.String))
    End Get
  End Property
  ''' <summary> Name of data-viewing object for this entity </summary> 
  Public ReadOnly Property VerifyObject() As String
    Get
      Return Trim(Me("VerifyObject", TypeCode.String))
    End Get
  End Property
  ''' <summary> Name of OLE Server for the Verification Object </summary> 
  Public ReadOnly Property VerifyOLEClass() As String
    Get
      Return Trim(Me("VerifyOLEClass", TypeCode.String))
    End Get
  End Property
  ''' <summary> If True, the entity has been installed </summary> 
  Public ReadOnly Property IsInstalled() As Boolean
    Get
      Return Me("IsInstalled", TypeCode.Boolean)
    End Get
  End Property
  ''' <summary> If True, the entity tracks versioning information </summary> 
  Public ReadOnly Property TrackVersions() As Boolean
    Get
      Return Me("TrackVersions", TypeCode.Boolean)
    End Get
  End Property
  ''' <summary> If True, the entity requires a version comment </summary> 
  Public ReadOnly Property RequireVersionComment() As Boolean
    Get
      Return Me("RequireVersionComment", TypeCode.Boolean)
    End Get
  End Property
  ''' <summary> If True, a table should be generated for this Entity </summary> 
  Public ReadOnly Property GenerateTable() As Boolean
    Get
      Return Me("GenerateTable", TypeCode.Boolean)
    End Get
  End Property
  ''' <summary> If True, include this entity in the installation check list </summary> 
  Public ReadOnly Property IncludeInSetupCheckList() As Boolean
    Get
      Return Me("IncludeInSetupCheckList", TypeCode.Boolean)
    End Get
  End Property
  ''' <summary> If True, enable a viewer for the entity </summary> 
  Public ReadOnly Property EnableViewer() As Boolean
    Get
      Return Me("EnableViewer", TypeCode.Boolean)
    End Get
  End Property
  ''' <summary> Name of stored proc which can be used to create a new record for this entity in the DB </summary> 
  Public ReadOnly Property spGetRecord() As String
    Get
      Return Trim(Me("spGetRecord", TypeCode.String))
    End Get
  End Property

  ''' <summary> Name of stored proc used to get related records </summary> 
  Public ReadOnly Property spGetRelatedRecordsOrderBy() As String
    Get
      Return Trim(Me("spGetRelatedRecordsOrderBy", TypeCode.String))
    End Get
  End Property

  ''' <summary> Name of stored proc used to get related records </summary> 
  Public ReadOnly Property spGetRelatedRecords() As String
    Get
      Return Trim(Me("spGetRelatedRecords", TypeCode.String))
    End Get
  End Property

  ''' <summary> Name of stored proc used to update an existing record for this entity </summary> 
  Public ReadOnly Property spUpdateRecord() As String
    Get
      Return Trim(Me("spUpdateRecord", TypeCode.String))
    End Get
  End Property
  ''' <summary> Name of stored proc used to create a record for this entity </summary> 
  Public ReadOnly Property spCreateRecord() As String
    Get
      Return Trim(Me("spCreateRecord", TypeCode.String))
    End Get
  End Property
  ''' <summary> Name of stored proc used to delete a record for this entity </summary> 
  Public ReadOnly Property spDeleteRecord() As String
    Get
      Return Trim(Me("spDeleteRecord", TypeCode.String))
    End Get
  End Property
  ''' <summary> Name of stored proc used to cascade delete related records </summary> 
  Public ReadOnly Property spDeleteRelatedRecords() As String
    Get
      Return Trim(Me("spDeleteRelatedRecords", TypeCode.String))
    End Get
  End Property
  ''' <summary> Name of stored proc used to add a record for this entity to an existing list </summary> 
  Public ReadOnly Property spAddToList() As String
    Get
      Return Trim(Me("spAddToList", TypeCode.String))
    End Get
  End Property
  ''' <summary> Name of stored proc used to relink dependant records </summary> 
  Public ReadOnly Property spRelinkDependants() As String
    Get
      Return Trim(Me("spRelinkDependants", TypeCode.String))
    End Get
  End Property
  ''' <summary> Name of stored proc used to get record dependants </summary> 
  Public ReadOnly Property spGetDependants() As String
    Get
      Return Trim(Me("spGetDependants", TypeCode.String))
    End Get
  End Property

  ''' <summary> Name of ASP code used to view records from this entity </summary> 
  Public ReadOnly Property ViewPage() As String
    Get
      Return Trim(Me("ViewPage", TypeCode.String))
    End Get
  End Property

  ''' <summary> Name of ASP code used to list records from this entity </summary> 
  Public ReadOnly Property ListPage() As String
    Get
      Return Trim(Me("ListPage", TypeCode.String))
    End Get
  End Property

  ''' <summary> Name of ASP code used to create new records for this entity </summary> 
  Public ReadOnly Property CreatePage() As String
    Get
      Return Trim(Me("CreatePage", TypeCode.String))
    End Get
  End Property

  ''' <summary> Name of ASP code used to edit records from this entity </summary> 
  Public ReadOnly Property EditPage() As String
    Get
      Return Trim(Me("EditPage", TypeCode.String))
    End Get
  End Property

  ''' <summary> Name of ASP code used to delete records from this entity </summary> 
  Public ReadOnly Property DeletePage() As String
    Get
      Return Trim(Me("DeletePage", TypeCode.String))
    End Get
  End Property
  ''' <summary> Name of database in which BaseTable is located </summary> 
  Public ReadOnly Property BaseDatabase() As String
    Get
      Return Trim(Me("BaseDatabase", TypeCode.String))
    End Get
  End Property
  ''' <summary> Name of DSN used by this entity for database connectivity </summary> 
  Public ReadOnly Property BaseDSN() As String
    Get
      Return Trim(Me("BaseDSN", TypeCode.String))
    End Get
  End Property
  ''' <summary> SQL Syntax used to create the BaseView for this entity </summary> 
  Public ReadOnly Property BaseViewSQL() As String
    Get
      Return Trim(Me("BaseViewSQL", TypeCode.String))
    End Get
  End Property
  ''' <summary> If True, field-level security is applied to this entity </summary> 
  Public ReadOnly Property FieldLevelSecurity() As Boolean
    Get
      Return Me("FieldLevelSecurity", TypeCode.Boolean)
    End Get
  End Property
  ''' <summary> If True, Record set can be configured to receive only top X records from the database.</summary> 
  Public ReadOnly Property EnableRecordsetQueryLimitation() As Boolean
    Get
      Return Me("EnableRecordsetQueryLimitation", TypeCode.Boolean)
    End Get
  End Property
  ''' <summary> If True, the filter by Topic Code will be shown in record views (form tabs). </summary> 
  Public ReadOnly Property ShowTopicCodeFilters() As Boolean
    Get
      Return Me("ShowTopicCodeFilters", TypeCode.Boolean)
    End Get
  End Property
  ''' <summary> If True, the filter by Topic Code will be shown above the list.</summary> 
  Public ReadOnly Property ShowListFilters() As Boolean
    Get
      Return Me("ShowListFilters", TypeCode.Boolean)
    End Get
  End Property

  ''' <summary> If True, see Record History option will be shown in the right-click context menu and will allow user to see the Record History.</summary>
  Public ReadOnly Property ShowRecordHistoryFilters() As Boolean
    Get
      Return Me("ShowRecordHistoryFilters", TypeCode.Boolean)
    End Get
  End Property


  ''' <summary> If True, the entity allows information to be edited inplace on control grids </summary> 
  Public ReadOnly Property AllowInPlaceEditing() As Boolean
    Get
      Return Me("AllowInPlaceEditing", TypeCode.Boolean)
    End Get
  End Property
  ''' <summary> Enumeration (InPlaceEditSecurity) indiciation who has rights for inplace editing for this entity </summary> 
  Public ReadOnly Property InPlaceEditSecurity() As InPlaceEditSecurity
    Get
      ' Trimming and upper-casing let values such as " all users " match. Anything else, including
      ' an empty value, falls through to SpecifiedUsersGroups, so that is the default.
      Dim s As String = UCase(Trim(Me("InPlaceEditSecurity", TypeCode.String)))
      If s = "ALL USERS" Then
        Return Zallevia.Framework.BusinessLogic.InPlaceEditSecurity.AllUsers
      Else
        Return Zallevia.Framework.BusinessLogic.InPlaceEditSecurity.SpecifiedUsersGroups
      End If
    End Get
  End Property
  ''' <summary> Specifes ID of culture for displaying this entity </summary> 
  Public ReadOnly Property DisplayCultureStringID() As Long
    Get
      Return Me("DisplayCultureStringID", TypeCode.Int64)
    End Get
  End Property

  ''' <summary> Specifies name of culture for displaying this entity </summary> 
  Public ReadOnly Property DisplayCultureString() As String
    Get
      Return Me("DisplayCultureString", TypeCode.String)
    End Get
  End Property

  ''' <summary> Specifes ID of Help text of the entity </summary> 
  Public ReadOnly Property HelpTextCultureStringID() As Long
    Get
      Return Me("HelpTextCultureStringID", TypeCode.Int64)
    End Get
  End Property
  ''' <summary> Specifies name of culture for displaying this entity </summary> 
  Public ReadOnly Property HelpTextCultureStringName() As String
    Get
      Return Me("HelpTextCultureStringName", TypeCode.String)
    End Get
  End Property

  ''' <summary> Replication support for this entity </summary> 
  Public ReadOnly Property ReplicationSupport() As String
    Get
      Return Trim(Me("ReplicationSupport", TypeCode.String))
    End Get
  End Property

  ''' <summary> True if user can see previous versions of records and restore a record to a previous version</summary> 
  Public ReadOnly Property AllowRecordHistoryRestore() As Boolean
    Get
      Return Me("AllowRecordHistoryRestore", TypeCode.String)
    End Get
  End Property
  ''' <summary> True if the field name label should display '*' for required fields, otherwise False </summary> 
  Public ReadOnly Property DisplayRequiredFieldIndicator() As Boolean
    Get
      Return Me(StringDecoder.Decode("ᒭᓒᓜᓙᓕᓊᓢᒻᓎᓚᓞᓒᓛᓎᓍᒯᓒᓎᓕᓍᒲᓗᓍᓒᓌᓊᓝᓘᓛ"), TypeCode.String)
    End Get
  End Property
  ''' <summary> Get one field that specifies the formatting for any required fields, the Text Color </summary>  
  Public ReadOnly Property RequiredFieldTextColor() As String
    Get
      Return Trim(Me("RequiredFieldTextColor", TypeCode.String))
    End Get
  End Property
  ''' <summary> Get one field that specifies the formatting for any required fields, the Font Name </summary>  
  Public ReadOnly Property RequiredFieldFontName() As String
    Get
      Return Trim(Me("RequiredFieldFontName", TypeCode.String))
    End Get
  End Property
  ''' <summary> Get one field that specifies the formatting for any required fields, the Font Size </summary>  
  Public ReadOnly Property RequiredFieldFontSize() As Long
    Get
      Return Me("RequiredFieldFontSize", TypeCode.Int64)
    End Get
  End Property
  ''' <summary> Get one field that specifies the formatting for any required fields, the Font Style </summary>  
  Public ReadOnly Property RequiredFieldFontStyle() As String
    Get
      Return Trim(Me("RequiredFieldFontStyle", TypeCode.String))
    End Get
  End Property
  ''' <summary> Get the ID of the default preview pane template for this entity </summary>  
  Public ReadOnly Property DefaultPreviewPaneTemplateID() As Long
    Get
      Return CInt(Me("DefaultPreviewPaneTemplateID", TypeCode.Int64))
    End Get
  End Property

  ''' <summary> Get one field that specifies the formatting for any required fields, the BackColor </summary>  
  Public ReadOnly Property RequiredFieldBackColor() As String
    Get
      Return Trim(Me("RequiredFieldBackColor", TypeCode.String))
    End Get
  End Property

  ''' <summary> True is this entity gets the fields required to enable support for sharing records between organizations.</summary>
  Public ReadOnly Property SupportsDynamicSharing() As Boolean
    Get
      ' All three named fields must be present, compared without regard to case. The result is
      ' True only when every flag is set, and False when Fields is empty.
      Dim bDiv As Boolean = False, bO2 As Boolean = False, bPrimaryContact As Boolean = False
      Dim f As EntityFieldMetaData
      ' Iterating Fields triggers its lazy load, so this property needs the same DataSet layout
      ' that Fields needs.
      For Each f In Fields
        ' ElseIf means one field can set at most one flag, and a flag already set is not tested
        ' again.
        If bDiv = False AndAlso String.Compare(f.Name, StringDecoder.Decode("ᒸᓠᓗᓎᓛᒮᓗᓝᓒᓝᓢ"), True) = 0 Then
          bDiv = True
        ElseIf bO2 = False AndAlso String.Compare(f.Name, StringDecoder.Decode("ᒸᓠᓗᓎᓛᒻᓎᓌᓘᓛᓍᒲᒭ"), True) = 0 Then
          bO2 = True
        ElseIf bPrimaryContact = False AndAlso String.Compare(f.Name, StringDecoder.Decode("ᒵᓘᓌᓔᓎᓍ"), True) = 0 Then
          bPrimaryContact = True
        End If
        ' Stops scanning as soon as all three fields have been seen. Field order does not change
        ' the result.
        If bPrimaryContact AndAlso bO2 AndAlso bDiv Then
          Exit For
        End If
      Next
      If Not bPrimaryContact OrElse Not bO2 OrElse Not bDiv Then
        Return False
      Else
        Return True
      End If

    End Get
  End Property

  Public ReadOnly Property EnableMRU() As Boolean
    Get
      Return Me("EnableMRU", TypeCode.Boolean)
    End Get
  End Property



  ''' <summary> 
  ''' EntityFields for the current entity.
  ''' </summary> 
  Public ReadOnly Property Fields() As EntityFieldMetaDataList
    Get
      ' Built on first access and cached. Dt must belong to a ZalleviaDataSet whose table at index
      ' 1 holds the entity fields, and the DataSet must define the relation from table 0 to table 1
      ' that MetadataSchemaBuilder adds. Otherwise the cast, the table access or GetChildRows fails.
      If mEntityFields Is Nothing Then
        ' initialize the EntityFieldMetaDataList for this entity:
        mEntityFields = New EntityFieldMetaDataList(Me, CType(mEntitiesDataTable.DataSet, ZalleviaDataSet).Tables(1), Me.ID, Me.CurrentRow.GetChildRows(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒯᓒᓎᓕᓍᓜ")))
      End If
      Return mEntityFields
    End Get
  End Property
  ''' <summary>
  ''' Not cached: every call runs a new Select and builds a new list, so callers should hold the
  ''' result rather than read the property in a loop.
  ''' </summary>
  Public ReadOnly Property LinkedEntityFields() As List(Of LinkedEntityFieldMetaData)
    Get
      ' get linked entity fields
      Dim dr() As DataRow = CType(mEntitiesDataTable.DataSet, ZalleviaDataSet).Tables(1).Select("LinkedEntity='" & Me.Name.Replace("'", "''") & "'")
      Dim a As New List(Of LinkedEntityFieldMetaData)
      Dim m As LinkedEntityFieldMetaData
      For Each r As DataRow In dr
        ' Only linked fields with in-place editing enabled are returned. This column, and the ID
        ' and Length columns cast below, must not be DBNull, or the cast throws. The text columns
        ' go through Convert.ToString, which gives an empty string for DBNull.
        If CType(r("AllowInPlaceEditing"), Boolean) Then
          m = New LinkedEntityFieldMetaData(CType(r("EntityFieldID"), Long), Convert.ToString(r("FieldName")), Convert.ToString(r("DisplayFieldName")), Convert.ToString(r("LinkedEntity")), Convert.ToString(r("LinkedEntity")), Convert.ToString(r("LinkedEntity")), CType(r("LinkedEntityFieldID"), Long), Convert.ToString(r("FieldValueType")), CType(r("Length"), Integer), Convert.ToString(r("DisplayCultureStringID")), Convert.ToString(r("DisplayCultureString")), Convert.ToString(r("DisplayNameFieldSyntax")), Convert.ToString(r("EntityFieldValueFieldSyntax")))
          a.Add(m)
        End If
      Next
      Return a
    End Get
  End Property

  ''' <summary> 
  ''' EntityBaseViews for the current entity.
  ''' </summary> 
  Public ReadOnly Property BaseViews() As EntityBaseViewMetaDataList
    Get
      ' Lazily built from the table at index 4 and its relation from table 0, then cached
      ' for the life of this instance.
      If Me.mBaseviews Is Nothing Then
        ' initialize the EntityBaseViewMetaDataList for this entity:
        mBaseviews = New EntityBaseViewMetaDataList(Me, CType(mEntitiesDataTable.DataSet, ZalleviaDataSet).Tables(4), Me.ID, Me.CurrentRow.GetChildRows(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒫᓊᓜᓎᒿᓒᓎᓠᓜ")))
      End If
      Return mBaseviews
    End Get
  End Property

  ''' <summary> 
  ''' Entity Full Text Index Filters for the current entity.
  ''' </summary> 
  Public ReadOnly Property FullTextIndexFilters() As EntityFullTextIndexFilterList
    Get
      ' Lazily built from the table at index 10 and its relation from table 0, then cached.
      If Me.mFullTextIndexFilters Is Nothing Then
        ' initialize the EntityFullTextIndexFilterList for this entity:
        mFullTextIndexFilters = New EntityFullTextIndexFilterList(Me, CType(mEntitiesDataTable.DataSet, ZalleviaDataSet).Tables(10), Me.ID, Me.CurrentRow.GetChildRows(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒯᓞᓕᓕᒽᓎᓡᓝᒲᓗᓍᓎᓡᒯᓒᓕᓝᓎᓛᓜ")))
      End If
      Return mFullTextIndexFilters
    End Get
  End Property

  ''' <summary> 
  ''' Entity DefaultBaseViews for the current entity.
  ''' </summary> 
  Public ReadOnly Property DefaultBaseViews() As EntityDefaultBaseViewMetaDataList
    Get
      ' Lazily built from the table at index 9 and its relation from table 0, then cached.
      If Me.mEntityDefaultBaseviews Is Nothing Then
        ' initialize the EntityDefaultBaseViewMetaDataList for this entity:
        mEntityDefaultBaseviews = New EntityDefaultBaseViewMetaDataList(Me, CType(mEntitiesDataTable.DataSet, ZalleviaDataSet).Tables(9), Me.ID, Me.CurrentRow.GetChildRows(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒭᓎᓏᓊᓞᓕᓝᒫᓊᓜᓎᒿᓒᓎᓠᓜ")))
      End If
      Return mEntityDefaultBaseviews
    End Get
  End Property

  ''' <summary> 
  ''' Default BaseView for the current Application User (Meber_User).
  ''' </summary> 
  Public ReadOnly Property DefaultBaseViewForCurrentUser() As EntityBaseViewMetaData
    Get
      Dim sBaseView As String = Me(StringDecoder.Decode("ᒭᓎᓏᓊᓞᓕᓝᒫᓊᓜᓎᒿᓒᓎᓠᒯᓘᓛᒾᓜᓎᓛ"), TypeCode.String).ToString()
      ' the list automatically returns our main baseview metadata if we ask for 
      ' a non-existant / empty string: For ease of use, just return nothing to
      ' indicate that the Base view for this entity for this user is the main (entity) base view. 
      If (sBaseView.Length = 0) OrElse (String.Compare(sBaseView, Me.BaseView, True) = 0) Then
        Return Nothing
      Else
        ' Reading BaseViews here triggers its lazy load if it has not happened yet.
        Return BaseViews(sBaseView)
      End If
    End Get
  End Property

  ''' <summary>
  ''' These private wrappers only read and write the backing fields. Setting a list back to Nothing,
  ''' or SubEntitiesSet back to False, makes the matching public property rebuild it on the next
  ''' access.
  ''' </summary>
  Private Property SubEntitiesSet() As Boolean
    Get
      Return mSubEntitiesSet
    End Get
    Set(ByVal value As Boolean)
      mSubEntitiesSet = value
    End Set
  End Property

  Private Property EntitiesDataTable() As DataTable
    Get
      Return mEntitiesDataTable
    End Get
    Set(ByVal value As DataTable)
      mEntitiesDataTable = value
    End Set
  End Property

  Private Property EntityFieldsList() As EntityFieldMetaDataList
    Get
      Return mEntityFields
    End Get
    Set(ByVal value As EntityFieldMetaDataList)
      mEntityFields = value
    End Set
  End Property

  Private Property BaseViewsList() As EntityBaseViewMetaDataList
    Get
      Return mBaseviews
    End Get
    Set(ByVal value As EntityBaseViewMetaDataList)
      mBaseviews = value
    End Set
  End Property

  Private Property DefaultBaseViewsList() As EntityDefaultBaseViewMetaDataList
    Get
      Return mEntityDefaultBaseviews
    End Get
    Set(ByVal value As EntityDefaultBaseViewMetaDataList)
      mEntityDefaultBaseviews = value
    End Set
  End Property

  Private Property FullTextIndexFiltersList() As EntityFullTextIndexFilterList
    Get
      Return mFullTextIndexFilters
    End Get
    Set(ByVal value As EntityFullTextIndexFilterList)
      mFullTextIndexFilters = value
    End Set
  End Property

  ''' <summary>
  ''' Each list stays Nothing until its public property is first read. The Nothing check in that
  ''' property is what triggers the load.
  ''' </summary>
  Private mEntityFields As EntityFieldMetaDataList
  Private mSubEntities As EntityLevelMetaDataList
  Private mBaseviews As EntityBaseViewMetaDataList
  Private mEntityDefaultBaseviews As EntityDefaultBaseViewMetaDataList
  Private mFullTextIndexFilters As EntityFullTextIndexFilterList
  ''' <summary>
  ''' Children needs a separate flag because it tests this flag, not whether mSubEntities is
  ''' Nothing.
  ''' </summary>
  Private mSubEntitiesSet As Boolean = False
  ''' <summary>
  ''' Kept so the lazy lists can reach the sibling tables and relations through its DataSet.
  ''' </summary>
  Private mEntitiesDataTable As DataTable
  Private mUserCredentials As UserCredentials
End Class
