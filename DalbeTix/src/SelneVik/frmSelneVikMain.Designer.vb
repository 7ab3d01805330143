Namespace SelneVik
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelneVikMain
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSelneVikMain))
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.PreferencesToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.UninstallServiceToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.ExitToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.ListView1 = New System.Windows.Forms.ListView
        Me.colID = New System.Windows.Forms.ColumnHeader
        Me.colDescription = New System.Windows.Forms.ColumnHeader
        Me.colStatus = New System.Windows.Forms.ColumnHeader
        Me.colValue = New System.Windows.Forms.ColumnHeader
        Me.colWorst = New System.Windows.Forms.ColumnHeader
        Me.colThreshold = New System.Windows.Forms.ColumnHeader
        Me.colRaw1 = New System.Windows.Forms.ColumnHeader
        Me.colRaw2 = New System.Windows.Forms.ColumnHeader
        Me.colRaw3 = New System.Windows.Forms.ColumnHeader
        Me.colRaw64 = New System.Windows.Forms.ColumnHeader
        Me.ilLargeImages = New System.Windows.Forms.ImageList(Me.components)
        Me.ilSmallImages = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.RestoreToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.timerAlarmSound = New System.Windows.Forms.Timer(Me.components)
        Me.timerProcessAlarms = New System.Windows.Forms.Timer(Me.components)
        Me.timerInboundHistoryItems = New System.Windows.Forms.Timer(Me.components)
        Me.timerUpdateSMART = New System.Windows.Forms.Timer(Me.components)
        Me.timerStatusClear = New System.Windows.Forms.Timer(Me.components)
        Me.ContextMenuStripSMART = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CustomAlarmDetailsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.ItemDetailsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.Chart1 = New FlashChart.Chart
        Me.MenuStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.ContextMenuStripSMART.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(771, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PreferencesToolStripMenuItem1, Me.ToolStripSeparator3, Me.UninstallServiceToolStripMenuItem, Me.ToolStripSeparator2, Me.ExitToolStripMenuItem1})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'PreferencesToolStripMenuItem1
        '
        Me.PreferencesToolStripMenuItem1.Name = "PreferencesToolStripMenuItem1"
        Me.PreferencesToolStripMenuItem1.Size = New System.Drawing.Size(160, 22)
        Me.PreferencesToolStripMenuItem1.Text = "Preferences"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(157, 6)
        '
        'UninstallServiceToolStripMenuItem
        '
        Me.UninstallServiceToolStripMenuItem.Name = "UninstallServiceToolStripMenuItem"
        Me.UninstallServiceToolStripMenuItem.Size = New System.Drawing.Size(160, 22)
        Me.UninstallServiceToolStripMenuItem.Text = "Uninstall Service"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(157, 6)
        '
        'ExitToolStripMenuItem1
        '
        Me.ExitToolStripMenuItem1.Name = "ExitToolStripMenuItem1"
        Me.ExitToolStripMenuItem1.Size = New System.Drawing.Size(160, 22)
        Me.ExitToolStripMenuItem1.Text = "Exit"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AboutToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.HelpToolStripMenuItem.Text = "Help"
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(107, 22)
        Me.AboutToolStripMenuItem.Text = "About"
        '
        'Timer1
        '
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 482)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(771, 22)
        Me.StatusStrip1.TabIndex = 3
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(0, 17)
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 24)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.ListView1)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.Chart1)
        Me.SplitContainer1.Size = New System.Drawing.Size(771, 458)
        Me.SplitContainer1.SplitterDistance = 245
        Me.SplitContainer1.TabIndex = 4
        '
        'ListView1
        '
        Me.ListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colID, Me.colDescription, Me.colStatus, Me.colValue, Me.colWorst, Me.colThreshold, Me.colRaw1, Me.colRaw2, Me.colRaw3, Me.colRaw64})
        Me.ListView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListView1.FullRowSelect = True
        Me.ListView1.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ListView1.HideSelection = False
        Me.ListView1.LargeImageList = Me.ilLargeImages
        Me.ListView1.Location = New System.Drawing.Point(0, 0)
        Me.ListView1.Name = "ListView1"
        Me.ListView1.ShowItemToolTips = True
        Me.ListView1.Size = New System.Drawing.Size(771, 245)
        Me.ListView1.SmallImageList = Me.ilSmallImages
        Me.ListView1.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.ListView1.TabIndex = 5
        Me.ListView1.UseCompatibleStateImageBehavior = False
        Me.ListView1.View = System.Windows.Forms.View.Details
        '
        'colID
        '
        Me.colID.Text = "ID"
        Me.colID.Width = 70
        '
        'colDescription
        '
        Me.colDescription.Text = "Description"
        Me.colDescription.Width = 160
        '
        'colStatus
        '
        Me.colStatus.Text = "Status"
        Me.colStatus.Width = 70
        '
        'colValue
        '
        Me.colValue.Text = "Value"
        Me.colValue.Width = 40
        '
        'colWorst
        '
        Me.colWorst.Text = "Worst"
        Me.colWorst.Width = 40
        '
        'colThreshold
        '
        Me.colThreshold.Text = "Threshold"
        '
        'colRaw1
        '
        Me.colRaw1.Text = "Raw Word 1"
        Me.colRaw1.Width = 80
        '
        'colRaw2
        '
        Me.colRaw2.Text = "Raw Word 2"
        Me.colRaw2.Width = 80
        '
        'colRaw3
        '
        Me.colRaw3.Text = "Raw Word 3"
        Me.colRaw3.Width = 80
        '
        'colRaw64
        '
        Me.colRaw64.Text = "All Raw"
        Me.colRaw64.Width = 80
        '
        'ilLargeImages
        '
        Me.ilLargeImages.ImageStream = CType(resources.GetObject("ilLargeImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilLargeImages.TransparentColor = System.Drawing.Color.Transparent
        Me.ilLargeImages.Images.SetKeyName(0, "")
        Me.ilLargeImages.Images.SetKeyName(1, "")
        Me.ilLargeImages.Images.SetKeyName(2, "")
        Me.ilLargeImages.Images.SetKeyName(3, "")
        Me.ilLargeImages.Images.SetKeyName(4, "")
        Me.ilLargeImages.Images.SetKeyName(5, "")
        Me.ilLargeImages.Images.SetKeyName(6, "")
        Me.ilLargeImages.Images.SetKeyName(7, "")
        Me.ilLargeImages.Images.SetKeyName(8, "")
        Me.ilLargeImages.Images.SetKeyName(9, "")
        Me.ilLargeImages.Images.SetKeyName(10, "")
        Me.ilLargeImages.Images.SetKeyName(11, "")
        Me.ilLargeImages.Images.SetKeyName(12, "")
        Me.ilLargeImages.Images.SetKeyName(13, "")
        '
        'ilSmallImages
        '
        Me.ilSmallImages.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ilSmallImages.ImageSize = New System.Drawing.Size(16, 16)
        Me.ilSmallImages.TransparentColor = System.Drawing.Color.Transparent
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "HD OpenDrive Alt.png")
        Me.ImageList1.Images.SetKeyName(1, "icon.ico")
        Me.ImageList1.Images.SetKeyName(2, "info.ico")
        Me.ImageList1.Images.SetKeyName(3, "Warning.ico")
        Me.ImageList1.Images.SetKeyName(4, "Error.ico")
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.NotifyIcon1.Text = "NotifyIcon1"
        Me.NotifyIcon1.Visible = True
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RestoreToolStripMenuItem, Me.ExitToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(114, 48)
        '
        'RestoreToolStripMenuItem
        '
        Me.RestoreToolStripMenuItem.Name = "RestoreToolStripMenuItem"
        Me.RestoreToolStripMenuItem.Size = New System.Drawing.Size(113, 22)
        Me.RestoreToolStripMenuItem.Text = "Restore"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(113, 22)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'timerAlarmSound
        '
        Me.timerAlarmSound.Interval = 2000
        '
        'timerProcessAlarms
        '
        '
        'timerInboundHistoryItems
        '
        Me.timerInboundHistoryItems.Interval = 1000
        '
        'timerUpdateSMART
        '
        Me.timerUpdateSMART.Interval = 1000
        '
        'timerStatusClear
        '
        Me.timerStatusClear.Interval = 5000
        '
        'ContextMenuStripSMART
        '
        Me.ContextMenuStripSMART.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CustomAlarmDetailsToolStripMenuItem, Me.ToolStripSeparator1, Me.ItemDetailsToolStripMenuItem})
        Me.ContextMenuStripSMART.Name = "ContextMenuStrip2"
        Me.ContextMenuStripSMART.Size = New System.Drawing.Size(194, 54)
        '
        'CustomAlarmDetailsToolStripMenuItem
        '
        Me.CustomAlarmDetailsToolStripMenuItem.Name = "CustomAlarmDetailsToolStripMenuItem"
        Me.CustomAlarmDetailsToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.CustomAlarmDetailsToolStripMenuItem.Text = "Custom alarm settings"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(190, 6)
        '
        'ItemDetailsToolStripMenuItem
        '
        Me.ItemDetailsToolStripMenuItem.Name = "ItemDetailsToolStripMenuItem"
        Me.ItemDetailsToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.ItemDetailsToolStripMenuItem.Text = "Item details"
        '
        'Chart1
        '
        Me.Chart1.ChartType = FlashChart.Chart.Charts.MSLine
        Me.Chart1.DataFilePath = ""
        Me.Chart1.DataXML = "<chart caption='Flash Chart'> <set value='40' label='Column 1'/> <set value='30' l" & _
            "abel='Column 2' /> <set value='15' label='Column 3'/> </chart>"
        Me.Chart1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Chart1.Location = New System.Drawing.Point(0, 0)
        Me.Chart1.Name = "Chart1"
        Me.Chart1.Size = New System.Drawing.Size(771, 209)
        Me.Chart1.TabIndex = 0
        '
        'frmSelneVikMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(771, 504)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "frmSelneVikMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Form1"
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ContextMenuStripSMART.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents Chart1 As FlashChart.Chart
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ilSmallImages As System.Windows.Forms.ImageList
    Friend WithEvents ilLargeImages As System.Windows.Forms.ImageList
    Friend WithEvents ListView1 As System.Windows.Forms.ListView
    Friend WithEvents colID As System.Windows.Forms.ColumnHeader
    Friend WithEvents colDescription As System.Windows.Forms.ColumnHeader
    Friend WithEvents colStatus As System.Windows.Forms.ColumnHeader
    Friend WithEvents colValue As System.Windows.Forms.ColumnHeader
    Friend WithEvents colWorst As System.Windows.Forms.ColumnHeader
    Friend WithEvents colThreshold As System.Windows.Forms.ColumnHeader
    Friend WithEvents colRaw1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents colRaw2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents colRaw3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents colRaw64 As System.Windows.Forms.ColumnHeader
    Friend WithEvents NotifyIcon1 As System.Windows.Forms.NotifyIcon
    Friend WithEvents timerAlarmSound As System.Windows.Forms.Timer
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents RestoreToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PreferencesToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents timerProcessAlarms As System.Windows.Forms.Timer
    Friend WithEvents UninstallServiceToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents timerInboundHistoryItems As System.Windows.Forms.Timer
    Friend WithEvents timerUpdateSMART As System.Windows.Forms.Timer
    Friend WithEvents timerStatusClear As System.Windows.Forms.Timer
    Friend WithEvents ContextMenuStripSMART As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents CustomAlarmDetailsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ItemDetailsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator

End Class
End Namespace
