Imports Zallevia.Framework.DataServices

''' <summary>
''' Encapsulates logic for loading Entities metadata
''' </summary>
''' <remarks>This class is not intended for direct instantiation.</remarks>
''' <exclude/>
Friend NotInheritable Class EntityMetadataLoader
    ''' <summary>
    ''' Loads entities metadata and returns it as a DataSet
    ''' </summary>
    ''' <returns>DataSet holding the entities and culture strings tables</returns>
    ''' <remarks></remarks>
    Friend Function LoadEntityMetadata(ByVal UserCredentials As UserCredentials) As DataSet
        Try
            Dim da As New DataAction(UserCredentials)
            Dim SQL As String = "SELECT  * FROM " & UserCredentials.EntitiesDatabase & ".dbo.vwZalleviaEntity"
            ' Two statements in one batch. Their results arrive as Tables(0) for entities and
            ' Tables(1) for culture strings, and the index-based code below depends on that order.
            SQL = SQL & "; SELECT  * FROM " & UserCredentials.EntitiesDatabase & ".dbo.vwCultureStrings;"
            Dim zalleviaEntites As DataSet = da.GetDataSet(SQL)

            'set up Entity ID to be the primary key for the table
            Dim PrimaryKeysData(0) As DataColumn
            PrimaryKeysData(0) = zalleviaEntites.Tables(0).Columns("ID")
            zalleviaEntites.Tables(0).PrimaryKey = PrimaryKeysData

            'set up the primary keys for the culture strings table
            Dim PrimaryKeysData1(1) As DataColumn
            ' The composite key allows one row per entity and CultureStringID pair. Setting it
            ' throws if the view returns duplicates.
            PrimaryKeysData1(0) = zalleviaEntites.Tables(1).Columns("ZalleviaEntityID")
            PrimaryKeysData1(1) = zalleviaEntites.Tables(1).Columns("CultureStringID")
            zalleviaEntites.Tables(1).PrimaryKey = PrimaryKeysData1

            'Build child relation to culture strings
            Dim dtlink As DataColumn = zalleviaEntites.Tables(0).Columns("ID")
            Dim dtSLchild As DataColumn = zalleviaEntites.Tables(1).Columns("ZalleviaEntityID")
            ' By default the relation also adds a foreign-key constraint. Every culture string's
            ' ZalleviaEntityID must then exist as an entity ID, or Add throws and the whole load
            ' fails.
            Dim relEntitySL As DataRelation = New DataRelation("ZalleviaCultureStrings", dtlink, dtSLchild)
            zalleviaEntites.Relations.Add(relEntitySL)

            Return zalleviaEntites

        Catch ex As Exception
            Throw
        End Try
    End Function

End Class
