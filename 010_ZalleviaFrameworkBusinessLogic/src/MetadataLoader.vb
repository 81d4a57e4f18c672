Imports System.Data

Imports Zallevia.Framework.DataServices

''' <summary>
''' Implements the business logic for retrieving Entity Meta Data
''' </summary>
''' <remarks></remarks>
Friend Class MetadataLoader

    ''/ <summary>
    ''/ Returns the DataSet which holds the metadata for CultureString.   
    ''/ </summary>
    ''/ <param name="UserCredential">UserCredentials.</param>
    ''/ <remarks></remarks>
    Friend Function GetMetadataDataSet(ByVal UserCredential As UserCredentials) As DataSet

        Try
            Dim oDataAction As New DataAction(UserCredential)
            Dim Params() As IDataParameter = Nothing

            Dim EntityCol As DataColumn
            Dim ChildCol As DataColumn

            Dim r0_2 As DataRelation
            Dim r1_3 As DataRelation
            Dim r1_5 As DataRelation

            Dim ds As DataSet

            Dim relColParent As DataColumn
            Dim relColChild() As DataColumn

            ' Get the CultureString metadata into the dataset and fill it.

            Dim sDatabase As String = UserCredential.EntitiesDatabase()
            ' The query is prefixed with the entities database name from the credential, so
            ' different credentials may read different databases.
            Dim sSQL As String = sDatabase & CULTURESTRING_METADATA_SQL

            ' Get the dataset itself and do a little inside renaming
            ' to make it more developer friendly for doing relations:
            ds = oDataAction.GetDataSet(sSQL)

            ' Primary keys are set before relations are added. Table indexes follow the order of
            ' the result sets the query returns, so reordering the query breaks every index below.
            Dim relCol(0) As DataColumn
            relCol(0) = ds.Tables(0).Columns(CULTURESTRING_FIELD_ID)
            ds.Tables(0).PrimaryKey = relCol

            ' This is a two-column key. The same culture string ID may appear on several rows of
            ' table 1 as long as the other key column differs.
            Dim IDCol(1) As DataColumn
            IDCol(0) = ds.Tables(1).Columns(CULTUREMESSAGE_FIELD_ID)
            IDCol(1) = ds.Tables(1).Columns(CULTURESTRING_FIELD_ID)
            ds.Tables(1).PrimaryKey = IDCol

            Dim IDcategoryCol(1) As DataColumn
            IDcategoryCol(0) = ds.Tables(2).Columns(CULTURESTRING_CATEGORY_FIELD_ID)
            IDcategoryCol(1) = ds.Tables(2).Columns(CULTUREAPPLICATIONENTITY_FIELD_CATEGORYNAME)
            ds.Tables(2).PrimaryKey = IDcategoryCol

            ' Create the relation for the 0 level data to the first
            ' child level.  This is done for convienence in the code generation when
            ' dealing with the relations, and so that the name of each
            ' relation can be meaningful to a developer:

            EntityCol = ds.Tables(0).Columns(CULTURESTRING_FIELD_ID)
            ChildCol = ds.Tables(1).Columns(CULTURESTRING_FIELD_ID)

            ' With default arguments, adding a DataRelation creates a unique constraint on the
            ' parent column and a foreign key on the child column. Add throws if parent values
            ' repeat or a child row has no parent.
            r0_2 = New DataRelation(RELATION_RECORD_RECORDCHANGE, _
              EntityCol, _
              ChildCol)
            ds.Relations.Add(r0_2)


            ''---------------------CATEGORY TO APPLIACTION ENTITY RELATIONSHIP--------------
            relColParent = ds.Tables(0).Columns(CULTURESTRING_FIELD_ID)
            relColChild = New DataColumn(0) {}
            relColChild(0) = ds.Tables(2).Columns(CULTURESTRING_FIELD_ID)

            ' The variables r0_2 and r1_3 are reused. ds.Relations keeps each relation after Add,
            ' so overwriting the variable loses nothing.
            r0_2 = New DataRelation(RELATION_RECORD_APPLIACTIONENTITY, relColParent, relColChild(0))
            ds.Relations.Add(r0_2)

            ''-----------------CULTURESTING TO CULTURESTRING CATEGORY-------------
            EntityCol = ds.Tables(0).Columns(CULTURESTRING_CATEGORY_FIELD_ID) 'Id in CultureString table
            ChildCol = ds.Tables(2).Columns(CULTURESTRING_CATEGORY_FIELD_ID) 'Id in CultureSting category table

            r1_3 = New DataRelation(CULTURESTRING_TO_CULTURESTRING_CATEGORY, EntityCol, ChildCol, False)
            ds.Relations.Add(r1_3)


            ''------------------APPLICATION ENTITY TO CULTURESTRING FIELD-----------------
            relColParent = ds.Tables(2).Columns(CULTUREAPPLICATIONENTITY_CATEGORY_FIELD_ID)
            relColChild = New DataColumn(0) {}
            relColChild(0) = ds.Tables(3).Columns(CULTURESTRING_CATEGORY_FIELD_ID)

            r1_3 = New DataRelation(RELATION_RECORD_CULTURESTRING_FIELD, relColParent, relColChild(0), False)
            ds.Relations.Add(r1_3)

            ''-----------------SPECIFY APPLICATION ENTITY ID FIELD AS THE PRIMARY KEY---------

            relColChild = New DataColumn() {}
            relCol(0) = ds.Tables(2).Columns(CULTURESTRING_FIELD_ID)

            ds.Tables(2).PrimaryKey = relCol
            Return ds

        Catch ex As Exception
            ' Pass the buck:
            Throw
        End Try
    End Function
End Class
