#Region "User::CountryMetaDataList"
''' <summary>
''' Read-only view over an array of country rows. It keeps a single wrapper object for the last
''' index reached and the last name matched.
''' </summary>
Public NotInheritable Class CountryMetaDataList
	Implements System.Collections.IEnumerable

	Private _Countries As DataTable
	Private _Rows As DataRow()
	Private _LastMatchedIndex As Integer = -1
	Private _LastMatchedRow As CountryMetaData
	Private _LastMatchedRowIndex As Integer = -1
	Private _LastMatchedName As String


	Public ReadOnly Property Count() As Integer
		Get
			' GetUpperBound(0) is -1 for an empty array, so an empty list reports 0.
			Return _Rows.GetUpperBound(0) + 1
		End Get
	End Property

	Default Public ReadOnly Property Item(ByVal Index As Integer) As CountryMetaData
		Get
			'if the user is referencing the last matched item, return it to them rather
			'than create a new object - this allows for faster retrieval of a value that
			'the developer is likely to reference
			If Index <> _LastMatchedRowIndex Then
				_LastMatchedRow = New CountryMetaData(_Rows(Index), _Countries)
				_LastMatchedRowIndex = Index
				' The cached name no longer belongs to the row now held, so it is cleared;
				' otherwise a later name lookup could return this row for the wrong name.
				_LastMatchedName = Nothing
			End If
			Return _LastMatchedRow
		End Get
	End Property

	Default Public ReadOnly Property Item(ByVal Name As String) As CountryMetaData
		Get
			'if the user is referencing the last matched name, return it to them rather
			'than evaluate each one - this allows for faster retrieval of a value that
			'the developer is likely to reference
			If _LastMatchedName Is Nothing OrElse Name <> _LastMatchedName Then
				For i As Integer = 0 To _Rows.Length - 1
					' This is an exact, case-sensitive match on the Name column. With
					' duplicate names, the first row in array order wins.
					If CStr(_Rows(i)("Name")) = Name Then
						'we found what the user was looking for
						Dim match As CountryMetaData = Me.Item(i)
						' The name must be stored after Me.Item(i), because Item(Integer)
						' clears _LastMatchedName whenever it builds a new object for a
						' different index.
						_LastMatchedName = Name
						Return match
					End If
				Next
			Else
				'the user was looking for the same thing they found last time
				Return _LastMatchedRow
			End If
			' A miss leaves both caches as they were.
			Return Nothing
		End Get
	End Property

	Friend Sub New(ByVal Rows() As DataRow, ByVal Dt As DataTable)
		_Countries = Dt
		_Rows = Rows
	End Sub

	Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
		Return New CountryMetaDataEnumerator(Me)
	End Function
End Class
#End Region

Class CountryMetaDataEnumerator
	Implements System.Collections.IEnumerator

	Private MyCollection As Zallevia.Framework.BusinessLogic.CountryMetaDataList
	Private CollectionIndex As Integer = -1

	Friend Sub New(ByVal collectionToEnumerate As Zallevia.Framework.BusinessLogic.CountryMetaDataList)
		MyCollection = collectionToEnumerate
	End Sub

	Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
		Get
			' This goes through the list's Item(Integer) cache, so reading Current twice at the
			' same position returns the same object.
			Return MyCollection(CollectionIndex)
		End Get
	End Property

	''' <summary>
	''' At the end the position is reset, so a further MoveNext after False starts again from the
	''' first item.
	''' </summary>
	Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
		If CollectionIndex + 1 < MyCollection.Count Then
			CollectionIndex += 1
			Return True
		Else
			Me.Reset()
			Return False
		End If
	End Function

	Public Sub Reset() Implements System.Collections.IEnumerator.Reset
		CollectionIndex = -1
	End Sub

End Class

