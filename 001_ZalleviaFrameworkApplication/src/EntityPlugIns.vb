' Loads the plug-ins registered for one entity into a keyed collection and gives typed access to
' them. The constructor runs a cached query against a view in the entities database, maps each
' row's numeric type ID onto EntityPlugInType and fills an EntityPlugIn from the row's columns.
' Each plug-in is then added under a text key taken from its type. The shadowed Item properties
' and the Add overloads wrap the untyped base collection, casting to and from EntityPlugIn so
' callers work with typed values.
Option Strict Off

Imports System.Data
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.WindowsForms


Public Class EntityPlugIns
    Inherits ZalleviaCollection

    ''' <summary>
    ''' Creates new instance
    ''' </summary>
    Friend Sub New(ByVal UserCredentials As UserCredentials, ByVal EntityID As Long)
        Dim objAction As DataAction = New DataAction(UserCredentials)
        Dim sSQL As String
        Dim dt As DataTable

        Try
            ' EntityID is a Long, so its ToString yields only digits, and the filter stays
            ' numeric. The two dots name the view in the default schema of the configured
            ' database.
            sSQL = "SELECT * FROM " & UserCredentials.EntitiesDatabase & "..vwEntityPlugIns" & _
                    " WHERE EntityID=" & EntityID.ToString
            ' Requests the data layer's cache, so repeated loads for the same entity may be served
            ' without a new query.
            dt = objAction.GetDataTable(sSQL, IZalleviaDataAction.DSLCacheSetting.UseCache)

            For Each dr As DataRow In dt.Rows
                Dim info As EntityPlugIn
                Dim s As String

                ' A DBNull or non-numeric type ID gives Other rather than failing the CInt below.
                If IsNumeric(dr("PlugInTypeID")) Then
                    ' The IDs are not listed in order: 3 maps to DuplicateCheck and 5 to
                    ' Verification. Any unlisted ID, such as 8, falls to Other.
                    Select Case CInt(dr("PlugInTypeID"))
                        Case 1
                            info.PlugInType = EntityPlugInType.Viewer
                        Case 2
                            info.PlugInType = EntityPlugInType.Entity
                        Case 5
                            info.PlugInType = EntityPlugInType.Verification
                        Case 4
                            info.PlugInType = EntityPlugInType.Extension
                        Case 3
                            info.PlugInType = EntityPlugInType.DuplicateCheck
                        Case 6
                            info.PlugInType = EntityPlugInType.Find
                        Case 7
                            info.PlugInType = EntityPlugInType.Merge
                        Case Else
                            info.PlugInType = EntityPlugInType.Other
                    End Select
                Else
                    info.PlugInType = EntityPlugInType.Other
                End If
                info.PlugInTypeName = Convert.ToString(dr("PlugInTypeName"))
                info.ObjectName = dr("ObjectName").ToString
                ' Unlike the string columns, which read DBNull as an empty string, a DBNull
                ' ObjectTypeID makes CInt throw, and the exception leaves the constructor.
                info.ObjectTypeID = CInt(dr("ObjectTypeID"))
                info.AssemblyName = dr("AssemblyName").ToString
                info.ClassName = dr("ClassName").ToString

                ' Other plug-ins are keyed by their own type name from the row, so a row with
                ' PlugInTypeID 9 is keyed by its PlugInTypeName. Known types use the fixed text
                ' from Constants, so two rows of the same known type produce the same key.
                If info.PlugInType = EntityPlugInType.Other Then
                    s = info.PlugInTypeName
                Else
                    s = Constants.EntityPlugInTypeText(info.PlugInType)
                End If
                Me.Add(info, s)
            Next
        Catch
            ' Rethrows the exception unchanged. The Finally block still disposes the table.
            Throw
        Finally
            ' dt is still Nothing when the query throws before assigning it.
            If Not dt Is Nothing Then
                dt.Dispose()
            End If
        End Try
    End Sub
    Default Public Shadows Property Item(ByVal Index As Integer) As EntityPlugIn
        Get
            ' Returns Nothing when the base gives no object. Otherwise the cast fails for a stored
            ' object of another type.
            Dim o As Object = MyBase.Item(Index)
            If o Is Nothing Then
                Return Nothing
            Else
                Return CType(o, EntityPlugIn)
            End If
        End Get
        Set(ByVal Value As EntityPlugIn)
            MyBase.Item(Index) = Value
        End Set
    End Property
    Default Public Shadows Property Item(ByVal Key As String) As EntityPlugIn
        Get
            Dim o As Object = MyBase.Item(Key)
            If o Is Nothing Then
                Return Nothing
            Else
                Return CType(o, EntityPlugIn)
            End If
        End Get
        Set(ByVal Value As EntityPlugIn)
            MyBase.Item(Key) = Value
        End Set
    End Property
    Public Overloads Function Add(ByVal Value As EntityPlugIn) As Integer
        Return MyBase.Add(Value)
    End Function
    Public Overloads Function Add(ByVal Value As EntityPlugIn, ByVal Key As String) As Integer
        Return MyBase.Add(Value, Key)
    End Function
    ''' <summary>
    ''' Overriding the untyped Add overloads routes every add through the typed overloads, so a
    ''' value that is not an EntityPlugIn fails the cast.
    ''' </summary>
    Public Overloads Overrides Function Add(ByVal Value As Object) As Integer
        Return Me.Add(CType(Value, EntityPlugIn))
    End Function
    Public Overloads Overrides Function Add(ByVal Value As Object, ByVal Key As String) As Integer
        Return Me.Add(CType(Value, EntityPlugIn), Key)
    End Function

End Class
