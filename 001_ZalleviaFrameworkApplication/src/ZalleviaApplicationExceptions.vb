Imports System.Runtime.Serialization
Imports Zallevia.Framework.ExceptionManagement

''' <summary>
''' Base of the exceptions of the application part. The project imports ValroVanException and the
''' other ValroVan*Exception names as aliases of this family.
''' </summary>
<Serializable()> _
Public Class ZalleviaApplicationException
    Inherits BaseApplicationException

    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub

    Public Sub New(ByVal Message As String, ByVal InnerException As Exception)
        MyBase.New(Message, InnerException)
    End Sub

    ''' <summary>
    ''' Called by the runtime's formatter when a serialized exception is rebuilt; it restores the
    ''' base class's fields from the stored data.
    ''' </summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub
End Class

''' <summary>
''' SerializableAttribute is not inherited, so each derived exception carries it again to be
''' serializable like its base.
''' </summary>
<Serializable()> _
Public Class ZalleviaApplicationInvalidEntityException
    Inherits ZalleviaApplicationException

    ''' <summary>
    ''' The message text is built by Constants.InvalidEntityMessage from the entity name alone.
    ''' </summary>
    Public Sub New(ByVal EntityName As String)
        MyBase.New(Constants.InvalidEntityMessage(EntityName))
    End Sub
End Class

<Serializable()> _
Public Class ZalleviaApplicationInvalidCommandStringException
    Inherits ZalleviaApplicationException

    Public Sub New(ByVal CommandString As String)
        MyBase.New(Constants.InvalidCommandString(CommandString))
    End Sub
End Class

<Serializable()> _
Public Class ZalleviaApplicationInvalidCommandTypeException
    Inherits ZalleviaApplicationException

    Public Sub New(ByVal CommandType As String)
        MyBase.New(Constants.InvalidCommandType(CommandType))
    End Sub
End Class

<Serializable()> _
Public Class ZalleviaApplicationInvalidViewException
    Inherits ZalleviaApplicationException

    ''' <summary>
    ''' The view ID reaches the caller only inside the message, through
    ''' Constants.InvalidViewIDMessage.
    ''' </summary>
    Public Sub New(ByVal ViewID As Long)
        MyBase.New(Constants.InvalidViewIDMessage(ViewID))
    End Sub
End Class

<Serializable()> _
Public Class ZalleviaApplicationEntityPermissionsRetrievalException
    Inherits ZalleviaApplicationException

    ''' <summary>
    ''' The message carries both the entity name and the user ID, as formatted by
    ''' Constants.EntityPermissionsRetrievalFailureMessage.
    ''' </summary>
    Public Sub New(ByVal EntityName As String, ByVal ZalleviaUserID As Long)
        MyBase.New(Constants.EntityPermissionsRetrievalFailureMessage(EntityName, ZalleviaUserID))
    End Sub
End Class

<Serializable()> _
Public Class ZalleviaEntityDependencyGetFailureException
    Inherits ZalleviaApplicationException

    ''' <summary>
    ''' Unlike its siblings it takes the message as given and keeps the failure that caused it as
    ''' InnerException.
    ''' </summary>
    Public Sub New(ByVal Message As String, ByVal InnerException As Exception)
        MyBase.New(Message, InnerException)
    End Sub
End Class
