<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormMain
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormMain))
        Me.StatusStrip = New System.Windows.Forms.StatusStrip
        Me.tsLabelStatus = New System.Windows.Forms.ToolStripStatusLabel
        Me.tsLabelACTRemote = New System.Windows.Forms.ToolStripStatusLabel
        Me.tsLabelSecurityZone = New System.Windows.Forms.ToolStripStatusLabel
        Me.tsLabelReadyState = New System.Windows.Forms.ToolStripStatusLabel
        Me.LabelStatus = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStrip = New System.Windows.Forms.ToolStrip
        Me.tsTextBoxAddress = New System.Windows.Forms.ToolStripTextBox
        Me.tsButtonStop = New System.Windows.Forms.ToolStripButton
        Me.tsButtonRefresh = New System.Windows.Forms.ToolStripButton
        Me.TabControlBrowser = New System.Windows.Forms.TabControl
        Me.ImageListTab = New System.Windows.Forms.ImageList(Me.components)
        Me.StatusStrip.SuspendLayout()
        Me.ToolStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'StatusStrip
        '
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsLabelStatus, Me.tsLabelACTRemote, Me.tsLabelSecurityZone, Me.tsLabelReadyState})
        Me.StatusStrip.Location = New System.Drawing.Point(0, 360)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Size = New System.Drawing.Size(524, 22)
        Me.StatusStrip.TabIndex = 2
        '
        'tsLabelStatus
        '
        Me.tsLabelStatus.AutoSize = False
        Me.tsLabelStatus.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.tsLabelStatus.Name = "tsLabelStatus"
        Me.tsLabelStatus.Size = New System.Drawing.Size(260, 17)
        Me.tsLabelStatus.Spring = True
        Me.tsLabelStatus.Text = "Status"
        Me.tsLabelStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tsLabelACTRemote
        '
        Me.tsLabelACTRemote.Name = "tsLabelACTRemote"
        Me.tsLabelACTRemote.Size = New System.Drawing.Size(108, 17)
        Me.tsLabelACTRemote.Text = "tsLabelACTRemote"
        '
        'tsLabelSecurityZone
        '
        Me.tsLabelSecurityZone.Name = "tsLabelSecurityZone"
        Me.tsLabelSecurityZone.Size = New System.Drawing.Size(76, 17)
        Me.tsLabelSecurityZone.Text = "SecurityZone"
        '
        'tsLabelReadyState
        '
        Me.tsLabelReadyState.Name = "tsLabelReadyState"
        Me.tsLabelReadyState.Size = New System.Drawing.Size(65, 17)
        Me.tsLabelReadyState.Text = "ReadyState"
        '
        'LabelStatus
        '
        Me.LabelStatus.Name = "LabelStatus"
        Me.LabelStatus.Size = New System.Drawing.Size(0, 17)
        '
        'ToolStrip
        '
        Me.ToolStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsTextBoxAddress, Me.tsButtonStop, Me.tsButtonRefresh})
        Me.ToolStrip.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip.Name = "ToolStrip"
        Me.ToolStrip.Size = New System.Drawing.Size(524, 25)
        Me.ToolStrip.TabIndex = 0
        Me.ToolStrip.Text = "ToolStrip"
        '
        'tsTextBoxAddress
        '
        Me.tsTextBoxAddress.AutoSize = False
        Me.tsTextBoxAddress.Name = "tsTextBoxAddress"
        Me.tsTextBoxAddress.Size = New System.Drawing.Size(120, 25)
        '
        'tsButtonStop
        '
        Me.tsButtonStop.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tsButtonStop.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsButtonStop.Image = Global.KI4Browser.My.Resources.Resources.imgBrowserTabStop
        Me.tsButtonStop.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsButtonStop.Name = "tsButtonStop"
        Me.tsButtonStop.Size = New System.Drawing.Size(23, 22)
        Me.tsButtonStop.Text = "Stop"
        '
        'tsButtonRefresh
        '
        Me.tsButtonRefresh.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.tsButtonRefresh.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsButtonRefresh.Image = Global.KI4Browser.My.Resources.Resources.imgBrowserTabRefresh
        Me.tsButtonRefresh.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsButtonRefresh.Name = "tsButtonRefresh"
        Me.tsButtonRefresh.Size = New System.Drawing.Size(23, 22)
        Me.tsButtonRefresh.Text = "Aktualisieren (F5)"
        '
        'TabControlBrowser
        '
        Me.TabControlBrowser.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlBrowser.ImageList = Me.ImageListTab
        Me.TabControlBrowser.Location = New System.Drawing.Point(0, 25)
        Me.TabControlBrowser.Name = "TabControlBrowser"
        Me.TabControlBrowser.SelectedIndex = 0
        Me.TabControlBrowser.Size = New System.Drawing.Size(524, 335)
        Me.TabControlBrowser.TabIndex = 1
        '
        'ImageListTab
        '
        Me.ImageListTab.ImageStream = CType(resources.GetObject("ImageListTab.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListTab.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageListTab.Images.SetKeyName(0, "hourglass.png")
        Me.ImageListTab.Images.SetKeyName(1, "table.png")
        Me.ImageListTab.Images.SetKeyName(2, "imgContact.png")
        Me.ImageListTab.Images.SetKeyName(3, "imgCompany.png")
        Me.ImageListTab.Images.SetKeyName(4, "imgGroup.png")
        Me.ImageListTab.Images.SetKeyName(5, "imgOpportunity.png")
        '
        'FormMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(524, 382)
        Me.Controls.Add(Me.TabControlBrowser)
        Me.Controls.Add(Me.ToolStrip)
        Me.Controls.Add(Me.StatusStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(540, 420)
        Me.Name = "FormMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "KI4Browser"
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.ToolStrip.ResumeLayout(False)
        Me.ToolStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents LabelStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStrip As System.Windows.Forms.ToolStrip
    Friend WithEvents TabControlBrowser As System.Windows.Forms.TabControl
    Friend WithEvents m_oTabImageList As System.Windows.Forms.ImageList
    Friend WithEvents tsTextBoxAddress As System.Windows.Forms.ToolStripTextBox
    Friend WithEvents tsButtonStop As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsButtonRefresh As System.Windows.Forms.ToolStripButton
    Friend WithEvents ImageListTab As System.Windows.Forms.ImageList
    Friend WithEvents tsLabelStatus As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsLabelSecurityZone As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsLabelReadyState As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tsLabelACTRemote As System.Windows.Forms.ToolStripStatusLabel

End Class
