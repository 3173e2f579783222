' Stand-in for Windows' service controller (System.ServiceProcess), whose Status Mono on Linux
' does not implement. It holds only what CcmNotify calls: a service counts as running while a
' process of its name runs.
Imports System.IO

Namespace Global.System.ServiceProcess

    Public Enum ServiceControllerStatus
        Stopped = 1
        Running = 4
    End Enum

    Public Class ServiceController

        Private ReadOnly msServiceName As String

        Public Sub New(ByVal name As String)
            msServiceName = name
        End Sub

        Public ReadOnly Property Status As ServiceControllerStatus
            Get
                If Global.System.Diagnostics.Process.GetProcessesByName(msServiceName).Length > 0 Then
                    Return ServiceControllerStatus.Running
                End If
                ' Mono names another Mono process after the runtime (mono-sgen), so the command
                ' lines are read too: "mono CcmService.exe" runs the service CcmService.
                If Directory.Exists("/proc") Then
                    For Each sProcessDir As String In Directory.GetDirectories("/proc")
                        Try
                            For Each sArg As String In File.ReadAllText(sProcessDir & "/cmdline").Split(ChrW(0))
                                If Path.GetFileName(sArg) = msServiceName & ".exe" Then Return ServiceControllerStatus.Running
                            Next
                        Catch pEx As IOException
                            ' Not a process, or one that has just ended.
                        Catch pEx As UnauthorizedAccessException
                        End Try
                    Next
                End If
                Return ServiceControllerStatus.Stopped
            End Get
        End Property

    End Class

End Namespace