''' <summary>
''' metadata class for a country
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class CountryMetaData
	Inherits ReadDataRow

	Private _Countries As DataTable

	Friend Sub New(ByVal MetadataRow As DataRow, ByVal Dt As DataTable)

		' A missing row is rejected here, so every property read below can assume CurrentRow
		' is set.
		If MetadataRow Is Nothing Then Throw New ApplicationException("MetadataRow parameter is a required reference.")

		MyBase.CurrentRow = MetadataRow
		_Countries = Dt

	End Sub

	''' <summary>
	''' Rows.Find needs a primary key on Dt. An ID that is not present yields Nothing, and the
	''' other constructor then throws ApplicationException.
	''' </summary>
	Friend Sub New(ByVal ZalleviaCountryID As Long, ByVal Dt As DataTable)
		Me.New(Dt.Rows.Find(ZalleviaCountryID), Dt)
	End Sub

	''' <summary>
	''' Database-assigned unique ID for the country
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property ID() As Long
		Get
			Return CLng(Me.Item("ID", TypeCode.Int64))
		End Get
	End Property

	''' <summary>
	''' Name
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property Country() As String
		Get
			Return Trim(CStr(Me.Item("Country", TypeCode.String)))
		End Get
	End Property

	''' <summary>
	''' ISO code
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property ISOCode() As String
		Get
			Return Trim(CStr(Me.Item("ISOCode", TypeCode.String)))
		End Get
	End Property

	''' <summary>
	''' Phone (dialing) code
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property TelephoneCode() As String
		Get
			Return Trim(CStr(Me.Item("TelephoneCode", TypeCode.String)))
		End Get
	End Property

	''' <summary>
	''' ID of the country's default culture
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property DefaultCultureID() As Long
		Get
			Return CLng(Me.Item("DefaultCultureID", TypeCode.Int64))
		End Get
	End Property

	''' <summary>
	''' Name of the country's default culture
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property DefaultCulture() As String
		Get
			Return Trim(CStr(Me.Item("DefaultCulture", TypeCode.String)))
		End Get
	End Property

End Class

''' <summary>
''' Enumerated list of culture strings
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class CultureStringMetaDataList
	Implements System.Collections.IEnumerable

	Private _CultureStrings As DataTable
	Private _Rows As DataRow()
	Private _LastMatchedRowIndex As Integer = -1
	Private _LastMatchedRow As CultureStringMetaData
	Private _LastMatchedBaseStringIndex As Integer = -1
	Private _LastMatchedBaseString As String

	''' <summary>
	''' Number of objects in the list
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property Count() As Integer
		Get
			Return _Rows.GetUpperBound(0) + 1
		End Get
	End Property

	''' <summary>
	''' Retrieve an item by its position in the list
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Default Public ReadOnly Property Item(ByVal Index As Integer) As CultureStringMetaData
		Get
			'if the user is referencing the last matched item, return it to them rather
			'than create a new object - this allows for faster retrieval of a value that
			'the developer is likely to reference
			If Index <> _LastMatchedRowIndex Then
				_LastMatchedRow = New CultureStringMetaData(_Rows(Index), _CultureStrings)
				_LastMatchedRowIndex = Index
				' Cleared for the same reason: the held row has changed, so the old base
				' string must not short-circuit the next lookup by base string.
				_LastMatchedBaseString = Nothing
			End If
			Return _LastMatchedRow
		End Get
	End Property

	''' <summary>
	''' Retrieve a culture string object by its base string value.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Default Public ReadOnly Property Item(ByVal BaseString As String) As CultureStringMetaData
		Get
			If _LastMatchedBaseString Is Nothing OrElse BaseString <> _LastMatchedBaseString Then
				For i As Integer = 0 To _Rows.Length - 1
					' This match is exact and case-sensitive with no trimming, unlike the
					' table search in CultureStringMetaData, which trims and ignores case.
					If CStr(_Rows(i)("BaseString")) = BaseString Then
						Dim match As CultureStringMetaData = Me.Item(i)
						' Stored after Me.Item(i) because Item(Integer) clears
						' _LastMatchedBaseString when the index changes; reversing the two
						' lines would lose the cached base string.
						_LastMatchedBaseString = BaseString
						Return match
					End If
				Next
			Else
				Return _LastMatchedRow
			End If
			Return CType(Nothing, CultureStringMetaData)

		End Get
	End Property

	''' <summary>
	''' Retrieve a culture string object by its ID.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Default Public ReadOnly Property Item(ByVal CultureStringID As Long) As CultureStringMetaData
		Get
			' This checks the ID of whichever row was cached last, whether it came from an
			' index, base string or ID lookup. Calling Item(i) below refreshes that cache.
			If _LastMatchedRow Is Nothing OrElse CultureStringID <> _LastMatchedRow.ID Then
				For i As Integer = 0 To _Rows.Length - 1
					If CLng(_Rows(i)("ID")) = CultureStringID Then
						Return Me.Item(i)
					End If
				Next
			Else
				Return _LastMatchedRow
			End If
			Return CType(Nothing, CultureStringMetaData)
		End Get
	End Property

	Friend Sub New(ByVal Rows() As DataRow, ByVal Dt As DataTable)
		_CultureStrings = Dt
		_Rows = Rows
	End Sub


	Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
		Return New CultureStringMetaDataEnumerator(Me)
	End Function
