Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Windows.Forms
Imports DalbeTix

Public Class ClientTests

    ''' <summary>
    ''' A stand-in service on 127.0.0.1:24857: hands each command dictionary to answer and sends
    ''' back what it returns.
    ''' </summary>
    Private Function FakeService(ByVal answer As Func(Of Dictionary(Of String, Object), Dictionary(Of String, Object))) As TcpListener
        Dim listener As New TcpListener(IPAddress.Loopback, 24857)
        listener.Start()
        Dim t As New Threading.Thread(Sub()
                                          Try
                                              Do
                                                  Using client As TcpClient = listener.AcceptTcpClient()
                                                      Dim formatter As New BinaryFormatter With {.Binder = New DeserializationBinder()}
                                                      Dim dict = CType(formatter.Deserialize(client.GetStream()), Dictionary(Of String, Object))
                                                      formatter.Serialize(client.GetStream(), answer(dict))
                                                  End Using
                                              Loop
                                          Catch ex As Exception
                                          End Try
                                      End Sub)
        t.IsBackground = True
        t.Start()
        Return listener
    End Function

    Private Function ListItem(ByVal frm As SelneVik.frmSelneVikMain, ByVal sText As String) As ListViewItem
        Return frm.ListView1.Items.Cast(Of ListViewItem)().First(Function(li) li.Text = sText)
    End Function

    <Fact>
    Public Sub TheWindowOpensWithItsIconsAndTray()
        Dim frm = ShowMainForm()
        Assert.Equal("Evlarel SMART Monitor", frm.Text)
        Assert.Equal("Evlarel SMART Monitor", frm.NotifyIcon1.Text)
        Assert.Equal(5, frm.ilSmallImages.Images.Count)
        Assert.Equal(16, frm.Icon.Width)
        ' In the tray the window is hidden; Restore, a double-click on the icon and a click on the balloon bring it back.
        ' The tray still counts a hidden icon's window (Mono's is a Form) as shown, so the next minimise docks a new one.
        Dim frmTrayIcon As Form = Field(frm.NotifyIcon1, "window")
        For Each sHandler As String In {"RestoreToolStripMenuItem_Click", "NotifyIcon1_DoubleClick", "NotifyIcon1_BalloonTipClicked"}
            frm.Hide()
            frm.NotifyIcon1.Visible = True
            Dim hTrayIcon As IntPtr = frmTrayIcon.Handle
            Invoke(frm, sHandler, Nothing, EventArgs.Empty)
            Assert.True(frm.Visible)
            Assert.False(frm.NotifyIcon1.Visible)
            Assert.NotEqual(hTrayIcon, frmTrayIcon.Handle)
            Assert.Equal(FormWindowState.Normal, frm.WindowState)
        Next
        frm.Hide()
    End Sub

    <Fact>
    Public Sub StartingWithMinGoesOnToStartTheService()
        ' The program itself, with the service installed and stopped: a start that hangs never starts it.
        Environment.SetEnvironmentVariable("WMI_REPOSITORY", SampleRepository)
        Dim controller As New ServiceProcess.ServiceController With {.ServiceName = "SelneVik"}
        Dim sInstall As String = """" & Path.Combine(Application.StartupPath, "Service/InstallUtil.exe") & """ """ & Path.Combine(Application.StartupPath, "Service/WelsaLio.exe") & """"
        Diagnostics.Process.Start("mono", sInstall).WaitForExit()
        Dim client = Diagnostics.Process.Start("mono", """" & Path.Combine(Application.StartupPath, "SelneVik.exe") & """ -min")
        Try
            Dim until As Date = Now.AddSeconds(60)
            Do Until controller.Status = ServiceProcess.ServiceControllerStatus.Running OrElse Now > until
                Threading.Thread.Sleep(200)
            Loop
            Assert.Equal(ServiceProcess.ServiceControllerStatus.Running, controller.Status)
        Finally
            client.Kill()
            Diagnostics.Process.Start("mono", sInstall & " /u").WaitForExit()
        End Try
    End Sub

    <Fact>
    Public Sub FirstStartInstallsAndStartsTheServiceAndUninstallRemovesIt()
        Environment.SetEnvironmentVariable("WMI_REPOSITORY", SampleRepository)
        Dim controller As New ServiceProcess.ServiceController With {.ServiceName = "SelneVik"}
        Dim frm = ShowMainForm()
        Try
            Dim boxes = AnswerBoxes(Sub() Invoke(frm, "Init"), Function(box) "OK")
            Assert.Contains("PLEASE READ", boxes.Single())
            Assert.Equal(ServiceProcess.ServiceControllerStatus.Running, controller.Status)
            ' The service replays its history to the window.
            Dim until As Date = Now.AddSeconds(60)
            Do Until frm.ListView1.Items.Count > 0 OrElse Now > until
                Pump(200)
            Loop
            Assert.Equal("Pre-Failure", ListItem(frm, "00-010").SubItems(2).Text)

            AnswerBoxes(Sub() Invoke(frm, "UninstallServiceToolStripMenuItem_Click", Nothing, EventArgs.Empty), Function(box) "OK")
            Assert.Equal("Data collection service uninstalled", frm.ToolStripStatusLabel1.Text)
            Assert.Throws(Of InvalidOperationException)(Function() controller.Status)

            ' Installed but stopped: the next start starts it, with no box.
            Dim installer = Diagnostics.Process.Start("mono", """" & Path.Combine(Application.StartupPath, "Service/InstallUtil.exe") & """ """ & Path.Combine(Application.StartupPath, "Service/WelsaLio.exe") & """")
            installer.WaitForExit()
            Assert.Equal(ServiceProcess.ServiceControllerStatus.Stopped, controller.Status)
            Assert.Empty(AnswerBoxes(Sub() Invoke(frm, "StartService"), Function(box) "OK"))
            Assert.Equal(ServiceProcess.ServiceControllerStatus.Running, controller.Status)
        Finally
            Try
                controller.Stop()
            Catch ex As Exception
            End Try
            CType(Field(frm, "tcpListenerLocal"), TcpListener).Stop()
            CType(Field(frm, "thrdListenerLocal"), Threading.Thread).Abort()
            frm.Hide()
        End Try
    End Sub

    <Fact>
    Public Sub HistoryIsListedAndColouredAndTheIconsFollowTheAlarmState()
        Dim frm = ShowMainForm()
        ' In the tray, as when minimized.
        frm.NotifyIcon1.Visible = True
        frm.AddHistoryItem(SampleHistoryItem())
        Invoke(frm, "UpdateSMART")
        Dim failing As ListViewItem = ListItem(frm, "00-010")
        Assert.Equal("Pre-Failure", failing.SubItems(2).Text)
        Assert.Equal(Drawing.Color.LightCoral, failing.BackColor)
        Assert.Equal(4, failing.ImageIndex)
        Assert.Equal("OK", ListItem(frm, "CPU").SubItems(2).Text)
        Assert.Equal("52%", ListItem(frm, "CPU").SubItems(3).Text)
        Assert.Equal(32, frm.Icon.Width)
        Assert.Equal(32, frm.NotifyIcon1.Icon.Width)

        ' The same machine with the failing attribute ignored: back to OK.
        Dim alarms As New Collection
        Dim machineAlarms As New CustomMachineAlarms With {.MachineName = Environment.MachineName}
        machineAlarms.colAlarmSettings.Add(New AlarmSetting With {.UniqueID = failing.Name, .IgnoreAlarm = True}, failing.Name)
        alarms.Add(machineAlarms, Environment.MachineName)
        SetField(frm, "colCustomMachineAlarms", alarms)
        frm.AddHistoryItem(SampleHistoryItem(Now.AddMinutes(1)))
        Assert.Equal(16, frm.Icon.Width)
        Assert.Equal(16, frm.NotifyIcon1.Icon.Width)
        frm.Hide()
    End Sub

    <Fact>
    Public Sub ClickingAnAttributeChartsItsHistory()
        Dim frm = ShowMainForm()
        frm.AddHistoryItem(SampleHistoryItem(Now.AddMinutes(-1)))
        frm.AddHistoryItem(SampleHistoryItem())
        Invoke(frm, "UpdateSMART")
        Dim li As ListViewItem = ListItem(frm, "00-009")
        li.EnsureVisible()
        Dim pt As Drawing.Point = li.Bounds.Location + New Drawing.Size(5, 5)
        Invoke(frm, "ListView1_MouseClick", frm.ListView1, New MouseEventArgs(MouseButtons.Left, 1, pt.X, pt.Y, 0))
        Dim shown As String = frm.Chart1.FC.Text
        Assert.Contains("Physical Drive 0 Attribute 9 Power-On Hours", shown)
        Assert.Contains("Raw Word 1: 4500, 4500", shown)
        Assert.Contains("Raw Word 3: 0, 0", shown)
        ' An item without machine information still charts the drive attribute.
        frm.AddHistoryItem(New HistoryItem With {.MachineName = Environment.MachineName, .DriveInfo = New DriveInformation})
        Invoke(frm, "UpdateSMART")
        Assert.Contains("Raw Word 1: 4500, 4500, 4500", frm.Chart1.FC.Text)
        frm.Hide()
    End Sub

    <Fact>
    Public Sub ItemDetailsShowTheAttributeText()
        Dim frm = ShowMainForm()
        frm.AddHistoryItem(SampleHistoryItem())
        Invoke(frm, "UpdateSMART")
        frm.ContextMenuStripSMART.Tag = "00-010"
        Dim boxes = AnswerBoxes(Sub() Invoke(frm, "ItemDetailsToolStripMenuItem_Click", Nothing, EventArgs.Empty), Function(box) "OK")
        Assert.Contains("Details for attribute 00-010", boxes.Single())
        Assert.Contains("Count of retries of spin start attempts.", boxes.Single())
        frm.Hide()
    End Sub

    <Fact>
    Public Sub ACustomThresholdIsSavedSentToTheServiceAndApplied()
        Dim sent As New List(Of Dictionary(Of String, Object))
        Dim service = FakeService(Function(dict)
                                      sent.Add(dict)
                                      If dict.ContainsKey("GETCUSTOMMACHINEALARMS") Then Return New Dictionary(Of String, Object) From {{"CUSTOMMACHINEALARMS", ""}}
                                      Return New Dictionary(Of String, Object)
                                  End Function)
        Dim frm = ShowMainForm()
        Try
            frm.AddHistoryItem(SampleHistoryItem())
            Invoke(frm, "UpdateSMART")
            frm.ContextMenuStripSMART.Tag = "CPU"
            AnswerBoxes(Sub() Invoke(frm, "CustomAlarmDetailsToolStripMenuItem_Click", Nothing, EventArgs.Empty),
                        Function(box)
                            CType(box, DalbeTix.frmCustomAlarmSetting).numThreshold.Value = 60
                            Return "OK"
                        End Function)
            Dim saved As Collection = Utility.DeSerializeCustomAlarmSettings(My.Settings.CustomMachineAlarms)
            Assert.Equal(60, CType(CType(saved(Environment.MachineName), CustomMachineAlarms).colAlarmSettings("CPU"), AlarmSetting).CustomThreshold)
            Assert.Equal(My.Settings.CustomMachineAlarms, sent.Last()("CUSTOMMACHINEALARMS"))

            frm.AddHistoryItem(SampleHistoryItem(Now.AddMinutes(1)))
            Invoke(frm, "UpdateSMART")
            Assert.Equal("Advisory", ListItem(frm, "CPU").SubItems(2).Text)
            Assert.Equal("(60%)", ListItem(frm, "CPU").SubItems(5).Text)
        Finally
            service.Stop()
            frm.Hide()
        End Try
    End Sub

    <Fact>
    Public Sub TheCustomAlarmDialogStoresIgnoresAndRemovesSettings()
        Dim alarms As New Collection
        Using dlg As New DalbeTix.frmCustomAlarmSetting With {.colCustomMachineAlarms = alarms, .MachineName = "M", .AlarmUniqueID = "<SMART>DISK 0 ID 10"}
            AnswerBoxes(Sub() dlg.ShowDialog(), Function(box)
                                                   Assert.False(dlg.numThreshold.Enabled)
                                                   dlg.chkIgnoreAlarms.Checked = True
                                                   Return "OK"
                                               End Function)
        End Using
        Dim setting = CType(CType(alarms("M"), CustomMachineAlarms).colAlarmSettings("<SMART>DISK 0 ID 10"), AlarmSetting)
        Assert.True(setting.IgnoreAlarm)
        Assert.True(setting.SMARTAttribute)

        ' Use Defaults, then OK: the setting is gone and not made again.
        Using dlg As New DalbeTix.frmCustomAlarmSetting With {.colCustomMachineAlarms = alarms, .MachineName = "M", .AlarmUniqueID = "<SMART>DISK 0 ID 10"}
            AnswerBoxes(Sub() dlg.ShowDialog(), Function(box)
                                                   Assert.True(dlg.chkIgnoreAlarms.Checked)
                                                   dlg.Button3.PerformClick()
                                                   Return "OK"
                                               End Function)
        End Using
        Assert.Equal(0, CType(alarms("M"), CustomMachineAlarms).colAlarmSettings.Count)
    End Sub

    <Fact>
    Public Sub PreferencesAreFetchedEditedAndSentBack()
        Dim sent As New List(Of Dictionary(Of String, Object))
        Dim service = FakeService(Function(dict)
                                      sent.Add(dict)
                                      If dict.ContainsKey("GETSETTINGS") Then Return New Dictionary(Of String, Object) From {
                                          {"CHECKEVERYMINUTES", 5L}, {"ENTERPRISEADDRESS", "localhost"}, {"NUMBEROFSAMPLESTOKEEP", 20L},
                                          {"ONALARMSENDEMAIL", True}, {"EMAILADDRESS", "admin@localhost"}, {"EMAILSERVER", "localhost"},
                                          {"PING", "127.0.0.1|1|Loopback" & vbCrLf & "localhost|1|Local"}, {"WEB", ""}, {"PROCESS", "mono|Runtime"}}
                                      Return New Dictionary(Of String, Object)
                                  End Function)
        Dim frm = ShowMainForm()
        Try
            AnswerBoxes(Sub() Invoke(frm, "PreferencesToolStripMenuItem1_Click", Nothing, EventArgs.Empty),
                        Function(box)
                            Dim settings = CType(box, SelneVik.frmSettings)
                            Assert.Equal("localhost", settings.txtEnterpriseAddress.Text)
                            Assert.Equal(2, settings.txtPing.Lines.Length)
                            settings.numCheckEveryMinutes.Value = 12
                            settings.chkOnAlarmPlaySound.Checked = True
                            Return "OK"
                        End Function)
            Dim back = sent.Last()
            Assert.Equal(12L, back("CHECKEVERYMINUTES"))
            Assert.Equal(20L, back("NUMBEROFSAMPLESTOKEEP"))
            Assert.Equal("127.0.0.1|1|Loopback" & vbCrLf & "localhost|1|Local", back("PING"))
            Assert.True(My.Settings.OnAlarmPlaySound)

            ' Cancel leaves what the service sent.
            AnswerBoxes(Sub() Invoke(frm, "PreferencesToolStripMenuItem1_Click", Nothing, EventArgs.Empty),
                        Function(box)
                            CType(box, SelneVik.frmSettings).numCheckEveryMinutes.Value = 30
                            Return "Cancel"
                        End Function)
            Assert.Equal(5L, sent.Last()("CHECKEVERYMINUTES"))
        Finally
            service.Stop()
            frm.Hide()
        End Try
    End Sub

    <Fact>
    Public Sub AnAlarmPlaysTheSoundAndShowsTheBalloonWhenSwitchedOn()
        Dim frm = ShowMainForm()
        frm.AddHistoryItem(SampleHistoryItem())
        Invoke(frm, "timerProcessAlarms_Tick", Nothing, EventArgs.Empty)
        Assert.False(frm.timerAlarmSound.Enabled)
        Assert.Equal("", frm.NotifyIcon1.BalloonTipText)

        My.Settings.OnAlarmPlaySound = True
        My.Settings.OnAlarmShowMessage = True
        frm.AddHistoryItem(SampleHistoryItem(Now.AddMinutes(1)))
        Invoke(frm, "timerProcessAlarms_Tick", Nothing, EventArgs.Empty)
        Assert.True(frm.timerAlarmSound.Enabled)
        Assert.Equal("Evlarel SMART Alarm", frm.NotifyIcon1.BalloonTipText)
        Invoke(frm, "timerAlarmSound_Tick", Nothing, EventArgs.Empty)
        frm.timerAlarmSound.Enabled = False
        frm.Hide()
    End Sub

    <Fact>
    Public Sub HelpAboutShowsTheBox()
        Dim frm = ShowMainForm()
        Dim boxes = AnswerBoxes(Sub() Invoke(frm, "AboutToolStripMenuItem_Click", Nothing, EventArgs.Empty), Function(box) "OK")
        Assert.Contains("Evlarel SMART Monitor Version 3.4", boxes.Single())
        frm.Hide()
    End Sub
End Class
