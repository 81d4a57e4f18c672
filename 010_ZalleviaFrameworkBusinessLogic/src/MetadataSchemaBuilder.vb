' Fetches entity metadata as one DataSet of at least eleven tables, using a query prefixed with
' the caller's entities database. It then gives the tables primary keys and named DataRelations,
' so callers can walk from parent rows to child rows. Table 0 is the root: one of its columns
' parents tables 1, 4, 9 and 10. The matching column of table 1 parents tables 2 and 3, and that
' of table 4 parents tables 5 to 8. Keys and relations are added in place on the fetched tables,
' and any failure is rethrown unchanged.
Imports System.Data

Imports Zallevia.Framework.DataServices

''' <summary>
''' Implements the business logic for the entity collection object.
''' </summary>
''' <remarks></remarks>
Friend NotInheritable Class MetadataSchemaBuilder

    ''/ <summary>
    ''/ Returns the DataSet which holds the metadata for the entities.   
    ''/ </summary>
    ''/ <param name="UserCredential">UserCredentials.</param>
    ''/ <remarks></remarks>
    Friend Function GetMetadataDataSet(ByVal UserCredential As UserCredentials) As DataSet
        ' The Catch only rethrows, so a failed query, a missing table or column, or data that
        ' breaks a key or relation all reach the caller unchanged.
        Try
            Dim oDataAction As New DataAction(UserCredential)

            Dim ChildCol As DataColumn
            Dim relColChild() As DataColumn
            Dim r0_1 As DataRelation
            Dim r1_2 As DataRelation
            Dim r1_3 As DataRelation
            Dim Table5KeyCol() As DataColumn
            Dim Table6KeyCol() As DataColumn
            Dim Table8KeyCol() As DataColumn
            Dim Table4KeyCol() As DataColumn
            Dim Table7KeyCol() As DataColumn
            Dim Table9KeyCol() As DataColumn
            Dim Table1KeyCol() As DataColumn
            Dim Table10KeyCol() As DataColumn
            Dim Table2KeyCol() As DataColumn
            Dim ParentCol As DataColumn
            Dim relColParent() As DataColumn
            Dim relCol() As DataColumn

            Dim ds As DataSet
            ' Get the metadata into the dataset and fill it.
            Dim sSQL As String = UserCredential.EntitiesDatabase & StringDecoder.Decode("ᒗᒗᓜᓙᒰᓎᓝᒪᓕᓕᒮᓗᓝᓒᓝᓢᒶᓎᓝᓊᓍᓊᓝᓊ")
            ' Tables are addressed by position 0 to 10 below, so the query must return its result
            ' sets in that order. Fewer than eleven makes a later Tables(n) throw.
            ds = oDataAction.GetDataSet(sSQL)

            ' Table 0 is keyed on one column that its relations do not use as parent. Setting
            ' PrimaryKey throws if that column holds duplicates.
            relCol = New DataColumn(0) {}
            relCol(0) = ds.Tables(0).Columns(StringDecoder.Decode("ᒷᓊᓖᓎ"))
            ds.Tables(0).PrimaryKey = relCol

            ' Tables 1, 2 and 4 to 10 get two-column keys, so only the pair must be unique. For
            ' example, two rows that share the first column but differ in the second are accepted.
            Table1KeyCol = New DataColumn(1) {}
            Table1KeyCol(0) = ds.Tables(1).Columns(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒲᒭ"))
            Table1KeyCol(1) = ds.Tables(1).Columns(StringDecoder.Decode("ᒷᓊᓖᓎ"))
            ds.Tables(1).PrimaryKey = Table1KeyCol

            Table2KeyCol = New DataColumn(1) {}
            Table2KeyCol(0) = ds.Tables(2).Columns(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒯᓒᓎᓕᓍᓜᒲᒭ"))
            Table2KeyCol(1) = ds.Tables(2).Columns(StringDecoder.Decode("ᒼᓎᓚᓞᓎᓗᓌᓎ"))
            ds.Tables(2).PrimaryKey = Table2KeyCol

            ' Create the relation for the 0 level data to the first
            ' child level.  This is done for convienence in the code generation when
            ' dealing with the relations, and so that the name of each
            ' relation can be meaningful to a developer:
            ParentCol = ds.Tables(0).Columns(StringDecoder.Decode("ᒲᒭ"))
            ' The parent column here is not table 0's key. Adding the relation with default
            ' constraints therefore puts a unique constraint on it and a foreign key on the child.
            ' Duplicate parent values, or child rows with no parent, make Add throw.
            ChildCol = ds.Tables(1).Columns(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒲᒭ"))
            r0_1 = New DataRelation(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒯᓒᓎᓕᓍᓜ"), ParentCol, ChildCol)
            ds.Relations.Add(r0_1)

            ' Create the relation for the first to second level.
            relColParent = New DataColumn(0) {}
            relColChild = New DataColumn(0) {}
            relColParent(0) = ds.Tables(1).Columns(StringDecoder.Decode("ᒲᒭ"))
            relColChild(0) = ds.Tables(2).Columns(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒯᓒᓎᓕᓍᓜᒲᒭ"))
            r1_2 = New DataRelation(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒯᓒᓎᓕᓍᒿᓊᓕᓞᓎᓜ"), relColParent, relColChild)
            ds.Relations.Add(r1_2)

            ' Create the relation for the first to third level.
            ParentCol = ds.Tables(1).Columns(StringDecoder.Decode("ᒲᒭ"))
            ' Table 3 gets no primary key, and this relation is its only link into the set.
            ChildCol = ds.Tables(3).Columns(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒯᓒᓎᓕᓍᓜᒲᒭ"))
            r1_3 = New DataRelation(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒯᓒᓎᓕᓍᒭᓢᓗᓊᓖᓒᓌᒼᓑᓊᓛᓒᓗᓐᒻᓎᓕᓊᓝᓒᓘᓗᓜᓑᓒᓙᓜ"), ParentCol, ChildCol)
            ds.Relations.Add(r1_3)

            ' Table 4 is keyed the same way as table 1. Its own relation column then becomes the
            ' parent of tables 5 to 8.
            Table4KeyCol = New DataColumn(1) {}
            Table4KeyCol(0) = ds.Tables(4).Columns(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒲᒭ"))
            Table4KeyCol(1) = ds.Tables(4).Columns(StringDecoder.Decode("ᒷᓊᓖᓎ"))
            ds.Tables(4).PrimaryKey = Table4KeyCol
            ds.Relations.Add(New DataRelation(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒫᓊᓜᓎᒿᓒᓎᓠᓜ"), ds.Tables(0).Columns(StringDecoder.Decode("ᒲᒭ")), ds.Tables(4).Columns(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒲᒭ"))))

            ' Table 5 pairs its link to table 4 with the column that keys table 0. Tables 6 to 8
            ' pair the same link with table 2's second key column.
            Table5KeyCol = New DataColumn(1) {}
            Table5KeyCol(0) = ds.Tables(5).Columns(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒫᓊᓜᓎᒿᓒᓎᓠᒲᒭ"))
            Table5KeyCol(1) = ds.Tables(5).Columns(StringDecoder.Decode("ᒷᓊᓖᓎ"))
            ds.Tables(5).PrimaryKey = Table5KeyCol
            ' Tables 5 to 8 share one parent column. The unique constraint on it is created by
            ' this first relation and reused by the next three.
            ds.Relations.Add(New DataRelation(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒫᓊᓜᓎᒿᓒᓎᓠᒯᓒᓎᓕᓍᓜ"), ds.Tables(4).Columns(StringDecoder.Decode("ᒲᒭ")), ds.Tables(5).Columns(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒫᓊᓜᓎᒿᓒᓎᓠᒲᒭ"))))

            Table6KeyCol = New DataColumn(1) {}
            Table6KeyCol(0) = ds.Tables(6).Columns(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒫᓊᓜᓎᒿᓒᓎᓠᒲᒭ"))
            Table6KeyCol(1) = ds.Tables(6).Columns(StringDecoder.Decode("ᒼᓎᓚᓞᓎᓗᓌᓎ"))
            ds.Tables(6).PrimaryKey = Table6KeyCol
            ds.Relations.Add(New DataRelation(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒫᓊᓜᓎᒿᓒᓎᓠᒯᓒᓕᓝᓎᓛᓜ"), ds.Tables(4).Columns(StringDecoder.Decode("ᒲᒭ")), ds.Tables(6).Columns(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒫᓊᓜᓎᒿᓒᓎᓠᒲᒭ"))))

            Table7KeyCol = New DataColumn(1) {}
            Table7KeyCol(0) = ds.Tables(7).Columns(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒫᓊᓜᓎᒿᓒᓎᓠᒲᒭ"))
            Table7KeyCol(1) = ds.Tables(7).Columns(StringDecoder.Decode("ᒼᓎᓚᓞᓎᓗᓌᓎ"))
            ds.Tables(7).PrimaryKey = Table7KeyCol
            ds.Relations.Add(New DataRelation(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒫᓊᓜᓎᒿᓒᓎᓠᒾᓜᓎᓛᒹᓎᓛᓖᓒᓜᓜᓒᓘᓗᓜ"), ds.Tables(4).Columns(StringDecoder.Decode("ᒲᒭ")), ds.Tables(7).Columns(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒫᓊᓜᓎᒿᓒᓎᓠᒲᒭ"))))

            Table8KeyCol = New DataColumn(1) {}
            Table8KeyCol(0) = ds.Tables(8).Columns(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒫᓊᓜᓎᒿᓒᓎᓠᒲᒭ"))
            Table8KeyCol(1) = ds.Tables(8).Columns(StringDecoder.Decode("ᒼᓎᓚᓞᓎᓗᓌᓎ"))
            ds.Tables(8).PrimaryKey = Table8KeyCol
            ds.Relations.Add(New DataRelation(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒫᓊᓜᓎᒿᓒᓎᓠᒰᓛᓘᓞᓙᒹᓎᓛᓖᓒᓜᓜᓒᓘᓗᓜ"), ds.Tables(4).Columns(StringDecoder.Decode("ᒲᒭ")), ds.Tables(8).Columns(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒫᓊᓜᓎᒿᓒᓎᓠᒲᒭ"))))

            ' Tables 9 and 10 hang directly off table 0 again. Their first key column is the same
            ' one tables 1 and 4 use, and their second is the one table 2 uses.
            Table9KeyCol = New DataColumn(1) {}
            Table9KeyCol(0) = ds.Tables(9).Columns(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒲᒭ"))
            Table9KeyCol(1) = ds.Tables(9).Columns(StringDecoder.Decode("ᒼᓎᓚᓞᓎᓗᓌᓎ"))
            ds.Tables(9).PrimaryKey = Table9KeyCol
            ds.Relations.Add(New DataRelation(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒭᓎᓏᓊᓞᓕᓝᒫᓊᓜᓎᒿᓒᓎᓠᓜ"), ds.Tables(0).Columns(StringDecoder.Decode("ᒲᒭ")), ds.Tables(9).Columns(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒲᒭ"))))

            Table10KeyCol = New DataColumn(1) {}
            Table10KeyCol(0) = ds.Tables(10).Columns(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒲᒭ"))
            Table10KeyCol(1) = ds.Tables(10).Columns(StringDecoder.Decode("ᒼᓎᓚᓞᓎᓗᓌᓎ"))
            ds.Tables(10).PrimaryKey = Table10KeyCol
            ds.Relations.Add(New DataRelation(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒯᓞᓕᓕᒽᓎᓡᓝᒲᓗᓍᓎᓡᒯᓒᓕᓝᓎᓛᓜ"), ds.Tables(0).Columns(StringDecoder.Decode("ᒲᒭ")), ds.Tables(10).Columns(StringDecoder.Decode("ᒮᓗᓝᓒᓝᓢᒲᒭ"))))
            ' Callers find related rows through the relation names given above.
            Return ds
        Catch ex As Exception
            ' Pass the buck:
            Throw
        End Try
    End Function
End Class
