Namespace SelneVik
''' <summary>
''' Shows and edits the settings the main form exchanges with the service, and the client's own
''' alarm settings. OK stores them in My.Settings and saves; Cancel leaves them.
''' </summary>
Public Class frmSettings

    'Set before showing.
    Public AppName As String = ""

    Private Sub frmSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblAppName.Text = AppName
        ' The stored value is clamped to the control's range, because assigning an out-of-range
        ' Value to a NumericUpDown throws. A stored 0 with a Minimum of 1 shows 1.
        numCheckEveryMinutes.Value = Math.Min(Math.Max(My.Settings.CheckEveryMinutes, numCheckEveryMinutes.Minimum), numCheckEveryMinutes.Maximum)
        numNumberOfSamplesToKeep.Value = Math.Min(Math.Max(My.Settings.NumberOfSamplesToKeep, numNumberOfSamplesToKeep.Minimum), numNumberOfSamplesToKeep.Maximum)
        txtEnterpriseAddress.Text = My.Settings.EnterpriseAddress
        chkOnAlarmSendEmail.Checked = My.Settings.OnAlarmSendEmail
        txtEmailAddress.Text = My.Settings.EmailAddress
        txtEmailServer.Text = My.Settings.EmailServer
        ' The service reads one entry a line, lines separated by CR LF.
        txtPing.Lines = Split("" & My.Settings.Ping, vbCrLf)
        txtWeb.Lines = Split("" & My.Settings.Web, vbCrLf)
        txtProcess.Lines = Split("" & My.Settings.Process, vbCrLf)
        chkOnAlarmPlaySound.Checked = My.Settings.OnAlarmPlaySound
        chkOnAlarmShowMessage.Checked = My.Settings.OnAlarmShowMessage
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' CLng converts the control's Decimal value, which is already within its range.
        My.Settings.CheckEveryMinutes = CLng(numCheckEveryMinutes.Value)
        My.Settings.NumberOfSamplesToKeep = CLng(numNumberOfSamplesToKeep.Value)
        My.Settings.EnterpriseAddress = txtEnterpriseAddress.Text.Trim
        My.Settings.OnAlarmSendEmail = chkOnAlarmSendEmail.Checked
        My.Settings.EmailAddress = txtEmailAddress.Text.Trim
        My.Settings.EmailServer = txtEmailServer.Text.Trim
        ' The lines are joined with CR LF, matching how Load splits them. Trim drops leading and
        ' trailing blank lines and spaces, but keeps any blank lines in the middle.
        My.Settings.Ping = String.Join(vbCrLf, txtPing.Lines).Trim
        My.Settings.Web = String.Join(vbCrLf, txtWeb.Lines).Trim
        My.Settings.Process = String.Join(vbCrLf, txtProcess.Lines).Trim
        My.Settings.OnAlarmPlaySound = chkOnAlarmPlaySound.Checked
        My.Settings.OnAlarmShowMessage = chkOnAlarmShowMessage.Checked
        ' Without Save, the new values would last only for this run of the program.
        My.Settings.Save()
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub
End Class
End Namespace
