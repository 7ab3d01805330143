' Collects a snapshot of local machine health through WMI queries and the .NET network API, then
' turns it into a flat list of MachineAttribute records. The constructor first calls Fill, which
' reads processor, thermal zone, OS and memory, fan, adapter and adapter performance data. It then
' derives percentages and builds attributes for the CPU summary, RAM, each thermal zone and fan,
' each pinged gateway and each connected adapter. Nearly every step sits in its own Try block, so
' a failed query or property leaves defaults in place and later steps still run. A last pass flags
' as Advisory each attribute whose Value is at or below its Threshold.
Imports System.Math
Imports System.Environment
Imports System.Runtime.InteropServices
Imports System.Net.NetworkInformation
Imports System.Management
Imports System.Threading
Imports Microsoft.Win32

Namespace DalbeTix
''' <summary>
''' Marked Serializable so a whole snapshot, including the nested record classes below, can be
''' serialized as one object graph.
''' </summary>
<Serializable()> _
Public Class MachineInformation

    ''' <summary>
    ''' Field initializers run before the constructor body, so these objects already exist when Fill
    ''' writes into them, and clsOS has already computed its Environment-based version strings.
    ''' </summary>
    Public OS As New clsOS
    Public CPU As New clsCPU
    ''' <summary>
    ''' ThermalZones, Fans and NetworkAdapters are untyped VB Collections; the code that reads them
    ''' casts each item in its For Each to ThermalZone, clsFan or NetworkAdapter.
    ''' </summary>
    Public ThermalZones As New Collection
    Public Fans As New Collection
    Public NetworkAdapters As New Collection
    Public Memory As New clsMemory()
    ''' <summary>
    ''' Receives MachineAttribute records in a fixed order: CPU, RAM, thermal zones, fans, pings,
    ''' then network adapters.
    ''' </summary>
    Public Attributes As New Collection
    ''' <summary>
    ''' Read only by Fill. Since Fill runs from the constructor, the True initializer is the value
    ''' in effect there, giving each WMI query a 15 second timeout.
    ''' </summary>
    Public UseWMITimeout As Boolean = True

    ''' <summary>
    ''' Number of PING attributes added during construction; stays 0 when no connected adapter had a
    ''' usable gateway.
    ''' </summary>
    Public LastPingCntUsed As Long = 0

    ''' <summary>
    ''' Builds the snapshot in one pass. Fill must run first because every later step reads what it
    ''' collected, and each derived percentage is set before the attribute that copies it is built.
    ''' </summary>
    Public Sub New()

        ' Any exception escaping Fill is swallowed, keeping whatever had been collected up to that
        ' point.
        Try
            Fill()
        Catch ex As Exception
        End Try

        Dim ctr As Long = 0
        Try
            ' Prefers the WMI caption when Fill got one, e.g. caption "Windows(R) Edition",
            ' architecture "64-bit" and version string "6.1.7601" give "Windows Edition 64-bit
            ' 6.1.7601". Without a caption it falls back to the Environment-based text from clsOS.
            If OS.WMIOSVersion <> "" Then
                Dim osCaption As String = OS.WMIOSVersion
                osCaption = osCaption.Replace("(R)", "")
                osCaption = osCaption.Replace("®", "")
                osCaption = osCaption.Replace("™", "")

                OS.OSVersionBestInterpreted = osCaption
                If OS.WMIOSArchitecture <> "" Then
                    OS.OSVersionBestInterpreted = OS.OSVersionBestInterpreted & " " & OS.WMIOSArchitecture
                End If
                OS.OSVersionBestInterpreted = OS.OSVersionBestInterpreted & " " & OS.VersionServicePackString
            Else
                OS.OSVersionBestInterpreted = OS.OSVersionInterpretedFull
            End If
        Catch ex As Exception

        End Try

        ' Each attribute block has its own Try, so a failure while building one attribute does not
        ' stop the next.
        Try
            ' CPU utilization
            Dim numProcs As Long = CPU.Processors.Count
            ' Averages each processor's load, e.g. loads 30 and 45 give 75 / 2 = 37.5, which CLng
            ' rounds half to even as 38, leaving 62 available.
            Dim sumTemp As Long = 0
            For Each proc As DalbeTix.MachineInformation.Processor In CPU.Processors
                sumTemp += proc.PercentUtilized
            Next

            ' With no processors found, the CPU keeps its defaults of 0 used and 100 available.
            If numProcs > 0 Then
                CPU.PercentUtilized = CLng(sumTemp / numProcs)
                CPU.PercentAvailable = 100 - CPU.PercentUtilized
            End If

            ' The CPU attribute reports availability, so a fully used CPU gives Value 0, which
            ' equals the Threshold of 0 and becomes Advisory in the final loop.
            Dim a As New MachineInformation.MachineAttribute
            a.ID = "CPU"
            a.UniqueID = "CPU"
            a.Better = "-"
            a.Description = "CPU Available"
            a.DescriptionLong = "Summary of CPU available for all processors." & vbCrLf & vbCrLf
            ctr = 0
            For Each proc As DalbeTix.MachineInformation.Processor In CPU.Processors
                a.DescriptionLong = a.DescriptionLong & proc.ToStringPlain()
            Next

            a.FlagPerformance = True
            a.Threshold = 0
            ' PercentAvailable is a Long narrowed implicitly to Byte; a value outside 0 to 255
            ' throws here, and the catch means the attribute is never added.
            a.Value = CPU.PercentAvailable
            a.RawWord1 = a.Value

            Me.Attributes.Add(a)

        Catch ex As Exception
        End Try

        Try
            Dim a As New MachineInformation.MachineAttribute
            a.ID = "RAM"
            a.UniqueID = "RAM"
            a.Better = "-"
            a.Description = "RAM Available"
            ' The memory text shows totals that Fill has already divided by 1024.
            a.DescriptionLong = Me.Memory.ToStringPlain()
            a.FlagPerformance = True
            a.Threshold = 0
            ' RAM follows the same rule as CPU: Value is percent available, and only 0 reaches the
            ' Threshold.
            a.Value = Me.Memory.PercentAvailable
            a.RawWord1 = a.Value

            Me.Attributes.Add(a)
        Catch ex As Exception
        End Try

        ' Thermal zones
        ctr = 0
        ' Zones are numbered from 1 in enumeration order for ID, while UniqueID uses the WMI
        ' instance name and so does not depend on that order.
        For Each tz As DalbeTix.MachineInformation.ThermalZone In Me.ThermalZones
            Try
                ctr += 1
                Dim maxTemp As Long = 0

                ' The critical trip point is the preferred 100 percent mark, with the passive one
                ' as fallback. When both are 0 or below, the zone keeps its default of 0 used and
                ' 100 available.
                If tz.CriticalTripPoint > 0 Then
                    maxTemp = tz.CriticalTripPoint
                ElseIf tz.PassiveTripPoint > 0 Then
                    maxTemp = tz.PassiveTripPoint
                End If

                If maxTemp > 0 Then
                    ' Example with current 40 and critical 100: utilized 40 * 100 / 100 = 40,
                    ' available 60. A current temperature above maxTemp makes available negative.
                    tz.PercentUtilized = CLng((tz.CurrentTemperature * 100) / maxTemp)
                    tz.PercentAvailable = 100 - tz.PercentUtilized
                End If

                Dim a As New MachineInformation.MachineAttribute
                a.ID = "TEMP" & ctr
                a.UniqueID = "TEMP " & tz.InstanceName
                a.Better = "-"
                a.Description = "Thermal"
                a.DescriptionLong = tz.ToStringPlain()
                a.FlagPerformance = True
                a.CriticalAttribute = True

                ' Threshold is the headroom left at the passive trip point: passive 90 and
                ' critical 100 give 100 - 90 = 10. With current 95, Value 5 is at or below 10, so
                ' the final loop marks it Advisory. Without a passive point the threshold is 0.
                If tz.PassiveTripPoint > 0 Then
                    If maxTemp > 0 Then
                        a.Threshold = CByte(100 - ((tz.PassiveTripPoint * 100) / maxTemp))
                    Else
                        a.Threshold = 0
                    End If
                Else
                    a.Threshold = 0
                End If

                ' Each conversion has its own Try so one out-of-range number does not drop the
                ' others. If CByte throws, Value stays 0, which is at or below any threshold.
                Try
                    a.Value = CByte(tz.PercentAvailable)
                Catch ex As Exception
                End Try

                Try
                    ' The RawWord fields keep the degree figures from Fill; a negative reading
                    ' cannot become UShort and leaves that field 0.
                    a.RawWord1 = CUShort(tz.CurrentTemperature)
                Catch ex As Exception
                End Try

                Try
                    a.RawWord2 = CUShort(tz.PassiveTripPoint)
                Catch ex As Exception
                End Try

                Try
                    a.RawWord3 = CUShort(tz.CriticalTripPoint)
                Catch ex As Exception
                End Try

                Me.Attributes.Add(a)
            Catch ex As Exception
            End Try
        Next

        ' Fans
        ctr = 0
        ' A fan's Value is 100 only when its WMI Status is OK in any letter case. Anything else
        ' gives 0, which the final loop turns into Advisory because Threshold is 0.
        For Each fan As DalbeTix.MachineInformation.clsFan In Me.Fans
            Try
                ctr += 1
                Dim a As New MachineInformation.MachineAttribute
                a.ID = "FAN" & ctr
                a.UniqueID = "FAN " & fan.Name
                a.Better = ""
                a.Description = fan.Name
                a.DescriptionLong = fan.ToStringPlain()
                a.FlagPerformance = True
                a.CriticalAttribute = True

                If fan.Status.ToUpper = "OK" Then
                    a.Value = 100
                Else
                    a.Value = 0
                End If

                a.Threshold = 0
                a.RawWord1 = a.Value
                a.RawWord2 = 0
                a.RawWord3 = 0

                Me.Attributes.Add(a)
            Catch ex As Exception
            End Try
        Next

        ' Network
        Try
            ctr = 0
            ' Fetched once, then searched for each WMI adapter by matching the interface name to
            ' the NetConnectionID stored in InstanceName, ignoring case.
            Dim nics() As System.Net.NetworkInformation.NetworkInterface = System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()

            For Each na As DalbeTix.MachineInformation.NetworkAdapter In Me.NetworkAdapters
                Try
                    ' Only adapters whose WMI status mapped to Connected are pinged.
                    If na.ConnectionStatus.ToUpper = "CONNECTED" Then

                        Dim gatewayAddress As String = ""
                        Dim bFoundAddress As Boolean = False
                        Dim bIsGood As Boolean = False
                        For Each ni As System.Net.NetworkInformation.NetworkInterface In nics
                            ' Reset for each interface, so after the loop gatewayAddress holds the
                            ' pinged address only when bFoundAddress is set; the check below needs
                            ' both.
                            gatewayAddress = ""

                            If ni.Name.ToUpper = na.InstanceName.ToUpper Then

                                Dim properties As System.Net.NetworkInformation.IPInterfaceProperties = ni.GetIPProperties()
                                Dim addrCollection As System.Net.NetworkInformation.GatewayIPAddressInformationCollection = properties.GatewayAddresses

                                If addrCollection.Count > 0 Then
                                    For Each addr As System.Net.NetworkInformation.GatewayIPAddressInformation In addrCollection
                                        gatewayAddress = addr.Address.ToString()
                                        gatewayAddress = OnlyIPAddressChars(gatewayAddress)

                                        If gatewayAddress <> "" Then
                                            bFoundAddress = True

                                            Try
                                                bIsGood = My.Computer.Network.Ping(gatewayAddress, 5000)
                                            Catch exPing As Exception
                                            End Try
                                            ' Only the first gateway that still has characters
                                            ' after filtering is pinged, with a 5000 ms timeout. A
                                            ' throwing Ping leaves bIsGood False.
                                            Exit For
                                        End If
                                    Next
                                    ' Stops scanning interfaces once a gateway has been pinged, so
                                    ' at most one ping runs per adapter.
                                    If bFoundAddress Then Exit For
                                End If
                            End If
                        Next

                        ' Adapters without a usable gateway get no PING attribute and do not
                        ' advance ctr.
                        If bFoundAddress And gatewayAddress <> "" Then
                            ' Both branches build the same attribute except for Value and text: 0
                            ' on failure, which reaches Threshold 0 and becomes Advisory, and 100
                            ' on success.
                            If bIsGood = False Then
                                ctr += 1
                                Dim a As New MachineInformation.MachineAttribute
                                a.ID = "PING" & ctr
                                a.UniqueID = "PING ADAPTER " & na.InstanceName
                                a.Better = ""
                                a.Description = na.InstanceName
                                a.DescriptionLong = "The connected adapter " & na.InstanceName & ", failed to ping its gateway address of " & gatewayAddress & " within 5 seconds."
                                a.FlagPerformance = True
                                a.Threshold = 0
                                a.Value = 0
                                a.RawWord1 = a.Value

                                Me.Attributes.Add(a)
                            Else
                                ctr += 1
                                Dim a As New MachineInformation.MachineAttribute
                                a.ID = "PING" & ctr
                                a.UniqueID = "PING ADAPTER " & na.InstanceName
                                a.Better = ""
                                a.Description = na.InstanceName
                                a.DescriptionLong = "The connected adapter " & na.InstanceName & ", pinged its gateway address of " & gatewayAddress & " within 5 seconds."
                                a.FlagPerformance = True
                                a.Threshold = 0
                                a.Value = 100
                                a.RawWord1 = a.Value

                                Me.Attributes.Add(a)
                            End If
                        End If
                    End If
                Catch ex As Exception
                End Try
            Next
            ' Set after the loop, so it counts the PING IDs issued here. An exception from
            ' GetAllNetworkInterfaces skips the whole block and leaves it 0.
            Me.LastPingCntUsed = ctr
        Catch ex As Exception
        End Try

        ' NET numbering restarts at 1 and counts every connected adapter, including one whose
        ' attribute later fails to build.
        ctr = 0
        For Each na As DalbeTix.MachineInformation.NetworkAdapter In Me.NetworkAdapters
            Try
                If na.ConnectionStatus.ToUpper = "CONNECTED" Then
                    ctr += 1
                    Dim bandwidth As ULong

                    ' Prefers the performance counter CurrentBandwidth and falls back to the WMI
                    ' Speed. With neither above 0, the adapter keeps 0 used and 100 available.
                    If na.CurrentBandwidth > 0 Then
                        bandwidth = na.CurrentBandwidth
                    ElseIf na.Speed > 0 Then
                        bandwidth = na.Speed
                    End If

                    If bandwidth > 0 Then
                        ' Bytes are turned into bits before comparing with bandwidth: 1,250,000
                        ' received plus 0 sent gives 10,000,000 bits, which on a bandwidth of
                        ' 100,000,000 is 10 percent used and 90 available.
                        Dim bitsPerSec As ULong = CULng((na.BytesReceivedPerSec + na.BytesSentPerSec) * 8)
                        na.PercentUtilized = CLng((bitsPerSec * 100) / bandwidth)
                        na.PercentAvailable = 100 - na.PercentUtilized
                    End If

                    Dim a As New MachineInformation.MachineAttribute
                    a.ID = "NET" & ctr
                    a.UniqueID = "NET " & na.InstanceName
                    a.Better = "-"
                    a.Description = na.InstanceName
                    a.DescriptionLong = na.ToStringPlain()
                    a.FlagPerformance = True
                    a.Threshold = 0
                    ' If traffic exceeds bandwidth, PercentAvailable goes negative, the Byte
                    ' assignment throws, and this adapter gets no NET attribute.
                    a.Value = na.PercentAvailable
                    a.RawWord1 = a.Value

                    Me.Attributes.Add(a)

                End If
            Catch ex As Exception
            End Try
        Next

        ' Final conversion of attributes where necessary
        For Each a As DalbeTix.MachineInformation.MachineAttribute In Me.Attributes
            ' Threshold is 0 everywhere except thermal zones, so for most attributes only Value 0
            ' triggers an Advisory. Status otherwise keeps its default of OK.
            If a.Value <= a.Threshold Then
                a.Failure = True
                a.FailureTypeAdvisory = True
                a.Status = "Advisory"

            End If
        Next

    End Sub

    ''' <summary>
    ''' Runs six WMI queries in order, each inside its own Try, so a failing query leaves its data
    ''' at defaults without stopping the others. The adapter query must come before the performance
    ''' query, because the latter only updates adapters already in NetworkAdapters.
    ''' </summary>
    Private Sub Fill()

        Try
            Dim searcher As New ManagementObjectSearcher("\root\cimv2", "SELECT * FROM Win32_Processor")
            If Me.UseWMITimeout Then
                ' With the option set, the query gives up after 15 seconds, and Get returns before
                ' all results are ready, with items fetched during enumeration.
                searcher.Options.Timeout = New TimeSpan(0, 0, 15)
                searcher.Options.ReturnImmediately = True
            End If
            Dim collection As ManagementObjectCollection = searcher.Get()

            For Each obj As ManagementObject In collection

                Dim proc As New MachineInformation.Processor
                Try
                    ' Each property is read in its own Try, so a missing or unparsable value
                    ' leaves only that field at its default.
                    proc.ProcessorID = CStr(obj("ProcessorId"))
                Catch ex As Exception
                End Try

                Try
                    proc.NumberOfCores = Long.Parse(obj("NumberOfCores"))
                Catch ex As Exception
                End Try

                Try
                    proc.NumberOfLogicalProcessors = Long.Parse(obj("NumberOfLogicalProcessors"))
                Catch ex As Exception
                End Try

                Try
                    ' The per-processor load that the constructor later averages into the CPU
                    ' attribute.
                    proc.PercentUtilized = Long.Parse(obj("LoadPercentage"))
                    proc.PercentAvailable = 100 - proc.PercentUtilized
                Catch ex As Exception
                End Try

                ' -1 matches no Case below, so an unreadable architecture keeps the default
                ' "unknown"; codes not listed do the same.
                Dim iarch As Long = -1

                Try
                    iarch = Long.Parse(CStr(obj("Architecture")))
                Catch ex As Exception

                End Try

                'Processor architecture (raw). Architecture of the processor, as opposed to the operating system running on the processor. When this property is unknown or cannot be determined, the value of this property is NULL..
                'x86 (0), 
                'MIPS (1), 
                'Alpha (2), 
                'PowerPC (3),
                'ia64 (6),
                'AMD64 (9).

                Select Case iarch
                    Case 0
                        proc.Architecture = "x86"
                    Case 1
                        proc.Architecture = "MIPS"
                    Case 2
                        proc.Architecture = "Alpha"
                    Case 3
                        proc.Architecture = "PowerPC"
                    Case 6
                        proc.Architecture = "Intel Itanium Processor Family (IPF)"
                    Case 9
                        proc.Architecture = "x64"
                End Select

                Me.CPU.Processors.Add(proc)
            Next

        Catch ex As Exception

        End Try

        Try
            Dim searcher As New ManagementObjectSearcher("\root\WMI", "SELECT * FROM MSAcpi_ThermalZoneTemperature")
            If Me.UseWMITimeout Then
                searcher.Options.Timeout = New TimeSpan(0, 0, 15)
                searcher.Options.ReturnImmediately = True
            End If
            Dim collection As ManagementObjectCollection = searcher.Get()

            For Each obj As ManagementObject In collection
                Dim tz As New MachineInformation.ThermalZone
                Try
                    tz.InstanceName = CStr(obj("InstanceName"))
                Catch ex As Exception
                End Try
                Try
                    ' Converts the raw reading as (raw - 2732) / 10, e.g. 3132 gives 40. CLng
                    ' rounds half to even, so 3137 gives 40.5 and then 40. Trip points use the
                    ' same conversion so all three share one scale.
                    tz.CurrentTemperature = CLng(((Long.Parse(obj("CurrentTemperature"))) - 2732) / 10)
                Catch ex As Exception
                End Try
                Try
                    tz.CriticalTripPoint = CLng(((Long.Parse(obj("CriticalTripPoint"))) - 2732) / 10)
                Catch ex As Exception
                End Try
                Try
                    tz.PassiveTripPoint = CLng(((Long.Parse(obj("PassiveTripPoint"))) - 2732) / 10)
                Catch ex As Exception
                End Try

                ' A zone is added even when all three readings failed. Its zeros then give no
                ' maximum in the constructor, so it reports 100 available.
                Me.ThermalZones.Add(tz)
            Next

        Catch ex As Exception

        End Try

        Try
            Dim searcher As New ManagementObjectSearcher("\root\CIMV2", "SELECT * FROM Win32_OperatingSystem")
            If Me.UseWMITimeout Then
                searcher.Options.Timeout = New TimeSpan(0, 0, 15)
                searcher.Options.ReturnImmediately = True
            End If
            Dim collection As ManagementObjectCollection = searcher.Get()

            ' If several rows came back, the last row's values would win.
            For Each obj As ManagementObject In collection
                Try
                    ' The percentage is taken before the division by 1024. Example: total
                    ' 8,388,608 and free 2,097,152 give 6,291,456 * 100 / 8,388,608 = 75 used and
                    ' 25 available, then 8192 total and 2048 free.
                    Memory.FreePhysicalMemory = CULng(obj("FreePhysicalMemory"))
                    Memory.TotalPhysicalMemory = CULng(obj("TotalVisibleMemorySize"))
                    If Memory.TotalPhysicalMemory > 0 Then
                        Memory.PercentUtilized = CLng((((Memory.TotalPhysicalMemory - Memory.FreePhysicalMemory) * 100) / Memory.TotalPhysicalMemory))
                        Memory.PercentAvailable = 100 - Memory.PercentUtilized
                    End If
                    Memory.FreePhysicalMemory = CULng(Memory.FreePhysicalMemory / 1024.0)
                    Memory.TotalPhysicalMemory = CULng(Memory.TotalPhysicalMemory / 1024.0)

                    ' Concatenating with an empty string turns a null property into "" instead of
                    ' failing, so the constructor's empty check can pick the fallback text.
                    OS.WMIOSVersion = ("" & obj("Caption")).trim()
                    OS.WMIOSArchitecture = ("" & obj("OSArchitecture")).trim()
                Catch ex As Exception
                End Try

            Next
        Catch ex As Exception
        End Try

        Try
            Dim searcher As New ManagementObjectSearcher("\root\CIMV2", "SELECT * FROM Win32_Fan")
            If Me.UseWMITimeout Then
                searcher.Options.Timeout = New TimeSpan(0, 0, 15)
                searcher.Options.ReturnImmediately = True
            End If
            Dim collection As ManagementObjectCollection = searcher.Get()

            For Each obj As ManagementObject In collection
                Try

                    ' Name and Status are read without their own Try, so if either read throws,
                    ' the fan is not added at all.
                    Dim fan As New MachineInformation.clsFan

                    fan.Name = CStr(obj("Name"))
                    fan.Status = CStr(obj("Status"))
                    Me.Fans.Add(fan)
                Catch
                End Try
            Next
        Catch ex As Exception
        End Try

        Try
            Dim searcher As New ManagementObjectSearcher("\root\CIMV2", "SELECT * FROM Win32_NetworkAdapter")
            If Me.UseWMITimeout Then
                searcher.Options.Timeout = New TimeSpan(0, 0, 15)
                searcher.Options.ReturnImmediately = True
            End If
            Dim collection As ManagementObjectCollection = searcher.Get()

            For Each obj As ManagementObject In collection
                Dim netConnId As String = ""

                Try
                    netConnId = CStr(obj("NetConnectionID"))
                Catch ex As Exception
                End Try

                ' Adapters without a NetConnectionID are skipped. The ID becomes InstanceName,
                ' which the ping step matches against .NET interface names.
                If netConnId IsNot Nothing AndAlso netConnId <> "" Then
                    Dim na As New MachineInformation.NetworkAdapter
                    na.InstanceName = netConnId

                    'connection status
                    'Value	Meaning
                    '0	Disconnected.
                    '1	Connecting.
                    '2	Connected.
                    '3	Disconnecting.
                    '4	Hardware not present.
                    '5	Hardware disabled.
                    '6	Hardware malfunction.
                    '7	Media disconnected.
                    '8	Authenticating.
                    '9	Authentication succeeded.
                    '10	Authentication failed.
                    '11	Invalid address.
                    '12	Credentials required.

                    Dim netConnStatus As Object = -1
                    ' netConnStatus stays -1 when the status is missing or unparsable, matching no
                    ' Case, so ConnectionStatus keeps "unknown". Only status 2 leads to PING and
                    ' NET attributes, since both loops test for "CONNECTED".
                    Try
                        netConnStatus = UShort.Parse(CStr(obj("NetConnectionStatus")))
                    Catch ex As Exception
                    End Try

                    Select Case netConnStatus
                        Case 0
                            na.ConnectionStatus = "Disconnected"
                        Case 1
                            na.ConnectionStatus = "Connecting"
                        Case 2
                            na.ConnectionStatus = "Connected"
                        Case 3
                            na.ConnectionStatus = "Disconnecting"
                        Case 4
                            na.ConnectionStatus = "Hardware not present"
                        Case 5
                            na.ConnectionStatus = "Hardware disabled"
                        Case 6
                            na.ConnectionStatus = "Hardware malfunction"
                        Case 7
                            na.ConnectionStatus = "Media disconnected"
                        Case 8
                            na.ConnectionStatus = "Authenticating"
                        Case 9
                            na.ConnectionStatus = "Authentication succeeded"
                        Case 10
                            na.ConnectionStatus = "Authentication failed"
                        Case 11
                            na.ConnectionStatus = "Invalid address"
                        Case 12
                            na.ConnectionStatus = "Credentials required"
                    End Select

                    Try
                        ' Speed is used only as a fallback for bandwidth when the performance
                        ' counter gives none.
                        na.Speed = ULong.Parse(CStr(obj("Speed")))
                    Catch ex As Exception
                    End Try

                    Try
                        ' Stored as the raw WMI value; the performance query below matches rows
                        ' against it.
                        na.Name = obj("Name")
                    Catch ex As Exception
                    End Try

                    Me.NetworkAdapters.Add(na)
                End If
            Next
        Catch ex As Exception
        End Try

        Try
            ' Performance rows carry no NetConnectionID, so they are tied to adapters by comparing
            ' names reduced to uppercase letters and digits: "Net Card (A)" and "Net Card [A]"
            ' both become "NETCARDA".
            Dim searcher As New ManagementObjectSearcher("\root\CIMV2", "SELECT * FROM Win32_PerfFormattedData_Tcpip_NetworkInterface")
            If Me.UseWMITimeout Then
                searcher.Options.Timeout = New TimeSpan(0, 0, 15)
                searcher.Options.ReturnImmediately = True
            End If
            Dim collection As ManagementObjectCollection = searcher.Get()

            For Each obj As ManagementObject In collection
                Try
                    Dim namePerf As String = CStr(obj("Name"))
                    If Not namePerf Is Nothing Then
                        namePerf = OnlyAlphaNumericChars(namePerf.ToUpper())

                        For Each na As DalbeTix.MachineInformation.NetworkAdapter In Me.NetworkAdapters
                            ' Name is an Object, so ToUpper is late bound. An adapter whose Name
                            ' is null throws here, and the outer catch skips the remaining
                            ' adapters for this row.
                            If OnlyAlphaNumericChars(na.Name.toupper()) = namePerf Then
                                Try
                                    ' Every adapter with a matching reduced name receives this
                                    ' row's counters, and a later row with the same reduced name
                                    ' overwrites them.
                                    na.CurrentBandwidth = ULong.Parse(CStr(obj("CurrentBandwidth")))
                                Catch ex As Exception
                                End Try
                                Try
                                    na.BytesReceivedPerSec = ULong.Parse(CStr(obj("BytesReceivedPerSec")))
                                Catch ex As Exception
                                End Try
                                Try
                                    na.BytesSentPerSec = ULong.Parse(CStr(obj("BytesSentPerSec")))
                                Catch ex As Exception
                                End Try
                                Try
                                    na.PacketsReceivedDiscarded = ULong.Parse(CStr(obj("PacketsReceivedDiscarded")))
                                Catch ex As Exception
                                End Try
                                Try
                                    na.PacketsReceivedErrors = ULong.Parse(CStr(obj("PacketsReceivedErrors")))
                                Catch ex As Exception
                                End Try
                            End If
                        Next
                    End If
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Trims the input, then keeps only ASCII letters and digits in their original order. Empty or
    ''' all-symbol input gives "".
    ''' </summary>
    Private Function OnlyAlphaNumericChars(ByVal OrigString As String) As String
        Dim sTemp As String = ""

        OrigString = Trim(OrigString)

        ' Mid is 1-based, so the loop runs from 1 to Len. For an empty string Len is 0 and the
        ' body never runs.
        For iX As Long = 1 To Len(OrigString)

            Dim sChr As String = Mid(OrigString, iX, 1)

            If IsAlphaNumeric(sChr) = True Then
                sTemp = sTemp & sChr
            End If

        Next

        OnlyAlphaNumericChars = sTemp
    End Function
    Private Function IsAlphaNumeric(ByVal sChr As String) As Boolean
        ' The Like character list matches exactly one ASCII letter or digit, so accented letters
        ' and punctuation are dropped.
        IsAlphaNumeric = sChr Like "[0-9A-Za-z]"
    End Function

    ''' <summary>
    ''' The same scan as OnlyAlphaNumericChars with a different character test; it strips anything
    ''' outside the IP address character set before the gateway is pinged.
    ''' </summary>
    Private Function OnlyIPAddressChars(ByVal OrigString As String) As String
        Dim sTemp As String = ""

        OrigString = Trim(OrigString)

        For iX As Long = 1 To Len(OrigString)

            Dim sChr As String = Mid(OrigString, iX, 1)

            If IsIPAddressChar(sChr) = True Then
                sTemp = sTemp & sChr
            End If

        Next

        OnlyIPAddressChars = sTemp
    End Function
    Private Function IsIPAddressChar(ByVal sChr As String) As Boolean
        ' Hex digits plus %, : and . cover IPv4 dotted text and IPv6 text with a zone suffix.
        IsIPAddressChar = sChr Like "[0-9A-Fa-f%:.]"
    End Function

''' <summary>
''' One reported measurement. Value and Threshold are Bytes, so any Long assigned to them must fall
''' in 0 to 255 or the assignment throws, which the constructor's catch blocks turn into a zero
''' field or a skipped attribute.
''' </summary>
<Serializable()> _
Public Class MachineAttribute
        ''' <summary>
        ''' ID is positional, like TEMP1 or NET2, while UniqueID is built from a name, like "TEMP "
        ''' followed by the zone's instance name.
        ''' </summary>
        Public ID As String = ""
        Public UniqueID As String = ""
        ''' <summary>
        ''' Stays OK unless the constructor's final loop sets it to Advisory, together with Failure
        ''' and FailureTypeAdvisory.
        ''' </summary>
        Public Status As String = "OK"
        Public FlagPerformance As Boolean
        Public FlagErrorRate As Boolean
        Public FlagCount As Boolean
        Public Value As Byte
        ''' <summary>
        ''' RawWord1 mirrors Value for most attributes. Thermal zones put the current temperature
        ''' here and the passive and critical trip points in RawWord2 and RawWord3.
        ''' </summary>
        Public RawWord1 As UInt16
        Public RawWord2 As UInt16
        Public RawWord3 As UInt16
        Public Threshold As Byte
        Public Failure As Boolean
        Public FailureTypeAdvisory As Boolean
        Public Description As String
        Public DescriptionLong As String
        Public Better As String
        ''' <summary>
        ''' Set only for thermal zone and fan attributes in the constructor.
        ''' </summary>
        Public CriticalAttribute As Boolean
        Public CustomAlarmSetting As Boolean = False
        Public CustomAlarmIgnore As Boolean = False
    End Class

''' <summary>
''' Field initializers run top to bottom before New, so New can read OSVersionInterpreted and the
''' version numbers already taken from Environment.OSVersion.
''' </summary>
<Serializable()> _
    Public Class clsOS
        Public OSVersion As String = Environment.OSVersion.ToString()
        Public Platform As String = Environment.OSVersion.Platform.ToString()
        ''' <summary>
        ''' Calls an instance method from an initializer. GetOSVersion reads Environment directly
        ''' rather than other fields, so initializer order does not affect it.
        ''' </summary>
        Public OSVersionInterpreted As String = GetOSVersion()
        Public VersionMajor As Integer = Environment.OSVersion.Version.Major
        Public VersionMinor As Integer = Environment.OSVersion.Version.Minor
        Public VersionBuild As Integer = Environment.OSVersion.Version.Build
        Public VersionRevision As Integer = Environment.OSVersion.Version.Revision
        Public ServicePack As String = Environment.OSVersion.ServicePack
        ''' <summary>
        ''' Filled by New. WMIOSVersion and WMIOSArchitecture are set later by
        ''' MachineInformation.Fill, and OSVersionBestInterpreted by the MachineInformation
        ''' constructor.
        ''' </summary>
        Public OSVersionInterpretedFull As String = ""
        Public WMIOSVersion As String = ""
        Public WMIOSArchitecture As String = ""
        Public VersionServicePackString As String = ""

        Public OSVersionBestInterpreted As String = ""

        Public Sub New()
            ' An unrecognized version falls back to the raw Environment text. Otherwise, e.g.
            ' "Windows7", version 6.1.7601 and "Service Pack 1" give "Windows7 6.1.7601 Service
            ' Pack 1"; Trim drops the trailing space when the service pack is empty.
            If Me.OSVersionInterpreted.ToUpper = "UNKNOWN" Then
                Me.OSVersionInterpretedFull = Me.OSVersion
            Else
                Me.OSVersionInterpretedFull = (Me.OSVersionInterpreted & " " & Me.VersionMajor & "." & Me.VersionMinor & "." & Me.VersionBuild & " " & Me.ServicePack).Trim()
            End If
            Me.VersionServicePackString = (Me.VersionMajor & "." & Me.VersionMinor & "." & Me.VersionBuild & " " & Me.ServicePack).Trim()

        End Sub

        ''' <summary>
        ''' Maps platform and version numbers to a short name. Any combination not listed, including
        ''' Win32NT major 5 or 6 with another minor or any higher major, falls through the nested
        ''' Selects to the final Unknown.
        ''' </summary>
        Private Function GetOSVersion() As String

            Select Case Environment.OSVersion.Platform
                Case PlatformID.Win32S
                    Return "Win 3.1"
                Case PlatformID.Win32Windows
                    Select Case Environment.OSVersion.Version.Minor
                        Case 0
                            Return "Win95"
                        Case 10
                            Return "Win98"
                        Case 90
                            Return "WinME"
                        Case Else
                            Return "Unknown"
                    End Select
                Case PlatformID.Win32NT
                    Select Case Environment.OSVersion.Version.Major
                        Case 3
                            Return "NT 3.51"
                        Case 4
                            Return "NT 4.0"
                        Case 5
                            Select Case Environment.OSVersion.Version.Minor
                                Case 0
                                    Return "Win2000"
                                Case 1
                                    Return "WinXP"
                                Case 2
                                    Return "Win2003"
                            End Select
                        Case 6
                            Select Case Environment.OSVersion.Version.Minor
                                Case 0
                                    Return "Vista/Win2008Server"
                                Case 1
                                    Return "Windows7"
                            End Select
                    End Select
                Case PlatformID.WinCE
                    Return "Win CE"
            End Select

            Return "Unknown"

        End Function

    End Class

''' <summary>
''' Holds Processor records and their averaged load; the defaults of 0 used and 100 available stand
''' when no processor was read.
''' </summary>
<Serializable()> _
    Public Class clsCPU
        Public Processors As New Collection
        Public PercentUtilized As Long = 0
        Public PercentAvailable As Long = 100
    End Class

<Serializable()> _
    Public Class Processor
        Public ProcessorID As String = ""
        Public NumberOfCores As Long = 0
        Public NumberOfLogicalProcessors As Long = 0
        Public PercentUtilized As Long = 0
        Public PercentAvailable As Long = 100
        Public Architecture As String = "unknown"


        ''' <summary>
        ''' tabLevel is ByRef. It is raised by one for the inner lines and lowered again, so the
        ''' caller's value is unchanged on a normal return.
        ''' </summary>
        Public Function ToString(ByRef tabLevel As Long) As String
            Dim sRet As String = ""

            sRet = sRet & AddToStringLine(tabLevel, "Processor {")
            tabLevel += 1

            sRet = sRet & AddToStringKVLine(tabLevel, "ProcessorID", Me.ProcessorID)
            sRet = sRet & AddToStringKVLine(tabLevel, "PercentUtilized", Me.PercentUtilized)
            sRet = sRet & AddToStringKVLine(tabLevel, "NumberOfCores", Me.NumberOfCores)
            sRet = sRet & AddToStringKVLine(tabLevel, "NumberOfLogicalProcessors", Me.NumberOfLogicalProcessors)
            sRet = sRet & AddToStringKVLine(tabLevel, "Architecture", Me.Architecture)

            tabLevel -= 1
            sRet = sRet & AddToStringLine(tabLevel, "}") & vbCrLf

            Return sRet
        End Function
        ''' <summary>
        ''' Plain label and value lines, each ending in CRLF, appended to the CPU attribute's
        ''' DescriptionLong.
        ''' </summary>
        Public Function ToStringPlain() As String
            Dim sRet As String = ""

            sRet = sRet & "Processor ID: " & Me.ProcessorID & vbCrLf
            sRet = sRet & "Percent Utilized: " & Me.PercentUtilized & vbCrLf
            sRet = sRet & "Number Of Cores: " & Me.NumberOfCores & vbCrLf
            sRet = sRet & "Number Of Logical Processors: " & Me.NumberOfLogicalProcessors & vbCrLf
            sRet = sRet & "Architecture: " & Me.Architecture & vbCrLf

            Return sRet
        End Function
    End Class

''' <summary>
''' Temperatures and trip points are in the units produced by Fill's conversion. The percentages are
''' set only by the constructor, and only when a trip point is above 0.
''' </summary>
<Serializable()> _
    Public Class ThermalZone
        Public InstanceName As String = ""
        Public CriticalTripPoint As Long = 0
        Public CurrentTemperature As Long = 0
        Public PassiveTripPoint As Long = 0
        Public PercentUtilized As Long = 0
        Public PercentAvailable As Long = 100

        ''' <summary>
        ''' Uses the same ByRef indentation pattern as Processor.ToString.
        ''' </summary>
        Public Function ToString(ByRef tabLevel As Long) As String
            Dim sRet As String = ""

            sRet = sRet & AddToStringLine(tabLevel, "ThermalZone {")
            tabLevel += 1

            sRet = sRet & AddToStringKVLine(tabLevel, "InstanceName", Me.InstanceName)
            sRet = sRet & AddToStringKVLine(tabLevel, "CurrentTemperature", Me.CurrentTemperature)
            sRet = sRet & AddToStringKVLine(tabLevel, "PassiveTripPoint", Me.PassiveTripPoint)
            sRet = sRet & AddToStringKVLine(tabLevel, "CriticalTripPoint", Me.CriticalTripPoint)

            tabLevel -= 1
            sRet = sRet & AddToStringLine(tabLevel, "}") & vbCrLf

            Return sRet
        End Function
        ''' <summary>
        ''' Provides the thermal attribute's DescriptionLong.
        ''' </summary>
        Public Function ToStringPlain() As String
            Dim sRet As String = ""

            sRet = sRet & "Instance Name: " & Me.InstanceName & vbCrLf
            sRet = sRet & "Current Temperature: " & Me.CurrentTemperature & vbCrLf
            sRet = sRet & "Passive Trip Point: " & Me.PassiveTripPoint & vbCrLf
            sRet = sRet & "Critical Trip Point: " & Me.CriticalTripPoint & vbCrLf

            Return sRet
        End Function
    End Class

''' <summary>
''' The totals hold the raw WMI figures until Fill divides them by 1024, after which ToString labels
''' them as MB.
''' </summary>
<Serializable()> _
    Public Class clsMemory
        Public TotalPhysicalMemory As ULong = 0
        Public FreePhysicalMemory As ULong = 0
        Public PercentUtilized As Long = 0
        Public PercentAvailable As Long = 100

        Public Function ToString(ByRef tabLevel As Long) As String
            Dim sRet As String = ""

            sRet = sRet & AddToStringLine(tabLevel, "Memory {")
            tabLevel += 1

            sRet = sRet & AddToStringKVLine(tabLevel, "TotalPhysicalMemoryMB", Me.TotalPhysicalMemory)
            sRet = sRet & AddToStringKVLine(tabLevel, "FreePhysicalMemoryMB", Me.FreePhysicalMemory)
            sRet = sRet & AddToStringKVLine(tabLevel, "PercentUtilized", Me.PercentUtilized)

            tabLevel -= 1
            sRet = sRet & AddToStringLine(tabLevel, "}") & vbCrLf

            Return sRet
        End Function
        Public Function ToStringPlain() As String
            Dim sRet As String = ""

            sRet = sRet & "Total Physical Memory MB: " & Me.TotalPhysicalMemory & vbCrLf
            sRet = sRet & "Free Physical Memory MB: " & Me.FreePhysicalMemory & vbCrLf
            sRet = sRet & "Percent Utilized: " & Me.PercentUtilized & vbCrLf

            Return sRet
        End Function
    End Class

''' <summary>
''' Fill overwrites both fields from WMI, and the constructor compares Status to OK ignoring case.
''' </summary>
<Serializable()> _
 Public Class clsFan
        Public Name As String = ""
        Public Status As String = "OK"

        Public Function ToString(ByRef tabLevel As Long) As String
            Dim sRet As String = ""

            sRet = sRet & AddToStringLine(tabLevel, "Fan {")
            tabLevel += 1

            sRet = sRet & AddToStringKVLine(tabLevel, "Name", Me.Name)
            sRet = sRet & AddToStringKVLine(tabLevel, "Status", Me.Status)

            tabLevel -= 1
            sRet = sRet & AddToStringLine(tabLevel, "}") & vbCrLf

            Return sRet
        End Function
        Public Function ToStringPlain() As String
            Dim sRet As String = ""

            sRet = sRet & "Name: " & Me.Name & vbCrLf
            sRet = sRet & "Status " & Me.Status & vbCrLf

            Return sRet
        End Function
    End Class

