Imports Zallevia.Framework.DataServices

Namespace Global.Zallevia.Framework.BusinessLogic.ProcessPipeline

    ''' <summary>
    ''' Hands an entity object's events to the process pipeline. No pipeline processes are
    ''' configured on this client, so every event and validation event passes.
    ''' </summary>
    Public Class ZalleviaEventFire
        Private ReadOnly m_UserCredentials As UserCredentials

        Public Sub New(ByVal UserCredentials As UserCredentials)
            m_UserCredentials = UserCredentials
        End Sub

        ''' <summary>True when the event may go on; otherwise ErrorString says why.</summary>
        Public Function FireEntityEvent(ByVal EventName As String, ByVal GE As Zallevia.Framework.BusinessLogic.GenericEntity.MitaNexBase, ByRef ErrorString As String) As Boolean
            Return True
        End Function

        ''' <summary>True when the record passes the event's validation; otherwise ValidationMessage says why.</summary>
        Public Function FireEntityValidationEvent(ByVal EventName As String, ByVal GE As Zallevia.Framework.BusinessLogic.GenericEntity.MitaNexBase, ByRef ValidationMessage As String) As Boolean
            Return True
        End Function
    End Class

End Namespace
