Partial Class clsFileTransferProgress
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents pgbFileTransfer As System.Windows.Forms.ProgressBar
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents lblPct As System.Windows.Forms.Label
    Friend WithEvents pnlProgress As System.Windows.Forms.Panel
    Friend WithEvents tmrFade As System.Windows.Forms.Timer

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(clsFileTransferProgress))
        Me.pgbFileTransfer = New System.Windows.Forms.ProgressBar()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.lblPct = New System.Windows.Forms.Label()
        Me.pnlProgress = New System.Windows.Forms.Panel()
        Me.tmrFade = New System.Windows.Forms.Timer(Me.components)
        Me.pnlProgress.SuspendLayout()
        Me.SuspendLayout()
        '
        'pgbFileTransfer
        '
        Me.pgbFileTransfer.AccessibleDescription = resources.GetString("pgbFileTransfer.AccessibleDescription")
        Me.pgbFileTransfer.AccessibleName = resources.GetString("pgbFileTransfer.AccessibleName")
        Me.pgbFileTransfer.Anchor = CType(resources.GetObject("pgbFileTransfer.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.pgbFileTransfer.BackgroundImage = CType(resources.GetObject("pgbFileTransfer.BackgroundImage"), System.Drawing.Image)
        Me.pgbFileTransfer.Dock = CType(resources.GetObject("pgbFileTransfer.Dock"), System.Windows.Forms.DockStyle)
        Me.pgbFileTransfer.Enabled = CType(resources.GetObject("pgbFileTransfer.Enabled"), Boolean)
        Me.pgbFileTransfer.Font = CType(resources.GetObject("pgbFileTransfer.Font"), System.Drawing.Font)
        Me.pgbFileTransfer.ImeMode = CType(resources.GetObject("pgbFileTransfer.ImeMode"), System.Windows.Forms.ImeMode)
        Me.pgbFileTransfer.Location = CType(resources.GetObject("pgbFileTransfer.Location"), System.Drawing.Point)
        Me.pgbFileTransfer.Name = "pgbFileTransfer"
        Me.pgbFileTransfer.RightToLeft = CType(resources.GetObject("pgbFileTransfer.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.pgbFileTransfer.Size = CType(resources.GetObject("pgbFileTransfer.Size"), System.Drawing.Size)
        Me.pgbFileTransfer.TabIndex = CType(resources.GetObject("pgbFileTransfer.TabIndex"), Integer)
        Me.pgbFileTransfer.Text = resources.GetString("pgbFileTransfer.Text")
        Me.pgbFileTransfer.Visible = CType(resources.GetObject("pgbFileTransfer.Visible"), Boolean)
        '
        'lblStatus
        '
        Me.lblStatus.AccessibleDescription = resources.GetString("lblStatus.AccessibleDescription")
        Me.lblStatus.AccessibleName = resources.GetString("lblStatus.AccessibleName")
        Me.lblStatus.Anchor = CType(resources.GetObject("lblStatus.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.lblStatus.AutoSize = CType(resources.GetObject("lblStatus.AutoSize"), Boolean)
        Me.lblStatus.BackColor = System.Drawing.Color.Transparent
        Me.lblStatus.Dock = CType(resources.GetObject("lblStatus.Dock"), System.Windows.Forms.DockStyle)
        Me.lblStatus.Enabled = CType(resources.GetObject("lblStatus.Enabled"), Boolean)
        Me.lblStatus.Font = CType(resources.GetObject("lblStatus.Font"), System.Drawing.Font)
        Me.lblStatus.Image = CType(resources.GetObject("lblStatus.Image"), System.Drawing.Image)
        Me.lblStatus.ImageAlign = CType(resources.GetObject("lblStatus.ImageAlign"), System.Drawing.ContentAlignment)
        Me.lblStatus.ImageIndex = CType(resources.GetObject("lblStatus.ImageIndex"), Integer)
        Me.lblStatus.ImeMode = CType(resources.GetObject("lblStatus.ImeMode"), System.Windows.Forms.ImeMode)
        Me.lblStatus.Location = CType(resources.GetObject("lblStatus.Location"), System.Drawing.Point)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.RightToLeft = CType(resources.GetObject("lblStatus.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.lblStatus.Size = CType(resources.GetObject("lblStatus.Size"), System.Drawing.Size)
        Me.lblStatus.TabIndex = CType(resources.GetObject("lblStatus.TabIndex"), Integer)
        Me.lblStatus.Text = resources.GetString("lblStatus.Text")
        Me.lblStatus.TextAlign = CType(resources.GetObject("lblStatus.TextAlign"), System.Drawing.ContentAlignment)
        Me.lblStatus.Visible = CType(resources.GetObject("lblStatus.Visible"), Boolean)
        '
        'lblPct
        '
        Me.lblPct.AccessibleDescription = resources.GetString("lblPct.AccessibleDescription")
        Me.lblPct.AccessibleName = resources.GetString("lblPct.AccessibleName")
        Me.lblPct.Anchor = CType(resources.GetObject("lblPct.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.lblPct.AutoSize = CType(resources.GetObject("lblPct.AutoSize"), Boolean)
        Me.lblPct.BackColor = System.Drawing.Color.Transparent
        Me.lblPct.Dock = CType(resources.GetObject("lblPct.Dock"), System.Windows.Forms.DockStyle)
        Me.lblPct.Enabled = CType(resources.GetObject("lblPct.Enabled"), Boolean)
        Me.lblPct.Font = CType(resources.GetObject("lblPct.Font"), System.Drawing.Font)
        Me.lblPct.Image = CType(resources.GetObject("lblPct.Image"), System.Drawing.Image)
        Me.lblPct.ImageAlign = CType(resources.GetObject("lblPct.ImageAlign"), System.Drawing.ContentAlignment)
        Me.lblPct.ImageIndex = CType(resources.GetObject("lblPct.ImageIndex"), Integer)
        Me.lblPct.ImeMode = CType(resources.GetObject("lblPct.ImeMode"), System.Windows.Forms.ImeMode)
        Me.lblPct.Location = CType(resources.GetObject("lblPct.Location"), System.Drawing.Point)
        Me.lblPct.Name = "lblPct"
        Me.lblPct.RightToLeft = CType(resources.GetObject("lblPct.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.lblPct.Size = CType(resources.GetObject("lblPct.Size"), System.Drawing.Size)
        Me.lblPct.TabIndex = CType(resources.GetObject("lblPct.TabIndex"), Integer)
        Me.lblPct.Text = resources.GetString("lblPct.Text")
        Me.lblPct.TextAlign = CType(resources.GetObject("lblPct.TextAlign"), System.Drawing.ContentAlignment)
        Me.lblPct.Visible = CType(resources.GetObject("lblPct.Visible"), Boolean)
        '
        'pnlProgress
        '
        Me.pnlProgress.AccessibleDescription = resources.GetString("pnlProgress.AccessibleDescription")
        Me.pnlProgress.AccessibleName = resources.GetString("pnlProgress.AccessibleName")
        Me.pnlProgress.Anchor = CType(resources.GetObject("pnlProgress.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.pnlProgress.AutoScroll = CType(resources.GetObject("pnlProgress.AutoScroll"), Boolean)
        Me.pnlProgress.AutoScrollMargin = CType(resources.GetObject("pnlProgress.AutoScrollMargin"), System.Drawing.Size)
        Me.pnlProgress.AutoScrollMinSize = CType(resources.GetObject("pnlProgress.AutoScrollMinSize"), System.Drawing.Size)
        Me.pnlProgress.BackgroundImage = CType(resources.GetObject("pnlProgress.BackgroundImage"), System.Drawing.Image)
        Me.pnlProgress.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlProgress.Controls.Add(Me.pgbFileTransfer)
        Me.pnlProgress.Controls.Add(Me.lblPct)
        Me.pnlProgress.Controls.Add(Me.lblStatus)
        Me.pnlProgress.Dock = CType(resources.GetObject("pnlProgress.Dock"), System.Windows.Forms.DockStyle)
        Me.pnlProgress.Enabled = CType(resources.GetObject("pnlProgress.Enabled"), Boolean)
        Me.pnlProgress.Font = CType(resources.GetObject("pnlProgress.Font"), System.Drawing.Font)
        Me.pnlProgress.ImeMode = CType(resources.GetObject("pnlProgress.ImeMode"), System.Windows.Forms.ImeMode)
        Me.pnlProgress.Location = CType(resources.GetObject("pnlProgress.Location"), System.Drawing.Point)
        Me.pnlProgress.Name = "pnlProgress"
        Me.pnlProgress.RightToLeft = CType(resources.GetObject("pnlProgress.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.pnlProgress.Size = CType(resources.GetObject("pnlProgress.Size"), System.Drawing.Size)
        Me.pnlProgress.TabIndex = CType(resources.GetObject("pnlProgress.TabIndex"), Integer)
        Me.pnlProgress.Text = resources.GetString("pnlProgress.Text")
        Me.pnlProgress.Visible = CType(resources.GetObject("pnlProgress.Visible"), Boolean)
        '
        'tmrFade
        '
        Me.tmrFade.Interval = 20
        '
        'clsFileTransferProgress
        '
        Me.AccessibleDescription = resources.GetString("$this.AccessibleDescription")
        Me.AccessibleName = resources.GetString("$this.AccessibleName")
        Me.AutoScaleBaseSize = CType(resources.GetObject("$this.AutoScaleBaseSize"), System.Drawing.Size)
        Me.AutoScroll = CType(resources.GetObject("$this.AutoScroll"), Boolean)
        Me.AutoScrollMargin = CType(resources.GetObject("$this.AutoScrollMargin"), System.Drawing.Size)
        Me.AutoScrollMinSize = CType(resources.GetObject("$this.AutoScrollMinSize"), System.Drawing.Size)
        Me.BackColor = System.Drawing.Color.White
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.ClientSize = CType(resources.GetObject("$this.ClientSize"), System.Drawing.Size)
        Me.ControlBox = False
        Me.Controls.Add(Me.pnlProgress)
        Me.Enabled = CType(resources.GetObject("$this.Enabled"), Boolean)
        Me.Font = CType(resources.GetObject("$this.Font"), System.Drawing.Font)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.ImeMode = CType(resources.GetObject("$this.ImeMode"), System.Windows.Forms.ImeMode)
        Me.Location = CType(resources.GetObject("$this.Location"), System.Drawing.Point)
        Me.MaximumSize = CType(resources.GetObject("$this.MaximumSize"), System.Drawing.Size)
        Me.MinimumSize = CType(resources.GetObject("$this.MinimumSize"), System.Drawing.Size)
        Me.Name = "clsFileTransferProgress"
        Me.Opacity = 0.8!
        Me.RightToLeft = CType(resources.GetObject("$this.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.ShowInTaskbar = False
        Me.StartPosition = CType(resources.GetObject("$this.StartPosition"), System.Windows.Forms.FormStartPosition)
        Me.Text = resources.GetString("$this.Text")
        Me.TopMost = True
        Me.TransparencyKey = System.Drawing.Color.White
        Me.pnlProgress.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
