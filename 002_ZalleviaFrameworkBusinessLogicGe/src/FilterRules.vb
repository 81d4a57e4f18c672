Imports Zallevia.Framework.Application
Imports Zallevia.Framework.DataServices

Namespace Global.Zallevia.Framework.BusinessLogic.FilterRules

    ''' <summary>
    ''' The filter rules an extender's activation is decided by, one object per rule ID. The rules'
    ''' conditions are not held on this client, so a rule lets every instance through.
    ''' </summary>
    Public NotInheritable Class FilterRuleCache
        Private Shared s_Application As ZalleviaApplication
        Private Shared s_DataAction As DataAction
        Private Shared ReadOnly s_Rules As New Dictionary(Of Long, FilterRule)

        Private Sub New()
        End Sub

        ''' <summary>The application and data action the rules are read with.</summary>
        Public Shared Sub Config(ByVal Application As ZalleviaApplication, ByVal DataAction As DataAction)
            s_Application = Application
            s_DataAction = DataAction
        End Sub

        ''' <summary>The rule of this ID; Refresh makes it anew.</summary>
        Public Shared Function GetFilterRule(ByVal FilterRuleID As Long, ByVal Refresh As Boolean) As FilterRule
            SyncLock s_Rules
                Dim rule As FilterRule = Nothing
                If Refresh OrElse Not s_Rules.TryGetValue(FilterRuleID, rule) Then
                    rule = New FilterRule(FilterRuleID)
                    s_Rules(FilterRuleID) = rule
                End If
                Return rule
            End SyncLock
        End Function
    End Class

    Public Class FilterRule
        Private ReadOnly m_ID As Long

        Public Sub New(ByVal ID As Long)
            m_ID = ID
        End Sub

        Public ReadOnly Property ID() As Long
            Get
                Return m_ID
            End Get
        End Property

        ''' <summary>Whether the instances pass the rule.</summary>
        Public Function Evaluate(ByVal Instances As List(Of FilterRuleEntityInstance)) As Boolean
            Return True
        End Function
    End Class

    ''' <summary>One named row of data a filter rule is evaluated against.</summary>
    Public Class FilterRuleEntityInstance
        Public Property Name() As String
        Public Property InstanceData() As DataRow
    End Class

End Namespace
