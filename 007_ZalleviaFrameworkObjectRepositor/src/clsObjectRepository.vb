''' <summary>
''' The column names of the object metadata rows (spApp_ObjectRepositoryGetAllMetaData and
''' spApp_ObjectRepositoryGet), as ObjectRepositoryMetaDataEntry reads them. The names follow the
''' entry's properties; the database schema uses the same names.
''' </summary>
Public NotInheritable Class clsObjectRepository
    Public Const ACCESS As String = "Access"
    Public Const OBJECTNAME As String = "ObjectName"
    Public Const PACKAGENAME As String = "PackageName"
    Public Const ID As String = "ID"
    Public Const ALWAYSCHECK As String = "AlwaysCheckForUpdates"
    Public Const AUTOREGISTER As String = "AutoRegister"
    Public Const REG_CMD As String = "RegCmd"
    Public Const PACKAGEPROCESS As String = "PackageProcess"
    Public Const HASRELATED As String = "HasRelatedObjects"
    Public Const ACTUALCNT As String = "ActualCount"
    Public Const BYTES As String = "Bytes"
    Public Const ACCESSMETHODID As String = "ObjectAccessMethodID"
    Public Const LOCALNAME As String = "LocalName"
    Public Const DOWNLOADPATH As String = "DownloadPath"
    Public Const CONTEXTDLPATH As String = "ContextDownloadPath"
    Public Const PACKAGEDLPATH As String = "PackageDownloadPath"
    Public Const SERVERLOC As String = "ServerLocation"
    Public Const SERVERRESOURCE As String = "ServerResource"
    Public Const INTERNALVER As String = "InternalVersion"
    Public Const OBJECTTYPE_ID As String = "ObjectTypeID"
End Class
