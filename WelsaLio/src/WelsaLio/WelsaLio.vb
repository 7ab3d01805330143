Imports System.Net.Sockets
Imports System.Net
Imports System.Threading
Imports System.IO
Imports System.Collections.Generic
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports System.Timers
Imports DalbeTix
Imports DalbeTix.WindowsShutdown

Namespace WelsaLio
''' <summary>
''' Windows service that watches this machine and other reporting machines. CheckHardware, driven by
''' Timer1, builds a HistoryItem and puts it on colInboundHistoryItems. HistoryProcess drains that
''' queue through AddHistoryItem, pushes each item to the local app and queues ForwardItems that
''' Forwarder sends to other services. AddHistoryItem recalculates alarms, which queues machines on
''' colAlarmMachines for ProcessAlarms to email. Worker loops share these collections and lock on
''' the collection object itself around adds and removes.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class WelsaLio
    Inherits System.ServiceProcess.ServiceBase

#Region " Component Designer generated code "

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Diagnostic messages from this class go to the Application log under this source, because
    ''' AutoLog is switched off in the constructor.
    ''' </summary>
    Friend WithEvents evlMain As System.Diagnostics.EventLog

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.evlMain = New System.Diagnostics.EventLog
        CType(Me.evlMain, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'evlMain
        '
        Me.evlMain.Log = "Application"
        Me.evlMain.Source = "WelsaLio"
        '
        'WelsaLio
        '
        Me.ServiceName = "SelneVik"
        CType(Me.evlMain, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    'Overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Owned components are disposed only on an explicit dispose, not from finalization. The
        ' base class is disposed in both cases.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    ''' <summary>
    ''' The main entry point for the process
    ''' </summary>
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Shared Sub Main()
        ' ServiceBase.Run blocks until the service stops and only works when the process is
        ' started by the service control manager.
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' More than one user Service may run within the same process. To add
        ' another service to this process, change the following line to
        ' create a second service object.
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New WelsaLio}

        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    ''' <summary>
    ''' AppName starts every alarm email subject and is passed to Utility.WebTest on each web check.
    ''' </summary>
    Friend AppName As String = "Evlarel SMART Monitor Service"
    ''' <summary>
    ''' AppVersion is stamped into the route item that CheckHardware attaches to each locally
    ''' produced history item.
    ''' </summary>
    Friend AppVersion As String = "3.4"

    ''' <summary>
    ''' timer1Thread is used only for the first CheckHardware call at start. Later checks come from
    ''' Timer1 ticks.
    ''' </summary>
    Dim timer1Thread As Threading.Thread
    ''' <summary>
    ''' Timer1 fires every CheckEveryMinutes minutes, and GetConfigFromEnterprise can shorten or
    ''' lengthen that interval at run time.
    ''' </summary>
    Friend Timer1 As New System.Timers.Timer

    Dim timer2Thread As Threading.Thread
    ''' <summary>
    ''' Timer2 ticks every 10 minutes to give Timer2Elapsed a chance to refresh the enterprise
    ''' configuration.
    ''' </summary>
    Dim Timer2 As New System.Timers.Timer

    ''' <summary>
    ''' tcpListenerLocal listens on port 24857, the same port that SendCommandsToService and
    ''' SendHistoryItemToService dial on remote machines.
    ''' </summary>
    Dim tcpListenerLocal As TcpListener
    Dim thrdListenerLocal As Threading.Thread

    ''' <summary>
    ''' The previous CheckHardware result, kept so network adapter attributes that disappear between
    ''' runs can be turned into disconnect events.
    ''' </summary>
    Dim LastMachineInformation As MachineInformation = Nothing
    ''' <summary>
    ''' This starts one hour in the past, so the first Timer2 tick passes the 10-minute age test in
    ''' Timer2Elapsed.
    ''' </summary>
    Dim dtLastConfigFromEnterprise As Date = Now.Subtract(New TimeSpan(1, 0, 0))

    ''' <summary>
    ''' FIFO queue of HistoryItems waiting for HistoryProcess, which takes index 1 (VB collections
    ''' are 1-based). Producers add under SyncLock on this collection.
    ''' </summary>
    Friend colInboundHistoryItems As New Collection
    ''' <summary>
    ''' FIFO queue of ForwardItem pairs, each a target machine name and a shared HistoryItem,
    ''' drained by Forwarder.
    ''' </summary>
    Friend colForwardHistoryItems As New Collection
    Dim thrdForwarder As Threading.Thread
    Dim thrdProcessAlarms As Threading.Thread
    Dim thrdMachineSend As Threading.Thread
    Dim thrdHistoryProcess As Threading.Thread

    ''' <summary>
    ''' Machine objects keyed by machine name, created on first report in AddHistoryItem and capped
    ''' by LicensedNumberOfClients.
    ''' </summary>
    Friend colMachines As New Collection

    ''' <summary>
    ''' Machines waiting for alarm handling, keyed by name, "-" and fingerprint. A machine is queued
    ''' at most once per distinct fingerprint while an entry is pending.
    ''' </summary>
    Dim colAlarmMachines As New Collection

    ''' <summary>
    ''' Request value polled every second by SendMachineHistoryToApp. An empty string means nothing
    ''' to do, "&lt;ALL&gt;" means every known machine, and any other value is a single machine
    ''' name.
    ''' </summary>
    Friend sSendMachineHistoryToApp As String = ""

    ''' <summary>
    ''' Loaded from settings in OnStart and passed to Utility.ProcessCustomAlarmSettings for each
    ''' incoming item. It is Nothing until OnStart runs.
    ''' </summary>
    Friend colCustomMachineAlarms As Collection

    ''' <summary>
    ''' Wires both timer handlers and sets their intervals. The timers stay disabled until OnStart
    ''' enables them.
    ''' </summary>
    Private Sub New()
        ' This service is an NT service.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.AutoLog = False

        ' Indicate that the service can be paused and continued.
        Me.CanPauseAndContinue = True

        AddHandler Timer1.Elapsed, AddressOf Timer1Elapsed
        AddHandler Timer2.Elapsed, AddressOf Timer2Elapsed
        ' Clamping to at least 1 keeps Timer1 at one minute or longer. For example, a stored 0
        ' becomes 1, giving 60000 ms, and 15 gives 900000 ms.
        If My.Settings.CheckEveryMinutes < 1 Then My.Settings.CheckEveryMinutes = 1
        Timer1.Interval = My.Settings.CheckEveryMinutes * 60000
        ' 60000 times 10 is 600000 ms, matching the 10-minute age test in Timer2Elapsed.
        Timer2.Interval = 60000 * 10
    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)
        ' Custom alarm settings are loaded before any thread starts, because AddHistoryItem passes
        ' them to every incoming item.
        colCustomMachineAlarms = Utility.DeSerializeCustomAlarmSettings(My.Settings.CustomMachineAlarms)

        ' A listener failure is only logged, so the worker threads, timers and local checks still
        ' start without inbound TCP.
        Try
            ' Binds to the address this machine's own name resolves to (IPv4 preferred), not to
            ' every interface, on port 24857.
            tcpListenerLocal = New TcpListener(New IPEndPoint(Utility.GetIPAddressByMachineName(Environment.MachineName, Utility.IPAddressPreference.IPv4ElseIPv6Any), 24857))
            tcpListenerLocal.Start()
            thrdListenerLocal = New Thread(AddressOf TCPListenLocal)
            ' Worker threads are background threads so they do not keep the process alive after
            ' the service ends.
            thrdListenerLocal.IsBackground = True
            thrdListenerLocal.Start()
        Catch ex As Exception
            evlMain.WriteEntry("TCPListenLocal exception " & ex.ToString)
        End Try

        thrdHistoryProcess = New Thread(AddressOf HistoryProcess)
        thrdHistoryProcess.IsBackground = True
        thrdHistoryProcess.Start()
        thrdForwarder = New Thread(AddressOf Forwarder)
        thrdForwarder.IsBackground = True
        thrdForwarder.Start()
        thrdProcessAlarms = New Thread(AddressOf ProcessAlarms)
        thrdProcessAlarms.IsBackground = True
        thrdProcessAlarms.Start()
        thrdMachineSend = New Thread(AddressOf SendMachineHistoryToApp)
        thrdMachineSend.IsBackground = True
        thrdMachineSend.Start()

        ' Both timers are enabled before the first check runs. Their intervals are at least a
        ' minute, so the first ticks come well after start.
        Timer1.Enabled = True
        Timer2.Enabled = True

        ' The first check and the first enterprise configuration run on their own threads, so the
        ' start is not held up by them.
        timer1Thread = New Thread(AddressOf CheckHardware)
        timer1Thread.IsBackground = True
        timer1Thread.Start()
        ' Enterprise configuration is fetched only when enterprise addresses are configured.
        ' Timer2Elapsed applies the same test on each tick.
        If My.Settings.EnterpriseAddress <> "" Then
            timer2Thread = New Thread(AddressOf GetConfigFromEnterprise)
            timer2Thread.IsBackground = True
            timer2Thread.Start()
        End If

        evlMain.WriteEntry("Evlarel SMART Monitor Started.")
    End Sub

    ''' <summary>
    ''' Pausing only writes a log entry. The timers, listener and worker loops keep running while
    ''' paused.
    ''' </summary>
    Protected Overrides Sub OnPause()
        MyBase.OnPause()
        evlMain.WriteEntry("Evlarel SMART Monitor Paused.")
    End Sub

    Protected Overrides Sub OnContinue()

        MyBase.OnContinue()
        evlMain.WriteEntry("Evlarel SMART Monitor Continuing.")
    End Sub

    ''' <summary>
    ''' Only Timer1 is disabled here. Each Abort has its own Try, so a thread that was never
    ''' created, such as the listener after a bind failure, does not stop the remaining aborts.
    ''' </summary>
    Protected Overrides Sub OnStop()
        Timer1.Enabled = False

        Try
            thrdListenerLocal.Abort()
        Catch ex As Exception
        End Try

        Try
            thrdHistoryProcess.Abort()
        Catch ex As Exception
        End Try

        Try
            thrdForwarder.Abort()
        Catch ex As Exception
        End Try

        Try
            thrdProcessAlarms.Abort()
        Catch ex As Exception
        End Try

        Try
            thrdMachineSend.Abort()
        Catch ex As Exception
        End Try
        evlMain.WriteEntry("Evlarel SMART Monitor Stopped.")
    End Sub

    ''' <summary>
    ''' Accepts connections forever and hands each client to a new TCPSession on its own thread,
    ''' which is not marked as background.
    ''' </summary>
    Private Sub TCPListenLocal()
        Dim client As TcpClient
        Do
            Try
                ' client is reset each pass, so a failed Accept leaves it Nothing. The inner Try
                ' then absorbs the null reference raised by client.Connected.
                client = Nothing
                client = tcpListenerLocal.AcceptTcpClient()
                Dim session As New TCPSession(Me, client)
                Dim t As New Thread(AddressOf session.ProcessRequest)
                t.Start()
            Catch ex As Exception
                Try
                    If client.Connected Then client.Close()
                Catch exc As Exception
                End Try
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' Stores one report for a machine. It registers unknown machines within the license limit and
    ''' drops items not newer than the last stored one. It then strips bulky detail from the
    ''' previous item, appends the new one, copies its alarm state to the Machine, recalculates
    ''' alarms and trims old samples.
    ''' </summary>
    Public Sub AddHistoryItem(ByVal aHistoryItem As HistoryItem)
        Dim sName As String = aHistoryItem.MachineName
        If colMachines.Contains(sName) = False Then
            ' A new machine is added only while the count is below the limit. For example, with a
            ' limit of 5 and 5 machines known, 5 > 5 is False and the item is dropped.
            If My.Settings.LicensedNumberOfClients > colMachines.Count Then
                Try
                    Dim aMachine As New Machine
                    aMachine.MachineName = sName
                    ' Collection.Add raises on a duplicate key. The empty Catch ignores that, and
                    ' the lookup below then uses the existing entry.
                    colMachines.Add(aMachine, sName)
                Catch ex As Exception
                End Try
            Else
                ' The limit message is written once for the life of the service, since this flag
                ' is only ever set to True.
                If bClientLicenseLimitMessageWritten = True Then Exit Sub
                bClientLicenseLimitMessageWritten = True
                evlMain.WriteEntry("Number of clients exceeds licensed number of clients.")
                Exit Sub
            End If
        End If
        Dim oMachine As Machine
        oMachine = colMachines.Item(sName)
        If oMachine.colDriveInfoHistory.Count > 0 Then
            Dim prevHistoryItem As HistoryItem
            prevHistoryItem = oMachine.colDriveInfoHistory.Item(oMachine.colDriveInfoHistory.Count)
            ' An equal timestamp is also rejected, so a repeated or out-of-order delivery of the
            ' same report is not stored twice.
            If prevHistoryItem.Timestamp >= aHistoryItem.Timestamp Then Exit Sub
        End If
        If oMachine.colDriveInfoHistory.Count > 0 Then
            Dim prevHistoryItem As HistoryItem
            prevHistoryItem = oMachine.colDriveInfoHistory.Item(oMachine.colDriveInfoHistory.Count)
            ' Only the newest item keeps raw SMART data, thresholds and long descriptions. The
            ' previous newest is trimmed just before the new one is appended, which keeps the
            ' stored history smaller.
            For Each PhysicalDiskItem As DriveInformation.PhysicalDisk In prevHistoryItem.DriveInfo.PhysicalDiskItems
                PhysicalDiskItem.SMARTData = Nothing
                PhysicalDiskItem.SMARTThreasholds = Nothing
                For Each SMARTItem As DriveInformation.SMARTAttribute In PhysicalDiskItem.SMART
                    SMARTItem.DescriptionLong = Nothing
                Next
            Next
        End If
        ' Custom alarm processing runs before the flags and fingerprint are copied, so any change
        ' it makes to the item shows up in the Machine's alarm state.
        Utility.ProcessCustomAlarmSettings(colCustomMachineAlarms, aHistoryItem)
        oMachine.colDriveInfoHistory.Add(aHistoryItem)
        oMachine.TimestampLastHistoryAdded = Now
        oMachine.HasSMARTAdvisory = aHistoryItem.HasSMARTAdvisory
        oMachine.HasSMARTPreFailure = aHistoryItem.HasSMARTPreFailure
        oMachine.AlarmFingerprint = aHistoryItem.AlarmFingerprint
        ' Recalculation covers every machine, not just this one. So no-contact ages are
        ' re-evaluated whenever any machine reports.
        CalcAlarmsForAllMachines()
        ' Oldest samples sit at index 1. For example, with NumberOfSamplesToKeep = 3, adding a
        ' fourth item removes the first. A setting of 0 empties the history, including the new
        ' item.
        Do Until oMachine.colDriveInfoHistory.Count <= My.Settings.NumberOfSamplesToKeep
            oMachine.colDriveInfoHistory.Remove(1)
        Loop
    End Sub

    ''' <summary>
    ''' For each machine, this works out whole minutes since its last report and adds or clears the
    ''' no-contact state. It marks a changed fingerprint as an alarm-state change and queues
    ''' machines that need alarm handling. Errors stop the pass silently.
    ''' </summary>
    Private Sub CalcAlarmsForAllMachines()
        Try
            For Each oMachine As Machine In colMachines
                ' Partial minutes are floored. For example, 29.9 minutes counts as 29, so a
                ' 30-minute limit is not yet reached.
                oMachine.LastHistoryAddedMinutesAgo = CLng(Math.Floor((Now - oMachine.TimestampLastHistoryAdded).TotalMinutes))
                If My.Settings.AlarmOnNoContact = True Then
                    ' Example: with NoContactAlarmMinutes = 30 and a last report at 10:00, a pass
                    ' at 10:31 gives 31 >= 30. "NOCONTACT|" is then appended to the fingerprint
                    ' once.
                    If oMachine.LastHistoryAddedMinutesAgo >= My.Settings.NoContactAlarmMinutes Then
                        If oMachine.HasNoContactAlarm = False Then
                            oMachine.AlarmFingerprint += "NOCONTACT|"
                            oMachine.HasNoContactAlarm = True
                        End If
                    Else
                        ' Only the flag is cleared here. The NOCONTACT text leaves the fingerprint
                        ' when AddHistoryItem replaces it with the next report's fingerprint.
                        oMachine.HasNoContactAlarm = False
                    End If
                Else
                    oMachine.HasNoContactAlarm = False
                End If
                ' Comparing with the last seen fingerprint turns any alarm set change, including
                ' alarms clearing to an empty fingerprint, into a one-shot AlarmStateChanged that
                ' ProcessAlarms consumes.
                If oMachine.AlarmFingerprint <> oMachine.LastAlarmFingerprint Then
                    oMachine.LastAlarmFingerprint = oMachine.AlarmFingerprint
                    oMachine.AlarmStateChanged = True
                End If
                ' Machines with standing advisory or pre-failure alarms are offered on every pass.
                ' The key check keeps only one pending entry per fingerprint, and IgnoreAlarms
                ' machines are never queued.
                If oMachine.HasNoContactAlarm Or oMachine.AlarmStateChanged Or oMachine.HasSMARTAdvisory Or oMachine.HasSMARTPreFailure Then
                    SyncLock colAlarmMachines
                        If colAlarmMachines.Contains(oMachine.MachineName & "-" & oMachine.AlarmFingerprint) = False Then
                            If oMachine.IgnoreAlarms = False Then
                                colAlarmMachines.Add(oMachine, oMachine.MachineName & "-" & oMachine.AlarmFingerprint)
                            End If
                        End If
                    End SyncLock
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    Private bClientLicenseLimitMessageWritten As Boolean

    ''' <summary>
    ''' Once a second, this drains the inbound queue one item at a time. Each item is stored, pushed
    ''' to the local app and fanned out as ForwardItems to enterprise and forwarding addresses. Any
    ''' exception abandons the rest of that pass until the next second.
    ''' </summary>
    Private Sub HistoryProcess()
        'this process moves inbound history (received from a client) into the active history collection for a machine and sends queued history items to other apps on the network
        Do

