Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports DalbeTix

''' <summary>
''' Drives the client's forms in this process under the virtual display: the main form is shown
''' without its start timer, and modal boxes are answered by a timer that runs inside their own
''' message loop. The tests run one at a time on loopback only.
''' </summary>
Public Module TestSupport
    Public ReadOnly SampleRepository As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/Management/Repository"))

    Public Function Invoke(ByVal target As Object, ByVal name As String, ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(target, args)
    End Function

    Public Function Field(ByVal target As Object, ByVal name As String) As Object
        Return target.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(target)
    End Function

    Public Sub SetField(ByVal target As Object, ByVal name As String, ByVal value As Object)
        target.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(target, value)
    End Sub

    ''' <summary>The main form, loaded and shown, with its start timer (Init) held back.</summary>
    Public Function ShowMainForm() As SelneVik.frmSelneVikMain
        My.Settings.Reset()
        Dim frm As New SelneVik.frmSelneVikMain
        frm.Show()
        frm.Timer1.Enabled = False
        Pump(500)
        SetField(frm, "colCustomMachineAlarms", New Collection)
        Return frm
    End Function

    ''' <summary>A history item of the sample machine, read through the WMI stand-in.</summary>
    Public Function SampleHistoryItem(Optional ByVal timestamp As Date = Nothing) As HistoryItem
        Environment.SetEnvironmentVariable("WMI_REPOSITORY", SampleRepository)
        Dim item As New HistoryItem With {.MachineName = Environment.MachineName, .DriveInfo = New DriveInformation, .MachineInfo = New MachineInformation}
        If timestamp <> Nothing Then item.Timestamp = timestamp
        item.CalcAlarmFingerprint()
        Return item
    End Function

    ''' <summary>
    ''' Answers each modal box that opens while action runs: answer gets the box and returns the
    ''' text of the button to click. Returns the boxes' texts, in order.
    ''' </summary>
    Public Function AnswerBoxes(ByVal action As Action, ByVal answer As Func(Of Form, String)) As List(Of String)
        Dim seen As New List(Of Form)
        Dim texts As New List(Of String)
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   For Each frm As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                       If frm.Modal AndAlso frm.Visible AndAlso Not seen.Contains(frm) Then
                                           seen.Add(frm)
                                           texts.Add(AllText(frm))
                                           Dim sButton As String = answer(frm)
                                           Dim btn As Button = AllControls(frm).OfType(Of Button)().First(Function(b) b.Text = sButton)
                                           btn.PerformClick()
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Stop()
        End Try
        Return texts
    End Function

    Public Function AllControls(ByVal parent As Control) As IEnumerable(Of Control)
        Dim list As New List(Of Control)
        For Each c As Control In parent.Controls
            list.Add(c)
            list.AddRange(AllControls(c))
        Next
        Return list
    End Function

    Public Function AllText(ByVal frm As Form) As String
        Return frm.Text & vbLf & String.Join(vbLf, AllControls(frm).Select(Function(c) c.Text))
    End Function

    Public Sub Pump(ByVal milliseconds As Integer)
        Dim until As Date = Now.AddMilliseconds(milliseconds)
        Do While Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
    End Sub
End Module
