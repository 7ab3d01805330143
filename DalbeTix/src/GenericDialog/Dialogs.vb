Namespace GenericDialog
''' <summary>
''' The application's message box.
''' </summary>
Public Class Dialogs

    ''' <summary>
    ''' Shows text in a modal box owned by owner, with one button for each non-empty button text,
    ''' and returns the text of the button clicked ("" when the box is closed otherwise).
    ''' iDefaultButton is the 1-based button that has the focus (the first when there is no such
    ''' button); bLongText shows the text in a scrolling box; iCancelButton is the 1-based button
    ''' that Esc clicks (-1 for none); bTopMost keeps the box above other windows.
    ''' </summary>
    Public Shared Function PrivateMsgBox(ByVal owner As IWin32Window, ByVal icon As Icon, ByVal sTitle As String, ByVal sText As String, ByVal sButton1 As String, ByVal sButton2 As String, ByVal sButton3 As String, ByVal iDefaultButton As Integer, ByVal bLongText As Boolean, ByVal iCancelButton As Integer, ByVal bTopMost As Boolean) As String
        Using frm As New Form
            frm.Icon = icon
            frm.Text = sTitle
            frm.FormBorderStyle = FormBorderStyle.FixedDialog
            frm.MaximizeBox = False
            frm.MinimizeBox = False
            frm.ShowInTaskbar = False
            frm.StartPosition = FormStartPosition.CenterParent
            frm.TopMost = bTopMost
            frm.Padding = New Padding(12)

            Dim pnlButtons As New FlowLayoutPanel
            pnlButtons.Dock = DockStyle.Bottom
            pnlButtons.FlowDirection = FlowDirection.RightToLeft
            pnlButtons.Height = 36

            Dim colButtons As New List(Of Button)
            For Each sButton As String In New String() {sButton1, sButton2, sButton3}
                If sButton Is Nothing OrElse sButton = "" Then Continue For
                Dim btn As New Button
                btn.Text = sButton
                AddHandler btn.Click, Sub(sender As Object, e As EventArgs)
                                          frm.Tag = CType(sender, Button).Text
                                          frm.Close()
                                      End Sub
                colButtons.Add(btn)
            Next
            ' Right to left, so the first button ends up on the left.
            For iButton As Integer = colButtons.Count - 1 To 0 Step -1
                pnlButtons.Controls.Add(colButtons(iButton))
            Next

            If bLongText Then
                Dim txt As New TextBox
                txt.Multiline = True
                txt.ReadOnly = True
                txt.ScrollBars = ScrollBars.Vertical
                txt.Dock = DockStyle.Fill
                txt.Lines = Split(sText, vbCrLf)
                frm.ClientSize = New Size(520, 360)
                frm.Controls.Add(txt)
            Else
                Dim lbl As New Label
                lbl.AutoSize = True
                lbl.MaximumSize = New Size(420, 0)
                lbl.Text = sText
                lbl.Dock = DockStyle.Fill
                frm.Controls.Add(lbl)
                frm.ClientSize = New Size(Math.Max(lbl.PreferredSize.Width, 300) + 24, lbl.PreferredSize.Height + 24 + pnlButtons.Height)
            End If
            frm.Controls.Add(pnlButtons)

            If colButtons.Count > 0 Then
                Dim btnDefault As Button = colButtons(0)
                If iDefaultButton >= 1 AndAlso iDefaultButton <= colButtons.Count Then btnDefault = colButtons(iDefaultButton - 1)
                frm.AcceptButton = btnDefault
                frm.ActiveControl = btnDefault
                If iCancelButton >= 1 AndAlso iCancelButton <= colButtons.Count Then frm.CancelButton = colButtons(iCancelButton - 1)
            End If

            frm.Tag = ""
            frm.ShowDialog(owner)
            Return CStr(frm.Tag)
        End Using
    End Function

End Class
End Namespace
