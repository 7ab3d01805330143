' Holds per-machine state: a collection of history, the current and previous alarm fingerprints
' with their SMART flags, contact timing, and alarm and display switches. It has no methods, so
' its callers set every field.
Namespace DalbeTix
Public Class Machine
    Public colDriveInfoHistory As New Collection()
    Public LastAlarmFingerprint As String = ""
    Public AlarmFingerprint As String = ""
    Public HasSMARTAdvisory As Boolean
    Public HasSMARTPreFailure As Boolean
    Public AlarmStateChanged As Boolean
    Public MachineName As String = ""
    Public HasNoContactAlarm As Boolean
    Public TimestampLastHistoryAdded As Date
    Public LastHistoryAddedMinutesAgo As Long
    Public IgnoreAlarms As Boolean
    Public Hidden As Boolean
    Public LatestItemNeedsPainting As Boolean
End Class
End Namespace
