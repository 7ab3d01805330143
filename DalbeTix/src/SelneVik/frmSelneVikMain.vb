Imports DalbeTix

Namespace SelneVik
Partial Public Class frmSelneVikMain
    ''' <summary>
    ''' AppName is the window title, the tray tooltip, the settings form's name and the caption of
    ''' most dialogs. AppVersion, AppWebLink, AppCopyright and AppComment are joined only into the
    ''' About text.
    ''' </summary>
    Private AppName As String = "Evlarel SMART Monitor"
    Private AppVersion As String = "3.4"
    Private AppAuthor As String = "BranoRix"
    Private AppCopyright As String = "© 2009 by BranoRix, all rights reserved."
    Private AppWebLink As String = "http://branorix.example"
    ''' <summary>
    ''' Ends with two line breaks, so the About text closes with a blank gap under the licence line.
    ''' </summary>
    Private AppComment As String = "Icons under Creative Commons Attribution 3.0 License from VistaICO.com" & ControlChars.CrLf & ControlChars.CrLf
    ''' <summary>
    ''' Starts as the local machine, so the local machine's data fills the detail list and chart.
    ''' AddHistoryItem compares each incoming item's machine name with it to decide whether the
    ''' detail list is rebuilt.
    ''' </summary>
    Private SelectedMachineName As String = Environment.MachineName
    ''' <summary>
    ''' Holds the Text of the row the user last clicked. For a machine attribute that is its ID; for
    ''' a drive attribute it is the two-digit disk number, a dash and the attribute's IDText.
    ''' UpdateSMART sets it to "CPU" when it is empty, and UpdateChart uses it to pick the series.
    ''' </summary>
    Private SelectedSmartAttributeID As String = ""
    ''' <summary>
    ''' Holds Machine objects keyed by machine name. An entry is created the first time a history
    ''' item for that name arrives, and each entry keeps that machine's rolling history.
    ''' </summary>
    Private colMachines As New Collection
    ''' <summary>
    ''' A queue of machines waiting for alarm notification, filled by AddHistoryItem and drained by
    ''' timerProcessAlarms_Tick. The Add call gives no key, so the same machine can be queued more
    ''' than once.
    ''' </summary>
    Private colAlarmMachines As New Collection
    ''' <summary>
    ''' Handed to every TCPSession, so items received on the listener threads land here. The UI
    ''' timer takes them out under SyncLock on this same object.
    ''' </summary>
    Private colInboundHistoryItems As New Collection
    ''' <summary>
    ''' Bound by Init to port 24856, where the data collection service delivers data. Commands go
    ''' out on 24857 through SendCommands.
    ''' </summary>
    Private tcpListenerLocal As System.Net.Sockets.TcpListener
    ''' <summary>
    ''' Runs TCPListenLocal. It is not marked as a background thread, so FormClosing has to abort it
    ''' and kill the process.
    ''' </summary>
    Private thrdListenerLocal As Threading.Thread
    ''' <summary>
    ''' Stays Nothing until Init deserializes it from My.Settings. The custom alarm dialog replaces
    ''' it, and AddHistoryItem passes it to Utility.ProcessCustomAlarmSettings for every new sample.
    ''' </summary>
    Private colCustomMachineAlarms As Collection

    ''' <summary>
    ''' Each step has its own Try. If Init stopped early, thrdListenerLocal is still Nothing and
    ''' Abort throws; that exception is swallowed and the kill still runs. Kill ends the process at
    ''' once, which also stops session threads that are still blocked in network reads, and nothing
    ''' of the rest of the close sequence runs after it.
    ''' </summary>
    Private Sub frmSelneVikMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            thrdListenerLocal.Abort()
        Catch ex As System.Exception
        End Try
        Try
            Process.GetCurrentProcess().Kill()
        Catch ex As System.Exception
        End Try
    End Sub
    ''' <summary>
    ''' Returns True when the text matches one of this machine's own resolved addresses or an
    ''' address resolved from any enterprise host name. The comparison is done on trimmed,
    ''' upper-cased strings, so " fe80::A1 " matches "fe80::a1". It is declared without As, so it
    ''' returns an Object holding the Boolean.
    ''' </summary>
    Private Function IsRemoteAddressTrusted(ByVal sIPAddress As String)
        Try
            Dim sIPAddressTrim As String = sIPAddress.Trim.ToUpper
            Dim oHost As Net.IPHostEntry

            ' A DNS failure for the local name is swallowed here, so the enterprise check below
            ' still runs.
            Try
                oHost = System.Net.Dns.GetHostEntry(Environment.MachineName)
                For Each oIPAddress As System.Net.IPAddress In oHost.AddressList
                    Dim sIPAddressHostTrim As String = oIPAddress.ToString()
                    If sIPAddressHostTrim.Trim.ToUpper = sIPAddressTrim Then
                        Return True
                    End If
                Next
            Catch
            End Try
            ' An exception while resolving any one enterprise name leaves this block, so names
            ' after it in the list are not tried and the result is False unless an earlier name
            ' matched.
            Try
                Dim oArrayList As ArrayList = EnterpriseAddressesToArrayList()
                For Each sHostEntryName As String In oArrayList
                    oHost = System.Net.Dns.GetHostEntry(sHostEntryName)
                    For Each oIPAddress As System.Net.IPAddress In oHost.AddressList
                        Dim sIPAddressEnterpriseTrim As String = oIPAddress.ToString()
                        If sIPAddressEnterpriseTrim.Trim.ToUpper = sIPAddressTrim Then
                            Return True
                        End If
                    Next
                Next
            Catch
            End Try
        Catch
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Splits the comma-separated EnterpriseAddress setting, trims each part and drops empty ones.
    ''' For example " hostA, ,hostB " gives two entries, hostA and hostB. If the setting is Nothing,
    ''' Split throws and an empty list is returned.
    ''' </summary>
    Private Function EnterpriseAddressesToArrayList() As ArrayList
        Dim oArrayList As New ArrayList
        Try
            Dim sCSV As String = My.Settings.EnterpriseAddress
            Dim asCSV() As String = sCSV.Split(","c)
            For Each CSV As String In asCSV
                CSV = CSV.Trim
                If CSV <> "" Then
                    oArrayList.Add(CSV)
                End If
            Next
        Catch
        End Try
        Return oArrayList
    End Function
    ''' <summary>
    ''' Builds two scaled icon sets from ImageList1, one image at a time and in the same order. This
    ''' keeps ImageIndex values such as 1, 3 and 4, used for the list rows and by SetIcon, pointing
    ''' at the same picture in every list.
    ''' </summary>
    Private Sub frmSelneVikMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Create large icons...
        For Each oImage As Image In ImageList1.Images
            ' The source image is first copied unscaled into a bitmap of its own size. That bitmap
            ' is then the fixed source rectangle for both bicubic resizes below.
            Dim bmpFromSmall As Bitmap = New Bitmap(oImage.Width, oImage.Height)
            Dim g As Graphics = Graphics.FromImage(bmpFromSmall)
            g.DrawImageUnscaled(oImage, New Point(0, 0))
            g.Dispose()
            ' The large copy is stretched to 128 by 128 pixels, whatever size the original image
            ' has.
            Dim bmpLarge As Bitmap = New Bitmap(128, 128)
            g = Graphics.FromImage(bmpLarge)
            g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            g.DrawImage(bmpFromSmall, New Rectangle(0, 0, 128, 128), New Rectangle(0, 0, bmpFromSmall.Width, bmpFromSmall.Height), GraphicsUnit.Pixel)
            g.Dispose()
            ilLargeImages.Images.Add(bmpLarge)
            ' Do the same for the small icons
            Dim bmpSmall As Bitmap = New Bitmap(16, 16)
            g = Graphics.FromImage(bmpSmall)
            g.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
            g.DrawImage(bmpFromSmall, New Rectangle(0, 0, 16, 16), New Rectangle(0, 0, bmpFromSmall.Width, bmpFromSmall.Height), GraphicsUnit.Pixel)
            g.Dispose()
            ilSmallImages.Images.Add(bmpSmall)
            g.Dispose()
            bmpFromSmall.Dispose()
        Next
        ' Starts with the normal icon (index 1) before any drive data has arrived.
        SetIcon(1)
        ' Mono's default minimum size hint has a negative height, which the window manager gives a window shown again.
        Me.MinimumSize = New Size(300, 200)
        Me.Text = AppName
        Me.NotifyIcon1.Text = AppName
        ' Timer1 fires once after the form is shown. Its handler applies -min and then calls Init,
        ' so the service dialogs and the status text appear on a window that already exists.
        Me.Timer1.Enabled = True
    End Sub
    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        ' The About text is the app strings joined with blank lines between them.
        GenericDialog.Dialogs.PrivateMsgBox(Me, Me.Icon, AppName, AppName & " Version " & AppVersion & vbCrLf & vbCrLf & AppWebLink & vbCrLf & vbCrLf & AppCopyright & vbCrLf & vbCrLf & AppComment, "OK", "", "", 5, False, -1, False)
    End Sub
    ''' <summary>
    ''' Index 1 is normal, 3 is warning and 4 is error, the same numbers the list rows use as
    ''' ImageIndex. Any other value, 2 included, leaves the icon as it is. The tray icon is updated
    ''' only while it is visible; the handlers that show the tray icon copy the form icon at that
    ''' moment.
    ''' </summary>
    Private Sub SetIcon(ByVal index As Long)
        Select Case index
            Case 1
                Icon = My.Resources.Resource1.icon
            Case 3
                Icon = My.Resources.Resource1.Warning
            Case 4
                Icon = My.Resources.Resource1._Error
        End Select
        If NotifyIcon1.Visible Then
            NotifyIcon1.Icon = Icon
        End If
    End Sub
    ''' <summary>
    ''' Order matters. First the custom alarms are loaded, because AddHistoryItem needs them. Then
    ''' the listener is bound and its thread started, so that data can be received before the
    ''' service is asked for anything. Then the inbound queue timer is started, the service is
    ''' installed or started, and finally GETMACHINECOLLECTION is sent. The returned dictionary is
    ''' not read here; in this file, history items reach AddHistoryItem through the listener queue.
    ''' </summary>
    Private Sub Init()
        colCustomMachineAlarms = Utility.DeSerializeCustomAlarmSettings(My.Settings.CustomMachineAlarms)
        Dim ipEndpoint As System.Net.IPEndPoint
        Dim ipAddress As System.Net.IPAddress
        Try
            ' Binds to the machine's own resolved address rather than to all interfaces,
            ' preferring IPv4.
            ipAddress = Utility.GetIPAddressByMachineName(Environment.MachineName, Utility.IPAddressPreference.IPv4ElseIPv6Any)
            If ipAddress Is Nothing Then
                ' Close raises FormClosing, which kills the process, so the Exit Sub only matters
                ' if closing is refused.
                GenericDialog.Dialogs.PrivateMsgBox(Me, Icon, AppName, "This machine does not seem to have either IPv4 or IPv6 installed." & vbCrLf & vbCrLf & AppName & " will now exit.", "OK", "", "", 1, False, -1, False)
                Me.Close()
                Exit Sub
            End If
            ipEndpoint = New System.Net.IPEndPoint(ipAddress, 24856)
            tcpListenerLocal = New Net.Sockets.TcpListener(ipEndpoint)
            tcpListenerLocal.Start()
        Catch ex As Exception
            ' This runs when binding fails, for example because the port is already in use. The
            ' listener thread, the service start and the first request are all skipped, and the
            ' form stays open without data.
            GenericDialog.Dialogs.PrivateMsgBox(Me, Icon, AppName, "Could not listen for the data collection service on port 24856." & vbCrLf & vbCrLf & ex.Message, "OK", "", "", 1, False, -1, False)
            Exit Sub
        End Try
        ' Accepting runs on its own thread because AcceptTcpClient blocks.
        thrdListenerLocal = New System.Threading.Thread(AddressOf Me.TCPListenLocal)
        thrdListenerLocal.Start()
        timerInboundHistoryItems.Enabled = True
        StartService()
        Status("Contacting service")
        Dim dictCommands As New Dictionary(Of String, Object)
        dictCommands.Add("GETMACHINECOLLECTION", Environment.MachineName)
        SendCommands(dictCommands)
    End Sub
    ''' <summary>
    ''' Loops forever, handing each accepted connection to a new TCPSession on its own thread; all
    ''' sessions share colInboundHistoryItems. A ThreadAbortException from FormClosing is caught
    ''' below, but the runtime raises it again at the end of the Catch, which ends the loop.
    ''' </summary>
    Private Sub TCPListenLocal()
        Dim connection As Net.Sockets.TcpClient
        Do
            Try
                ' Reset on every pass so that, when AcceptTcpClient itself fails, the inner Try
                ' sees Nothing. Reading Connected on Nothing then throws, and that exception is
                ' swallowed instead of a stale connection from a previous pass being closed.
                connection = Nothing
                connection = tcpListenerLocal.AcceptTcpClient()
                Dim objTCPSession As New TCPSession(colInboundHistoryItems, connection)
                Dim thrdTCPSession As New Threading.Thread(AddressOf objTCPSession.ProcessRequest)
                thrdTCPSession.Start()
            Catch ex As System.Exception
                Try
                    If connection.Connected Then
                        connection.Close()
                    End If
                Catch ex2 As System.Exception
                End Try
            End Try
        Loop
    End Sub
    ''' <summary>
    ''' Refresh repaints the strip at once, because StartService calls this from loops that block
    ''' the UI thread with Sleep. Turning the clear timer off and on again restarts its interval, so
    ''' the text stays for a full period after the latest message.
    ''' </summary>
    Private Sub Status(ByVal sText As String)
        ToolStripStatusLabel1.Text = sText
        StatusStrip1.Refresh()
        timerStatusClear.Enabled = False
        timerStatusClear.Enabled = True
    End Sub
    ''' <summary>
    ''' Makes sure the "SelneVik" service exists, then makes sure it runs, giving each wait up to 30
    ''' seconds with one check per second. When the install fails, the user can retry, which reruns
    ''' InstallUtil, or quit; quitting returns to Init, which still sends its request. Every
    ''' exception is swallowed.
    ''' </summary>
    Private Sub StartService()
        Try
            Dim boolInstalled As Boolean = True
            ' Starts True so that, when the service is already running, the start loop is skipped
            ' and the failure branch below is not entered.
            Dim boolRunning As Boolean = True
            ' Set only when an install was run. The "failed to start after installation" dialog
            ' therefore appears only on that path; otherwise only the status text reports the
            ' failure.
            Dim boolAttempted As Boolean
            Dim sServicename As String = "SelneVik"
            Dim sExe As String = "WelsaLio.exe"
            boolInstalled = IsServiceInstalled(sServicename)
            Do
                If Not boolInstalled Then
                    ' Major version 6 and above get the administrator credentials notice before
                    ' the installer runs.
                    If System.Environment.OSVersion.Version.Major >= 6 Then
                        GenericDialog.Dialogs.PrivateMsgBox(Me, Icon, Text, "PLEASE READ" & vbCrLf & vbCrLf & _
                                                                             "Installing the " & sServicename & " data collection service." & vbCrLf & vbCrLf & _
                                                                             "The service collects the drive status information using WMI (Windows Management Instrumentation)." & vbCrLf & vbCrLf & _
                                                                             "For this version of Windows, WMI requires administrator access. You will be prompted for administrator credentials by the .Net service installer, " & AppName & " does not know or store the credentials." & vbCrLf & vbCrLf & _
                                                                             "If username is a domain administrator enter it in the form domain\username, if an administrator on the local machine enter it in the form " & Environment.MachineName & "\username." _
                                                                             , "OK", "", "", 1, True, -1, False)
                    End If
                    ' Lets the dialog finish closing and the form repaint before the blocking
                    ' Shell call.
                    Application.DoEvents()
                    boolAttempted = True
                    Status("Installing data collection service")
                    ' Both paths are wrapped in quote characters, so an install folder containing
                    ' spaces still forms two arguments. InstallUtil and the service executable are
                    ' expected in the Service subfolder.
                    Dim sShellPath As String = Chr(34) & Application.StartupPath & "\Service\InstallUtil.exe" & Chr(34) & " " & Chr(34) & Application.StartupPath & "\Service\" & sExe & Chr(34)
                    ' With Wait set to True, the call blocks until InstallUtil exits; the window
                    ' is hidden.
                    Shell(sShellPath, AppWinStyle.Hide, True)
                    Dim StartTime As DateTime = Now
                    Do
                        ' Shows the seconds component of the time left. For example, 12.4 seconds
                        ' after StartTime this is 30 − 12.4 = 17.6, shown as 17.
                        Status("Checking data collection service " & CStr((StartTime.AddSeconds(30) - Now).Seconds) & "...")
                        boolInstalled = IsServiceInstalled(sServicename)
                        Application.DoEvents()
                        System.Threading.Thread.Sleep(1000)
                    Loop Until StartTime.AddSeconds(30) < Now Or boolInstalled

                    If Not boolInstalled Then
                        Dim sAnswer As String
                        ' Only an answer equal to "QUIT", ignoring case, ends the method. Any
                        ' other answer repeats the outer loop and runs the installer again.
                        sAnswer = GenericDialog.Dialogs.PrivateMsgBox(Me, Icon, Text, "The data collection service failed to install.", "Quit", "Try Again", "", 1, False, -1, False)
                        If sAnswer.ToUpper = "QUIT" Then
                            Exit Sub
                        End If
                    End If
                End If
            Loop While Not boolInstalled
            ' is it running?
            If Not IsServiceRunning(sServicename) Then
                Dim StartTime As DateTime = Now
                Dim ctlHelperService As System.ServiceProcess.ServiceController
                Dim exInstallerError As System.Exception
                Do
                    ' A new controller is created on every pass. Start throws if the service is
                    ' already starting or running; that exception is only kept, and
                    ' IsServiceRunning decides whether the loop ends.
                    ctlHelperService = New System.ServiceProcess.ServiceController
                    ctlHelperService.ServiceName = sServicename
                    Try
                        Status("Checking data collection service " & CStr((StartTime.AddSeconds(30) - Now).Seconds) & "...")
                        ctlHelperService.Start()
                    Catch ex As System.Exception
                        exInstallerError = ex
                    End Try
                    boolRunning = IsServiceRunning(sServicename)
                    Application.DoEvents()
                    System.Threading.Thread.Sleep(1000)
                Loop Until StartTime.AddSeconds(30) < Now Or boolRunning
            Else
                Status("Data collection service is running")
            End If
            ' Reaching this with False means the 30-second start loop ran out without the service
            ' reaching Running.
            If Not boolRunning Then
                Status("Data collection service failed to start")
                If boolAttempted Then
                    GenericDialog.Dialogs.PrivateMsgBox(Me, Icon, Text, "The data collection service failed to start after installation. Please use Start menu/control panel/administrative tools/services, to check the service and to enter proper logon credentials.", "OK", "", "", 1, False, -1, False)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Reading Status for a name with no installed service throws, and any exception here is
    ''' treated as "not installed". A successful read means the service exists, whatever state it is
    ''' in.
    ''' </summary>
    Private Function IsServiceInstalled(ByVal sServicename As String) As Boolean
        IsServiceInstalled = True
        Dim ctlHelperService As New System.ServiceProcess.ServiceController
        Dim svcStatus As System.ServiceProcess.ServiceControllerStatus
        Try
            ctlHelperService.ServiceName = sServicename
            svcStatus = ctlHelperService.Status()
            svcStatus = ServiceProcess.ServiceControllerStatus.Running
        Catch ex As Exception
            IsServiceInstalled = False
        End Try
    End Function
    ''' <summary>
    ''' Only Running counts. StartPending, Paused, Stopped and lookup failures all return False.
    ''' </summary>
    Private Function IsServiceRunning(ByVal sServicename As String) As Boolean
        IsServiceRunning = False
        Dim ctlHelperService As New System.ServiceProcess.ServiceController
        Try
            ctlHelperService.ServiceName = sServicename
            Select Case ctlHelperService.Status
                Case ServiceProcess.ServiceControllerStatus.Running
                    IsServiceRunning = True
                Case Else
                    IsServiceRunning = False
            End Select
        Catch ex As Exception
            IsServiceRunning = False
        End Try
    End Function
    ''' <summary>
    ''' Any answer other than "OK" cancels; note that "Cancel" is the first button. Stop is
    ''' requested but not waited for, and its errors (such as the service already being stopped) are
    ''' ignored, so the uninstall runs anyway.
    ''' </summary>
    Private Sub UninstallService()
        Dim sServicename As String = "SelneVik"
        Dim sExe As String = "WelsaLio.exe"
        If GenericDialog.Dialogs.PrivateMsgBox(Me, Icon, Text, "This will uninstall the " & sServicename & " data collection service." & vbCrLf & vbCrLf & "If you want to re-install the service in the future, just restart this application.", "Cancel", "OK", "", 1, False, -1, False) <> "OK" Then
            Exit Sub
        End If
        Try
            Status("Stopping data collection service")
            'disable the service
            Dim srvcDisable As New System.ServiceProcess.ServiceController()
            srvcDisable.ServiceName = sServicename
            srvcDisable.Stop()
        Catch ex As Exception
        End Try
        Status("Uninstalling data collection service")
        ' Same installer command as in StartService, with /u appended to uninstall.
        Dim sShellPath As String = Chr(34) & Application.StartupPath & "\Service\InstallUtil.exe" & Chr(34) & " " & Chr(34) & Application.StartupPath & "\Service\" & sExe & Chr(34) & " " & "/u"
        Shell(sShellPath, AppWinStyle.Hide, True)
        ' Checked once, right after InstallUtil exits, with no polling.
        Dim boolInstalled As Boolean = IsServiceInstalled(sServicename)
        If boolInstalled Then
            Status("Data collection service did not uninstall")
        Else
            Status("Data collection service uninstalled")
        End If
    End Sub

    ''' <summary>
    ''' Runs for every received sample, in this order: find or create the Machine, skip repeated
    ''' samples, strip bulky data from the previous newest sample, apply custom alarms, append,
    ''' update alarm state, queue notification, trim history, refresh. The Collection is 1-based, so
    ''' Count indexes the newest entry and 1 the oldest.
    ''' </summary>
    Public Sub AddHistoryItem(ByVal aHistoryItem As HistoryItem)
        ' We can also add history items upon request from the programmed duration collection
        Dim sMachineName As String = aHistoryItem.MachineName
        Dim oMachine As Machine
        If colMachines.Contains(sMachineName) = False Then
            oMachine = New Machine
            oMachine.MachineName = sMachineName
            colMachines.Add(oMachine, sMachineName)
        End If
        oMachine = CType(colMachines.Item(sMachineName), Machine)
        ' A sample whose timestamp equals the newest stored one is dropped. Only the newest one is
        ' compared, so an older timestamp arriving late is still appended.
        If oMachine.colDriveInfoHistory.Count > 0 Then
            Dim oPreviousHistoryItem As HistoryItem = oMachine.colDriveInfoHistory(oMachine.colDriveInfoHistory.Count)
            If oPreviousHistoryItem.Timestamp = aHistoryItem.Timestamp Then
                Exit Sub
            End If
        End If
        ' Only the newest sample keeps its raw SMART blocks and long descriptions. This is enough
        ' because UpdateSMART reads only the newest entry, while UpdateChart needs just the raw
        ' words from older ones.
        If oMachine.colDriveInfoHistory.Count > 0 Then
            Dim aPreviousHistoryItem As HistoryItem = oMachine.colDriveInfoHistory(oMachine.colDriveInfoHistory.Count)
            For Each PhysicalDriveItem As DalbeTix.DriveInformation.PhysicalDisk In aPreviousHistoryItem.DriveInfo.PhysicalDiskItems
                PhysicalDriveItem.SMARTData = Nothing ' Needed for deserialize to work
                PhysicalDriveItem.SMARTThreasholds = Nothing ' Needed for deserialize to work
                For Each Attrib As DalbeTix.DriveInformation.SMARTAttribute In PhysicalDriveItem.SMART
                    Attrib.DescriptionLong = Nothing
                Next
            Next
        End If
        ' Runs before the item is stored and before its flags and fingerprint are copied, so
        ' anything it changes on the item is what the machine records.
        Utility.ProcessCustomAlarmSettings(colCustomMachineAlarms, aHistoryItem)
        oMachine.colDriveInfoHistory.Add(aHistoryItem)
        oMachine.HasSMARTAdvisory = aHistoryItem.HasSMARTAdvisory
        oMachine.HasSMARTPreFailure = aHistoryItem.HasSMARTPreFailure
        oMachine.AlarmFingerprint = aHistoryItem.AlarmFingerprint
        ' A change of fingerprint from the previous sample marks the machine. The mark is cleared
        ' in timerProcessAlarms_Tick.
        If oMachine.AlarmFingerprint <> oMachine.LastAlarmFingerprint Then
            oMachine.LastAlarmFingerprint = oMachine.AlarmFingerprint
            oMachine.AlarmStateChanged = True
        End If
        ' Queued on every sample while an advisory or pre-failure condition remains, not only when
        ' it changes, so the notification repeats with each sample.
        If oMachine.AlarmStateChanged = True Or oMachine.HasSMARTAdvisory = True Or oMachine.HasSMARTPreFailure = True Then
            colAlarmMachines.Add(oMachine)
            timerProcessAlarms.Enabled = True
        End If
        ' Drops oldest samples until the setting's count is reached. For example, with
        ' NumberOfSamplesToKeep 3 and 4 stored, item 1 is removed once.
        While oMachine.colDriveInfoHistory.Count > My.Settings.NumberOfSamplesToKeep
            oMachine.colDriveInfoHistory.Remove(1)
        End While
        ' Only a sample for the selected machine schedules a rebuild of the detail list.
        If SelectedMachineName = oMachine.MachineName Then
            UpdateMachines(sMachineName, True)
        Else
            UpdateMachines(sMachineName, False)
        End If
    End Sub
    ''' <summary>
    ''' Walks every known machine to derive a row's colour, image and status text, and to set the
    ''' form icon to the worst state across all machines. When UpdateChildren is True it also
    ''' schedules a detail rebuild.
    ''' </summary>
    Private Sub UpdateMachines(ByVal sMachineName As String, ByVal UpdateChildren As Boolean)
        Dim boolSMARTAdvisory As Boolean : Dim boolSMARTPreFailure As Boolean
        For Each oMachine As Machine In colMachines
            Dim oListViewItem = New ListViewItem
            oListViewItem.Text = oMachine.MachineName
            Dim sText As String = ""
            oListViewItem.ImageIndex = 1
            sText = "OK"
            If oMachine.HasSMARTAdvisory Then
                oListViewItem.BackColor = System.Drawing.Color.LemonChiffon
                oListViewItem.ImageIndex = 3
                sText = "Advisory"
            End If
            ' Checked after advisory, so pre-failure overrides the colour, image and text when a
            ' machine has both.
            If oMachine.HasSMARTPreFailure Then
                oListViewItem.BackColor = System.Drawing.Color.LightCoral
                oListViewItem.ImageIndex = 4
                sText = "Pre-Failure"
            End If
            If SelectedMachineName = oMachine.MachineName Then
                oListViewItem.Selected = True
            End If
            oListViewItem.SubItems.Add(sText)
            If oMachine.HasSMARTAdvisory Then
                boolSMARTAdvisory = True
            End If
            If oMachine.HasSMARTPreFailure Then
                boolSMARTPreFailure = True
            End If
        Next
        Dim boolSMARTOK As Boolean
        If boolSMARTAdvisory = True Or boolSMARTOK = True Then
            SetIcon(3)
        End If
        ' Runs after the advisory case, so any pre-failure machine leaves the error icon showing.
        ' For example, one advisory and one pre-failure machine give SetIcon(3) and then
        ' SetIcon(4).
        If boolSMARTPreFailure = True Then
            SetIcon(4)
        End If
        If boolSMARTAdvisory = False And boolSMARTPreFailure = False And boolSMARTOK = False Then
            SetIcon(1)
        End If
        ' Restarting the timer coalesces several calls within one interval into a single
        ' UpdateSMART.
        If UpdateChildren Then
            timerUpdateSMART.Enabled = False
            timerUpdateSMART.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds ListView1 from the selected machine's newest sample. Machine attributes go in one
    ''' group, and each physical disk gets its own group. Row text is the key that selection, chart
    ''' and context menu all match on. Any exception abandons the rebuild silently, but the chart is
    ''' still refreshed afterwards.
    ''' </summary>
    Private Sub UpdateSMART()
        Try
            If SelectedMachineName = "" Then
                Exit Sub
            End If
            ListView1.OwnerDraw = True
            ' Throws when no sample has arrived yet for the selected machine, or when the history
            ' is empty; the outer Catch ends the rebuild.
            Dim oMachine As Machine = colMachines(SelectedMachineName)
            Dim oHistoryItem As HistoryItem = oMachine.colDriveInfoHistory(oMachine.colDriveInfoHistory.Count)
            ListView1.Groups.Clear()
            ListView1.Items.Clear()
            Dim oMachineInfo As DalbeTix.MachineInformation = oHistoryItem.MachineInfo
            If oMachineInfo IsNot Nothing Then
                ' The group key "Machine" plus the machine name is what each machine row is
                ' assigned to below.
                ListView1.Groups.Add("Machine" & oMachine.MachineName, "Machine " & oHistoryItem.MachineName & " (" & oHistoryItem.MachineInfo.OS.OSVersionBestInterpreted & ")")
                For Each MachineAttribute As DalbeTix.MachineInformation.MachineAttribute In oMachineInfo.Attributes
                    Dim oListViewItem = New ListViewItem
                    oListViewItem.Text = "" & MachineAttribute.ID
                    oListViewItem.Name = MachineAttribute.UniqueID
                    If MachineAttribute.Failure Then
                        If MachineAttribute.FailureTypeAdvisory Then
                            oListViewItem.BackColor = System.Drawing.Color.LemonChiffon
                            oListViewItem.ImageIndex = 3
                        End If
                    Else
                        If MachineAttribute.CriticalAttribute Then
                            oListViewItem.ImageIndex = 1
                        Else
                            oListViewItem.ImageIndex = 2
                        End If
                    End If
                    ' The long description is kept in Tag and shown by
                    ' ItemDetailsToolStripMenuItem_Click.
                    oListViewItem.Tag = MachineAttribute.DescriptionLong
                    oListViewItem.ToolTipText = "Left click to chart, right click for attribute information"
                    oListViewItem.SubItems.Add(MachineAttribute.Description)
                    oListViewItem.SubItems.Add(MachineAttribute.Status)
                    ' When both numbers are at most 100 they are shown as percentages. For
                    ' example, Value 97 and Threshold 10 show as "97%" and "10%", while a Value of
                    ' 250 shows plain numbers. A custom threshold is shown in parentheses, and the
                    ' Worst and Raw columns stay blank for machine rows.
                    If MachineAttribute.Value <= 100 And MachineAttribute.Threshold <= 100 Then
                        oListViewItem.SubItems.Add(MachineAttribute.Value & "%")
                        oListViewItem.SubItems.Add("")
                        If MachineAttribute.CustomAlarmSetting Then
                            oListViewItem.SubItems.Add("(" & MachineAttribute.Threshold & "%)")
                        Else
                            oListViewItem.SubItems.Add("" & MachineAttribute.Threshold & "%")
                        End If
                    Else
                        oListViewItem.SubItems.Add("" & MachineAttribute.Value)
                        oListViewItem.SubItems.Add("")
                        If MachineAttribute.CustomAlarmSetting Then
                            oListViewItem.SubItems.Add("(" & MachineAttribute.Threshold & ")")
                        Else
                            oListViewItem.SubItems.Add("" & MachineAttribute.Threshold)
                        End If
                    End If
                    oListViewItem.SubItems.Add("" & MachineAttribute.RawWord1)
                    oListViewItem.SubItems.Add("" & MachineAttribute.RawWord2)
                    oListViewItem.SubItems.Add("" & MachineAttribute.RawWord3)
                    oListViewItem.SubItems.Add("")
                    oListViewItem.Group = ListView1.Groups("Machine" & oMachine.MachineName)
                    ' Selected is set before Add, but EnsureVisible only after Add, because an
                    ' item can be scrolled to only once it is in the list.
                    If "" & MachineAttribute.ID = SelectedSmartAttributeID Then
                        oListViewItem.Selected = True
                    End If
                    ListView1.Items.Add(oListViewItem)
                    If "" & MachineAttribute.ID = SelectedSmartAttributeID Then
                        oListViewItem.EnsureVisible()
                    End If
                Next
            End If
            Dim sPhysicalDisk As String = ""
            Dim sDriveNumber As String = ""
            Dim sDescription As String = ""
            ' Scans disk numbers 0 to 25 and walks every disk for each number. Groups therefore
            ' appear in disk-number order whatever order the collection has, and a disk numbered
            ' above 25 is not listed.
            Dim i As Long = 0
            Do
                For Each oPhysicalDrive As DalbeTix.DriveInformation.PhysicalDisk In oHistoryItem.DriveInfo.PhysicalDiskItems
                    If i = oPhysicalDrive.DiskNumber Then
                        If Not oPhysicalDrive Is Nothing Then
                            sDriveNumber = oPhysicalDrive.DiskNumber
                            ' Pads to two digits, so disk 7 becomes "07". Keys such as "07-"
                            ' followed by IDText then sort and match consistently.
                            While sDriveNumber.Length < 2 : sDriveNumber = "0" & sDriveNumber : End While
                            sPhysicalDisk = "Physical Drive " & oPhysicalDrive.DiskNumber & " (" & oPhysicalDrive.HardwareName
                            If oPhysicalDrive.HardwareSerialNumber.Trim <> "" Then
                                sPhysicalDisk &= " Serial Number " & oPhysicalDrive.HardwareSerialNumber
                            End If
                            sPhysicalDisk &= ")"
                            With ListView1
                                ' Each disk gets a group keyed "PhysicalDisk" plus its number,
                                ' which the rows below are assigned to.
                                .Groups.Add("PhysicalDisk" & oPhysicalDrive.DiskNumber, sPhysicalDisk)
                            End With
                            For Each oSmartAttribute As DalbeTix.DriveInformation.SMARTAttribute In oPhysicalDrive.SMART
                                Dim oListViewItem = New ListViewItem
                                oListViewItem.Text = sDriveNumber & "-" & oSmartAttribute.IDText
                                oListViewItem.Name = oSmartAttribute.UniqueID
                                ' The pre-failure check comes second, so when both flags are set
                                ' the row ends up red with image 4.
                                If oSmartAttribute.Failure Then
                                    If oSmartAttribute.FailureTypeAdvisory Then
                                        oListViewItem.BackColor = System.Drawing.Color.LemonChiffon
                                        oListViewItem.ImageIndex = 3
                                    End If
                                    If oSmartAttribute.FailureTypePreFailure Then
                                        oListViewItem.BackColor = System.Drawing.Color.LightCoral
                                        oListViewItem.ImageIndex = 4
                                    End If
                                Else
                                    ' Healthy rows use image 1 when they are critical or
                                    ' error-rate attributes, and image 2 otherwise.
                                    If oSmartAttribute.CriticalAttribute Or oSmartAttribute.FlagErrorRate Then
                                        oListViewItem.ImageIndex = 1
                                    Else
                                        oListViewItem.ImageIndex = 2
                                    End If
                                End If
                                sDescription = ""
                                sDescription &= oSmartAttribute.Description & ControlChars.CrLf & ControlChars.CrLf & oSmartAttribute.DescriptionLong
                                If oSmartAttribute.Better = "+" Then
                                    sDescription &= ControlChars.CrLf & ControlChars.CrLf & "A higher Raw value is better. "
                                End If
                                If oSmartAttribute.Better = "-" Then
                                    sDescription &= ControlChars.CrLf & ControlChars.CrLf & "A lower Raw value is better. "
                                End If
                                sDescription &= "The meaning of the individual Raw values vary by manufacturer." & ControlChars.CrLf & ControlChars.CrLf

                                ' lCount counts the set flags. Each name is then followed by ", "
                                ' or by " and " before the last one. For example, count and
                                ' critical give lCount 2: after "count attribute", lIterated 1
                                ' equals lCount − 1, so " and " is added before the critical text.
                                ' Three flags give "a, b and c".
                                Dim lCount As Int64 = 0
                                Dim lIterated As Int64 = 0

                                If oSmartAttribute.FlagCount Then
                                    lCount += 1
                                End If
                                If oSmartAttribute.FlagErrorRate Then
                                    lCount += 1
                                End If
                                If oSmartAttribute.FlagPerformance Then
                                    lCount += 1
                                End If
                                If oSmartAttribute.CriticalAttribute Then
                                    lCount += 1
                                End If
                                If lCount > 0 Then
                                    sDescription &= "This attribute is a "
                                    If oSmartAttribute.FlagCount Then
                                        sDescription &= "count attribute"
                                        lIterated += 1
                                        If lCount > lIterated Then
                                            If lIterated = (lCount - 1) Then
                                                sDescription &= " and "
                                            Else
                                                sDescription &= ", "
                                            End If
                                        End If
                                    End If
                                    If oSmartAttribute.FlagErrorRate Then
                                        sDescription &= "error rate attribute"
                                        lIterated += 1
                                        If lCount > lIterated Then
                                            If lIterated = (lCount - 1) Then
                                                sDescription &= " and "
                                            Else
                                                sDescription &= ", "
                                            End If
                                        End If
                                    End If
                                    If oSmartAttribute.FlagPerformance Then
                                        sDescription &= "performance attribute"
                                        lIterated += 1
                                        If lCount > lIterated Then
                                            If lIterated = (lCount - 1) Then
                                                sDescription &= " and "
                                            Else
                                                sDescription &= ", "
                                            End If
                                        End If
                                    End If
                                    If oSmartAttribute.CriticalAttribute Then
                                        sDescription &= "potential indicator of imminent electromechanical failure when in alarm"
                                        lIterated += 1
                                        If lCount > lIterated Then
                                            If lIterated = (lCount - 1) Then
                                                sDescription &= " and "
                                            Else
                                                sDescription &= ", "
                                            End If
                                        End If
                                    End If
                                    sDescription &= ". " & ControlChars.CrLf & ControlChars.CrLf
                                End If
                                sDescription &= "As with all other attributes, this attribute will be in alarm if its Value is less than or equal to its Threshold. An alarm is either Advisory or Pre-Failure, an Advisory indicates that the drive has exceeded its design life, while a Pre-Failure is defined as drive failure within 24 hours."
                                ' The assembled text goes to Tag for the details dialog.
                                oListViewItem.Tag = sDescription
                                oListViewItem.ToolTipText = "Left click to chart, right click for attribute information"
                                oListViewItem.SubItems.Add(oSmartAttribute.Description)
                                oListViewItem.SubItems.Add(oSmartAttribute.Status)
                                ' Percentages are used only when Value, Worst and Threshold are
                                ' all at most 100; otherwise all three are shown as plain numbers.
                                If oSmartAttribute.Value <= 100 And oSmartAttribute.Worst <= 100 And oSmartAttribute.Threshold <= 100 Then
                                    oListViewItem.SubItems.Add(oSmartAttribute.Value & "%")
                                    oListViewItem.SubItems.Add(oSmartAttribute.Worst & "%")
                                    oListViewItem.SubItems.Add(oSmartAttribute.Threshold & "%")

                                Else
                                    oListViewItem.SubItems.Add("" & oSmartAttribute.Value)
                                    oListViewItem.SubItems.Add("" & oSmartAttribute.Worst)
                                    oListViewItem.SubItems.Add("" & oSmartAttribute.Threshold)
                                End If
                                oListViewItem.SubItems.Add("" & oSmartAttribute.RawWord1)
                                oListViewItem.SubItems.Add("" & oSmartAttribute.RawWord2)
                                oListViewItem.SubItems.Add("" & oSmartAttribute.RawWord3)
                                ' Drive rows fill the final Raw column, which machine rows leave
                                ' blank.
                                oListViewItem.SubItems.Add("" & oSmartAttribute.Raw)
                                oListViewItem.Group = ListView1.Groups("PhysicalDisk" & oPhysicalDrive.DiskNumber)
                                If sDriveNumber & "-" & oSmartAttribute.IDText = SelectedSmartAttributeID Then
                                    oListViewItem.Selected = True
                                End If
                                ListView1.Items.Add(oListViewItem)
                                If sDriveNumber & "-" & oSmartAttribute.IDText = SelectedSmartAttributeID Then
                                    oListViewItem.EnsureVisible()
                                End If
                            Next
                        End If
                    End If
                Next
                i += 1
            Loop Until i > 25
            ' On the first rebuild with nothing chosen, "CPU" becomes the key. The chart below
            ' then draws that machine attribute, and later rebuilds select its row if it exists.
            If SelectedSmartAttributeID = "" Then SelectedSmartAttributeID = "CPU"
            ListView1.OwnerDraw = False
            ListView1.Refresh()
        Catch ex As Exception
        End Try
        ' Outside the Try, so the chart is refreshed even when the list rebuild failed.
        UpdateChart()
    End Sub
    ''' <summary>
    ''' Builds chart XML for the selected key across all stored samples, oldest first. Each matching
    ''' sample adds a time label and one value to each of three raw-word series. The first match
    ''' writes the caption and the label step. A single space clears the chart.
    ''' </summary>
    Private Sub UpdateChart()
        If SelectedMachineName = "" Then
            Chart1.DataXML = " "
            Exit Sub
        End If
        If SelectedSmartAttributeID = "" Then
            Chart1.DataXML = " "
            Exit Sub
        End If
        Dim oMachine As Machine = colMachines(SelectedMachineName)
        Dim sXML As String = ""
        Dim sXMLValues As String = ""
        Dim sXMLRaw1 As String = ""
        Dim sXMLRaw2 As String = ""
        Dim sXMLRaw3 As String = ""
        Dim sDriveNumber As String = ""
        If SelectedSmartAttributeID <> "" Then
            ' attempt to populate chart
            Dim boolPopulateChart As Boolean = False
            For Each oHistoryItem As HistoryItem In oMachine.colDriveInfoHistory
                ' A sample without machine information is given an empty Collection, so it adds no
                ' machine-attribute point.
                For Each oMachineAttribute As MachineInformation.MachineAttribute In If(oHistoryItem.MachineInfo Is Nothing, New Collection, oHistoryItem.MachineInfo.Attributes)
                    If SelectedSmartAttributeID = "" & oMachineAttribute.ID Then
                        If boolPopulateChart = False Then
                            Dim sTitle As String = "Machine " & oHistoryItem.MachineName & " Attribute " & oMachineAttribute.ID & " " & oMachineAttribute.Description
                            ' Apostrophes are removed because the caption sits inside
                            ' single-quoted XML attributes.
                            sTitle = sTitle.Replace("'", "")
                            sXML &= "<chart caption='" & sTitle & "' labelDisplay='Rotate' slantLabels='1' labelStep='<labelstep>' showValues='0' canvasPadding='10' anchorAlpha='70'>"
                            ' Thins the axis labels as history grows. More than 30 samples shows
                            ' every 4th label, 16 to 30 shows every 2nd, and fewer shows all; for
                            ' example, 20 samples give labelStep 2.
                            If oMachine.colDriveInfoHistory.Count > 30 Then
                                sXML = sXML.Replace("<labelstep>", "4")
                            Else
                                If oMachine.colDriveInfoHistory.Count > 15 Then
                                    sXML = sXML.Replace("<labelstep>", "2")
                                Else
                                    sXML = sXML.Replace("<labelstep>", "1")
                                End If
                            End If
                            sXMLValues &= "<categories>"
                            sXMLRaw1 &= "<dataset seriesName='Raw Word 1'>"
                            sXMLRaw2 &= "<dataset seriesName='Raw Word 2'>"
                            sXMLRaw3 &= "<dataset seriesName='Raw Word 3'>"
                            boolPopulateChart = True
                        End If
                        ' ToShortTimeString keeps only the time of day, so samples taken on
                        ' different days at the same minute get the same label.
                        sXMLValues &= "<category label='" & oHistoryItem.Timestamp.ToShortTimeString & "' />"
                        sXMLRaw1 &= "<set value='" & oMachineAttribute.RawWord1 & "' />"
                        sXMLRaw2 &= "<set value='" & oMachineAttribute.RawWord2 & "' />"
                        sXMLRaw3 &= "<set value='" & oMachineAttribute.RawWord3 & "' />"
                        Exit For
                    End If
                Next
                ' The key contains the disk number, so at most one disk in a sample can match.
                ' Exit For leaves only that disk's attribute loop.
                For Each oPhysicalDrive As DalbeTix.DriveInformation.PhysicalDisk In oHistoryItem.DriveInfo.PhysicalDiskItems
                    sDriveNumber = "" & oPhysicalDrive.DiskNumber
                    While sDriveNumber.Length < 2 : sDriveNumber = "0" & sDriveNumber : End While
                    For Each oSmartAttribute As DalbeTix.DriveInformation.SMARTAttribute In oPhysicalDrive.SMART
                        If SelectedSmartAttributeID = sDriveNumber & "-" & oSmartAttribute.IDText Then
                            If boolPopulateChart = False Then
                                Dim sTitle As String = "Machine " & oHistoryItem.MachineName & " Physical Drive " & oPhysicalDrive.DiskNumber & " Attribute " & oSmartAttribute.ID & " " & oSmartAttribute.Description
                                sTitle = sTitle.Replace("'", "")
                                sXML &= "<chart caption='" & sTitle & "' labelDisplay='Rotate' slantLabels='1' labelStep='<labelstep>' showValues='0' canvasPadding='10' anchorAlpha='70'>"
                                If oMachine.colDriveInfoHistory.Count > 30 Then
                                    sXML = sXML.Replace("<labelstep>", "4")
                                Else
                                    If oMachine.colDriveInfoHistory.Count > 15 Then
                                        sXML = sXML.Replace("<labelstep>", "2")
                                    Else
                                        sXML = sXML.Replace("<labelstep>", "1")
                                    End If
                                End If
                                sXMLValues &= "<categories>"
                                sXMLRaw1 &= "<dataset seriesName='Raw Word 1'>"
                                sXMLRaw2 &= "<dataset seriesName='Raw Word 2'>"
                                sXMLRaw3 &= "<dataset seriesName='Raw Word 3'>"
                                boolPopulateChart = True
                            End If
                            sXMLValues &= "<category label='" & oHistoryItem.Timestamp.ToShortTimeString & "' />"
                            sXMLRaw1 &= "<set value='" & oSmartAttribute.RawWord1 & "' />"
                            sXMLRaw2 &= "<set value='" & oSmartAttribute.RawWord2 & "' />"
                            sXMLRaw3 &= "<set value='" & oSmartAttribute.RawWord3 & "' />"
                            Exit For
                        End If
                    Next
                Next
            Next
            sXMLValues &= "</categories>"
            sXMLRaw1 &= "</dataset>"
            sXMLRaw2 &= "</dataset>"
            sXMLRaw3 &= "</dataset>"
            sXML &= sXMLValues
            sXML &= sXMLRaw1
            sXML &= sXMLRaw2
            sXML &= sXMLRaw3
            sXML &= "</chart>"
            Chart1.DataXML = sXML
        End If
    End Sub
    ''' <summary>
    ''' The help cursor over the list hints that rows can be clicked for a chart or details.
    ''' </summary>
    Private Sub ListView1_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListView1.MouseEnter
        Me.Cursor = System.Windows.Forms.Cursors.Help
    End Sub
    Private Sub ListView1_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListView1.MouseLeave
        Me.Cursor = System.Windows.Forms.Cursors.Arrow
    End Sub
    ''' <summary>
    ''' Runs only once, because the timer disables itself first. Case is ignored when comparing to
    ''' -min. The icon is cloned for the tray for the same reason as in the SizeChanged handler.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        'CommandLineArgs -min: to the tray once the window is shown (Mono hangs minimising a window it is still showing)
        For Each CommandLineArg As String In My.Application.CommandLineArgs
            If CommandLineArg.ToUpper = "-MIN" Then
                Me.Hide()
                NotifyIcon1.Visible = True
                NotifyIcon1.Icon = Icon.Clone()
                Exit For
            End If
        Next
        Init()
    End Sub
    ''' <summary>
    ''' Any button selects the row's key and redraws the chart. A right click also opens the menu
    ''' and stores the row text in its Tag for the menu handlers. Custom alarms are offered only for
    ''' rows that have a Name, which is the attribute's UniqueID.
    ''' </summary>
    Private Sub ListView1_MouseClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListView1.MouseClick
        Dim ListViewItem As ListViewItem = ListView1.GetItemAt(e.X, e.Y)
        If ListViewItem IsNot Nothing Then
            SelectedSmartAttributeID = "" & ListViewItem.Text
            UpdateChart()
            If e.Button = Windows.Forms.MouseButtons.Right Then
                If "" & ListViewItem.Name <> "" Then
                    CustomAlarmDetailsToolStripMenuItem.Enabled = True
                Else
                    CustomAlarmDetailsToolStripMenuItem.Enabled = False
                End If
                ContextMenuStripSMART.Tag = ListViewItem.Text
                ContextMenuStripSMART.Show(ListView1, e.X, e.Y)
            End If
        End If
    End Sub
    ''' <summary>
    ''' The service's current custom alarms are fetched first, so edits start from the service's
    ''' copy; if there is no answer, the local setting is used. After the modal dialog the result is
    ''' saved locally and sent back. Any exception drops the whole edit silently.
    ''' </summary>
    Private Sub CustomAlarmDetailsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CustomAlarmDetailsToolStripMenuItem.Click
        Try
            For Each li As ListViewItem In ListView1.Items
                If li.Text = ContextMenuStripSMART.Tag Then
                    Dim dictCommands As New Dictionary(Of String, Object)
                    dictCommands.Add("GETCUSTOMMACHINEALARMS", Nothing)
                    Dim dictAnswers As Dictionary(Of String, Object) = SendCommands(dictCommands)
                    If Not dictAnswers Is Nothing Then
                        For Each de As KeyValuePair(Of String, Object) In dictAnswers
                            Select Case de.Key.ToUpper
                                Case "CUSTOMMACHINEALARMS"
                                    My.Settings.CustomMachineAlarms = de.Value
                            End Select
                        Next
                    End If
                    colCustomMachineAlarms = Utility.DeSerializeCustomAlarmSettings(My.Settings.CustomMachineAlarms)
                    Dim frmCustomAlarmSetting As New DalbeTix.frmCustomAlarmSetting
                    frmCustomAlarmSetting.Icon = Icon
                    frmCustomAlarmSetting.Text = Text
                    frmCustomAlarmSetting.MachineName = SelectedMachineName
                    ' The row's Name (the UniqueID) identifies which alarm the dialog edits.
                    frmCustomAlarmSetting.AlarmUniqueID = li.Name
                    frmCustomAlarmSetting.colCustomMachineAlarms = colCustomMachineAlarms
                    frmCustomAlarmSetting.ShowDialog()
                    colCustomMachineAlarms = frmCustomAlarmSetting.colCustomMachineAlarms
                    My.Settings.CustomMachineAlarms = Utility.SerializeCustomAlarmSettings(colCustomMachineAlarms)
                    My.Settings.Save()
                    dictCommands = New Dictionary(Of String, Object)
                    dictCommands.Add("CUSTOMMACHINEALARMS", My.Settings.CustomMachineAlarms)
                    SendCommands(dictCommands)
                    Exit For
                End If
            Next
        Catch ex As System.Exception
        End Try
    End Sub
    ''' <summary>
    ''' Shows the text stored in the row's Tag: the long description for machine rows and the
    ''' assembled explanation for drive rows.
    ''' </summary>
    Private Sub ItemDetailsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ItemDetailsToolStripMenuItem.Click
        For Each li As ListViewItem In ListView1.Items
            If li.Text = ContextMenuStripSMART.Tag Then
                GenericDialog.Dialogs.PrivateMsgBox(Me, Icon, "Details for attribute " & li.Text, li.Tag, "OK", "", "", 1, True, -1, False)
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Plays the alarm sound once per tick, five times in total, then stops and resets the counter
    ''' for the next alarm. The counter is Static, so it persists between ticks, and Background mode
    ''' keeps each tick from waiting for the sound.
    ''' </summary>
    Private Sub timerAlarmSound_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerAlarmSound.Tick
        Static i As Long = 0
        My.Computer.Audio.Play(My.Resources.Resource1.alarm, AudioPlayMode.Background)
        i += 1
        If i >= 5 Then
            i = 0
            timerAlarmSound.Enabled = False
        End If
    End Sub
    Private Sub frmSelneVikMain_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        If Me.WindowState = FormWindowState.Minimized Then
            ' Mono takes no minimised window out of the taskbar (ShowInTaskbar makes a new window and loses it)
            ' and hides only a window on screen: the window manager restores and activates it, then it is hidden.
            Me.Activate()
            ' Waits at most 3 seconds for the window manager to restore and activate the window,
            ' so the loop cannot spin forever if that never happens.
            Dim dtUntil As Date = Now.AddSeconds(3)
            Do While Me.Visible AndAlso (Me.WindowState = FormWindowState.Minimized OrElse Form.ActiveForm IsNot Me) AndAlso Now < dtUntil
                Application.DoEvents()
            Loop
            Me.Hide()
            NotifyIcon1.Visible = True
            NotifyIcon1.Icon = Icon.Clone() ' Mono paints a tray icon shown again only when its icon changes
        Else
            ' Any size change while the window is not minimized, restoring included, takes the
            ' icon out of the tray and puts the window back in the taskbar.
            NotifyIcon1.Visible = False
            Me.ShowInTaskbar = True
        End If
    End Sub
    ''' <summary>
    ''' Clicking the balloon restores the window. The tray icon is hidden first and then given a new
    ''' window, so it can reappear the next time the form is minimized.
    ''' </summary>
    Private Sub NotifyIcon1_BalloonTipClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NotifyIcon1.BalloonTipClicked
        Me.WindowState = FormWindowState.Normal
        Me.Show()
        NotifyIcon1.Visible = False
        RecreateTrayIconWindow()
    End Sub
    Private Sub RestoreToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RestoreToolStripMenuItem.Click
        Me.WindowState = FormWindowState.Normal
        Me.Show()
        NotifyIcon1.Visible = False
        RecreateTrayIconWindow()
    End Sub
    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Me.Close()
    End Sub
    Private Sub ExitToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem1.Click
        Me.Close()
    End Sub
    Private Sub NotifyIcon1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NotifyIcon1.DoubleClick
        Me.WindowState = FormWindowState.Normal
        Me.Show()
        NotifyIcon1.Visible = False
        RecreateTrayIconWindow()
    End Sub
    ''' <summary>
    ''' Reaches NotifyIcon's private window field through reflection and recreates its handle.
    ''' TryCast yields Nothing when the field holds something other than a Form, and then nothing is
    ''' recreated.
    ''' </summary>
    Private Sub RecreateTrayIconWindow()
        ' Under Mono the tray icon is a window that Mono unmaps itself when the icon is hidden; the tray still counts it
        ' as shown and ignores the same window's next dock, so the icon would not come back. A new window docks anew.
        Dim frmTrayIcon As Form = TryCast(GetType(NotifyIcon).GetField("window", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(NotifyIcon1), Form)
        If frmTrayIcon IsNot Nothing Then
            GetType(Control).GetMethod("RecreateHandle", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frmTrayIcon, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Copies the service's current settings into My.Settings, key by key, and ignores unknown
    ''' keys; then shows the modal settings form and sends all nine settings back. Afterwards only
    ''' the local machine's history is trimmed here; other machines are trimmed by AddHistoryItem on
    ''' their next sample.
    ''' </summary>
    Private Sub PreferencesToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PreferencesToolStripMenuItem1.Click
        'Send a command to the service for its current settings,
        Status("Getting service settings")
        Dim dictCommands As New Dictionary(Of String, Object)
        dictCommands.Add("GETSETTINGS", Nothing)
        Dim dictAnswers As Dictionary(Of String, Object) = SendCommands(dictCommands)
        If Not dictAnswers Is Nothing Then
            For Each de As KeyValuePair(Of String, Object) In dictAnswers
                Select Case de.Key.ToUpper
                    Case "CHECKEVERYMINUTES"
                        ' Each value arrives as Object and is converted implicitly to the
                        ' setting's type on assignment.
                        My.Settings.CheckEveryMinutes = de.Value
                        My.Settings.Save()
                    Case "ENTERPRISEADDRESS"
                        My.Settings.EnterpriseAddress = de.Value
                        My.Settings.Save()
                    Case "NUMBEROFSAMPLESTOKEEP"
                        My.Settings.NumberOfSamplesToKeep = de.Value
                        My.Settings.Save()
                    Case "ONALARMSENDEMAIL"
                        My.Settings.OnAlarmSendEmail = de.Value
                        My.Settings.Save()
                    Case "EMAILADDRESS"
                        My.Settings.EmailAddress = de.Value
                        My.Settings.Save()
                    Case "EMAILSERVER"
                        My.Settings.EmailServer = de.Value
                        My.Settings.Save()
                    Case "PING"
                        My.Settings.Ping = de.Value
                        My.Settings.Save()
                    Case "WEB"
                        My.Settings.Web = de.Value
                        My.Settings.Save()
                    Case "PROCESS"
                        My.Settings.Process = de.Value
                        My.Settings.Save()
                End Select
            Next
        Else
            Status("Service returned no settings")
        End If

        Status("Received service settings")

        'Bring up preferences form
        Dim FormSettings As New frmSettings
        FormSettings.Icon = Icon
        FormSettings.AppName = AppName
        FormSettings.Text = AppName & " Settings"
        FormSettings.ShowDialog()
        ' Send command to service with new settings
        Status("Setting service settings")
        dictCommands = New Dictionary(Of String, Object)
        dictCommands.Add("CHECKEVERYMINUTES", My.Settings.CheckEveryMinutes)
        dictCommands.Add("ENTERPRISEADDRESS", My.Settings.EnterpriseAddress)
        dictCommands.Add("NUMBEROFSAMPLESTOKEEP", My.Settings.NumberOfSamplesToKeep)
        dictCommands.Add("ONALARMSENDEMAIL", My.Settings.OnAlarmSendEmail)
        dictCommands.Add("EMAILADDRESS", My.Settings.EmailAddress)
        dictCommands.Add("EMAILSERVER", My.Settings.EmailServer)
        dictCommands.Add("PING", My.Settings.Ping)
        dictCommands.Add("WEB", My.Settings.Web)
        dictCommands.Add("PROCESS", My.Settings.Process)
        ' The answers to this update are not examined.
        dictAnswers = SendCommands(dictCommands)

        'Adjust memory collection will it match the new settings.
        Try
            Dim o As Machine
            ' Uses the local machine name, not the selected one. If no sample has arrived for it,
            ' the lookup throws, and the refresh below is skipped as well.
            o = CType(colMachines.Item(Environment.MachineName), Machine)
            While o.colDriveInfoHistory.Count > My.Settings.NumberOfSamplesToKeep
                o.colDriveInfoHistory.Remove(1)
            End While
            UpdateMachines(SelectedMachineName, True)
        Catch ex As System.Exception
        End Try
        ' Returns focus to the main form after the modal dialog closes.
        Me.Focus()
    End Sub
    ''' <summary>
    ''' One-shot, enabled by AddHistoryItem. It drains the alarm queue oldest first. Each entry
    ''' enables the sound timer, which has no further effect if it is already running, and shows the
    ''' balloon again, each according to its setting.
    ''' </summary>
    Private Sub timerProcessAlarms_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerProcessAlarms.Tick
        timerProcessAlarms.Enabled = False
        Dim oMachine As Machine
        Do While colAlarmMachines.Count > 0
            oMachine = CType(colAlarmMachines.Item(1), Machine)
            ' Clearing the mark means the machine is queued again only on a new fingerprint or
            ' while its advisory or pre-failure flags persist.
            If oMachine.AlarmStateChanged Then
                oMachine.AlarmStateChanged = False
            End If
            If My.Settings.OnAlarmPlaySound Then
                timerAlarmSound.Enabled = True
            End If
            If My.Settings.OnAlarmShowMessage Then
                NotifyIcon1.BalloonTipIcon = ToolTipIcon.Error
                NotifyIcon1.BalloonTipText = "Evlarel SMART Alarm"
                NotifyIcon1.BalloonTipTitle = Text
                ' Asks for the balloon to stay up for 15000 milliseconds.
                NotifyIcon1.ShowBalloonTip(15000)
            End If
            colAlarmMachines.Remove(1)
        Loop
    End Sub
    Private Sub UninstallServiceToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UninstallServiceToolStripMenuItem.Click
        UninstallService()
    End Sub
    ''' <summary>
    ''' The timer is stopped while draining so a tick cannot start another drain. SyncLock is held
    ''' for the whole drain, including the UI work in AddHistoryItem, so other code locking
    ''' colInboundHistoryItems waits until the queue is empty.
    ''' </summary>
    Private Sub timerInboundHistoryItems_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerInboundHistoryItems.Tick
        timerInboundHistoryItems.Enabled = False
        SyncLock colInboundHistoryItems
            Do While colInboundHistoryItems.Count > 0
                ' Dequeue the first element...
                Dim oHistoryItem As HistoryItem = colInboundHistoryItems.Item(1)
                AddHistoryItem(oHistoryItem)
                colInboundHistoryItems.Remove(1)
            Loop
        End SyncLock
        timerInboundHistoryItems.Enabled = True
    End Sub
    ''' <summary>
    ''' Opens one connection per call to the service on port 24857 at this machine's address. It
    ''' sends the dictionary with BinaryFormatter, reads a single dictionary back, and resolves
    ''' types through DeserializationBinder. A Nothing input, a timeout or any other failure returns
    ''' Nothing, which callers check for. Finally closes the client on every path.
    ''' </summary>
    Private Function SendCommands(ByVal dictCommands As Dictionary(Of String, Object)) As Dictionary(Of String, Object)
        Dim dictAnswers As Dictionary(Of String, Object) = Nothing
        Dim tcpClient As New Net.Sockets.TcpClient
        Try
            If dictCommands Is Nothing Then
                Return dictAnswers
            End If
            ' Sends and reads give up after 15 seconds, so a stalled service cannot block the UI
            ' thread for longer than that per operation.
            tcpClient.ReceiveTimeout = 15000
            tcpClient.SendTimeout = 15000
            Dim ipEndpoint As System.Net.IPEndPoint
            ipEndpoint = New System.Net.IPEndPoint(Utility.GetIPAddressByMachineName(Environment.MachineName, Utility.IPAddressPreference.IPv4ElseIPv6), 24857)
            tcpClient.Connect(ipEndpoint)
            If tcpClient.Connected Then
                Dim networkStream As Net.Sockets.NetworkStream = tcpClient.GetStream()
                If networkStream.CanWrite Then
                    Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                    formatter.Serialize(networkStream, dictCommands)
                    networkStream.Flush()
                    'Read from service.
                    Dim formatter2 As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                    formatter2.Binder = New DeserializationBinder()
                    dictAnswers = CType(formatter2.Deserialize(networkStream), Dictionary(Of String, Object))
                    networkStream.Close()
                    tcpClient.Close()
                End If
            End If
        Catch ex As System.Exception
        Finally
            tcpClient.Close()
        End Try
        Return dictAnswers
    End Function
    ''' <summary>
    ''' Fires once after the last restart from UpdateMachines, then disables itself.
    ''' </summary>
    Private Sub timerUpdateSMART_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerUpdateSMART.Tick
        timerUpdateSMART.Enabled = False
        UpdateSMART()
    End Sub
    ''' <summary>
    ''' Clears the status text one interval after the latest Status call, since Status restarts this
    ''' timer.
    ''' </summary>
    Private Sub timerStatusClear_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles timerStatusClear.Tick
        ToolStripStatusLabel1.Text = ""
        StatusStrip1.Refresh()
        timerStatusClear.Enabled = False
    End Sub
End Class
End Namespace