#Region "MOVE INBOUND ITEMS INTO ACTIVE HISTORY"
            Try
                ' Address lists are re-read each pass, so changes saved by GetConfigFromEnterprise
                ' take effect within a second.
                Dim arEnterpriseAddress As ArrayList = Utility.EnterpriseAddressesToArrayList(My.Settings.EnterpriseAddress)
                Dim arForwardingEnterpriseAddress As ArrayList = Utility.EnterpriseAddressesToArrayList(My.Settings.ForwardingEnterpriseAddress)
                Do Until colInboundHistoryItems.Count = 0
                    Dim colMachineNamesSentFromThisService As New Collection
                    Dim oHistoryItem As HistoryItem
                    ' Only the dequeue is locked. Storing and sending happen outside the lock, so
                    ' producers are not held up by network calls.
                    SyncLock colInboundHistoryItems
                        oHistoryItem = colInboundHistoryItems.Item(1)
                        colInboundHistoryItems.Remove(1)
                    End SyncLock
                    AddHistoryItem(oHistoryItem)
                    SendHistoryItemToLocalApp(oHistoryItem)
                    ' The per-item sent list is seeded with this machine's name. Its upper-case
                    ' keys make an address equal to this machine's name, or one appearing in both
                    ' lists, get at most one ForwardItem.
                    colMachineNamesSentFromThisService.Add(Environment.MachineName, Environment.MachineName.ToUpper)
                    ' Only items produced on this machine go to the EnterpriseAddress list. Items
                    ' relayed from other machines can only leave through the forwarding list
                    ' below.
                    If oHistoryItem.MachineName = Environment.MachineName Then
                        'add this service's enterprise addresses to the list of receivers
                        For Each sMachineName As String In arEnterpriseAddress
                            If colMachineNamesSentFromThisService.Contains(sMachineName.ToUpper) = False Then
                                ' colReceivers holds the upper-case names of machines already on
                                ' the item's route. Skipping them stops an item being sent back to
                                ' a machine it has passed through.
                                If oHistoryItem.colReceivers.Contains(sMachineName.ToUpper) = False Then
                                    colMachineNamesSentFromThisService.Add(sMachineName, sMachineName.ToUpper)
                                    Dim oForwardItem As New ForwardItem
                                    oForwardItem.MachineName = sMachineName
                                    oForwardItem.aHistoryItem = oHistoryItem
                                    SyncLock colForwardHistoryItems
                                        colForwardHistoryItems.Add(oForwardItem)
                                    End SyncLock
                                End If
                            End If
                        Next
                    End If
                    Dim sendToAppAlso As Boolean = False
                    ' ForwardAll relays every item. Otherwise an item is relayed only if it
                    ' carries a flag whose forwarding setting is on, for example a pre-failure
                    ' item with ForwardPreFailure enabled.
                    If My.Settings.ForwardAll Then
                        sendToAppAlso = True
                    Else
                        If My.Settings.ForwardAdvisory = True And oHistoryItem.HasSMARTAdvisory = True Then sendToAppAlso = True
                        If My.Settings.ForwardPreFailure = True And oHistoryItem.HasSMARTPreFailure = True Then sendToAppAlso = True
                    End If
                    If sendToAppAlso = True Then
                        For Each sMachineName As String In arForwardingEnterpriseAddress
                            If colMachineNamesSentFromThisService.Contains(sMachineName.ToUpper) = False Then
                                If oHistoryItem.colReceivers.Contains(sMachineName.ToUpper) = False Then
                                    colMachineNamesSentFromThisService.Add(sMachineName, sMachineName.ToUpper)
                                    Dim oForwardItem As New ForwardItem
                                    oForwardItem.MachineName = sMachineName
                                    oForwardItem.aHistoryItem = oHistoryItem
                                    SyncLock colForwardHistoryItems
                                        colForwardHistoryItems.Add(oForwardItem)
                                    End SyncLock
                                End If
                            End If
                        Next
                    End If
                Loop
            Catch ex As Exception
            End Try

