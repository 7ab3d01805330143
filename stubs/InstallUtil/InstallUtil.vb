' Stand-in for the .NET Framework's InstallUtil.exe, which registers a service with the Windows
' service control manager. This one runs the assembly's installer class (RunInstaller) to learn
' the service's name and records that service as installed for the ServiceController stand-in,
' or with /u stops it and removes the record. It asks for no credentials.
Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.IO
Imports System.Reflection

Module InstallUtil
    Function Main(ByVal args As String()) As Integer
        Dim bUninstall As Boolean = False
        Dim sAssembly As String = ""
        For Each sArg As String In args
            If sArg.ToLower() = "/u" Or sArg.ToLower() = "-u" Then
                bUninstall = True
            Else
                sAssembly = Path.GetFullPath(sArg.Replace("\"c, Path.DirectorySeparatorChar))
            End If
        Next
        Try
            For Each t As Type In Assembly.LoadFrom(sAssembly).GetTypes()
                Dim attr As RunInstallerAttribute = CType(Attribute.GetCustomAttribute(t, GetType(RunInstallerAttribute)), RunInstallerAttribute)
                If attr Is Nothing OrElse Not attr.RunInstaller Then Continue For
                Dim oInstaller As Installer = CType(Activator.CreateInstance(t), Installer)
                For Each oChild As Object In oInstaller.Installers
                    If oChild.GetType().Name <> "ServiceInstaller" Then Continue For
                    Dim sName As String = oChild.ServiceName
                    If bUninstall Then
                        Dim controller As New ServiceProcess.ServiceController
                        controller.ServiceName = sName
                        Try
                            controller.Stop()
                        Catch ex As Exception
                        End Try
                        File.Delete(ServiceProcess.ServiceController.RecordPath(sName, ".service"))
                        Console.WriteLine("Service " & sName & " was removed.")
                    Else
                        File.WriteAllText(ServiceProcess.ServiceController.RecordPath(sName, ".service"), sAssembly)
                        Console.WriteLine("Service " & sName & " was installed: " & sAssembly)
                    End If
                Next
            Next
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine(ex.ToString())
            Return 1
        End Try
    End Function
End Module
