Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.ServiceProcess
Imports DalbeTix

''' <summary>
''' xUnit facts that drive the service over loopback sockets. A started service listens on 24857.
''' Fake peers take port 24856 for the receiving app, and port 24857 only when the service listener
''' is not running. All tests share My.Settings and these fixed ports.
''' </summary>
Public Class ServiceTests

    ''' <summary>
    ''' Builds a handler for a fake peer. It keeps every HistoryItem it receives and answers every
    ''' object with Nothing.
    ''' </summary>
    Private Function ReceivedItems(ByVal received As List(Of HistoryItem)) As Func(Of Object, Object)
        Return Function(o As Object)
                   ' The handler runs on the peer's thread while the test reads the list, so both
                   ' sides go through a lock on the list.
                   SyncLock received
                       If TypeOf o Is HistoryItem Then received.Add(CType(o, HistoryItem))
                   End SyncLock
                   Return Nothing
               End Function
    End Function

    ''' <summary>
    ''' Starting the service alone must produce a first history item at the app port, with this
    ''' machine's name and the sample's Spin Retry Count pre-failure in its fingerprint. Each
    ''' lifecycle step must leave its own event log entry.
    ''' </summary>
    <Fact>
    Public Sub StartPauseContinueStopWriteTheirEntriesAndTheFirstCheckReachesTheClient()
        Dim received As New List(Of HistoryItem)
        Dim client As TcpListener = Peer(24856, ReceivedItems(received))
        Dim svc = NewService()
        Try
            StartService(svc)
            Assert.True(WaitFor(Function() Items(received).Length > 0))
            Assert.Equal(Environment.MachineName, Items(received)(0).MachineName)
            Assert.Contains("0,10,Spin Retry Count,Pre-Failure|", Items(received)(0).AlarmFingerprint)
            Invoke(svc, "OnPause")
            Invoke(svc, "OnContinue")
        Finally
            StopService(svc)
            client.Stop()
        End Try
        ' The log is read after StopService so that the "Stopped." entry is present.
        Dim log As String = EventLogText()
        For Each sEntry As String In {"Started.", "Paused.", "Continuing.", "Stopped."}
            Assert.Contains("Evlarel SMART Monitor " & sEntry, log)
        Next
    End Sub

    ''' <summary>
    ''' Calls CheckHardware directly, without starting the service. Each check appends one item to
    ''' colInboundHistoryItems, whose indexes start at 1.
    ''' </summary>
    <Fact>
    Public Sub HardwareCheckScoresTheReadingsAndFollowsAChange()
        Dim svc = NewService()
        Dim web As New HttpListener
        web.Prefixes.Add("http://127.0.0.1:24858/")
        web.Start()
        ' Only one BeginGetContext is issued, so exactly one request is answered, by closing the
        ' response with its default status.
        web.BeginGetContext(Sub(ar) web.EndGetContext(ar).Response.Close(), Nothing)
        My.Settings.Ping = "127.0.0.1|2|Loopback"
        My.Settings.Web = "http://127.0.0.1:24858/|5|Local page"
        ' Process entries are separated by vbCrLf. The running test process makes PROC1 OK, and
        ' the missing name makes PROC2 Advisory.
        My.Settings.Process = Diagnostics.Process.GetCurrentProcess().ProcessName & "|Runtime" & vbCrLf & "no-such-process|Missing"
        svc.CheckHardware()
        web.Stop()
        Dim item As HistoryItem = CType(svc.colInboundHistoryItems(1), HistoryItem)

        ' Loads of 45 and 50, 8 GB with 2 GB free, 45 of 80/90 degrees, 10 Mbit/s of 100.
        Assert.Equal(52, Attribute(item, "CPU").Value)
        Assert.Equal(25, Attribute(item, "RAM").Value)
        Assert.Equal(50, Attribute(item, "TEMP1").Value)
        Assert.Equal(11, Attribute(item, "TEMP1").Threshold)
        Assert.Equal(100, Attribute(item, "FAN1").Value)
        Assert.Equal(90, Attribute(item, "NET1").Value)
        Assert.Equal(30, Attribute(item, "DISK00").Value)
        Assert.Equal("OK", Attribute(item, "PING1").Status)
        Assert.Equal("OK", Attribute(item, "WEB1").Status)
        Assert.Equal("OK", Attribute(item, "PROC1").Status)
        Assert.Equal("Advisory", Attribute(item, "PROC2").Status)

        Dim disk As DriveInformation.PhysicalDisk = CType(item.DriveInfo.PhysicalDiskItems(1), DriveInformation.PhysicalDisk)
        Assert.Equal("SMP0001", disk.HardwareSerialNumber)
        Assert.Equal(6, disk.SMART.Count)
        Assert.True(disk.SMARTPreFailure)
        Assert.False(disk.SMARTAdvisory)
        Assert.True(item.HasSMARTPreFailure)
        ' Each fingerprint entry ends with "|". Drive entries list drive, attribute, name and
        ' status, while machine entries start with MACHINE and the attribute id. Here the drive
        ' entry comes first.
        Assert.Equal("0,10,Spin Retry Count,Pre-Failure|MACHINE,PROC2,Missing,Advisory|", item.AlarmFingerprint)

        ' A changed machine: one processor at 95, the disk nearly full, the adapter gone.
        Dim changed As String = Path.Combine(Path.GetTempPath(), "wmi-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(changed)
        For Each sFile As String In Directory.GetFiles(SampleRepository)
            File.Copy(sFile, Path.Combine(changed, Path.GetFileName(sFile)))
        Next
        File.WriteAllText(Path.Combine(changed, "Win32_Processor.txt"), "LoadPercentage=95")
        File.WriteAllText(Path.Combine(changed, "Win32_LogicalDisk.txt"), "DeviceID=C:" & vbLf & "Size=500000000000" & vbLf & "FreeSpace=10000000000")
        File.Delete(Path.Combine(changed, "Win32_NetworkAdapter.txt"))
        Environment.SetEnvironmentVariable("WMI_REPOSITORY", changed)
        ' The probe settings are emptied before the second check.
        My.Settings.Ping = ""
        My.Settings.Web = ""
        My.Settings.Process = ""
        svc.CheckHardware()
        item = CType(svc.colInboundHistoryItems(2), HistoryItem)
        Assert.Equal(5, Attribute(item, "CPU").Value)
        Assert.Equal("Advisory", Attribute(item, "DISK00").Status)
        ' The deleted adapter file shows up as an event attribute describing the adapter as
        ' disconnected.
        Assert.Equal("lo Disconnected", Attribute(item, "EVT1").Description)
        Assert.Contains("MACHINE,DISK00,Free disk space,Advisory|", item.AlarmFingerprint)
    End Sub

    <Fact>
    Public Sub SettingCommandsAreKeptAndReturnedButNotFromAnUntrustedAddress()
        Dim svc = NewService()
        Try
            StartService(svc)
            Dim values As New Dictionary(Of String, Object) From {
                {"CHECKEVERYMINUTES", 7L}, {"ENTERPRISEADDRESS", "localhost"}, {"FORWARDALL", True},
                {"FORWARDADVISORY", True}, {"FORWARDPREFAILURE", True}, {"FORWARDINGENTERPRISEADDRESS", "127.0.0.1"},
                {"NUMBEROFSAMPLESTOKEEP", 9L}, {"ALARMONNOCONTACT", True}, {"NOCONTACTALARMMINUTES", 11L},
                {"ONALARMSENDEMAIL", True}, {"EMAILADDRESS", "admin@localhost"}, {"EMAILSERVER", "localhost"},
                {"PING", "127.0.0.1|1|Loopback"}, {"WEB", "http://localhost/|1|Local"}, {"PROCESS", "mono|Runtime"}}
            ' All fifteen setting keys are sent in one trusted command. GETSETTINGS must return
            ' each value unchanged in value and type; for example, 7L must come back as a Long.
            Send(24857, values)
            Dim settings = Command("GETSETTINGS")
            For Each kvp In values
                Assert.Equal(kvp.Value, settings(kvp.Key))
            Next
            ' Seven minutes times 60000 gives 420000 ms on the live timer.
            Assert.Equal(7 * 60000.0, svc.Timer1.Interval)
            ' The value sent with GETSERVICECONFIG is not read by ProcessCommand.
            Dim config = Command("GETSERVICECONFIG", Environment.MachineName)
            Assert.Equal("localhost", config("ENTERPRISEADDRESS"))
            Assert.Equal(7L, config("CHECKEVERYMINUTES"))

            ' From an address that is neither this machine nor an enterprise address.
            Dim session As Object = Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(WelsaLio.TCPSession))
            session.GetType().GetField("_caller", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(session, svc)
            Dim answer = CType(Invoke(session, "ProcessCommand", New Dictionary(Of String, Object) From {{"CHECKEVERYMINUTES", 2L}, {"GETSETTINGS", Nothing}}, False), Dictionary(Of String, Object))
            Assert.Empty(answer)
            Assert.Equal(7L, My.Settings.CheckEveryMinutes)
        Finally
            StopService(svc)
        End Try
    End Sub

    <Fact>
    Public Sub MachineCommandsActOnTheKeptMachines()
        Dim received As New List(Of HistoryItem)
        Dim client As TcpListener = Peer(24856, ReceivedItems(received))
        Dim svc = NewService()
        Try
            StartService(svc)
            Dim me_ As String = Environment.MachineName
            ' Waits until the service has stored its own machine and sent exactly one item.
            Assert.True(WaitFor(Function() svc.colMachines.Contains(me_) AndAlso Items(received).Length = 1))

            Command("CHECKNOW")
            Assert.True(WaitFor(Function() Items(received).Length = 2))
            ' Asking for this machine's collection raises the received count from 2 to 4.
            Command("GETMACHINECOLLECTION", me_)
            Assert.True(WaitFor(Function() Items(received).Length = 4))

            Command("HIDESON", me_)
            Command("IGNOREALARMSON", me_)
            Dim status = CType(Command("GETMACHINECOLLECTIONSTATUS")("MACHINESTATUS-" & me_), MachineStatus)
            Assert.True(status.Hidden)
            Assert.True(status.IgnoreAlarms)
            Command("HIDESOFF", me_)
            Command("IGNOREALARMSOFF", me_)
            status = CType(Command("GETMACHINECOLLECTIONSTATUS")("MACHINESTATUS-" & me_), MachineStatus)
            Assert.False(status.Hidden)
            Assert.False(status.IgnoreAlarms)
            Command("HIDESON", me_)
            Command("HIDEOFFALL")
            Assert.False(CType(svc.colMachines(me_), Machine).Hidden)
            Assert.Equal(0, Command("GETFORWARDQUEUEDEPTH")("FORWARDQUEUEDEPTH"))

            ' A custom alarm sent by the client is kept, returned and applied by the next check.
            Dim alarms As New Collection
            Dim machineAlarms As New CustomMachineAlarms With {.MachineName = me_}
            machineAlarms.colAlarmSettings.Add(New AlarmSetting With {.UniqueID = "CPU", .CustomThreshold = 60}, "CPU")
            alarms.Add(machineAlarms, me_)
            Dim sAlarms As String = Utility.SerializeCustomAlarmSettings(alarms)
            Command("CUSTOMMACHINEALARMS", sAlarms)
            Assert.Equal(sAlarms, Command("GETCUSTOMMACHINEALARMS")("CUSTOMMACHINEALARMS"))
            Assert.Equal(sAlarms, My.Settings.CustomMachineAlarms)
            Command("CHECKNOW")
            Assert.True(WaitFor(Function() Items(received).Length = 5))
            Assert.Equal("Advisory", Attribute(Items(received)(4), "CPU").Status)

            ' After the command returns, the machine is gone from the service's collection.
            Command("REMOVEMACHINE", me_)
            Assert.False(svc.colMachines.Contains(me_))
        Finally
            StopService(svc)
            client.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' An item from a second machine is refused with an event log entry and is not kept.
    ''' LICENSEDNUMBEROFCLIENTS stores 0 as sent, with no lower bound.
    ''' </summary>
    <Fact>
    Public Sub HistoryFromAnotherMachinePastTheLicensedNumberIsRefused()
        Dim svc = NewService()
        Try
            StartService(svc)
            Assert.True(WaitFor(Function() svc.colMachines.Contains(Environment.MachineName)))
            Dim item As New HistoryItem With {.MachineName = "OTHERMACHINE", .DriveInfo = New DriveInformation, .MachineInfo = New MachineInformation}
            item.CalcAlarmFingerprint()
            Send(24857, item)
            Assert.True(WaitFor(Function() EventLogText().Contains("Number of clients exceeds licensed number of clients.")))
            Assert.False(svc.colMachines.Contains("OTHERMACHINE"))

            Command("LICENSEDNUMBEROFCLIENTS", 0L)
            Assert.Equal(0L, My.Settings.LicensedNumberOfClients)
        Finally
            StopService(svc)
        End Try
    End Sub

    ''' <summary>
    ''' With two samples kept, four items are stamped at +0, +1, +2 and -1 minutes. Only two remain,
    ''' the later one at +2. The -1 item is older than the newest and is skipped.
    ''' </summary>
    <Fact>
    Public Sub EachMachineKeepsItsNumberOfSamplesAndSkipsOlderOnes()
        Dim svc = NewService()
        My.Settings.NumberOfSamplesToKeep = 2
        Dim first As Date = Now
        For iSample As Integer = 0 To 3
            Dim item As New HistoryItem With {.MachineName = "M", .DriveInfo = New DriveInformation, .MachineInfo = New MachineInformation, .Timestamp = first.AddMinutes(If(iSample = 3, -1, iSample))}
            svc.AddHistoryItem(item)
        Next
        Dim history As Collection = CType(svc.colMachines("M"), Machine).colDriveInfoHistory
        Assert.Equal(2, history.Count)
        Assert.Equal(first.AddMinutes(2), CType(history(2), HistoryItem).Timestamp)

        ' An item that fails to be processed (its predecessor has no drive information) is
        ' dropped, and the items queued behind it are processed.
        My.Settings.LicensedNumberOfClients = 2
        StartLoop(svc, "HistoryProcess")
        ' The first queued item has no DriveInfo, and the next one follows it.
        svc.colInboundHistoryItems.Add(New HistoryItem With {.MachineName = "M", .Timestamp = first.AddMinutes(5)})
        svc.colInboundHistoryItems.Add(New HistoryItem With {.MachineName = "M", .DriveInfo = New DriveInformation, .Timestamp = first.AddMinutes(6)})
        svc.CheckHardware()
        Assert.True(WaitFor(Function() svc.colMachines.Contains(Environment.MachineName), 10))
    End Sub

    ''' <summary>
    ''' The enterprise peer runs on 24857, and the service is never started, so the port is free.
    ''' Each round turns on exactly one forward switch. The expected count is 1 for Advisory and 2
    ''' for the other switches.
    ''' </summary>
    <Fact>
    Public Sub HistoryIsForwardedToEnterpriseAddressesAndByTheForwardSwitches()
        Dim svc = NewService()
        Dim forwarded As New List(Of HistoryItem)
        Dim enterprise As TcpListener = Peer(24857, ReceivedItems(forwarded))
        My.Settings.EnterpriseAddress = "localhost"
        My.Settings.ForwardingEnterpriseAddress = "127.0.0.1"
        StartLoop(svc, "HistoryProcess")
        StartLoop(svc, "Forwarder")
        Try
            ' The sample machine has a Pre-Failure and no Advisory.
            For Each sSwitches As String In {"PreFailure", "Advisory", "All"}
                My.Settings.ForwardPreFailure = (sSwitches = "PreFailure")
                My.Settings.ForwardAdvisory = (sSwitches = "Advisory")
                My.Settings.ForwardAll = (sSwitches = "All")
                forwarded.Clear()
                svc.CheckHardware()
                Dim expected As Integer = If(sSwitches = "Advisory", 1, 2)
                Assert.True(WaitFor(Function() Items(forwarded).Length = expected AndAlso svc.colForwardHistoryItems.Count = 0))
                ' The pause and second assertion check that no further items arrive after the
                ' forward queue has emptied.
                Threading.Thread.Sleep(1500)
                Assert.Equal(expected, Items(forwarded).Length)
            Next
        Finally
            enterprise.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' SMTP is faked on port 25, and only the ProcessAlarms loop runs. The queued item is fed in
    ''' through AddHistoryItem. A no-contact limit of 0 minutes then makes the next alarm pass send
    ''' a second mail.
    ''' </summary>
    <Fact>
    Public Sub AlarmChangesAreMailedIncludingTheNoContactAlarm()
        Dim svc = NewService()
        Dim mails As New List(Of String)
        Dim smtp As TcpListener = SmtpServer(mails)
        My.Settings.OnAlarmSendEmail = True
        My.Settings.EmailAddress = "admin@localhost"
        My.Settings.EmailServer = "localhost"
        StartLoop(svc, "ProcessAlarms")
        Try
            svc.CheckHardware()
            svc.AddHistoryItem(CType(svc.colInboundHistoryItems(1), HistoryItem))
            Assert.True(WaitFor(Function() Items(mails).Length = 1))
            Assert.Contains("ALARM MESSAGE PRE-FAILURE", Items(mails)(0))
            Assert.Contains("Physical drive 0 attribute 10 Spin Retry Count PRE-FAILURE", Items(mails)(0))
            ' The first alarm is done with (its machine's changed flag cleared) before the next change.
            Assert.True(WaitFor(Function() Field(svc, "colAlarmMachines").Count = 0))

            My.Settings.AlarmOnNoContact = True
            My.Settings.NoContactAlarmMinutes = 0
            Invoke(svc, "CalcAlarmsForAllMachines")
            Assert.True(WaitFor(Function() Items(mails).Length = 2))
            Assert.Contains("Machine not reporting notification", Items(mails)(1))
        Finally
            smtp.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub EnterpriseConfigurationMergesAddressesAndTakesTheLowestInterval()
        Dim svc = NewService()
        Dim enterprise As TcpListener = Peer(24857, Function(o) New Dictionary(Of String, Object) From {{"ENTERPRISEADDRESS", "LOCALHOST, 127.0.0.1"}, {"CHECKEVERYMINUTES", 3L}})
        Try
            My.Settings.EnterpriseAddress = "localhost"
            Invoke(svc, "GetConfigFromEnterprise")
            Assert.Equal("LOCALHOST,127.0.0.1", My.Settings.EnterpriseAddress)
            Assert.Equal(3L, My.Settings.CheckEveryMinutes)
            Assert.Equal(3 * 60000.0, svc.Timer1.Interval)
        Finally
            enterprise.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' The fake app records the machine name from any dictionary and answers YES; history items get
    ''' Nothing. An address outside the enterprise list must not be asked at all. The reboot request
    ''' is read from captured console output.
    ''' </summary>
    <Fact>
    Public Sub RebootAsksTheEnterpriseAppAndRebootsOnYes()
        Dim asked As New List(Of String)
        Dim app As TcpListener = Peer(24856, Function(o)
                                                 If TypeOf o Is HistoryItem Then Return Nothing
                                                 asked.Add(CType(o, Dictionary(Of String, Object))("DOYOUWANTMETOREBOOT"))
                                                 Return New Dictionary(Of String, Object) From {{"YES", Nothing}}
                                             End Function)
        Dim svc = NewService()
        Dim output As New StringWriter
        Dim stdout As TextWriter = Console.Out
        Try
            StartService(svc)
            Command("ENTERPRISEADDRESS", "localhost")
            Console.SetOut(output)
            Command("REBOOT", "not-an-enterprise-address")
            Assert.Empty(asked)
            Command("REBOOT", "localhost")
            Assert.Equal({Environment.MachineName}, asked.ToArray())
            Assert.Contains("ExitWindows requested: Reboot, force True", output.ToString())
            Assert.Contains("Remote reboot", EventLogText())
        Finally
            Console.SetOut(stdout)
            StopService(svc)
            app.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub TheInstallerClassInstallsTheServiceTheClientLooksFor()
        ' Single throws unless exactly one type in the service assembly carries
        ' RunInstallerAttribute.
        Dim installerType As Type = GetType(WelsaLio.WelsaLio).Assembly.GetTypes().Single(Function(t) t.GetCustomAttributes(GetType(RunInstallerAttribute), False).Length > 0)
        Dim installer As Installer = CType(Activator.CreateInstance(installerType), Installer)
        Dim service As ServiceInstaller = installer.Installers.OfType(Of ServiceInstaller)().Single()
        Dim account As ServiceProcessInstaller = installer.Installers.OfType(Of ServiceProcessInstaller)().Single()
        Assert.Equal("SelneVik", service.ServiceName)
        Assert.Equal(ServiceAccount.User, account.Account)
        Assert.Null(account.Username)
    End Sub

    ''' <summary>A minimal SMTP peer on 127.0.0.1:25 that keeps each message's text.</summary>
    Private Function SmtpServer(ByVal mails As List(Of String)) As TcpListener
        ' Uses the fixed SMTP port on loopback, so the port must be free when the test runs.
        Dim listener As New TcpListener(IPAddress.Loopback, 25)
        listener.Start()
        ' Handles one connection at a time. The greeting is 220, DATA gets 354, and the lines up
        ' to "." are joined with vbLf and stored, followed by 250. QUIT gets 221, and anything
        ' else gets 250. Stopping the listener makes AcceptTcpClient throw, and the empty Catch
        ' ends the thread.
        Dim t As New Threading.Thread(Sub()
                                          Try
                                              Do
                                                  Using client As TcpClient = listener.AcceptTcpClient()
                                                      Dim reader As New StreamReader(client.GetStream())
                                                      Dim writer As New StreamWriter(client.GetStream()) With {.AutoFlush = True, .NewLine = vbCrLf}
                                                      writer.WriteLine("220 localhost")
                                                      Dim message As String = ""
                                                      Dim inData As Boolean = False
                                                      Do
                                                          Dim line As String = reader.ReadLine()
                                                          If line Is Nothing Then Exit Do
                                                          If inData Then
                                                              If line = "." Then
                                                                  inData = False
                                                                  SyncLock mails
                                                                      mails.Add(message)
                                                                  End SyncLock
                                                                  writer.WriteLine("250 OK")
                                                              Else
                                                                  message &= line & vbLf
                                                              End If
                                                          ElseIf line.StartsWith("DATA") Then
                                                              inData = True
                                                              writer.WriteLine("354 Go ahead")
                                                          ElseIf line.StartsWith("QUIT") Then
                                                              writer.WriteLine("221 Bye")
                                                              Exit Do
                                                          Else
                                                              writer.WriteLine("250 OK")
                                                          End If
                                                      Loop
                                                  End Using
                                              Loop
                                          Catch ex As Exception
                                          End Try
                                      End Sub)
        ' As a background thread, it does not keep the test process alive after the tests finish.
        t.IsBackground = True
        t.Start()
        Return listener
    End Function
End Class
