' Pairs a machine name with one HistoryItem snapshot.
Namespace DalbeTix
Public Class ForwardItem
    Public MachineName As String
    Public aHistoryItem As HistoryItem
End Class
End Namespace
