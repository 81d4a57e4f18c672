Option Explicit On
Option Strict On

Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.BusinessLogic

Imports System
Imports System.Text
''' <summary>
''' Summary of ZalleviaSubTypes.
''' </summary>
Partial Public Class ZalleviaSubType
    Inherits ZalleviaSubTypeBase

    ''' <summary>
    ''' This is the parameter name of the child field called $PARENTSEQUENCE, used in
    ''' single-delete calls. It stays empty if no field has that name.
    ''' </summary>
    Private m_ParentSequenceLinkFieldName As String = ""
    Private m_SPGetAll As String = ""
    Private m_SPDeleteAll As String = ""
    Private m_spDeleteSingle As String = ""
    Private m_App As ZalleviaApplication
    Private m_UserCredentials As UserCredentials
    Private m_SQLGetAll As String = ""
    Private m_DataAction As DataServices.DataAction
    ''' <summary>
    ''' Holds the child rows fetched for the parent. When the collection is filled lazily,
    ''' InnerList has one Nothing placeholder per row, so list index N always refers to table
    ''' row N until Item turns that placeholder into an entity.
    ''' </summary>
    Private m_SubTypeTable As System.Data.DataTable

    Private m_LastError As String = ""
    ''' <summary>
    ''' Set by moves, adds, removes and Clear. m_Dirty is set only by Clear, when database rows
    ''' need a delete-all.
    ''' </summary>
    Private m_TableOnlyChanged As Boolean = False
    Private m_Dirty As Boolean = False
    Private m_RecordChangeString As String = ""
    ''' <summary>
    ''' Nothing means no deletions are queued. Only children with a positive RecordID are added.
    ''' </summary>
    Private m_deletedSubTypeRecordInfoList As System.Collections.Generic.List(Of EntityGroup)
    ''' <summary>
    ''' Nothing means there is no batch SQL, and BatchSQL then returns "".
    ''' </summary>
    Private m_SQLStringBuilder As StringBuilder
    Private m_clsRuntimeSubTypeDataClassPlugIn As EntityPlugIn
    Private m_clsRuntimeSubTypeViewerPlugin As EntityPlugIn

    ''' <summary>
    ''' Initializes a new instance of the <see cref="ZalleviaSubType"/> class.
    ''' </summary>
    ''' <param name="GE">The GE.</param>
    ''' <param name="SubTypeName">Name of the sub type.</param>
    Public Sub New(ByVal GE As MitaNexBase, ByVal SubTypeName As String)
        MyBase.New(GE, SubTypeName)
        m_DataAction = New DataServices.DataAction(GE.UserCredentials)
        m_App = New ZalleviaApplication(GE.UserCredentials)
        m_UserCredentials = GE.UserCredentials
        m_spDeleteSingle = m_App.Entity(SubTypeName).spDeleteSingle
        m_deletedSubTypeRecordInfoList = Nothing

        ' The field name is matched without regard to case, and the first match wins.
        For Each gf As EntityFieldMetaData In m_App.Entity(SubTypeName).EntityMetaData.Fields
            If String.Compare(CStr("$PARENTSEQUENCE"), gf.Name, True) = 0 Then
                Me.m_ParentSequenceLinkFieldName = gf.ParamName
                Exit For
            End If
        Next
    End Sub

    Public Function IsTime(ByVal argInputString As String) As Boolean
        Try
            ' Numeric strings are never treated as times.
            If IsNumeric(argInputString) Then
                Return False
            End If

            ' Adding this condition to handle time strings with "PM" (can be in upper case) at the end

            If IsDate("2010-01-01 " & argInputString) = True Then
                Return True
            End If

            Return IsDate(argInputString)
        Catch eX As Exception
            ExceptionManager.Publish(eX)
            Return False
        End Try
    End Function
    Private Function ValidateDate(ByVal DateString As String) As Boolean

        ' Accepts strings that parse as a date and have no "/" after the first character. For
        ' example, "14:30" passes and "1/2/2020" fails.
        If IsDate(DateString) Then
            'Note that if we deal with a time only string Date property will be set
            'to today's date. We don't really want that kind of behavior, but a 
            'default value of DateTime.Today would have to be altered relative to the system
            'date, so we'll play it safe and just validate against that formatting.
            If DateString.IndexOf("/") > 0 Then
                Return False
            Else
                Return True
            End If
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Initializes a new instance of the <see cref="ZalleviaSubType"/> class.
    ''' </summary>
    ''' <param name="GE">The GE.</param>
    ''' <param name="SubTypeName">Name of the sub type.</param>
    ''' <param name="data">The data.</param>
    Public Sub New(ByVal GE As MitaNexBase, ByVal SubTypeName As String, ByVal data As DataTable)
        ' With a table supplied here, CheckSQLGetAll never fetches, because it only runs when
        ' the table is Nothing.
        Me.New(GE, SubTypeName)
        m_SubTypeTable = data
    End Sub

    ''' <summary>
    ''' Gets or sets the SP delete all.
    ''' </summary>
    ''' <value>The SP delete all.</value>
    Public Overrides Property SPDeleteAll() As String
        Get
            ' An empty value falls back to the base property, so setting "" restores it.
            If m_SPDeleteAll = CStr("") Then
                Return MyBase.SPDeleteAll
            Else
                Return m_SPDeleteAll
            End If
        End Get
        Set(ByVal value As String)
            m_SPDeleteAll = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the SP get all.
    ''' </summary>
    ''' <value>The SP get all.</value>
    Public Overrides Property SPGetAll() As String
        Get
            If m_SPGetAll = CStr("") Then
                Return MyBase.SPGetAll
            Else
                Return m_SPGetAll
            End If
        End Get
        Set(ByVal value As String)
            m_SPGetAll = value
        End Set
    End Property

    ''' <summary>
    ''' Object name for SubType data component, if it is a plug-in
    ''' </summary>
    ''' <value>The name of the SubTypeDataObject</value>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property SubTypeDataObject() As String
        Get
            Return GetRuntimeSubTypeDataClassPlugIn(EntityPlugInType.SubTypeData).ObjectName
        End Get
    End Property

    ''' <summary>
    ''' Assembly name for SubType data component, if it is a plug-in
    ''' </summary>
    ''' <value>The name of the SubTypeDataAssembly</value>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property SubTypeDataAssembly() As String
        Get
            Return GetRuntimeSubTypeDataClassPlugIn(EntityPlugInType.SubTypeData).AssemblyName
        End Get
    End Property

    ''' <summary>
    ''' Class name for SubType data component, if it is a plug-in
    ''' </summary>
    ''' <value>The name of the SubTypeDataClass</value>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property SubTypeDataClass() As String
        Get
            Return GetRuntimeSubTypeDataClassPlugIn(EntityPlugInType.SubTypeData).ClassName
        End Get
    End Property

    ''' <summary>
    ''' Object name for the SubType viewer component, if it is a plug-in
    ''' </summary>
    ''' <value>The name of the SubTypeViewerObject</value>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property SubTypeViewerObject() As String
        Get
            Return GetRuntimeSubTypeDataClassPlugIn(EntityPlugInType.SubTypeViewer).ObjectName
        End Get
    End Property

    ''' <summary>
    ''' Assembly name for the SubType viewer component, if it is a plug-in
    ''' </summary>
    ''' <value>The name of the SubTypeViewerAssembly</value>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property SubTypeViewerAssembly() As String
        Get
            Return GetRuntimeSubTypeDataClassPlugIn(EntityPlugInType.SubTypeViewer).AssemblyName
        End Get
    End Property

    ''' <summary>
    ''' Class name for the SubType viewer component, if it is a plug-in
    ''' </summary>
    ''' <value>The name of the SubTypeViewerClass</value>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property SubTypeViewerClass() As String
        Get
            Return GetRuntimeSubTypeDataClassPlugIn(EntityPlugInType.SubTypeViewer).ClassName
        End Get
    End Property

    ''' <summary>
    ''' Gets the run time sub type data or viewer plug in.
    ''' </summary>
    ''' <returns></returns>
    Private Function GetRuntimeSubTypeDataClassPlugIn(ByVal plugInType As EntityPlugInType) As EntityPlugIn
        Select Case plugInType
            Case EntityPlugInType.SubTypeData
                ' The plug-in is looked up only while the cached one has PlugInType None.
                If m_clsRuntimeSubTypeDataClassPlugIn.PlugInType = EntityPlugInType.None Then
                    m_clsRuntimeSubTypeDataClassPlugIn = m_App.GetEntityPlugIn(Me.Name, EntityPlugInType.SubTypeData, True)
                End If
                Return m_clsRuntimeSubTypeDataClassPlugIn
            Case EntityPlugInType.SubTypeViewer
                If m_clsRuntimeSubTypeViewerPlugin.PlugInType = EntityPlugInType.None Then
                    m_clsRuntimeSubTypeViewerPlugin = m_App.GetEntityPlugIn(Me.Name, EntityPlugInType.SubTypeViewer, True)
                End If
                Return m_clsRuntimeSubTypeViewerPlugin
        End Select
    End Function


    ''' <summary>
    ''' Builds the SQLGetAll the first time is is needed.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CheckSQLGetAll()
        ' Fetches the children lazily, and only when all of these hold: a get-all call has
        ' been built, no delete-all is pending (or there is no delete-all procedure), and
        ' neither the table nor the list is loaded yet. An empty m_SQLGetAll, such as the one
        ' ApplyParentLinks returns for a parent without an ID, turns the fetch off.
        If Len(m_SQLGetAll) <> 0 Then
            If m_Dirty = False OrElse Me.SPDeleteAll.Length = 0 Then
                If m_SubTypeTable Is Nothing AndAlso InnerList.Count = 0 Then
                    ' first try to get from DSL
                    m_SubTypeTable = m_DataAction.GetDataTable(m_SQLGetAll, IZalleviaDataAction.DSLCacheSetting.BypassCache)
                    ' now get all placeholders
                    Dim iRec As Integer
                    ' Adds one Nothing per row instead of building entities, so Count matches
                    ' the database rows without loading each child. For example, three rows
                    ' give three placeholders.
                    For iRec = 1 To m_SubTypeTable.Rows.Count
                        InnerList.Add(Nothing)
                    Next
                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' Loads every placeholder from its table row, so that items can be shifted or read
    ''' without losing the link between a placeholder and its row.
    ''' </summary>
    Private Sub LoadPlaceholders()
        Dim i As Integer
        Dim loaded As MitaNexBase
        For i = 0 To InnerList.Count - 1
            If InnerList(i) Is Nothing Then
                loaded = Me.Item(i)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets all entities in the collection to be not dirty.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub ClearDirtyFlags()
        Dim entity As MitaNexBase

        ' Placeholders are skipped, since they were never changed.
        If Not m_SubTypeTable Is Nothing OrElse Me.InnerList.Count > 0 Then
            For Each entity In Me.InnerList
                If Not entity Is Nothing Then
                    entity.ClearDirtyFlags()
                End If
            Next
        End If

        m_deletedSubTypeRecordInfoList = Nothing
        m_TableOnlyChanged = False
        m_RecordChangeString = ""
        m_Dirty = False

    End Sub

    ''' <summary>
    ''' Tries a numeric comparison first, then a date comparison. Otherwise it returns 0, so two
    ''' values that are neither numbers nor dates count as equal. For example, "10" against "9"
    ''' gives 1 here, while a text comparison would put "10" first.
    ''' </summary>
    Private Function smartCompare(ByVal str1 As String, ByVal str2 As String) As Integer
        Dim firstDummyValue As Boolean = False
        Dim secondDummyValue As Boolean = False
        ' A missing value acts as 0 in the numeric comparison and as 1900-01-01 in the date
        ' comparison.
        If Equality.Equals(str1, Nothing) Then
            str1 = "0"
            firstDummyValue = True
        End If
        If Equality.Equals(str2, Nothing) Then
            str2 = "0"
            secondDummyValue = True
        End If
        Dim val1 As Decimal
        Dim val2 As Decimal
        If Decimal.TryParse(str1, val1) AndAlso Decimal.TryParse(str2, val2) Then
            Return val1.CompareTo(val2)
        End If
        If firstDummyValue Then
            str1 = DateSerial(1900, 1, 1).ToString()
        End If
        If secondDummyValue Then
            str2 = DateSerial(1900, 1, 1).ToString()
        End If
        Dim val3 As Date
        Dim val4 As Date
        If Date.TryParse(str1, val3) AndAlso Date.TryParse(str2, val4) Then
            Return val3.CompareTo(val4)
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Searches all elements based on specified field and values.  Returns true if 
    ''' a match was found and returns in the Position parameter the zero-based index of the first element whose
    ''' Field value matches the specified Value.
    ''' </summary>
    ''' <param name="Field">Field to search</param>
    ''' <param name="Value">String to search for</param>
    ''' <param name="Compare">One of the following ZalleviaCompare enumeration values: aoEquals, aoStartsWith, aoEndsWith, aoWithin, aoGreaterThan, aoGreaterThanOrEqualTo, aoLessThan, aoLessThanOrEqualTo, aoNotEquals, aoIsNull, aoIsNotNull.</param>        
    ''' <param name="Position">Position at which a match was found</param>
    ''' <param name="CaseInsensitive">Whether or not to perform a case insensitive search</param>
    ''' <param name="StartPosition">Starting index for the search, default value is zero</param>
    ''' <returns>Returns true if found, false otherwise</returns>
    ''' <remarks></remarks>
    Public Overrides Function FindPosition(ByVal Field As String, ByVal Value As String, ByVal Compare As ZalleviaCompare, _
        ByRef Position As Integer, Optional ByVal CaseInsensitive As Boolean = False, Optional ByVal StartPosition As Integer = 0) As Boolean
        Dim FoundOne As Boolean
        Dim OldPerc As Integer = 0
        Dim Cancel As Boolean = False
        Dim ItemCount As Integer = Me.Count - StartPosition
        Dim strfound As String
        Dim CurPerc As Integer
        Dim CompareValue As String
        Dim nullValue As Object
        Dim notNullValue As Object

        ' Only the text comparisons depend on case. The ordered comparisons parse numbers and
        ' dates.
        If CaseInsensitive Then
            CompareValue = UCase(Value)
        Else
            CompareValue = Value
        End If
        ' Position is the loop variable passed by reference, so on a match it already holds
        ' the found index. A cancelled or unmatched search sets it to -1.
        For Position = StartPosition To Me.Count - 1
            strfound = Convert.ToString(Me.GetValue(Position, Field))
            FoundOne = False
            If CaseInsensitive Then
                strfound = UCase(strfound)
            End If
            Select Case Compare
                Case ZalleviaCompare.aoStartsWith
                    FoundOne = String.Compare(Left(strfound, Len(CompareValue)), CompareValue) = 0
                Case ZalleviaCompare.aoWithin
                    ' InStr returns 0 only when the text is absent. An empty Value matches
                    ' every row for StartsWith, Within and EndsWith.
                    FoundOne = (InStr(strfound, CompareValue, CompareMethod.Binary) <> 0)
                Case ZalleviaCompare.aoEndsWith
                    FoundOne = String.Compare(Right(strfound, Len(CompareValue)), CompareValue) = 0
                Case ZalleviaCompare.aoEquals
                    FoundOne = String.Compare(strfound, CompareValue) = 0
                Case ZalleviaCompare.aoGreaterThan
                    FoundOne = smartCompare(strfound, CompareValue) > 0
                Case ZalleviaCompare.aoGreaterThanOrEqualTo
                    FoundOne = smartCompare(strfound, CompareValue) >= 0
                Case ZalleviaCompare.aoLessThan
                    FoundOne = smartCompare(strfound, CompareValue) < 0
                Case ZalleviaCompare.aoLessThanOrEqualTo
                    FoundOne = smartCompare(strfound, CompareValue) <= 0
                Case ZalleviaCompare.aoNotEquals
                    FoundOne = (smartCompare(strfound, CompareValue) <> 0)
                    ' Values that are not both numbers or both dates are compared as text.
                    If Not FoundOne AndAlso Not (IsNumeric(strfound) AndAlso IsNumeric(CompareValue)) AndAlso Not (IsDate(strfound) AndAlso IsDate(CompareValue)) Then
                        FoundOne = String.Compare(strfound, CompareValue) <> 0
                    End If
                ' A value counts as null when it is Nothing or converts to False, so 0 or
                ' False also matches.
                Case ZalleviaCompare.aoIsNull
                    nullValue = Me.GetValue(Position, Field)
                    If nullValue Is Nothing Then
                        FoundOne = True
                    ElseIf Not CBool(nullValue) Then
                        FoundOne = True
                    Else
                        FoundOne = False
                    End If
                Case ZalleviaCompare.aoIsNotNull
                    notNullValue = Me.GetValue(Position, Field)
                    If notNullValue Is Nothing Then
                        FoundOne = False
                    ElseIf CBool(notNullValue) Then
                        FoundOne = True
                    Else
                        FoundOne = False
                    End If
            End Select
            If FoundOne = True Then
                Return True
            End If
            ' The +1 in the divisor keeps the percentage below 100. For example, with Count 4
            ' from position 0 the values are 20, 40, 60 and 80.
            CurPerc = CInt((100.0# * (((Position - StartPosition) + 1) / ((Me.Count - StartPosition) + 1))))
            If CurPerc > 100 Then CurPerc = 100
            ' The event fires only when the percentage changes. A handler that sets Cancel
            ' ends the search with Position -1.
            If CurPerc <> OldPerc Then
                OnFindPositionPercentChanged(CurPerc, Cancel)
                If Cancel Then
                    Exit For
                End If
                OldPerc = CurPerc
            End If
        Next
        Position = -1
        Return False
    End Function
    Public Overrides Function ShowFindGUI(ByRef Field As String, ByRef Position As Integer, _
       Optional ByRef Value As String = "", Optional ByRef Compare As ZalleviaCompare = ZalleviaCompare.aoEquals, _
        Optional ByRef CaseInsensitive As Boolean = False, Optional ByVal StartPosition As Integer = 0) As Boolean
        Dim cFrm As SearchDialog
        Try
            If Me.Count = 0 Then
                ' no records in the collection, inform the user and get out
                ZalleviaMessageBox.CultureMsgBox(StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒪᓙᓝᓒᓏᓢᒼᓞᓋᒽᓢᓙᓎᒗᒼᓑᓘᓠᒯᓒᓗᓍᒰᒾᒲᒗᒻᓎᓌᓘᓛᓍᓜᒼᓎᓊᓛᓌᓑ"), StringDecoder.Decode("ᒽᓑᓎᓛᓎᒉᓊᓛᓎᒉᓗᓘᒉᓛᓎᓌᓘᓛᓍᓜᒉᓝᓘᒉᓜᓎᓊᓛᓌᓑᒗ"),
                    m_UserCredentials, MsgBoxStyle.Information, StringDecoder.Decode("ᒯᓒᓗᓍᒉᓤᒙᓦᒉᒻᓎᓌᓘᓛᓍ"), StringDecoder.Decode("ᒪᓙᓝᓒᓏᓢᒰᓎᓗᓎᓛᓒᓌᒮᓗᓝᓒᓝᓢᒗᒯᓒᓗᓍᒼᓞᓋᒽᓢᓙᓎᒻᓎᓌᓘᓛᓍᒯᓘᓛᓖᒗᒽᓎᓡᓝ"), Nothing)
                Return False
            Else
                cFrm = New SearchDialog(Me, Field, Value, Compare, CaseInsensitive, StartPosition)
                If cFrm.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                    Position = cFrm.LastFoundPosition()
                    Value = cFrm.GetValueText()
                    Field = cFrm.GetFieldValue()

                    Compare = cFrm.GetCompareOperator()
                    CaseInsensitive = cFrm.GetCaseInsensitive()
                    Return True
                Else
                    Return False
                End If
            End If
        Catch eX As Exception
            ExceptionManager.Publish(eX)
        Finally
            If cFrm IsNot Nothing Then
                cFrm.Dispose()
            End If
        End Try
    End Function

    Public Overrides ReadOnly Property LastError() As String
        Get
            Return m_LastError
        End Get

    End Property

    ''' <summary>
    ''' Checks in order: table-only changes, queued deletions, then each loaded child.
    ''' Placeholders that were never loaded count as unchanged.
    ''' </summary>
    Public Overrides ReadOnly Property IsDirty() As Boolean
        Get
            If m_TableOnlyChanged Then
                Return True
            End If
            If Not m_deletedSubTypeRecordInfoList Is Nothing AndAlso
                m_deletedSubTypeRecordInfoList.Count > 0 Then
                Return True
            End If

            If SubTypeLinks Is Nothing Then
            End If

            If m_SubTypeTable Is Nothing AndAlso InnerList.Count = 0 Then
                ' neither the table nor the InnerArray is loaded, so nothing can have changed
                Return False
            Else
                ' we have the internal table, which may or may not have changed,
                ' or we have it in the InnerArray, or both.
                ' try from the InnerList first
                Dim subType As MitaNexBase

                For Each subType In InnerList
                    If Not subType Is Nothing AndAlso subType.IsDirty Then Return True
                Next
            End If
            ' Note that if this sub-type has only deleted rows, we still return False
            ' as the Save() logic is designed to handle that.

            Return False
        End Get
    End Property

    ''' <summary>
    ''' Rebuilds the collection from the database. Without a get-all procedure it returns False
    ''' and sets LastError.
    ''' </summary>
    Public Overrides Function Load() As Boolean
        Dim r As System.Data.DataRow
        Dim cTmpGE As MitaNexBase
        Load = True

        If Len(Me.SPGetAll) <> 0 Then
            m_SQLStringBuilder = Nothing
            MyBase.Clear()
            ' Without read permission the collection stays empty and Load still returns True.
            If m_App.Entity(Me.Name).GetPermissions().Read <> EntityPermissionType.Read Then
                ' We do not have read permissions for this entity.
                ' Instead of throwing an error, do NOT load the entity.
                ' This way, entities with Read records will only be loaded.
                If Not m_SubTypeTable Is Nothing Then
                    m_SubTypeTable.Dispose()
                    m_SubTypeTable = Nothing
                End If

            Else
                m_SQLGetAll = ApplyParentLinks(Me.BaseDatabase & CStr(".") & Me.SPGetAll)

                If Me.SubTypeLevel > 0 Then

                    If Not m_SubTypeTable Is Nothing Then
                        m_SubTypeTable.Dispose()
                        m_SubTypeTable = Nothing
                    End If


                    ' The table is dropped first so CheckSQLGetAll fetches again. MyBase.Clear
                    ' then removes the placeholders it adds, so the loop can append full
                    ' entities in row order.
                    CheckSQLGetAll()
                    MyBase.Clear()
                    If Not m_SubTypeTable Is Nothing Then
                        For Each r In m_SubTypeTable.Rows
                            If r.Table.Columns.IndexOf(Me.SequenceField) = -1 Then
                            End If

                            ' On the first failure the error is published and loading stops.
                            ' Rows already appended stay, and Load returns False.
                            Try
                                cTmpGE = CreateSubTypeGE(True)
                                Me.Append(cTmpGE)
                                cTmpGE.Load(r)
                            Catch ex As Exception
                                ExceptionManager.Publish(ex)
                                Load = False
                                Exit For
                            End Try
                        Next
                    End If
                Else
                    ' At sub-type level 0 no rows are loaded here.
                    If Not m_SubTypeTable Is Nothing Then
                        m_SubTypeTable.Dispose()
                        m_SubTypeTable = Nothing
                    End If
                End If
            End If
            ' Queued deletions and table changes are forgotten after a reload. m_Dirty is not
            ' reset here.
            m_deletedSubTypeRecordInfoList = Nothing
            m_TableOnlyChanged = False
        Else
            ' this entity doesn't have a loading SP available
            m_LastError = String.Format(CultureUtility.GetCultureLocal("LoadFailedSPLoadingNotAvailableMessage", "Load failed, SP loading for this entity is not available for Entity {0}", m_UserCredentials), Me.Name)
            Load = False
        End If
    End Function
    ''' <summary>
    ''' Builds "database.procedure parameter=value" from the first link whose parent value is
    ''' $PARENTSEQUENCE. For example, Data, spGet, ParentID and RecordID 42 give "Data.spGet
    ''' ParentID=42".
    ''' </summary>
    Private Function ApplyParentLinks(ByVal spCall As String) As String
        Dim parentVal As String
        Dim parentHasNoValues As Boolean = False

        Dim params As String = ""
        Dim links As SubTypeLink() = Me.SubTypeLinks
        Dim count As Integer
        For count = 0 To UBound(links)
            If String.Compare(links(count).ParentLinkedValue, CStr("$PARENTSEQUENCE"), True) = 0 Then
                parentVal = ParentGE.RecordID.ToString
                params = params & links(count).SubTypeFieldParamName & CStr("=") & parentVal
                If Len(parentVal) = 0 Then
                    parentHasNoValues = True
                End If
                Exit For
            End If
        Next

        ' An empty parent ID returns "", which keeps CheckSQLGetAll from fetching anything.
        ' With no matching link, the call is returned with no parameters.
        If parentHasNoValues Then
            Return CStr("")
        Else
            Return spCall & CStr(" ") & params
        End If
    End Function
    Public Overrides Sub MoveObject(ByVal CurPos As Integer, ByVal NewPos As Integer)
        MoveObject(CurPos, NewPos, ZalleviaMoveObjectOptions.aoReference)
    End Sub
    Public Overrides Sub MoveObject(ByVal CurPos As Integer, ByVal NewPos As Integer, ByVal MoveOption As ZalleviaMoveObjectOptions)
        Dim tempVal As MitaNexBase

        Dim count As Integer = Me.Count
        If CurPos > count - 1 OrElse CurPos < 0 Then
            Throw New System.ArgumentOutOfRangeException("CurPos", CurPos, GEConstants.IndexOutOfRangeMessage)
        End If
        If NewPos > count - 1 OrElse NewPos < 0 Then
            Throw New System.ArgumentOutOfRangeException("NewPos", NewPos, GEConstants.IndexOutOfRangeMessage)
        End If
        LoadPlaceholders()
        ' The reference option removes and then inserts, so NewPos counts after the removal.
        ' For example, moving 0 to 2 turns A,B,C,D into B,C,A,D.
        If MoveOption = ZalleviaMoveObjectOptions.aoReference Then
            tempVal = CType(InnerList(CurPos), MitaNexBase)
            MyBase.RemoveAt(CurPos)
            InnerList.Insert(NewPos, tempVal)
        ElseIf MoveOption = ZalleviaMoveObjectOptions.aoDelete Then
            MyBase.RemoveAt(CurPos)
        ElseIf MoveOption = ZalleviaMoveObjectOptions.aoSwap Then
            tempVal = MyBase.Item(NewPos)
            InnerList(NewPos) = MyBase.Item(CurPos)
            InnerList(CurPos) = tempVal
        End If
        ' Every move adds a "Name%ReloadRecords" line to the change string, with lines joined
        ' by newlines, and RecordChangeXML adds these lines after its XML.
        Me.m_TableOnlyChanged = True
        If Len(Me.m_RecordChangeString) <> 0 Then
            Me.m_RecordChangeString = Me.m_RecordChangeString & Environment.NewLine
        End If
        Me.m_RecordChangeString = Me.m_RecordChangeString & Me.Name & CStr("%ReloadRecords")
    End Sub
    Public Overrides Sub NewRecord()
        MyBase.Clear()  ' New record will clear the collection
        m_SQLGetAll = "" ' This call removes the parent linking so when Clear is called to clear all children in the collection 
        ' the spLoadSingle won't be called with nothing in the PK fields.
        ' This prevents new parent records from cloning all the details.
        m_SQLStringBuilder = Nothing
        ' Queued change lines, deletions and flags are reset so that a new parent does not
        ' carry the old one's changes.
        m_RecordChangeString = ""
        If Not m_SubTypeTable Is Nothing Then
            m_SubTypeTable.Dispose()
            m_SubTypeTable = Nothing
        End If
        m_deletedSubTypeRecordInfoList = Nothing
        m_TableOnlyChanged = False
        m_Dirty = False
    End Sub

    ''' <summary>
    ''' Gets the full XML string representing changes and inserts to the SubType child collection.
    ''' </summary>
    ''' <value>The record change XML.</value>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property RecordChangeString() As String
        Get
            Return RecordChangeXML
        End Get
    End Property
    ''' <summary>
    ''' Gets the full Xml string representing changes and inserts to the SubType child collection.
    ''' </summary>
    ''' <value>The record change XML.</value>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property RecordChangeXML() As String
        Get
            Dim cTmpGE As MitaNexBase

            Dim subChange As String = CStr("")
            Dim tempRecordChangeString As String = CStr("")
            tempRecordChangeString = CStr("<") & Name & CStr(">")
            Dim nEntityID As Long

            ' The entity ID is written only while a delete-all is pending.
            If m_Dirty Then
                nEntityID = m_App.GetEntityID(Name)
                tempRecordChangeString = tempRecordChangeString & "<Entity>" & nEntityID.ToString() & "</Entity>"
            End If
            For Each cTmpGE In InnerList
                If Not cTmpGE Is Nothing AndAlso cTmpGE.IsDirty Then
                    subChange = cTmpGE.RecordChangeXML
                    If subChange.Length > 0 Then
                        ' New children, with RecordID 0 or less, add their XML as it is.
                        ' Existing children are wrapped in an element named by their RecordID.
                        If cTmpGE.RecordID <= 0 Then
                            tempRecordChangeString = tempRecordChangeString & subChange
                        Else
                            ' The RecordChangeString already may have the primary key(s)
                            tempRecordChangeString = tempRecordChangeString & "<" & cTmpGE.RecordID.ToString & ">" & cTmpGE.RecordName & CStr(">") & subChange & StringDecoder.Decode("ᒥᒘᓜᓌᓒᒧ")
                        End If
                    End If

                End If
            Next

            If Not m_deletedSubTypeRecordInfoList Is Nothing Then

                ' get any deleted items and set at the node
                Dim keyText As String

                For Each del As EntityGroup In m_deletedSubTypeRecordInfoList
                    ' Each removed child is written under its ID with its key text, with < and
                    ' > escaped so the key cannot close the element.
                    keyText = del.KeyString

                    ' escape any > or < in the key text
                    keyText = keyText.Replace(">", "&gt;")
                    keyText = keyText.Replace("<", "&lt;")

                    tempRecordChangeString = tempRecordChangeString & "<" & del.ID.ToString() & ">" & keyText & StringDecoder.Decode("ᒥᒘᒷᓊᓖᓎᒧᒥᒘᓜᓌᓒᒧ")
                Next

            End If

            ' close off our string
            tempRecordChangeString &= StringDecoder.Decode("ᒥᒘᓌᓒᒧ")

            ' Lines queued by MoveObject follow the XML after a newline.
            If Me.m_RecordChangeString.Length > 0 Then
                If tempRecordChangeString.Length = 0 Then
                    Return Me.m_RecordChangeString
                Else
                    Return tempRecordChangeString & Environment.NewLine & Me.m_RecordChangeString
                End If
            Else
                Return tempRecordChangeString
            End If

        End Get
    End Property
    Public Overrides ReadOnly Property BatchSQL() As String
        Get
            If m_SQLStringBuilder Is Nothing Then
                Return ""
            Else
                Return m_SQLStringBuilder.ToString
            End If
        End Get
    End Property
    ''' <summary>
    ''' This returns early when nothing was loaded, no get-all call exists and no delete-all is
    ''' pending. In that case any batch SQL left from an earlier save is dropped and the result
    ''' is True.
    ''' </summary>
    Public Overrides Function Save(ByRef ErrorString As String, ByVal TransactionID As String) As Boolean
        ' Exit if there is nothing to process, to allow a sub-classed subtype to populate
        ' the table itself and bypass the load all 

        If InnerList.Count = 0 AndAlso Len(m_SQLGetAll) = 0 AndAlso m_Dirty = False Then

            If Not m_SQLStringBuilder Is Nothing AndAlso m_SQLStringBuilder.Length > 0 Then
                m_SQLStringBuilder = Nothing
            End If

            Return True
        End If
        ' For a parent that is not saved yet, the get-all call is built now so the checks
        ' below see a non-empty call.
        If Val(ParentGE.GetValue("RecordID")) = 0 AndAlso Len(Me.m_SQLGetAll) = 0 Then
            m_SQLGetAll = ApplyParentLinks(Me.BaseDatabase & CStr(".") & Me.SPGetAll)
        End If
        ' check for Dirtiness here for the sub type RecordList or SQLLIST
        Dim IsDirty As Boolean = Me.IsDirty
        If IsDirty = True Then
            ' initialize whatever SQL builder we use
            m_SQLStringBuilder = Nothing
            ' The batch is rebuilt on every save, in this order: delete-all, single deletes
            ' with their cascades, updates, inserts. Any exception is published and the save
            ' returns False.
            Try
                ' initialize the batch SQL builder
                BuildBatchSQL()
                Return SubTypeSave(ErrorString, TransactionID)
            Catch ex As Exception
                ExceptionManager.Publish(ex)
                Return False
            End Try
        Else
            ' no change in Dirty, release the batch SQL
            m_SQLStringBuilder = Nothing
            Return True

        End If

    End Function

    ''' <summary>
    ''' Adds SQL only when the parent RecordID evaluates to 0 through Val. A non-numeric value
    ''' also evaluates to 0.
    ''' </summary>
    Private Sub BuildBatchSQL()
        ' dont do anything here - BaseDataBase and SubTypeTable are
        ' not valid for adding SQL with parent setting values
        If Val(ParentGE.GetValue("RecordID")) <> 0 Then
            Exit Sub
        End If

        ' initialize whatever SQL builder we use
        If spUpdate.Length = 0 OrElse (m_Dirty AndAlso Me.SPDeleteAll.Length = 0) Then
            PrepareSubTypeTable()
        End If

        ' This will add the spDelete Child table delete rows

        ' Note that moving an existing set of collection rows to a new parent will not work with this generic code;
        ' in those cases a third table that holds the old and new parent ids and the links is required.

        If (m_Dirty OrElse Len(spUpdate) = 0) AndAlso Len(Me.SPDeleteAll) <> 0 Then
            Dim tempSQL As String = DeleteSQLStatement()
            If Len(tempSQL) <> 0 Then
                ' after replacing existing children, any new children
                ' will rely on the auto increment to set the key field correctly,
                ' OR the parent auto increment field will be set on the way through SQLGen
                m_SQLStringBuilder = New StringBuilder()
                Me.m_SQLStringBuilder.Append("exec" & CStr(" ") & tempSQL & Environment.NewLine)
            End If
        End If


    End Sub
    ''' <summary>
    ''' Placeholders are skipped. They get no link values and no sequence number, and they are
    ''' not saved.
    ''' </summary>
    Private Function SubTypeSave(ByRef ErrorString As String, ByVal TransactionID As String) As Boolean
        Dim bSuccess As Boolean

        Dim iSequenceID As Integer = 1
        Dim sThisStateString As System.Text.StringBuilder
        Dim sNewStateString As System.Text.StringBuilder

        Dim links As SubTypeLink() = Me.SubTypeLinks


        bSuccess = True
        ' do deletes
        If Not m_deletedSubTypeRecordInfoList Is Nothing Then
            ' Each removed child gets one single-delete call keyed by its database RecordID.
            ' Then every owned linked record is handled, all before any update or insert.
            For Each del As EntityGroup In m_deletedSubTypeRecordInfoList
                If m_SQLStringBuilder Is Nothing Then
                    m_SQLStringBuilder = New System.Text.StringBuilder()
                End If
                ' When we delete a record we use its key from the DB
                ' this will guarantee the delete of the right record
                m_SQLStringBuilder.Append("exec" & CStr(" ") & Me.BaseDatabase & CStr(".") & Me.m_spDeleteSingle & CStr(" ") & Me.m_ParentSequenceLinkFieldName & CStr("=") & del.ID.ToString() & Environment.NewLine)
                ' cascade the delete into the owned related records
                For Each cascade As EntityRecord In del.CascadeDeletes
                    ' A cascade calls the linked entity's spUpdate on that record's ID, not a
                    ' delete procedure.
                    m_SQLStringBuilder.Append("exec" & CStr(" ") & m_App.GetEntityBaseDatabase(cascade.EntityName) & CStr(".") &
                        m_App.Entity(cascade.EntityName).spUpdate & CStr(" ") &
                        m_App.Entity(cascade.EntityName).EntityMetaData.Fields("$PARENTSEQUENCE").ParamName & CStr("=") &
                        CStr(cascade.RecordID) & StringDecoder.Decode("ᒕ") &
                        m_App.Entity(cascade.EntityName).EntityMetaData.Fields(StringDecoder.Decode("ᒸᓠᓗᓎᓛᒻᓎᓌᓘᓛᓍᒲᒭ")).ParamName & StringDecoder.Decode("ᒦᒖᒚᒕ") &
                        m_App.Entity(cascade.EntityName).EntityMetaData.Fields(StringDecoder.Decode("ᒵᓘᓌᓔᓎᓍ")).ParamName & StringDecoder.Decode("ᒦᒚ") &
                        Environment.NewLine)
                Next
            Next
        End If
        ' keep track of inserts and updates for this subtype
        sThisStateString = New System.Text.StringBuilder()
        ' Updates and inserts are gathered separately so that all updates come before all
        ' inserts in the batch, whatever their order in the list.
        sNewStateString = New System.Text.StringBuilder()

        ' do saves/updates using negative keys
        Dim SubTypeGE As MitaNexBase
        For Each SubTypeGE In Me.InnerList
            ' First set the foreign key in the SubType GE
            ' The foreign key can be derived from one or more fields in the parent GE
            If Not SubTypeGE Is Nothing Then

                ' first update links based off setting the parentLink field to this most recently saved record id.
                Dim iLinkCounter As Integer
                ' Every child gets its link values from the parent before it is saved. A
                ' $PARENTSEQUENCE link takes the parent's RecordID, and the other links take
                ' the named parent field.
                For iLinkCounter = 0 To UBound(links)
                    If links(iLinkCounter).ParentLinkedValue = CStr("$PARENTSEQUENCE") Then
                        SubTypeGE.SetValue(links(iLinkCounter).SubTypeField, Me.ParentGE.RecordID)
                    Else
                        SubTypeGE.SetValue(links(iLinkCounter).SubTypeField, Me.ParentGE.GetValue(links(iLinkCounter).ParentLinkedValue))
                    End If
                Next
                ' perform the save
                '--- Save the sequence number onto the child tables
                If Me.SequenceField.Length > 0 Then
                    ' Sequence numbers follow list order starting at 1, so an order set by
                    ' MoveObject or Sort is stored. For example, three loaded children get 1,
                    ' 2 and 3.
                    SubTypeGE.SetValue(Me.SequenceField, iSequenceID)
                End If
                iSequenceID = iSequenceID + 1

                ' A child that fails does not stop the loop. The remaining children are still
                ' saved, and the method returns False.
                If SubTypeGE.Save(False, ErrorString, TransactionID) Then


                    ' Children with empty BatchSQL add nothing. A positive RecordID means the
                    ' child's SQL is an update, and zero or less means an insert.
                    If Convert.ToString(SubTypeGE.GetValue(StringDecoder.Decode("ᓈᓡᒼᒺᒵ"))) <> CStr("") Then
                        ' if the Record ID is a positive number, it was an update operation,
                        ' otherwise it was a new insert.
                        If SubTypeGE.RecordID > 0 Then
                            sThisStateString.Append(SubTypeGE.GetValue(StringDecoder.Decode("ᓈᓡᒼᒺᒵ")))
                            sThisStateString.Append(Environment.NewLine)
                        Else
                            sNewStateString.Append(SubTypeGE.GetValue(StringDecoder.Decode("ᓈᓡᒼᒺᒵ")))
                            sNewStateString.Append(Environment.NewLine)
                        End If
                    End If
                Else
                    ' error in save of sub type
                    bSuccess = False
                    Dim strTemp As String
                    strTemp = SubTypeGE.LastError
                    If strTemp <> CStr("") Then
                        If ErrorString = CStr("") Then
                            ErrorString = strTemp
                        Else
                            ' Messages are separated by a blank line unless the text so far
                            ' already ends with a newline.
                            If ErrorString.EndsWith(Environment.NewLine) Then
                                ErrorString = ErrorString & strTemp
                            Else
                                ErrorString = ErrorString & Environment.NewLine & Environment.NewLine & strTemp
                            End If
                        End If
                        m_LastError = ErrorString
                    End If
                End If
            End If

        Next
        ' if we have updates and inserts, add the SQL
        If sThisStateString.Length > 0 Then
            If m_SQLStringBuilder Is Nothing Then
                m_SQLStringBuilder = New System.Text.StringBuilder()
            End If
            m_SQLStringBuilder.Append(Environment.NewLine & sThisStateString.ToString)
        End If
        If sNewStateString.Length > 0 Then
            If m_SQLStringBuilder Is Nothing Then
                m_SQLStringBuilder = New System.Text.StringBuilder()
            End If
            m_SQLStringBuilder.Append(Environment.NewLine & sNewStateString.ToString)
        End If

        SubTypeSave = bSuccess


    End Function
    Private Function DeleteSQLStatement() As String
        Dim iCounter As Integer

        Dim ret As String
        Dim links As SubTypeLink() = Me.SubTypeLinks
        ' This uses EntitiesDatabase, not BaseDatabase. For example, database Ent, procedure
        ' spDel, parameter ParentID and parent value 7 give "Ent.spDel ParentID=7" plus a
        ' newline. With no $PARENTSEQUENCE link the call has no arguments.
        ret = ParentGE.UserCredentials.EntitiesDatabase & CStr(".") & Me.SPDeleteAll & CStr(" ")

        For iCounter = 0 To UBound(links)
            If String.Compare(links(iCounter).ParentLinkedValue, CStr("$PARENTSEQUENCE"), True) = 0 Then
                ret = ret & links(iCounter).SubTypeFieldParamName & CStr("=") & Convert.ToString(Me.ParentGE.GetValue(links(iCounter).ParentLinkedValue)) & Environment.NewLine
                Exit For
            End If
        Next
        Return ret
    End Function

    Public Overrides Sub Sort(ByVal Field As String)
        Sort(Field, ZalleviaSortDirection.adAscending)
    End Sub

    ''' <summary>
    ''' This is a bubble sort in place. iHowMany keeps the index of the last swap, so each pass
    ''' stops there, and the loop ends after a pass with no swaps. Swaps happen only on a strict
    ''' difference, so equal keys keep their order, except for TIME in descending order.
    ''' </summary>
    Public Overrides Sub Sort(ByVal Field As String, ByVal Direction As ZalleviaSortDirection)
        Dim j As Integer
        Dim iHowMany As Integer
        Dim iUpperBoundOuterLoop As Integer
        Dim CompType As String
        Dim dtP As DateTime
        Dim dtC As DateTime
        Dim sng1 As Double
        Dim sng2 As Double
        Dim decVal1 As Decimal
        Dim decVal2 As Decimal
        Dim obj1 As MitaNexBase
        Dim df As ZalleviaDataFieldBase

        If Field <> CStr("") Then
            iHowMany = Me.Count - 1

            j = 0
            ' The comparison type comes from the first item's field metadata and applies to
            ' every row. With fewer than two items nothing is compared.
            If iHowMany > 0 Then
                LoadPlaceholders()
                ' get first object for its metadata
                obj1 = CType(Me.InnerList(0), MitaNexBase)
                df = obj1.GetField(Field)
                If df Is Nothing Then
                    Throw New ZalleviaDataFieldDoesNotExistException(obj1.EntityName, Field)
                Else
                    CompType = UCase(df.SQLDataType)
                End If
            End If

            Do
                iUpperBoundOuterLoop = CInt(iHowMany) - 1
                iHowMany = 0
                For j = 0 To CInt(iUpperBoundOuterLoop)
                    obj1 = CType(Me.InnerList(j), MitaNexBase)

                    Select Case CompType
                        ' A value that cannot be read sorts as the lowest possible one, so it
                        ' comes first in ascending order and last in descending order. The
                        ' lowest values are 1753-01-01 here, 0001-01-01 for TIME,
                        ' Int32.MinValue, -922337203685477 and -1.79769313486231E+308.
                        Case CStr("DATETIME"), CStr("SMALLDATETIME")
                            If IsDate(obj1.GetValue(Field)) = True Then
                                dtP = CDate(obj1.GetValue(Field))
                            Else
                                dtP = DateSerial(1753, 1, 1)
                            End If
                            If IsDate(CType(Me.InnerList(j + 1), MitaNexBase).GetValue(Field)) = True Then
                                dtC = CDate(CType(Me.InnerList(j + 1), MitaNexBase).GetValue(Field))
                            Else
                                dtC = DateSerial(1753, 1, 1)
                            End If
                            If Direction = ZalleviaSortDirection.adAscending Then
                                If dtP > dtC Then
                                    Me.InnerList(j) = Me.InnerList(j + 1)
                                    Me.InnerList(j + 1) = obj1
                                    iHowMany = j
                                End If
                            Else
                                If dtP < dtC Then
                                    Me.InnerList(j) = Me.InnerList(j + 1)
                                    Me.InnerList(j + 1) = obj1
                                    iHowMany = j
                                End If
                            End If
                        Case CStr("TIME")
                            If ValidateDate(obj1.GetValue(Field).ToString) = True Then
                                dtP = CDate(obj1.GetValue(Field))
                            Else
                                dtP = DateSerial(1, 1, 1)
                            End If
                            If ValidateDate(CType(Me.InnerList(j + 1), MitaNexBase).GetValue(Field).ToString) = True Then
                                dtC = CDate(CType(Me.InnerList(j + 1), MitaNexBase).GetValue(Field))
                            Else
                                dtC = DateSerial(1, 1, 1)
                            End If

                            ' Xor reverses the test for descending order. This also swaps
                            ' equal times, so ties are not kept in order when sorting
                            ' descending.
                            If dtP > dtC Xor CBool(IIf(Direction = ZalleviaSortDirection.adDescending, True, False)) Then
                                Me.InnerList(j) = Me.InnerList(j + 1)
                                Me.InnerList(j + 1) = obj1
                                iHowMany = j
                            End If

                        Case CStr("INTEGER"), CStr("TINYINT"), CStr("SMALLINT"), StringDecoder.Decode("ᒫᒲᒰᒲᒷᒽ")
                            Dim n1 As Integer
                            Dim n2 As Integer
                            If IsNumeric(obj1.GetValue(Field)) = True Then
                                n1 = CInt(obj1.GetValue(Field))
                            Else
                                n1 = Int32.MinValue
                            End If
                            If IsNumeric(CType(Me.InnerList(j + 1), MitaNexBase).GetValue(Field)) = True Then
                                n2 = CInt(CType(Me.InnerList(j + 1), MitaNexBase).GetValue(Field))
                            Else
                                n2 = Int32.MinValue
                            End If
                            If Direction = ZalleviaSortDirection.adAscending Then
                                If n1 > n2 Then
                                    Me.InnerList(j) = Me.InnerList(j + 1)
                                    Me.InnerList(j + 1) = obj1
                                    iHowMany = j
                                End If
                            Else
                                If n1 < n2 Then
                                    Me.InnerList(j) = Me.InnerList(j + 1)
                                    Me.InnerList(j + 1) = obj1
                                    iHowMany = j
                                End If
                            End If

                        Case CStr("MONEY"), CStr("SMALLMONEY")
                            'use decimal
                            'avoid rounding for comparison
                            If IsNumeric(obj1.GetValue(Field)) = True Then
                                decVal1 = CDec(obj1.GetValue(Field))
                            Else
                                decVal1 = -922337203685477D
                            End If

                            If IsNumeric(CType(Me.InnerList(j + 1), MitaNexBase).GetValue(Field)) = True Then
                                decVal2 = CDec(CType(Me.InnerList(j + 1), MitaNexBase).GetValue(Field))
                            Else
                                decVal2 = -922337203685477D
                            End If

                            If Direction = ZalleviaSortDirection.adAscending Then
                                If decVal1 > decVal2 Then
                                    Me.InnerList(j) = Me.InnerList(j + 1)
                                    Me.InnerList(j + 1) = obj1
                                    iHowMany = j
                                End If
                            Else
                                If decVal1 < decVal2 Then
                                    Me.InnerList(j) = Me.InnerList(j + 1)
                                    Me.InnerList(j + 1) = obj1
                                    iHowMany = j
                                End If
                            End If
                        Case StringDecoder.Decode("ᒫᒲᒰᒲᒷᒽ"), CStr("DECIMAL"), CStr("NUMERIC"), CStr("REAL"), CStr("FLOAT")
                            If IsNumeric(obj1.GetValue(Field)) = True Then
                                sng1 = CDbl(obj1.GetValue(Field))
                            Else
                                sng1 = -1.79769313486231E+308
                            End If
                            If IsNumeric(CType(Me.InnerList(j + 1), MitaNexBase).GetValue(Field)) = True Then
                                sng2 = CDbl(CType(Me.InnerList(j + 1), MitaNexBase).GetValue(Field))
                            Else
                                sng2 = -1.79769313486231E+308
                            End If
                            If Direction = ZalleviaSortDirection.adAscending Then
                                If sng1 > sng2 Then
                                    Me.InnerList(j) = Me.InnerList(j + 1)
                                    Me.InnerList(j + 1) = obj1
                                    iHowMany = j
                                End If
                            Else
                                If sng1 < sng2 Then
                                    Me.InnerList(j) = Me.InnerList(j + 1)
                                    Me.InnerList(j + 1) = obj1
                                    iHowMany = j
                                End If
                            End If

                        ' Other types compare the upper-cased text with the string operators,
                        ' and these compare binary by default.
                        Case Else
                            If Direction = ZalleviaSortDirection.adAscending Then
                                If UCase(obj1.GetValue(Field).ToString()) > UCase(CType(Me.InnerList(j + 1), MitaNexBase).GetValue(Field).ToString()) Then
                                    Me.InnerList(j) = Me.InnerList(j + 1)
                                    Me.InnerList(j + 1) = obj1
                                    iHowMany = j
                                End If
                            Else
                                If UCase(obj1.GetValue(Field).ToString()) < UCase(CType(Me.InnerList(j + 1), MitaNexBase).GetValue(Field).ToString()) Then
                                    Me.InnerList(j) = Me.InnerList(j + 1)
                                    Me.InnerList(j + 1) = obj1
                                    iHowMany = j
                                End If
                            End If
                    End Select
                Next j
            Loop While iHowMany <> 0
        End If
    End Sub

    ''' <summary>
    ''' Placeholders are skipped, since they were never loaded or changed. Every child is
    ''' validated even after a failure, so ErrorString collects every message.
    ''' </summary>
    Public Overrides Function Validate(ByRef ErrorString As String) As Boolean
        Dim cTmpGE As MitaNexBase
        Dim iCounter As Integer
        Dim bCheck As Boolean
        Dim bReturn As Boolean
        bReturn = True
        If Me.InnerList.Count = 0 AndAlso (m_SubTypeTable Is Nothing) AndAlso m_Dirty = False Then
            bReturn = True
        Else
            For iCounter = 0 To (Me.InnerList.Count - 1)
                cTmpGE = CType(Me.InnerList(iCounter), MitaNexBase)
                If cTmpGE Is Nothing Then
                    ' skip it!
                Else
                    bCheck = cTmpGE.Validate
                    bReturn = bReturn And bCheck
                    If bCheck = False Then
                        Dim strTemp As String
                        strTemp = cTmpGE.LastError
                        If strTemp <> CStr("") Then
                            If ErrorString = CStr("") Then
                                ErrorString = strTemp
                            Else
                                If ErrorString.EndsWith(Environment.NewLine) Then
                                    ErrorString = ErrorString & strTemp
                                Else
                                    ErrorString = ErrorString & Environment.NewLine & Environment.NewLine & strTemp
                                End If
                            End If
                        End If
                    End If
                End If
            Next

        End If
        Return bReturn

    End Function

    ''' <summary>
    ''' Uses the generic sub-type class unless a plug-in assembly is set, and only then reads
    ''' the class name from the plug-in.
    ''' </summary>
    Protected Overrides Function CreateSubTypeGE(ByVal ForLoad As Boolean) As MitaNexBase
        Dim assemblyName As String = CStr("MitaNex")
        Dim className As String = CStr("Zallevia.Framework.BusinessLogic.GenericEntity.ZalleviaGenericSubType")
        If Me.SubTypeDataAssembly <> CStr("") Then
            assemblyName = Me.SubTypeDataAssembly
            className = Me.SubTypeDataClass
        End If

        Dim ge As MitaNexBase


        ge = CType((Activator.CreateInstance(assemblyName, className)).Unwrap(), MitaNexBase)

        ge.Config(Me)
        ' Loading skips NewRecord and parent linking, because Load fills the values from the
        ' row.
        If ForLoad = False Then
            ge.NewRecord()
            If Not ParentGE Is Nothing Then
                ' Set all fields that have parent links here.
                ' NewRecord sets fields but DOESN'T link to parent
                Dim df As ZalleviaDataFieldBase
                For Each df In ge.Fields
                    If Not (df.ParentLinkedValue Is Nothing) AndAlso df.ParentLinkedValue.Length > 0 Then
                        ' Copies a parent value only for a $PARENTSEQUENCE link or a field
                        ' that exists on the parent. Other linked fields keep what NewRecord
                        ' set.
                        If ((String.Compare(df.ParentLinkedValue, CStr("$PARENTSEQUENCE"), True)) = 0) OrElse ParentGE.Fields.IndexOf(df.ParentLinkedValue) <> -1 Then
                            df.Value = ParentGE.GetValue(df.ParentLinkedValue)
                        End If
                    End If
                Next
            End If
        End If
        Return ge
    End Function

    Public Overrides Function NewSubTypeRecord() As MitaNexBase
        Return CreateSubTypeGE(False)
    End Function

    Public Overrides Sub Clear()

        Dim isDeleteOfDBRecordRequired As Boolean = True
        ' GE calls clear when a loading in the top level data component caches the current values to the backup collection.

        If m_SQLGetAll = "" AndAlso Me.ParentGE.RecordID > 0 AndAlso Me.SPGetAll.Length > 0 Then
            ' If the parent is saved and nothing has been fetched yet, the rows are fetched
            ' first, so that the row count below shows whether database rows exist that must
            ' be deleted.
            m_SQLGetAll = ApplyParentLinks(Me.BaseDatabase & CStr(".") & Me.SPGetAll)
            CheckSQLGetAll()
        End If
        ' The get-all call is emptied so that a later Count does not fetch the cleared rows
        ' back.
        m_SQLGetAll = ""


        ' A loaded table with rows means rows must be deleted on save. A loaded empty table
        ' means none are needed. When no table was loaded, the delete stays required.
        If Not m_SubTypeTable Is Nothing Then
            If m_SubTypeTable.Rows.Count > 0 Then
                m_SubTypeTable.Rows.Clear()
            Else
                isDeleteOfDBRecordRequired = False

            End If
        End If

        ' Queued single deletes are dropped, because the delete-all replaces them.
        m_deletedSubTypeRecordInfoList = Nothing

        ' A parent with RecordID 0 or less has no children in the database, so nothing is
        ' marked for deletion.
        If Me.ParentGE.RecordID <= 0 Then ' if new Parent record is not saved, do not delete the new subtypes from the DB 
            isDeleteOfDBRecordRequired = False
        End If

        ' m_Dirty here is what makes BuildBatchSQL emit the delete-all statement and
        ' RecordChangeXML add the entity ID.
        If isDeleteOfDBRecordRequired = True Then
            ' Mark the table as changed so that the existing rows get deleted on save.
            ' For a new record since the key is Nothing we dont need either of the flag.
            m_TableOnlyChanged = True
            Me.m_Dirty = True
        End If
        MyBase.Clear()
    End Sub

    Public Overrides ReadOnly Property Count() As Integer
        Get
            ' Reading Count can query the database, because it may run the lazy fetch.
            CheckSQLGetAll()
            Return InnerList.Count
        End Get
    End Property

    ''' <summary>
    ''' Appends an MitaNexBase object initialized for the sub-type to the collection
    ''' will return object to caller.
    ''' </summary>
    ''' <returns>MitaNexBase</returns>
    ''' <remarks></remarks>
    Public Overrides Function Add() As MitaNexBase
        ' Unlike Add(Value), this does not run the lazy fetch first and does not set the
        ' table-changed flag.
        Return MyBase.Append(Me.CreateSubTypeGE(False))
    End Function

    ''' <summary>
    ''' Adds an MitaNexBase object to the sub type.
    ''' </summary>
    ''' <param name="Value"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function Add(ByVal Value As MitaNexBase) As Integer
        ' The fetch runs first so the new item lands after the placeholders of the existing
        ' rows, which keeps each placeholder index equal to its table row.
        CheckSQLGetAll()

        ' flag that we have changed the table
        m_TableOnlyChanged = True
        ' simply return the base collection's result
        Return MyBase.Add(Value)
    End Function

    Default Public Overrides ReadOnly Property Item(ByVal Index As Integer) As MitaNexBase
        Get
            If Index < Me.Count AndAlso Index >= 0 Then


                ' Turning a placeholder into an entity is not an edit, so the table-changed
                ' flag is put back to what it was before the load.
                Dim saveTableChanged As Boolean = m_TableOnlyChanged
                If MyBase.Item(Index) Is Nothing Then
                    ' This has never been initialized before, so 
                    ' we must get the row from the dataset and
                    ' init it with this record
                    Try
                        Dim gen As MitaNexBase = CreateSubTypeGE(True)

                        ' some classes override LOAD, so we want to use the term Load, not LoadFromDataRow
                        gen.Load(m_SubTypeTable.Rows(Index))

                        ' The loaded entity takes the placeholder's slot, so later reads of
                        ' this index do not touch the table again.
                        Me.InnerList(Index) = gen
                        m_TableOnlyChanged = saveTableChanged
                        Return gen

                    Catch
                        Throw

                    End Try


                Else
                    Return CType(Me.InnerList(Index), MitaNexBase)
                End If
            Else
                Throw New System.ArgumentOutOfRangeException(CStr("Index"), Index, GEConstants.IndexOutOfRangeMessage)
            End If
        End Get
    End Property
    ''' <summary>
    ''' Only children with a positive RecordID are queued for deletion. Unsaved children are
    ''' just dropped. Cancelling in OnBeforeItemRemove leaves the list unchanged.
    ''' </summary>
    Public Overrides Sub RemoveAt(ByVal Index As Integer)
        CheckSQLGetAll()
        LoadPlaceholders()

        If Index >= 0 AndAlso Index < Me.Count Then
            Dim ge As MitaNexBase = MyBase.Item(Index)


            ' issue beforeitemremove event
            If Me.OnBeforeItemRemove(ge) Then

                ' first, get the key value info for this record
                ' We will most likely have just a RecordID key, but we don't know this
                ' in the GE layer, so we need to get the first field in the Fields collection
                ' that is a key field.

                Dim keyText As String
                ' The key text comes from the first name field. Without one, it comes from the
                ' $PARENTSEQUENCE field.
                Dim IDFld As String = "$PARENTSEQUENCE"
                For Each df As ZalleviaDataFieldBase In ge.Fields
                    If df.IsNameField Then
                        IDFld = df.Name
                        Exit For
                    End If
                Next
                keyText = ""
                If Not ge.GetValue(IDFld) Is Nothing Then
                    keyText = Convert.ToString(ge.GetValue(IDFld))
                End If
                Dim del As New EntityGroup(ge.RecordID, keyText)

                If ge.RecordID > 0 Then
                    If m_deletedSubTypeRecordInfoList Is Nothing Then
                        m_deletedSubTypeRecordInfoList = New List(Of EntityGroup)()
                    End If

                    ' Look for any multi-column linking here.
                    ' If a field links to the parent ID and the column is marked as owning its related records,
                    ' the delete must cascade down to them; otherwise it must not.
                    For Each df As ZalleviaDataFieldBase In ge.Fields
                        ' A cascade is queued only for a sub-type link to $PARENTSEQUENCE with
                        ' a positive numeric value whose embedded object owns its record.
                        If df.LinkType = FieldLinkType.SubType AndAlso
                            String.Compare(df.LinkedEntityField, "$PARENTSEQUENCE", True) = 0 Then
                            ' this field links to our parent ID.
                            ' is the field marked as needing to delete the DB rows?
                            If IsNumeric(df.Value) AndAlso CLng(df.Value) > 0 Then
                                ' this column is marked as containing our own record(s)
                                ' this is a delete operation, so we cascade deletes into owned related objects 
                                If df.EmbeddedObject.ContainerOwnsRecord Then
                                    del.CascadeDeletes.Add(New EntityRecord(df.LinkedEntity, CLng(df.Value)))
                                End If


                            End If
                        End If

                    Next
                    m_deletedSubTypeRecordInfoList.Add(del)

                End If


                ' now remove
                MyBase.RemoveAt(Index)

                m_TableOnlyChanged = True
                ' obj is gone, issue the event
                OnAfterItemRemove(ge)

            End If
        Else
            Throw New System.ArgumentOutOfRangeException(CStr("Index"), Index, GEConstants.IndexOutOfRangeMessage)
        End If
    End Sub


    Public Overrides ReadOnly Property ExistingRowsRemoved() As Boolean
        Get
            ExistingRowsRemoved = False

            ' With no deletion list, the result is False. The children are asked only when the
            ' list exists but is empty and no delete-all is pending.
            If m_deletedSubTypeRecordInfoList Is Nothing Then
                ExistingRowsRemoved = False
            ElseIf m_Dirty OrElse (m_deletedSubTypeRecordInfoList.Count > 0) Then
                ExistingRowsRemoved = True
            Else
                ' Find first GE that has deleted rows
                For Each gen As MitaNexBase In Me
                    ' Only saved children are asked whether their own sub-types deleted
                    ' existing rows.
                    If gen.RecordID > 0 AndAlso gen.SubTypes.ExistingRowsDeleted Then
                        ExistingRowsRemoved = True
                        Exit For
                    End If
                Next
            End If
        End Get
    End Property


    ''' <summary>
    ''' A Nothing value is ignored. Unlike RemoveAt, this does not set the table-changed flag.
    ''' </summary>
    Public Overrides Sub Remove(ByVal Value As MitaNexBase)
        If Not (Value Is Nothing) Then

            ' Instead of calling RemoveAt, this removes the given object directly
            ' from the collection
            If OnBeforeItemRemove(Value) Then
                ' first, get the key value info for this record
                ' We will most likely have just a RecordID key, but we don't know this
                ' in the GE layer, so we need to get the first field in the Fields collection
                ' that is a key field.


                Dim keyText As String
                Dim IDFld As String = "$PARENTSEQUENCE"
                For Each df As ZalleviaDataFieldBase In Value.Fields
                    If df.IsNameField Then
                        IDFld = df.Name
                        Exit For
                    End If
                Next
                keyText = ""
                If Not Value.GetValue(IDFld) Is Nothing Then
                    keyText = Convert.ToString(Value.GetValue(IDFld))
                End If

                Dim del As New EntityGroup(Value.RecordID, keyText)

                ' The key is read before the removal. The removal happens whatever the ID, and
                ' only a positive ID is then queued for deletion.
                LoadPlaceholders()
                MyBase.Remove(Value)

                If del.ID > 0 Then
                    If m_deletedSubTypeRecordInfoList Is Nothing Then
                        m_deletedSubTypeRecordInfoList = New List(Of EntityGroup)()
                    End If


                    For Each df As ZalleviaDataFieldBase In Value.Fields
                        If df.LinkType = FieldLinkType.SubType AndAlso
                            String.Compare(df.LinkedEntityField, "$PARENTSEQUENCE", True) = 0 Then
                            ' this field links to our parent ID.
                            ' is the field marked as needing to delete the DB rows?
                            If IsNumeric(df.Value) AndAlso CLng(df.Value) > 0 Then
                                ' this column is marked as containing our own record(s)
                                ' this is a delete operation, so we cascade deletes into owned related objects 
                                If df.EmbeddedObject.ContainerOwnsRecord Then
                                    del.CascadeDeletes.Add(New EntityRecord(df.LinkedEntity, CLng(df.Value)))
                                End If


                            End If
                        End If

                    Next
                    m_deletedSubTypeRecordInfoList.Add(del)

                End If

                ' remove the object and fire the event
                OnAfterItemRemove(Value)
            End If
        End If
    End Sub

End Class
