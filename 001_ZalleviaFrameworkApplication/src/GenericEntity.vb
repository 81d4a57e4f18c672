Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.BusinessLogic
Imports Zallevia.Framework
Imports Zallevia.Framework.DataServices

#Region "EntityAction / EntityActions classes"
''' <summary>
''' Class used to store actions that can be performed on a record for a particular entity type
''' </summary>
Public Class EntityAction
    Private mobjParent As EntityActions
    Private mlngID As Int64
    Private mstrName As String
    Private mlngNameCultureStringID As Int64
    Private mstrDescription As String
    Private mstrObjectName As String
    Private mstrAssemblyName As String
    Private mstrClassName As String
    Private mstrIcon As String
    Private mblnRunFromEntityBrowser As Boolean
    Private mblnRunFromTemporaryView As Boolean
    Private mblnRunFromPromptedView As Boolean

    ''' <summary>
    ''' Leaves NameCultureStringID at 0.
    ''' </summary>
    Friend Sub New(ByVal Parent As EntityActions, ByVal Name As String, ByVal Description As String, ByVal ObjectName As String, ByVal AssemblyName As String, ByVal ClassName As String, ByVal Icon As String, ByVal RunFromEntityBrowser As Boolean, ByVal RunFromTemporaryView As Boolean, ByVal RunFromPromptedView As Boolean)
        mobjParent = Parent
        mstrName = Name
        mstrDescription = Description
        mstrObjectName = ObjectName
        mstrAssemblyName = AssemblyName
        mstrClassName = ClassName
        mstrIcon = Icon
        mblnRunFromEntityBrowser = RunFromEntityBrowser
        mblnRunFromTemporaryView = RunFromTemporaryView
        mblnRunFromPromptedView = RunFromPromptedView
    End Sub

    ''' <summary>
    ''' Same as the shorter constructor but also sets NameCultureStringID; the database loader
    ''' always uses this one.
    ''' </summary>
    Friend Sub New(ByVal Parent As EntityActions, ByVal Name As String, ByVal Description As String, ByVal ObjectName As String, ByVal AssemblyName As String, ByVal ClassName As String, ByVal Icon As String, ByVal RunFromEntityBrowser As Boolean, ByVal RunFromTemporaryView As Boolean, ByVal RunFromPromptedView As Boolean, ByVal NameCultureStringID As Int64)
        mobjParent = Parent
        mstrName = Name
        mstrDescription = Description
        mstrObjectName = ObjectName
        mstrAssemblyName = AssemblyName
        mstrClassName = ClassName
        mstrIcon = Icon
        mblnRunFromEntityBrowser = RunFromEntityBrowser
        mblnRunFromTemporaryView = RunFromTemporaryView
        mblnRunFromPromptedView = RunFromPromptedView
        mlngNameCultureStringID = NameCultureStringID
    End Sub

    Public ReadOnly Property NameCultureStringID() As Int64
        Get
            Return mlngNameCultureStringID
        End Get
    End Property
    ''' <summary>
    ''' Read through the parent collection, so Parent must not be Nothing.
    ''' </summary>
    Public ReadOnly Property EntityID() As Int64
        Get
            Return mobjParent.EntityID
        End Get
    End Property
    Public ReadOnly Property Name() As String
        Get
            Return mstrName
        End Get
    End Property
    Public ReadOnly Property Description() As String
        Get
            Return mstrDescription
        End Get
    End Property

    Public ReadOnly Property ObjectName() As String
        Get
            Return Me.mstrObjectName
        End Get
    End Property
    Public ReadOnly Property AssemblyName() As String
        Get
            Return mstrAssemblyName
        End Get
    End Property

    Public ReadOnly Property ClassName() As String
        Get
            Return mstrClassName
        End Get
    End Property

    ''' <summary>
    ''' Calls the repository on every read and caches nothing here. The cast throws
    ''' InvalidCastException if the created object does not implement IZalleviaAction.
    ''' </summary>
    Public ReadOnly Property ActionObject() As IZalleviaAction
        Get
            Return CType(mobjParent.Application.CreateInstanceFromRepository(Me.ObjectName, Me.AssemblyName, Me.ClassName), IZalleviaAction)

        End Get
    End Property
    Public ReadOnly Property Icon() As String
        Get
            Return Me.mstrIcon
        End Get
    End Property
    Public ReadOnly Property RunFromEntityBrowser() As Boolean
        Get
            Return mblnRunFromEntityBrowser
        End Get
    End Property
    Public ReadOnly Property RunFromTemporaryView() As Boolean
        Get
            Return Me.mblnRunFromTemporaryView
        End Get
    End Property

    Public ReadOnly Property RunFromPromptedView() As Boolean
        Get
            Return Me.mblnRunFromPromptedView
        End Get
    End Property
End Class

''' <summary>
''' Class used to load and store Entity Actions
''' </summary>
Public Class EntityActions
    Inherits ZalleviaCollection

    Private mobjApplication As ValroVan
    Private mlngEntityID As Int64

    ''' <summary>
    ''' Loads every action for the current user and the given entity; the constructor is Friend,
    ''' so only this assembly creates the list.
    ''' </summary>
    Friend Sub New(ByVal Application As ValroVan, ByVal EntityID As Int64)
        Dim sSQL As String
        Dim da As Zallevia.Framework.DataServices.DataAction = New Zallevia.Framework.DataServices.DataAction(Application.UserCredentials)
        Try
            mobjApplication = Application
            mlngEntityID = EntityID
            ' The user ID and entity ID are appended as numbers into the query text, so the
            ' result depends on both the current user and the entity.
            sSQL = Application.UserCredentials.EntitiesDatabase & "ᒗᓍᓋᓘᒗᓜᓙᒰᓎᓝᒾᓜᓎᓛᒮᓗᓝᓒᓝᓢᒪᓌᓝᓒᓘᓗᒉᒩᒾᓜᓎᓛᒲᒭᒉᒦ" & Application.UserCredentials.ZalleviaUserID.ToString & "ᒉᒕᒩᒮᓗᓝᓒᓝᓢᒲᒭᒦ" & EntityID.ToString
            Dim dtActions As DataTable = da.GetDataTable(sSQL)
            For Each rTemp As DataRow In dtActions.Rows
                Dim strDescription As String = ""
                Dim strIcon As String = ""
                Dim strObjectName As String = ""
                Dim strAssemblyName As String = ""
                ' Stays -1 when the value is DBNull. An action built with the shorter
                ' constructor has 0 instead, so callers cannot treat both as the same "not
                ' set" value.
                Dim lngNameCultureStringID As Int64 = -1
                Dim oAction As EntityAction

                If Not rTemp("ᒷᓊᓖᓎᒬᓞᓕᓝᓞᓛᓎᒼᓝᓛᓒᓗᓐᒲᒭ") Is Nothing Then
                    If Not Information.IsDBNull(rTemp("ᒷᓊᓖᓎᒬᓞᓕᓝᓞᓛᓎᒼᓝᓛᓒᓗᓐᒲᒭ")) Then
                        lngNameCultureStringID = CLng(rTemp("ᒷᓊᓖᓎᒬᓞᓕᓝᓞᓛᓎᒼᓝᓛᓒᓗᓐᒲᒭ").ToString)
                    End If
                End If

                If Not rTemp("ᒭᓎᓜᓌᓛᓒᓙᓝᓒᓘᓗ") Is Nothing Then strDescription = rTemp("ᒭᓎᓜᓌᓛᓒᓙᓝᓒᓘᓗ").ToString
                If Not rTemp("ᒲᓌᓘᓗ") Is Nothing Then strIcon = rTemp("ᒲᓌᓘᓗ").ToString
                If Not rTemp("ᒪᓌᓝᓒᓘᓗᒸᓋᓓᓎᓌᓝ") Is Nothing Then strObjectName = rTemp("ᒪᓌᓝᓒᓘᓗᒸᓋᓓᓎᓌᓝ").ToString
                If Not rTemp("ᒪᓌᓝᓒᓘᓗᒪᓜᓜᓎᓖᓋᓕᓢ") Is Nothing Then strAssemblyName = rTemp("ᒪᓌᓝᓒᓘᓗᒪᓜᓜᓎᓖᓋᓕᓢ").ToString

                ' CBool throws InvalidCastException on DBNull, so the three run-from flags
                ' must never be null. Text columns read with ToString turn DBNull into an
                ' empty string.
                oAction = New EntityAction(Me, rTemp("ᒷᓊᓖᓎ").ToString, strDescription, strObjectName, strAssemblyName, rTemp("ᒪᓌᓝᓒᓘᓗᒬᓕᓊᓜᓜ").ToString, strIcon, CBool(rTemp("ᒻᓞᓗᒯᓛᓘᓖᒮᓗᓝᓒᓝᓢᒫᓛᓘᓠᓜᓎᓛ")), CBool(rTemp("ᒻᓞᓗᒯᓛᓘᓖᒽᓎᓖᓙᓘᓛᓊᓛᓢᒿᓒᓎᓠ")), CBool(rTemp("ᒻᓞᓗᒯᓛᓘᓖᒹᓛᓘᓖᓙᓝᓎᓍᒿᓒᓎᓠ")), lngNameCultureStringID)
                ' Keyed by action name so Item(String) can find it.
                Add(oAction, oAction.Name)
            Next
        Catch ex As Exception
            ' Throw with no operand rethrows the same exception with its original stack trace.
            ' The loaded actions are lost along with the partly filled collection.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Application for which the action list is loaded
    ''' </summary>
    Public ReadOnly Property Application() As ValroVan
        Get
            Return mobjApplication
        End Get
    End Property

    Public ReadOnly Property EntityID() As Int64
        Get
            Return Me.mlngEntityID
        End Get
    End Property

    Default Public Shadows Property Item(ByVal Index As Integer) As EntityAction
        Get
            ' Throws InvalidCastException if an item of another type was stored; the typed Add
            ' overloads keep the contents to EntityAction.
            Return CType(MyBase.Item(Index), EntityAction)
        End Get
        Set(ByVal Value As EntityAction)
            MyBase.Item(Index) = Value
        End Set
    End Property

    Default Public Shadows Property Item(ByVal Key As String) As EntityAction
        Get
            Return CType(MyBase.Item(Key), EntityAction)
        End Get
        Set(ByVal Value As EntityAction)
            MyBase.Item(Key) = Value
        End Set
    End Property

    ''' <summary>
    ''' Adds item to the internal collection and returns the index of the new element.
    ''' </summary>
    ''' <returns>Int32</returns>
    ''' <remarks>Use compiler option Option Strict for efficiency.</remarks>
    Public Overloads Overridable Function Add(ByVal Value As EntityAction) As Integer
        Return MyBase.Add(Value)
    End Function

    ''' <summary>
    ''' Adds item to the internal collection and returns the index of the new element.
    ''' </summary>
    ''' <returns>Int32</returns>
    ''' <remarks>Use compiler option Option Strict for efficiency.</remarks>
    Public Overloads Overridable Function Add(ByVal Value As EntityAction, ByVal Key As String) As Integer
        Return MyBase.Add(Value, Key)
    End Function

    ''' <summary>
    ''' Adds item to the internal collection and returns the index of the new element.
    ''' </summary>
    ''' <returns>Int32</returns>
    ''' <remarks>Use compiler option Option Strict for efficiency.</remarks>
    Public Overloads Overrides Function Add(ByVal Value As Object) As Integer
        ' The cast makes overload resolution pick the typed Add, so a wrong type fails with
        ' InvalidCastException before anything is stored. Without the cast this call would
        ' resolve to itself.
        Return Add(CType(Value, EntityAction))
    End Function

    ''' <summary>
    ''' Adds item to the internal collection and returns the index of the new element.
    ''' </summary>
    ''' <returns>Int32</returns>
    ''' <remarks>Use compiler option Option Strict for efficiency.</remarks>
    Public Overloads Overrides Function Add(ByVal Value As Object, ByVal Key As String) As Integer
        ' Same routing as Add(Object): the cast selects the typed keyed overload rather than
        ' this one.
        Return Add(CType(Value, EntityAction), Key)
    End Function

End Class
#End Region

#Region "EntityAttributes / EntityAttribute classes"
''' <summary>
''' Class used to load and store Entity Attributes
''' </summary>
Public Class EntityAttributes
    Inherits ZalleviaCollection

    ''' <summary>
    ''' Loads all attributes of the entity; each starts with an empty value list.
    ''' </summary>
    Friend Sub New(ByVal UserCredentials As Zallevia.Framework.DataServices.UserCredentials, ByVal EntityID As Int64)
        Dim dt As DataTable = Nothing
        Dim da As Zallevia.Framework.DataServices.DataAction = New Zallevia.Framework.DataServices.DataAction(UserCredentials)
        Dim params(0) As IDataParameter
        Dim sSQL As String
        Try
            sSQL = UserCredentials.EntitiesDatabase & "ᒗᓍᓋᓘᒗᓜᓙᒰᓎᓝᒮᓗᓝᓒᓝᓢᒪᓝᓝᓛᓒᓋᓞᓝᓎᓜᒉᒩᒮᓗᓝᓒᓝᓢᒲᒭᒦ" & EntityID.ToString
            dt = da.GetDataTable(sSQL)
            For Each rTemp As DataRow In dt.Rows
                ' The flag goes through CBool and throws on DBNull; the text columns become
                ' empty strings when null.
                Dim newItem As New EntityAttribute(rTemp("ᒪᓝᓝᓛᓒᓋᓞᓝᓎᒷᓊᓖᓎ").ToString, rTemp("ᒪᓝᓝᓛᓒᓋᓞᓝᓎᒿᓊᓕᓞᓎ").ToString, rTemp("ᒭᓎᓜᓌᓛᓒᓙᓝᓒᓘᓗ").ToString, CBool(rTemp("ᒶᓞᓜᓝᒫᓎᒲᓗᒿᓊᓕᓞᓎᒵᓒᓜᓝ")))
                ' Keyed by attribute name for Item(String).
                Add(newItem, newItem.Name)
            Next
        Catch ex As Exception
            Throw
        Finally
            ' The table is disposed whether or not loading failed. dt stays Nothing if
            ' GetDataTable throws, hence the check.
            If dt IsNot Nothing Then
                dt.Dispose()
            End If
        End Try
    End Sub

    'public new property to wrap base class implementation
    Default Public Shadows Property Item(ByVal Index As Integer) As EntityAttribute
        Get
            Return CType(MyBase.Item(Index), EntityAttribute)
        End Get
        Set(ByVal Value As EntityAttribute)
            MyBase.Item(Index) = Value
        End Set
    End Property

    'public new property to wrap base class implementation
    Default Public Shadows Property Item(ByVal Key As String) As EntityAttribute
        Get
            Return CType(MyBase.Item(Key), EntityAttribute)
        End Get
        Set(ByVal Value As EntityAttribute)
            MyBase.Item(Key) = Value
        End Set
    End Property

    ''' <summary>
    ''' Adds item to the internal collection and returns the index of the new element.
    ''' </summary>
    ''' <returns>Int32</returns>
    ''' <remarks>Use compiler option Option Strict for efficiency.</remarks>
    Public Overloads Overridable Function Add(ByVal Value As EntityAttribute) As Integer
        Return MyBase.Add(Value)
    End Function

    ''' <summary>
    ''' Adds item to the internal collection and returns the index of the new element.
    ''' </summary>
    ''' <returns>Int32</returns>
    ''' <remarks>Use compiler option Option Strict for efficiency.</remarks>
    Public Overloads Overridable Function Add(ByVal Value As EntityAttribute, ByVal Key As String) As Integer
        Return MyBase.Add(Value, Key)
    End Function

    ''' <summary>
    ''' Adds item to the internal collection and returns the index of the new element.
    ''' </summary>
    ''' <returns>Int32</returns>
    ''' <remarks>Use compiler option Option Strict for efficiency.</remarks>
    Public Overloads Overrides Function Add(ByVal Value As Object) As Integer
        Return Add(CType(Value, EntityAttribute))
    End Function

    ''' <summary>
    ''' Adds item to the internal collection and returns the index of the new element.
    ''' </summary>
    ''' <returns>Int32</returns>
    ''' <remarks>Use compiler option Option Strict for efficiency.</remarks>
    Public Overloads Overrides Function Add(ByVal Value As Object, ByVal Key As String) As Integer
        Return Add(CType(Value, EntityAttribute), Key)
    End Function

End Class

''' <summary>
''' Class used to store Entity Attributes
''' </summary>
Public Class EntityAttribute

    Private mstrName As String
    Private mstrValue As String
    Private mstrDescription As String
    Private mblnMustBeInValueList As Boolean
    Private mobjValueList As EntityAttributeValueList


    Friend Sub New(ByVal Name As String, ByVal Value As String, ByVal Description As String, ByVal MustBeInValueList As Boolean)
        mstrName = Name
        mstrValue = Value
        mstrDescription = Description
        mblnMustBeInValueList = MustBeInValueList
        ' Each attribute gets its own list. ValueList returns this same instance on every
        ' read, so items added to it stay with the attribute.
        mobjValueList = New EntityAttributeValueList
    End Sub

    ''' <summary>
    ''' Attribute Name as unique key
    ''' </summary>
    Public ReadOnly Property Name() As String
        Get
            Return Me.mstrName
        End Get
    End Property

    ''' <summary>
    ''' Attribute Value
    ''' </summary>
    Public ReadOnly Property Value() As String
        Get
            Return mstrValue
        End Get
    End Property
    ''' <summary>
    ''' Attribute Description
    ''' </summary>
    Public ReadOnly Property Description() As String
        Get
            Return Me.mstrDescription
        End Get
    End Property

    ''' <summary>
    ''' Read only property returning whether the value must be in the value list
    ''' </summary>
    Public ReadOnly Property MustBeInValueList() As Boolean
        Get
            Return mblnMustBeInValueList
        End Get
    End Property

    ''' <summary>
    ''' Read only property returning the values list for this attribute
    ''' </summary>
    Public ReadOnly Property ValueList() As EntityAttributeValueList
        Get
            Return mobjValueList
        End Get
    End Property
End Class

''' <summary>
''' Class for the values lists of entity attributes.
''' </summary>
Public Class EntityAttributeValueList
    Inherits ZalleviaCollection

    'public new property to wrap base class implementation
    Default Public Shadows Property Item(ByVal Index As Integer) As EntityAttributePossibleValue
        Get
            ' The Object is returned as EntityAttributePossibleValue by implicit conversion,
            ' which needs Option Strict Off. An item of another type throws
            ' InvalidCastException here.
            Dim o As Object = MyBase.Item(Index)
            Return o
        End Get
        Set(ByVal Value As EntityAttributePossibleValue)
            MyBase.Item(Index) = Value
        End Set
    End Property


    ''' <summary>
    ''' Adds item to the internal collection and returns the index of the new element.
    ''' </summary>
    ''' <returns>Int32</returns>
    ''' <remarks>Use compiler option Option Strict for efficiency.</remarks>
    Public Overloads Function Add(ByVal Value As EntityAttributePossibleValue) As Integer
        Return MyBase.Add(Value)
    End Function

    ''' <summary>
    ''' Adds item to the internal collection and returns the index of the new element.
    ''' </summary>
    ''' <returns>Int32</returns>
    ''' <remarks>Use compiler option Option Strict for efficiency.</remarks>
    Public Overloads Function Add(ByVal Value As EntityAttributePossibleValue, ByVal Key As String) As Integer
        Return MyBase.Add(Value, Key)
    End Function

    ''' <summary>
    ''' Adds item to the internal collection and returns the index of the new element.
    ''' </summary>
    ''' <returns>Int32</returns>
    ''' <remarks>Use compiler option Option Strict for efficiency.</remarks>
    Public Overloads Overrides Function Add(ByVal Value As Object) As Integer
        Return Add(CType(Value, EntityAttributePossibleValue))
    End Function

    ''' <summary>
    ''' Adds item to the internal collection and returns the index of the new element.
    ''' </summary>
    ''' <returns>Int32</returns>
    ''' <remarks>Use compiler option Option Strict for efficiency.</remarks>
    Public Overloads Overrides Function Add(ByVal Value As Object, ByVal Key As String) As Integer
        Return Add(CType(Value, EntityAttributePossibleValue), Key)
    End Function

