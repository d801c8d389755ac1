<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTiff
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTiff))
        Me.mnsTiffMain = New System.Windows.Forms.MenuStrip
        Me.tsiFile = New System.Windows.Forms.ToolStripMenuItem
        Me.tsiOpen = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuExit = New System.Windows.Forms.ToolStripMenuItem
        Me.tsiAnimate = New System.Windows.Forms.ToolStripMenuItem
        Me.tsiSetDelay = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuResize = New System.Windows.Forms.ToolStripMenuItem
        Me.tsiPlay = New System.Windows.Forms.ToolStripMenuItem
        Me.tsiPause = New System.Windows.Forms.ToolStripMenuItem
        Me.tsiStop = New System.Windows.Forms.ToolStripMenuItem
        Me.dlgOpenTiff = New System.Windows.Forms.OpenFileDialog
        Me.pnlPlayer = New System.Windows.Forms.Panel
        Me.pctTiff = New System.Windows.Forms.PictureBox
        Me.mnsTiffMain.SuspendLayout()
        CType(Me.pctTiff, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'mnsTiffMain
        '
        Me.mnsTiffMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsiFile, Me.tsiAnimate})
        Me.mnsTiffMain.Location = New System.Drawing.Point(0, 0)
        Me.mnsTiffMain.Name = "mnsTiffMain"
        Me.mnsTiffMain.Size = New System.Drawing.Size(503, 24)
        Me.mnsTiffMain.TabIndex = 1
        Me.mnsTiffMain.Text = "mnsTiff"
        '
        'tsiFile
        '
        Me.tsiFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsiOpen, Me.mnuExit})
        Me.tsiFile.Name = "tsiFile"
        Me.tsiFile.Size = New System.Drawing.Size(35, 20)
        Me.tsiFile.Text = "File"
        '
        'tsiOpen
        '
        Me.tsiOpen.Name = "tsiOpen"
        Me.tsiOpen.Size = New System.Drawing.Size(111, 22)
        Me.tsiOpen.Text = "&Open"
        '
        'mnuExit
        '
        Me.mnuExit.Name = "mnuExit"
        Me.mnuExit.Size = New System.Drawing.Size(111, 22)
        Me.mnuExit.Text = "E&xit"
        '
        'tsiAnimate
        '
        Me.tsiAnimate.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsiSetDelay, Me.mnuResize, Me.tsiPlay, Me.tsiPause, Me.tsiStop})
        Me.tsiAnimate.Name = "tsiAnimate"
        Me.tsiAnimate.Size = New System.Drawing.Size(58, 20)
        Me.tsiAnimate.Text = "Animate"
        '
        'tsiSetDelay
        '
        Me.tsiSetDelay.Name = "tsiSetDelay"
        Me.tsiSetDelay.Size = New System.Drawing.Size(152, 22)
        Me.tsiSetDelay.Text = "Set delay"
        '
        'mnuResize
        '
        Me.mnuResize.Name = "mnuResize"
        Me.mnuResize.Size = New System.Drawing.Size(152, 22)
        Me.mnuResize.Text = "Size to image"
        '
        'tsiPlay
        '
        Me.tsiPlay.Name = "tsiPlay"
        Me.tsiPlay.Size = New System.Drawing.Size(152, 22)
        Me.tsiPlay.Text = "Play"
        '
        'tsiPause
        '
        Me.tsiPause.Name = "tsiPause"
        Me.tsiPause.Size = New System.Drawing.Size(152, 22)
        Me.tsiPause.Text = "Pause"
        '
        'tsiStop
        '
        Me.tsiStop.Name = "tsiStop"
        Me.tsiStop.Size = New System.Drawing.Size(152, 22)
        Me.tsiStop.Text = "Stop"
        '
        'dlgOpenTiff
        '
        Me.dlgOpenTiff.Filter = "Tif Files|*.tif|Tiff Files|*.tiff"
        '
        'pnlPlayer
        '
        Me.pnlPlayer.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pnlPlayer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlPlayer.Location = New System.Drawing.Point(0, 24)
        Me.pnlPlayer.Name = "pnlPlayer"
        Me.pnlPlayer.Size = New System.Drawing.Size(503, 352)
        Me.pnlPlayer.TabIndex = 0
        '
        'pctTiff
        '
        Me.pctTiff.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.pctTiff.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pctTiff.Location = New System.Drawing.Point(0, 24)
        Me.pctTiff.Name = "pctTiff"
        Me.pctTiff.Size = New System.Drawing.Size(503, 352)
        Me.pctTiff.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pctTiff.TabIndex = 3
        Me.pctTiff.TabStop = False
        '
        'frmTiff
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(503, 376)
        Me.Controls.Add(Me.pctTiff)
        Me.Controls.Add(Me.pnlPlayer)
        Me.Controls.Add(Me.mnsTiffMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.mnsTiffMain
        Me.Name = "frmTiff"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Tif Player"
        Me.mnsTiffMain.ResumeLayout(False)
        Me.mnsTiffMain.PerformLayout()
        CType(Me.pctTiff, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tsiFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsiOpen As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsiAnimate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsiSetDelay As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsiPlay As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsiPause As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents tsiStop As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnsTiffMain As System.Windows.Forms.MenuStrip
    Friend WithEvents dlgOpenTiff As System.Windows.Forms.OpenFileDialog
    Friend WithEvents pnlPlayer As System.Windows.Forms.Panel
    Friend WithEvents pctTiff As System.Windows.Forms.PictureBox
    Friend WithEvents mnuExit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuResize As System.Windows.Forms.ToolStripMenuItem

End Class
