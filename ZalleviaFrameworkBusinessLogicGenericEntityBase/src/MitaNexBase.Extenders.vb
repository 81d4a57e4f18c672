Partial Public MustInherit Class MitaNexBase

    ''' <summary>
    ''' One extender of a record: a record of an extender entity linked to the parent record
    ''' through the extender's parent link field. The subclass makes the extender's entity object.
    ''' </summary>
    Public MustInherit Class ExtenderInstanceBase

        Private ReadOnly m_ParentGE As MitaNexBase
        Private ReadOnly m_MetaData As ExtenderEntityMetaData
        Private m_ExtenderGE As MitaNexBase

        Protected Sub New(ByVal ExtenderGE As MitaNexBase, ByVal ParentGE As MitaNexBase, ByVal MetaData As ExtenderEntityMetaData)
            m_ExtenderGE = ExtenderGE
            m_ParentGE = ParentGE
            m_MetaData = MetaData
        End Sub

        Public ReadOnly Property ParentGE() As MitaNexBase
            Get
                Return m_ParentGE
            End Get
        End Property

        Public ReadOnly Property MetaData() As ExtenderEntityMetaData
            Get
                Return m_MetaData
            End Get
        End Property

        ''' <summary>The extender's entity object, made on first use.</summary>
        Public ReadOnly Property ExtenderGE() As MitaNexBase
            Get
                If m_ExtenderGE Is Nothing Then m_ExtenderGE = GetExtenderGE()
                Return m_ExtenderGE
            End Get
        End Property

        Public ReadOnly Property ExtenderGELoaded() As Boolean
            Get
                Return m_ExtenderGE IsNot Nothing
            End Get
        End Property

        Public Overridable ReadOnly Property DataAction() As IZalleviaDataAction
            Get
                Return m_ParentGE.DataAction
            End Get
        End Property

        Public Overridable ReadOnly Property ExtenderEntityLevelMetaData() As EntityLevelMetaData
            Get
                Return MetadataSingleton.Instance().EntityMetaData(m_MetaData.Entity, m_ParentGE.UserCredentials)
            End Get
        End Property

        ''' <summary>The extender record of the parent record.</summary>
        Protected Overridable Function GetExtenderGE() As MitaNexBase
            Return GetExtenderGE(GetExtenderRecordID())
        End Function

        ''' <summary>The extender entity object of this record ID (-1 for a new record).</summary>
        Protected MustOverride Function GetExtenderGE(ByVal ExtenderRecordID As Long) As MitaNexBase

        ''' <summary>Whether the extender applies to the parent record; without a filter rule it does.</summary>
        Protected Overridable Function ExecuteFilterRule() As Boolean
            Return True
        End Function

        ''' <summary>
        ''' The ID of the extender record whose parent link field holds the parent's record ID;
        ''' -1 when the parent is not saved, the extender has no link field or there is no such
        ''' record.
        ''' </summary>
        Protected Function GetExtenderRecordID() As Long
            If m_ParentGE.RecordID <= 0 Then Return -1
            Dim md As EntityLevelMetaData = ExtenderEntityLevelMetaData
            Dim linkField As String = m_MetaData.GetExtenderEntityParentLinkField(md)
            If String.IsNullOrEmpty(linkField) Then Return -1
            Dim id As Object = DataAction.ExecuteScalar("SELECT ID FROM " & md.BaseDatabase & ".." & md.BaseView & " WHERE [" & linkField.Replace("]", "]]") & "] = " & m_ParentGE.RecordID.ToString())
            If IsNumeric(id) Then Return CLng(id)
            Return -1
        End Function

        ''' <summary>
        ''' Saves the extender record, linked to the parent record, when it was made and applies to
        ''' the parent; True when there is nothing to save.
        ''' </summary>
        Public Function SaveExtenderObject(ByVal AllowGUI As Boolean, ByRef ErrorString As String, ByVal TransactionID As String) As Boolean
            If Not ExtenderGELoaded OrElse Not ExecuteFilterRule() Then Return True
            Dim linkField As String = m_MetaData.GetExtenderEntityParentLinkField(ExtenderEntityLevelMetaData)
            If Not String.IsNullOrEmpty(linkField) Then m_ExtenderGE.SetValue(linkField, m_ParentGE.RecordID)
            Return m_ExtenderGE.Save(AllowGUI, ErrorString, TransactionID)
        End Function
    End Class

    ''' <summary>
    ''' The extenders of a record in order, at positions 0 to Count - 1. A subclass adds and
    ''' removes them.
    ''' </summary>
    Public Class ExtenderObjectListBase

        Private ReadOnly m_Instances As New List(Of ExtenderInstanceBase)

        Public Sub New()
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return m_Instances.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As ExtenderInstanceBase
            Get
                Return m_Instances(Index)
            End Get
        End Property

        Protected Sub DoAdd(ByVal Instance As ExtenderInstanceBase)
            m_Instances.Add(Instance)
        End Sub

        Protected Sub DoRemove(ByVal Instance As ExtenderInstanceBase)
            m_Instances.Remove(Instance)
        End Sub

        Protected Sub DoClear()
            m_Instances.Clear()
        End Sub
    End Class

End Class
