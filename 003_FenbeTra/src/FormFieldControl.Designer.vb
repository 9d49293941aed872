Partial Class FormFieldControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents txtField As System.Windows.Forms.TextBox
    Friend WithEvents lblField As System.Windows.Forms.Label
    Friend WithEvents chkField As System.Windows.Forms.CheckBox
    Friend WithEvents dtpDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtpTime As System.Windows.Forms.DateTimePicker

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents tltRightClick As System.Windows.Forms.ToolTip
    Friend WithEvents btnSelRelItem As System.Windows.Forms.Button
    Friend WithEvents PicToolTip As System.Windows.Forms.PictureBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormFieldControl))
        Me.txtField = New System.Windows.Forms.TextBox()
        Me.lblField = New System.Windows.Forms.Label()
        Me.chkField = New System.Windows.Forms.CheckBox()
        Me.dtpDate = New System.Windows.Forms.DateTimePicker()
        Me.dtpTime = New System.Windows.Forms.DateTimePicker()
        Me.tltRightClick = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnSelRelItem = New System.Windows.Forms.Button()
        Me.PicToolTip = New System.Windows.Forms.PictureBox()
        Me.SuspendLayout()
        '
        'txtField
        '
        Me.txtField.AcceptsReturn = True
        Me.txtField.AccessibleDescription = resources.GetString("txtField.AccessibleDescription")
        Me.txtField.AccessibleName = resources.GetString("txtField.AccessibleName")
        Me.txtField.Anchor = CType(resources.GetObject("txtField.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.txtField.AutoSize = CType(resources.GetObject("txtField.AutoSize"), Boolean)
        Me.txtField.BackgroundImage = CType(resources.GetObject("txtField.BackgroundImage"), System.Drawing.Image)
        Me.txtField.Dock = CType(resources.GetObject("txtField.Dock"), System.Windows.Forms.DockStyle)
        Me.txtField.Enabled = CType(resources.GetObject("txtField.Enabled"), Boolean)
        Me.txtField.Font = CType(resources.GetObject("txtField.Font"), System.Drawing.Font)
        Me.txtField.ImeMode = CType(resources.GetObject("txtField.ImeMode"), System.Windows.Forms.ImeMode)
        Me.txtField.Location = CType(resources.GetObject("txtField.Location"), System.Drawing.Point)
        Me.txtField.MaxLength = CType(resources.GetObject("txtField.MaxLength"), Integer)
        Me.txtField.Multiline = CType(resources.GetObject("txtField.Multiline"), Boolean)
        Me.txtField.Name = "txtField"
        Me.txtField.PasswordChar = CType(resources.GetObject("txtField.PasswordChar"), Char)
        Me.txtField.RightToLeft = CType(resources.GetObject("txtField.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.txtField.ScrollBars = CType(resources.GetObject("txtField.ScrollBars"), System.Windows.Forms.ScrollBars)
        Me.txtField.Size = CType(resources.GetObject("txtField.Size"), System.Drawing.Size)
        Me.txtField.TabIndex = CType(resources.GetObject("txtField.TabIndex"), Integer)
        Me.txtField.Text = resources.GetString("txtField.Text")
        Me.txtField.TextAlign = CType(resources.GetObject("txtField.TextAlign"), System.Windows.Forms.HorizontalAlignment)
        Me.tltRightClick.SetToolTip(Me.txtField, resources.GetString("txtField.ToolTip"))
        Me.txtField.Visible = CType(resources.GetObject("txtField.Visible"), Boolean)
        Me.txtField.WordWrap = CType(resources.GetObject("txtField.WordWrap"), Boolean)
        '
        'lblField
        '
        Me.lblField.AccessibleDescription = resources.GetString("lblField.AccessibleDescription")
        Me.lblField.AccessibleName = resources.GetString("lblField.AccessibleName")
        Me.lblField.Anchor = CType(resources.GetObject("lblField.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.lblField.AutoSize = CType(resources.GetObject("lblField.AutoSize"), Boolean)
        Me.lblField.BackColor = System.Drawing.Color.Transparent
        Me.lblField.Dock = CType(resources.GetObject("lblField.Dock"), System.Windows.Forms.DockStyle)
        Me.lblField.Enabled = CType(resources.GetObject("lblField.Enabled"), Boolean)
        Me.lblField.Font = CType(resources.GetObject("lblField.Font"), System.Drawing.Font)
        Me.lblField.Image = CType(resources.GetObject("lblField.Image"), System.Drawing.Image)
        Me.lblField.ImageAlign = CType(resources.GetObject("lblField.ImageAlign"), System.Drawing.ContentAlignment)
        Me.lblField.ImageIndex = CType(resources.GetObject("lblField.ImageIndex"), Integer)
        Me.lblField.ImeMode = CType(resources.GetObject("lblField.ImeMode"), System.Windows.Forms.ImeMode)
        Me.lblField.Location = CType(resources.GetObject("lblField.Location"), System.Drawing.Point)
        Me.lblField.Name = "lblField"
        Me.lblField.RightToLeft = CType(resources.GetObject("lblField.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.lblField.Size = CType(resources.GetObject("lblField.Size"), System.Drawing.Size)
        Me.lblField.TabIndex = CType(resources.GetObject("lblField.TabIndex"), Integer)
        Me.lblField.Text = resources.GetString("lblField.Text")
        Me.lblField.TextAlign = CType(resources.GetObject("lblField.TextAlign"), System.Drawing.ContentAlignment)
        Me.tltRightClick.SetToolTip(Me.lblField, resources.GetString("lblField.ToolTip"))
        Me.lblField.Visible = CType(resources.GetObject("lblField.Visible"), Boolean)
        '
        'chkField
        '
        Me.chkField.AccessibleDescription = resources.GetString("chkField.AccessibleDescription")
        Me.chkField.AccessibleName = resources.GetString("chkField.AccessibleName")
        Me.chkField.Anchor = CType(resources.GetObject("chkField.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.chkField.Appearance = CType(resources.GetObject("chkField.Appearance"), System.Windows.Forms.Appearance)
        Me.chkField.BackgroundImage = CType(resources.GetObject("chkField.BackgroundImage"), System.Drawing.Image)
        Me.chkField.CheckAlign = CType(resources.GetObject("chkField.CheckAlign"), System.Drawing.ContentAlignment)
        Me.chkField.Dock = CType(resources.GetObject("chkField.Dock"), System.Windows.Forms.DockStyle)
        Me.chkField.Enabled = CType(resources.GetObject("chkField.Enabled"), Boolean)
        Me.chkField.FlatStyle = CType(resources.GetObject("chkField.FlatStyle"), System.Windows.Forms.FlatStyle)
        Me.chkField.Font = CType(resources.GetObject("chkField.Font"), System.Drawing.Font)
        Me.chkField.Image = CType(resources.GetObject("chkField.Image"), System.Drawing.Image)
        Me.chkField.ImageAlign = CType(resources.GetObject("chkField.ImageAlign"), System.Drawing.ContentAlignment)
        Me.chkField.ImageIndex = CType(resources.GetObject("chkField.ImageIndex"), Integer)
        Me.chkField.ImeMode = CType(resources.GetObject("chkField.ImeMode"), System.Windows.Forms.ImeMode)
        Me.chkField.Location = CType(resources.GetObject("chkField.Location"), System.Drawing.Point)
        Me.chkField.Name = "chkField"
        Me.chkField.RightToLeft = CType(resources.GetObject("chkField.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.chkField.Size = CType(resources.GetObject("chkField.Size"), System.Drawing.Size)
        Me.chkField.TabIndex = CType(resources.GetObject("chkField.TabIndex"), Integer)
        Me.chkField.Text = resources.GetString("chkField.Text")
        Me.chkField.TextAlign = CType(resources.GetObject("chkField.TextAlign"), System.Drawing.ContentAlignment)
        Me.tltRightClick.SetToolTip(Me.chkField, resources.GetString("chkField.ToolTip"))
        Me.chkField.Visible = CType(resources.GetObject("chkField.Visible"), Boolean)
        '
        'dtpDate
        '
        Me.dtpDate.AccessibleDescription = resources.GetString("dtpDate.AccessibleDescription")
        Me.dtpDate.AccessibleName = resources.GetString("dtpDate.AccessibleName")
        Me.dtpDate.Anchor = CType(resources.GetObject("dtpDate.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.dtpDate.BackgroundImage = CType(resources.GetObject("dtpDate.BackgroundImage"), System.Drawing.Image)
        Me.dtpDate.CalendarFont = CType(resources.GetObject("dtpDate.CalendarFont"), System.Drawing.Font)
        Me.dtpDate.Checked = False
        Me.dtpDate.CustomFormat = "dd MMM yyyy"
        Me.dtpDate.Dock = CType(resources.GetObject("dtpDate.Dock"), System.Windows.Forms.DockStyle)
        Me.dtpDate.DropDownAlign = CType(resources.GetObject("dtpDate.DropDownAlign"), System.Windows.Forms.LeftRightAlignment)
        Me.dtpDate.Enabled = CType(resources.GetObject("dtpDate.Enabled"), Boolean)
        Me.dtpDate.Font = CType(resources.GetObject("dtpDate.Font"), System.Drawing.Font)
        Me.dtpDate.Format = Global.System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpDate.ImeMode = CType(resources.GetObject("dtpDate.ImeMode"), System.Windows.Forms.ImeMode)
        Me.dtpDate.Location = CType(resources.GetObject("dtpDate.Location"), System.Drawing.Point)
        Me.dtpDate.Name = "dtpDate"
        Me.dtpDate.RightToLeft = CType(resources.GetObject("dtpDate.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.dtpDate.ShowCheckBox = True
        Me.dtpDate.ShowUpDown = True
        Me.dtpDate.Size = CType(resources.GetObject("dtpDate.Size"), System.Drawing.Size)
        Me.dtpDate.TabIndex = CType(resources.GetObject("dtpDate.TabIndex"), Integer)
        Me.tltRightClick.SetToolTip(Me.dtpDate, resources.GetString("dtpDate.ToolTip"))
        Me.dtpDate.Visible = CType(resources.GetObject("dtpDate.Visible"), Boolean)
        '
        'dtpTime
        '
        Me.dtpTime.AccessibleDescription = resources.GetString("dtpTime.AccessibleDescription")
        Me.dtpTime.AccessibleName = resources.GetString("dtpTime.AccessibleName")
        Me.dtpTime.Anchor = CType(resources.GetObject("dtpTime.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.dtpTime.BackgroundImage = CType(resources.GetObject("dtpTime.BackgroundImage"), System.Drawing.Image)
        Me.dtpTime.CalendarFont = CType(resources.GetObject("dtpTime.CalendarFont"), System.Drawing.Font)
        Me.dtpTime.Checked = False
        Me.dtpTime.CustomFormat = "HH:mm"
        Me.dtpTime.Dock = CType(resources.GetObject("dtpTime.Dock"), System.Windows.Forms.DockStyle)
        Me.dtpTime.DropDownAlign = CType(resources.GetObject("dtpTime.DropDownAlign"), System.Windows.Forms.LeftRightAlignment)
        Me.dtpTime.Enabled = CType(resources.GetObject("dtpTime.Enabled"), Boolean)
        Me.dtpTime.Font = CType(resources.GetObject("dtpTime.Font"), System.Drawing.Font)
        Me.dtpTime.Format = Global.System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpTime.ImeMode = CType(resources.GetObject("dtpTime.ImeMode"), System.Windows.Forms.ImeMode)
        Me.dtpTime.Location = CType(resources.GetObject("dtpTime.Location"), System.Drawing.Point)
        Me.dtpTime.Name = "dtpTime"
        Me.dtpTime.RightToLeft = CType(resources.GetObject("dtpTime.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.dtpTime.ShowCheckBox = True
        Me.dtpTime.ShowUpDown = True
        Me.dtpTime.Size = CType(resources.GetObject("dtpTime.Size"), System.Drawing.Size)
        Me.dtpTime.TabIndex = CType(resources.GetObject("dtpTime.TabIndex"), Integer)
        Me.tltRightClick.SetToolTip(Me.dtpTime, resources.GetString("dtpTime.ToolTip"))
        Me.dtpTime.Visible = CType(resources.GetObject("dtpTime.Visible"), Boolean)
        '
        'tltRightClick
        '
        Me.tltRightClick.AutoPopDelay = 10000
        Me.tltRightClick.InitialDelay = 50
        Me.tltRightClick.ReshowDelay = 100
        Me.tltRightClick.ShowAlways = True
        '
        'btnSelRelItem
        '
        Me.btnSelRelItem.AccessibleDescription = resources.GetString("btnSelRelItem.AccessibleDescription")
        Me.btnSelRelItem.AccessibleName = resources.GetString("btnSelRelItem.AccessibleName")
        Me.btnSelRelItem.Anchor = CType(resources.GetObject("btnSelRelItem.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.btnSelRelItem.BackgroundImage = CType(resources.GetObject("btnSelRelItem.BackgroundImage"), System.Drawing.Image)
        Me.btnSelRelItem.Dock = CType(resources.GetObject("btnSelRelItem.Dock"), System.Windows.Forms.DockStyle)
        Me.btnSelRelItem.Enabled = CType(resources.GetObject("btnSelRelItem.Enabled"), Boolean)
        Me.btnSelRelItem.FlatStyle = CType(resources.GetObject("btnSelRelItem.FlatStyle"), System.Windows.Forms.FlatStyle)
        Me.btnSelRelItem.Font = CType(resources.GetObject("btnSelRelItem.Font"), System.Drawing.Font)
        Me.btnSelRelItem.Image = CType(resources.GetObject("btnSelRelItem.Image"), System.Drawing.Image)
        Me.btnSelRelItem.ImageAlign = CType(resources.GetObject("btnSelRelItem.ImageAlign"), System.Drawing.ContentAlignment)
        Me.btnSelRelItem.ImageIndex = CType(resources.GetObject("btnSelRelItem.ImageIndex"), Integer)
        Me.btnSelRelItem.ImeMode = CType(resources.GetObject("btnSelRelItem.ImeMode"), System.Windows.Forms.ImeMode)
        Me.btnSelRelItem.Location = CType(resources.GetObject("btnSelRelItem.Location"), System.Drawing.Point)
        Me.btnSelRelItem.Name = "btnSelRelItem"
        Me.btnSelRelItem.RightToLeft = CType(resources.GetObject("btnSelRelItem.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.btnSelRelItem.Size = CType(resources.GetObject("btnSelRelItem.Size"), System.Drawing.Size)
        Me.btnSelRelItem.TabIndex = CType(resources.GetObject("btnSelRelItem.TabIndex"), Integer)
        Me.btnSelRelItem.TabStop = False
        Me.btnSelRelItem.Text = resources.GetString("btnSelRelItem.Text")
        Me.btnSelRelItem.TextAlign = CType(resources.GetObject("btnSelRelItem.TextAlign"), System.Drawing.ContentAlignment)
        Me.tltRightClick.SetToolTip(Me.btnSelRelItem, resources.GetString("btnSelRelItem.ToolTip"))
        Me.btnSelRelItem.Visible = CType(resources.GetObject("btnSelRelItem.Visible"), Boolean)
        '
        'PicToolTip
        '
        Me.PicToolTip.AccessibleDescription = resources.GetString("PicToolTip.AccessibleDescription")
        Me.PicToolTip.AccessibleName = resources.GetString("PicToolTip.AccessibleName")
        Me.PicToolTip.Anchor = CType(resources.GetObject("PicToolTip.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.PicToolTip.BackgroundImage = CType(resources.GetObject("PicToolTip.BackgroundImage"), System.Drawing.Image)
        Me.PicToolTip.Dock = CType(resources.GetObject("PicToolTip.Dock"), System.Windows.Forms.DockStyle)
        Me.PicToolTip.Enabled = CType(resources.GetObject("PicToolTip.Enabled"), Boolean)
        Me.PicToolTip.Font = CType(resources.GetObject("PicToolTip.Font"), System.Drawing.Font)
        Me.PicToolTip.Image = CType(resources.GetObject("PicToolTip.Image"), System.Drawing.Image)
        Me.PicToolTip.ImeMode = CType(resources.GetObject("PicToolTip.ImeMode"), System.Windows.Forms.ImeMode)
        Me.PicToolTip.Location = CType(resources.GetObject("PicToolTip.Location"), System.Drawing.Point)
        Me.PicToolTip.Name = "PicToolTip"
        Me.PicToolTip.RightToLeft = CType(resources.GetObject("PicToolTip.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.PicToolTip.Size = CType(resources.GetObject("PicToolTip.Size"), System.Drawing.Size)
        Me.PicToolTip.SizeMode = CType(resources.GetObject("PicToolTip.SizeMode"), System.Windows.Forms.PictureBoxSizeMode)
        Me.PicToolTip.TabIndex = CType(resources.GetObject("PicToolTip.TabIndex"), Integer)
        Me.PicToolTip.TabStop = False
        Me.PicToolTip.Text = resources.GetString("PicToolTip.Text")
        Me.tltRightClick.SetToolTip(Me.PicToolTip, resources.GetString("PicToolTip.ToolTip"))
        Me.PicToolTip.Visible = CType(resources.GetObject("PicToolTip.Visible"), Boolean)
        '
        'FormFieldControl
        '
        Me.AccessibleDescription = resources.GetString("$this.AccessibleDescription")
        Me.AccessibleName = resources.GetString("$this.AccessibleName")
        Me.AutoScroll = CType(resources.GetObject("$this.AutoScroll"), Boolean)
        Me.AutoScrollMargin = CType(resources.GetObject("$this.AutoScrollMargin"), System.Drawing.Size)
        Me.AutoScrollMinSize = CType(resources.GetObject("$this.AutoScrollMinSize"), System.Drawing.Size)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(243, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.Controls.Add(Me.PicToolTip)
        Me.Controls.Add(Me.btnSelRelItem)
        Me.Controls.Add(Me.dtpTime)
        Me.Controls.Add(Me.dtpDate)
        Me.Controls.Add(Me.chkField)
        Me.Controls.Add(Me.txtField)
        Me.Controls.Add(Me.lblField)
        Me.Enabled = CType(resources.GetObject("$this.Enabled"), Boolean)
        Me.Font = CType(resources.GetObject("$this.Font"), System.Drawing.Font)
        Me.ImeMode = CType(resources.GetObject("$this.ImeMode"), System.Windows.Forms.ImeMode)
        Me.Location = CType(resources.GetObject("$this.Location"), System.Drawing.Point)
        Me.Name = "FormFieldControl"
        Me.RightToLeft = CType(resources.GetObject("$this.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.Size = CType(resources.GetObject("$this.Size"), System.Drawing.Size)
        Me.tltRightClick.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        Me.ResumeLayout(False)

    End Sub
End Class
