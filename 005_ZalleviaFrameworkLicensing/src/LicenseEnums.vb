''' <summary>
''' Enumerates the license types tracked by Zallevia Licensing
''' </summary>
Public Enum LicenseType
  DatabaseServer
  ApplicationServer
  WebServer
  ReplicatedDatabaseServer
  ClientAccess
  SystemAdministrator
  Temporary
End Enum

''' <summary>
''' Represents the Zallevia Licensing mode
''' </summary>
Public Enum LicenseMode
  Production
  NonProduction
End Enum
