Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Public Class LibraryTests

    <Fact>
    Public Sub TheChartSendsItsDataToThePlayer()
        Using chart As New FlashChart.Chart
            chart.ChartType = FlashChart.Chart.Charts.MSLine
            Assert.Equal(FlashChart.Chart.Charts.MSLine, chart.ChartType)
            Assert.True(File.Exists(chart.FC.Movie))

            chart.DataXML = "<chart caption='Disks &amp; &lt;drives&gt;'><categories><category label='1:00'/></categories><dataset seriesName='Raw Word 1'><set value='7'/></dataset></chart>"
            Assert.Equal("Disks & <drives>" & vbCrLf & "Categories: 1:00" & vbCrLf & "Raw Word 1: 7", chart.FC.Text)

            Dim sFile As String = Path.GetTempFileName()
            File.WriteAllText(sFile, "<chart caption='From a file'><set label='A' value='40'/></chart>")
            chart.DataFilePath = sFile
            Assert.Equal("", chart.DataXML)
            Assert.Equal("From a file" & vbCrLf & "A: 40", chart.FC.Text)
            Assert.Equal(Convert.ToBase64String(File.ReadAllBytes(sFile)), chart.ConvertFileToString(sFile))
        End Using
    End Sub

    <Fact>
    Public Sub TheRequestEscapesEachArgumentAndLeavesOutTheUnfilledOnes()
        Using chart As New FlashChart.Chart
            Dim sRequest As String = CStr(Invoke(chart, "FlashCall", "setDataXML", New String() {"<chart caption='a&b'/>", Nothing}))
            Assert.Equal("<invoke name=""setDataXML"" returntype=""xml""><arguments><string>&lt;chart caption=&apos;a&amp;b&apos;/&gt;</string></arguments></invoke>", sRequest)
        End Using
    End Sub

    ''' <summary>
    ''' A DNS responder on 127.0.0.1:53 that knows host.test (A 127.0.0.1, MX 10 mail.test) and
    ''' answers every other name with NXDOMAIN.
    ''' </summary>
    Private Function DnsResponder() As UdpClient
        Dim udp As New UdpClient(New IPEndPoint(IPAddress.Loopback, 53))
        Dim t As New Threading.Thread(Sub()
                                          Try
                                              Do
                                                  Dim remote As New IPEndPoint(IPAddress.Any, 0)
                                                  Dim q As Byte() = udp.Receive(remote)
                                                  Dim iEnd As Integer = 12
                                                  Dim labels As New List(Of String)
                                                  Do While q(iEnd) <> 0
                                                      labels.Add(Encoding.ASCII.GetString(q, iEnd + 1, q(iEnd)))
                                                      iEnd += q(iEnd) + 1
                                                  Loop
                                                  Dim qtype As Integer = q(iEnd + 1) * 256 + q(iEnd + 2)
                                                  Dim known As Boolean = String.Join(".", labels).ToLower() = "host.test"
                                                  Dim answer As New List(Of Byte)
                                                  If known AndAlso qtype = 1 Then
                                                      answer.AddRange({&HC0, 12, 0, 1, 0, 1, 0, 0, 0, 60, 0, 4, 127, 0, 0, 1})
                                                  ElseIf known AndAlso qtype = 15 Then
                                                      answer.AddRange({&HC0, 12, 0, 15, 0, 1, 0, 0, 0, 60, 0, 9, 0, 10, 4})
                                                      answer.AddRange(Encoding.ASCII.GetBytes("mail"))
                                                      answer.AddRange({&HC0, 17})
                                                  End If
                                                  Dim r As New List(Of Byte)
                                                  r.AddRange({q(0), q(1), &H81, CByte(If(known, &H80, &H83)), 0, 1, 0, CByte(If(answer.Count > 0, 1, 0)), 0, 0, 0, 0})
                                                  r.AddRange(q.Skip(12).Take(iEnd + 5 - 12))
                                                  r.AddRange(answer)
                                                  udp.Send(r.ToArray(), r.Count, remote)
                                              Loop
                                          Catch ex As Exception
                                          End Try
                                      End Sub)
        t.IsBackground = True
        t.Start()
        Return udp
    End Function

    <Fact>
    Public Sub DnsQueryAsksTheGivenServer()
        Dim responder As UdpClient = DnsResponder()
        Try
            Dim query As New DNS.DNSQuery
            Dim a As DNS.Response = query.Query("127.0.0.1", DNS.DnsType.A, "host.test")
            Assert.Equal(DNS.DnsType.A, a.Answers.Single().Type)
            Assert.Equal("127.0.0.1", a.Answers.Single().Data)
            Dim mx As DNS.Response = query.Query("127.0.0.1", DNS.DnsType.MX, "host.test")
            Assert.Equal(DNS.DnsType.MX, mx.Answers.Single().Type)
            Assert.Equal("10 mail.test.", mx.Answers.Single().Data)
            Assert.Empty(query.Query("127.0.0.1", DNS.DnsType.A, "unknown.test").Answers)
            Assert.Throws(Of FormatException)(Function() query.Query("127.0.0.300", DNS.DnsType.A, "host.test"))
        Finally
            responder.Close()
        End Try
    End Sub
End Class
