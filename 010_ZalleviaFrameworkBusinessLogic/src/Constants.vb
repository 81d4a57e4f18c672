''' <summary>
''' Column, relation and entity names that the metadata loaders and CultureUtility share, and the
''' resource set of CultureUtility's messages (Constants.resx).
''' </summary>
Friend Module Constants

    Friend ReadOnly ResManager As New System.Resources.ResourceManager(GetType(Constants))

    ' Culture string metadata (MetadataLoader): one procedure in the entities database returning
    ' the culture strings, their locals, and two further result sets keyed as below.
    Friend Const CULTURESTRING_METADATA_SQL As String = ".dbo.spGetCultureStringMetadata"
    Friend Const CULTURESTRING_FIELD_ID As String = "CultureStringID"
    Friend Const CULTUREMESSAGE_FIELD_ID As String = "CultureID"
    Friend Const CULTURESTRING_CATEGORY_FIELD_ID As String = "ID"
    Friend Const CULTUREAPPLICATIONENTITY_FIELD_CATEGORYNAME As String = "Category"
    Friend Const CULTUREAPPLICATIONENTITY_CATEGORY_FIELD_ID As String = "CategoryID"
    Friend Const RELATION_RECORD_RECORDCHANGE As String = "CultureStringsMetaData_Locals"
    Friend Const RELATION_RECORD_APPLIACTIONENTITY As String = "CultureStringsMetaData_Categories"
    Friend Const CULTURESTRING_TO_CULTURESTRING_CATEGORY As String = "CultureStringsMetaData_CategoryStrings"
    Friend Const RELATION_RECORD_CULTURESTRING_FIELD As String = "CultureStringCategories_Fields"

    ' Base views (EntityBaseViewMetaDataList.ItemByBaseView).
    Friend Const FLD_BASEVIEW As String = "BaseView"

    ' Entities and stored-procedure parameters used when CultureUtility creates missing strings.
    Friend Const ENTITY_CULTUREREPOSITORYCATEGORY As String = "CultureStringCategories"
    Friend Const ENTITY_CULTUREREPOSITORY As String = "CultureStrings"
    Friend Const ENTITY_CULTUREREPOSIROTYLOCALIZEDSTR As String = "CultureStringLocals"
    Friend Const FLD_ID As String = "ID"
    Friend Const FLD_NAME As String = "Name"
    Friend Const FLD_PARENTCATEGORYSTRUCTUREID As String = "ParentCategoryStructureID"
    Friend Const FLD_SYSTEMCOMMENTS As String = "SystemComments"
    Friend Const FLD_DEFAULTENGLISHSTR As String = "BaseString"
    Friend Const FLD_CULTURESTRINGCATEGORYID As String = "CategoryID"
    Friend Const FLD_CULTUREREPOSITORYID As String = "CultureStringID"
    Friend Const FLD_CULTUREID As String = "CultureID"
    Friend Const FLD_CULTURELOCALSTRING As String = "LocalStringCultureID"
    Friend Const FLD_LOCALSTRING As String = "LocalString"
    Friend Const DOT As String = "."

    ' A stored "\n" in a culture string becomes a line break.
    Friend Const SPECIAL_CHARACTER_CULTURE_STR As String = "\n"
    Friend Const ESCAPED_CHARACTER_CULT_STR As String = vbCrLf

End Module
