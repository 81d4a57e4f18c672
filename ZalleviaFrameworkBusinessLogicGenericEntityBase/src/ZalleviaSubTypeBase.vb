''' <summary>
''' A sub-type of an entity object: its child records (entity objects of the sub-type's entity)
''' in order, at positions 0 to Count - 1, with the sub-type's metadata. Walking it goes through
''' Item, so a subclass that loads records on demand hands out loaded records. Subclasses load,
''' save, search, sort and move the records.
''' </summary>
Public MustInherit Class ZalleviaSubTypeBase
    Implements IEnumerable

    ''' <summary>Raised while FindPosition searches; setting Cancel stops the search.</summary>
    Public Event FindPositionPercentChanged(ByVal Percent As Integer, ByRef Cancel As Boolean)

    Private ReadOnly m_ParentGE As MitaNexBase
    Private ReadOnly m_Name As String
    Private ReadOnly m_InnerList As New ArrayList
    Private m_SPGetAll As String = ""
    Private m_SPDeleteAll As String = ""
    Private m_MetaData As EntityLevelMetaData

    Public Sub New(ByVal GE As MitaNexBase, ByVal SubTypeName As String)
        m_ParentGE = GE
        m_Name = SubTypeName
    End Sub

    ''' <summary>The entity object the sub-type belongs to.</summary>
    Public ReadOnly Property ParentGE() As MitaNexBase
        Get
            Return m_ParentGE
        End Get
    End Property

    ''' <summary>The name of the sub-type's entity.</summary>
    Public ReadOnly Property Name() As String
        Get
            Return m_Name
        End Get
    End Property

    ''' <summary>One more than the parent's level: the sub-types of a top-level record are at level 1.</summary>
    Public ReadOnly Property SubTypeLevel() As Integer
        Get
            Return m_ParentGE.SubTypeLevel + 1
        End Get
    End Property

    ''' <summary>The records; an entry may be Nothing where a subclass has not loaded it yet.</summary>
    Protected ReadOnly Property InnerList() As ArrayList
        Get
            Return m_InnerList
        End Get
    End Property

#Region "Metadata"

    Private ReadOnly Property MetaData() As EntityLevelMetaData
        Get
            If m_MetaData Is Nothing Then m_MetaData = MetadataSingleton.Instance().EntityMetaData(m_Name, m_ParentGE.UserCredentials)
            Return m_MetaData
        End Get
    End Property

    Public ReadOnly Property DisplayNameWithCulture() As String
        Get
            Return MetaData.DisplayNameWithCulture(m_ParentGE.UserCredentials.CultureID, m_ParentGE.UserCredentials)
        End Get
    End Property

    Public ReadOnly Property BaseDatabase() As String
        Get
            Return MetaData.BaseDatabase
        End Get
    End Property

    Public ReadOnly Property spUpdate() As String
        Get
            Return MetaData.spUpdateRecord
        End Get
    End Property

    ''' <summary>The procedure that reads all records of the sub-type; the metadata's unless one was set.</summary>
    Public Overridable Property SPGetAll() As String
        Get
            Return If(m_SPGetAll <> "", m_SPGetAll, MetaData.spGetRelatedRecords)
        End Get
        Set(ByVal value As String)
            m_SPGetAll = value
        End Set
    End Property

    ''' <summary>The procedure that deletes all records of the sub-type; the metadata's unless one was set.</summary>
    Public Overridable Property SPDeleteAll() As String
        Get
            Return If(m_SPDeleteAll <> "", m_SPDeleteAll, MetaData.spDeleteRelatedRecords)
        End Get
        Set(ByVal value As String)
            m_SPDeleteAll = value
        End Set
    End Property

    ''' <summary>The name of the field that numbers the records, or "".</summary>
    Public ReadOnly Property SequenceField() As String
        Get
            For Each md As EntityFieldMetaData In MetaData.Fields
                If md.IsSequence Then Return md.Name
            Next
            Return ""
        End Get
    End Property

    ''' <summary>The record fields that take their value from a field of the parent record.</summary>
    Public ReadOnly Property SubTypeLinks() As SubTypeLink()
        Get
            Dim links As New List(Of SubTypeLink)
            For Each md As EntityFieldMetaData In MetaData.Fields
                If md.ParentLinkedValue <> "" Then
                    links.Add(New SubTypeLink With {.SubTypeField = md.Name, .SubTypeFieldParamName = md.ParamName, .ParentLinkedValue = md.ParentLinkedValue})
                End If
            Next
            Return links.ToArray()
        End Get
    End Property

    ''' <summary>
    ''' Makes sure the top-level record has a temporary table for the records the sub-type batch
    ''' creates.
    ''' </summary>
    Public Sub PrepareSubTypeTable()
        m_ParentGE.SubTypeAddTempTableName(True)
    End Sub

    ''' <summary>The record class plug-in: object, assembly and class; "" when there is none.</summary>
    Public Overridable ReadOnly Property SubTypeDataObject() As String
        Get
            Return ""
        End Get
    End Property

    Public Overridable ReadOnly Property SubTypeDataAssembly() As String
        Get
            Return ""
        End Get
    End Property

    Public Overridable ReadOnly Property SubTypeDataClass() As String
        Get
            Return ""
        End Get
    End Property

    ''' <summary>The record viewer plug-in: object, assembly and class; "" when there is none.</summary>
    Public Overridable ReadOnly Property SubTypeViewerObject() As String
        Get
            Return ""
        End Get
    End Property

    Public Overridable ReadOnly Property SubTypeViewerAssembly() As String
        Get
            Return ""
        End Get
    End Property

    Public Overridable ReadOnly Property SubTypeViewerClass() As String
        Get
            Return ""
        End Get
    End Property

#End Region

#Region "The records"

    Public Overridable ReadOnly Property Count() As Integer
        Get
            Return m_InnerList.Count
        End Get
    End Property

    Default Public Overridable ReadOnly Property Item(ByVal Index As Integer) As MitaNexBase
        Get
            Return CType(m_InnerList(Index), MitaNexBase)
        End Get
    End Property

    ''' <summary>The value of a field of the record at a position.</summary>
    Public Function GetValue(ByVal Index As Integer, ByVal Field As String) As Object
        Return Item(Index).GetValue(Field)
    End Function

    ''' <summary>Adds a new record and returns it.</summary>
    Public Overridable Function Add() As MitaNexBase
        Return Append(CreateSubTypeGE(False))
    End Function

    ''' <summary>Adds a record and returns its position.</summary>
    Public Overridable Function Add(ByVal Value As MitaNexBase) As Integer
        Return m_InnerList.Add(Value)
    End Function

    ''' <summary>Adds a record and returns it.</summary>
    Public Function Append(ByVal Value As MitaNexBase) As MitaNexBase
        m_InnerList.Add(Value)
        Return Value
    End Function

    Public Overridable Sub Clear()
        m_InnerList.Clear()
    End Sub

    Public Overridable Sub RemoveAt(ByVal Index As Integer)
        m_InnerList.RemoveAt(Index)
    End Sub

    Public Overridable Sub Remove(ByVal Value As MitaNexBase)
        m_InnerList.Remove(Value)
    End Sub

    ''' <summary>Empties the sub-type for a new parent record.</summary>
    Public Overridable Sub NewRecord()
        m_InnerList.Clear()
    End Sub

    Public Overridable Function NewSubTypeRecord() As MitaNexBase
        Return CreateSubTypeGE(False)
    End Function

    ''' <summary>
    ''' Makes a record: an entity object of the parent's class, configured on this sub-type, and a
    ''' new record unless it is made to be loaded.
    ''' </summary>
    Protected Overridable Function CreateSubTypeGE(ByVal ForLoad As Boolean) As MitaNexBase
        Dim ge As MitaNexBase = CType(Activator.CreateInstance(m_ParentGE.GetType()), MitaNexBase)
        ge.Config(Me)
        If Not ForLoad Then ge.NewRecord()
        Return ge
    End Function

    ''' <summary>Called by subclasses before a record is removed; False keeps it.</summary>
    Protected Overridable Function OnBeforeItemRemove(ByVal GE As MitaNexBase) As Boolean
        Return True
    End Function

    Protected Overridable Sub OnAfterItemRemove(ByVal GE As MitaNexBase)
    End Sub

    Protected Overridable Sub OnFindPositionPercentChanged(ByVal Percent As Integer, ByRef Cancel As Boolean)
        RaiseEvent FindPositionPercentChanged(Percent, Cancel)
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Records().GetEnumerator()
    End Function

    Private Iterator Function Records() As IEnumerable(Of MitaNexBase)
        For i As Integer = 0 To Count - 1
            Yield Item(i)
        Next
    End Function

#End Region

#Region "State"

    ''' <summary>Whether any loaded record is dirty.</summary>
    Public Overridable ReadOnly Property IsDirty() As Boolean
        Get
            For Each ge As MitaNexBase In m_InnerList
                If ge IsNot Nothing AndAlso ge.IsDirty Then Return True
            Next
            Return False
        End Get
    End Property

    Public Overridable Sub ClearDirtyFlags()
        For Each ge As MitaNexBase In m_InnerList
            If ge IsNot Nothing Then ge.ClearDirtyFlags()
        Next
    End Sub

    ''' <summary>
    ''' Validates the loaded records; the messages of those that fail are added to ErrorString, one
    ''' per line.
    ''' </summary>
    Public Overridable Function Validate(ByRef ErrorString As String) As Boolean
        Dim valid As Boolean = True
        For Each ge As MitaNexBase In m_InnerList
            If ge IsNot Nothing AndAlso Not ge.Validate() Then
                valid = False
                If ErrorString = "" Then
                    ErrorString = ge.LastError
                Else
                    ErrorString &= Environment.NewLine & ge.LastError
                End If
            End If
        Next
        Return valid
    End Function

    Public Overridable ReadOnly Property LastError() As String
        Get
            Return ""
        End Get
    End Property

    ''' <summary>Whether records that are in the database were removed.</summary>
    Public Overridable ReadOnly Property ExistingRowsRemoved() As Boolean
        Get
            Return False
        End Get
    End Property

    Public MustOverride ReadOnly Property RecordChangeXML() As String

    Public Overridable ReadOnly Property RecordChangeString() As String
        Get
            Return RecordChangeXML
        End Get
    End Property

#End Region

#Region "Load, save, search, sort and move"

    Public MustOverride Function Load() As Boolean

    Public MustOverride Function Save(ByRef ErrorString As String, ByVal TransactionID As String) As Boolean

    ''' <summary>The SQL that saves the sub-type's records, run in the parent's batch.</summary>
    Public MustOverride ReadOnly Property BatchSQL() As String

    ''' <summary>The position of the first record from StartPosition whose field compares true with the value, in Position (-1 if none).</summary>
    Public MustOverride Function FindPosition(ByVal Field As String, ByVal Value As String, ByVal Compare As ZalleviaCompare, ByRef Position As Integer, Optional ByVal CaseInsensitive As Boolean = False, Optional ByVal StartPosition As Integer = 0) As Boolean

    ''' <summary>Asks the user what to find and finds it; the choices come back in the ByRef arguments.</summary>
    Public MustOverride Function ShowFindGUI(ByRef Field As String, ByRef Position As Integer, Optional ByRef Value As String = "", Optional ByRef Compare As ZalleviaCompare = ZalleviaCompare.aoEquals, Optional ByRef CaseInsensitive As Boolean = False, Optional ByVal StartPosition As Integer = 0) As Boolean

    Public Overridable Sub Sort(ByVal Field As String)
        Sort(Field, ZalleviaSortDirection.adAscending)
    End Sub

    Public MustOverride Sub Sort(ByVal Field As String, ByVal Direction As ZalleviaSortDirection)

    Public Overridable Sub MoveObject(ByVal CurPos As Integer, ByVal NewPos As Integer)
        MoveObject(CurPos, NewPos, ZalleviaMoveObjectOptions.aoReference)
    End Sub

    Public MustOverride Sub MoveObject(ByVal CurPos As Integer, ByVal NewPos As Integer, ByVal MoveOption As ZalleviaMoveObjectOptions)

#End Region

End Class

''' <summary>
''' The sub-types of an entity object, keyed by name without regard to case.
''' </summary>
Public Class ZalleviaSubTypes
    Implements IEnumerable

    Private ReadOnly m_SubTypes As New Collection

    ''' <param name="GE">The entity object the sub-types belong to.</param>
    Public Sub New(ByVal GE As MitaNexBase)
    End Sub

    Public Sub Add(ByVal SubType As ZalleviaSubTypeBase, ByVal Key As String)
        m_SubTypes.Add(SubType, Key)
    End Sub

    Public ReadOnly Property Count() As Integer
        Get
            Return m_SubTypes.Count
        End Get
    End Property

    ''' <summary>The position (from 1) of the named sub-type, or -1.</summary>
    Public Function IndexOf(ByVal Name As String) As Integer
        For i As Integer = 1 To m_SubTypes.Count
            If String.Compare(CType(m_SubTypes(i), ZalleviaSubTypeBase).Name, Name, True) = 0 Then Return i
        Next
        Return -1
    End Function

    ''' <summary>The named sub-type, or Nothing.</summary>
    Default Public ReadOnly Property Item(ByVal Name As String) As ZalleviaSubTypeBase
        Get
            If Name Is Nothing OrElse Not m_SubTypes.Contains(Name) Then Return Nothing
            Return CType(m_SubTypes(Name), ZalleviaSubTypeBase)
        End Get
    End Property

    ''' <summary>Saves the sub-types in order and stops at the first that fails.</summary>
    Public Function Save(ByRef ErrorString As String, ByVal TransactionID As String) As Boolean
        For Each subType As ZalleviaSubTypeBase In m_SubTypes
            If Not subType.Save(ErrorString, TransactionID) Then Return False
        Next
        Return True
    End Function

    ''' <summary>The sub-types' batch SQL, one after another.</summary>
    Public ReadOnly Property BatchSQL() As String
        Get
            Dim batches As New List(Of String)
            For Each subType As ZalleviaSubTypeBase In m_SubTypes
                If subType.BatchSQL <> "" Then batches.Add(subType.BatchSQL)
            Next
            Return String.Join(Environment.NewLine, batches)
        End Get
    End Property

    ''' <summary>Whether any sub-type lost records that are in the database.</summary>
    Public ReadOnly Property ExistingRowsDeleted() As Boolean
        Get
            For Each subType As ZalleviaSubTypeBase In m_SubTypes
                If subType.ExistingRowsRemoved Then Return True
            Next
            Return False
        End Get
    End Property

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return m_SubTypes.GetEnumerator()
    End Function
End Class
