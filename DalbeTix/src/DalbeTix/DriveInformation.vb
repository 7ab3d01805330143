Imports System.Management

Namespace DalbeTix
''' <summary>
''' Everything is gathered in the constructor through WMI: the physical disks, the free space of
''' their logical disks and the SMART data and thresholds of each disk, decoded into SMART. Each
''' query has its own Try, so one unavailable class leaves what the others found.
''' </summary>
<Serializable()> _
Public Class DriveInformation

    ''' <summary>
    ''' Holds one PhysicalDisk per Win32_DiskDrive row that parsed, in the order WMI returned them.
    ''' DecodeSMART later adds each disk's SMART attributes to that disk.
    ''' </summary>
    Public PhysicalDiskItems As New Collection

    ''' <summary>
    ''' The constructor does its work in a fixed order. Disks come first, because every later step
    ''' looks them up by DiskNumber. Logical-disk sizes must exist before the partition links can
    ''' sum them. SMART data and thresholds must both be stored before DecodeSMART reads them.
    ''' </summary>
    Public Sub New()
        ' The PNP device id of each disk, by disk number, to match the SMART instances.
        Dim dictPNP As New Dictionary(Of Long, String)
        Try
            ' Query returns a lazily enumerated collection, so a WMI failure while iterating lands
            ' in the outer Catch. The disks found up to that point are kept.
            For Each obj As ManagementObject In Query("\root\CIMV2", "SELECT * FROM Win32_DiskDrive")
                Try
                    Dim disk As New PhysicalDisk
                    ' Index becomes DiskNumber, the key shared by dictPNP, dictDiskSize and the
                    ' Antecedent text "Disk #N". A row whose Index does not parse is skipped by
                    ' the inner Catch.
                    disk.DiskNumber = Long.Parse(CStr(obj("Index")))
                    disk.HardwareName = ("" & obj("Model")).Trim()
                    disk.HardwareSerialNumber = ("" & obj("SerialNumber")).Trim()
                    ' The PNP id is recorded before the disk is added to the list. So every disk
                    ' in PhysicalDiskItems has a dictPNP entry, and FindDisk can index dictPNP
                    ' without a missing key.
                    dictPNP(disk.DiskNumber) = ("" & obj("PNPDeviceID")).Trim().ToUpper()
                    PhysicalDiskItems.Add(disk)
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
        End Try

        ' Size and free space of each logical disk, by its DeviceID ("C:").
        Dim dictSize As New Dictionary(Of String, Decimal)
        Dim dictFree As New Dictionary(Of String, Decimal)
        Try
            For Each obj As ManagementObject In Query("\root\CIMV2", "SELECT * FROM Win32_LogicalDisk")
                Try
                    Dim sDeviceID As String = ("" & obj("DeviceID")).ToUpper()
                    dictSize(sDeviceID) = Decimal.Parse(CStr(obj("Size")))
                    dictFree(sDeviceID) = Decimal.Parse(CStr(obj("FreeSpace")))
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
        End Try

        ' Antecedent names the partition, "Disk #N, Partition #M"; Dependent the logical disk,
        ' DeviceID="C:". Sizes of all the logical disks on one physical disk are summed.
        Dim dictDiskSize As New Dictionary(Of Long, Decimal)
        Dim dictDiskFree As New Dictionary(Of Long, Decimal)
        Try
            For Each obj As ManagementObject In Query("\root\CIMV2", "SELECT * FROM Win32_LogicalDiskToPartition")
                Try
                    Dim sAntecedent As String = "" & obj("Antecedent")
                    Dim sDependent As String = "" & obj("Dependent")
                    ' For "Disk #1, Partition #0" the number starts 6 characters after "Disk #",
                    ' and the text up to the comma gives 1. If "Disk #" is absent, IndexOf returns
                    ' -1, the parse fails, and the Catch skips the row.
                    Dim iDisk As Integer = sAntecedent.IndexOf("Disk #") + 6
                    Dim lDisk As Long = Long.Parse(sAntecedent.Substring(iDisk, sAntecedent.IndexOf(",", iDisk) - iDisk))
                    ' From the text DeviceID="C:", everything after "DeviceID=" is taken and the
                    ' quotes are trimmed, leaving C:.
                    Dim sDeviceID As String = sDependent.Substring(sDependent.IndexOf("DeviceID=") + 9).Trim(""""c).ToUpper()
                    ' A logical disk with no recorded size (for example, one whose Size did not
                    ' parse) adds nothing to its physical disk's totals.
                    If dictSize.ContainsKey(sDeviceID) Then
                        If Not dictDiskSize.ContainsKey(lDisk) Then
                            dictDiskSize(lDisk) = 0
                            dictDiskFree(lDisk) = 0
                        End If
                        dictDiskSize(lDisk) += dictSize(sDeviceID)
                        dictDiskFree(lDisk) += dictFree(sDeviceID)
                    End If
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
        End Try

        For Each disk As PhysicalDisk In PhysicalDiskItems
            ' The size check prevents a divide by zero. A disk with no summed partitions keeps
            ' PercentFree at its default of 100.
            If dictDiskSize.ContainsKey(disk.DiskNumber) AndAlso dictDiskSize(disk.DiskNumber) > 0 Then
                ' The division is done in Decimal, then rounded by CLng. Example: 250 free of 1000
                ' gives 25.
                disk.PercentFree = CLng(dictDiskFree(disk.DiskNumber) * 100 / dictDiskSize(disk.DiskNumber))
            End If
        Next

        ' The SMART instances are named after the disk's PNP device id, with "_0" appended. The
        ' data and the thresholds come from two classes, each queried in its own Try.
        For Each sClass As String In New String() {"MSStorageDriver_FailurePredictData", "MSStorageDriver_FailurePredictThresholds"}
            Try
                ' Each class has its own outer Try. If one class is missing, the other class's
                ' buffers are still stored.
                For Each obj As ManagementObject In Query("\root\WMI", "SELECT * FROM " & sClass)
                    Try
                        ' An instance that matches no disk's PNP id is skipped.
                        Dim disk As PhysicalDisk = FindDisk(dictPNP, "" & obj("InstanceName"))
                        If disk Is Nothing Then Continue For
                        ' Only "MSStorageDriver_FailurePredictData" ends with "Data", so the
                        ' thresholds class falls to the Else branch.
                        If sClass.EndsWith("Data") Then
                            disk.SMARTData = CType(obj("VendorSpecific"), Byte())
                        Else
                            disk.SMARTThreasholds = CType(obj("VendorSpecific"), Byte())
                        End If
                    Catch ex As Exception
                    End Try
                Next
            Catch ex As Exception
            End Try
        Next

        ' This runs after both SMART classes have been read, so DecodeSMART sees each disk's
        ' thresholds. A decoding error on one disk leaves the other disks unaffected.
        For Each disk As PhysicalDisk In PhysicalDiskItems
            Try
                DecodeSMART(disk)
            Catch ex As Exception
            End Try
        Next
    End Sub

    Private Function Query(ByVal scope As String, ByVal sQuery As String) As ManagementObjectCollection
        Dim searcher As New ManagementObjectSearcher(scope, sQuery)
        ' Each query waits at most 15 seconds. ReturnImmediately lets enumeration begin before all
        ' results have arrived.
        searcher.Options.Timeout = New TimeSpan(0, 0, 15)
        searcher.Options.ReturnImmediately = True
        Return searcher.Get()
    End Function

    Private Function FindDisk(ByVal dictPNP As Dictionary(Of Long, String), ByVal sInstanceName As String) As PhysicalDisk
        For Each disk As PhysicalDisk In PhysicalDiskItems
            ' The match is a case-insensitive prefix test, because instance names are the PNP id
            ' followed by a suffix. An empty PNP id is excluded, since it would be a prefix of
            ' every instance.
            If dictPNP(disk.DiskNumber) <> "" AndAlso sInstanceName.ToUpper().StartsWith(dictPNP(disk.DiskNumber)) Then Return disk
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' After a 2-byte revision come 30 entries of 12 bytes: ID, 2 flag bytes, Value, Worst, 6 raw
    ''' bytes and 1 reserved byte. The thresholds have the same layout with the threshold in the
    ''' second byte. ID 0 is an empty slot.
    ''' </summary>
    Private Sub DecodeSMART(ByVal disk As PhysicalDisk)
        If disk.SMARTData Is Nothing Then Exit Sub
        For iEntry As Integer = 0 To 29
            Dim iOffset As Integer = 2 + iEntry * 12
            ' A full buffer is 2 + 30 × 12 = 362 bytes. A shorter buffer is decoded only up to its
            ' last complete entry.
            If iOffset + 12 > disk.SMARTData.Length Then Exit For
            Dim bID As Byte = disk.SMARTData(iOffset)
            If bID = 0 Then Continue For

            Dim a As New SMARTAttribute
            a.ID = bID
            ' Formats the ID as three digits, for example 5 becomes "005".
            a.IDText = bID.ToString("000")
            ' For example "<SMART>DISK 0 ID 5". ProcessCustomAlarmSettings and the alarm settings
            ' dialog look up stored settings by this UniqueID. The dialog also checks the
            ' "<SMART>" prefix.
            a.UniqueID = "<SMART>DISK " & disk.DiskNumber & " ID " & bID
            ' Both flag bytes are combined little-endian. Bit 1 decides pre-failure versus
            ' advisory below; bits 4, 8 and 16 set the three Flag fields.
            Dim iFlags As Integer = disk.SMARTData(iOffset + 1) Or (CInt(disk.SMARTData(iOffset + 2)) << 8)
            a.Value = disk.SMARTData(iOffset + 3)
            a.Worst = disk.SMARTData(iOffset + 4)
            a.RawWord1 = CUShort(disk.SMARTData(iOffset + 5) Or (CInt(disk.SMARTData(iOffset + 6)) << 8))
            a.RawWord2 = CUShort(disk.SMARTData(iOffset + 7) Or (CInt(disk.SMARTData(iOffset + 8)) << 8))
            a.RawWord3 = CUShort(disk.SMARTData(iOffset + 9) Or (CInt(disk.SMARTData(iOffset + 10)) << 8))
            ' The three little-endian words are joined into a 48-bit value. Words 1, 0, 0 give 1;
            ' words 0, 1, 0 give 65536.
            a.Raw = CULng(a.RawWord1) Or (CULng(a.RawWord2) << 16) Or (CULng(a.RawWord3) << 32)
            a.FlagPerformance = (iFlags And 4) <> 0
            a.FlagErrorRate = (iFlags And 8) <> 0
            a.FlagCount = (iFlags And 16) <> 0

            If disk.SMARTThreasholds IsNot Nothing Then
                ' The loop steps through the entries of the thresholds buffer, starting after its
                ' revision bytes, and compares each entry's ID. If no ID matches, Threshold stays
                ' 0.
                For iThreshold As Integer = 2 To disk.SMARTThreasholds.Length - 12 Step 12
                    If disk.SMARTThreasholds(iThreshold) = bID Then
                        a.Threshold = disk.SMARTThreasholds(iThreshold + 1)
                        Exit For
                    End If
                Next
            End If

            ' These defaults stand unless the ID appears in KnownAttributes.
            a.Description = "Unknown"
            a.DescriptionLong = "An attribute that this table does not describe."
            a.Better = ""
            For Each known As String() In KnownAttributes
                If CByte(known(0)) = bID Then
                    a.Description = known(1)
                    a.Better = known(2)
                    a.CriticalAttribute = (known(3) = "C")
                    a.DescriptionLong = known(4)
                    Exit For
                End If
            Next

            ' Example: Value 100 against Threshold 36 is OK, while Value 30 is a failure. With no
            ' matched threshold, only a Value of 0 fails.
            If a.Value <= a.Threshold Then
                a.Failure = True
                If (iFlags And 1) <> 0 Then
                    a.FailureTypePreFailure = True
                    a.Status = "Pre-Failure"
                    ' The disk-level flags are only ever set here. ProcessCustomAlarmSettings
                    ' clears and recomputes them from the attributes.
                    disk.SMARTPreFailure = True
                Else
                    a.FailureTypeAdvisory = True
                    a.Status = "Advisory"
                    disk.SMARTAdvisory = True
                End If
            End If
            disk.SMART.Add(a)
        Next
    End Sub

    ''' <summary>
    ''' ID, name, which raw value is better ("+" higher, "-" lower), "C" for a critical attribute,
    ''' and the long description.
    ''' </summary>
    Private Shared ReadOnly KnownAttributes As String()() = { _
        New String() {"1", "Raw Read Error Rate", "-", "", "Rate of hardware read errors that occurred when reading data from the disk surface."}, _
        New String() {"2", "Throughput Performance", "+", "", "Overall (general) throughput performance of the drive."}, _
        New String() {"3", "Spin-Up Time", "-", "", "Average time of spindle spin-up, from zero RPM to fully operational."}, _
        New String() {"4", "Start/Stop Count", "", "", "Count of spindle start and stop cycles."}, _
        New String() {"5", "Reallocated Sectors Count", "-", "C", "Count of bad sectors that were found and remapped to the spare area."}, _
        New String() {"7", "Seek Error Rate", "-", "", "Rate of seek errors of the magnetic heads."}, _
        New String() {"8", "Seek Time Performance", "+", "", "Average performance of the seek operations of the magnetic heads."}, _
        New String() {"9", "Power-On Hours", "-", "", "Count of hours in the power-on state."}, _
        New String() {"10", "Spin Retry Count", "-", "C", "Count of retries of spin start attempts."}, _
        New String() {"11", "Recalibration Retries", "-", "", "Count of recalibrations requested when the first attempt was unsuccessful."}, _
        New String() {"12", "Power Cycle Count", "-", "", "Count of full hard disk power on and off cycles."}, _
        New String() {"184", "End-to-End Error", "-", "C", "Count of parity errors in the data path to the media through the drive's cache RAM."}, _
        New String() {"187", "Reported Uncorrectable Errors", "-", "C", "Count of errors that could not be recovered using hardware ECC."}, _
        New String() {"188", "Command Timeout", "-", "C", "Count of aborted operations due to a drive timeout."}, _
        New String() {"190", "Airflow Temperature", "-", "", "Temperature of the air flowing across the disk."}, _
        New String() {"191", "G-sense Error Rate", "-", "", "Count of errors resulting from externally induced shock and vibration."}, _
        New String() {"192", "Power-off Retract Count", "-", "", "Count of emergency retracts of the heads."}, _
        New String() {"193", "Load Cycle Count", "-", "", "Count of load and unload cycles into the head landing zone."}, _
        New String() {"194", "Temperature", "-", "", "Current internal temperature of the drive."}, _
        New String() {"196", "Reallocation Event Count", "-", "C", "Count of remap operations, successful or not."}, _
        New String() {"197", "Current Pending Sector Count", "-", "C", "Count of unstable sectors waiting to be remapped."}, _
        New String() {"198", "Uncorrectable Sector Count", "-", "C", "Count of uncorrectable errors when reading or writing a sector."}, _
        New String() {"199", "UltraDMA CRC Error Count", "-", "", "Count of errors in data transfer via the interface cable."}, _
        New String() {"200", "Write Error Rate", "-", "", "Count of errors found when writing a sector."}}

''' <summary>
''' Marked serializable so that the drive data can travel inside a binary-serialized HistoryItem.
''' </summary>
<Serializable()> _
    Public Class PhysicalDisk
        Public DiskNumber As Long = 0
        Public HardwareName As String = ""
        Public HardwareSerialNumber As String = ""
        ''' <summary>
        ''' Free space of the logical disks on this disk, 0 to 100. 100 when none was found.
        ''' </summary>
        Public PercentFree As Long = 100
        ''' <summary>
        ''' The raw SMART data buffer, or Nothing when no matching instance was found. In that case
        ''' DecodeSMART adds no attributes.
        ''' </summary>
        Public SMARTData As Byte()
        ''' <summary>
        ''' The raw thresholds buffer. It is only read to look up each attribute's threshold by ID.
        ''' </summary>
        Public SMARTThreasholds As Byte()
        ''' <summary>
        ''' Holds SMARTAttribute objects in the order their entries appear in SMARTData, with empty
        ''' ID-0 slots left out.
        ''' </summary>
        Public SMART As New Collection
        ''' <summary>
        ''' True when any attribute in SMART is an advisory failure.
        ''' </summary>
        Public SMARTAdvisory As Boolean
        ''' <summary>
        ''' True when any attribute in SMART is a pre-failure failure.
        ''' </summary>
        Public SMARTPreFailure As Boolean
    End Class

<Serializable()> _
    Public Class SMARTAttribute
        Public ID As Byte
        Public IDText As String = ""
        Public UniqueID As String = ""
        Public Description As String = ""
        Public DescriptionLong As String = ""
        ''' <summary>
        ''' Holds "+", "-" or "" as copied from KnownAttributes, or "" for an ID not in the table.
        ''' </summary>
        Public Better As String = ""
        ''' <summary>
        ''' Value, Worst and Threshold are the single bytes read from each entry; Raw and the
        ''' RawWords hold the six raw bytes.
        ''' </summary>
        Public Value As Byte
        Public Worst As Byte
        Public Threshold As Byte
        Public RawWord1 As UInt16
        Public RawWord2 As UInt16
        Public RawWord3 As UInt16
        Public Raw As UInt64
        Public FlagPerformance As Boolean
        Public FlagErrorRate As Boolean
        Public FlagCount As Boolean
        Public CriticalAttribute As Boolean
        Public Failure As Boolean
        Public FailureTypePreFailure As Boolean
        Public FailureTypeAdvisory As Boolean
        ''' <summary>
        ''' Stays "OK" unless a failure sets it to "Advisory" or "Pre-Failure".
        ''' </summary>
        Public Status As String = "OK"
    End Class
End Class
End Namespace
