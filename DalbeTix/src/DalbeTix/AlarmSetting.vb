' Serializable record of one alarm's options, where the alarm is not ignored and the threshold is
' zero until set.
Namespace DalbeTix
<Serializable()> Public Class AlarmSetting
    Public UniqueID As String = ""
    Public SMARTAttribute As Boolean
    Public IgnoreAlarm As Boolean = False
    Public CustomThreshold As Byte = 0
End Class
End Namespace
