' Stand-in for the DNS client library that DNSQuery was written against (Request, Question,
' Resolver, Response, DnsType, DnsClass). No served package has these names; the lookup itself is
' handed on to the DnsClient package. Response carries the answers the server returned, each with
' its record type and its data as text.
Imports System.Net
Imports DnsClient

Namespace DNS

    ''' <summary>The common record types, with their protocol numbers.</summary>
    Public Enum DnsType
        A = 1
        NS = 2
        CNAME = 5
        SOA = 6
        PTR = 12
        MX = 15
        TXT = 16
        AAAA = 28
        SRV = 33
        ANY = 255
    End Enum

    Public Enum DnsClass
        [IN] = 1
    End Enum

    Public Class Question
        Public ReadOnly Domain As String
        Public ReadOnly Type As DnsType
        Public ReadOnly [Class] As DnsClass

        Public Sub New(ByVal domain As String, ByVal type As DnsType, ByVal [class] As DnsClass)
            Me.Domain = domain
            Me.Type = type
            Me.Class = [class]
        End Sub
    End Class

    Public Class Request
        Public ReadOnly Questions As New List(Of Question)

        Public Sub AddQuestion(ByVal question As Question)
            Questions.Add(question)
        End Sub
    End Class

    Public Class Answer
        Public Type As DnsType
        ''' <summary>The record's data as text, "192.0.2.1" or "10 mail.example." say.</summary>
        Public Data As String
    End Class

    Public Class Response
        Public ReadOnly Answers As New List(Of Answer)
    End Class

    Public Class Resolver
        ''' <summary>
        ''' Asks dnsServer, on port 53, each question of the request; the answers of all of them
        ''' go into one Response.
        ''' </summary>
        Public Shared Function Lookup(ByVal request As Request, ByVal dnsServer As IPAddress) As Response
            Dim options As New LookupClientOptions(New NameServer(dnsServer, 53))
            options.UseCache = False
            options.Retries = 1
            options.Timeout = TimeSpan.FromSeconds(5)
            Dim client As New LookupClient(options)
            Dim response As New Response
            For Each question As Question In request.Questions
                Dim result As IDnsQueryResponse = client.Query(question.Domain, CType(question.Type, QueryType), CType(question.Class, QueryClass))
                For Each record As Protocol.DnsResourceRecord In result.Answers
                    Dim answer As New Answer
                    answer.Type = CType(CInt(record.RecordType), DnsType)
                    ' ToString gives name, TTL, class, type and data, separated by spaces.
                    answer.Data = record.ToString(0).Split(New Char() {" "c}, 5)(4).Trim()
                    response.Answers.Add(answer)
                Next
            Next
            Return response
        End Function
    End Class

End Namespace
