' Serializable record holding a machine name and an untyped Collection, which starts empty for
' each instance.
Namespace DalbeTix
<Serializable()> Public Class CustomMachineAlarms
    Public MachineName As String = ""
    Public colAlarmSettings As New Collection
End Class
End Namespace
