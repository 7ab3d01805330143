Namespace SelneVik
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblAppName = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.numCheckEveryMinutes = New System.Windows.Forms.NumericUpDown
        Me.Label2 = New System.Windows.Forms.Label
        Me.numNumberOfSamplesToKeep = New System.Windows.Forms.NumericUpDown
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtEnterpriseAddress = New System.Windows.Forms.TextBox
        Me.chkOnAlarmSendEmail = New System.Windows.Forms.CheckBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtEmailAddress = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.txtEmailServer = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtPing = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.txtWeb = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.txtProcess = New System.Windows.Forms.TextBox
        Me.chkOnAlarmPlaySound = New System.Windows.Forms.CheckBox
        Me.chkOnAlarmShowMessage = New System.Windows.Forms.CheckBox
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblAppName
        '
        Me.lblAppName.AutoSize = True
        Me.lblAppName.Font = New System.Drawing.Font(Me.Font, System.Drawing.FontStyle.Bold)
        Me.lblAppName.Location = New System.Drawing.Point(12, 12)
        Me.lblAppName.Name = "lblAppName"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 43)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Check every (minutes)"
        '
        'numCheckEveryMinutes
        '
        Me.numCheckEveryMinutes.Name = "numCheckEveryMinutes"
        Me.numCheckEveryMinutes.TabIndex = 0
        Me.numCheckEveryMinutes.Location = New System.Drawing.Point(260, 40)
        Me.numCheckEveryMinutes.Size = New System.Drawing.Size(80, 20)
        Me.numCheckEveryMinutes.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numCheckEveryMinutes.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 71)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Number of samples to keep"
        '
        'numNumberOfSamplesToKeep
        '
        Me.numNumberOfSamplesToKeep.Name = "numNumberOfSamplesToKeep"
        Me.numNumberOfSamplesToKeep.TabIndex = 1
        Me.numNumberOfSamplesToKeep.Location = New System.Drawing.Point(260, 68)
        Me.numNumberOfSamplesToKeep.Size = New System.Drawing.Size(80, 20)
        Me.numNumberOfSamplesToKeep.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numNumberOfSamplesToKeep.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 99)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Enterprise addresses (comma separated)"
        '
        'txtEnterpriseAddress
        '
        Me.txtEnterpriseAddress.Name = "txtEnterpriseAddress"
        Me.txtEnterpriseAddress.TabIndex = 2
        Me.txtEnterpriseAddress.Location = New System.Drawing.Point(260, 96)
        Me.txtEnterpriseAddress.Size = New System.Drawing.Size(192, 20)
        '
        'chkOnAlarmSendEmail
        '
        Me.chkOnAlarmSendEmail.Name = "chkOnAlarmSendEmail"
        Me.chkOnAlarmSendEmail.TabIndex = 3
        Me.chkOnAlarmSendEmail.AutoSize = True
        Me.chkOnAlarmSendEmail.Location = New System.Drawing.Point(12, 124)
        Me.chkOnAlarmSendEmail.Text = "On alarm send e-mail"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 153)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "E-mail addresses (comma separated)"
        '
        'txtEmailAddress
        '
        Me.txtEmailAddress.Name = "txtEmailAddress"
        Me.txtEmailAddress.TabIndex = 4
        Me.txtEmailAddress.Location = New System.Drawing.Point(260, 150)
        Me.txtEmailAddress.Size = New System.Drawing.Size(192, 20)
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 181)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "E-mail server"
        '
        'txtEmailServer
        '
        Me.txtEmailServer.Name = "txtEmailServer"
        Me.txtEmailServer.TabIndex = 5
        Me.txtEmailServer.Location = New System.Drawing.Point(260, 178)
        Me.txtEmailServer.Size = New System.Drawing.Size(192, 20)
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 209)
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "Ping, one a line: address|seconds|description"
        '
        'txtPing
        '
        Me.txtPing.Name = "txtPing"
        Me.txtPing.TabIndex = 6
        Me.txtPing.Multiline = True
        Me.txtPing.AcceptsReturn = True
        Me.txtPing.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtPing.Location = New System.Drawing.Point(12, 226)
        Me.txtPing.Size = New System.Drawing.Size(440, 56)
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 293)
        Me.Label7.Name = "Label7"
        Me.Label7.Text = "Web, one a line: address|seconds|description"
        '
        'txtWeb
        '
        Me.txtWeb.Name = "txtWeb"
        Me.txtWeb.TabIndex = 7
        Me.txtWeb.Multiline = True
        Me.txtWeb.AcceptsReturn = True
        Me.txtWeb.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtWeb.Location = New System.Drawing.Point(12, 310)
        Me.txtWeb.Size = New System.Drawing.Size(440, 56)
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(12, 377)
        Me.Label8.Name = "Label8"
        Me.Label8.Text = "Process, one a line: process|description"
        '
        'txtProcess
        '
        Me.txtProcess.Name = "txtProcess"
        Me.txtProcess.TabIndex = 8
        Me.txtProcess.Multiline = True
        Me.txtProcess.AcceptsReturn = True
        Me.txtProcess.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtProcess.Location = New System.Drawing.Point(12, 394)
        Me.txtProcess.Size = New System.Drawing.Size(440, 56)
        '
        'chkOnAlarmPlaySound
        '
        Me.chkOnAlarmPlaySound.Name = "chkOnAlarmPlaySound"
        Me.chkOnAlarmPlaySound.TabIndex = 9
        Me.chkOnAlarmPlaySound.AutoSize = True
        Me.chkOnAlarmPlaySound.Location = New System.Drawing.Point(12, 458)
        Me.chkOnAlarmPlaySound.Text = "On alarm play sound"
        '
        'chkOnAlarmShowMessage
        '
        Me.chkOnAlarmShowMessage.Name = "chkOnAlarmShowMessage"
        Me.chkOnAlarmShowMessage.TabIndex = 10
        Me.chkOnAlarmShowMessage.AutoSize = True
        Me.chkOnAlarmShowMessage.Location = New System.Drawing.Point(12, 484)
        Me.chkOnAlarmShowMessage.Text = "On alarm show message"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(296, 518)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 11
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(377, 518)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 12
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'frmSettings
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(466, 554)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.chkOnAlarmShowMessage)
        Me.Controls.Add(Me.chkOnAlarmPlaySound)
        Me.Controls.Add(Me.txtProcess)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.txtWeb)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.txtPing)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.txtEmailServer)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.txtEmailAddress)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.chkOnAlarmSendEmail)
        Me.Controls.Add(Me.txtEnterpriseAddress)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.numNumberOfSamplesToKeep)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.numCheckEveryMinutes)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lblAppName)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Settings"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblAppName As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents numCheckEveryMinutes As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents numNumberOfSamplesToKeep As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtEnterpriseAddress As System.Windows.Forms.TextBox
    Friend WithEvents chkOnAlarmSendEmail As System.Windows.Forms.CheckBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtEmailAddress As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtEmailServer As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtPing As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtWeb As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtProcess As System.Windows.Forms.TextBox
    Friend WithEvents chkOnAlarmPlaySound As System.Windows.Forms.CheckBox
    Friend WithEvents chkOnAlarmShowMessage As System.Windows.Forms.CheckBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button

End Class
End Namespace
