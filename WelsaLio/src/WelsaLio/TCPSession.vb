Imports DalbeTix
Imports System.Net.Sockets
Imports System.Net
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Collections.Generic
Namespace WelsaLio
''' <summary>
''' Serves one accepted TCP connection from start to finish. It reads a single binary-serialized
''' object from the client stream. A history item is queued on the owning service; a command
''' dictionary is run and a response dictionary is written back on the same stream.
''' </summary>
Public Class TCPSession

    ''' <summary>
    ''' The socket underneath the TcpClient. It is closed after a successful exchange and then
    ''' dropped.
    ''' </summary>
    Private _clientSocket As Socket
    ''' <summary>
    ''' The network stream obtained in the constructor. Both the request read and the response write
    ''' go through it.
    ''' </summary>
    Private _Stream As Stream
    ''' <summary>
    ''' Kept so the remote endpoint can be read for the trust check, and so the connection can be
    ''' closed when the exchange fails.
    ''' </summary>
    Private _oTCPClient As TcpClient
    ''' <summary>
    ''' The service instance whose collections, settings timer, event log and helpers this session
    ''' reads and changes.
    ''' </summary>
    Private _caller As WelsaLio

    ''' <summary>
    ''' Only captures the socket and stream; no reading happens until ProcessRequest is called.
    ''' </summary>
    Public Sub New(ByVal caller As WelsaLio, ByVal client As TcpClient)
        _caller = caller
        _oTCPClient = client
        _clientSocket = client.Client
        _Stream = client.GetStream()
    End Sub

    ''' <summary>
    ''' Handles exactly one request per connection, then closes it. On success the stream and socket
    ''' are closed. On any exception only the TcpClient is closed, and the exception text goes to
    ''' the caller's event log. In both cases the stream and socket references are cleared
    ''' afterwards.
    ''' </summary>
    Public Sub ProcessRequest()
        Try
            Dim oBinaryFormatter As New BinaryFormatter
            ' The binder is set before Deserialize, so every type named in the incoming data is
            ' resolved through DalbeTix.DeserializationBinder.
            oBinaryFormatter.Binder = New DalbeTix.DeserializationBinder()

            ' Blocks until one complete object graph has been read; a second object sent on the
            ' same connection is never read.
            Dim oObject As Object = oBinaryFormatter.Deserialize(_Stream)

            ' Dispatch goes by the upper-cased short type name, not by TypeOf. A generic
            ' Dictionary reports its name as "Dictionary`2", which still starts with DICTIONARY.
            ' An object of any other type gets no reply and the connection is simply closed.
            Dim sTypeName = oObject.GetType.Name.ToUpper
            If sTypeName.StartsWith("HISTORYITEM") Then

                Dim oHistoryItem As HistoryItem = CType(oObject, HistoryItem)
                ' colReceivers is keyed by the upper-cased machine name. An item that already
                ' lists this machine is dropped, so an item routed back here is not queued a
                ' second time.
                If Not oHistoryItem.colReceivers.Contains(System.Environment.MachineName.ToUpper) Then
                    Dim oHistoryItemRouteItem As New HistoryItemRouteItem
                    oHistoryItemRouteItem.MachineName = System.Environment.MachineName
                    oHistoryItemRouteItem.AppVersion = _caller.AppVersion
                    ' This machine is recorded under the same upper-cased key that the Contains
                    ' check above uses, so later hops see that the item passed here.
                    oHistoryItem.colReceivers.Add(oHistoryItemRouteItem, System.Environment.MachineName.ToUpper)
                    ' The lock is taken on the shared inbound collection object itself while the
                    ' item is appended.
                    SyncLock _caller.colInboundHistoryItems
                        _caller.colInboundHistoryItems.Add(oHistoryItem)
                    End SyncLock
                End If

            ElseIf sTypeName.StartsWith("DICTIONARY") Then
                ' If the dictionary has other type arguments, this cast throws; the Catch below
                ' logs the error and no response is sent.
                Dim dictCommand As Dictionary(Of String, Object) = CType(oObject, Dictionary(Of String, Object))
                ' Trust is decided only from the remote IP address, passed as a string to the
                ' caller's IsRemoteAddressTrusted. ProcessCommand sees nothing but the resulting
                ' flag.
                Dim dictResponse As Dictionary(Of String, Object) = ProcessCommand(dictCommand, _caller.IsRemoteAddressTrusted(CType(_oTCPClient.Client.RemoteEndPoint, IPEndPoint).Address.ToString))
                Dim oBinaryFormatter2 As New BinaryFormatter
                ' The reply is written with a fresh formatter and no binder, then flushed before
                ' the stream is closed, so the client receives the whole dictionary.
                oBinaryFormatter2.Serialize(_Stream, dictResponse)
                _Stream.Flush()
            End If
            _Stream.Close()
            _clientSocket.Close()
        Catch ex As Exception
            _oTCPClient.Close()
            _caller.evlMain.WriteEntry("TCPSession exception " & ex.ToString)
        End Try

        ' This runs whether or not the exchange succeeded.
        Try
            _Stream = Nothing
            _clientSocket = Nothing
        Catch ex As Exception
        End Try
        Finalize()
    End Sub

    ''' <summary>
    ''' Walks the command keys in enumeration order, matching them case-insensitively through
    ''' ToUpper; unknown keys are ignored. GETSERVICECONFIG is the only key answered for an
    ''' untrusted sender. Any exception outside the REBOOT branch is swallowed and skips the
    ''' remaining keys, and whatever was built so far is returned. Response keys must be unique,
    ''' because Add throws on a repeat. For example, a command with both GETSERVICECONFIG and
    ''' GETSETTINGS adds ENTERPRISEADDRESS twice, so processing stops at the second Add.
    ''' </summary>
    Private Function ProcessCommand(ByVal dictCommand As Dictionary(Of String, Object), bFromTrustedEndpoint As Boolean) As Dictionary(Of String, Object)
        Dim dictResponse As New Dictionary(Of String, Object)
        Try
            If Not dictCommand Is Nothing Then
                For Each kvp As KeyValuePair(Of String, Object) In dictCommand
                    Select Case kvp.Key.ToUpper
                        Case "GETSERVICECONFIG"
                            ' This is answered regardless of the trust flag.
                            dictResponse.Add("ENTERPRISEADDRESS", My.Settings.EnterpriseAddress)
                            dictResponse.Add("CHECKEVERYMINUTES", My.Settings.CheckEveryMinutes)

                        Case "CHECKEVERYMINUTES"
                            If bFromTrustedEndpoint Then
                                ' The value is cast to Long and clamped to at least 1 before it is
                                ' saved. The live timer is then updated without a restart. For
                                ' example, 7 gives 420000 ms, while 0 becomes 1 and gives 60000
                                ' ms.
                                My.Settings.CheckEveryMinutes = CType(kvp.Value, Long)
                                If My.Settings.CheckEveryMinutes < 1 Then My.Settings.CheckEveryMinutes = 1
                                My.Settings.Save()
                                _caller.Timer1.Interval = 60000 * My.Settings.CheckEveryMinutes
                            End If

                        Case "ENTERPRISEADDRESS"
                            If bFromTrustedEndpoint Then
                                ' Each setting command saves at once, so a later key that fails in
                                ' the same command does not undo settings already stored.
                                My.Settings.EnterpriseAddress = CType(kvp.Value, String)
                                My.Settings.Save()
                            End If

                        Case "FORWARDALL"
                            If bFromTrustedEndpoint Then
                                ' CType from Object uses Visual Basic conversion rules. A value
                                ' that cannot convert to Boolean throws, and the remaining keys
                                ' are skipped.
                                My.Settings.ForwardAll = CType(kvp.Value, Boolean)
                                My.Settings.Save()
                            End If

                        Case "FORWARDADVISORY"
                            If bFromTrustedEndpoint Then
                                My.Settings.ForwardAdvisory = CType(kvp.Value, Boolean)
                                My.Settings.Save()
                            End If

                        Case "FORWARDPREFAILURE"
                            If bFromTrustedEndpoint Then
                                My.Settings.ForwardPreFailure = CType(kvp.Value, Boolean)
                                My.Settings.Save()
                            End If

                        Case "FORWARDINGENTERPRISEADDRESS"
                            If bFromTrustedEndpoint Then
                                My.Settings.ForwardingEnterpriseAddress = CType(kvp.Value, String)
                                My.Settings.Save()
                            End If

                        Case "NUMBEROFSAMPLESTOKEEP"
                            If bFromTrustedEndpoint Then
                                ' Unlike CHECKEVERYMINUTES, no lower bound is applied to this
                                ' value before saving.
                                My.Settings.NumberOfSamplesToKeep = CType(kvp.Value, Long)
                                My.Settings.Save()
                            End If

                        Case "ALARMONNOCONTACT"
                            If bFromTrustedEndpoint Then
                                My.Settings.AlarmOnNoContact = CType(kvp.Value, Boolean)
                                My.Settings.Save()
                            End If

                        Case "NOCONTACTALARMMINUTES"
                            If bFromTrustedEndpoint Then
                                My.Settings.NoContactAlarmMinutes = CType(kvp.Value, Long)
                                My.Settings.Save()
                            End If

                        Case "ONALARMSENDEMAIL"
                            If bFromTrustedEndpoint Then
                                My.Settings.OnAlarmSendEmail = CType(kvp.Value, Boolean)
                                My.Settings.Save()
                            End If

                        Case "EMAILADDRESS"
                            If bFromTrustedEndpoint Then
                                My.Settings.EmailAddress = CType(kvp.Value, String)
                                My.Settings.Save()
                            End If

                        Case "EMAILSERVER"
                            If bFromTrustedEndpoint Then
                                My.Settings.EmailServer = CType(kvp.Value, String)
                                My.Settings.Save()
                            End If

                        Case "PING"
                            If bFromTrustedEndpoint Then
                                My.Settings.Ping = CType(kvp.Value, String)
                                My.Settings.Save()
                            End If

                        Case "WEB"
                            If bFromTrustedEndpoint Then
                                My.Settings.Web = CType(kvp.Value, String)
                                My.Settings.Save()
                            End If

                        Case "PROCESS"
                            If bFromTrustedEndpoint Then
                                My.Settings.Process = CType(kvp.Value, String)
                                My.Settings.Save()
                            End If

                        Case "CUSTOMMACHINEALARMS"
                            If bFromTrustedEndpoint Then
                                My.Settings.CustomMachineAlarms = CType(kvp.Value, String)
                                My.Settings.Save()
                                ' The stored string is also deserialized into the caller's live
                                ' collection, so the next check uses the new alarms without a
                                ' reload.
                                _caller.colCustomMachineAlarms = Utility.DeSerializeCustomAlarmSettings(My.Settings.CustomMachineAlarms)
                            End If

                        Case "GETCUSTOMMACHINEALARMS"
                            If bFromTrustedEndpoint Then
                                ' Returns the raw stored string, exactly as CUSTOMMACHINEALARMS
                                ' saved it.
                                dictResponse.Add("CUSTOMMACHINEALARMS", My.Settings.CustomMachineAlarms)
                            End If

                        Case "LICENSEDNUMBEROFCLIENTS"
                            If bFromTrustedEndpoint Then
                                My.Settings.LicensedNumberOfClients = CType(kvp.Value, Long)
                                My.Settings.Save()
                            End If

                        Case "GETSETTINGS"
                            If bFromTrustedEndpoint Then
                                ' Fifteen settings are returned under the same keys the setter
                                ' commands use, so the returned dictionary can be sent back as a
                                ' command. CustomMachineAlarms and LicensedNumberOfClients are not
                                ' included.
                                dictResponse.Add("CHECKEVERYMINUTES", My.Settings.CheckEveryMinutes)
                                dictResponse.Add("ENTERPRISEADDRESS", My.Settings.EnterpriseAddress)
                                dictResponse.Add("FORWARDALL", My.Settings.ForwardAll)
                                dictResponse.Add("FORWARDADVISORY", My.Settings.ForwardAdvisory)
                                dictResponse.Add("FORWARDPREFAILURE", My.Settings.ForwardPreFailure)
                                dictResponse.Add("FORWARDINGENTERPRISEADDRESS", My.Settings.ForwardingEnterpriseAddress)
                                dictResponse.Add("NUMBEROFSAMPLESTOKEEP", My.Settings.NumberOfSamplesToKeep)
                                dictResponse.Add("ALARMONNOCONTACT", My.Settings.AlarmOnNoContact)
                                dictResponse.Add("NOCONTACTALARMMINUTES", My.Settings.NoContactAlarmMinutes)
                                dictResponse.Add("ONALARMSENDEMAIL", My.Settings.OnAlarmSendEmail)
                                dictResponse.Add("EMAILADDRESS", My.Settings.EmailAddress)
                                dictResponse.Add("EMAILSERVER", My.Settings.EmailServer)
                                dictResponse.Add("PING", My.Settings.Ping)
                                dictResponse.Add("WEB", My.Settings.Web)
                                dictResponse.Add("PROCESS", My.Settings.Process)
                            End If

                        Case "CHECKNOW"
                            If bFromTrustedEndpoint Then
                                ' The hardware check runs synchronously on this session's thread
                                ' before the reply is sent. Switching Enabled off and on then
                                ' restarts the timer's countdown, so the next scheduled check
                                ' comes a full interval later.
                                Call _caller.CheckHardware()
                                _caller.Timer1.Enabled = False
                                _caller.Timer1.Enabled = True
                            End If

                        Case "GETFORWARDQUEUEDEPTH"
                            If bFromTrustedEndpoint Then
                                ' Reports the number of items currently waiting in the forward
                                ' collection.
                                dictResponse.Add("FORWARDQUEUEDEPTH", _caller.colForwardHistoryItems.Count)
                            End If

                        Case "HIDESON"
                            If bFromTrustedEndpoint Then
                                ' The value is used as the Collection key. A missing key makes
                                ' Item throw, so OK is not added and the remaining keys are
                                ' skipped.
                                Dim oMachine As Machine = CType(_caller.colMachines.Item(kvp.Value), Machine)
                                oMachine.Hidden = True
                                dictResponse.Add("OK", Nothing)
                            End If

                        Case "HIDESOFF"
                            If bFromTrustedEndpoint Then
                                Dim oMachine As Machine = CType(_caller.colMachines.Item(kvp.Value), Machine)
                                oMachine.Hidden = False
                                dictResponse.Add("OK", Nothing)
                            End If

                        Case "HIDEOFFALL"
                            If bFromTrustedEndpoint Then
                                ' Clears Hidden on every kept machine; IgnoreAlarms is left as it
                                ' is.
                                For Each oMachine As Machine In _caller.colMachines
                                    If oMachine.Hidden Then oMachine.Hidden = False
                                Next
                                dictResponse.Add("OK", Nothing)
                            End If

                        Case "IGNOREALARMSON"
                            If bFromTrustedEndpoint Then
                                Dim oMachine As Machine = CType(_caller.colMachines.Item(kvp.Value), Machine)
                                oMachine.IgnoreAlarms = True
                                dictResponse.Add("OK", Nothing)
                            End If

                        Case "IGNOREALARMSOFF"
                            If bFromTrustedEndpoint Then
                                Dim oMachine As Machine = CType(_caller.colMachines.Item(kvp.Value), Machine)
                                oMachine.IgnoreAlarms = False
                                dictResponse.Add("OK", Nothing)
                            End If

                        Case "REMOVEMACHINE"
                            If bFromTrustedEndpoint Then
                                ' Removing a key that is not present throws, with the same effect
                                ' as a missing key in HIDESON.
                                _caller.colMachines.Remove(kvp.Value)
                                dictResponse.Add("OK", Nothing)
                            End If

                        Case "GETMACHINECOLLECTIONSTATUS"
                            If bFromTrustedEndpoint Then
                                For Each oMachine As Machine In _caller.colMachines
                                    Dim oMachineStatus As New MachineStatus
                                    oMachineStatus.MachineName = oMachine.MachineName
                                    oMachineStatus.IgnoreAlarms = oMachine.IgnoreAlarms
                                    oMachineStatus.Hidden = oMachine.Hidden
                                    ' One entry per machine, keyed by prefix plus name; machine
                                    ' PC1 becomes "MACHINESTATUS-PC1". Each MachineStatus carries
                                    ' only the name and the two flags.
                                    dictResponse.Add("MACHINESTATUS-" & oMachine.MachineName, oMachineStatus)
                                Next
                            End If

                        Case "GETMACHINECOLLECTION"
                            If bFromTrustedEndpoint Then
                                ' Adds nothing to the response; it only records the requested
                                ' value. Concatenating with "" turns a Nothing value into an empty
                                ' string.
                                _caller.sSendMachineHistoryToApp = "" & kvp.Value
                            End If

                        Case "REBOOT"
                            If bFromTrustedEndpoint Then
                                Try
                                    ' The app at the given address is asked only if that address
                                    ' is among the enterprise addresses. The machine reboots only
                                    ' if the reply holds a key equal to YES in any letter case.
                                    ' The inner Try makes a failed connection or cast end only
                                    ' this key, not the whole command.
                                    Dim sEnterpriseAddress As String = CType(kvp.Value, String)
                                    If _caller.IsMachineInEnterpriseAddresses(sEnterpriseAddress) Then
                                        Dim dictWriteCommand As New Dictionary(Of String, Object)
                                        ' The question carries this machine's name, so the
                                        ' receiving app can tell which machine is asking.
                                        dictWriteCommand.Add("DOYOUWANTMETOREBOOT", System.Environment.MachineName)
                                        Dim dictReadResponse As Dictionary(Of String, Object) = _caller.SendCommandsToApp(sEnterpriseAddress, dictWriteCommand)
                                        If Not dictReadResponse Is Nothing Then
                                            For Each kvpResponse As KeyValuePair(Of String, Object) In dictReadResponse
                                                Select Case kvpResponse.Key.ToUpper
                                                    Case "YES"
                                                        _caller.evlMain.WriteEntry("Remote reboot")
                                                        _caller.Reboot()
                                                End Select
                                            Next
                                        End If
                                    End If
                                Catch ex As Exception
                                End Try
                            End If

                    End Select
                Next
            End If
        Catch ex As Exception
        End Try
        Return dictResponse
    End Function
End Class
End Namespace
