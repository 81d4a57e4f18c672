Imports System.Data
Imports System.Globalization
Imports System.Threading
Imports Xunit
Imports Zallevia.Framework.BusinessLogic.GenericEntity
Imports Zallevia.Framework.DataServices

Public Class GenericEntityBaseTests

    ''' <summary>
    ''' An entity object with only what the base leaves to subclasses. Save and Delete note how
    ''' they were called; the transaction members keep the base's counters.
    ''' </summary>
    Private Class TestEntity
        Inherits MitaNexBase

        ''' <summary>
        ''' Each overridden call is recorded as text, so tests can compare the exact sequence and
        ''' arguments the base passes down.
        ''' </summary>
        Public ReadOnly Calls As New List(Of String)

        Public Overrides Sub Load(ByVal ID As Long)
        End Sub

        ''' <summary>
        ''' MergeSubTypes is recorded so that the default the short Load overload passes becomes
        ''' visible.
        ''' </summary>
        Public Overrides Sub Load(ByVal FileName As String, ByVal MergeSubTypes As Boolean)
            Calls.Add("Load " & FileName & " " & MergeSubTypes)
        End Sub

        Public Overrides Sub Load(ByVal DataRow As DataRow)
        End Sub

        Public Overrides Sub Load(ByVal DataReader As IDataReader)
        End Sub

        ''' <summary>
        ''' Sets ErrorString and a record ID of 42, so tests can see that the short overloads hand
        ''' the ByRef text back and what Clone and NewRecord do with the ID.
        ''' </summary>
        Public Overrides Function Save(ByVal AllowGUI As Boolean, ByRef ErrorString As String, ByVal TransactionID As String) As Boolean
            Calls.Add("Save " & AllowGUI & " " & TransactionID)
            ErrorString = "saved"
            SetRecordID(42)
            Return True
        End Function

        Public Overrides Function Delete(ByVal TransactionID As String) As Boolean
            Calls.Add("Delete " & TransactionID)
            Return True
        End Function

        ''' <summary>
        ''' An empty ID starts a transaction named T1, and any other ID is reused; each call raises
        ''' the base's count by one, so nested begins stack.
        ''' </summary>
        Public Overrides Function BeginTransaction(ByVal TransactionID As String) As String
            Calls.Add("Begin " & TransactionID)
            SetCurrentTransactionID(If(TransactionID = "", "T1", TransactionID))
            IncrementCurrentTransactionCount()
            Return CurrentTransactionID
        End Function

        ''' <summary>
        ''' Commit only lowers the base's counter; rollback leaves it unchanged.
        ''' </summary>
        Public Overrides Function CommitTransaction() As Boolean
            DecrementCurrentTransactionCount()
            Return True
        End Function

        Public Overrides Function RollbackTransaction() As Boolean
            Return True
        End Function

        Public Overrides Function GetObjectData(ByVal IncrementVersion As Boolean) As String
            Return ""
        End Function
    End Class

    ''' <summary>A sub-type whose records, like the database-backed one's, may be loaded only when asked for.</summary>
    Private Class TestLines
        Inherits ZalleviaSubTypeBase

        ''' <summary>
        ''' The sub-type registers itself with its parent under the name "Lines", which the parent's
        ''' SubTypes finds without regard to case.
        ''' </summary>
        Public Sub New(ByVal GE As MitaNexBase)
            MyBase.New(GE, "Lines")
            GE.SubTypes.Add(Me, Name)
        End Sub

        ''' <summary>
        ''' A Nothing entry stands for a record that has not been loaded yet.
        ''' </summary>
        Public Sub AddUnloaded()
            InnerList.Add(Nothing)
        End Sub

        ''' <summary>
        ''' An empty slot is filled with a new record from NewSubTypeRecord and kept, so later reads
        ''' of that index return the same object.
        ''' </summary>
        Default Public Overrides ReadOnly Property Item(ByVal Index As Integer) As MitaNexBase
            Get
                If InnerList(Index) Is Nothing Then InnerList(Index) = NewSubTypeRecord()
                Return MyBase.Item(Index)
            End Get
        End Property

        ''' <summary>
        ''' The remaining members have no work here; they return empty text, True or False and do
        ''' nothing else.
        ''' </summary>
        Public Overrides ReadOnly Property RecordChangeXML() As String
            Get
                Return ""
            End Get
        End Property

        Public Overrides ReadOnly Property BatchSQL() As String
            Get
                Return ""
            End Get
        End Property

        Public Overrides Function Load() As Boolean
            Return True
        End Function

        Public Overrides Function Save(ByRef ErrorString As String, ByVal TransactionID As String) As Boolean
            Return True
        End Function

        Public Overrides Function FindPosition(ByVal Field As String, ByVal Value As String, ByVal Compare As ZalleviaCompare, ByRef Position As Integer, Optional ByVal CaseInsensitive As Boolean = False, Optional ByVal StartPosition As Integer = 0) As Boolean
            Return False
        End Function

        Public Overrides Function ShowFindGUI(ByRef Field As String, ByRef Position As Integer, Optional ByRef Value As String = "", Optional ByRef Compare As ZalleviaCompare = ZalleviaCompare.aoEquals, Optional ByRef CaseInsensitive As Boolean = False, Optional ByVal StartPosition As Integer = 0) As Boolean
            Return False
        End Function

        Public Overrides Sub Sort(ByVal Field As String, ByVal Direction As ZalleviaSortDirection)
        End Sub

        Public Overrides Sub MoveObject(ByVal CurPos As Integer, ByVal NewPos As Integer, ByVal MoveOption As ZalleviaMoveObjectOptions)
        End Sub
    End Class

    <Fact>
    Public Sub FieldValuesSitAtPositionsFromOneAndOnlyChangedTextMakesTheRecordDirty()
        Dim ge As New TestEntity
        ' SetAddValue adds a missing field with its SQL type name and marks the record dirty.
        ge.SetAddValue("Name", "nvarchar", "Ada")
        ge.SetAddValue("Qty", "int", 5)
        Assert.True(ge.IsDirty)
        ge.ClearDirtyFlags()
        Assert.False(ge.IsDirty)

        Assert.Equal(2, ge.Fields.Count)
        ' Field positions count from 1 and name lookups ignore case, so position 0 throws.
        Assert.Equal("Name", ge.Fields(1).Name)
        Assert.Same(ge.Fields(2), ge.Fields("qty"))
        Assert.Equal(2, ge.Fields.IndexOf("QTY"))
        Assert.ThrowsAny(Of Exception)(Function() ge.Fields(0))

        ' The text "5" matches the stored 5, so this is not a change and the record stays clean.
        ge.SetValue("Qty", "5")
        Assert.False(ge.IsDirty)
        ' After two changes the old value is still 5, the value at the last ClearDirtyFlags, not
        ' the 6 in between.
        ge.SetValue("Qty", 6)
        ge.SetValue("Qty", 7)
        Assert.True(ge.IsDirty)
        Assert.Equal(7, ge.GetValue("Qty"))
        Assert.Equal(5, ge.Fields("Qty").GetOldValue())

        ' "id" reads the record ID, -1 for a new record, though it is not in Fields; an unknown
        ' name reads as Nothing but throws on write.
        Assert.Equal(-1L, ge.GetValue("id"))
        Assert.Null(ge.GetValue("Missing"))
        Assert.Throws(Of ZalleviaDataFieldDoesNotExistException)(Sub() ge.SetValue("Missing", 1))

        ge.Save(False)
        ge.ClearDirtyFlags()
        ' NewRecord returns True and resets the object: the ID goes from 42 back to -1, Name is
        ' emptied and the record is dirty again right after its flags were cleared.
        Assert.True(ge.NewRecord())
        Assert.Equal(-1L, ge.RecordID)
        Assert.Equal("", ge.GetValue("Name"))
        Assert.True(ge.IsDirty)
    End Sub

    <Fact>
    Public Sub SubTypeRecordsAreWalkedThroughItemSoUnloadedRecordsAreLoaded()
        Dim ge As New TestEntity
        Dim lines As New TestLines(ge)
        lines.Add().SetAddValue("Qty", 1)
        ' The middle slot holds Nothing, so the walk below must go through Item to see a record
        ' there.
        lines.AddUnloaded()
        lines.Add().SetAddValue("Qty", 3)

        Dim walked As New List(Of MitaNexBase)
        ' For Each over a sub-type gives three records and no Nothing, so enumeration goes through
        ' Item, which fills the empty slot.
        For Each subType As ZalleviaSubTypeBase In ge.SubTypes
            For Each record As MitaNexBase In subType
                walked.Add(record)
            Next
        Next
        Assert.Equal(3, walked.Count)
        Assert.DoesNotContain(Nothing, walked)
        Assert.Same(walked(1), lines(1))
        ' Record positions here count from 0, unlike field positions: 2 is the third record, whose
        ' Qty is 3.
        Assert.Equal(3, lines.GetValue(2, "Qty"))

        Dim record2 As MitaNexBase = walked(1)
        ' A sub-type record is of its parent's own type, linked to the sub-type and the parent at
        ' level 1, and shares the parent's embedded-object store.
        Assert.IsType(Of TestEntity)(record2)
        Assert.Same(lines, ge.SubTypes("LINES"))
        Assert.Same(lines, record2.ParentSubType)
        Assert.Same(ge, record2.ParentGE)
        Assert.Equal(1, record2.SubTypeLevel)
        Assert.Same(ge.DisconnectedEmbeddedObjects, record2.DisconnectedEmbeddedObjects)

        ' Clearing the parent also clears its sub-type records, and a later change in one of them
        ' makes the parent dirty again.
        ge.ClearDirtyFlags()
        Assert.False(lines.IsDirty)
        walked(2).SetValue("Qty", 4)
        Assert.True(ge.IsDirty)
    End Sub

    <Fact>
    Public Sub ShortOverloadsForwardToTheFullFormsInTheCurrentTransaction()
        Dim ge As New TestEntity
        Dim errorString As String = ""
        ' With no transaction open, the no-argument Save passes AllowGUI False and an empty ID;
        ' Load(file) passes MergeSubTypes False.
        ge.Save()
        ge.Load("file.xml")
        ' The first begin passes "" and the override names it T1; afterwards Save, Delete and a
        ' further begin all pass T1.
        Assert.Equal("T1", ge.BeginTransaction())
        ge.Save(True)
        ' The ByRef text passes through the short overload, so the override's "saved" reaches the
        ' caller.
        ge.Save(False, errorString)
        ge.Delete()
        ge.BeginTransaction()
        Assert.Equal({"Save False ", "Load file.xml False", "Begin ", "Save True T1", "Save False T1", "Delete T1", "Begin T1"}, ge.Calls)
        Assert.Equal("saved", errorString)

        ge.Calls.Clear()
        ' Config with these credentials leaves the record ID at -1, and the no-argument Save then
        ' passes AllowGUI True, still in T1.
        ge.Config(New UserCredentials("s", "u", "e", False, 1, "l", "p", Nothing, True, 1, False), "Things")
        Assert.Equal(-1L, ge.RecordID)
        ge.Save()
        Assert.Equal({"Save True T1"}, ge.Calls)

        ' Two begins put the count at 2; the third commit shows it stops at 0 rather than going
        ' negative.
        Assert.Equal(2, ge.CurrentTransactionCount)
        ge.CommitTransaction()
        ge.CommitTransaction()
        ge.CommitTransaction()
        Assert.Equal(0, ge.CurrentTransactionCount)
        ' With the count at 0, FinalizeTransaction clears the current transaction ID.
        ge.FinalizeTransaction()
        Assert.Equal("", ge.CurrentTransactionID)
    End Sub

    <Fact>
    Public Sub NamesTheTwoCallersUseForOneMeaningShareOneValue()
        ' Each row pairs two names for one meaning, and the loop checks that both hold the same
        ' value; aoNotEquals also stands for NotContains and ShowResults for two actions.
        Dim pairs(,) As Integer = {
            {ZalleviaCompare.aoEquals, ZalleviaCompare.Equals}, {ZalleviaCompare.aoNotEquals, ZalleviaCompare.NotEquals},
            {ZalleviaCompare.aoNotEquals, ZalleviaCompare.NotContains}, {ZalleviaCompare.aoStartsWith, ZalleviaCompare.Like},
            {ZalleviaCompare.aoWithin, ZalleviaCompare.Contains}, {ZalleviaCompare.aoGreaterThan, ZalleviaCompare.GreaterThan},
            {ZalleviaCompare.aoGreaterThanOrEqualTo, ZalleviaCompare.GreaterThanEqualTo}, {ZalleviaCompare.aoLessThan, ZalleviaCompare.LessThan},
            {ZalleviaCompare.aoLessThanOrEqualTo, ZalleviaCompare.LessThanEqualTo}, {ZalleviaCompare.aoIsNull, ZalleviaCompare.IsNull},
            {ZalleviaCompare.aoIsNotNull, ZalleviaCompare.IsNotNull},
            {DuplicateCheckResult.Success, DuplicateCheckResult.DupeCheck_Passed}, {DuplicateCheckResult.Duplicate, DuplicateCheckResult.DupeCheck_Abort},
            {DuplicateCheckResult.PotentialDuplicate, DuplicateCheckResult.DupeCheck_OK},
            {DuplicateCheckMessageAction.ShowResults, DuplicateCheckMessageAction.ActionPerformCheck}, {DuplicateCheckMessageAction.ShowResults, DuplicateCheckMessageAction.ViewDuplicates},
            {DuplicateCheckMessageAction.SaveAnyway, DuplicateCheckMessageAction.SaveRecord}, {DuplicateCheckMessageAction.ActionCancel, DuplicateCheckMessageAction.CancelSave}}
        For i As Integer = 0 To pairs.GetUpperBound(0)
            Assert.Equal(pairs(i, 0), pairs(i, 1))
        Next
        Assert.Equal(0, CInt(DuplicateCheckMessageAction.ActionCancel))
    End Sub

    <Fact>
    Public Sub ProcArgumentsQuoteTextAndSendEmptyOtherValuesAsNull()
        Dim culture As CultureInfo = Thread.CurrentThread.CurrentCulture
        ' German culture writes 2.5 as "2,5", so this shows the procedure format does not follow
        ' the thread's culture.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        Try
            Dim ge As New TestEntity
            ' The apostrophe is doubled and the text gets the N prefix of a Unicode literal.
            ge.SetAddValue("Name", "nvarchar", "O'Brien")
            ge.SetAddValue("Qty", "int", "")
            ge.SetAddValue("Amount", "decimal", 2.5D)
            ge.SetAddValue("Done", "bit", True)
            ge.SetAddValue("Key", "uniqueidentifier", "")
            ge.SetAddValue("When", "datetime", New Date(2024, 1, 31, 13, 5, 0))
            Dim args As New List(Of String)
            For Each field As ZalleviaDataFieldBase In ge.Fields
                args.Add(field.GetProcFormat())
            Next
            ' Empty values of non-text types become NULL, True becomes 1, and the date is written
            ' in ISO 8601 form with milliseconds inside quotes.
            Assert.Equal({"@Name=N'O''Brien'", "@Qty=NULL", "@Amount=2.5", "@Done=1", "@Key=NULL", "@When=N'2024-01-31T13:05:00.000'"}, args)
        Finally
            ' The original culture is restored even when an assert fails, so later tests on this
            ' thread are not affected.
            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub ValidationRefusesChangesToFieldsTheUserMayNotEditInTheRecordAndItsSubTypes()
        Dim ge As New TestEntity
        ge.SetAddValue("Name", "nvarchar", "Ada")
        Dim lines As New TestLines(ge)
        Dim line As MitaNexBase = lines.Add()
        line.SetAddValue("Qty", "int", 1)
        ' With these permissions the record still validates while nothing has changed; only a
        ' change is refused.
        CType(ge.Fields("Name"), ZalleviaDataField).SetUserPermissions(True, False)
        CType(line.Fields("Qty"), ZalleviaDataField).SetUserPermissions(True, False)
        Assert.True(ge.Validate())

        ge.SetValue("Name", "Bob")
        line.SetValue("Qty", 2)
        Dim errorString As String = ""
        ' Validation covers the record and its sub-type records, giving one line per refused
        ' field, the parent's first; the same text is kept as LastError.
        Assert.False(ge.Validate(errorString))
        Assert.Equal({"You do not have permission to change Name.", "You do not have permission to change Qty."}, errorString.Split({Environment.NewLine}, StringSplitOptions.None))
        Assert.Equal(errorString, ge.LastError)
    End Sub

    <Fact>
    Public Sub CloneCopiesFieldsAndSubTypeRecordsButKeepsTheRecordIDAndMergeKeepsOwnFields()
        Dim source As New TestEntity
        source.SetAddValue("Name", "nvarchar", "Ada")
        Dim sourceLines As New TestLines(source)
        sourceLines.Add().SetAddValue("Qty", 1)
        sourceLines.Add().SetAddValue("Qty", 2)
        ' The override gives the source the record ID 42.
        source.Save(False)

        Dim copy As New TestEntity
        ' The copy's own field and sub-type record are both replaced by Clone.
        copy.SetAddValue("Extra", "x")
        Dim copyLines As New TestLines(copy)
        copyLines.Add()
        ' Clone keeps the copy's record ID of -1 instead of the source's 42, drops fields the
        ' source lacks and replaces the sub-type records with copies of the source's.
        copy.Clone(source)
        Assert.Equal(-1L, copy.RecordID)
        Assert.Equal(-1, copy.Fields.IndexOf("Extra"))
        Assert.Equal("Ada", copy.GetValue("Name"))
        Assert.Equal(2, copyLines.Count)
        ' The sub-type records are new objects with the same values, and a change to the copy
        ' leaves the source untouched.
        Assert.NotSame(sourceLines(1), copyLines(1))
        Assert.Equal(2, copyLines(1).GetValue("Qty"))
        copy.SetValue("Name", "Bob")
        Assert.Equal("Ada", source.GetValue("Name"))

        Dim merged As New TestEntity
        merged.SetAddValue("Extra", "x")
        ' Unlike Clone, Merge keeps fields the source lacks while still taking the source's own
        ' fields.
        merged.Merge(source)
        Assert.Equal("x", merged.GetValue("Extra"))
        Assert.Equal("Ada", merged.GetValue("Name"))
    End Sub
End Class