#End Region

            Try
                Thread.Sleep(1000)
            Catch ex As Exception
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' Once a second, this works through queued alarm machines. It peeks at the first entry under
    ''' the lock and emails outside the lock if its state changed. The entry is removed only
    ''' afterwards, so its key keeps blocking a duplicate queue entry until handling ends.
    ''' </summary>
    Private Sub ProcessAlarms()
        Do
            Try
                Do Until colAlarmMachines.Count = 0
                    Dim oMachine As Machine
                    SyncLock colAlarmMachines
                        oMachine = colAlarmMachines.Item(1)
                    End SyncLock
                    If oMachine.AlarmStateChanged Then
                        If My.Settings.OnAlarmSendEmail Then SendAlarmEmail(oMachine)
                        ' Clearing the flag means a machine re-queued with standing alarms but an
                        ' unchanged fingerprint does not trigger another email.
                        oMachine.AlarmStateChanged = False
                    End If
                    SyncLock colAlarmMachines
                        colAlarmMachines.Remove(1)
                    End SyncLock
                Loop
            Catch ex As Exception
            End Try
            Try
                Thread.Sleep(1000)
            Catch ex As Exception
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' Sends one alarm email per comma-separated recipient, skipping blank entries, with a body
    ''' built from the machine's fingerprint. A failure for one recipient is logged or swallowed
    ''' without affecting the others.
    ''' </summary>
    Private Sub SendAlarmEmail(ByVal aMachine As Machine)
        For Each sEmailRecipient As String In My.Settings.EmailAddress.Split(",")
            sEmailRecipient = sEmailRecipient.Trim
            If sEmailRecipient <> "" Then
                Try
                    Dim sEmailSubject As String = ""
                    Dim sBody As String = ""
                    Dim sError As String = ""
                    Dim bHasPreFailure As Boolean = False
                    Dim bHasAdvisory As Boolean = False
                    Dim sSMARTAlarms As String = aMachine.AlarmFingerprint
                    Dim bHasLowDiskSpace As Boolean = False
                    Try
                        sBody &= "One or more Evlarel SMART alarms have changed." & vbCrLf
                        sBody &= "Machine name: " & aMachine.MachineName & vbCrLf
                        sBody &= vbCrLf
                        If sSMARTAlarms = "" Then
                            sBody &= "There are no current alarms."
                        Else
                            ' Fingerprint entries are separated by "|". Each non-NOCONTACT entry
                            ' is split on ",", and fields 0 to 3 are printed, with field 3 giving
                            ' the severity.
                            For Each sAlarm As String In sSMARTAlarms.Split("|")
                                If sAlarm <> "" Then
                                    If sAlarm = "NOCONTACT" Then
                                        bHasAdvisory = True
                                        sBody &= "Machine not reporting notification, machine may be offline or have no network connectivity." & vbCrLf
                                    Else
                                        ' Example: the entry "2,05,Reallocated,Pre-failure" prints
                                        ' "Physical drive 2 attribute 05 Reallocated PRE-FAILURE"
                                        ' and sets the pre-failure subject. An entry with fewer
                                        ' than four fields raises, and that recipient gets no
                                        ' email.
                                        Dim arAlarm() As String = sAlarm.Split(",")
                                        If arAlarm(3).ToUpper = "PRE-FAILURE" Then bHasPreFailure = True
                                        If arAlarm(3).ToUpper = "ADVISORY" Then bHasAdvisory = True
                                        If arAlarm(0) = "MACHINE" Then
                                            sBody &= "Machine attribute " & arAlarm(1) & " " & arAlarm(2) & " " & arAlarm(3).ToUpper & vbCrLf
                                        Else
                                            sBody &= "Physical drive " & arAlarm(0) & " attribute " & arAlarm(1) & " " & arAlarm(2) & " " & arAlarm(3).ToUpper & vbCrLf
                                        End If
                                    End If
                                End If
                            Next
                        End If
                        ' Pre-failure outranks advisory, and NOCONTACT counts as advisory. With
                        ' neither present, the subject reports the alarms as cleared.
                        If bHasPreFailure Then
                            sEmailSubject = AppName & " ALARM MESSAGE PRE-FAILURE"
                        ElseIf bHasAdvisory Then
                            sEmailSubject = AppName & " ALARM MESSAGE ADVISORY"
                        ElseIf bHasLowDiskSpace Then
                            sEmailSubject = AppName & " ALARM MESSAGE LOW DRIVE SPACE"
                        Else
                            sEmailSubject = AppName & " ALARM MESSAGE ALARMS CLEARED"
                        End If
                        ' The recipient is passed as both sender and receiver. On failure, the
                        ' returned error text is written to the event log.
                        Dim bResult As Boolean = Utility.SendMail(My.Settings.EmailServer, sEmailRecipient, sEmailRecipient, sEmailSubject, sBody, Nothing, sError)
                        If bResult = False Then evlMain.WriteEntry("SendAlarmEmail to " & sEmailRecipient & " failed: " & sError)
                    Catch ex As Exception
                    End Try
                Catch ex As Exception
                End Try
            End If
        Next
    End Sub

    ''' <summary>
    ''' Once a second, this sends queued ForwardItems to remote services in order. Each entry is
    ''' peeked under the lock and removed only after its send attempt. A failed send is not retried,
    ''' because the send method swallows errors and the entry is removed anyway.
    ''' </summary>
    Private Sub Forwarder()
        Do
            Try
                Do Until colForwardHistoryItems.Count = 0
                    Dim oForwardItem As ForwardItem
                    SyncLock colForwardHistoryItems
                        oForwardItem = colForwardHistoryItems.Item(1)
                    End SyncLock
                    Dim oHistoryItem As HistoryItem = oForwardItem.aHistoryItem
                    ' The HistoryItem is shared with the ForwardItem, so receivers added to its
                    ' route after queueing are honoured here.
                    If oHistoryItem.colReceivers.Contains(oForwardItem.MachineName.ToUpper) = False Then
                        SendHistoryItemToService(oForwardItem.MachineName, oHistoryItem)
                    End If
                    SyncLock colForwardHistoryItems
                        colForwardHistoryItems.Remove(1)
                    End SyncLock
                Loop
            Catch ex As Exception
            End Try
            Try
                Thread.Sleep(1000)
            Catch ex As Exception
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' Asks each enterprise address for this machine's configuration. It merges the returned
    ''' address lists without case-sensitive duplicates and keeps the smallest returned check
    ''' interval. It saves any changes and records the time even when no server answered.
    ''' </summary>
    Private Sub GetConfigFromEnterprise()
        Try
            Dim arEntAddr As New ArrayList
            Dim bFound As Boolean = False
            ' 9999999 marks "no interval received", so the test below can tell whether any server
            ' sent CHECKEVERYMINUTES.
            Dim LowestCheckEveryMinutes As Long = 9999999L
            Dim ar As ArrayList = Utility.EnterpriseAddressesToArrayList(My.Settings.EnterpriseAddress)
            For Each sIPAddress As String In ar
                Dim dictCommands As New Dictionary(Of String, Object)
                dictCommands.Add("GETSERVICECONFIG", Environment.MachineName)
                Dim dict As Dictionary(Of String, Object) = SendCommandsToService(sIPAddress, dictCommands)
                ' SendCommandsToService returns an empty dictionary on failure, so an unreachable
                ' server simply adds nothing to the merge.
                If dict Is Nothing = False Then
                    For Each kvp As KeyValuePair(Of String, Object) In dict
                        Select Case kvp.Key.ToUpper
                            Case "ENTERPRISEADDRESS"
                                Dim arNew As ArrayList = Utility.EnterpriseAddressesToArrayList(kvp.Value)
                                For Each sAddress As String In arNew
                                    bFound = False
                                    For Each sInList As String In arEntAddr
                                        If sAddress.ToUpper = sInList.ToUpper Then
                                            bFound = True
                                            Exit For
                                        End If
                                    Next
                                    If bFound = False Then
                                        arEntAddr.Add(sAddress)
                                    End If
                                Next
                            Case "CHECKEVERYMINUTES"
                                ' kvp.Value is an Object, so this comparison and the assignment
                                ' rely on late-bound numeric conversion.
                                If kvp.Value < LowestCheckEveryMinutes Then LowestCheckEveryMinutes = kvp.Value
                        End Select
                    Next
                End If
            Next
            ' Example: replies of 15 and 5 give 5, and Timer1 is reset to 300000 ms. A reply of 0
            ' is clamped to 1 minute.
            If LowestCheckEveryMinutes <> 9999999L Then
                'at least one value found in enterprise
                If LowestCheckEveryMinutes < 1 Then LowestCheckEveryMinutes = 1
                My.Settings.CheckEveryMinutes = LowestCheckEveryMinutes
                Timer1.Interval = My.Settings.CheckEveryMinutes * 60000
            End If
            ' The stored address list is replaced only when some server returned addresses.
            ' Otherwise the current setting is kept.
            If arEntAddr.Count > 0 Then
                Dim sList As String = ""
                ' Joins with commas and no trailing separator. For example, the entries "a" and
                ' "b" become "a,b".
                For iItem As Long = 0 To arEntAddr.Count - 1
                    If iItem < arEntAddr.Count - 1 Then
                        sList &= arEntAddr.Item(iItem) & ","
                    Else
                        sList &= arEntAddr.Item(iItem)
                    End If
                Next
                My.Settings.EnterpriseAddress = sList
            End If
            My.Settings.Save()
            dtLastConfigFromEnterprise = Now
        Catch ex As Exception
            evlMain.WriteEntry("GetConfigFromEnterprise exception " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the given address text matches, ignoring case and surrounding spaces, any
    ''' address that DNS returns for this machine or for an EnterpriseAddress entry. The function
    ''' has no declared return type, so it returns a boxed Boolean.
    ''' </summary>
    Friend Function IsRemoteAddressTrusted(ByVal sIPAddress As String)
        Try
            'return true if the socket's remote address is a trusted enterprise administration list address
            Dim sRemoteAddr As String
            sRemoteAddr = sIPAddress.Trim.ToUpper
            Dim hostEntry As System.Net.IPHostEntry
            ' A failed local lookup is swallowed so the enterprise list is still checked.
            Try
                'is this machine's local address?
                hostEntry = System.Net.Dns.GetHostEntry(Environment.MachineName)
                For Each ip As System.Net.IPAddress In hostEntry.AddressList
                    Dim sCheckAddr As String = ip.ToString
                    If sCheckAddr.Trim.ToUpper = sRemoteAddr Then
                        Return True
                    End If
                Next
            Catch ex As Exception
            End Try
            ' One Try covers the whole enterprise loop, so a name that fails to resolve ends the
            ' search and the result falls through to False.
            Try
                'is the address in the enterprise administration list?
                Dim arEnterprise As ArrayList = Utility.EnterpriseAddressesToArrayList(My.Settings.EnterpriseAddress)
                For Each sEntName As String In arEnterprise
                    hostEntry = System.Net.Dns.GetHostEntry(sEntName)
                    For Each ip As System.Net.IPAddress In hostEntry.AddressList
                        Dim sCheck As String = ip.ToString
                        If sCheck.Trim.ToUpper = sRemoteAddr Then
                            Return True
                        End If
                    Next
                Next
            Catch ex As Exception
            End Try
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Matches the name, ignoring case, against the EnterpriseAddress entries as plain text with no
    ''' DNS lookup. So an entry only matches when the caller passes the same spelling.
    ''' </summary>
    Friend Function IsMachineInEnterpriseAddresses(ByVal sMachinename As String) As Boolean
        Try
            If sMachinename Is Nothing Then Return False
            If sMachinename.Trim = "" Then Return False
            Dim ar As ArrayList = Utility.EnterpriseAddressesToArrayList(My.Settings.EnterpriseAddress)
            For Each s As String In ar
                If s.ToUpper = sMachinename.ToUpper Then Return True
            Next
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Asks WindowsController to restart the machine. Any exception is ignored, so callers get no
    ''' failure signal.
    ''' </summary>
    Friend Sub Reboot()
        Try
            WindowsController.ExitWindows(RestartOptions.Reboot, True)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sends a command dictionary to port 24856 on a listed enterprise machine and reads back a
    ''' reply dictionary. It returns an empty dictionary when the commands are Nothing, the target
    ''' is not listed, or anything fails. Reads and writes time out after 30 seconds.
    ''' </summary>
    Friend Function SendCommandsToApp(ByVal sMachineName As String, ByVal dictCommands As Dictionary(Of String, Object)) As Dictionary(Of String, Object)
        'go to a client process and execute commands
        Dim dictResult As New Dictionary(Of String, Object)
        Dim tcp As New TcpClient
        Try
            If dictCommands Is Nothing Then Return dictResult
            ' Commands go only to names present in EnterpriseAddress, checked by text before any
            ' connection is made.
            If IsMachineInEnterpriseAddresses(sMachineName) = False Then Return dictResult
            tcp.ReceiveTimeout = 30000
            tcp.SendTimeout = 30000
            Dim peRemote As New IPEndPoint(Utility.GetIPAddressByMachineName(sMachineName, Utility.IPAddressPreference.IPv4ElseIPv6), 24856)
            tcp.Connect(peRemote)
            If tcp.Connected = True Then
                Dim ns As NetworkStream = tcp.GetStream
                If ns.CanWrite = True Then
                    Dim formatter As BinaryFormatter = New BinaryFormatter
                    formatter.Serialize(ns, dictCommands)
                    ns.Flush()
                    Dim bf As New BinaryFormatter
                    ' The reply is deserialized through DeserializationBinder rather than the
                    ' formatter's default type binding.
                    bf.Binder = New DeserializationBinder
                    dictResult = bf.Deserialize(ns)
                    ns.Close()
                    tcp.Close()
                End If
            End If
        Catch ex As Exception
        Finally
            ' The Finally close also runs after the early Returns and after the explicit close
            ' above, so every path releases the socket.
            tcp.Close()
        End Try
        Return dictResult
    End Function

    ''' <summary>
    ''' Polls the request field once a second and replays stored history to the local app for one
    ''' machine or all machines. The field is then reset so each request is handled once.
    ''' </summary>
    Private Sub SendMachineHistoryToApp()
        Do
            Try
                If sSendMachineHistoryToApp <> "" Then
                    If sSendMachineHistoryToApp = "<ALL>" Then
                        For Each oMachine As Machine In colMachines
                            SendSingleMachineHistoryToApp(oMachine.MachineName)
                        Next
                    Else
                        ' An unknown machine name is ignored, but the request is still cleared
                        ' below.
                        If colMachines.Contains(sSendMachineHistoryToApp) Then SendSingleMachineHistoryToApp(sSendMachineHistoryToApp)
                    End If
                    sSendMachineHistoryToApp = ""
                End If
            Catch ex As Exception
            End Try
            Try
                Thread.Sleep(1000)
            Catch ex As Exception
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' Replays a machine's stored history to the local app, oldest first. A failure on one item
    ''' does not stop the remaining items.
    ''' </summary>
    Private Sub SendSingleMachineHistoryToApp(ByVal sMachineName As String)
        Try
            Dim oMachine As Machine = colMachines.Item(sMachineName)
            For Each oHistoryItem As HistoryItem In oMachine.colDriveInfoHistory
                Try
                    SendHistoryItemToLocalApp(oHistoryItem)
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same request and reply exchange as SendCommandsToApp, but on port 24857, the port OnStart
    ''' listens on. It therefore talks to this service running on another machine.
    ''' </summary>
    Friend Function SendCommandsToService(ByVal sMachineName As String, ByVal dictCommands As Dictionary(Of String, Object)) As Dictionary(Of String, Object)
        'go to a service and execute commands
        Dim dictResult As New Dictionary(Of String, Object)
        Dim tcp As New TcpClient
        Try
            If dictCommands Is Nothing Then Return dictResult
            If IsMachineInEnterpriseAddresses(sMachineName) = False Then Return dictResult
            tcp.ReceiveTimeout = 30000
            tcp.SendTimeout = 30000
            Dim peRemote As New IPEndPoint(Utility.GetIPAddressByMachineName(sMachineName, Utility.IPAddressPreference.IPv4ElseIPv6), 24857)
            tcp.Connect(peRemote)
            If tcp.Connected = True Then
                Dim ns As NetworkStream = tcp.GetStream
                If ns.CanWrite = True Then
                    Dim formatter As BinaryFormatter = New BinaryFormatter
                    formatter.Serialize(ns, dictCommands)
                    ns.Flush()
                    Dim bf As New BinaryFormatter
                    bf.Binder = New DeserializationBinder
                    dictResult = bf.Deserialize(ns)
                    ns.Close()
                    tcp.Close()
                End If
            End If
        Catch ex As Exception
        Finally
            tcp.Close()
        End Try
        Return dictResult
    End Function

    ''' <summary>
    ''' Runs on a thread-pool thread at each Timer1 tick. Exceptions are swallowed so a failed check
    ''' does not end the timer callbacks.
    ''' </summary>
    Private Sub Timer1Elapsed(ByVal sender As System.Object, ByVal e As ElapsedEventArgs)
        Try
            CheckHardware()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes enterprise configuration only when addresses are set and the last refresh is over
    ''' 10 minutes old. For example, after a refresh at 10:00, a tick at 10:10:00.5 passes the test.
    ''' </summary>
    Private Sub Timer2Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs)
        Try
            If My.Settings.EnterpriseAddress <> "" Then
                If dtLastConfigFromEnterprise.AddMinutes(10) < Now Then
                    GetConfigFromEnterprise()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds one HistoryItem for this machine from disk SMART data, free disk space, adapter
    ''' disconnects and the configured ping, web and process checks. It then computes the
    ''' fingerprint, records this machine as the first receiver and enqueues the item.
    ''' HistoryProcess picks it up within about a second.
    ''' </summary>
    Friend Sub CheckHardware()
        Try
            Dim aHistoryItem As New HistoryItem
            Dim oDriveInformation As New DriveInformation
            aHistoryItem.DriveInfo = oDriveInformation
            Dim oMachineInformation As New MachineInformation
            Dim lindx As Long = 0

            Try
                For Each oPhysicalDisk As DriveInformation.PhysicalDisk In oDriveInformation.PhysicalDiskItems
                    Dim oAttrib As New MachineInformation.MachineAttribute
                    Dim sDisk As String = "" & oPhysicalDisk.DiskNumber
                    ' Disk numbers are left-padded to two digits. For example, disk 3 gets ID
                    ' "DISK03", while disk 12 stays "DISK12".
                    Do Until sDisk.Length >= 2
                        sDisk = "0" & sDisk
                    Loop
                    oAttrib.ID = "DISK" & sDisk
                    oAttrib.UniqueID = "DISK SPACE " & oPhysicalDisk.DiskNumber
                    oAttrib.Better = "+"
                    oAttrib.Description = "Free disk space"
                    oAttrib.DescriptionLong = "Percent free disk space for physical disk " & oPhysicalDisk.DiskNumber
                    oAttrib.FlagPerformance = True
                    oAttrib.Threshold = 5
                    oAttrib.Value = oPhysicalDisk.PercentFree
                    oAttrib.RawWord1 = oAttrib.Value
                    ' Free space at or below the 5 percent threshold is an advisory. For example,
                    ' 5 percent fails and 6 percent is OK.
                    oAttrib.Failure = oAttrib.Value <= oAttrib.Threshold
                    If oAttrib.Failure = True Then
                        oAttrib.FailureTypeAdvisory = True
                        oAttrib.Status = "Advisory"
                    Else
                        oAttrib.Status = "OK"
                    End If
                    oMachineInformation.Attributes.Add(oAttrib)
                Next
            Catch ex As Exception
            End Try

            ' NET attributes from the previous run are matched against the current set by
            ' Description. Each one now missing becomes a numbered EVT advisory event.
            Try
                lindx = 0
                If LastMachineInformation Is Nothing = False Then
                    For Each oAttrib As MachineInformation.MachineAttribute In LastMachineInformation.Attributes
                        If oAttrib.ID.StartsWith("NET") = True Then
                            Dim bFound As Boolean = False
                            For Each oCheck As MachineInformation.MachineAttribute In oMachineInformation.Attributes
                                If oCheck.ID.StartsWith("NET") = True Then
                                    If oCheck.Description = oAttrib.Description Then
                                        bFound = True
                                        Exit For
                                    End If
                                End If
                            Next
                            If bFound = False Then
                                Dim oEventAttrib As New MachineInformation.MachineAttribute
                                lindx = lindx + 1
                                oEventAttrib.ID = "EVT" & lindx
                                oEventAttrib.UniqueID = "EVENT NET DISCONNECT " & oAttrib.UniqueID
                                oEventAttrib.Better = ""
                                oEventAttrib.Description = oAttrib.Description & " Disconnected"
                                oEventAttrib.DescriptionLong = "Event. A network adapter that was previously connected has disconnected. Adapter name: " & oAttrib.Description
                                oEventAttrib.FlagCount = True
                                oEventAttrib.Threshold = 0
                                oEventAttrib.Value = 0
                                oEventAttrib.RawWord1 = oEventAttrib.Value
                                oEventAttrib.Failure = True
                                oEventAttrib.FailureTypeAdvisory = True
                                oEventAttrib.Status = "Advisory"
                                oMachineInformation.Attributes.Add(oEventAttrib)
                            End If
                        End If
                    Next
                End If

                Try
                    ' Ping IDs continue numbering from LastPingCntUsed instead of starting at 1.
                    lindx = oMachineInformation.LastPingCntUsed
                    Dim arSplit As String() = Split(My.Settings.Ping, vbCrLf)
                    For Each sLine As String In arSplit
                        sLine = sLine.Trim
                        If sLine <> "" Then
                            Dim arWork As String() = sLine.Split("|")
                            Dim PingAddr As String = arWork(0)
                            Dim iWaitSeconds As Long = Long.Parse(arWork(1))
                            Dim sDescription As String = arWork(2)
                            Dim PingResult As Boolean = False
                            Try
                                PingResult = My.Computer.Network.Ping(PingAddr, iWaitSeconds * 1000)
                                ' A failed ping is retried once after 5 seconds. Only two failures
                                ' produce the advisory, with value 0; success gives value 100.
                                If PingResult = False Then
                                    System.Threading.Thread.Sleep(5000)
                                    PingResult = My.Computer.Network.Ping(PingAddr, iWaitSeconds * 1000)
                                End If
                            Catch ex As Exception
                            End Try
                            Dim oMachineAttribute As New MachineInformation.MachineAttribute
                            If PingResult = False Then
                                lindx = lindx + 1
                                oMachineAttribute.ID = "PING" & lindx
                                oMachineAttribute.UniqueID = "PING " & sDescription
                                oMachineAttribute.Better = ""
                                oMachineAttribute.Description = sDescription
                                oMachineAttribute.DescriptionLong = "Two attempts failed to ping " & PingAddr & " within " & iWaitSeconds & " seconds."
                                oMachineAttribute.FlagPerformance = True
                                oMachineAttribute.Threshold = 0
                                oMachineAttribute.Value = 0
                                oMachineAttribute.RawWord1 = oMachineAttribute.Value
                                oMachineAttribute.Failure = True
                                oMachineAttribute.FailureTypeAdvisory = True
                                oMachineAttribute.Status = "Advisory"
                                oMachineInformation.Attributes.Add(oMachineAttribute)
                            Else
                                lindx = lindx + 1
                                oMachineAttribute.ID = "PING" & lindx
                                oMachineAttribute.UniqueID = "PING " & sDescription
                                oMachineAttribute.Better = ""
                                oMachineAttribute.Description = sDescription
                                oMachineAttribute.DescriptionLong = "Pinged " & PingAddr & " within " & iWaitSeconds & " seconds."
                                oMachineAttribute.FlagPerformance = True
                                oMachineAttribute.Threshold = 0
                                oMachineAttribute.Value = 100
                                oMachineAttribute.RawWord1 = oMachineAttribute.Value
                                oMachineAttribute.Status = "OK"
                                oMachineInformation.Attributes.Add(oMachineAttribute)
                            End If
                        End If
                    Next
                Catch ex As Exception
                End Try

                Try
                    lindx = 0
                    ' Web lines use the same address|seconds|description form. Any result other
                    ' than "200" after one retry five seconds later, including an empty result
                    ' after an exception, becomes an advisory that quotes the result.
                    Dim arSplit As String() = Split(My.Settings.Web, vbCrLf)
                    For Each sLine As String In arSplit
                        sLine = sLine.Trim
                        If sLine <> "" Then
                            Dim arWork As String() = sLine.Split("|")
                            Dim WebAddr As String = arWork(0)
                            Dim iWaitSeconds As Long = Long.Parse(arWork(1))
                            Dim sDescription As String = arWork(2)
                            Dim WebResult As String = ""
                            Try
                                WebResult = Utility.WebTest(WebAddr, AppName, iWaitSeconds * 1000)
                                If WebResult <> "200" Then
                                    System.Threading.Thread.Sleep(5000)
                                    WebResult = Utility.WebTest(WebAddr, AppName, iWaitSeconds * 1000)
                                End If
                            Catch ex As Exception
                            End Try
                            Dim oMachineAttribute As New MachineInformation.MachineAttribute
                            If WebResult <> "200" Then
                                lindx = lindx + 1
                                oMachineAttribute.ID = "WEB" & lindx
                                oMachineAttribute.UniqueID = "WEB " & sDescription
                                oMachineAttribute.Better = ""
                                oMachineAttribute.Description = sDescription
                                oMachineAttribute.DescriptionLong = "Two attempts failed to load " & WebAddr & " within " & iWaitSeconds & " seconds with a status code of 200. Result: " & WebResult
                                oMachineAttribute.FlagPerformance = True
                                oMachineAttribute.Threshold = 0
                                oMachineAttribute.Value = 0
                                oMachineAttribute.RawWord1 = oMachineAttribute.Value
                                oMachineAttribute.Failure = True
                                oMachineAttribute.FailureTypeAdvisory = True
                                oMachineAttribute.Status = "Advisory"
                                oMachineInformation.Attributes.Add(oMachineAttribute)
                            Else
                                lindx = lindx + 1
                                oMachineAttribute.ID = "WEB" & lindx
                                oMachineAttribute.UniqueID = "WEB " & sDescription
                                oMachineAttribute.Better = ""
                                oMachineAttribute.Description = sDescription
                                oMachineAttribute.DescriptionLong = "Loaded " & WebAddr & " within " & iWaitSeconds & " seconds with a status code of 200."
                                oMachineAttribute.FlagPerformance = True
                                oMachineAttribute.Threshold = 0
                                oMachineAttribute.Value = 100
                                oMachineAttribute.RawWord1 = oMachineAttribute.Value
                                oMachineAttribute.Status = "OK"
                                oMachineInformation.Attributes.Add(oMachineAttribute)
                            End If
                        End If
                    Next
                Catch ex As Exception
                End Try

                Try
                    lindx = 0
                    Dim bFound As Boolean = False
                    ' Process lines have the form name|description. The name is compared, trimmed
                    ' and ignoring case, with Process.ProcessName, which has no ".exe" extension.
                    Dim arSplit As String() = Split(My.Settings.Process, vbCrLf)
                    For Each sLine As String In arSplit
                        sLine = sLine.Trim
                        If sLine <> "" Then
                            Dim arWork As String() = sLine.Split("|")
                            Dim sProcessName As String = arWork(0)
                            Dim sDescription As String = arWork(1)
                            bFound = False
                            Try
                                For Each oProcess As Diagnostics.Process In Diagnostics.Process.GetProcesses
                                    If oProcess.ProcessName.ToUpper.Trim = sProcessName.ToUpper.Trim Then
                                        bFound = True
                                        Exit For
                                    End If
                                Next
                            Catch ex As Exception
                            End Try
                            Dim oMachineAttribute As New MachineInformation.MachineAttribute
                            If bFound = False Then
                                lindx = lindx + 1
                                oMachineAttribute.ID = "PROC" & lindx
                                oMachineAttribute.UniqueID = "PROCESS " & sDescription
                                oMachineAttribute.Better = ""
                                oMachineAttribute.Description = sDescription
                                oMachineAttribute.DescriptionLong = "Process " & sProcessName & " is not running"
                                oMachineAttribute.FlagPerformance = True
                                oMachineAttribute.Threshold = 0
                                oMachineAttribute.Value = 0
                                oMachineAttribute.RawWord1 = oMachineAttribute.Value
                                oMachineAttribute.Failure = True
                                oMachineAttribute.FailureTypeAdvisory = True
                                oMachineAttribute.Status = "Advisory"
                                oMachineInformation.Attributes.Add(oMachineAttribute)
                            Else
                                lindx = lindx + 1
                                oMachineAttribute.ID = "PROC" & lindx
                                oMachineAttribute.UniqueID = "PROCESS " & sDescription
                                oMachineAttribute.Better = ""
                                oMachineAttribute.Description = sDescription
                                oMachineAttribute.DescriptionLong = "Process " & sProcessName & " is running"
                                oMachineAttribute.FlagPerformance = True
                                oMachineAttribute.Threshold = 0
                                oMachineAttribute.Value = 100
                                oMachineAttribute.RawWord1 = oMachineAttribute.Value
                                oMachineAttribute.Status = "OK"
                                oMachineInformation.Attributes.Add(oMachineAttribute)
                            End If
                        End If
                    Next
                Catch ex As Exception
                End Try

                ' The snapshot is kept only when the block above completes, since the next run's
                ' disconnect detection compares against it.
                LastMachineInformation = oMachineInformation

            Catch ex As Exception
            End Try

            aHistoryItem.MachineInfo = oMachineInformation
            aHistoryItem.MachineName = Environment.MachineName
            ' The fingerprint is computed after MachineInfo and MachineName are set, so it covers
            ' the attributes built above.
            aHistoryItem.CalcAlarmFingerprint()

            Dim oRouteItem As New HistoryItemRouteItem
            oRouteItem.MachineName = Environment.MachineName
            oRouteItem.AppVersion = AppVersion
            ' The route key is the upper-case machine name, the form HistoryProcess and Forwarder
            ' check, so the item is never forwarded back to this machine's own name.
            aHistoryItem.colReceivers.Add(oRouteItem, Environment.MachineName.ToUpper)

            SyncLock colInboundHistoryItems
                colInboundHistoryItems.Add(aHistoryItem)
            End SyncLock
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Pushes one HistoryItem one way to port 24856 at this machine's own resolved address, without
    ''' reading a reply. Errors, such as nothing listening, are swallowed.
    ''' </summary>
    Private Sub SendHistoryItemToLocalApp(ByVal aHistoryItem As HistoryItem)
        Dim tcp As New TcpClient
        Try
            If aHistoryItem Is Nothing Then Exit Sub
            tcp.ReceiveTimeout = 30000
            tcp.SendTimeout = 30000
            Dim peRemote As New IPEndPoint(Utility.GetIPAddressByMachineName(Environment.MachineName, Utility.IPAddressPreference.IPv4ElseIPv6), 24856)
            tcp.Connect(peRemote)
            If tcp.Connected = True Then
                Dim ns As NetworkStream = tcp.GetStream
                If ns.CanWrite = True Then
                    Dim formatter As BinaryFormatter = New BinaryFormatter
                    formatter.Serialize(ns, aHistoryItem)
                    ns.Flush()
                    ns.Close()
                    tcp.Close()
                End If
            End If
        Catch ex As Exception
        Finally
            tcp.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Pushes one HistoryItem one way to port 24857 on the named machine. Unlike
    ''' SendCommandsToService it does no address-list check, because its targets come from the
    ''' enterprise lists in HistoryProcess.
    ''' </summary>
    Private Sub SendHistoryItemToService(ByVal sMachineName As String, ByVal aHistoryItem As HistoryItem)
        Dim tcp As New TcpClient
        Try
            If aHistoryItem Is Nothing Then Exit Sub
            tcp.ReceiveTimeout = 30000
            tcp.SendTimeout = 30000
            Dim peRemote As New IPEndPoint(Utility.GetIPAddressByMachineName(sMachineName, Utility.IPAddressPreference.IPv4ElseIPv6), 24857)
            tcp.Connect(peRemote)
            If tcp.Connected = True Then
                Dim ns As NetworkStream = tcp.GetStream
                If ns.CanWrite = True Then
                    Dim formatter As BinaryFormatter = New BinaryFormatter
                    formatter.Serialize(ns, aHistoryItem)
                    ns.Flush()
                    ns.Close()
                    tcp.Close()
                End If
            End If
        Catch ex As Exception
        Finally
            tcp.Close()
        End Try
    End Sub

End Class
End Namespace
