Imports System.Runtime.Serialization
Imports Zallevia.Framework.ExceptionManagement

''' <summary>
''' Base of the generic entity's exceptions.
''' </summary>
<Serializable()> _
Public Class MitaNexException
    Inherits BaseApplicationException

    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub

    Public Sub New(ByVal Message As String, ByVal InnerException As Exception)
        MyBase.New(Message, InnerException)
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class

''' <summary>
''' Thrown when a field that the entity object does not have is set or sorted on.
''' </summary>
<Serializable()> _
Public Class ZalleviaDataFieldDoesNotExistException
    Inherits MitaNexException

    Public Sub New(ByVal Entity As String, ByVal FieldName As String)
        MyBase.New(String.Format("The field {1} does not exist on entity {0}.", Entity, FieldName))
    End Sub

    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class