''' <summary>
''' Combines fields from Win32_NetworkAdapter (InstanceName, Name, ConnectionStatus and Speed) with
''' counters matched in from the performance query. The percentages are derived in the constructor.
''' </summary>
<Serializable()> _
    Public Class NetworkAdapter
        Public InstanceName As String = ""
        ''' <summary>
        ''' Declared as Object so the raw WMI value is kept as is; string uses of it go through late
        ''' binding.
        ''' </summary>
        Public Name As Object = ""
        ''' <summary>
        ''' Stays "unknown" when the WMI status is missing or is a code not listed in Fill.
        ''' </summary>
        Public ConnectionStatus As String = "unknown"
        Public Speed As ULong = 0

        Public CurrentBandwidth As ULong = 0
        Public BytesReceivedPerSec As ULong = 0
        Public BytesSentPerSec As ULong = 0
        Public PacketsReceivedDiscarded As ULong = 0
        Public PacketsReceivedErrors As ULong = 0

        Public PercentUtilized As Long = 0
        Public PercentAvailable As Long = 100

        Public Function ToString(ByRef tabLevel As Long) As String
            Dim sRet As String = ""

            sRet = sRet & AddToStringLine(tabLevel, "NetworkAdapter {")
            tabLevel += 1

            sRet = sRet & AddToStringKVLine(tabLevel, "InstanceName", Me.InstanceName)
            sRet = sRet & AddToStringKVLine(tabLevel, "Name", Me.Name)
            sRet = sRet & AddToStringKVLine(tabLevel, "ConnectionStatus", Me.ConnectionStatus)
            sRet = sRet & AddToStringKVLine(tabLevel, "Speed", Me.Speed)

            sRet = sRet & AddToStringKVLine(tabLevel, "CurrentBandwidth", Me.CurrentBandwidth)
            sRet = sRet & AddToStringKVLine(tabLevel, "BytesReceivedPerSec", Me.BytesReceivedPerSec)
            sRet = sRet & AddToStringKVLine(tabLevel, "BytesSentPerSec", Me.BytesSentPerSec)
            sRet = sRet & AddToStringKVLine(tabLevel, "PacketsReceivedDiscarded", Me.PacketsReceivedDiscarded)
            sRet = sRet & AddToStringKVLine(tabLevel, "PacketsReceivedErrors", Me.PacketsReceivedErrors)

            tabLevel -= 1
            sRet = sRet & AddToStringLine(tabLevel, "}") & vbCrLf

            Return sRet
        End Function
        ''' <summary>
        ''' Provides the NET attribute's DescriptionLong.
        ''' </summary>
        Public Function ToStringPlain() As String
            Dim sRet As String = ""

            sRet = sRet & "Instance Name: " & Me.InstanceName & vbCrLf
            sRet = sRet & "Name: " & Me.Name & vbCrLf
            sRet = sRet & "Connection Status: " & Me.ConnectionStatus & vbCrLf
            sRet = sRet & "Speed: " & Me.Speed & vbCrLf

            sRet = sRet & "Current Bandwidth: " & Me.CurrentBandwidth & vbCrLf
            sRet = sRet & "Bytes Received Per Sec: " & Me.BytesReceivedPerSec & vbCrLf
            sRet = sRet & "Bytes Sent Per Sec: " & Me.BytesSentPerSec & vbCrLf
            sRet = sRet & "Packets Received Discarded: " & Me.PacketsReceivedDiscarded & vbCrLf
            sRet = sRet & "Packets Received Errors: " & Me.PacketsReceivedErrors & vbCrLf

            Return sRet
        End Function


    End Class
End Class
End Namespace
