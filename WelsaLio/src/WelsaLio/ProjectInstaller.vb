Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.ServiceProcess

Namespace WelsaLio
''' <summary>
''' Run by InstallUtil: installs the service under the name the client looks for. The account is
''' a user with no name or password set, so the installer asks for the credentials.
''' </summary>
<RunInstaller(True)> _
Public Class ProjectInstaller
    Inherits Installer

    Friend WithEvents ServiceProcessInstaller1 As New ServiceProcessInstaller
    Friend WithEvents ServiceInstaller1 As New ServiceInstaller

    Public Sub New()
        MyBase.New()
        ServiceProcessInstaller1.Account = ServiceAccount.User
        ServiceProcessInstaller1.Username = Nothing
        ServiceProcessInstaller1.Password = Nothing
        ServiceInstaller1.ServiceName = "SelneVik"
        ServiceInstaller1.DisplayName = "SelneVik"
        ServiceInstaller1.StartType = ServiceStartMode.Automatic
        Installers.AddRange(New Installer() {ServiceProcessInstaller1, ServiceInstaller1})
    End Sub
End Class
End Namespace
