Partial Class frmLogin
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblUser As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmbUserName As System.Windows.Forms.ComboBox
    Friend WithEvents txtPassWord As System.Windows.Forms.TextBox
    Friend WithEvents chkAutomaticLogin As System.Windows.Forms.CheckBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnLogin As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmLogin))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.lblUser = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmbUserName = New System.Windows.Forms.ComboBox
        Me.txtPassWord = New System.Windows.Forms.TextBox
        Me.chkAutomaticLogin = New System.Windows.Forms.CheckBox
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnLogin = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.AccessibleDescription = resources.GetString("PictureBox1.AccessibleDescription")
        Me.PictureBox1.AccessibleName = resources.GetString("PictureBox1.AccessibleName")
        Me.PictureBox1.Anchor = CType(resources.GetObject("PictureBox1.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.BackgroundImage = CType(resources.GetObject("PictureBox1.BackgroundImage"), System.Drawing.Image)
        Me.PictureBox1.Dock = CType(resources.GetObject("PictureBox1.Dock"), System.Windows.Forms.DockStyle)
        Me.PictureBox1.Enabled = CType(resources.GetObject("PictureBox1.Enabled"), Boolean)
        Me.PictureBox1.Font = CType(resources.GetObject("PictureBox1.Font"), System.Drawing.Font)
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.ImeMode = CType(resources.GetObject("PictureBox1.ImeMode"), System.Windows.Forms.ImeMode)
        Me.PictureBox1.Location = CType(resources.GetObject("PictureBox1.Location"), System.Drawing.Point)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.RightToLeft = CType(resources.GetObject("PictureBox1.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.PictureBox1.Size = CType(resources.GetObject("PictureBox1.Size"), System.Drawing.Size)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = CType(resources.GetObject("PictureBox1.TabIndex"), Integer)
        Me.PictureBox1.TabStop = False
        Me.PictureBox1.Text = resources.GetString("PictureBox1.Text")
        Me.PictureBox1.Visible = CType(resources.GetObject("PictureBox1.Visible"), Boolean)
        '
        'lblUser
        '
        Me.lblUser.AccessibleDescription = resources.GetString("lblUser.AccessibleDescription")
        Me.lblUser.AccessibleName = resources.GetString("lblUser.AccessibleName")
        Me.lblUser.Anchor = CType(resources.GetObject("lblUser.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.lblUser.AutoSize = CType(resources.GetObject("lblUser.AutoSize"), Boolean)
        Me.lblUser.Dock = CType(resources.GetObject("lblUser.Dock"), System.Windows.Forms.DockStyle)
        Me.lblUser.Enabled = CType(resources.GetObject("lblUser.Enabled"), Boolean)
        Me.lblUser.Font = CType(resources.GetObject("lblUser.Font"), System.Drawing.Font)
        Me.lblUser.Image = CType(resources.GetObject("lblUser.Image"), System.Drawing.Image)
        Me.lblUser.ImageAlign = CType(resources.GetObject("lblUser.ImageAlign"), System.Drawing.ContentAlignment)
        Me.lblUser.ImageIndex = CType(resources.GetObject("lblUser.ImageIndex"), Integer)
        Me.lblUser.ImeMode = CType(resources.GetObject("lblUser.ImeMode"), System.Windows.Forms.ImeMode)
        Me.lblUser.Location = CType(resources.GetObject("lblUser.Location"), System.Drawing.Point)
        Me.lblUser.Name = "lblUser"
        Me.lblUser.RightToLeft = CType(resources.GetObject("lblUser.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.lblUser.Size = CType(resources.GetObject("lblUser.Size"), System.Drawing.Size)
        Me.lblUser.TabIndex = CType(resources.GetObject("lblUser.TabIndex"), Integer)
        Me.lblUser.Text = resources.GetString("lblUser.Text")
        Me.lblUser.TextAlign = CType(resources.GetObject("lblUser.TextAlign"), System.Drawing.ContentAlignment)
        Me.lblUser.Visible = CType(resources.GetObject("lblUser.Visible"), Boolean)
        '
        'Label1
        '
        Me.Label1.AccessibleDescription = resources.GetString("Label1.AccessibleDescription")
        Me.Label1.AccessibleName = resources.GetString("Label1.AccessibleName")
        Me.Label1.Anchor = CType(resources.GetObject("Label1.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = CType(resources.GetObject("Label1.AutoSize"), Boolean)
        Me.Label1.Dock = CType(resources.GetObject("Label1.Dock"), System.Windows.Forms.DockStyle)
        Me.Label1.Enabled = CType(resources.GetObject("Label1.Enabled"), Boolean)
        Me.Label1.Font = CType(resources.GetObject("Label1.Font"), System.Drawing.Font)
        Me.Label1.Image = CType(resources.GetObject("Label1.Image"), System.Drawing.Image)
        Me.Label1.ImageAlign = CType(resources.GetObject("Label1.ImageAlign"), System.Drawing.ContentAlignment)
        Me.Label1.ImageIndex = CType(resources.GetObject("Label1.ImageIndex"), Integer)
        Me.Label1.ImeMode = CType(resources.GetObject("Label1.ImeMode"), System.Windows.Forms.ImeMode)
        Me.Label1.Location = CType(resources.GetObject("Label1.Location"), System.Drawing.Point)
        Me.Label1.Name = "Label1"
        Me.Label1.RightToLeft = CType(resources.GetObject("Label1.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.Label1.Size = CType(resources.GetObject("Label1.Size"), System.Drawing.Size)
        Me.Label1.TabIndex = CType(resources.GetObject("Label1.TabIndex"), Integer)
        Me.Label1.Text = resources.GetString("Label1.Text")
        Me.Label1.TextAlign = CType(resources.GetObject("Label1.TextAlign"), System.Drawing.ContentAlignment)
        Me.Label1.Visible = CType(resources.GetObject("Label1.Visible"), Boolean)
        '
        'cmbUserName
        '
        Me.cmbUserName.AccessibleDescription = resources.GetString("cmbUserName.AccessibleDescription")
        Me.cmbUserName.AccessibleName = resources.GetString("cmbUserName.AccessibleName")
        Me.cmbUserName.Anchor = CType(resources.GetObject("cmbUserName.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.cmbUserName.BackgroundImage = CType(resources.GetObject("cmbUserName.BackgroundImage"), System.Drawing.Image)
        Me.cmbUserName.Dock = CType(resources.GetObject("cmbUserName.Dock"), System.Windows.Forms.DockStyle)
        Me.cmbUserName.Enabled = CType(resources.GetObject("cmbUserName.Enabled"), Boolean)
        Me.cmbUserName.Font = CType(resources.GetObject("cmbUserName.Font"), System.Drawing.Font)
        Me.cmbUserName.ImeMode = CType(resources.GetObject("cmbUserName.ImeMode"), System.Windows.Forms.ImeMode)
        Me.cmbUserName.IntegralHeight = CType(resources.GetObject("cmbUserName.IntegralHeight"), Boolean)
        Me.cmbUserName.ItemHeight = CType(resources.GetObject("cmbUserName.ItemHeight"), Integer)
        Me.cmbUserName.Location = CType(resources.GetObject("cmbUserName.Location"), System.Drawing.Point)
        Me.cmbUserName.MaxDropDownItems = CType(resources.GetObject("cmbUserName.MaxDropDownItems"), Integer)
        Me.cmbUserName.MaxLength = CType(resources.GetObject("cmbUserName.MaxLength"), Integer)
        Me.cmbUserName.Name = "cmbUserName"
        Me.cmbUserName.RightToLeft = CType(resources.GetObject("cmbUserName.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.cmbUserName.Size = CType(resources.GetObject("cmbUserName.Size"), System.Drawing.Size)
        Me.cmbUserName.TabIndex = CType(resources.GetObject("cmbUserName.TabIndex"), Integer)
        Me.cmbUserName.Text = resources.GetString("cmbUserName.Text")
        Me.cmbUserName.Visible = CType(resources.GetObject("cmbUserName.Visible"), Boolean)
        '
        'txtPassWord
        '
        Me.txtPassWord.AccessibleDescription = resources.GetString("txtPassWord.AccessibleDescription")
        Me.txtPassWord.AccessibleName = resources.GetString("txtPassWord.AccessibleName")
        Me.txtPassWord.Anchor = CType(resources.GetObject("txtPassWord.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.txtPassWord.AutoSize = CType(resources.GetObject("txtPassWord.AutoSize"), Boolean)
        Me.txtPassWord.BackgroundImage = CType(resources.GetObject("txtPassWord.BackgroundImage"), System.Drawing.Image)
        Me.txtPassWord.Dock = CType(resources.GetObject("txtPassWord.Dock"), System.Windows.Forms.DockStyle)
        Me.txtPassWord.Enabled = CType(resources.GetObject("txtPassWord.Enabled"), Boolean)
        Me.txtPassWord.Font = CType(resources.GetObject("txtPassWord.Font"), System.Drawing.Font)
        Me.txtPassWord.ImeMode = CType(resources.GetObject("txtPassWord.ImeMode"), System.Windows.Forms.ImeMode)
        Me.txtPassWord.Location = CType(resources.GetObject("txtPassWord.Location"), System.Drawing.Point)
        Me.txtPassWord.MaxLength = CType(resources.GetObject("txtPassWord.MaxLength"), Integer)
        Me.txtPassWord.Multiline = CType(resources.GetObject("txtPassWord.Multiline"), Boolean)
        Me.txtPassWord.Name = "txtPassWord"
        Me.txtPassWord.PasswordChar = CType(resources.GetObject("txtPassWord.PasswordChar"), Char)
        Me.txtPassWord.RightToLeft = CType(resources.GetObject("txtPassWord.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.txtPassWord.ScrollBars = CType(resources.GetObject("txtPassWord.ScrollBars"), System.Windows.Forms.ScrollBars)
        Me.txtPassWord.Size = CType(resources.GetObject("txtPassWord.Size"), System.Drawing.Size)
        Me.txtPassWord.TabIndex = CType(resources.GetObject("txtPassWord.TabIndex"), Integer)
        Me.txtPassWord.Text = resources.GetString("txtPassWord.Text")
        Me.txtPassWord.TextAlign = CType(resources.GetObject("txtPassWord.TextAlign"), System.Windows.Forms.HorizontalAlignment)
        Me.txtPassWord.Visible = CType(resources.GetObject("txtPassWord.Visible"), Boolean)
        Me.txtPassWord.WordWrap = CType(resources.GetObject("txtPassWord.WordWrap"), Boolean)
        '
        'chkAutomaticLogin
        '
        Me.chkAutomaticLogin.AccessibleDescription = resources.GetString("chkAutomaticLogin.AccessibleDescription")
        Me.chkAutomaticLogin.AccessibleName = resources.GetString("chkAutomaticLogin.AccessibleName")
        Me.chkAutomaticLogin.Anchor = CType(resources.GetObject("chkAutomaticLogin.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.chkAutomaticLogin.Appearance = CType(resources.GetObject("chkAutomaticLogin.Appearance"), System.Windows.Forms.Appearance)
        Me.chkAutomaticLogin.BackgroundImage = CType(resources.GetObject("chkAutomaticLogin.BackgroundImage"), System.Drawing.Image)
        Me.chkAutomaticLogin.CheckAlign = CType(resources.GetObject("chkAutomaticLogin.CheckAlign"), System.Drawing.ContentAlignment)
        Me.chkAutomaticLogin.Dock = CType(resources.GetObject("chkAutomaticLogin.Dock"), System.Windows.Forms.DockStyle)
        Me.chkAutomaticLogin.Enabled = CType(resources.GetObject("chkAutomaticLogin.Enabled"), Boolean)
        Me.chkAutomaticLogin.FlatStyle = CType(resources.GetObject("chkAutomaticLogin.FlatStyle"), System.Windows.Forms.FlatStyle)
        Me.chkAutomaticLogin.Font = CType(resources.GetObject("chkAutomaticLogin.Font"), System.Drawing.Font)
        Me.chkAutomaticLogin.Image = CType(resources.GetObject("chkAutomaticLogin.Image"), System.Drawing.Image)
        Me.chkAutomaticLogin.ImageAlign = CType(resources.GetObject("chkAutomaticLogin.ImageAlign"), System.Drawing.ContentAlignment)
        Me.chkAutomaticLogin.ImageIndex = CType(resources.GetObject("chkAutomaticLogin.ImageIndex"), Integer)
        Me.chkAutomaticLogin.ImeMode = CType(resources.GetObject("chkAutomaticLogin.ImeMode"), System.Windows.Forms.ImeMode)
        Me.chkAutomaticLogin.Location = CType(resources.GetObject("chkAutomaticLogin.Location"), System.Drawing.Point)
        Me.chkAutomaticLogin.Name = "chkAutomaticLogin"
        Me.chkAutomaticLogin.RightToLeft = CType(resources.GetObject("chkAutomaticLogin.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.chkAutomaticLogin.Size = CType(resources.GetObject("chkAutomaticLogin.Size"), System.Drawing.Size)
        Me.chkAutomaticLogin.TabIndex = CType(resources.GetObject("chkAutomaticLogin.TabIndex"), Integer)
        Me.chkAutomaticLogin.Text = resources.GetString("chkAutomaticLogin.Text")
        Me.chkAutomaticLogin.TextAlign = CType(resources.GetObject("chkAutomaticLogin.TextAlign"), System.Drawing.ContentAlignment)
        Me.chkAutomaticLogin.Visible = CType(resources.GetObject("chkAutomaticLogin.Visible"), Boolean)
        '
        'btnCancel
        '
        Me.btnCancel.AccessibleDescription = resources.GetString("btnCancel.AccessibleDescription")
        Me.btnCancel.AccessibleName = resources.GetString("btnCancel.AccessibleName")
        Me.btnCancel.Anchor = CType(resources.GetObject("btnCancel.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.BackgroundImage = CType(resources.GetObject("btnCancel.BackgroundImage"), System.Drawing.Image)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Dock = CType(resources.GetObject("btnCancel.Dock"), System.Windows.Forms.DockStyle)
        Me.btnCancel.Enabled = CType(resources.GetObject("btnCancel.Enabled"), Boolean)
        Me.btnCancel.FlatStyle = CType(resources.GetObject("btnCancel.FlatStyle"), System.Windows.Forms.FlatStyle)
        Me.btnCancel.Font = CType(resources.GetObject("btnCancel.Font"), System.Drawing.Font)
        Me.btnCancel.Image = CType(resources.GetObject("btnCancel.Image"), System.Drawing.Image)
        Me.btnCancel.ImageAlign = CType(resources.GetObject("btnCancel.ImageAlign"), System.Drawing.ContentAlignment)
        Me.btnCancel.ImageIndex = CType(resources.GetObject("btnCancel.ImageIndex"), Integer)
        Me.btnCancel.ImeMode = CType(resources.GetObject("btnCancel.ImeMode"), System.Windows.Forms.ImeMode)
        Me.btnCancel.Location = CType(resources.GetObject("btnCancel.Location"), System.Drawing.Point)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.RightToLeft = CType(resources.GetObject("btnCancel.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.btnCancel.Size = CType(resources.GetObject("btnCancel.Size"), System.Drawing.Size)
        Me.btnCancel.TabIndex = CType(resources.GetObject("btnCancel.TabIndex"), Integer)
        Me.btnCancel.Text = resources.GetString("btnCancel.Text")
        Me.btnCancel.TextAlign = CType(resources.GetObject("btnCancel.TextAlign"), System.Drawing.ContentAlignment)
        Me.btnCancel.Visible = CType(resources.GetObject("btnCancel.Visible"), Boolean)
        '
        'btnLogin
        '
        Me.btnLogin.AccessibleDescription = resources.GetString("btnLogin.AccessibleDescription")
        Me.btnLogin.AccessibleName = resources.GetString("btnLogin.AccessibleName")
        Me.btnLogin.Anchor = CType(resources.GetObject("btnLogin.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.btnLogin.BackgroundImage = CType(resources.GetObject("btnLogin.BackgroundImage"), System.Drawing.Image)
        Me.btnLogin.Dock = CType(resources.GetObject("btnLogin.Dock"), System.Windows.Forms.DockStyle)
        Me.btnLogin.Enabled = CType(resources.GetObject("btnLogin.Enabled"), Boolean)
        Me.btnLogin.FlatStyle = CType(resources.GetObject("btnLogin.FlatStyle"), System.Windows.Forms.FlatStyle)
        Me.btnLogin.Font = CType(resources.GetObject("btnLogin.Font"), System.Drawing.Font)
        Me.btnLogin.Image = CType(resources.GetObject("btnLogin.Image"), System.Drawing.Image)
        Me.btnLogin.ImageAlign = CType(resources.GetObject("btnLogin.ImageAlign"), System.Drawing.ContentAlignment)
        Me.btnLogin.ImageIndex = CType(resources.GetObject("btnLogin.ImageIndex"), Integer)
        Me.btnLogin.ImeMode = CType(resources.GetObject("btnLogin.ImeMode"), System.Windows.Forms.ImeMode)
        Me.btnLogin.Location = CType(resources.GetObject("btnLogin.Location"), System.Drawing.Point)
        Me.btnLogin.Name = "btnLogin"
        Me.btnLogin.RightToLeft = CType(resources.GetObject("btnLogin.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.btnLogin.Size = CType(resources.GetObject("btnLogin.Size"), System.Drawing.Size)
        Me.btnLogin.TabIndex = CType(resources.GetObject("btnLogin.TabIndex"), Integer)
        Me.btnLogin.Text = resources.GetString("btnLogin.Text")
        Me.btnLogin.TextAlign = CType(resources.GetObject("btnLogin.TextAlign"), System.Drawing.ContentAlignment)
        Me.btnLogin.Visible = CType(resources.GetObject("btnLogin.Visible"), Boolean)
        '
        'frmLogin
        '
        Me.AcceptButton = Me.btnLogin
        Me.AccessibleDescription = resources.GetString("$this.AccessibleDescription")
        Me.AccessibleName = resources.GetString("$this.AccessibleName")
        Me.AutoScaleBaseSize = CType(resources.GetObject("$this.AutoScaleBaseSize"), System.Drawing.Size)
        Me.AutoScroll = CType(resources.GetObject("$this.AutoScroll"), Boolean)
        Me.AutoScrollMargin = CType(resources.GetObject("$this.AutoScrollMargin"), System.Drawing.Size)
        Me.AutoScrollMinSize = CType(resources.GetObject("$this.AutoScrollMinSize"), System.Drawing.Size)
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = CType(resources.GetObject("$this.ClientSize"), System.Drawing.Size)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.chkAutomaticLogin)
        Me.Controls.Add(Me.txtPassWord)
        Me.Controls.Add(Me.cmbUserName)
        Me.Controls.Add(Me.lblUser)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnLogin)
        Me.Enabled = CType(resources.GetObject("$this.Enabled"), Boolean)
        Me.Font = CType(resources.GetObject("$this.Font"), System.Drawing.Font)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.ImeMode = CType(resources.GetObject("$this.ImeMode"), System.Windows.Forms.ImeMode)
        Me.Location = CType(resources.GetObject("$this.Location"), System.Drawing.Point)
        Me.MaximizeBox = False
        Me.MaximumSize = CType(resources.GetObject("$this.MaximumSize"), System.Drawing.Size)
        Me.MinimizeBox = False
        Me.MinimumSize = CType(resources.GetObject("$this.MinimumSize"), System.Drawing.Size)
        Me.Name = "frmLogin"
        Me.RightToLeft = CType(resources.GetObject("$this.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.ShowInTaskbar = False
        Me.StartPosition = CType(resources.GetObject("$this.StartPosition"), System.Windows.Forms.FormStartPosition)
        Me.Text = resources.GetString("$this.Text")
        Me.ResumeLayout(False)

    End Sub
End Class
