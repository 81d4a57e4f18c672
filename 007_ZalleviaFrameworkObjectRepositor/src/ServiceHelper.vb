' Brings a Windows service to the running state, optionally sends it a control code, and for codes
' of 128 or more can block until a named file disappears. The single function opens a controller,
' resumes or starts the service, waits for Running, sends the code, then polls the file system
' every 50 milliseconds. Any exception, including the timeout, is published through the exception
' manager and turned into a False result.
Imports System.ServiceProcess
Imports ServiceController = WindowsHost.ServiceController
Imports Zallevia.Framework.ExceptionManagement
Imports Zallevia.Framework.AttributeManagement.Exceptions
Imports System.IO.File

Module ServiceHelper
    ' Sends a command to the service
    Public Function ControlService(ByVal ServiceName As String, ByVal command As Integer, ByVal WaitForFileRefresh As Boolean, ByVal FileName As String) As Boolean
        Dim svcRepositoryService As ServiceController

        Try
            svcRepositoryService = New ServiceController(ServiceName)
            ' A paused service is continued, and any other service that is not running or starting
            ' is started, before the command is sent.
            If svcRepositoryService.Status = ServiceControllerStatus.Paused Then
                svcRepositoryService.Continue()
            ElseIf (svcRepositoryService.Status <> ServiceControllerStatus.Running) And _
             (svcRepositoryService.Status <> ServiceControllerStatus.StartPending) Then
                svcRepositoryService.Start()
            End If
            svcRepositoryService.WaitForStatus(ServiceControllerStatus.Running)

            Select Case command
                ' The service was already brought to Running above, so code 0 only refreshes the
                ' status and starts the service again if needed.
                Case 0
                    ' start the service
                    svcRepositoryService.Refresh()
                    If svcRepositoryService.Status <> ServiceControllerStatus.Running Then
                        svcRepositoryService.Start()
                    End If

                ' Codes outside 0 to 255 send nothing, yet still reach the file wait and can
                ' return True.
                Case 1 To 255
                    svcRepositoryService.ExecuteCommand(command)

            End Select

            If command >= 128 Then
                If WaitForFileRefresh Then
                    If FileName.Length > 0 Then
                        Dim Start As Long = DateTime.Now.Ticks
                        ' The loop ends as soon as the file is gone, and is skipped at once if it
                        ' never existed.
                        While Exists(FileName)
                            System.Threading.Thread.Sleep(50)
                            ' Ticks are 100 ns, so 300000000 ticks is 30 seconds.
                            If DateTime.Now.Ticks - Start > 300000000 Then
                                ' wait for 30 seconds, then give up
                                Throw New AttributeManagerConfigurationException(StringDecoder.Decode("ᒽᓑᓎᒉᒸᓋᓓᓎᓌᓝᒉᒻᓎᓙᓘᓜᓒᓝᓘᓛᓢᒉᒼᓎᓛᓟᓒᓌᓎᒉᒬᓘᓖᓖᓊᓗᓍᒉᒑ") & command.ToString() & StringDecoder.Decode("ᒒᒉᓝᓒᓖᓎᓍᒉᓘᓞᓝᒉᓖᓘᓗᓒᓝᓘᓛᓒᓗᓐᒉᓝᓑᓎᒉᓏᓒᓕᓎᒕᒉ") & FileName)
                            End If
                        End While
                    End If
                End If
            End If


            Return True
        Catch ex As Exception
            ' Log the error and return failure
            ExceptionManager.Publish(ex)
            Return False
        Finally
            ' The variable stays Nothing when the constructor throws, so Close is skipped then.
            If svcRepositoryService Is Nothing = False Then
                svcRepositoryService.Close()
            End If
        End Try

    End Function

End Module