End Class

Class CultureStringMetaDataEnumerator
	Implements System.Collections.IEnumerator

	Private MyCollection As Zallevia.Framework.BusinessLogic.CultureStringMetaDataList
	Private CollectionIndex As Integer = -1

	Friend Sub New(ByVal collectionToEnumerate As Zallevia.Framework.BusinessLogic.CultureStringMetaDataList)
		MyCollection = collectionToEnumerate
	End Sub

	Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
		Get
			Return MyCollection(CollectionIndex)
		End Get
	End Property

	Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
		If CollectionIndex + 1 < MyCollection.Count Then
			CollectionIndex += 1
			Return True
		Else
			Me.Reset()
			Return False
		End If
	End Function

	Public Sub Reset() Implements System.Collections.IEnumerator.Reset
		CollectionIndex = -1
	End Sub

End Class

''' <summary>
''' Contains information about a culture string.
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class CultureStringMetaData
	Inherits ReadDataRow

	Private _Locals As CultureStringLocalMetaDataList
	Private _CultureStrings As DataTable
	Private _CultureStringsDV As DataView
	Private _FromDataView As Boolean = False

	Private Sub Init(ByVal MetadataRow As DataRow, ByVal Dt As DataTable)
		If Not MetadataRow Is Nothing Then
			MyBase.CurrentRow = MetadataRow
			_CultureStrings = Dt

		Else
			Throw New ApplicationException("MetadataRow parameter is a required reference.")
		End If
	End Sub

	Private Sub Init(ByVal mdr As DataRow, ByVal dv As DataView)
		If Not mdr Is Nothing Then
			MyBase.CurrentRow = mdr
			_CultureStringsDV = dv
			_CultureStrings = dv.Table
		Else
			Throw New ApplicationException("MetadataRow parameter is a required reference.")
		End If
	End Sub

	Friend Sub New(ByVal MetadataRow As DataRow, ByVal Dt As DataTable)
		Init(MetadataRow, Dt)
	End Sub

	''' <summary>
	''' The same rule applies: Dt must have a primary key, and an unknown ID makes Init throw
	''' ApplicationException.
	''' </summary>
	Friend Sub New(ByVal CultureStringID As Long, ByVal Dt As DataTable)
		Dim watch As Stopwatch = Stopwatch.StartNew()
		Init(Dt.Rows.Find(CultureStringID), Dt)
	End Sub

	''' <summary>
	''' _FromDataView is still False at this point, so FindCultureStringMetaData compares
	''' against the BaseString column.
	''' </summary>
	Friend Sub New(ByVal BaseString As String, ByVal Dt As DataTable)
		Init(FindCultureStringMetaData(BaseString, Dt), Dt)
	End Sub

	Friend Sub New(ByVal CultureStringName As String, ByVal BaseString As String, ByVal dView As DataView)
		' This is set before Init and stays for the object's life. It makes
		' GetCultureLocalString match on the Name column instead of BaseString.
		_FromDataView = True
		Init(FindCultureStringMetaData(CultureStringName, dView), dView)
	End Sub

	Private Function FindCultureStringMetaData(ByVal CultureStringName As String, ByVal dv As DataView) As DataRow
		Dim watch As Stopwatch = Stopwatch.StartNew()

		Try
			' FindRows searches on the view's Sort key, so the view must be sorted on the name
			' column. When several rows match, the first in sort order is used.
			Dim results() As DataRowView = dv.FindRows(CultureStringName)
			If results.Length = 0 Then Return Nothing
			Return results(0).Row

		Finally

		End Try
	End Function

	Private Function FindCultureStringMetaData(ByVal BaseString As String, ByVal Dt As DataTable) As DataRow

		Dim watch As Stopwatch = Stopwatch.StartNew()
		Try
			If Not _FromDataView Then
				For Each mdr As DataRow In Dt.Rows
					' Both sides are trimmed and compared without regard to case, and the
					' first matching row in table order wins. BaseString must not be Nothing,
					' because .Trim would throw.
					If String.Compare(mdr("BaseString").ToString.Trim, BaseString.Trim, True) = 0 Then
						Return mdr
					End If
				Next
			Else
				'small performance increase for DD app using generic metadata
				For Each mdr As DataRow In Dt.Rows
					If String.Compare(mdr("Name").ToString.Trim, BaseString.Trim, True) = 0 Then
						Return mdr
					End If
				Next

			End If
			Return Nothing
		Finally

		End Try
	End Function

	''' <summary>
	''' Database-assigned unique ID for the culture string
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property ID() As Long
		Get
			Return CLng(Me.Item("ID", TypeCode.Int64))
		End Get
	End Property

	''' <summary>
	''' Base string (first culture string)
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property BaseString() As String
		Get
			Return Trim(CStr(Me.Item("BaseString", TypeCode.String)))
		End Get
	End Property

	''' <summary>
	''' Name (name of culture)
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property CultureStringName() As String
		Get
			Return Trim(CStr(Me.Item("Name", TypeCode.String)))
		End Get
	End Property

	''' <summary>
	''' ID of the related category
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property CategoryID() As Long
		Get
			Return CLng(Me.Item("CategoryID", TypeCode.Int64))
		End Get
	End Property

	''' <summary>
	''' Name of the related category
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property Category() As String
		Get
			Return Trim(CStr(Me.Item("Category", TypeCode.String)))
		End Get
	End Property

	''' <summary>
	''' Description
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property Description() As String
		Get
			Return Trim(CStr(Me.Item("Description", TypeCode.String)))
		End Get
	End Property

	''' <summary>
	''' Retrieve a read-only list of the locals for this culture string.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property Locals() As CultureStringLocalMetaDataList
		Get
			'lazy loading
			If _Locals Is Nothing Then
				' This is built once on first use and then reused. It needs the second table
				' of the DataSet to hold the locals and the relation
				' "CultureStringsMetaData_Locals" to exist on this row's table. ID becomes the
				' first primary key part for name lookups.
				_Locals = New CultureStringLocalMetaDataList(_CultureStrings.DataSet.Tables(1), ID, MyBase.CurrentRow.GetChildRows("CultureStringsMetaData_Locals"))
			End If
			Return _Locals
		End Get
	End Property

	''' <summary>
	''' Retrieve the metadata object for another culture string with the same parent culture string name.
	''' </summary>
	''' <param name="CultureStringID">ID of the related culture string</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetCultureStringMetaData(ByVal CultureStringID As Long) As CultureStringMetaData
		' Returns this object itself instead of building a new one when the ID is its own.
		If Me.ID = CultureStringID Then Return Me
		Try
			Dim mdr As DataRow
			' Any exception, including a table without a primary key, is turned into a Nothing
			' return by the Catch below.
			mdr = _CultureStrings.Rows.Find(CultureStringID)

			If Not mdr Is Nothing Then
				'create a new metadata object for the object that was found
				Return New CultureStringMetaData(mdr, _CultureStrings)
			Else
				'no culture string was found, return nothing
				Return Nothing
			End If
		Catch
			Return Nothing
		End Try
	End Function

	Public Function GetCultureStringMetaData(ByVal BaseString As String) As CultureStringMetaData
		' Returns this object itself when the base strings match, ignoring case; no new object
		' is built.
		If String.Compare(Me.BaseString, BaseString, True) = 0 Then Return Me
		Dim CultureStringID As Long = GetCultureStringIDFromBaseString(BaseString)
		' Any ID of zero or less counts as not found, which covers the -1 returned by
		' GetCultureStringIDFromBaseString.
		If CultureStringID > 0 Then
			Try

				Dim mdr As DataRow
				mdr = _CultureStrings.Rows.Find(CultureStringID)

				If Not mdr Is Nothing Then
					'create a new metadata object for the object that was found
					Return New CultureStringMetaData(mdr, _CultureStrings)
				Else
					'no culture string was found, return nothing
					Return Nothing
				End If
			Catch
				Return Nothing
			End Try
		Else
			'no related culture string was found
			Return Nothing
		End If
	End Function

	''' <summary>
	''' Retrieve the localized string value for the specified language.
	''' </summary>
	''' <param name="CultureStringID">ID of the culture string to retrieve</param>
	''' <param name="CultureID">ID of the culture (language) to retrieve the local string for</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetCultureLocalString(ByVal CultureStringID As Long, ByVal CultureID As Long) As String
		' An unknown ID gives Nothing from GetCultureStringMetaData, and the private overload
		' then returns Nothing as well.
		Return GetCultureLocalString(GetCultureStringMetaData(CultureStringID), CultureID)

	End Function

	''' <summary>
	''' Retrieve the localized string value for the specified language.
	''' </summary>
	''' <param name="BaseString">Base string to retrieve (if different than the base string for the same culture string)</param>
	''' <param name="CultureID">ID of the culture (language) to retrieve the local string for</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetCultureLocalString(ByVal BaseString As String, ByVal CultureID As Long) As String
		' The column matched depends on how this object was built: Name when it came from a
		' DataView, and BaseString otherwise.
		If Not _FromDataView Then
			If String.Compare(Me.BaseString, BaseString, True) = 0 Then
				Return GetCultureLocalString(Me.ID, CultureID)
			Else
				Dim CultureStringID As Long = GetCultureStringIDFromBaseString(BaseString)

				If CultureStringID > 0 Then
					Return GetCultureLocalString(CultureStringID, CultureID)
				Else
					Return Nothing
				End If
			End If
		Else
			If String.Compare(Me.CultureStringName, BaseString, True) = 0 Then
				Return GetCultureLocalString(Me.ID, CultureID)
			Else
				Dim CultureStringID As Long = GetCultureStringIDFromName(BaseString)

				If CultureStringID > 0 Then
					Return GetCultureLocalString(CultureStringID, CultureID)
				Else
					Return Nothing
				End If
			End If
		End If
	End Function
	''' <summary>
	''' Retrieve the culture string id for a matching culturestring base string/name.
	''' </summary>
	''' <param name="CultureStringName">The CultureString base string/name to search for.</param>
	''' <returns>-1 if not found.</returns>
	''' <remarks></remarks>
	Private Function GetCultureStringIDFromName(ByVal CultureStringName As String) As Long
		For Each mdr As DataRow In _CultureStrings.Rows
			' This is case-insensitive and trimmed on both sides, and the first row in table
			' order wins. CultureStringName must not be Nothing.
			If String.Compare(mdr("Name").ToString.ToUpper.Trim, CultureStringName.ToUpper.Trim, True) = 0 Then
				Return CLng(mdr("ID"))
			End If
		Next
		Return -1
	End Function

	''' <summary>
	''' This returns the ID of the first row whose trimmed base string matches without regard to
	''' case, or -1 when none does. BaseString must not be Nothing.
	''' </summary>
	Public Function GetCultureStringIDFromBaseString(ByVal BaseString As String) As Long
		For Each mdr As DataRow In _CultureStrings.Rows
			If String.Compare(mdr("BaseString").ToString.Trim, BaseString.Trim, True) = 0 Then
				Return CLng(mdr("ID"))
			End If
		Next

		Return -1
	End Function

	''' <summary>
	''' Retrieve the localized string value for the specified language.
	''' </summary>
	''' <param name="sm">CultureString metadata object</param>
	''' <param name="CultureID">ID of the culture to retrieve</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function GetCultureLocalString(ByVal sm As CultureStringMetaData, ByVal CultureID As Long) As String
		'this function is private right now as it's a bit clunky.  there may be
		'cases where we want it publicly exposed, and if so we should make it
		'less cumbersome to use
		If Not sm Is Nothing Then
			' The first local whose CultureID matches is returned. Iterating moves the shared
			' list object's current row, so the value is read before the loop continues.
			For Each lsm As CultureStringLocalMetaData In sm.Locals
				If lsm.CultureID = CultureID Then
					Return lsm.LocalString
				End If
			Next
			'no local string for the requested culture, fall back to the base string
			Return sm.BaseString
		Else
			Return Nothing
		End If

	End Function
End Class

''' <summary>
''' Enumerates a list of locals by calling the base class's Item(int32) index function.
''' Base class cannot be defined as Default Property Item as each child class defines
''' a different default property with overloaded names for Item.
''' </summary>
''' <remarks></remarks>
Public NotInheritable Class CultureStringLocalMetaDataList
	Inherits CultureStringLocalMetaData
	Implements System.Collections.IEnumerable

	''' <summary>
	''' Retrieve an enumerator for the list.
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
		Return New CultureStringLocalMetaDataEnumerator(Me)
	End Function

	''' <summary>
	''' Retrieve the number of objects in the collection.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property Count() As Integer
		Get
			' This is -1 + 1 = 0 for an empty row array.
			Return MyBase.Rows.GetUpperBound(0) + 1
		End Get
	End Property

	''' <summary>
	''' Retrieve a child metadata object by ordinal position within the collection.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Default Public Shadows ReadOnly Property Item(ByVal Index As Integer) As CultureStringLocalMetaData
		Get
			' Only the upper end is checked here: an index past the end gives Nothing, while a
			' negative index throws from the array access.
			If Index <= MyBase.Rows.GetUpperBound(0) Then
				'set current row of base class, then return this object
				MyBase.CurrentRow = MyBase.Rows(Index)
				Return Me
			Else
				Return Nothing
			End If
		End Get
	End Property

	''' <summary>
	''' Retrieve a child metadata object with the specified name from the collection.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Default Public Shadows ReadOnly Property Item(ByVal Name As String) As CultureStringLocalMetaData
		Get
			' Pkeys(0) holds the parent culture string ID set in the constructor. Find then
			' searches the whole table on the two-part primary key (parent ID, name), so the
			' table's key must have those two columns in that order.
			MyBase.Pkeys(1) = Name
			MyBase.CurrentRow = MyBase.Dt.Rows.Find(MyBase.Pkeys)
			' On a miss CurrentRow is left as Nothing, and this object has no row until the
			' next Item call.
			If MyBase.CurrentRow Is Nothing Then
				Return Nothing
			Else
				Return Me
			End If
		End Get
	End Property

	''' <summary>
	'''
	''' </summary>
	''' <param name="Dt"></param>
	''' <param name="ParentPkey"></param>
	''' <param name="Rows"></param>
	''' <remarks>modified to remove Try ... End Try - it just hides errors when in reality nothing can go wrong here except during development</remarks>
	Friend Sub New(ByVal Dt As DataTable, ByVal ParentPkey As Long, ByVal Rows() As DataRow)
		'the super class does all of the heavy lifting
		MyBase.New(Dt, ParentPkey, Rows)
	End Sub

