Partial Class LinkMessageBox
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents btn_ok As System.Windows.Forms.Button
    Friend WithEvents linklbl_msg As System.Windows.Forms.LinkLabel
    Friend WithEvents msgPanel As System.Windows.Forms.Panel
    Friend WithEvents IconPB As System.Windows.Forms.PictureBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(LinkMessageBox))
        Me.btn_ok = New System.Windows.Forms.Button
        Me.msgPanel = New System.Windows.Forms.Panel
        Me.linklbl_msg = New System.Windows.Forms.LinkLabel
        Me.IconPB = New System.Windows.Forms.PictureBox
        Me.msgPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'btn_ok
        '
        Me.btn_ok.AccessibleDescription = resources.GetString("btn_ok.AccessibleDescription")
        Me.btn_ok.AccessibleName = resources.GetString("btn_ok.AccessibleName")
        Me.btn_ok.Anchor = CType(resources.GetObject("btn_ok.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.btn_ok.BackgroundImage = CType(resources.GetObject("btn_ok.BackgroundImage"), System.Drawing.Image)
        Me.btn_ok.Dock = CType(resources.GetObject("btn_ok.Dock"), System.Windows.Forms.DockStyle)
        Me.btn_ok.Enabled = CType(resources.GetObject("btn_ok.Enabled"), Boolean)
        Me.btn_ok.FlatStyle = CType(resources.GetObject("btn_ok.FlatStyle"), System.Windows.Forms.FlatStyle)
        Me.btn_ok.Font = CType(resources.GetObject("btn_ok.Font"), System.Drawing.Font)
        Me.btn_ok.Image = CType(resources.GetObject("btn_ok.Image"), System.Drawing.Image)
        Me.btn_ok.ImageAlign = CType(resources.GetObject("btn_ok.ImageAlign"), System.Drawing.ContentAlignment)
        Me.btn_ok.ImageIndex = CType(resources.GetObject("btn_ok.ImageIndex"), Integer)
        Me.btn_ok.ImeMode = CType(resources.GetObject("btn_ok.ImeMode"), System.Windows.Forms.ImeMode)
        Me.btn_ok.Location = CType(resources.GetObject("btn_ok.Location"), System.Drawing.Point)
        Me.btn_ok.Name = "btn_ok"
        Me.btn_ok.RightToLeft = CType(resources.GetObject("btn_ok.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.btn_ok.Size = CType(resources.GetObject("btn_ok.Size"), System.Drawing.Size)
        Me.btn_ok.TabIndex = CType(resources.GetObject("btn_ok.TabIndex"), Integer)
        Me.btn_ok.Text = resources.GetString("btn_ok.Text")
        Me.btn_ok.TextAlign = CType(resources.GetObject("btn_ok.TextAlign"), System.Drawing.ContentAlignment)
        Me.btn_ok.Visible = CType(resources.GetObject("btn_ok.Visible"), Boolean)
        '
        'msgPanel
        '
        Me.msgPanel.AccessibleDescription = resources.GetString("msgPanel.AccessibleDescription")
        Me.msgPanel.AccessibleName = resources.GetString("msgPanel.AccessibleName")
        Me.msgPanel.Anchor = CType(resources.GetObject("msgPanel.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.msgPanel.AutoScroll = CType(resources.GetObject("msgPanel.AutoScroll"), Boolean)
        Me.msgPanel.AutoScrollMargin = CType(resources.GetObject("msgPanel.AutoScrollMargin"), System.Drawing.Size)
        Me.msgPanel.AutoScrollMinSize = CType(resources.GetObject("msgPanel.AutoScrollMinSize"), System.Drawing.Size)
        Me.msgPanel.BackgroundImage = CType(resources.GetObject("msgPanel.BackgroundImage"), System.Drawing.Image)
        Me.msgPanel.Controls.Add(Me.linklbl_msg)
        Me.msgPanel.Controls.Add(Me.IconPB)
        Me.msgPanel.Dock = CType(resources.GetObject("msgPanel.Dock"), System.Windows.Forms.DockStyle)
        Me.msgPanel.Enabled = CType(resources.GetObject("msgPanel.Enabled"), Boolean)
        Me.msgPanel.Font = CType(resources.GetObject("msgPanel.Font"), System.Drawing.Font)
        Me.msgPanel.ImeMode = CType(resources.GetObject("msgPanel.ImeMode"), System.Windows.Forms.ImeMode)
        Me.msgPanel.Location = CType(resources.GetObject("msgPanel.Location"), System.Drawing.Point)
        Me.msgPanel.Name = "msgPanel"
        Me.msgPanel.RightToLeft = CType(resources.GetObject("msgPanel.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.msgPanel.Size = CType(resources.GetObject("msgPanel.Size"), System.Drawing.Size)
        Me.msgPanel.TabIndex = CType(resources.GetObject("msgPanel.TabIndex"), Integer)
        Me.msgPanel.Text = resources.GetString("msgPanel.Text")
        Me.msgPanel.Visible = CType(resources.GetObject("msgPanel.Visible"), Boolean)
        '
        'linklbl_msg
        '
        Me.linklbl_msg.AccessibleDescription = resources.GetString("linklbl_msg.AccessibleDescription")
        Me.linklbl_msg.AccessibleName = resources.GetString("linklbl_msg.AccessibleName")
        Me.linklbl_msg.Anchor = CType(resources.GetObject("linklbl_msg.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.linklbl_msg.AutoSize = CType(resources.GetObject("linklbl_msg.AutoSize"), Boolean)
        Me.linklbl_msg.Dock = CType(resources.GetObject("linklbl_msg.Dock"), System.Windows.Forms.DockStyle)
        Me.linklbl_msg.Enabled = CType(resources.GetObject("linklbl_msg.Enabled"), Boolean)
        Me.linklbl_msg.Font = CType(resources.GetObject("linklbl_msg.Font"), System.Drawing.Font)
        Me.linklbl_msg.Image = CType(resources.GetObject("linklbl_msg.Image"), System.Drawing.Image)
        Me.linklbl_msg.ImageAlign = CType(resources.GetObject("linklbl_msg.ImageAlign"), System.Drawing.ContentAlignment)
        Me.linklbl_msg.ImageIndex = CType(resources.GetObject("linklbl_msg.ImageIndex"), Integer)
        Me.linklbl_msg.ImeMode = CType(resources.GetObject("linklbl_msg.ImeMode"), System.Windows.Forms.ImeMode)
        Me.linklbl_msg.LinkArea = CType(resources.GetObject("linklbl_msg.LinkArea"), System.Windows.Forms.LinkArea)
        Me.linklbl_msg.Location = CType(resources.GetObject("linklbl_msg.Location"), System.Drawing.Point)
        Me.linklbl_msg.Name = "linklbl_msg"
        Me.linklbl_msg.RightToLeft = CType(resources.GetObject("linklbl_msg.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.linklbl_msg.Size = CType(resources.GetObject("linklbl_msg.Size"), System.Drawing.Size)
        Me.linklbl_msg.TabIndex = CType(resources.GetObject("linklbl_msg.TabIndex"), Integer)
        Me.linklbl_msg.TabStop = True
        Me.linklbl_msg.Text = resources.GetString("linklbl_msg.Text")
        Me.linklbl_msg.TextAlign = CType(resources.GetObject("linklbl_msg.TextAlign"), System.Drawing.ContentAlignment)
        Me.linklbl_msg.Visible = CType(resources.GetObject("linklbl_msg.Visible"), Boolean)
        '
        'IconPB
        '
        Me.IconPB.AccessibleDescription = resources.GetString("IconPB.AccessibleDescription")
        Me.IconPB.AccessibleName = resources.GetString("IconPB.AccessibleName")
        Me.IconPB.Anchor = CType(resources.GetObject("IconPB.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.IconPB.BackgroundImage = CType(resources.GetObject("IconPB.BackgroundImage"), System.Drawing.Image)
        Me.IconPB.Dock = CType(resources.GetObject("IconPB.Dock"), System.Windows.Forms.DockStyle)
        Me.IconPB.Enabled = CType(resources.GetObject("IconPB.Enabled"), Boolean)
        Me.IconPB.Font = CType(resources.GetObject("IconPB.Font"), System.Drawing.Font)
        Me.IconPB.Image = CType(resources.GetObject("IconPB.Image"), System.Drawing.Image)
        Me.IconPB.ImeMode = CType(resources.GetObject("IconPB.ImeMode"), System.Windows.Forms.ImeMode)
        Me.IconPB.Location = CType(resources.GetObject("IconPB.Location"), System.Drawing.Point)
        Me.IconPB.Name = "IconPB"
        Me.IconPB.RightToLeft = CType(resources.GetObject("IconPB.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.IconPB.Size = CType(resources.GetObject("IconPB.Size"), System.Drawing.Size)
        Me.IconPB.SizeMode = CType(resources.GetObject("IconPB.SizeMode"), System.Windows.Forms.PictureBoxSizeMode)
        Me.IconPB.TabIndex = CType(resources.GetObject("IconPB.TabIndex"), Integer)
        Me.IconPB.TabStop = False
        Me.IconPB.Text = resources.GetString("IconPB.Text")
        Me.IconPB.Visible = CType(resources.GetObject("IconPB.Visible"), Boolean)
        '
        'LinkMessageBox
        '
        Me.AccessibleDescription = resources.GetString("$this.AccessibleDescription")
        Me.AccessibleName = resources.GetString("$this.AccessibleName")
        Me.AutoScaleBaseSize = CType(resources.GetObject("$this.AutoScaleBaseSize"), System.Drawing.Size)
        Me.AutoScroll = CType(resources.GetObject("$this.AutoScroll"), Boolean)
        Me.AutoScrollMargin = CType(resources.GetObject("$this.AutoScrollMargin"), System.Drawing.Size)
        Me.AutoScrollMinSize = CType(resources.GetObject("$this.AutoScrollMinSize"), System.Drawing.Size)
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.ClientSize = CType(resources.GetObject("$this.ClientSize"), System.Drawing.Size)
        Me.Controls.Add(Me.msgPanel)
        Me.Controls.Add(Me.btn_ok)
        Me.Enabled = CType(resources.GetObject("$this.Enabled"), Boolean)
        Me.Font = CType(resources.GetObject("$this.Font"), System.Drawing.Font)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.ImeMode = CType(resources.GetObject("$this.ImeMode"), System.Windows.Forms.ImeMode)
        Me.Location = CType(resources.GetObject("$this.Location"), System.Drawing.Point)
        Me.MaximizeBox = False
        Me.MaximumSize = CType(resources.GetObject("$this.MaximumSize"), System.Drawing.Size)
        Me.MinimizeBox = False
        Me.MinimumSize = CType(resources.GetObject("$this.MinimumSize"), System.Drawing.Size)
        Me.Name = "LinkMessageBox"
        Me.RightToLeft = CType(resources.GetObject("$this.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.ShowInTaskbar = False
        Me.StartPosition = CType(resources.GetObject("$this.StartPosition"), System.Windows.Forms.FormStartPosition)
        Me.Text = resources.GetString("$this.Text")
        Me.msgPanel.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
