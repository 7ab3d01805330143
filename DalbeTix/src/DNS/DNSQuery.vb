' Sends one DNS question for a domain name and record type and returns the server's Response. An
' empty server address makes Query try each DNS server configured on every network interface in
' turn, swallowing failures. Any other address is queried directly through QueryInner, which asks
' Resolver.Lookup.
Imports System.Net.NetworkInformation

Namespace DNS
Public Class DNSQuery


    Public Function Query(ByVal DNSServerIPAddress As String, ByVal DNSType As DnsType, ByVal domainName As String) As Response
        Dim resp As Response = Nothing

        If DNSServerIPAddress = "" Then
            Dim allInterfaces() = NetworkInterface.GetAllNetworkInterfaces()
            For Each adapter As NetworkInterface In allInterfaces
                Dim properties As IPInterfaceProperties = adapter.GetIPProperties()
                Dim dnsServers As IPAddressCollection = properties.DnsAddresses
                For Each item As Net.IPAddress In dnsServers

                    resp = Nothing
                    Try
                        resp = QueryInner(item, DNSType, domainName)
                    Catch
                    End Try
                    ' The first non-Nothing response wins. If every server fails or none is
                    ' configured, Nothing is returned.
                    If resp IsNot Nothing Then Return resp

                Next
            Next
            Return resp
        Else
            ' Unlike the fallback loop, a malformed address or a lookup failure throws to the
            ' caller here.
            Return QueryInner(Net.IPAddress.Parse(DNSServerIPAddress), DNSType, domainName)
        End If

    End Function

    Private Function QueryInner(ByVal dnsServer As Net.IPAddress, ByVal type As DnsType, ByVal domainName As String) As Response
        Dim request As Request = New Request
        request.AddQuestion(New Question(domainName, type, DnsClass.IN))

        Return Resolver.Lookup(request, dnsServer)
    End Function

End Class
End Namespace
