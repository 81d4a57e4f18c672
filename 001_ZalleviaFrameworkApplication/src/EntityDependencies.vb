Option Strict On
Option Explicit On

Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework.ExceptionManagement
''' -----------------------------------------------------------------------------
''' Project	 : ValroVan
''' Class	 : EntityDependencies
''' 
''' -----------------------------------------------------------------------------
''' <summary>
''' Contains a collection entities that are have dependencies to a source Entity
''' </summary>
''' <remarks>
''' In version 3.x of the Zallevia Framework, this class was housed under Zallevia.Framework.BusinessLogic
''' </remarks>
''' -----------------------------------------------------------------------------
Public Class EntityDependencies
	Inherits EntityDependenciesBase

#Region " Class Member Declarations "
	''' <summary>
	''' The application, credentials and data access object are fixed at construction and used
	''' for every query of this instance.
	''' </summary>
	Private mApp As ValroVan
	Private mUserCredentials As UserCredentials
	Private mDA As DataAction
	Private mEntityID As Long
	Private mEntityName As String
	Private mRecordID As Long
	Private mTransactionID As String
	Private mBaseDB As String
	Private mBaseView As String
	''' <summary>
	''' Existence mode stops at the first dependency and may add marker rows with ID -1 instead
	''' of listing every dependent record.
	''' </summary>
	Private mExistenceCheck As Boolean = False
	Private mExcludeForeignKeys As Boolean = False
	Private mDependenciesTableName As String

#End Region
	''' -----------------------------------------------------------------------------
	''' <include path='docs/members[@name="EntityDependencies"]/EntityDependencies/*'/>
	''' -----------------------------------------------------------------------------
	Friend Sub New(ByVal Application As ValroVan, ByVal Entity As String, ByVal RecordID As Long, ByVal TransactionID As String)
		Me.New(Application, Entity, RecordID, TransactionID, "")
	End Sub
	''' <include path='docs/members[@name="EntityDependencies"]/EntityDependencies1/*'/>
	Friend Sub New(ByVal Application As ValroVan, ByVal Entity As String, ByVal RecordID As Long, ByVal TransactionID As String, ByVal DependenciesTableName As String)
		Me.New(Application, Entity, RecordID, TransactionID, False, DependenciesTableName)
	End Sub
	''' <include path='docs/members[@name="EntityDependencies"]/EntityDependencies2/*'/>
	Friend Sub New(ByVal Application As ValroVan, ByVal Entity As String, ByVal RecordID As Long, ByVal TransactionID As String, ByVal ExcludeForeignKeys As Boolean, ByVal DependenciesTableName As String)
		Me.New(Application, Entity, RecordID, TransactionID, ExcludeForeignKeys, False, DependenciesTableName)
	End Sub

	''' <include path='docs/members[@name="EntityDependencies"]/EntityDependencies3/*'/>
	Friend Sub New(ByVal Application As ValroVan, ByVal Entity As String, ByVal RecordID As Long, ByVal TransactionID As String, ByVal ExcludeForeignKeys As Boolean, ByVal ExistenceCheck As Boolean, ByVal DependenciesTableName As String)
		mApp = Application
		mUserCredentials = Application.UserCredentials
		' This is set through the type rather than the instance, so every reader of
		' Constants.UserCredentials sees the credentials of the most recently constructed
		' EntityDependencies.
		Constants.UserCredentials = mUserCredentials
		mDA = New DataAction(mUserCredentials)
		mEntityName = Entity
		mEntityID = mApp.GetEntityID(mEntityName)
		mRecordID = RecordID
		mTransactionID = TransactionID
		' With the default applied, mDependenciesTableName is never empty after construction.
		' An explicit empty string and Nothing both select vwZalleviaEntitieswithDependencies.
		If DependenciesTableName Is Nothing OrElse DependenciesTableName.Length = 0 Then
			DependenciesTableName = "vwZalleviaEntitieswithDependencies"
		End If
		mDependenciesTableName = DependenciesTableName
		mBaseDB = mApp.GetEntityBaseDatabase(Entity)
		mBaseView = mApp.GetEntityBaseView(Entity)
		' Every query runs here, during construction. A failure in the stored procedure branch
		' is published and then the generic checks below run instead. Failures in the generic
		' checks leave New as ZalleviaEntityDependencyGetFailureException.
		PopulateEntityDependencies(ExcludeForeignKeys, ExistenceCheck)
	End Sub
	Public Overrides ReadOnly Property Entity() As String
		Get
			Return mEntityName
		End Get
	End Property

	Public Overrides ReadOnly Property RecordID() As Long
		Get
			Return mRecordID
		End Get
	End Property
	Public Overrides ReadOnly Property ForeignKeysExcluded() As Boolean
		Get
			Return mExcludeForeignKeys
		End Get
	End Property

	Public Overrides ReadOnly Property ExistenceCheck() As Boolean
		Get
			Return mExistenceCheck
		End Get
	End Property

