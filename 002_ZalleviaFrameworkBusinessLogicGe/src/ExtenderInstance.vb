Imports Zallevia.Framework.BusinessLogic.FilterRules
Imports Zallevia.Framework.ExceptionManagement

Public Class ExtenderInstance
    Inherits MitaNexBase.ExtenderInstanceBase

    Sub New(ByVal ExtenderGE As MitaNexBase, ByVal ParentGE As MitaNexBase, ByVal MetaData As ExtenderEntityMetaData)
        MyBase.New(ExtenderGE, ParentGE, MetaData)

    End Sub

    Protected Overrides Function GetExtenderGE() As MitaNexBase
        ' -1 tells the overload to take the record ID from the base class.
        Return GetExtenderGE(-1)

    End Function

    Protected Overrides Function GetExtenderGE(ByVal ExtenderRecordID As Long) As MitaNexBase

        ' Return Value
        Dim ExtenderGE As MitaNexBase
        Try
            ' Only -1 triggers the lookup. Any other value, including 0, is used as given.
            If ExtenderRecordID = -1 Then
                ExtenderRecordID = MyBase.GetExtenderRecordID()
            End If
            ' ParentGE must be an MitaNex. A failed cast or lookup is published, and the
            ' method returns Nothing instead of throwing.
            ExtenderGE = DirectCast(ParentGE, MitaNex).Application.GetEntityObject(MetaData.Entity, ExtenderRecordID)
        Catch Ex As Exception

            ' Error
            Zallevia.Framework.ExceptionManagement.ExceptionManager.Publish(Ex)
            ' Set the return value
            ExtenderGE = Nothing

        End Try
        ' Return
        Return ExtenderGE

    End Function

    ''' <summary>
    ''' Executes the filter rule and returns the determined state of whether the extender instance should be active or not.
    ''' </summary>
    ''' <returns>True/False.</returns>
    ''' <remarks>True if the extender instance is to be considered active, False otherwise.</remarks>
    Protected Overrides Function ExecuteFilterRule() As Boolean
        Try
            ' The cache is configured with the parent's application and data action before the
            ' rule is fetched, so the rule is resolved in that context.
            FilterRuleCache.Config(CType(Me.ParentGE, MitaNex).Application, CType(CType(Me.ParentGE, MitaNex).DataAction, Zallevia.Framework.DataServices.DataAction))
            ' this pattern uses the invocation of the filter rule to determine if the extender is active for this particular instance.
            Dim FilterRuleEntityInstanceCol As New List(Of FilterRuleEntityInstance)
            FilterRuleEntityInstanceCol.Add(New FilterRuleEntityInstance())
            ' The rule is evaluated against exactly one instance: a snapshot row of the
            ' parent's current field values.
            FilterRuleEntityInstanceCol(0).InstanceData = GetDataRowFromGE(ParentGE)
            FilterRuleEntityInstanceCol(0).Name = ParentGE.EntityName & StringDecoder.Decode("ᒉᒭᓊᓝᓊ")
            ' Any exception is published and the extender is treated as inactive.
            Return FilterRuleCache.GetFilterRule(MetaData.FilterRuleID, False).Evaluate(FilterRuleEntityInstanceCol)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Columns are added by name only, so each column is of type String. Two fields with the
    ''' same name make Columns.Add throw DuplicateNameException, and that exception propagates
    ''' to the caller.
    ''' </summary>
    Protected Overridable Function GetDataRowFromGE(ByVal GE As MitaNexBase) As DataRow
        Dim Dt As New DataTable

        Dim Field As ZalleviaDataFieldBase
        For Each Field In GE.Fields
            Dt.Columns.Add(Field.Name)
        Next

        Dim Dr As DataRow = Dt.NewRow()
        Dim FieldToCopy As ZalleviaDataFieldBase
        For Each FieldToCopy In GE.Fields
            Dr(FieldToCopy.Name) = FieldToCopy.Value
        Next
        ' Adding the row attaches it to its table, so the returned row is not detached.
        Dt.Rows.Add(Dr)

        Return Dr

    End Function

    Public Overrides ReadOnly Property DataAction() As Zallevia.Framework.DataServices.IZalleviaDataAction
        Get
            Return CType(ParentGE, MitaNex).DataAction
        End Get
    End Property

    Public Overrides ReadOnly Property ExtenderEntityLevelMetaData() As EntityLevelMetaData
        Get
            Return CType(ParentGE, MitaNex).Application.Entity(MetaData.Entity).EntityMetaData
        End Get
    End Property
End Class
