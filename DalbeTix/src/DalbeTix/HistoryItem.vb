' Records one timestamped snapshot of a machine's drive and machine information and condenses its
' failing attributes into a comparable alarm string. CalcAlarmFingerprint walks every physical
' disk's SMART attributes and then every machine attribute, and appends one pipe-terminated entry
' per failed attribute. It also sets the advisory and pre-failure flags. DriveInfo and MachineInfo
' must both be assigned before it is called.
Imports System.Xml.Serialization
Namespace DalbeTix
<Serializable()> _
Public Class HistoryItem
    Public DriveInfo As DriveInformation
    Public MachineInfo As MachineInformation
    ''' <summary>
    ''' Taken when the object is constructed, not when the data is gathered.
    ''' </summary>
    Public Timestamp As Date = Now()
    Public MachineName As String = ""
    Public AlarmFingerprint As String = ""
    Public HasSMARTAdvisory As Boolean
    Public HasSMARTPreFailure As Boolean
    Public colReceivers As New Collection()
    Public colExpansion As New Collection()
    Public Sub CalcAlarmFingerprint()
        ' Resetting first makes repeated calls recompute the result rather than append to it.
        AlarmFingerprint = ""
        HasSMARTAdvisory = False
        HasSMARTPreFailure = False
        For Each aPhysicalDisk As DriveInformation.PhysicalDisk In DriveInfo.PhysicalDiskItems
            If aPhysicalDisk.SMARTAdvisory = True Then
                HasSMARTAdvisory = True
            End If
            If aPhysicalDisk.SMARTPreFailure = True Then
                HasSMARTPreFailure = True
            End If
            For Each aSMARTAttribute As DriveInformation.SMARTAttribute In aPhysicalDisk.SMART
                If aSMARTAttribute.Failure = True Then
                    ' Commas are removed from the description and pipes from the whole entry, so
                    ' the separators stay unambiguous: disk 0, ID 5, description "Reallocated,
                    ' Sectors", status "Bad" gives "0,5,Reallocated Sectors,Bad|".
                    AlarmFingerprint &= (aPhysicalDisk.DiskNumber & "," & aSMARTAttribute.ID & "," & aSMARTAttribute.Description.Replace(",", "") & "," & aSMARTAttribute.Status).Replace("|", "") & "|"
                End If
            Next
        Next
        For Each aMachineAttribute As MachineInformation.MachineAttribute In MachineInfo.Attributes
            If aMachineAttribute.Failure = True Then
                ' Machine entries use the literal "MACHINE" in place of a disk number.
                AlarmFingerprint &= ("MACHINE," & aMachineAttribute.ID & "," & aMachineAttribute.Description.Replace(",", "") & "," & aMachineAttribute.Status).Replace("|", "") & "|"
                ' A failed machine attribute raises the advisory flag, though no SMART data is
                ' involved.
                HasSMARTAdvisory = True
            End If
        Next

    End Sub
End Class
End Namespace
