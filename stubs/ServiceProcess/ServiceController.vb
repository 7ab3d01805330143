' Stand-in for the Windows service control manager (System.ServiceProcess.ServiceController), which
' Mono does not implement. Here mono-service runs a service. The InstallUtil stand-in records an
' installed service as a file <name>.service, holding the service's exe, in the folder "services"
' under the local application data folder. An installed service is Running while the mono-service
' process named in its lock file <name>.lock lives, else Stopped; one that is not installed throws
' on Status, as on Windows.
Imports System.IO

Namespace System.ServiceProcess

    Public Enum ServiceControllerStatus
        Stopped = 1
        Running = 4
    End Enum

    Public Class ServiceController
        Public Property ServiceName As String = ""

        Friend Shared Function RecordPath(ByVal sServiceName As String, ByVal sExtension As String) As String
            Dim sFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "services")
            Directory.CreateDirectory(sFolder)
            Return Path.Combine(sFolder, sServiceName & sExtension)
        End Function

        Public ReadOnly Property Status As ServiceControllerStatus
            Get
                If Not File.Exists(RecordPath(ServiceName, ".service")) Then
                    Throw New InvalidOperationException("Service " & ServiceName & " was not found on computer '.'.")
                End If
                If ProcessId() > 0 Then Return ServiceControllerStatus.Running
                Return ServiceControllerStatus.Stopped
            End Get
        End Property

        ''' <summary>
        ''' The id of the live mono-service process of this service, else 0.
        ''' </summary>
        Private Function ProcessId() As Integer
            Try
                Dim iPid As Integer = Integer.Parse(File.ReadAllText(RecordPath(ServiceName, ".lock")).Trim())
                If Not Diagnostics.Process.GetProcessById(iPid).HasExited Then Return iPid
            Catch ex As Exception
            End Try
            Return 0
        End Function

        Public Sub Start()
            If Status = ServiceControllerStatus.Running Then Throw New InvalidOperationException("Service " & ServiceName & " is already running.")
            Dim sExe As String = File.ReadAllText(RecordPath(ServiceName, ".service")).Trim()
            File.Delete(RecordPath(ServiceName, ".lock"))
            Dim info As New Diagnostics.ProcessStartInfo("mono-service", "-l:""" & RecordPath(ServiceName, ".lock") & """ -d:""" & Path.GetDirectoryName(sExe) & """ """ & sExe & """")
            info.UseShellExecute = False
            Diagnostics.Process.Start(info).WaitForExit()
        End Sub

        ''' <summary>
        ''' Ends the service with SIGTERM, so that its OnStop runs, and waits for it to exit.
        ''' </summary>
        Public Sub [Stop]()
            Dim iPid As Integer = ProcessId()
            If Status <> ServiceControllerStatus.Running Then Throw New InvalidOperationException("Service " & ServiceName & " is not running.")
            Diagnostics.Process.Start("kill", "-TERM " & iPid).WaitForExit()
            Diagnostics.Process.GetProcessById(iPid).WaitForExit(30000)
        End Sub
    End Class

End Namespace