#Region "Methods to Load Dependencies"
	''' -----------------------------------------------------------------------------
	''' <include path='docs/members[@name="EntityDependencies"]/PopulateEntityDependencies/*'/>
	''' -----------------------------------------------------------------------------
	Private Sub PopulateEntityDependencies(ByVal ExcludeForeignKeys As Boolean, ByVal ExistenceCheck As Boolean)
		Dim fields As List(Of LinkedEntityFieldMetaData)
		mExcludeForeignKeys = ExcludeForeignKeys
		'if this is the Entities Entity, dont attempt to get dependencies
		If Entity = "Entities" Then
			Exit Sub
		End If
		Try
			'see if there is an sp to get dependencies
			If mApp(Entity).spGetDependants.Length > 0 Then
				Const EntityIDParamName As String = "@EntityID"
				Const RecordIDParamName As String = "@RecordID"
				Const ExistenceCheckParamName As String = "@ExistenceCheck"
				Const ExcludeForeignKeysParamName As String = "@ExcludeForeignKeys"
				' Create and populate parameter
				Const numParams As Integer = 4
				Dim params(numParams - 1) As IDataParameter
				params(0) = mDA.GetDataParameter(EntityIDParamName, SqlDbType.Int, CInt(mEntityID))
				params(1) = mDA.GetDataParameter(RecordIDParamName, SqlDbType.BigInt, mRecordID)
				params(2) = mDA.GetDataParameter(ExistenceCheckParamName, SqlDbType.Bit, ExistenceCheck)
				params(3) = mDA.GetDataParameter(ExcludeForeignKeysParamName, SqlDbType.Bit, ExcludeForeignKeys)
				' The procedure name is prefixed with the entity's base database and "..", so
				' it resolves in the default schema of that database. Every result set
				' returned is read, and each must carry the seven columns used below.
				Dim ds As DataSet = mDA.GetDataSetParametrized(mApp.GetEntityBaseDatabase(Entity) & ".." & mApp(Entity).spGetDependants, CommandType.StoredProcedure, params, 600, mTransactionID)
				Dim dt1 As DataTable
				For Each dt1 In ds.Tables
					Dim dr1 As DataRow
					For Each dr1 In dt1.Rows
						With dr1
							' CLng requires LinkedRecordID to be numeric and non-null. A null
							' throws into the outer Catch.
							Me.Add(Trim(.Item("Entity").ToString), Trim(.Item("EntityDisplayName").ToString), Trim(.Item("LinkedEntity").ToString), Trim(.Item("LinkedEntityDisplayName").ToString), Trim(.Item("LinkedField").ToString), Trim(.Item("LinkedFieldDisplayName").ToString), CLng(.Item("LinkedRecordID")))
						End With
					Next dr1
				Next dt1
				If mDependenciesTableName.Length > 0 Then
					' The supplementary field scan runs when listing everything. In existence
					' mode it runs only if the procedure found nothing, since one hit already
					' answers the question.
					If Not ExistenceCheck OrElse (ExistenceCheck AndAlso Me.Count = 0) Then
						fields = GetLinkedEntityFields(ExcludeForeignKeys)
						For Each lf In fields
							' In this supplementary pass only fields linked through something
							' other than ID are queried.
							If String.Compare(lf.LinkedEntityField, "ID", True) <> 0 Then
								Dim strSQL As String = ""
								Dim entityname As String = lf.EntityName
								Dim FldName As String = lf.Name
								Dim LinkedField As String = lf.LinkedEntityField.ToUpper
								Dim LinkedDataType As String = lf.SQLDataType.Trim
								Dim ParentEntityID As Long
								' A non-numeric EntityParentID is treated as -1, so the field
								' is handled as belonging to a top-level entity.
								If IsNumeric(lf.EntityParentID) Then
									ParentEntityID = CLng(lf.EntityParentID)
								Else
									ParentEntityID = -1
								End If
								If ParentEntityID <= 0 Then
									If ExistenceCheck Then
										strSQL = "SELECT ID FROM"
									Else
										strSQL = "SELECT ID, [Name], [DisplayName] FROM"
									End If
									strSQL += " [" & Replace(entityname, "]", "]]") & "] WHERE [" & _
									 Replace(lf.EntityDisplayName, "]", "]]") & "] IN (SELECT [" & Replace(FldName, "]", "]]") & "] FROM [" & Replace(lf.DisplayName, "]", "]]") & "]" & _
									 " WHERE [" & Replace(lf.EntityBaseDatabase.Trim, "]", "]]") & "]." & "[" & Replace(lf.EntityBaseView.Trim, "]", "]]") & "]" & ")" & " AND " & _
									  "[" & Replace(FldName, "]", "]]") & "] <> ''"
								ElseIf ParentEntityID > 0 Then
									'Need to see if there is a parent link as well (ie Contacts to Persons to Organizations)
									Dim ParentEntityName As String = GetBaseEntity(entityname)
									Dim ParentEntityDisplayName As String

									If mApp(ParentEntityName) IsNot Nothing Then
										ParentEntityDisplayName = mApp(ParentEntityName).DisplayName
									Else
										ParentEntityDisplayName = ""
									End If
									Dim ParentEntityField As String = lf.ParentLinkedValue.Trim

									' The parent query is built only when the field has no
									' ParentLinkedValue or its base entity is not the current
									' entity. Otherwise strSQL stays empty and the field is
									' skipped. The name comparison trims and ignores case.
									If Len(ParentEntityField) = 0 Or Not (UCase(Trim(ParentEntityName)) = UCase(Trim(Entity))) Then
										Dim ParentFieldName As String = GetFieldNameFromParentLinked(lf.EntityID)
										' Without a field linking the source entity to its
										' parent chain no query can be formed. The empty
										' string makes PopulateDependencyRowFromSQL return
										' without querying.
										If ParentFieldName.Length = 0 Then
											strSQL = ""
										Else
											If ExistenceCheck Then
												strSQL = "SELECT ID FROM"
											Else
												strSQL = "SELECT DISTINCT ID, [Name], [DisplayName] FROM"
											End If
											strSQL += " [" & Replace(ParentEntityName, "]", "]]") & "] WHERE [" & _
											  Replace(ParentEntityDisplayName, "]", "]]") & "] IN (SELECT [" & _
											  Replace(entityname, "]", "]]") & "] FROM [" & Replace(lf.EntityDisplayName, "]", "]]") & "] WHERE [" & _
											  Replace(FldName, "]", "]]") & "] FROM [" & Replace(lf.DisplayName, "]", "]]") & "]" & ParentFieldName & _
											  " WHERE [" & Replace(lf.EntityBaseDatabase.Trim, "]", "]]") & "]." & "[" & Replace(lf.EntityBaseView.Trim, "]", "]]") & "]" & ")" & " AND " & _
											  "[" & Replace(FldName, "]", "]]") & "] <> ''"
										End If
									End If
								End If

								If strSQL <> "" Then
									' A field linked by ID compares directly against this
									' record's ID. For example, RecordID 42 on a varchar
									' column appends '42' plus the closing parenthesis.
									If LinkedField = "ID" Then
										Dim strSQLTmp As String = strSQL
										strSQL = strSQLTmp & GetFieldAsQueryString(LinkedDataType, RecordID.ToString) & ")"
									Else
										' This reads the linked column's value for this record
										' from the dependencies table. If the read fails it is
										' ignored and linkedValue stays Nothing, so the query
										' is built without the equality filter on the field.
										Dim linkedValue As Object = Nothing
										Dim sTempQuery As String = "SELECT " & LinkedField & " FROM " & mDependenciesTableName & " WHERE ID = " & _
										  RecordID.ToString & " AND " & _
										  "EntityDisplayName = [" & Replace(Entity, "]", "]]") & "]"

										Try
											linkedValue = mDA.ExecuteScalar(sTempQuery, mTransactionID)
										Catch
											'ignore this error...it probably has to do with a primary key that cant be represented as an integer (smallint, bigint, etc) 
											'a better way to do this would be to check the datatypes of the column we are
											'querying up against the column we are getting the info from
										End Try


										Dim strSQLTmp As String = strSQL & " WHERE " & _
										  LinkedField & " = " & mBaseDB & ".." & mBaseView & "." & RecordID.ToString & ")"

										' With a value, the dependent field must also equal
										' it. The value is quoted for character types. For
										' example, varchar "AB" gives = 'AB' and int 7 gives =
										' 7.
										If Not linkedValue Is Nothing Then
											strSQL = strSQLTmp & " AND " & _
											  "[" & Replace(FldName, "]", "]]") & "] = " & GetFieldAsQueryString(LinkedDataType, Replace(linkedValue.ToString, "]", "]]"))
										Else
											strSQL = strSQLTmp
										End If
									End If
								End If
								PopulateDependencyRowFromSQL(strSQL)
								' In existence mode the first field that yields a row ends the
								' whole population.
								If ExistenceCheck AndAlso Me.Count > 0 Then
									Exit Sub
								End If

							End If
						Next
					End If
				End If
				' Once the entity has a dependants procedure, the topic code, cross company,
				' organization access and generic linked field checks below are skipped. They
				' run only when that procedure is absent or its branch throws.
				Exit Sub
			End If

		Catch ex As Exception
			' This swallows any failure from the procedure branch, including a CLng on a null
			' LinkedRecordID, and continues with the generic checks. Rows added before the
			' failure stay in the collection.
			ExceptionManager.Publish(ex)
		End Try

		'look for the topic and topic code fields
		AddTopicEntityDependency(Entity, RecordID, mTransactionID, ExistenceCheck)
		' Each category is checked in order: topic codes, cross company, organization access,
		' linked fields. In existence mode the first category with a hit ends the search.
		If ExistenceCheck And Me.Count > 0 Then
			Exit Sub
		End If

		'look for cross company relationships
		AddCrossCompanyDependency(Entity, RecordID, mTransactionID, ExistenceCheck)
		If ExistenceCheck And Me.Count > 0 Then
			Exit Sub
		End If

		'look for organization access relationships
		AddOrganizationAccessDependency(Entity, RecordID, mTransactionID, ExistenceCheck)
		If ExistenceCheck And Me.Count > 0 Then
			Exit Sub
		End If


		'get the linked entities for the current Entity
		fields = GetLinkedEntityFields(ExcludeForeignKeys)

		For Each lf In fields
			Dim strSQL As String = ""
			Dim entityname As String = lf.EntityName
			Dim FldName As String = lf.Name
			Dim LinkedField As String = lf.LinkedEntityField.ToUpper
			Dim LinkedDataType As String = lf.SQLDataType.Trim
			Dim ParentEntityID As Long
			' A non-numeric EntityParentID becomes -1 and takes the direct, top-level query
			' path.
			If IsNumeric(lf.EntityParentID) Then
				ParentEntityID = CLng(lf.EntityParentID)
			Else
				ParentEntityID = -1
			End If
			If ParentEntityID <= 0 Then
				If ExistenceCheck Then
					strSQL = "SELECT ID FROM"
				Else
					strSQL = "SELECT ID, [Name], [DisplayName] FROM"
				End If
				strSQL += " [" & Replace(entityname, "]", "]]") & "] WHERE [" & _
				 Replace(lf.EntityDisplayName, "]", "]]") & "] IN (SELECT [" & Replace(FldName, "]", "]]") & "] FROM [" & Replace(lf.DisplayName, "]", "]]") & "]" & _
				 " WHERE [" & Replace(lf.EntityBaseDatabase.Trim, "]", "]]") & "]." & "[" & Replace(lf.EntityBaseView.Trim, "]", "]]") & "]" & ")" & " AND " & _
				  "[" & Replace(FldName, "]", "]]") & "] <> ''"
			ElseIf ParentEntityID > 0 Then
				'Need to see if there is a parent link as well (ie Contacts to Persons to Organizations)
				Dim ParentEntityName As String = GetBaseEntity(entityname)
				Dim ParentEntityDisplayName As String

				If mApp(ParentEntityName) IsNot Nothing Then
					ParentEntityDisplayName = mApp(ParentEntityName).DisplayName
				Else
					ParentEntityDisplayName = ""
				End If
				Dim ParentEntityField As String = lf.ParentLinkedValue.Trim

				' When the base entity is the current entity and the field has a
				' ParentLinkedValue, nothing is queried for this field.
				If Len(ParentEntityField) = 0 Or Not (UCase(Trim(ParentEntityName)) = UCase(Trim(Entity))) Then
					Dim ParentFieldName As String = GetFieldNameFromParentLinked(lf.EntityID)
					' An empty name here, including one caused by a swallowed error in
					' GetFieldNameFromParentLinked, skips the field.
					If ParentFieldName.Length = 0 Then
						strSQL = ""
					Else
						If ExistenceCheck Then
							strSQL = "SELECT ID FROM"
						Else
							strSQL = "SELECT DISTINCT ID, [Name], [DisplayName] FROM"
						End If
						strSQL += " [" & Replace(ParentEntityName, "]", "]]") & "] WHERE [" & _
						  Replace(ParentEntityDisplayName, "]", "]]") & "] IN (SELECT [" & _
						  Replace(entityname, "]", "]]") & "] FROM [" & Replace(lf.EntityDisplayName, "]", "]]") & "] WHERE [" & _
						  Replace(FldName, "]", "]]") & "] FROM [" & Replace(lf.DisplayName, "]", "]]") & "]" & ParentFieldName & _
						  " WHERE [" & Replace(lf.EntityBaseDatabase.Trim, "]", "]]") & "]." & "[" & Replace(lf.EntityBaseView.Trim, "]", "]]") & "]" & ")" & " AND " & _
						  "[" & Replace(FldName, "]", "]]") & "] <> ''"
					End If
				End If
			End If

			If strSQL <> "" Then
				' For example, an ID-linked field with type int and RecordID 42 appends 42 and
				' the closing parenthesis of the IN subquery.
				If LinkedField = "ID" Then
					Dim strSQLTmp As String = strSQL
					strSQL = strSQLTmp & GetFieldAsQueryString(LinkedDataType, RecordID.ToString) & ")"
				Else
					' Same lookup as in the procedure branch. A failing read leaves
					' linkedValue Nothing, and the query below is built without the extra
					' field filter.
					Dim linkedValue As Object = Nothing
					Dim sTempQuery As String = "SELECT " & LinkedField & " FROM " & mDependenciesTableName & " WHERE ID = " & _
					  RecordID.ToString & " AND " & _
					  "EntityDisplayName = [" & Replace(Entity, "]", "]]") & "]"

					Try
						linkedValue = mDA.ExecuteScalar(sTempQuery, mTransactionID)
					Catch
						'ignore this error...it probably has to do with a primary key that cant be represented as an integer (smallint, bigint, etc) 
						'a better way to do this would be to check the datatypes of the column we are
						'querying up against the column we are getting the info from
					End Try


					Dim strSQLTmp As String = strSQL & " WHERE " & _
					  LinkedField & " = " & mBaseDB & ".." & mBaseView & "." & RecordID.ToString & ")"

					If Not linkedValue Is Nothing Then
						strSQL = strSQLTmp & " AND " & _
						  "[" & Replace(FldName, "]", "]]") & "] = " & GetFieldAsQueryString(LinkedDataType, Replace(linkedValue.ToString, "]", "]]"))
					Else
						strSQL = strSQLTmp
					End If
				End If
			End If
			PopulateDependencyRowFromSQL(strSQL)
			' In existence mode the scan stops at the first field that produced a row. Later
			' fields are not queried.
			If ExistenceCheck AndAlso Me.Count > 0 Then
				Exit Sub
			End If

		Next
	End Sub
	''' -----------------------------------------------------------------------------
	''' <include path='docs/members[@name="EntityDependencies"]/PopulateDependencyRowFromSQL/*'/>
	''' -----------------------------------------------------------------------------
	Private Sub PopulateDependencyRowFromSQL(ByVal SQL As String)
		' An empty query is the signal that a field could not be mapped. It is a no-op, not an
		' error.
		If Len(SQL) = 0 Then
			Exit Sub
		End If

		Dim dt As DataTable = Nothing
		Dim dr As DataRow

		Try
			dt = mDA.GetDataTable(SQL, 600, IZalleviaDataAction.DSLCacheSetting.InheritFromParent, mTransactionID)
			For Each dr In dt.Rows
				With dr
					'if the LinkedEntity is the Entity and the row refers to the requested record then
					'we are dealing with the circular logic path where some records in the
					'Entity reference other records in the Entity.  In this case,
					'we need to skip that value because it will not prevent the deletion
					'of the requested record (Bug 2517)
					If (mEntityName <> Trim(.Item("Entity").ToString()) AndAlso mEntityName <> Trim(.Item("LinkedEntity").ToString())) OrElse mRecordID <> CLng(.Item("LinkedRecordID")) Then
						Add(Trim(.Item("Entity").ToString), Trim(.Item("EntityDisplayName").ToString), Trim(.Item("LinkedEntity").ToString), Trim(.Item("LinkedEntityDisplayName").ToString), Trim(.Item("LinkedField").ToString), Trim(.Item("LinkedFieldDisplayName").ToString), CLng(.Item("LinkedRecordID")))
					End If
				End With
			Next
		Catch ex As Exception
			' Unlike the procedure branch, a failure here is rethrown as a dependency failure
			' and is not swallowed.
			Throw New ZalleviaEntityDependencyGetFailureException(Constants.EntityDependencyFailureMessage(Entity, RecordID), ex)
		Finally
			' The table is disposed on both success and failure.
			If Not dt Is Nothing Then
				dt.Dispose()
			End If
		End Try
	End Sub

	Private Function GetLinkedEntityFields(Optional ByVal ExcludeForeignKeys As Boolean = False) As List(Of LinkedEntityFieldMetaData)
		Dim fields As List(Of LinkedEntityFieldMetaData) = mApp(Entity).EntityMetaData.LinkedEntityFields
		Dim strEntityBaseDatabase As String = mApp(Entity).BaseDatabase

		If ExcludeForeignKeys Then
			' The loop runs backwards so RemoveAt does not shift the items still to be
			' visited. The list comes from the entity metadata and is changed in place.
			For i As Integer = fields.Count - 1 To 0 Step -1
				Dim field As LinkedEntityFieldMetaData = fields(i)
				' Only fields in the entity's own base database are tested, because the
				' foreign key view is read from that database. CurrentCulture comparison is
				' case sensitive, so database names that differ only in case are not tested.
				If String.Compare(strEntityBaseDatabase, field.EntityBaseDatabase, StringComparison.CurrentCulture) = 0 Then
					If IsForeignKey(field.EntityBaseTable, field.Name) Then
						fields.RemoveAt(i)
					End If
				End If
			Next
		End If
		Return fields
	End Function
	Private Function IsForeignKey(ByVal strEntityBaseTable As String, ByVal strFieldName As String) As Boolean
		' Get the foreign key list for all tables in the Application Manager table list
		'		exclude all forign key linked field records

		Static dt As DataTable
		If dt Is Nothing Then
			Dim strSQL As String
			strSQL = "SELECT " & mApp(Entity).BaseDatabase & Environment.NewLine & _
			  "..vwZalleviaForeignKeys.TABLE_NAME AS REFERENCED_TABLE_NAME, " & Environment.NewLine & _
			  "vwZalleviaForeignKeys.REFERENCED_COLUMN_NAME" & Environment.NewLine & _
			  "FROM vwZalleviaForeignKeys" & Environment.NewLine & _
			  "LEFT JOIN vwZalleviaForeignKeys" & Environment.NewLine & _
			  "ON vwZalleviaForeignKeys.COLUMNAME = " & Environment.NewLine & _
			  "vwZalleviaForeignKeys.COLUMNAME" & Environment.NewLine & _
			  "WHERE vwZalleviaForeignKeys.TABLE_NAME = '" & mApp(Entity).BaseTable.Replace("'", "''") & "'"

			dt = mDA.GetDataTable(strSQL, IZalleviaDataAction.DSLCacheSetting.InheritFromParent, mTransactionID)
		End If

		For Each r As DataRow In dt.Rows
			If String.Compare(strEntityBaseTable, System.Convert.ToString(r("REFERENCED_TABLE_NAME")), True) = 0 AndAlso _
			  String.Compare(strFieldName, System.Convert.ToString(r("REFERENCED_COLUMN_NAME")), True) = 0 Then
				' found in the list of forign keys, don't include
				Return True
			End If
		Next
		Return False
	End Function

	''' -----------------------------------------------------------------------------
	''' <include path='docs/members[@name="EntityDependencies"]/AddTopicEntityDependency/*'/>
	''' -----------------------------------------------------------------------------
	Private Sub AddTopicEntityDependency(ByVal strEntity As String, ByVal lRecordID As Long, ByVal TransactionID As String, ByVal ExistenceCheck As Boolean)
		Dim strSQL As String
		Dim vTopic As Object
		Dim strTopicDatabase As String
		Dim strDisplayName As String
		Dim strTopicCodeDisplayName As String
		'
		'make sure the current entity is not the TopicCodes entity.  This prevents an infinite loop
		'of finding links for topic codes
		'
		' get the linked entities for the Topic Codes entity
		If Trim(strEntity) <> Constants.EntityTopicCodes Then
			' Without a TopicCodes entity in the application there is nothing to check, and no
			' row is added.
			If mApp(Constants.EntityTopicCodes) IsNot Nothing Then
				strTopicDatabase = mApp.GetEntityBaseDatabase(Constants.EntityTopicCodes)
				strDisplayName = mApp(Constants.EntityTopicCodes).DisplayName
				strTopicCodeDisplayName = mApp(Constants.EntityTopicCodes).GetEntityFieldDisplayName(Constants.FldRecordID)
				strSQL = "SELECT " & strTopicDatabase & "..vwTopicsLinkEntity.ID " & vbCrLf & _
				  "FROM vwTopicsLinkEntity" & vbCrLf & _
				  "INNER JOIN " & mUserCredentials.EntitiesDatabase & "..vwEntities" & vbCrLf & _
				  "ON vwTopicsLinkEntity.LinkEntityID = vwEntities.ID" & vbCrLf & _
				  "WHERE vwEntities.[Name] = [" & Replace(Entity, "]", "]]") & "] AND vwTopicsLinkEntity.RecordID = " & RecordID.ToString
				If ExistenceCheck Then
					' The inner query is embedded as a single-quoted string literal for
					' spZalleviaCheckForRecord, so it must not contain a single quote.
					strSQL = "EXEC spZalleviaCheckForRecord '" & strSQL & "'"
					Try
						vTopic = mDA.ExecuteScalar(strSQL, IZalleviaDataAction.DSLCacheSetting.InheritFromParent, TransactionID)
						If Not vTopic Is Nothing AndAlso vTopic IsNot System.DBNull.Value Then
							' Existence mode records only one marker row with record ID -1,
							' not the dependent record IDs.
							Me.Add(Constants.EntityTopicCodes, strDisplayName, "", "", Constants.FldRecordID, strTopicCodeDisplayName, -1)
						End If
					Catch ex As Exception
						Throw New ZalleviaEntityDependencyGetFailureException(Constants.EntityDependencyTopicCodeFailureMessage(Entity, RecordID), ex)
					End Try
				Else
					If strSQL.Length > 0 Then
						Dim dtTopicCode As DataTable = Nothing
						Dim drTopicCode As DataRow
						Try
							dtTopicCode = mDA.GetDataTable(strSQL, 600, IZalleviaDataAction.DSLCacheSetting.InheritFromParent, TransactionID)
							For Each drTopicCode In dtTopicCode.Rows
								Add(Constants.EntityTopicCodes, strDisplayName, "", "", Constants.FldRecordID, strTopicCodeDisplayName, CLng(drTopicCode.Item("ID")))
							Next
						Catch ex As Exception
							Throw New ZalleviaEntityDependencyGetFailureException(Constants.EntityDependencyTopicCodeFailureMessage(Entity, RecordID), ex)

						Finally
							If Not dtTopicCode Is Nothing Then
								dtTopicCode.Dispose()
							End If
						End Try

					End If
				End If
			End If
		End If

	End Sub

	Private Sub AddCrossCompanyDependency(ByVal strEntity As String, ByVal lRecordID As Long, ByVal TransactionID As String, ByVal ExistenceCheck As Boolean)
		Dim EntityID As Long = mApp.GetEntityID("Entity Company Relations")
		Dim strSQL As String
		Dim vCrossCompany As Object
		Dim strEntityDB As String
		Dim strEntityDisplayName As String
		Dim strEntityFieldDisplayName As String
		'
		'make sure the current entity is not the Company Relations entity.  This prevents an infinite loop
		'of finding links for Company Relations
		'
		' get the linked entities for the Company Relations entity
		If Trim(strEntity) <> Constants.EntityCompanyRelations Then
			' The cross company check runs only when the lookup of Entity Company Relations
			' gives a positive ID.
			If EntityID > 0 Then
				strEntityDB = mApp.GetEntityBaseDatabase("Entity Company Relations")
				strEntityDisplayName = mApp("Entity Company Relations").DisplayName
				strEntityFieldDisplayName = mApp("Entity Company Relation Links").GetEntityFieldDisplayName("CompanyID")
				strSQL = "SELECT " & strEntityDB & "..vwCompanyIntegratedRelations.ID " & vbCrLf & _
				  "FROM vwCompanyIntegratedRelations" & vbCrLf & _
				  "INNER JOIN " & mUserCredentials.EntitiesDatabase & "..vwEntities" & vbCrLf & _
				  "ON vwCompanyIntegratedRelations.LinkEntityID = vwEntities.ID" & vbCrLf & _
				  "WHERE vwEntities.[Name] = [" & Replace(Entity, "]", "]]") & "] AND vwCompanyIntegratedRelations.LinkEntityRecordID = " & RecordID.ToString
				If ExistenceCheck Then
					' As with topic codes, the query is passed as a quoted literal and a hit
					' adds one marker row with ID -1.
					strSQL = "EXEC spZalleviaCheckForRecord '" & strSQL & "'"
					Try
						vCrossCompany = mDA.ExecuteScalar(strSQL, IZalleviaDataAction.DSLCacheSetting.InheritFromParent, TransactionID)
						If Not vCrossCompany Is Nothing AndAlso vCrossCompany IsNot System.DBNull.Value Then
							' Rows are recorded under Entity Company Relation Links with the
							' CompanyID field, not under Entity Company Relations.
							Me.Add("Entity Company Relation Links", strEntityDisplayName, "", "", "CompanyID", strEntityFieldDisplayName, -1)
						End If
					Catch ex As Exception
						Throw New ZalleviaEntityDependencyGetFailureException(Constants.EntityDependencyTopicCodeFailureMessage(Entity, RecordID), ex)
					End Try
				Else
					If strSQL.Length > 0 Then
						Dim dtCrossCompany As DataTable = Nothing
						Dim drCrossCompany As DataRow
						Try
							dtCrossCompany = mDA.GetDataTable(strSQL, 600, IZalleviaDataAction.DSLCacheSetting.InheritFromParent, TransactionID)
							For Each drCrossCompany In dtCrossCompany.Rows
								Add("Entity Company Relation Links", strEntityDisplayName, "", "", "CompanyID", strEntityFieldDisplayName, CLng(drCrossCompany.Item("ID")))
							Next
						Catch ex As Exception
							Throw New ZalleviaEntityDependencyGetFailureException(Constants.EntityDependencyTopicCodeFailureMessage(Entity, RecordID), ex)

						Finally
							If Not dtCrossCompany Is Nothing Then
								dtCrossCompany.Dispose()
							End If
						End Try

					End If
				End If
			End If
		End If

	End Sub
	Private Sub AddOrganizationAccessDependency(ByVal strEntity As String, ByVal lRecordID As Long, ByVal TransactionID As String, ByVal ExistenceCheck As Boolean)
		Dim strSQL As String
		Dim vOrganizationAccess As Object
		Dim strEntityDB As String
		Dim strEntityDisplayName As String
		Dim strEntityFieldDisplayName As String
		'
		'make sure the current entity is not the Organization Access entity.  This prevents an infinite loop
		'of finding links for Organization Access
		'
		' get the linked entities for the Organization Access entry
		If Trim(strEntity) <> Constants.EntityOrganizationAccess Then
			' The organization access check needs the OrganizationAccess entity to exist. Its
			' rows are recorded under Organization Access Links.
			If mApp(Constants.EntityOrganizationAccess) IsNot Nothing Then
				strEntityDB = mApp.GetEntityBaseDatabase(Constants.EntityOrganizationAccess)
				strEntityDisplayName = mApp(Constants.EntityOrganizationAccess).DisplayName
				strEntityFieldDisplayName = mApp("Organization Access Links").GetEntityFieldDisplayName(Constants.FldRecordID)
				strSQL = "SELECT " & strEntityDB & "..vwOrganizationAccess.ID " & vbCrLf & _
				  "FROM vwOrganizationAccess" & vbCrLf & _
				  "INNER JOIN " & mUserCredentials.EntitiesDatabase & "..vwEntities" & vbCrLf & _
				  "ON vwOrganizationAccess.EntityID = vwEntities.ID" & vbCrLf & _
				  "WHERE vwEntities.[Name] = [" & Replace(Entity, "]", "]]") & "] AND vwOrganizationAccess.RecordID = " & RecordID.ToString
				If ExistenceCheck Then
					' The query becomes a quoted literal for spZalleviaCheckForRecord. A hit
					' gives a single marker row with ID -1.
					strSQL = "EXEC spZalleviaCheckForRecord '" & strSQL & "'"
					Try
						vOrganizationAccess = mDA.ExecuteScalar(strSQL, IZalleviaDataAction.DSLCacheSetting.InheritFromParent, TransactionID)
						If Not vOrganizationAccess Is Nothing AndAlso vOrganizationAccess IsNot System.DBNull.Value Then
							Me.Add("Organization Access Links", strEntityDisplayName, "", "", Constants.FldRecordID, strEntityFieldDisplayName, -1)
						End If
					Catch ex As Exception
						Throw New ZalleviaEntityDependencyGetFailureException(Constants.EntityDependencyTopicCodeFailureMessage(Entity, RecordID), ex)
					End Try
				Else
					If strSQL.Length > 0 Then
						Dim dtOrganizationAccess As DataTable = Nothing
						Dim drOrganizationAccess As DataRow
						Try
							dtOrganizationAccess = mDA.GetDataTable(strSQL, 600, IZalleviaDataAction.DSLCacheSetting.InheritFromParent, TransactionID)
							For Each drOrganizationAccess In dtOrganizationAccess.Rows
								Add("Organization Access Links", strEntityDisplayName, "", "", Constants.FldRecordID, strEntityFieldDisplayName, CLng(drOrganizationAccess.Item("ID")))
							Next
						Catch ex As Exception
							Throw New ZalleviaEntityDependencyGetFailureException(Constants.EntityDependencyTopicCodeFailureMessage(Entity, RecordID), ex)

						Finally
							If Not dtOrganizationAccess Is Nothing Then
								dtOrganizationAccess.Dispose()
							End If
						End Try

					End If
				End If
			End If
		End If

	End Sub
	''' -----------------------------------------------------------------------------
	''' <include path='docs/members[@name="EntityDependencies"]/AddDirectEntityDependencies/*'/>
	''' -----------------------------------------------------------------------------
	Private Sub AddDirectEntityDependencies(ByVal strEntity As String, ByVal lRecordID As Long, ByVal TransactionID As String, ByVal ExistenceCheck As Boolean)
		Dim dtEntities As DataTable = Nothing
		Dim strSQL As String = "SELECT * FROM " & mBaseDB & "..vwEntityLinkedEntityDefinitions"
		Dim drEntity As DataRow

		Try
			' The definitions are read with UseCache and without the transaction ID, so they
			' may come from the cache rather than the current transaction.
			dtEntities = mDA.GetDataTable(strSQL, IZalleviaDataAction.DSLCacheSetting.UseCache)

			For Each drEntity In dtEntities.Rows
				With drEntity
					AddSpecificEntityDependency(strEntity, lRecordID, Trim(.Item("EntityName").ToString), Trim(.Item("LinkEntityField").ToString), Trim(.Item("ValueSourceEntityField").ToString), TransactionID, ExistenceCheck)
					'if the caller is asking for existence check and we already have a record, then just quite the function
					If ExistenceCheck And Me.Count > 0 Then
						Exit Sub
					End If
				End With
			Next
		Catch ex As Exception
			Throw New ZalleviaEntityDependencyGetFailureException(Constants.EntityDependencyFailureMessage(Entity, RecordID), ex)
		Finally
			If Not dtEntities Is Nothing Then
				dtEntities.Dispose()
			End If
		End Try
	End Sub

	''' -----------------------------------------------------------------------------
	''' <include path='docs/members[@name="EntityDependencies"]/AddSpecificEntityDependency/*'/>
	''' -----------------------------------------------------------------------------
	Private Sub AddSpecificEntityDependency(ByVal strEntity As String, _
	  ByVal lRecordID As Long, _
	  ByVal strDependentEntity As String, _
	  ByVal strLinkEntityField As String, _
	  ByVal strValueSourceEntityField As String, _
	  ByVal TransactionID As String, _
	  ByVal ExistenceCheck As Boolean)

		Dim strSQL As String
		Dim DependentEntityDB As String
		Dim DependentEntityDisplayName As String
		Dim parentEntityInDependencyList As String = ""
		Dim parentEntityDisplayNameInDependencyList As String = ""

		'make sure the current entity is not the CoPromoTypes entity.  This prevents an infinite loop
		'of finding links for CoPromoTypes.
		'
		If Trim(strEntity) <> Constants.EntityCoPromoTypes AndAlso mApp(strDependentEntity) IsNot Nothing Then
			DependentEntityDB = mApp.GetEntityBaseDatabase(strDependentEntity)
			DependentEntityDisplayName = mApp(strDependentEntity).DisplayName
			Dim EntityFieldDisplayName As String = mApp(strDependentEntity).GetEntityFieldDisplayName(strValueSourceEntityField)
			' strLinkEntityField and strValueSourceEntityField are inserted as bare column
			' names, so they must be valid identifiers in the dependent view.
			strSQL = "SELECT ID" & vbCrLf & _
			  "FROM " & DependentEntityDB & ".." & mApp.GetEntityBaseView(strDependentEntity) & vbCrLf & _
			  "INNER JOIN " & mUserCredentials.EntitiesDatabase & "..vwEntities ON vwEntities.ID = " & strLinkEntityField & vbCrLf & _
			  "WHERE vwEntities.[Name] = [" & Replace(Entity, "]", "]]") & "] AND " & _
			  strValueSourceEntityField & " = " & RecordID.ToString

			' see if we need to check for this particular entity being listed in the view.  This is the case
			' when a field on the current entity is linked to the parent entity's ID field.  The entity will be listed
			' as the parent entity, not this part of a subtyped entity chain.
			If mApp(strDependentEntity).IsSubType Then
				' this is a subtyped entity, there are two cases we need to handle:
				' 1)	if the caller is asking for specific entities, then we need to look for both
				'		this entity and the base entity in the list of dependencies
				' 2)	if the caller asked for everything and no specific entity, then we do not
				'		need to do anything special because the iteration of the whole recordset
				'		will catch each specific entity in the chain and the entity itself
				parentEntityInDependencyList = GetBaseEntity(strDependentEntity)
				If mApp(parentEntityInDependencyList) IsNot Nothing Then
					parentEntityDisplayNameInDependencyList = mApp(parentEntityInDependencyList).DisplayName
				Else
					parentEntityDisplayNameInDependencyList = ""
				End If
			End If

			If ExistenceCheck Then
				strSQL = "EXEC spZalleviaCheckForRecord '" & strSQL & "'"
				Try
					Dim vSpecific As Object
					vSpecific = mDA.ExecuteScalar(strSQL, IZalleviaDataAction.DSLCacheSetting.InheritFromParent, TransactionID)
					If Not vSpecific Is Nothing AndAlso vSpecific IsNot System.DBNull.Value Then
						' An empty base entity name means the dependent is not a subtype, or
						' the base lookup failed.
						If parentEntityInDependencyList <> "" Then
							Me.Add(parentEntityInDependencyList, parentEntityDisplayNameInDependencyList, strDependentEntity, DependentEntityDisplayName, strValueSourceEntityField, EntityFieldDisplayName, -1)
						Else
							Me.Add(strDependentEntity, DependentEntityDisplayName, "", "", strValueSourceEntityField, EntityFieldDisplayName, -1)
						End If
					End If
				Catch ex As Exception
					Throw New ZalleviaEntityDependencyGetFailureException(Constants.EntityDependencyFailureMessage(Entity, RecordID), ex)
				End Try
			Else
				If strSQL.Length > 0 Then
					Dim dtSpecific As DataTable = Nothing
					Dim drSpecific As DataRow
					Try
						dtSpecific = mDA.GetDataTable(strSQL, 600, IZalleviaDataAction.DSLCacheSetting.InheritFromParent, TransactionID)
						For Each drSpecific In dtSpecific.Rows
							If parentEntityInDependencyList <> "" Then
								Me.Add(parentEntityInDependencyList, parentEntityDisplayNameInDependencyList, strDependentEntity, DependentEntityDisplayName, strValueSourceEntityField, EntityFieldDisplayName, CLng(drSpecific.Item("ID")))
							Else
								Me.Add(strDependentEntity, DependentEntityDisplayName, "", "", strValueSourceEntityField, EntityFieldDisplayName, CLng(drSpecific.Item("ID")))
							End If
						Next
					Catch ex As Exception
						Throw New ZalleviaEntityDependencyGetFailureException(Constants.EntityDependencyFailureMessage(Entity, RecordID), ex)

					Finally
						If Not dtSpecific Is Nothing Then
							dtSpecific.Dispose()
						End If
					End Try
				End If
			End If
		End If

	End Sub

	''' -----------------------------------------------------------------------------
	''' <include path='docs/members[@name="EntityDependencies"]/GetFieldAsQueryString/*'/>
	''' -----------------------------------------------------------------------------
	Private Function GetFieldAsQueryString(ByVal strFieldType As String, ByVal strValue As String) As String
		Dim strRetVal As String
		Dim strTemp As String = Trim(UCase(strFieldType))

		Select Case strTemp
			' Only these character types are single-quoted. All other types, including dates
			' and uniqueidentifier, are inserted unquoted. The type match trims and ignores
			' case.
			Case "NVARCHAR", "CHAR", "VARCHAR", "NCHAR", "NTEXT", "TEXT", "SYSNAME"
				strRetVal = "'" & Replace(strValue, "'", "''") & "'"
			Case Else
				strRetVal = strValue
		End Select

		Return strRetVal
	End Function
	''' -----------------------------------------------------------------------------
	''' <include path='docs/members[@name="EntityDependencies"]/GetBaseEntity/*'/>
	''' -----------------------------------------------------------------------------
	Private Function GetBaseEntity(ByVal strEntityName As String) As String
		Dim vRes As Object = Nothing
		Dim strSQL As String = mUserCredentials.EntitiesDatabase & "..spZalleviaGetEntityAndParent [" & _
		  Replace(strEntityName, "]", "]]") & "]"
		Try
			' The result is cached through UseCache. Failures are published, not thrown.
			vRes = mDA.ExecuteScalar(strSQL, IZalleviaDataAction.DSLCacheSetting.UseCache, mTransactionID)
		Catch ex As Exception
			ExceptionManager.Publish(ex)
		End Try

		' Failure gives "". A DBNull result also gives "", because DBNull converts to an empty
		' string. Callers treat "" as having no base entity.
		If vRes Is Nothing Then
			Return ""
		Else
			Return vRes.ToString
		End If
	End Function

	''' -----------------------------------------------------------------------------
	''' <include path='docs/members[@name="EntityDependencies"]/GetFieldNameFromParentLinked/*'/>
	''' -----------------------------------------------------------------------------
	Private Function GetFieldNameFromParentLinked(ByVal EntityID As Long) As String
		' function takes an entity ID, and goes out and gets the applicable sub layer

		Dim sLinkedField As String
		Try
			Dim emdSource As EntityLevelMetaData ' the metadata to check for links to parent
			Dim emdParent As EntityLevelMetaData ' the metadata for linking
			emdSource = mApp(EntityID).EntityMetaData
			emdParent = mApp(emdSource.ParentID).EntityMetaData
			' For a parent with no parent of its own, the answer is the source field linked
			' directly to ID.
			If emdParent.ParentID <= 0 Then
				For Each fld As EntityFieldMetaData In emdSource.Fields
					If String.Compare(fld.ParentLinkedValue, "ID", True) = 0 Then
						Return fld.Name
					End If
				Next
				Return ""
			Else
				' For a two-level chain, first the parent's field linked to ID is found, then
				' the source field whose ParentLinkedValue names that parent field. For
				' example, a Contacts field linking to a Persons field that links to an
				' Organizations ID.
				For Each fldBase As EntityFieldMetaData In emdParent.Fields
					If String.Compare(fldBase.ParentLinkedValue, "ID", True) = 0 Then
						' we found the parent's link to its parent, now look for a field in the emdSource for it
						sLinkedField = fldBase.Name
						For Each fld As EntityFieldMetaData In emdSource.Fields
							If String.Compare(fld.ParentLinkedValue, sLinkedField, True) = 0 Then
								Return fld.Name
							End If
						Next
					End If
				Next
				Return ""
			End If
		Catch ex As Exception
			ExceptionManager.Publish(ex)
			Return ""
		End Try

	End Function
#End Region
End Class
