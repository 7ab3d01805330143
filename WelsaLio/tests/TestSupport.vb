Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Threading
Imports DalbeTix

''' <summary>
''' Runs the service in this process the way mono-service does: its private constructor, then
''' OnStart and OnStop. The tests run one at a time (xunit -parallel none) on loopback only.
''' </summary>
Public Module TestSupport
    Public ReadOnly SampleRepository As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/Management/Repository"))

    Public Function NewService() As WelsaLio.WelsaLio
        ' Set before the instance is built, so any WMI query the constructor makes already reads
        ' the sample repository; resetting My.Settings keeps one test's settings from reaching the
        ' next.
        Environment.SetEnvironmentVariable("WMI_REPOSITORY", SampleRepository)
        My.Settings.Reset()
        ' The True argument lets Activator reach a non-public constructor.
        Return CType(Activator.CreateInstance(GetType(WelsaLio.WelsaLio), True), WelsaLio.WelsaLio)
    End Function

    Public Function Invoke(ByVal target As Object, ByVal name As String, ParamArray args() As Object) As Object
        ' Looks the method up by name only, so an overloaded name throws AmbiguousMatchException
        ' and a missing one throws NullReferenceException; exceptions from the method itself
        ' arrive wrapped in TargetInvocationException.
        Return target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(target, args)
    End Function

    Public Function Field(ByVal target As Object, ByVal name As String) As Object
        ' Searches only non-public instance fields, so a public field's name gives a
        ' NullReferenceException here.
        Return target.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(target)
    End Function

    ''' <summary>Runs one of the service's endless loops (HistoryProcess, Forwarder, ...) on a background thread.</summary>
    Public Sub StartLoop(ByVal service As Object, ByVal name As String)
        Dim t As New Thread(Sub()
                                Try
                                    ' Any exception, including the one that ends the loop, is
                                    ' swallowed, and IsBackground keeps the thread from holding
                                    ' the test process open.
                                    Invoke(service, name)
                                Catch ex As Exception
                                End Try
                            End Sub)
        t.IsBackground = True
        t.Start()
    End Sub

    Public Sub StartService(ByVal service As WelsaLio.WelsaLio)
        ' The outer Object array is itself the ParamArray, so OnStart gets one argument: an empty
        ' String array.
        Invoke(service, "OnStart", New Object() {New String() {}})
    End Sub

    Public Sub StopService(ByVal service As WelsaLio.WelsaLio)
        Invoke(service, "OnStop")
        ' The listener and Timer2 are stopped here after OnStop, so the next service in the same
        ' process can bind the same port and no timer ticks into a stopped instance.
        CType(Field(service, "tcpListenerLocal"), TcpListener).Stop()
        CType(Field(service, "Timer2"), Timers.Timer).Enabled = False
    End Sub

    ''' <summary>Sends one object to a port of this machine; a Dictionary gets the reply.</summary>
    Public Function Send(ByVal port As Integer, ByVal obj As Object) As Object
        Using client As New TcpClient
            ' If no reply arrives within 30 seconds, Deserialize throws instead of blocking the
            ' test.
            client.ReceiveTimeout = 30000
            client.Connect(Utility.GetIPAddressByMachineName(Environment.MachineName, Utility.IPAddressPreference.IPv4ElseIPv6), port)
            Dim stream As NetworkStream = client.GetStream()
            Dim formatter As New BinaryFormatter
            formatter.Serialize(stream, obj)
            ' Only a Dictionary waits for a reply; any other object is sent and the connection
            ' closes, giving Nothing.
            If TypeOf obj Is Dictionary(Of String, Object) Then
                formatter.Binder = New DeserializationBinder()
                Return formatter.Deserialize(stream)
            End If
            Return Nothing
        End Using
    End Function

    Public Function Command(ByVal key As String, Optional ByVal value As Object = Nothing) As Dictionary(Of String, Object)
        Dim dict As New Dictionary(Of String, Object)
        dict.Add(key, value)
        ' A command is a one-entry dictionary, such as {"key": value}; a reply that is not such a
        ' dictionary throws InvalidCastException.
        Return CType(Send(24857, dict), Dictionary(Of String, Object))
    End Function

    ''' <summary>
    ''' A stand-in peer on 127.0.0.1:port: reads one object per connection, hands it to answer and
    ''' sends back what answer returns, when it returns something.
    ''' </summary>
    Public Function Peer(ByVal port As Integer, ByVal answer As Func(Of Object, Object)) As TcpListener
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Dim t As New Thread(Sub()
                                Try
                                    Do
                                        Using client As TcpClient = listener.AcceptTcpClient()
                                            Dim formatter As New BinaryFormatter
                                            formatter.Binder = New DeserializationBinder()
                                            ' An exception from Deserialize or from answer ends
                                            ' the accept loop for good, as does stopping the
                                            ' listener.
                                            Dim reply As Object = answer(formatter.Deserialize(client.GetStream()))
                                            If reply IsNot Nothing Then formatter.Serialize(client.GetStream(), reply)
                                        End Using
                                    Loop
                                Catch ex As Exception
                                End Try
                            End Sub)
        t.IsBackground = True
        t.Start()
        Return listener
    End Function

    ''' <summary>What a peer thread has collected so far, read under its lock.</summary>
    Public Function Items(Of T)(ByVal list As List(Of T)) As T()
        ' Locks the list itself, so an answer callback that adds to it must lock the same list.
        SyncLock list
            Return list.ToArray()
        End SyncLock
    End Function

    Public Function WaitFor(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 30) As Boolean
        Dim until As Date = Now.AddSeconds(seconds)
        ' Polls every 100 ms against a wall-clock deadline: with the default 30 seconds that is
        ' about 300 checks, returning True as soon as the condition holds.
        Do Until condition()
            If Now > until Then Return False
            Thread.Sleep(100)
        Loop
        Return True
    End Function

    ''' <summary>The text of every event-log entry written so far (MONO_EVENTLOG_TYPE=local:DIR).</summary>
    Public Function EventLogText() As String
        ' Needs MONO_EVENTLOG_TYPE set as "local:" followed by a folder; if it is unset, this
        ' throws NullReferenceException.
        Dim sDir As String = Environment.GetEnvironmentVariable("MONO_EVENTLOG_TYPE").Substring("local:".Length)
        If Not Directory.Exists(sDir) Then Return ""
        Return String.Join(vbLf, Directory.GetFiles(sDir, "*.log", SearchOption.AllDirectories).Select(Function(f) File.ReadAllText(f)))
    End Function

    Public Function Attribute(ByVal item As HistoryItem, ByVal id As String) As MachineInformation.MachineAttribute
        ' First throws InvalidOperationException when no attribute has that ID.
        Return item.MachineInfo.Attributes.Cast(Of MachineInformation.MachineAttribute)().First(Function(a) a.ID = id)
    End Function
End Module
