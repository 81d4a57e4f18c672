Option Strict On
Option Explicit On
Imports System.Data.SqlClient
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.Application
Imports Zallevia.Framework.ExceptionManagement
''' <summary>
''' Class for managing Transfer mappings
''' </summary>
''' <remarks></remarks>
Public Class ZalleviaTransferMapping
    Implements IZalleviaTransferMap

    Private mUC As UserCredentials

    ''' <summary>
    ''' Initializes the transfer mapping class with the specified user credentials
    ''' </summary>
    ''' <param name="UserCredentials"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal UserCredentials As UserCredentials)
        ' The credentials are kept by reference. Their Server decides whether GetDataAction can
        ' use them as they are or must build a copy.
        mUC = UserCredentials
    End Sub

    ''' <summary>
    ''' Adds a record mapping for a transfer operation
    ''' </summary>
    ''' <param name="Entity">The name of the entity</param>
    ''' <param name="SourceID">The source record ID being mapped</param>
    ''' <param name="DestID">The destination record ID being mapped</param>
    ''' <remarks></remarks>
    Public Sub AddMapping(ByVal Entity As String, _
    ByVal MapLocation As DataLocation, _
    ByVal SourceID As Long, _
    ByVal SourceLocation As DataLocation, _
    ByVal DestID As Long, _
    ByVal DestLocation As DataLocation) Implements IZalleviaTransferMap.AddMapping
        Dim dt As DataAction = GetDataAction(MapLocation.Server)
        ' Seven slots, indexes 0 to 6, one per procedure argument. The order and names must match
        ' the list built in GetMapping.
        Dim params(6) As IDataParameter
        params(0) = dt.GetDataParameter(StringDecoder.Decode("ᒩᒮᓗᓝᓒᓝᓢ"), SqlDbType.NVarChar, 100, Entity)
        params(1) = dt.GetDataParameter(StringDecoder.Decode("ᒩᒼᓘᓞᓛᓌᓎᒼᓎᓛᓟᓎᓛ"), SqlDbType.NVarChar, 100, SourceLocation.Server)
        params(2) = dt.GetDataParameter(StringDecoder.Decode("ᒩᒼᓘᓞᓛᓌᓎᒭᓊᓝᓊᓋᓊᓜᓎ"), SqlDbType.NVarChar, 100, SourceLocation.Database)
        params(3) = dt.GetDataParameter(StringDecoder.Decode("ᒩᒼᓘᓞᓛᓌᓎᒲᒭ"), SqlDbType.BigInt, SourceID)
        params(4) = dt.GetDataParameter(StringDecoder.Decode("ᒩᒭᓎᓜᓝᓒᓗᓊᓝᓒᓘᓗᒼᓎᓛᓟᓎᓛ"), SqlDbType.NVarChar, 100, DestLocation.Server)
        params(5) = dt.GetDataParameter(StringDecoder.Decode("ᒩᒭᓎᓜᓝᓒᓗᓊᓝᓒᓘᓗᒭᓊᓝᓊᓋᓊᓜᓎ"), SqlDbType.NVarChar, 100, DestLocation.Database)
        params(6) = dt.GetDataParameter(StringDecoder.Decode("ᒩᒭᓎᓜᓝᓒᓗᓊᓝᓒᓘᓗᒲᒭ"), SqlDbType.BigInt, DestID)
        ' The procedure name is prefixed with the mapping database, so the row is written to
        ' MapLocation whichever databases hold the source and destination records.
        dt.ExecuteNonQueryParametrized(MapLocation.Database + StringDecoder.Decode("ᒗᓍᓋᓘᒗᓜᓙᒬᓛᓎᓊᓝᓎᒪᓙᓝᓒᓏᓢᒽᓛᓊᓗᓜᓏᓎᓛᒶᓊᓙ"), CommandType.StoredProcedure, params)

    End Sub
    ''' <summary>
    ''' Removes all of the current mappings
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ClearMappings(ByVal MapLocation As DataLocation) Implements IZalleviaTransferMap.ClearMappings
        ' No parameters are passed, so all mappings in the mapping database are removed, whatever
        ' the entity or locations.
        GetDataAction(MapLocation.Server).ExecuteNonQuery(MapLocation.Database + StringDecoder.Decode("ᒗᓍᓋᓘᒗᓜᓙᒬᓕᓎᓊᓛᒪᓙᓝᓒᓏᓢᒽᓛᓊᓗᓜᓏᓎᓛᒶᓊᓙᓜ"))
    End Sub

    ''' <summary>
    ''' Returns ID of destination record, or zero is none found
    ''' </summary>
    ''' <param name="SourceID">ID of source record</param>
    ''' <returns>Long integer</returns>
    ''' <remarks></remarks>
    Public Function GetMapping(ByVal Entity As String, _
    ByVal MapLocation As DataLocation, _
    ByVal SourceID As Long, _
    ByVal SourceLocation As DataLocation, _
    ByVal DestLocation As DataLocation) As Integer Implements IZalleviaTransferMap.GetMapping
        Dim dt As DataAction = GetDataAction(MapLocation.Server)
        Dim params(6) As IDataParameter
        params(0) = dt.GetDataParameter(StringDecoder.Decode("ᒩᒮᓗᓝᓒᓝᓢ"), SqlDbType.NVarChar, 100, Entity)
        params(1) = dt.GetDataParameter(StringDecoder.Decode("ᒩᒼᓘᓞᓛᓌᓎᒼᓎᓛᓟᓎᓛ"), SqlDbType.NVarChar, 100, SourceLocation.Server)
        params(2) = dt.GetDataParameter(StringDecoder.Decode("ᒩᒼᓘᓞᓛᓌᓎᒭᓊᓝᓊᓋᓊᓜᓎ"), SqlDbType.NVarChar, 100, SourceLocation.Database)
        params(3) = dt.GetDataParameter(StringDecoder.Decode("ᒩᒼᓘᓞᓛᓌᓎᒲᒭ"), SqlDbType.BigInt, SourceID)
        params(4) = dt.GetDataParameter(StringDecoder.Decode("ᒩᒭᓎᓜᓝᓒᓗᓊᓝᓒᓘᓗᒼᓎᓛᓟᓎᓛ"), SqlDbType.NVarChar, 100, DestLocation.Server)
        params(5) = dt.GetDataParameter(StringDecoder.Decode("ᒩᒭᓎᓜᓝᓒᓗᓊᓝᓒᓘᓗᒭᓊᓝᓊᓋᓊᓜᓎ"), SqlDbType.NVarChar, 100, DestLocation.Database)
        params(6) = dt.GetDataParameter(StringDecoder.Decode("ᒩᒭᓎᓜᓝᓒᓗᓊᓝᓒᓘᓗᒲᒭ"), SqlDbType.BigInt)
        ' This parameter carries the destination ID back, so it must be marked Output before
        ' execution or no value is read back.
        params(6).Direction = ParameterDirection.Output

        dt.ExecuteNonQueryParametrized(MapLocation.Database + StringDecoder.Decode("ᒗᓍᓋᓘᒗᓜᓙᒰᓎᓝᒪᓙᓝᓒᓏᓢᒽᓛᓊᓗᓜᓏᓎᓛᒶᓊᓙ"), CommandType.StoredProcedure, params)
        ' A null output value is not numeric, so zero is returned; callers cannot tell a missing
        ' mapping from a destination ID of zero.
        If IsNumeric(params(6).Value) Then
            Return CType(params(6).Value, Integer)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Returns the DataAction object used for data access (e.g. database access).
    ''' </summary>
    ''' <param name="Server">Server name being accessed.  This function will adjust the user credentials being used if the server name does not match that on the user credentials.</param>
    ''' <returns></returns>
    ''' <remarks>This function is used throughout the class, even in places where there is not direct dependency on it.</remarks>
    Private Function GetDataAction(ByVal Server As String) As DataAction
        Dim mcPassed As UserCredentials

        If Server = mUC.Server Then    'no change, since we were passed the desired server
            mcPassed = mUC
        Else
            With mUC
                'we have a different server, so for now just modify it here based on what the entity says
                'the longer term solution will probably involve a cache of UserCredential objects on the server,
                'so that we dont have to completely re-login for each server we have to work with
                mcPassed = New UserCredentials(Server, .UsersDatabase, .EntitiesDatabase, .Trusted, .ZalleviaUserID, .SQLLogin, .Password, Nothing, .AllowGUI, .CultureID, .SysAdminUser)
            End With
        End If

        ' A new DataAction is built on every call, so nothing is cached between calls.
        Return New DataAction(mcPassed)

    End Function
End Class 'end class ZalleviaTransferMapping