End Class
#End Region

Public Class CurrencyTypeData
    Private mlngID As Integer = -1
    Private mstrName As String = ""
    Private mlngCountryID As Integer = -1
    Private mstrCountry As String = ""
    ''' <summary>
    ''' Kept when the symbol column is null, and used as the prefix of the generated
    ''' FormatString.
    ''' </summary>
    Private mstrCurrencySymbol As String = "ᒍ"
    Private mstrTradingSymbol As String = ""
    Private mintNumDigitsAfterDecimal As Integer = 2
    Private mstrFormatString As String = ""
    Private mstrGLSegment As String = ""
    Private mstrGLDelimiter As String = ""
    Private mblnFunctionalCurrency As Boolean = False
    Private mstrExchangeRateGainGLAcct As String = ""
    Private mstrExchangeRateLossGLAcct As String = ""

    ''' <summary>
    ''' Constructor for the CurrencyTypeData object
    ''' </summary>
    ''' <param name="rowCurrencyType">A data row from the Currency Types view</param>
    Public Sub New(ByVal rowCurrencyType As DataRow)
        If rowCurrencyType Is Nothing Then
            Throw New ArgumentNullException("ᓛᓘᓠᒬᓞᓛᓛᓎᓗᓌᓢᒽᓢᓙᓎ")
        End If
        ' IsNumeric returns False for DBNull, so a null ID keeps the default of -1. CInt
        ' rounds a fractional value, e.g. "3.7" becomes 4, and throws OverflowException
        ' outside the Int32 range.
        If IsNumeric(rowCurrencyType("ᒲᒭ")) Then
            Me.mlngID = CInt(rowCurrencyType("ᒲᒭ"))
        End If
        If rowCurrencyType("ᒷᓊᓖᓎ") IsNot Nothing AndAlso rowCurrencyType("ᒷᓊᓖᓎ") IsNot DBNull.Value Then
            Me.mstrName = Convert.ToString(rowCurrencyType("ᒷᓊᓖᓎ")).Trim()
        End If
        If IsNumeric(rowCurrencyType("ᒬᓘᓞᓗᓝᓛᓢᒲᒭ")) Then
            Me.mlngCountryID = CInt(rowCurrencyType("ᒬᓘᓞᓗᓝᓛᓢᒲᒭ"))
        End If
        If rowCurrencyType("ᒬᓘᓞᓗᓝᓛᓢ") IsNot Nothing AndAlso rowCurrencyType("ᒬᓘᓞᓗᓝᓛᓢ") IsNot DBNull.Value Then
            Me.mstrCountry = Convert.ToString(rowCurrencyType("ᒬᓘᓞᓗᓝᓛᓢ")).Trim()
        End If
        If rowCurrencyType("ᒬᓞᓛᓛᓎᓗᓌᓢᒼᓢᓖᓋᓘᓕ") IsNot Nothing AndAlso rowCurrencyType("ᒬᓞᓛᓛᓎᓗᓌᓢᒼᓢᓖᓋᓘᓕ") IsNot DBNull.Value Then
            Me.mstrCurrencySymbol = Convert.ToString(rowCurrencyType("ᒬᓞᓛᓛᓎᓗᓌᓢᒼᓢᓖᓋᓘᓕ")).Trim()
        End If
        If rowCurrencyType("ᒽᓛᓊᓍᓒᓗᓐᒼᓢᓖᓋᓘᓕ") IsNot Nothing AndAlso rowCurrencyType("ᒽᓛᓊᓍᓒᓗᓐᒼᓢᓖᓋᓘᓕ") IsNot DBNull.Value Then
            Me.mstrTradingSymbol = Convert.ToString(rowCurrencyType("ᒽᓛᓊᓍᓒᓗᓐᒼᓢᓖᓋᓘᓕ")).Trim()
        End If
        ' A null or non-numeric value keeps the default of 2 digits.
        If IsNumeric(rowCurrencyType("ᒷᓞᓖᒭᓒᓐᓒᓝᓜᒪᓏᓝᓎᓛᒭᓎᓌᓒᓖᓊᓕ")) Then
            Me.mintNumDigitsAfterDecimal = CInt(rowCurrencyType("ᒷᓞᓖᒭᓒᓐᓒᓝᓜᒪᓏᓝᓎᓛᒭᓎᓌᓒᓖᓊᓕ"))
        End If
        ' Only this column is checked for presence. A row from a table without it keeps an
        ' empty string, while every other column read directly here must exist or the DataRow
        ' indexer throws.
        If rowCurrencyType.Table.Columns.IndexOf("ᒯᓘᓛᓖᓊᓝᒼᓝᓛᓒᓗᓐ") >= 0 Then
            If rowCurrencyType("ᒯᓘᓛᓖᓊᓝᒼᓝᓛᓒᓗᓐ") IsNot Nothing AndAlso rowCurrencyType("ᒯᓘᓛᓖᓊᓝᒼᓝᓛᓒᓗᓐ") IsNot DBNull.Value Then
                ' Unlike the other text columns this value is not trimmed, so surrounding
                ' spaces reach FormatString as stored.
                Me.mstrFormatString = Convert.ToString(rowCurrencyType("ᒯᓘᓛᓖᓊᓝᒼᓝᓛᓒᓗᓐ"))
            End If
        End If
        If rowCurrencyType("ᒰᓎᓗᓎᓛᓊᓕᒵᓎᓍᓐᓎᓛᒼᓎᓐᓖᓎᓗᓝ") IsNot Nothing AndAlso rowCurrencyType("ᒰᓎᓗᓎᓛᓊᓕᒵᓎᓍᓐᓎᓛᒼᓎᓐᓖᓎᓗᓝ") IsNot DBNull.Value Then
            Me.mstrGLSegment = Convert.ToString(rowCurrencyType("ᒰᓎᓗᓎᓛᓊᓕᒵᓎᓍᓐᓎᓛᒼᓎᓐᓖᓎᓗᓝ")).Trim()
        End If
        If rowCurrencyType("ᒰᓎᓗᓎᓛᓊᓕᒵᓎᓍᓐᓎᓛᒭᓎᓕᓒᓖᓒᓝᓎᓛ") IsNot Nothing AndAlso rowCurrencyType("ᒰᓎᓗᓎᓛᓊᓕᒵᓎᓍᓐᓎᓛᒭᓎᓕᓒᓖᓒᓝᓎᓛ") IsNot DBNull.Value Then
            Me.mstrGLDelimiter = Convert.ToString(rowCurrencyType("ᒰᓎᓗᓎᓛᓊᓕᒵᓎᓍᓐᓎᓛᒭᓎᓕᓒᓖᓒᓝᓎᓛ")).Trim()
        End If
        If rowCurrencyType("ᒯᓞᓗᓌᓝᓒᓘᓗᓊᓕᒬᓞᓛᓛᓎᓗᓌᓢ") IsNot Nothing AndAlso rowCurrencyType("ᒯᓞᓗᓌᓝᓒᓘᓗᓊᓕᒬᓞᓛᓛᓎᓗᓌᓢ") IsNot DBNull.Value Then
            ' CBool accepts a Boolean or a numeric value; a text value that is not a Boolean
            ' or a number throws InvalidCastException.
            Me.mblnFunctionalCurrency = CBool(rowCurrencyType("ᒯᓞᓗᓌᓝᓒᓘᓗᓊᓕᒬᓞᓛᓛᓎᓗᓌᓢ"))
        End If
        If rowCurrencyType("ᒮᓡᓌᓑᓊᓗᓐᓎᒻᓊᓝᓎᒰᓊᓒᓗᒰᒵᒪᓌᓌᓝ") IsNot Nothing AndAlso rowCurrencyType("ᒮᓡᓌᓑᓊᓗᓐᓎᒻᓊᓝᓎᒰᓊᓒᓗᒰᒵᒪᓌᓌᓝ") IsNot DBNull.Value Then
            Me.mstrExchangeRateGainGLAcct = Convert.ToString(rowCurrencyType("ᒮᓡᓌᓑᓊᓗᓐᓎᒻᓊᓝᓎᒰᓊᓒᓗᒰᒵᒪᓌᓌᓝ")).Trim()
        End If
        If rowCurrencyType("ᒮᓡᓌᓑᓊᓗᓐᓎᒻᓊᓝᓎᒵᓘᓜᓜᒰᒵᒪᓌᓌᓝ") IsNot Nothing AndAlso rowCurrencyType("ᒮᓡᓌᓑᓊᓗᓐᓎᒻᓊᓝᓎᒵᓘᓜᓜᒰᒵᒪᓌᓌᓝ") IsNot DBNull.Value Then
            Me.mstrExchangeRateLossGLAcct = Convert.ToString(rowCurrencyType("ᒮᓡᓌᓑᓊᓗᓐᓎᒻᓊᓝᓎᒵᓘᓜᓜᒰᒵᒪᓌᓌᓝ")).Trim()
        End If
    End Sub

    ''' <summary>
    ''' Currency Type ID
    ''' </summary>
    Public ReadOnly Property ID() As Integer
        Get
            Return mlngID
        End Get
    End Property
    ''' <summary>
    ''' Currency Type Name
    ''' </summary>
    Public ReadOnly Property Name() As String
        Get
            Return mstrName
        End Get
    End Property
    ''' <summary>
    ''' Country ID
    ''' </summary>
    Public ReadOnly Property CountryID() As Integer
        Get
            Return mlngCountryID
        End Get
    End Property
    ''' <summary>
    ''' Country Name
    ''' </summary>
    Public ReadOnly Property Country() As String
        Get
            Return mstrCountry
        End Get
    End Property
    ''' <summary>
    ''' Currency Symbol (e.g. "$" or "£")
    ''' </summary>
    Public ReadOnly Property CurrencySymbol() As String
        Get
            Return mstrCurrencySymbol
        End Get
    End Property
    ''' <summary>
    ''' Currency Trading Symbol (e.g. "USD")
    ''' </summary>
    Public ReadOnly Property TradingSymbol() As String
        Get
            Return mstrTradingSymbol
        End Get
    End Property
    ''' <summary>
    ''' Number of digits after the decimal place.  Default = 2
    ''' </summary>
    Public ReadOnly Property NumDigitsAfterDecimal() As Integer
        Get
            Return mintNumDigitsAfterDecimal
        End Get
    End Property
    ''' <summary>
    ''' DataFormattingInfo format string
    ''' </summary>
    Public ReadOnly Property FormatString() As String
        Get
            ' An empty stored value means no format column or a null value, so a pattern is
            ' built from the symbol and digit count. It is rebuilt on every read and never
            ' stored back.
            If Me.mstrFormatString = "" Then
                Dim strTemp As String = Me.mstrCurrencySymbol & "ᒌᒕᒌᒌᒌᒕᒌᒌᒙ"
                ' Zero or negative digit counts add no decimal part at all; StrDup is only
                ' reached with a positive count.
                If mintNumDigitsAfterDecimal > 0 Then
                    strTemp &= "ᒗ" & StrDup(mintNumDigitsAfterDecimal, "ᒙ")
                End If
                ' The decimal part is appended before this line, so both copies of the pattern
                ' carry it. For example, with NumDigitsAfterDecimal = 2 the repeated character
                ' appears twice in each copy, four times in all.
                strTemp &= "ᒤᒑ" & strTemp & "ᒒ"
                Return strTemp
            Else
                Return Me.mstrFormatString
            End If
        End Get
    End Property
    ''' <summary>
    ''' Currency Type GL Segment
    ''' </summary>
    Public ReadOnly Property GeneralLedgerSegment() As String
        Get
            Return mstrGLSegment
        End Get
    End Property
    ''' <summary>
    ''' Currency Type GL Delimiter
    ''' </summary>
    Public ReadOnly Property GeneralLedgerDelimiter() As String
        Get
            Return mstrGLDelimiter
        End Get
    End Property

    Public ReadOnly Property FunctionalCurrency() As Boolean
        Get
            Return mblnFunctionalCurrency
        End Get
    End Property

    Public ReadOnly Property ExchangeRateGainGLAcct() As String
        Get
            Return mstrExchangeRateGainGLAcct
        End Get
    End Property
    Public ReadOnly Property ExchangeRateLossGLAcct() As String
        Get
            Return mstrExchangeRateLossGLAcct
        End Get
    End Property
End Class