End Class

''' <summary>
''' Enumerator for above class.
''' </summary>
''' <remarks></remarks>
Class CultureStringLocalMetaDataEnumerator
	Implements System.Collections.IEnumerator

	Private MyCollection As Zallevia.Framework.BusinessLogic.CultureStringLocalMetaDataList
	Private CollectionIndex As Integer = -1

	Friend Sub New(ByVal collectionToEnumerate As Zallevia.Framework.BusinessLogic.CultureStringLocalMetaDataList)
		MyCollection = collectionToEnumerate
	End Sub

	Public ReadOnly Property Current() As Object Implements System.Collections.IEnumerator.Current
		Get
			' This returns the list object itself with its current row moved, not a separate
			' object for each item.
			Return MyCollection(CollectionIndex)
		End Get
	End Property

	Public Function MoveNext() As Boolean Implements System.Collections.IEnumerator.MoveNext
		If CollectionIndex + 1 < MyCollection.Count Then
			CollectionIndex += 1
			Return True
		Else
			Me.Reset()
			Return False
		End If
	End Function

	Public Sub Reset() Implements System.Collections.IEnumerator.Reset
		CollectionIndex = -1
	End Sub

End Class

''' <summary>
''' Metadata class for rows that can have parent rows as well as multiple child row types.
''' </summary>
''' <remarks></remarks>
Public MustInherit Class CultureStringLocalMetaData
	Inherits ReadDataRow

	Private _Dt As DataTable
	''' <summary>
	''' Two slots: index 0 is the parent culture string ID, set once in the constructor, and
	''' index 1 is overwritten on each name lookup.
	''' </summary>
	Private _Pkeys(1) As Object
	Private _Rows() As DataRow
	Private _Pos As Integer = -1

	''' <summary>
	''' Contains the table containing the relevent child data rows.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Protected Property Dt() As DataTable
		Get
			Return _Dt
		End Get
		Set(ByVal Value As DataTable)
			_Dt = Value
		End Set
	End Property

	''' <summary>
	''' Contains the array of primary key values for the child data table.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Protected Property Pkeys() As Object()
		Get
			Return _Pkeys
		End Get
		Set(ByVal Value As Object())
			_Pkeys = Value
		End Set
	End Property

	''' <summary>
	''' Individual data rows that correspond to a child list relationship.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Protected Property Rows() As DataRow()
		Get
			Return _Rows
		End Get
		Set(ByVal Value As DataRow())
			_Rows = Value
		End Set
	End Property

	''' <summary>
	''' Contains the ordinal position within the list collection.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Protected Property Pos() As Integer
		Get
			Return _Pos
		End Get
		Set(ByVal Value As Integer)
			_Pos = Value
		End Set
	End Property

	''' <summary>
	''' Create a new child metadata object.
	''' </summary>
	''' <param name="Dt"> </param>
	''' <param name="ParentPkey"> </param>
	''' <param name="Rows"> </param>
	''' <remarks></remarks>
	Friend Sub New(ByVal Dt As DataTable, ByVal ParentPkey As Long, ByVal Rows() As DataRow)
		Me.Dt = Dt
		' The property returns the array itself, so this writes into _Pkeys instead of
		' replacing it.
		Pkeys(0) = ParentPkey
		Me.Rows = Rows
	End Sub

	''' <summary>
	''' Database-assigned unique ID for the culture string
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property CultureStringID() As Long
		Get
			Return CInt(Me.Item("CultureStringID", TypeCode.Int64))
		End Get
	End Property

	''' <summary>
	''' Retrieve the order of the string in the composite form of the culture string.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property Sequence() As Integer
		Get
			Return CInt(Me.Item("Sequence", TypeCode.Int32))
		End Get
	End Property

	''' <summary>
	''' Retrieve the database-assigned ID of the culture associated with the current string.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property CultureID() As Long
		Get
			Return CInt(Me.Item("CultureID", TypeCode.Int64))
		End Get
	End Property

	''' <summary>
	''' Retrieve the name of the culture associated with the current string.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property Culture() As String
		Get
			' Returned untrimmed, unlike the string properties of CountryMetaData and
			' CultureStringMetaData.
			Return CStr(Me.Item("CulturesID_Culture", TypeCode.String))
		End Get
	End Property

	''' <summary>
	''' Retrieve the value of the string for the current culture.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property LocalString() As String
		Get
			Return CStr(Me.Item("LocalString", TypeCode.String))
		End Get
	End Property

	''' <summary>
	''' Retrieve comments for this local
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property Comments() As String
		Get
			Return CStr(Me.Item("Comments", TypeCode.String))
		End Get
	End Property

End Class
