Namespace DalbeTix
''' <summary>
''' What GETMACHINECOLLECTIONSTATUS reports for each machine the service keeps.
''' </summary>
<Serializable()> _
Public Class MachineStatus
    Public MachineName As String = ""
    Public IgnoreAlarms As Boolean
    Public Hidden As Boolean
End Class
End Namespace
