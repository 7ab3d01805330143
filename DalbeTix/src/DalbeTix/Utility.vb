Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.Serialization.Formatters.Binary

Namespace DalbeTix
''' <summary>
''' Helpers shared by the service and the client.
''' </summary>
Public Class Utility

    ''' <summary>
    ''' Chooses what GetIPAddressByMachineName returns from a name's addresses.
    ''' </summary>
    Public Enum IPAddressPreference
        ''' <summary>The name's first IPv4 address, else its first IPv6 address.</summary>
        IPv4ElseIPv6
        ''' <summary>IPAddress.Any when the name has an IPv4 address, else IPv6Any.</summary>
        IPv4ElseIPv6Any
    End Enum

    ''' <summary>
    ''' The comma-separated names, trimmed, empties dropped.
    ''' </summary>
    Public Shared Function EnterpriseAddressesToArrayList(ByVal sCSV As String) As ArrayList
        ' Example: " a, ,b " gives a list of a and b. Nothing gives an empty list.
        Dim oArrayList As New ArrayList
        If sCSV Is Nothing Then Return oArrayList
        For Each sName As String In sCSV.Split(","c)
            sName = sName.Trim
            If sName <> "" Then oArrayList.Add(sName)
        Next
        Return oArrayList
    End Function

    ''' <summary>
    ''' Nothing when the name does not resolve or has neither an IPv4 nor an IPv6 address.
    ''' </summary>
    Public Shared Function GetIPAddressByMachineName(ByVal sMachineName As String, ByVal preference As IPAddressPreference) As IPAddress
        Dim ipv4 As IPAddress = Nothing
        Dim ipv6 As IPAddress = Nothing
        Try
            ' Only the first address of each family is kept. Any DNS error, including a name that
            ' does not resolve, returns Nothing.
            For Each ip As IPAddress In System.Net.Dns.GetHostEntry(sMachineName).AddressList
                If ip.AddressFamily = AddressFamily.InterNetwork AndAlso ipv4 Is Nothing Then ipv4 = ip
                If ip.AddressFamily = AddressFamily.InterNetworkV6 AndAlso ipv6 Is Nothing Then ipv6 = ip
            Next
        Catch ex As Exception
            Return Nothing
        End Try
        If preference = IPAddressPreference.IPv4ElseIPv6Any Then
            ' This mode returns the wildcard address of the family found, never the host's own
            ' address. A name with only IPv6 addresses gives IPv6Any.
            If ipv4 IsNot Nothing Then Return IPAddress.Any
            If ipv6 IsNot Nothing Then Return IPAddress.IPv6Any
            Return Nothing
        End If
        If ipv4 IsNot Nothing Then Return ipv4
        Return ipv6
    End Function

    ''' <summary>
    ''' The custom alarm collection as base64 text of its binary serialization, for My.Settings.
    ''' </summary>
    Public Shared Function SerializeCustomAlarmSettings(ByVal colCustomMachineAlarms As Collection) As String
        ' The output is the format DeSerializeCustomAlarmSettings reads back, a Collection
        ' serialized in binary and then base64-encoded.
        Using ms As New MemoryStream
            Dim formatter As New BinaryFormatter
            formatter.Serialize(ms, colCustomMachineAlarms)
            Return Convert.ToBase64String(ms.ToArray())
        End Using
    End Function

    ''' <summary>
    ''' An empty or unreadable string gives an empty Collection.
    ''' </summary>
    Public Shared Function DeSerializeCustomAlarmSettings(ByVal sSettings As String) As Collection
        Try
            If sSettings Is Nothing OrElse sSettings.Trim = "" Then Return New Collection
            ' Text that is not valid base64 throws here, and the Catch turns that into an empty
            ' Collection.
            Using ms As New MemoryStream(Convert.FromBase64String(sSettings))
                Dim formatter As New BinaryFormatter
                formatter.Binder = New DeserializationBinder()
                ' Data that deserializes to anything other than a Collection also falls through to
                ' an empty Collection.
                Dim col As Collection = TryCast(formatter.Deserialize(ms), Collection)
                If col IsNot Nothing Then Return col
            End Using
        Catch ex As Exception
        End Try
        Return New Collection
    End Function

    ''' <summary>
    ''' Applies the alarm settings stored for the item's machine to its attributes, found by
    ''' UniqueID, then computes the disks' flags and the item's fingerprint again.
    ''' </summary>
    Public Shared Sub ProcessCustomAlarmSettings(ByVal colCustomMachineAlarms As Collection, ByVal aHistoryItem As HistoryItem)
        Dim colAlarmSettings As Collection = Nothing
        Try
            If colCustomMachineAlarms IsNot Nothing AndAlso colCustomMachineAlarms.Contains(aHistoryItem.MachineName) Then
                ' If the stored entry is not a CustomMachineAlarms, the cast throws and
                ' colAlarmSettings stays Nothing. Only the flag and fingerprint recomputation
                ' below then runs.
                colAlarmSettings = CType(colCustomMachineAlarms(aHistoryItem.MachineName), CustomMachineAlarms).colAlarmSettings
            End If
        Catch ex As Exception
        End Try

        If colAlarmSettings IsNot Nothing Then
            If aHistoryItem.MachineInfo IsNot Nothing Then
                For Each a As MachineInformation.MachineAttribute In aHistoryItem.MachineInfo.Attributes
                    If colAlarmSettings.Contains(a.UniqueID) Then
                        Dim setting As AlarmSetting = CType(colAlarmSettings(a.UniqueID), AlarmSetting)
                        If setting.IgnoreAlarm Then
                            a.CustomAlarmIgnore = True
                        Else
                            ' A custom threshold replaces the machine attribute's own threshold
                            ' before Failure is recomputed.
                            a.Threshold = setting.CustomThreshold
                            a.CustomAlarmSetting = True
                        End If
                        ' An ignored alarm never fails. Otherwise, Value 10 against a custom
                        ' Threshold of 20 fails. Failures set here are always reported as
                        ' advisory.
                        a.Failure = (Not setting.IgnoreAlarm) AndAlso a.Value <= a.Threshold
                        a.FailureTypeAdvisory = a.Failure
                        a.Status = If(a.Failure, "Advisory", "OK")
                    End If
                Next
            End If
            If aHistoryItem.DriveInfo IsNot Nothing Then
                For Each disk As DriveInformation.PhysicalDisk In aHistoryItem.DriveInfo.PhysicalDiskItems
                    For Each a As DriveInformation.SMARTAttribute In disk.SMART
                        ' For SMART attributes only IgnoreAlarm is honored. A stored
                        ' CustomThreshold does not change them.
                        If colAlarmSettings.Contains(a.UniqueID) AndAlso CType(colAlarmSettings(a.UniqueID), AlarmSetting).IgnoreAlarm Then
                            a.Failure = False
                            a.FailureTypeAdvisory = False
                            a.FailureTypePreFailure = False
                            a.Status = "OK"
                        End If
                    Next
                Next
            End If
        End If

        ' The disk flags are rebuilt from the attributes even when no settings apply. An attribute
        ' cleared above therefore no longer marks its disk.
        If aHistoryItem.DriveInfo IsNot Nothing Then
            For Each disk As DriveInformation.PhysicalDisk In aHistoryItem.DriveInfo.PhysicalDiskItems
                disk.SMARTAdvisory = False
                disk.SMARTPreFailure = False
                For Each a As DriveInformation.SMARTAttribute In disk.SMART
                    If a.Failure AndAlso a.FailureTypeAdvisory Then disk.SMARTAdvisory = True
                    If a.Failure AndAlso a.FailureTypePreFailure Then disk.SMARTPreFailure = True
                Next
            Next
        End If
        Try
            ' The fingerprint is computed last, so it reflects the adjusted failures.
            aHistoryItem.CalcAlarmFingerprint()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sends by SMTP to sServer. False, with the reason in sError, when it fails.
    ''' </summary>
    Public Shared Function SendMail(ByVal sServer As String, ByVal sFrom As String, ByVal sTo As String, ByVal sSubject As String, ByVal sBody As String, ByVal asAttachments As String(), ByRef sError As String) As Boolean
        Try
            ' Disposing the message also releases the attachment files.
            Using message As New Mail.MailMessage(sFrom, sTo, sSubject, sBody)
                If asAttachments IsNot Nothing Then
                    For Each sFile As String In asAttachments
                        ' A missing attachment file throws, which makes SendMail return False with
                        ' that error's message.
                        message.Attachments.Add(New Mail.Attachment(sFile))
                    Next
                End If
                Dim client As New Mail.SmtpClient(sServer)
                client.Send(message)
            End Using
            ' sError is set on both paths, so the caller never sees a stale value.
            sError = ""
            Return True
        Catch ex As Exception
            sError = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The HTTP status code of a GET as text ("200"), or the error's text.
    ''' </summary>
    Public Shared Function WebTest(ByVal sURL As String, ByVal sUserAgent As String, ByVal lTimeoutMilliseconds As Long) As String
        Try
            Dim request As HttpWebRequest = CType(WebRequest.Create(sURL), HttpWebRequest)
            request.Method = "GET"
            request.UserAgent = sUserAgent
            ' A timeout beyond the Integer range makes CInt throw, and the last Catch returns that
            ' message.
            request.Timeout = CInt(lTimeoutMilliseconds)
            Using response As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)
                Return CInt(response.StatusCode).ToString()
            End Using
        Catch ex As WebException
            ' Error statuses such as 404 arrive as a WebException that carries the response, so
            ' they are still returned as codes. DNS failures and timeouts carry no HTTP response
            ' and return their message.
            If TypeOf ex.Response Is HttpWebResponse Then Return CInt(CType(ex.Response, HttpWebResponse).StatusCode).ToString()
            Return ex.Message
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

End Class
End Namespace
