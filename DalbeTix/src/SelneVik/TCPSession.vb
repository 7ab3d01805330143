Imports System.Net.Sockets
Imports System.Runtime.Serialization.Formatters.Binary
Imports DalbeTix

Namespace SelneVik
''' <summary>
''' One connection to port 24856: reads the one object the service sends and, when it is a
''' HistoryItem, queues it for timerInboundHistoryItems. Then closes the connection.
''' </summary>
Public Class TCPSession

    Private _colInboundHistoryItems As Collection
    Private _connection As TcpClient

    Public Sub New(ByVal colInboundHistoryItems As Collection, ByVal connection As TcpClient)
        _colInboundHistoryItems = colInboundHistoryItems
        _connection = connection
    End Sub

    Public Sub ProcessRequest()
        Try
            Dim formatter As New BinaryFormatter
            formatter.Binder = New DeserializationBinder()
            Dim oObject As Object = formatter.Deserialize(_connection.GetStream())
            If TypeOf oObject Is HistoryItem Then
                SyncLock _colInboundHistoryItems
                    _colInboundHistoryItems.Add(oObject)
                End SyncLock
            End If
        Catch ex As Exception
        End Try
        Try
            _connection.Close()
        Catch ex As Exception
        End Try
    End Sub
End Class
End Namespace
