Partial Class frmMultiSelect
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents lblHeading As System.Windows.Forms.Label
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents chklstItems As System.Windows.Forms.CheckedListBox
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ToolTipListBox As System.Windows.Forms.ToolTip

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmMultiSelect))
        Me.lblHeading = New System.Windows.Forms.Label()
        Me.cmdCancel = New System.Windows.Forms.Button()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.chklstItems = New System.Windows.Forms.CheckedListBox()
        Me.ToolTipListBox = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'lblHeading
        '
        Me.lblHeading.AccessibleDescription = resources.GetString("lblHeading.AccessibleDescription")
        Me.lblHeading.AccessibleName = resources.GetString("lblHeading.AccessibleName")
        Me.lblHeading.Anchor = CType(resources.GetObject("lblHeading.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.lblHeading.AutoSize = CType(resources.GetObject("lblHeading.AutoSize"), Boolean)
        Me.lblHeading.BackColor = System.Drawing.Color.Transparent
        Me.lblHeading.Dock = CType(resources.GetObject("lblHeading.Dock"), System.Windows.Forms.DockStyle)
        Me.lblHeading.Enabled = CType(resources.GetObject("lblHeading.Enabled"), Boolean)
        Me.lblHeading.Font = CType(resources.GetObject("lblHeading.Font"), System.Drawing.Font)
        Me.lblHeading.Image = CType(resources.GetObject("lblHeading.Image"), System.Drawing.Image)
        Me.lblHeading.ImageAlign = CType(resources.GetObject("lblHeading.ImageAlign"), System.Drawing.ContentAlignment)
        Me.lblHeading.ImageIndex = CType(resources.GetObject("lblHeading.ImageIndex"), Integer)
        Me.lblHeading.ImeMode = CType(resources.GetObject("lblHeading.ImeMode"), System.Windows.Forms.ImeMode)
        Me.lblHeading.Location = CType(resources.GetObject("lblHeading.Location"), System.Drawing.Point)
        Me.lblHeading.Name = "lblHeading"
        Me.lblHeading.RightToLeft = CType(resources.GetObject("lblHeading.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.lblHeading.Size = CType(resources.GetObject("lblHeading.Size"), System.Drawing.Size)
        Me.lblHeading.TabIndex = CType(resources.GetObject("lblHeading.TabIndex"), Integer)
        Me.lblHeading.Text = resources.GetString("lblHeading.Text")
        Me.lblHeading.TextAlign = CType(resources.GetObject("lblHeading.TextAlign"), System.Drawing.ContentAlignment)
        Me.lblHeading.Visible = CType(resources.GetObject("lblHeading.Visible"), Boolean)
        '
        'cmdCancel
        '
        Me.cmdCancel.AccessibleDescription = resources.GetString("cmdCancel.AccessibleDescription")
        Me.cmdCancel.AccessibleName = resources.GetString("cmdCancel.AccessibleName")
        Me.cmdCancel.Anchor = CType(resources.GetObject("cmdCancel.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.BackgroundImage = CType(resources.GetObject("cmdCancel.BackgroundImage"), System.Drawing.Image)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Dock = CType(resources.GetObject("cmdCancel.Dock"), System.Windows.Forms.DockStyle)
        Me.cmdCancel.Enabled = CType(resources.GetObject("cmdCancel.Enabled"), Boolean)
        Me.cmdCancel.FlatStyle = CType(resources.GetObject("cmdCancel.FlatStyle"), System.Windows.Forms.FlatStyle)
        Me.cmdCancel.Font = CType(resources.GetObject("cmdCancel.Font"), System.Drawing.Font)
        Me.cmdCancel.Image = CType(resources.GetObject("cmdCancel.Image"), System.Drawing.Image)
        Me.cmdCancel.ImageAlign = CType(resources.GetObject("cmdCancel.ImageAlign"), System.Drawing.ContentAlignment)
        Me.cmdCancel.ImageIndex = CType(resources.GetObject("cmdCancel.ImageIndex"), Integer)
        Me.cmdCancel.ImeMode = CType(resources.GetObject("cmdCancel.ImeMode"), System.Windows.Forms.ImeMode)
        Me.cmdCancel.Location = CType(resources.GetObject("cmdCancel.Location"), System.Drawing.Point)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.RightToLeft = CType(resources.GetObject("cmdCancel.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.cmdCancel.Size = CType(resources.GetObject("cmdCancel.Size"), System.Drawing.Size)
        Me.cmdCancel.TabIndex = CType(resources.GetObject("cmdCancel.TabIndex"), Integer)
        Me.cmdCancel.Text = resources.GetString("cmdCancel.Text")
        Me.cmdCancel.TextAlign = CType(resources.GetObject("cmdCancel.TextAlign"), System.Drawing.ContentAlignment)
        Me.cmdCancel.Visible = CType(resources.GetObject("cmdCancel.Visible"), Boolean)
        '
        'cmdOk
        '
        Me.cmdOk.AccessibleDescription = resources.GetString("cmdOk.AccessibleDescription")
        Me.cmdOk.AccessibleName = resources.GetString("cmdOk.AccessibleName")
        Me.cmdOk.Anchor = CType(resources.GetObject("cmdOk.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.cmdOk.BackgroundImage = CType(resources.GetObject("cmdOk.BackgroundImage"), System.Drawing.Image)
        Me.cmdOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOk.Dock = CType(resources.GetObject("cmdOk.Dock"), System.Windows.Forms.DockStyle)
        Me.cmdOk.Enabled = CType(resources.GetObject("cmdOk.Enabled"), Boolean)
        Me.cmdOk.FlatStyle = CType(resources.GetObject("cmdOk.FlatStyle"), System.Windows.Forms.FlatStyle)
        Me.cmdOk.Font = CType(resources.GetObject("cmdOk.Font"), System.Drawing.Font)
        Me.cmdOk.Image = CType(resources.GetObject("cmdOk.Image"), System.Drawing.Image)
        Me.cmdOk.ImageAlign = CType(resources.GetObject("cmdOk.ImageAlign"), System.Drawing.ContentAlignment)
        Me.cmdOk.ImageIndex = CType(resources.GetObject("cmdOk.ImageIndex"), Integer)
        Me.cmdOk.ImeMode = CType(resources.GetObject("cmdOk.ImeMode"), System.Windows.Forms.ImeMode)
        Me.cmdOk.Location = CType(resources.GetObject("cmdOk.Location"), System.Drawing.Point)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.RightToLeft = CType(resources.GetObject("cmdOk.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.cmdOk.Size = CType(resources.GetObject("cmdOk.Size"), System.Drawing.Size)
        Me.cmdOk.TabIndex = CType(resources.GetObject("cmdOk.TabIndex"), Integer)
        Me.cmdOk.Text = resources.GetString("cmdOk.Text")
        Me.cmdOk.TextAlign = CType(resources.GetObject("cmdOk.TextAlign"), System.Drawing.ContentAlignment)
        Me.cmdOk.Visible = CType(resources.GetObject("cmdOk.Visible"), Boolean)
        '
        'chklstItems
        '
        Me.chklstItems.AccessibleDescription = resources.GetString("chklstItems.AccessibleDescription")
        Me.chklstItems.AccessibleName = resources.GetString("chklstItems.AccessibleName")
        Me.chklstItems.Anchor = CType(resources.GetObject("chklstItems.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.chklstItems.BackgroundImage = CType(resources.GetObject("chklstItems.BackgroundImage"), System.Drawing.Image)
        Me.chklstItems.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.chklstItems.CheckOnClick = True
        Me.chklstItems.ColumnWidth = CType(resources.GetObject("chklstItems.ColumnWidth"), Integer)
        Me.chklstItems.Dock = CType(resources.GetObject("chklstItems.Dock"), System.Windows.Forms.DockStyle)
        Me.chklstItems.Enabled = CType(resources.GetObject("chklstItems.Enabled"), Boolean)
        Me.chklstItems.Font = CType(resources.GetObject("chklstItems.Font"), System.Drawing.Font)
        Me.chklstItems.HorizontalExtent = CType(resources.GetObject("chklstItems.HorizontalExtent"), Integer)
        Me.chklstItems.HorizontalScrollbar = CType(resources.GetObject("chklstItems.HorizontalScrollbar"), Boolean)
        Me.chklstItems.ImeMode = CType(resources.GetObject("chklstItems.ImeMode"), System.Windows.Forms.ImeMode)
        Me.chklstItems.IntegralHeight = CType(resources.GetObject("chklstItems.IntegralHeight"), Boolean)
        Me.chklstItems.Location = CType(resources.GetObject("chklstItems.Location"), System.Drawing.Point)
        Me.chklstItems.Name = "chklstItems"
        Me.chklstItems.RightToLeft = CType(resources.GetObject("chklstItems.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.chklstItems.ScrollAlwaysVisible = CType(resources.GetObject("chklstItems.ScrollAlwaysVisible"), Boolean)
        Me.chklstItems.Size = CType(resources.GetObject("chklstItems.Size"), System.Drawing.Size)
        Me.chklstItems.TabIndex = CType(resources.GetObject("chklstItems.TabIndex"), Integer)
        Me.chklstItems.Visible = CType(resources.GetObject("chklstItems.Visible"), Boolean)
        '
        'ToolTipListBox
        '
        '
        'frmMultiSelect
        '
        Me.AcceptButton = Me.cmdOk
        Me.AccessibleDescription = resources.GetString("$this.AccessibleDescription")
        Me.AccessibleName = resources.GetString("$this.AccessibleName")
        Me.AutoScaleBaseSize = CType(resources.GetObject("$this.AutoScaleBaseSize"), System.Drawing.Size)
        Me.AutoScroll = CType(resources.GetObject("$this.AutoScroll"), Boolean)
        Me.AutoScrollMargin = CType(resources.GetObject("$this.AutoScrollMargin"), System.Drawing.Size)
        Me.AutoScrollMinSize = CType(resources.GetObject("$this.AutoScrollMinSize"), System.Drawing.Size)
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = CType(resources.GetObject("$this.ClientSize"), System.Drawing.Size)
        Me.Controls.Add(Me.chklstItems)
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.lblHeading)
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
        Me.Name = "frmMultiSelect"
        Me.RightToLeft = CType(resources.GetObject("$this.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.ShowInTaskbar = False
        Me.StartPosition = CType(resources.GetObject("$this.StartPosition"), System.Windows.Forms.FormStartPosition)
        Me.Text = resources.GetString("$this.Text")
        Me.ResumeLayout(False)

    End Sub

End Class
