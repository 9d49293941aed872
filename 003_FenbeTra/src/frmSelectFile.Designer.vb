Partial Class frmSelectFile
    Inherits System.Windows.Forms.Form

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

    Friend WithEvents pnlWizard As System.Windows.Forms.Panel
    Friend WithEvents btnPrev As System.Windows.Forms.Button
    Friend WithEvents btnNext As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblOpenIntro As System.Windows.Forms.Label
    Friend WithEvents lblStep11 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnComputer As System.Windows.Forms.Button
    Friend WithEvents pnlStep1 As System.Windows.Forms.Panel
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents pnlTitle As System.Windows.Forms.Panel
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents pnlStep2 As System.Windows.Forms.Panel
    Friend WithEvents lblSelectDocument As System.Windows.Forms.Label
    Friend WithEvents lblSelectBlob As System.Windows.Forms.Label
    Friend WithEvents chkBlob As System.Windows.Forms.CheckedListBox
    Friend WithEvents pnlStep4 As System.Windows.Forms.Panel
    Friend WithEvents lblUser As System.Windows.Forms.Label
    Friend WithEvents llblRelogin As System.Windows.Forms.LinkLabel
    Friend WithEvents lblReLogon As System.Windows.Forms.Label
    Friend WithEvents tvBooks As System.Windows.Forms.TreeView
    Friend WithEvents ilsTree As System.Windows.Forms.ImageList
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents lblSubTitle As System.Windows.Forms.Label
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents oSelectRelItem As SelectRelItemControl
    Friend WithEvents HierarchicalBookSelector As HierarchicalBookSelector
    Friend WithEvents lblEnvironment As System.Windows.Forms.Label
    Friend WithEvents cmbEnvironments As System.Windows.Forms.ComboBox

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmSelectFile))
        Me.pnlWizard = New System.Windows.Forms.Panel
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.lblUser = New System.Windows.Forms.Label
        Me.llblRelogin = New System.Windows.Forms.LinkLabel
        Me.lblReLogon = New System.Windows.Forms.Label
        Me.btnComputer = New System.Windows.Forms.Button
        Me.lblStep11 = New System.Windows.Forms.Label
        Me.lblOpenIntro = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnPrev = New System.Windows.Forms.Button
        Me.btnNext = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.pnlStep1 = New System.Windows.Forms.Panel
        Me.tvBooks = New System.Windows.Forms.TreeView
        Me.ilsTree = New System.Windows.Forms.ImageList(Me.components)
        Me.Label4 = New System.Windows.Forms.Label
        Me.pnlStep2 = New System.Windows.Forms.Panel
        Me.oSelectRelItem = New SelectRelItemControl
        Me.HierarchicalBookSelector = New HierarchicalBookSelector
        Me.Label5 = New System.Windows.Forms.Label
        Me.pnlTitle = New System.Windows.Forms.Panel
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.lblSubTitle = New System.Windows.Forms.Label
        Me.lblTitle = New System.Windows.Forms.Label
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.lblSelectDocument = New System.Windows.Forms.Label
        Me.pnlStep4 = New System.Windows.Forms.Panel
        Me.chkBlob = New System.Windows.Forms.CheckedListBox
        Me.lblSelectBlob = New System.Windows.Forms.Label
        Me.lblEnvironment = New System.Windows.Forms.Label
        Me.cmbEnvironments = New System.Windows.Forms.ComboBox
        Me.pnlWizard.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.pnlStep1.SuspendLayout()
        Me.pnlStep2.SuspendLayout()
        Me.pnlTitle.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.pnlStep4.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlWizard
        '
        Me.pnlWizard.AccessibleDescription = resources.GetString("pnlWizard.AccessibleDescription")
        Me.pnlWizard.AccessibleName = resources.GetString("pnlWizard.AccessibleName")
        Me.pnlWizard.Anchor = CType(resources.GetObject("pnlWizard.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.pnlWizard.AutoScroll = CType(resources.GetObject("pnlWizard.AutoScroll"), Boolean)
        Me.pnlWizard.AutoScrollMargin = CType(resources.GetObject("pnlWizard.AutoScrollMargin"), System.Drawing.Size)
        Me.pnlWizard.AutoScrollMinSize = CType(resources.GetObject("pnlWizard.AutoScrollMinSize"), System.Drawing.Size)
        Me.pnlWizard.BackColor = System.Drawing.Color.FromArgb(CType(238, Byte), CType(243, Byte), CType(250, Byte))
        Me.pnlWizard.BackgroundImage = CType(resources.GetObject("pnlWizard.BackgroundImage"), System.Drawing.Image)
        Me.pnlWizard.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlWizard.Controls.Add(Me.cmbEnvironments)
        Me.pnlWizard.Controls.Add(Me.lblEnvironment)
        Me.pnlWizard.Controls.Add(Me.Panel2)
        Me.pnlWizard.Controls.Add(Me.lblUser)
        Me.pnlWizard.Controls.Add(Me.llblRelogin)
        Me.pnlWizard.Controls.Add(Me.lblReLogon)
        Me.pnlWizard.Controls.Add(Me.btnComputer)
        Me.pnlWizard.Controls.Add(Me.lblStep11)
        Me.pnlWizard.Controls.Add(Me.lblOpenIntro)
        Me.pnlWizard.Controls.Add(Me.Label1)
        Me.pnlWizard.Dock = CType(resources.GetObject("pnlWizard.Dock"), System.Windows.Forms.DockStyle)
        Me.pnlWizard.Enabled = CType(resources.GetObject("pnlWizard.Enabled"), Boolean)
        Me.pnlWizard.Font = CType(resources.GetObject("pnlWizard.Font"), System.Drawing.Font)
        Me.pnlWizard.ImeMode = CType(resources.GetObject("pnlWizard.ImeMode"), System.Windows.Forms.ImeMode)
        Me.pnlWizard.Location = CType(resources.GetObject("pnlWizard.Location"), System.Drawing.Point)
        Me.pnlWizard.Name = "pnlWizard"
        Me.pnlWizard.RightToLeft = CType(resources.GetObject("pnlWizard.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.pnlWizard.Size = CType(resources.GetObject("pnlWizard.Size"), System.Drawing.Size)
        Me.pnlWizard.TabIndex = CType(resources.GetObject("pnlWizard.TabIndex"), Integer)
        Me.pnlWizard.Text = resources.GetString("pnlWizard.Text")
        Me.pnlWizard.Visible = CType(resources.GetObject("pnlWizard.Visible"), Boolean)
        '
        'Panel2
        '
        Me.Panel2.AccessibleDescription = resources.GetString("Panel2.AccessibleDescription")
        Me.Panel2.AccessibleName = resources.GetString("Panel2.AccessibleName")
        Me.Panel2.Anchor = CType(resources.GetObject("Panel2.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.Panel2.AutoScroll = CType(resources.GetObject("Panel2.AutoScroll"), Boolean)
        Me.Panel2.AutoScrollMargin = CType(resources.GetObject("Panel2.AutoScrollMargin"), System.Drawing.Size)
        Me.Panel2.AutoScrollMinSize = CType(resources.GetObject("Panel2.AutoScrollMinSize"), System.Drawing.Size)
        Me.Panel2.BackgroundImage = CType(resources.GetObject("Panel2.BackgroundImage"), System.Drawing.Image)
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.PictureBox1)
        Me.Panel2.Dock = CType(resources.GetObject("Panel2.Dock"), System.Windows.Forms.DockStyle)
        Me.Panel2.Enabled = CType(resources.GetObject("Panel2.Enabled"), Boolean)
        Me.Panel2.Font = CType(resources.GetObject("Panel2.Font"), System.Drawing.Font)
        Me.Panel2.ImeMode = CType(resources.GetObject("Panel2.ImeMode"), System.Windows.Forms.ImeMode)
        Me.Panel2.Location = CType(resources.GetObject("Panel2.Location"), System.Drawing.Point)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.RightToLeft = CType(resources.GetObject("Panel2.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.Panel2.Size = CType(resources.GetObject("Panel2.Size"), System.Drawing.Size)
        Me.Panel2.TabIndex = CType(resources.GetObject("Panel2.TabIndex"), Integer)
        Me.Panel2.Text = resources.GetString("Panel2.Text")
        Me.Panel2.Visible = CType(resources.GetObject("Panel2.Visible"), Boolean)
        '
        'PictureBox1
        '
        Me.PictureBox1.AccessibleDescription = resources.GetString("PictureBox1.AccessibleDescription")
        Me.PictureBox1.AccessibleName = resources.GetString("PictureBox1.AccessibleName")
        Me.PictureBox1.Anchor = CType(resources.GetObject("PictureBox1.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.PictureBox1.BackColor = System.Drawing.Color.Transparent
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
        Me.PictureBox1.SizeMode = CType(resources.GetObject("PictureBox1.SizeMode"), System.Windows.Forms.PictureBoxSizeMode)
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
        Me.lblUser.BackColor = System.Drawing.Color.Transparent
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
        'llblRelogin
        '
        Me.llblRelogin.AccessibleDescription = resources.GetString("llblRelogin.AccessibleDescription")
        Me.llblRelogin.AccessibleName = resources.GetString("llblRelogin.AccessibleName")
        Me.llblRelogin.Anchor = CType(resources.GetObject("llblRelogin.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.llblRelogin.AutoSize = CType(resources.GetObject("llblRelogin.AutoSize"), Boolean)
        Me.llblRelogin.BackColor = System.Drawing.Color.Transparent
        Me.llblRelogin.Dock = CType(resources.GetObject("llblRelogin.Dock"), System.Windows.Forms.DockStyle)
        Me.llblRelogin.Enabled = CType(resources.GetObject("llblRelogin.Enabled"), Boolean)
        Me.llblRelogin.Font = CType(resources.GetObject("llblRelogin.Font"), System.Drawing.Font)
        Me.llblRelogin.Image = CType(resources.GetObject("llblRelogin.Image"), System.Drawing.Image)
        Me.llblRelogin.ImageAlign = CType(resources.GetObject("llblRelogin.ImageAlign"), System.Drawing.ContentAlignment)
        Me.llblRelogin.ImageIndex = CType(resources.GetObject("llblRelogin.ImageIndex"), Integer)
        Me.llblRelogin.ImeMode = CType(resources.GetObject("llblRelogin.ImeMode"), System.Windows.Forms.ImeMode)
        Me.llblRelogin.LinkArea = CType(resources.GetObject("llblRelogin.LinkArea"), System.Windows.Forms.LinkArea)
        Me.llblRelogin.Location = CType(resources.GetObject("llblRelogin.Location"), System.Drawing.Point)
        Me.llblRelogin.Name = "llblRelogin"
        Me.llblRelogin.RightToLeft = CType(resources.GetObject("llblRelogin.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.llblRelogin.Size = CType(resources.GetObject("llblRelogin.Size"), System.Drawing.Size)
        Me.llblRelogin.TabIndex = CType(resources.GetObject("llblRelogin.TabIndex"), Integer)
        Me.llblRelogin.TabStop = True
        Me.llblRelogin.Text = resources.GetString("llblRelogin.Text")
        Me.llblRelogin.TextAlign = CType(resources.GetObject("llblRelogin.TextAlign"), System.Drawing.ContentAlignment)
        Me.llblRelogin.Visible = CType(resources.GetObject("llblRelogin.Visible"), Boolean)
        Me.llblRelogin.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'lblReLogon
        '
        Me.lblReLogon.AccessibleDescription = resources.GetString("lblReLogon.AccessibleDescription")
        Me.lblReLogon.AccessibleName = resources.GetString("lblReLogon.AccessibleName")
        Me.lblReLogon.Anchor = CType(resources.GetObject("lblReLogon.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.lblReLogon.AutoSize = CType(resources.GetObject("lblReLogon.AutoSize"), Boolean)
        Me.lblReLogon.BackColor = System.Drawing.Color.Transparent
        Me.lblReLogon.Dock = CType(resources.GetObject("lblReLogon.Dock"), System.Windows.Forms.DockStyle)
        Me.lblReLogon.Enabled = CType(resources.GetObject("lblReLogon.Enabled"), Boolean)
        Me.lblReLogon.Font = CType(resources.GetObject("lblReLogon.Font"), System.Drawing.Font)
        Me.lblReLogon.Image = CType(resources.GetObject("lblReLogon.Image"), System.Drawing.Image)
        Me.lblReLogon.ImageAlign = CType(resources.GetObject("lblReLogon.ImageAlign"), System.Drawing.ContentAlignment)
        Me.lblReLogon.ImageIndex = CType(resources.GetObject("lblReLogon.ImageIndex"), Integer)
        Me.lblReLogon.ImeMode = CType(resources.GetObject("lblReLogon.ImeMode"), System.Windows.Forms.ImeMode)
        Me.lblReLogon.Location = CType(resources.GetObject("lblReLogon.Location"), System.Drawing.Point)
        Me.lblReLogon.Name = "lblReLogon"
        Me.lblReLogon.RightToLeft = CType(resources.GetObject("lblReLogon.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.lblReLogon.Size = CType(resources.GetObject("lblReLogon.Size"), System.Drawing.Size)
        Me.lblReLogon.TabIndex = CType(resources.GetObject("lblReLogon.TabIndex"), Integer)
        Me.lblReLogon.Text = resources.GetString("lblReLogon.Text")
        Me.lblReLogon.TextAlign = CType(resources.GetObject("lblReLogon.TextAlign"), System.Drawing.ContentAlignment)
        Me.lblReLogon.Visible = CType(resources.GetObject("lblReLogon.Visible"), Boolean)
        '
        'btnComputer
        '
        Me.btnComputer.AccessibleDescription = resources.GetString("btnComputer.AccessibleDescription")
        Me.btnComputer.AccessibleName = resources.GetString("btnComputer.AccessibleName")
        Me.btnComputer.Anchor = CType(resources.GetObject("btnComputer.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.btnComputer.BackColor = System.Drawing.Color.FromArgb(CType(213, Byte), CType(221, Byte), CType(235, Byte))
        Me.btnComputer.BackgroundImage = CType(resources.GetObject("btnComputer.BackgroundImage"), System.Drawing.Image)
        Me.btnComputer.Dock = CType(resources.GetObject("btnComputer.Dock"), System.Windows.Forms.DockStyle)
        Me.btnComputer.Enabled = CType(resources.GetObject("btnComputer.Enabled"), Boolean)
        Me.btnComputer.FlatStyle = CType(resources.GetObject("btnComputer.FlatStyle"), System.Windows.Forms.FlatStyle)
        Me.btnComputer.Font = CType(resources.GetObject("btnComputer.Font"), System.Drawing.Font)
        Me.btnComputer.Image = CType(resources.GetObject("btnComputer.Image"), System.Drawing.Image)
        Me.btnComputer.ImageAlign = CType(resources.GetObject("btnComputer.ImageAlign"), System.Drawing.ContentAlignment)
        Me.btnComputer.ImageIndex = CType(resources.GetObject("btnComputer.ImageIndex"), Integer)
        Me.btnComputer.ImeMode = CType(resources.GetObject("btnComputer.ImeMode"), System.Windows.Forms.ImeMode)
        Me.btnComputer.Location = CType(resources.GetObject("btnComputer.Location"), System.Drawing.Point)
        Me.btnComputer.Name = "btnComputer"
        Me.btnComputer.RightToLeft = CType(resources.GetObject("btnComputer.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.btnComputer.Size = CType(resources.GetObject("btnComputer.Size"), System.Drawing.Size)
        Me.btnComputer.TabIndex = CType(resources.GetObject("btnComputer.TabIndex"), Integer)
        Me.btnComputer.Text = resources.GetString("btnComputer.Text")
        Me.btnComputer.TextAlign = CType(resources.GetObject("btnComputer.TextAlign"), System.Drawing.ContentAlignment)
        Me.btnComputer.Visible = CType(resources.GetObject("btnComputer.Visible"), Boolean)
        '
        'lblStep11
        '
        Me.lblStep11.AccessibleDescription = resources.GetString("lblStep11.AccessibleDescription")
        Me.lblStep11.AccessibleName = resources.GetString("lblStep11.AccessibleName")
        Me.lblStep11.Anchor = CType(resources.GetObject("lblStep11.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.lblStep11.AutoSize = CType(resources.GetObject("lblStep11.AutoSize"), Boolean)
        Me.lblStep11.BackColor = System.Drawing.Color.Transparent
        Me.lblStep11.Dock = CType(resources.GetObject("lblStep11.Dock"), System.Windows.Forms.DockStyle)
        Me.lblStep11.Enabled = CType(resources.GetObject("lblStep11.Enabled"), Boolean)
        Me.lblStep11.Font = CType(resources.GetObject("lblStep11.Font"), System.Drawing.Font)
        Me.lblStep11.Image = CType(resources.GetObject("lblStep11.Image"), System.Drawing.Image)
        Me.lblStep11.ImageAlign = CType(resources.GetObject("lblStep11.ImageAlign"), System.Drawing.ContentAlignment)
        Me.lblStep11.ImageIndex = CType(resources.GetObject("lblStep11.ImageIndex"), Integer)
        Me.lblStep11.ImeMode = CType(resources.GetObject("lblStep11.ImeMode"), System.Windows.Forms.ImeMode)
        Me.lblStep11.Location = CType(resources.GetObject("lblStep11.Location"), System.Drawing.Point)
        Me.lblStep11.Name = "lblStep11"
        Me.lblStep11.RightToLeft = CType(resources.GetObject("lblStep11.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.lblStep11.Size = CType(resources.GetObject("lblStep11.Size"), System.Drawing.Size)
        Me.lblStep11.TabIndex = CType(resources.GetObject("lblStep11.TabIndex"), Integer)
        Me.lblStep11.Text = resources.GetString("lblStep11.Text")
        Me.lblStep11.TextAlign = CType(resources.GetObject("lblStep11.TextAlign"), System.Drawing.ContentAlignment)
        Me.lblStep11.Visible = CType(resources.GetObject("lblStep11.Visible"), Boolean)
        '
        'lblOpenIntro
        '
        Me.lblOpenIntro.AccessibleDescription = resources.GetString("lblOpenIntro.AccessibleDescription")
        Me.lblOpenIntro.AccessibleName = resources.GetString("lblOpenIntro.AccessibleName")
        Me.lblOpenIntro.Anchor = CType(resources.GetObject("lblOpenIntro.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.lblOpenIntro.AutoSize = CType(resources.GetObject("lblOpenIntro.AutoSize"), Boolean)
        Me.lblOpenIntro.BackColor = System.Drawing.Color.Transparent
        Me.lblOpenIntro.Dock = CType(resources.GetObject("lblOpenIntro.Dock"), System.Windows.Forms.DockStyle)
        Me.lblOpenIntro.Enabled = CType(resources.GetObject("lblOpenIntro.Enabled"), Boolean)
        Me.lblOpenIntro.Font = CType(resources.GetObject("lblOpenIntro.Font"), System.Drawing.Font)
        Me.lblOpenIntro.Image = CType(resources.GetObject("lblOpenIntro.Image"), System.Drawing.Image)
        Me.lblOpenIntro.ImageAlign = CType(resources.GetObject("lblOpenIntro.ImageAlign"), System.Drawing.ContentAlignment)
        Me.lblOpenIntro.ImageIndex = CType(resources.GetObject("lblOpenIntro.ImageIndex"), Integer)
        Me.lblOpenIntro.ImeMode = CType(resources.GetObject("lblOpenIntro.ImeMode"), System.Windows.Forms.ImeMode)
        Me.lblOpenIntro.Location = CType(resources.GetObject("lblOpenIntro.Location"), System.Drawing.Point)
        Me.lblOpenIntro.Name = "lblOpenIntro"
        Me.lblOpenIntro.RightToLeft = CType(resources.GetObject("lblOpenIntro.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.lblOpenIntro.Size = CType(resources.GetObject("lblOpenIntro.Size"), System.Drawing.Size)
        Me.lblOpenIntro.TabIndex = CType(resources.GetObject("lblOpenIntro.TabIndex"), Integer)
        Me.lblOpenIntro.Text = resources.GetString("lblOpenIntro.Text")
        Me.lblOpenIntro.TextAlign = CType(resources.GetObject("lblOpenIntro.TextAlign"), System.Drawing.ContentAlignment)
        Me.lblOpenIntro.Visible = CType(resources.GetObject("lblOpenIntro.Visible"), Boolean)
        '
        'Label1
        '
        Me.Label1.AccessibleDescription = resources.GetString("Label1.AccessibleDescription")
        Me.Label1.AccessibleName = resources.GetString("Label1.AccessibleName")
        Me.Label1.Anchor = CType(resources.GetObject("Label1.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = CType(resources.GetObject("Label1.AutoSize"), Boolean)
        Me.Label1.BackColor = System.Drawing.Color.Transparent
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
        'btnPrev
        '
        Me.btnPrev.AccessibleDescription = resources.GetString("btnPrev.AccessibleDescription")
        Me.btnPrev.AccessibleName = resources.GetString("btnPrev.AccessibleName")
        Me.btnPrev.Anchor = CType(resources.GetObject("btnPrev.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.btnPrev.BackgroundImage = CType(resources.GetObject("btnPrev.BackgroundImage"), System.Drawing.Image)
        Me.btnPrev.Dock = CType(resources.GetObject("btnPrev.Dock"), System.Windows.Forms.DockStyle)
        Me.btnPrev.Enabled = CType(resources.GetObject("btnPrev.Enabled"), Boolean)
        Me.btnPrev.FlatStyle = CType(resources.GetObject("btnPrev.FlatStyle"), System.Windows.Forms.FlatStyle)
        Me.btnPrev.Font = CType(resources.GetObject("btnPrev.Font"), System.Drawing.Font)
        Me.btnPrev.Image = CType(resources.GetObject("btnPrev.Image"), System.Drawing.Image)
        Me.btnPrev.ImageAlign = CType(resources.GetObject("btnPrev.ImageAlign"), System.Drawing.ContentAlignment)
        Me.btnPrev.ImageIndex = CType(resources.GetObject("btnPrev.ImageIndex"), Integer)
        Me.btnPrev.ImeMode = CType(resources.GetObject("btnPrev.ImeMode"), System.Windows.Forms.ImeMode)
        Me.btnPrev.Location = CType(resources.GetObject("btnPrev.Location"), System.Drawing.Point)
        Me.btnPrev.Name = "btnPrev"
        Me.btnPrev.RightToLeft = CType(resources.GetObject("btnPrev.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.btnPrev.Size = CType(resources.GetObject("btnPrev.Size"), System.Drawing.Size)
        Me.btnPrev.TabIndex = CType(resources.GetObject("btnPrev.TabIndex"), Integer)
        Me.btnPrev.Text = resources.GetString("btnPrev.Text")
        Me.btnPrev.TextAlign = CType(resources.GetObject("btnPrev.TextAlign"), System.Drawing.ContentAlignment)
        Me.btnPrev.Visible = CType(resources.GetObject("btnPrev.Visible"), Boolean)
        '
        'btnNext
        '
        Me.btnNext.AccessibleDescription = resources.GetString("btnNext.AccessibleDescription")
        Me.btnNext.AccessibleName = resources.GetString("btnNext.AccessibleName")
        Me.btnNext.Anchor = CType(resources.GetObject("btnNext.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.btnNext.BackgroundImage = CType(resources.GetObject("btnNext.BackgroundImage"), System.Drawing.Image)
        Me.btnNext.Dock = CType(resources.GetObject("btnNext.Dock"), System.Windows.Forms.DockStyle)
        Me.btnNext.Enabled = CType(resources.GetObject("btnNext.Enabled"), Boolean)
        Me.btnNext.FlatStyle = CType(resources.GetObject("btnNext.FlatStyle"), System.Windows.Forms.FlatStyle)
        Me.btnNext.Font = CType(resources.GetObject("btnNext.Font"), System.Drawing.Font)
        Me.btnNext.Image = CType(resources.GetObject("btnNext.Image"), System.Drawing.Image)
        Me.btnNext.ImageAlign = CType(resources.GetObject("btnNext.ImageAlign"), System.Drawing.ContentAlignment)
        Me.btnNext.ImageIndex = CType(resources.GetObject("btnNext.ImageIndex"), Integer)
        Me.btnNext.ImeMode = CType(resources.GetObject("btnNext.ImeMode"), System.Windows.Forms.ImeMode)
        Me.btnNext.Location = CType(resources.GetObject("btnNext.Location"), System.Drawing.Point)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.RightToLeft = CType(resources.GetObject("btnNext.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.btnNext.Size = CType(resources.GetObject("btnNext.Size"), System.Drawing.Size)
        Me.btnNext.TabIndex = CType(resources.GetObject("btnNext.TabIndex"), Integer)
        Me.btnNext.Text = resources.GetString("btnNext.Text")
        Me.btnNext.TextAlign = CType(resources.GetObject("btnNext.TextAlign"), System.Drawing.ContentAlignment)
        Me.btnNext.Visible = CType(resources.GetObject("btnNext.Visible"), Boolean)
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
        'pnlStep1
        '
        Me.pnlStep1.AccessibleDescription = resources.GetString("pnlStep1.AccessibleDescription")
        Me.pnlStep1.AccessibleName = resources.GetString("pnlStep1.AccessibleName")
        Me.pnlStep1.Anchor = CType(resources.GetObject("pnlStep1.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.pnlStep1.AutoScroll = CType(resources.GetObject("pnlStep1.AutoScroll"), Boolean)
        Me.pnlStep1.AutoScrollMargin = CType(resources.GetObject("pnlStep1.AutoScrollMargin"), System.Drawing.Size)
        Me.pnlStep1.AutoScrollMinSize = CType(resources.GetObject("pnlStep1.AutoScrollMinSize"), System.Drawing.Size)
        Me.pnlStep1.BackgroundImage = CType(resources.GetObject("pnlStep1.BackgroundImage"), System.Drawing.Image)
        Me.pnlStep1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlStep1.Controls.Add(Me.tvBooks)
        Me.pnlStep1.Controls.Add(Me.Label4)
        Me.pnlStep1.Dock = CType(resources.GetObject("pnlStep1.Dock"), System.Windows.Forms.DockStyle)
        Me.pnlStep1.Enabled = CType(resources.GetObject("pnlStep1.Enabled"), Boolean)
        Me.pnlStep1.Font = CType(resources.GetObject("pnlStep1.Font"), System.Drawing.Font)
        Me.pnlStep1.ImeMode = CType(resources.GetObject("pnlStep1.ImeMode"), System.Windows.Forms.ImeMode)
        Me.pnlStep1.Location = CType(resources.GetObject("pnlStep1.Location"), System.Drawing.Point)
        Me.pnlStep1.Name = "pnlStep1"
        Me.pnlStep1.RightToLeft = CType(resources.GetObject("pnlStep1.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.pnlStep1.Size = CType(resources.GetObject("pnlStep1.Size"), System.Drawing.Size)
        Me.pnlStep1.TabIndex = CType(resources.GetObject("pnlStep1.TabIndex"), Integer)
        Me.pnlStep1.Text = resources.GetString("pnlStep1.Text")
        Me.pnlStep1.Visible = CType(resources.GetObject("pnlStep1.Visible"), Boolean)
        '
        'tvBooks
        '
        Me.tvBooks.AccessibleDescription = resources.GetString("tvBooks.AccessibleDescription")
        Me.tvBooks.AccessibleName = resources.GetString("tvBooks.AccessibleName")
        Me.tvBooks.Anchor = CType(resources.GetObject("tvBooks.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.tvBooks.BackgroundImage = CType(resources.GetObject("tvBooks.BackgroundImage"), System.Drawing.Image)
        Me.tvBooks.Dock = CType(resources.GetObject("tvBooks.Dock"), System.Windows.Forms.DockStyle)
        Me.tvBooks.Enabled = CType(resources.GetObject("tvBooks.Enabled"), Boolean)
        Me.tvBooks.Font = CType(resources.GetObject("tvBooks.Font"), System.Drawing.Font)
        Me.tvBooks.ImageIndex = CType(resources.GetObject("tvBooks.ImageIndex"), Integer)
        Me.tvBooks.ImageList = Me.ilsTree
        Me.tvBooks.ImeMode = CType(resources.GetObject("tvBooks.ImeMode"), System.Windows.Forms.ImeMode)
        Me.tvBooks.Indent = CType(resources.GetObject("tvBooks.Indent"), Integer)
        Me.tvBooks.ItemHeight = CType(resources.GetObject("tvBooks.ItemHeight"), Integer)
        Me.tvBooks.Location = CType(resources.GetObject("tvBooks.Location"), System.Drawing.Point)
        Me.tvBooks.Name = "tvBooks"
        Me.tvBooks.RightToLeft = CType(resources.GetObject("tvBooks.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.tvBooks.SelectedImageIndex = CType(resources.GetObject("tvBooks.SelectedImageIndex"), Integer)
        Me.tvBooks.ShowLines = False
        Me.tvBooks.Size = CType(resources.GetObject("tvBooks.Size"), System.Drawing.Size)
        Me.tvBooks.TabIndex = CType(resources.GetObject("tvBooks.TabIndex"), Integer)
        Me.tvBooks.Text = resources.GetString("tvBooks.Text")
        Me.tvBooks.Visible = CType(resources.GetObject("tvBooks.Visible"), Boolean)
        '
        'ilsTree
        '
        Me.ilsTree.ImageSize = CType(resources.GetObject("ilsTree.ImageSize"), System.Drawing.Size)
        Me.ilsTree.ImageStream = CType(resources.GetObject("ilsTree.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilsTree.TransparentColor = System.Drawing.Color.Transparent
        '
        'Label4
        '
        Me.Label4.AccessibleDescription = resources.GetString("Label4.AccessibleDescription")
        Me.Label4.AccessibleName = resources.GetString("Label4.AccessibleName")
        Me.Label4.Anchor = CType(resources.GetObject("Label4.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = CType(resources.GetObject("Label4.AutoSize"), Boolean)
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Dock = CType(resources.GetObject("Label4.Dock"), System.Windows.Forms.DockStyle)
        Me.Label4.Enabled = CType(resources.GetObject("Label4.Enabled"), Boolean)
        Me.Label4.Font = CType(resources.GetObject("Label4.Font"), System.Drawing.Font)
        Me.Label4.Image = CType(resources.GetObject("Label4.Image"), System.Drawing.Image)
        Me.Label4.ImageAlign = CType(resources.GetObject("Label4.ImageAlign"), System.Drawing.ContentAlignment)
        Me.Label4.ImageIndex = CType(resources.GetObject("Label4.ImageIndex"), Integer)
        Me.Label4.ImeMode = CType(resources.GetObject("Label4.ImeMode"), System.Windows.Forms.ImeMode)
        Me.Label4.Location = CType(resources.GetObject("Label4.Location"), System.Drawing.Point)
        Me.Label4.Name = "Label4"
        Me.Label4.RightToLeft = CType(resources.GetObject("Label4.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.Label4.Size = CType(resources.GetObject("Label4.Size"), System.Drawing.Size)
        Me.Label4.TabIndex = CType(resources.GetObject("Label4.TabIndex"), Integer)
        Me.Label4.Text = resources.GetString("Label4.Text")
        Me.Label4.TextAlign = CType(resources.GetObject("Label4.TextAlign"), System.Drawing.ContentAlignment)
        Me.Label4.Visible = CType(resources.GetObject("Label4.Visible"), Boolean)
        '
        'pnlStep2
        '
        Me.pnlStep2.AccessibleDescription = resources.GetString("pnlStep2.AccessibleDescription")
        Me.pnlStep2.AccessibleName = resources.GetString("pnlStep2.AccessibleName")
        Me.pnlStep2.Anchor = CType(resources.GetObject("pnlStep2.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.pnlStep2.AutoScroll = CType(resources.GetObject("pnlStep2.AutoScroll"), Boolean)
        Me.pnlStep2.AutoScrollMargin = CType(resources.GetObject("pnlStep2.AutoScrollMargin"), System.Drawing.Size)
        Me.pnlStep2.AutoScrollMinSize = CType(resources.GetObject("pnlStep2.AutoScrollMinSize"), System.Drawing.Size)
        Me.pnlStep2.BackgroundImage = CType(resources.GetObject("pnlStep2.BackgroundImage"), System.Drawing.Image)
        Me.pnlStep2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlStep2.Controls.Add(Me.oSelectRelItem)
        Me.pnlStep2.Controls.Add(Me.HierarchicalBookSelector)
        Me.pnlStep2.Controls.Add(Me.Label5)
        Me.pnlStep2.Dock = CType(resources.GetObject("pnlStep2.Dock"), System.Windows.Forms.DockStyle)
        Me.pnlStep2.Enabled = CType(resources.GetObject("pnlStep2.Enabled"), Boolean)
        Me.pnlStep2.Font = CType(resources.GetObject("pnlStep2.Font"), System.Drawing.Font)
        Me.pnlStep2.ImeMode = CType(resources.GetObject("pnlStep2.ImeMode"), System.Windows.Forms.ImeMode)
        Me.pnlStep2.Location = CType(resources.GetObject("pnlStep2.Location"), System.Drawing.Point)
        Me.pnlStep2.Name = "pnlStep2"
        Me.pnlStep2.RightToLeft = CType(resources.GetObject("pnlStep2.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.pnlStep2.Size = CType(resources.GetObject("pnlStep2.Size"), System.Drawing.Size)
        Me.pnlStep2.TabIndex = CType(resources.GetObject("pnlStep2.TabIndex"), Integer)
        Me.pnlStep2.Text = resources.GetString("pnlStep2.Text")
        Me.pnlStep2.Visible = CType(resources.GetObject("pnlStep2.Visible"), Boolean)
        '
        'oSelectRelItem
        '
        Me.oSelectRelItem.AccessibleDescription = resources.GetString("oSelectRelItem.AccessibleDescription")
        Me.oSelectRelItem.AccessibleName = resources.GetString("oSelectRelItem.AccessibleName")
        Me.oSelectRelItem.AddressContactLookup = False
        Me.oSelectRelItem.Anchor = CType(resources.GetObject("oSelectRelItem.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.oSelectRelItem.AutoScroll = CType(resources.GetObject("oSelectRelItem.AutoScroll"), Boolean)
        Me.oSelectRelItem.AutoScrollMargin = CType(resources.GetObject("oSelectRelItem.AutoScrollMargin"), System.Drawing.Size)
        Me.oSelectRelItem.AutoScrollMinSize = CType(resources.GetObject("oSelectRelItem.AutoScrollMinSize"), System.Drawing.Size)
        Me.oSelectRelItem.BackColor = System.Drawing.Color.White
        Me.oSelectRelItem.BackgroundImage = CType(resources.GetObject("oSelectRelItem.BackgroundImage"), System.Drawing.Image)
        Me.oSelectRelItem.BookKey = ""
        Me.oSelectRelItem.Dock = CType(resources.GetObject("oSelectRelItem.Dock"), System.Windows.Forms.DockStyle)
        Me.oSelectRelItem.Enabled = CType(resources.GetObject("oSelectRelItem.Enabled"), Boolean)
        Me.oSelectRelItem.Font = CType(resources.GetObject("oSelectRelItem.Font"), System.Drawing.Font)
        Me.oSelectRelItem.ImeMode = CType(resources.GetObject("oSelectRelItem.ImeMode"), System.Windows.Forms.ImeMode)
        Me.oSelectRelItem.IsHierarchicalBook = False
        Me.oSelectRelItem.IsLargeBook = False
        Me.oSelectRelItem.ItemTypeKey = Nothing
        Me.oSelectRelItem.Location = CType(resources.GetObject("oSelectRelItem.Location"), System.Drawing.Point)
        Me.oSelectRelItem.MaxOneSelection = False
        Me.oSelectRelItem.Name = "oSelectRelItem"
        Me.oSelectRelItem.RightToLeft = CType(resources.GetObject("oSelectRelItem.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.oSelectRelItem.SelectedHierarchicalBookPath = ""
        Me.oSelectRelItem.Server = Nothing
        Me.oSelectRelItem.Size = CType(resources.GetObject("oSelectRelItem.Size"), System.Drawing.Size)
        Me.oSelectRelItem.TabIndex = CType(resources.GetObject("oSelectRelItem.TabIndex"), Integer)
        Me.oSelectRelItem.User = Nothing
        Me.oSelectRelItem.UseStrictFilterCondition = False
        Me.oSelectRelItem.Visible = CType(resources.GetObject("oSelectRelItem.Visible"), Boolean)
        '
        'HierarchicalBookSelector
        '
        Me.HierarchicalBookSelector.AccessibleDescription = resources.GetString("HierarchicalBookSelector.AccessibleDescription")
        Me.HierarchicalBookSelector.AccessibleName = resources.GetString("HierarchicalBookSelector.AccessibleName")
        Me.HierarchicalBookSelector.Anchor = CType(resources.GetObject("HierarchicalBookSelector.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.HierarchicalBookSelector.AutoScroll = CType(resources.GetObject("HierarchicalBookSelector.AutoScroll"), Boolean)
        Me.HierarchicalBookSelector.AutoScrollMargin = CType(resources.GetObject("HierarchicalBookSelector.AutoScrollMargin"), System.Drawing.Size)
        Me.HierarchicalBookSelector.AutoScrollMinSize = CType(resources.GetObject("HierarchicalBookSelector.AutoScrollMinSize"), System.Drawing.Size)
        Me.HierarchicalBookSelector.BackgroundImage = CType(resources.GetObject("HierarchicalBookSelector.BackgroundImage"), System.Drawing.Image)
        Me.HierarchicalBookSelector.BookKey = ""
        Me.HierarchicalBookSelector.Dock = CType(resources.GetObject("HierarchicalBookSelector.Dock"), System.Windows.Forms.DockStyle)
        Me.HierarchicalBookSelector.Enabled = CType(resources.GetObject("HierarchicalBookSelector.Enabled"), Boolean)
        Me.HierarchicalBookSelector.Font = CType(resources.GetObject("HierarchicalBookSelector.Font"), System.Drawing.Font)
        Me.HierarchicalBookSelector.ImeMode = CType(resources.GetObject("HierarchicalBookSelector.ImeMode"), System.Windows.Forms.ImeMode)
        Me.HierarchicalBookSelector.Location = CType(resources.GetObject("HierarchicalBookSelector.Location"), System.Drawing.Point)
        Me.HierarchicalBookSelector.Name = "HierarchicalBookSelector"
        Me.HierarchicalBookSelector.RightToLeft = CType(resources.GetObject("HierarchicalBookSelector.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.HierarchicalBookSelector.Server = Nothing
        Me.HierarchicalBookSelector.Size = CType(resources.GetObject("HierarchicalBookSelector.Size"), System.Drawing.Size)
        Me.HierarchicalBookSelector.TabIndex = CType(resources.GetObject("HierarchicalBookSelector.TabIndex"), Integer)
        Me.HierarchicalBookSelector.Visible = CType(resources.GetObject("HierarchicalBookSelector.Visible"), Boolean)
        '
        'Label5
        '
        Me.Label5.AccessibleDescription = resources.GetString("Label5.AccessibleDescription")
        Me.Label5.AccessibleName = resources.GetString("Label5.AccessibleName")
        Me.Label5.Anchor = CType(resources.GetObject("Label5.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = CType(resources.GetObject("Label5.AutoSize"), Boolean)
        Me.Label5.BackColor = System.Drawing.Color.Transparent
        Me.Label5.Dock = CType(resources.GetObject("Label5.Dock"), System.Windows.Forms.DockStyle)
        Me.Label5.Enabled = CType(resources.GetObject("Label5.Enabled"), Boolean)
        Me.Label5.Font = CType(resources.GetObject("Label5.Font"), System.Drawing.Font)
        Me.Label5.Image = CType(resources.GetObject("Label5.Image"), System.Drawing.Image)
        Me.Label5.ImageAlign = CType(resources.GetObject("Label5.ImageAlign"), System.Drawing.ContentAlignment)
        Me.Label5.ImageIndex = CType(resources.GetObject("Label5.ImageIndex"), Integer)
        Me.Label5.ImeMode = CType(resources.GetObject("Label5.ImeMode"), System.Windows.Forms.ImeMode)
        Me.Label5.Location = CType(resources.GetObject("Label5.Location"), System.Drawing.Point)
        Me.Label5.Name = "Label5"
        Me.Label5.RightToLeft = CType(resources.GetObject("Label5.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.Label5.Size = CType(resources.GetObject("Label5.Size"), System.Drawing.Size)
        Me.Label5.TabIndex = CType(resources.GetObject("Label5.TabIndex"), Integer)
        Me.Label5.Text = resources.GetString("Label5.Text")
        Me.Label5.TextAlign = CType(resources.GetObject("Label5.TextAlign"), System.Drawing.ContentAlignment)
        Me.Label5.Visible = CType(resources.GetObject("Label5.Visible"), Boolean)
        '
        'pnlTitle
        '
        Me.pnlTitle.AccessibleDescription = resources.GetString("pnlTitle.AccessibleDescription")
        Me.pnlTitle.AccessibleName = resources.GetString("pnlTitle.AccessibleName")
        Me.pnlTitle.Anchor = CType(resources.GetObject("pnlTitle.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.pnlTitle.AutoScroll = CType(resources.GetObject("pnlTitle.AutoScroll"), Boolean)
        Me.pnlTitle.AutoScrollMargin = CType(resources.GetObject("pnlTitle.AutoScrollMargin"), System.Drawing.Size)
        Me.pnlTitle.AutoScrollMinSize = CType(resources.GetObject("pnlTitle.AutoScrollMinSize"), System.Drawing.Size)
        Me.pnlTitle.BackColor = System.Drawing.Color.FromArgb(CType(195, Byte), CType(209, Byte), CType(237, Byte))
        Me.pnlTitle.BackgroundImage = CType(resources.GetObject("pnlTitle.BackgroundImage"), System.Drawing.Image)
        Me.pnlTitle.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlTitle.Controls.Add(Me.Panel1)
        Me.pnlTitle.Controls.Add(Me.PictureBox2)
        Me.pnlTitle.Dock = CType(resources.GetObject("pnlTitle.Dock"), System.Windows.Forms.DockStyle)
        Me.pnlTitle.Enabled = CType(resources.GetObject("pnlTitle.Enabled"), Boolean)
        Me.pnlTitle.Font = CType(resources.GetObject("pnlTitle.Font"), System.Drawing.Font)
        Me.pnlTitle.ImeMode = CType(resources.GetObject("pnlTitle.ImeMode"), System.Windows.Forms.ImeMode)
        Me.pnlTitle.Location = CType(resources.GetObject("pnlTitle.Location"), System.Drawing.Point)
        Me.pnlTitle.Name = "pnlTitle"
        Me.pnlTitle.RightToLeft = CType(resources.GetObject("pnlTitle.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.pnlTitle.Size = CType(resources.GetObject("pnlTitle.Size"), System.Drawing.Size)
        Me.pnlTitle.TabIndex = CType(resources.GetObject("pnlTitle.TabIndex"), Integer)
        Me.pnlTitle.Text = resources.GetString("pnlTitle.Text")
        Me.pnlTitle.Visible = CType(resources.GetObject("pnlTitle.Visible"), Boolean)
        '
        'Panel1
        '
        Me.Panel1.AccessibleDescription = resources.GetString("Panel1.AccessibleDescription")
        Me.Panel1.AccessibleName = resources.GetString("Panel1.AccessibleName")
        Me.Panel1.Anchor = CType(resources.GetObject("Panel1.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.Panel1.AutoScroll = CType(resources.GetObject("Panel1.AutoScroll"), Boolean)
        Me.Panel1.AutoScrollMargin = CType(resources.GetObject("Panel1.AutoScrollMargin"), System.Drawing.Size)
        Me.Panel1.AutoScrollMinSize = CType(resources.GetObject("Panel1.AutoScrollMinSize"), System.Drawing.Size)
        Me.Panel1.BackgroundImage = CType(resources.GetObject("Panel1.BackgroundImage"), System.Drawing.Image)
        Me.Panel1.Controls.Add(Me.lblSubTitle)
        Me.Panel1.Controls.Add(Me.lblTitle)
        Me.Panel1.Dock = CType(resources.GetObject("Panel1.Dock"), System.Windows.Forms.DockStyle)
        Me.Panel1.Enabled = CType(resources.GetObject("Panel1.Enabled"), Boolean)
        Me.Panel1.Font = CType(resources.GetObject("Panel1.Font"), System.Drawing.Font)
        Me.Panel1.ImeMode = CType(resources.GetObject("Panel1.ImeMode"), System.Windows.Forms.ImeMode)
        Me.Panel1.Location = CType(resources.GetObject("Panel1.Location"), System.Drawing.Point)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.RightToLeft = CType(resources.GetObject("Panel1.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.Panel1.Size = CType(resources.GetObject("Panel1.Size"), System.Drawing.Size)
        Me.Panel1.TabIndex = CType(resources.GetObject("Panel1.TabIndex"), Integer)
        Me.Panel1.Text = resources.GetString("Panel1.Text")
        Me.Panel1.Visible = CType(resources.GetObject("Panel1.Visible"), Boolean)
        Me.Panel1.Tag = "IsTopPanel"
        '
        'lblSubTitle
        '
        Me.lblSubTitle.AccessibleDescription = resources.GetString("lblSubTitle.AccessibleDescription")
        Me.lblSubTitle.AccessibleName = resources.GetString("lblSubTitle.AccessibleName")
        Me.lblSubTitle.Anchor = CType(resources.GetObject("lblSubTitle.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.lblSubTitle.AutoSize = CType(resources.GetObject("lblSubTitle.AutoSize"), Boolean)
        Me.lblSubTitle.BackColor = System.Drawing.Color.Transparent
        Me.lblSubTitle.Dock = CType(resources.GetObject("lblSubTitle.Dock"), System.Windows.Forms.DockStyle)
        Me.lblSubTitle.Enabled = CType(resources.GetObject("lblSubTitle.Enabled"), Boolean)
        Me.lblSubTitle.Font = CType(resources.GetObject("lblSubTitle.Font"), System.Drawing.Font)
        Me.lblSubTitle.Image = CType(resources.GetObject("lblSubTitle.Image"), System.Drawing.Image)
        Me.lblSubTitle.ImageAlign = CType(resources.GetObject("lblSubTitle.ImageAlign"), System.Drawing.ContentAlignment)
        Me.lblSubTitle.ImageIndex = CType(resources.GetObject("lblSubTitle.ImageIndex"), Integer)
        Me.lblSubTitle.ImeMode = CType(resources.GetObject("lblSubTitle.ImeMode"), System.Windows.Forms.ImeMode)
        Me.lblSubTitle.Location = CType(resources.GetObject("lblSubTitle.Location"), System.Drawing.Point)
        Me.lblSubTitle.Name = "lblSubTitle"
        Me.lblSubTitle.RightToLeft = CType(resources.GetObject("lblSubTitle.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.lblSubTitle.Size = CType(resources.GetObject("lblSubTitle.Size"), System.Drawing.Size)
        Me.lblSubTitle.TabIndex = CType(resources.GetObject("lblSubTitle.TabIndex"), Integer)
        Me.lblSubTitle.Text = resources.GetString("lblSubTitle.Text")
        Me.lblSubTitle.TextAlign = CType(resources.GetObject("lblSubTitle.TextAlign"), System.Drawing.ContentAlignment)
        Me.lblSubTitle.Visible = CType(resources.GetObject("lblSubTitle.Visible"), Boolean)
        '
        'lblTitle
        '
        Me.lblTitle.AccessibleDescription = resources.GetString("lblTitle.AccessibleDescription")
        Me.lblTitle.AccessibleName = resources.GetString("lblTitle.AccessibleName")
        Me.lblTitle.Anchor = CType(resources.GetObject("lblTitle.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.lblTitle.AutoSize = CType(resources.GetObject("lblTitle.AutoSize"), Boolean)
        Me.lblTitle.BackColor = System.Drawing.Color.Transparent
        Me.lblTitle.Dock = CType(resources.GetObject("lblTitle.Dock"), System.Windows.Forms.DockStyle)
        Me.lblTitle.Enabled = CType(resources.GetObject("lblTitle.Enabled"), Boolean)
        Me.lblTitle.Font = CType(resources.GetObject("lblTitle.Font"), System.Drawing.Font)
        Me.lblTitle.Image = CType(resources.GetObject("lblTitle.Image"), System.Drawing.Image)
        Me.lblTitle.ImageAlign = CType(resources.GetObject("lblTitle.ImageAlign"), System.Drawing.ContentAlignment)
        Me.lblTitle.ImageIndex = CType(resources.GetObject("lblTitle.ImageIndex"), Integer)
        Me.lblTitle.ImeMode = CType(resources.GetObject("lblTitle.ImeMode"), System.Windows.Forms.ImeMode)
        Me.lblTitle.Location = CType(resources.GetObject("lblTitle.Location"), System.Drawing.Point)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.RightToLeft = CType(resources.GetObject("lblTitle.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.lblTitle.Size = CType(resources.GetObject("lblTitle.Size"), System.Drawing.Size)
        Me.lblTitle.TabIndex = CType(resources.GetObject("lblTitle.TabIndex"), Integer)
        Me.lblTitle.Text = resources.GetString("lblTitle.Text")
        Me.lblTitle.TextAlign = CType(resources.GetObject("lblTitle.TextAlign"), System.Drawing.ContentAlignment)
        Me.lblTitle.Visible = CType(resources.GetObject("lblTitle.Visible"), Boolean)
        '
        'PictureBox2
        '
        Me.PictureBox2.AccessibleDescription = resources.GetString("PictureBox2.AccessibleDescription")
        Me.PictureBox2.AccessibleName = resources.GetString("PictureBox2.AccessibleName")
        Me.PictureBox2.Anchor = CType(resources.GetObject("PictureBox2.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.PictureBox2.BackgroundImage = CType(resources.GetObject("PictureBox2.BackgroundImage"), System.Drawing.Image)
        Me.PictureBox2.Dock = CType(resources.GetObject("PictureBox2.Dock"), System.Windows.Forms.DockStyle)
        Me.PictureBox2.Enabled = CType(resources.GetObject("PictureBox2.Enabled"), Boolean)
        Me.PictureBox2.Font = CType(resources.GetObject("PictureBox2.Font"), System.Drawing.Font)
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.ImeMode = CType(resources.GetObject("PictureBox2.ImeMode"), System.Windows.Forms.ImeMode)
        Me.PictureBox2.Location = CType(resources.GetObject("PictureBox2.Location"), System.Drawing.Point)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.RightToLeft = CType(resources.GetObject("PictureBox2.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.PictureBox2.Size = CType(resources.GetObject("PictureBox2.Size"), System.Drawing.Size)
        Me.PictureBox2.SizeMode = CType(resources.GetObject("PictureBox2.SizeMode"), System.Windows.Forms.PictureBoxSizeMode)
        Me.PictureBox2.TabIndex = CType(resources.GetObject("PictureBox2.TabIndex"), Integer)
        Me.PictureBox2.TabStop = False
        Me.PictureBox2.Text = resources.GetString("PictureBox2.Text")
        Me.PictureBox2.Visible = CType(resources.GetObject("PictureBox2.Visible"), Boolean)
        Me.PictureBox2.Tag = "IsTopPanel"
        '
        'lblSelectDocument
        '
        Me.lblSelectDocument.AccessibleDescription = resources.GetString("lblSelectDocument.AccessibleDescription")
        Me.lblSelectDocument.AccessibleName = resources.GetString("lblSelectDocument.AccessibleName")
        Me.lblSelectDocument.Anchor = CType(resources.GetObject("lblSelectDocument.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.lblSelectDocument.AutoSize = CType(resources.GetObject("lblSelectDocument.AutoSize"), Boolean)
        Me.lblSelectDocument.BackColor = System.Drawing.Color.Transparent
        Me.lblSelectDocument.Dock = CType(resources.GetObject("lblSelectDocument.Dock"), System.Windows.Forms.DockStyle)
        Me.lblSelectDocument.Enabled = CType(resources.GetObject("lblSelectDocument.Enabled"), Boolean)
        Me.lblSelectDocument.Font = CType(resources.GetObject("lblSelectDocument.Font"), System.Drawing.Font)
        Me.lblSelectDocument.Image = CType(resources.GetObject("lblSelectDocument.Image"), System.Drawing.Image)
        Me.lblSelectDocument.ImageAlign = CType(resources.GetObject("lblSelectDocument.ImageAlign"), System.Drawing.ContentAlignment)
        Me.lblSelectDocument.ImageIndex = CType(resources.GetObject("lblSelectDocument.ImageIndex"), Integer)
        Me.lblSelectDocument.ImeMode = CType(resources.GetObject("lblSelectDocument.ImeMode"), System.Windows.Forms.ImeMode)
        Me.lblSelectDocument.Location = CType(resources.GetObject("lblSelectDocument.Location"), System.Drawing.Point)
        Me.lblSelectDocument.Name = "lblSelectDocument"
        Me.lblSelectDocument.RightToLeft = CType(resources.GetObject("lblSelectDocument.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.lblSelectDocument.Size = CType(resources.GetObject("lblSelectDocument.Size"), System.Drawing.Size)
        Me.lblSelectDocument.TabIndex = CType(resources.GetObject("lblSelectDocument.TabIndex"), Integer)
        Me.lblSelectDocument.Text = resources.GetString("lblSelectDocument.Text")
        Me.lblSelectDocument.TextAlign = CType(resources.GetObject("lblSelectDocument.TextAlign"), System.Drawing.ContentAlignment)
        Me.lblSelectDocument.Visible = CType(resources.GetObject("lblSelectDocument.Visible"), Boolean)
        '
        'pnlStep4
        '
        Me.pnlStep4.AccessibleDescription = resources.GetString("pnlStep4.AccessibleDescription")
        Me.pnlStep4.AccessibleName = resources.GetString("pnlStep4.AccessibleName")
        Me.pnlStep4.Anchor = CType(resources.GetObject("pnlStep4.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.pnlStep4.AutoScroll = CType(resources.GetObject("pnlStep4.AutoScroll"), Boolean)
        Me.pnlStep4.AutoScrollMargin = CType(resources.GetObject("pnlStep4.AutoScrollMargin"), System.Drawing.Size)
        Me.pnlStep4.AutoScrollMinSize = CType(resources.GetObject("pnlStep4.AutoScrollMinSize"), System.Drawing.Size)
        Me.pnlStep4.BackgroundImage = CType(resources.GetObject("pnlStep4.BackgroundImage"), System.Drawing.Image)
        Me.pnlStep4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlStep4.Controls.Add(Me.chkBlob)
        Me.pnlStep4.Controls.Add(Me.lblSelectBlob)
        Me.pnlStep4.Dock = CType(resources.GetObject("pnlStep4.Dock"), System.Windows.Forms.DockStyle)
        Me.pnlStep4.Enabled = CType(resources.GetObject("pnlStep4.Enabled"), Boolean)
        Me.pnlStep4.Font = CType(resources.GetObject("pnlStep4.Font"), System.Drawing.Font)
        Me.pnlStep4.ImeMode = CType(resources.GetObject("pnlStep4.ImeMode"), System.Windows.Forms.ImeMode)
        Me.pnlStep4.Location = CType(resources.GetObject("pnlStep4.Location"), System.Drawing.Point)
        Me.pnlStep4.Name = "pnlStep4"
        Me.pnlStep4.RightToLeft = CType(resources.GetObject("pnlStep4.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.pnlStep4.Size = CType(resources.GetObject("pnlStep4.Size"), System.Drawing.Size)
        Me.pnlStep4.TabIndex = CType(resources.GetObject("pnlStep4.TabIndex"), Integer)
        Me.pnlStep4.Text = resources.GetString("pnlStep4.Text")
        Me.pnlStep4.Visible = CType(resources.GetObject("pnlStep4.Visible"), Boolean)
        '
        'chkBlob
        '
        Me.chkBlob.AccessibleDescription = resources.GetString("chkBlob.AccessibleDescription")
        Me.chkBlob.AccessibleName = resources.GetString("chkBlob.AccessibleName")
        Me.chkBlob.Anchor = CType(resources.GetObject("chkBlob.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.chkBlob.BackgroundImage = CType(resources.GetObject("chkBlob.BackgroundImage"), System.Drawing.Image)
        Me.chkBlob.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.chkBlob.CheckOnClick = True
        Me.chkBlob.ColumnWidth = CType(resources.GetObject("chkBlob.ColumnWidth"), Integer)
        Me.chkBlob.DisplayMember = "SUBJECT2"
        Me.chkBlob.Dock = CType(resources.GetObject("chkBlob.Dock"), System.Windows.Forms.DockStyle)
        Me.chkBlob.Enabled = CType(resources.GetObject("chkBlob.Enabled"), Boolean)
        Me.chkBlob.Font = CType(resources.GetObject("chkBlob.Font"), System.Drawing.Font)
        Me.chkBlob.HorizontalExtent = CType(resources.GetObject("chkBlob.HorizontalExtent"), Integer)
        Me.chkBlob.HorizontalScrollbar = CType(resources.GetObject("chkBlob.HorizontalScrollbar"), Boolean)
        Me.chkBlob.ImeMode = CType(resources.GetObject("chkBlob.ImeMode"), System.Windows.Forms.ImeMode)
        Me.chkBlob.IntegralHeight = CType(resources.GetObject("chkBlob.IntegralHeight"), Boolean)
        Me.chkBlob.Location = CType(resources.GetObject("chkBlob.Location"), System.Drawing.Point)
        Me.chkBlob.Name = "chkBlob"
        Me.chkBlob.RightToLeft = CType(resources.GetObject("chkBlob.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.chkBlob.ScrollAlwaysVisible = CType(resources.GetObject("chkBlob.ScrollAlwaysVisible"), Boolean)
        Me.chkBlob.Size = CType(resources.GetObject("chkBlob.Size"), System.Drawing.Size)
        Me.chkBlob.TabIndex = CType(resources.GetObject("chkBlob.TabIndex"), Integer)
        Me.chkBlob.ThreeDCheckBoxes = True
        Me.chkBlob.ValueMember = "ITEM_KEY"
        Me.chkBlob.Visible = CType(resources.GetObject("chkBlob.Visible"), Boolean)
        '
        'lblSelectBlob
        '
        Me.lblSelectBlob.AccessibleDescription = resources.GetString("lblSelectBlob.AccessibleDescription")
        Me.lblSelectBlob.AccessibleName = resources.GetString("lblSelectBlob.AccessibleName")
        Me.lblSelectBlob.Anchor = CType(resources.GetObject("lblSelectBlob.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.lblSelectBlob.AutoSize = CType(resources.GetObject("lblSelectBlob.AutoSize"), Boolean)
        Me.lblSelectBlob.BackColor = System.Drawing.Color.Transparent
        Me.lblSelectBlob.Dock = CType(resources.GetObject("lblSelectBlob.Dock"), System.Windows.Forms.DockStyle)
        Me.lblSelectBlob.Enabled = CType(resources.GetObject("lblSelectBlob.Enabled"), Boolean)
        Me.lblSelectBlob.Font = CType(resources.GetObject("lblSelectBlob.Font"), System.Drawing.Font)
        Me.lblSelectBlob.Image = CType(resources.GetObject("lblSelectBlob.Image"), System.Drawing.Image)
        Me.lblSelectBlob.ImageAlign = CType(resources.GetObject("lblSelectBlob.ImageAlign"), System.Drawing.ContentAlignment)
        Me.lblSelectBlob.ImageIndex = CType(resources.GetObject("lblSelectBlob.ImageIndex"), Integer)
        Me.lblSelectBlob.ImeMode = CType(resources.GetObject("lblSelectBlob.ImeMode"), System.Windows.Forms.ImeMode)
        Me.lblSelectBlob.Location = CType(resources.GetObject("lblSelectBlob.Location"), System.Drawing.Point)
        Me.lblSelectBlob.Name = "lblSelectBlob"
        Me.lblSelectBlob.RightToLeft = CType(resources.GetObject("lblSelectBlob.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.lblSelectBlob.Size = CType(resources.GetObject("lblSelectBlob.Size"), System.Drawing.Size)
        Me.lblSelectBlob.TabIndex = CType(resources.GetObject("lblSelectBlob.TabIndex"), Integer)
        Me.lblSelectBlob.Text = resources.GetString("lblSelectBlob.Text")
        Me.lblSelectBlob.TextAlign = CType(resources.GetObject("lblSelectBlob.TextAlign"), System.Drawing.ContentAlignment)
        Me.lblSelectBlob.Visible = CType(resources.GetObject("lblSelectBlob.Visible"), Boolean)
        '
        'lblEnvironment
        '
        Me.lblEnvironment.AccessibleDescription = resources.GetString("lblEnvironment.AccessibleDescription")
        Me.lblEnvironment.AccessibleName = resources.GetString("lblEnvironment.AccessibleName")
        Me.lblEnvironment.Anchor = CType(resources.GetObject("lblEnvironment.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.lblEnvironment.AutoSize = CType(resources.GetObject("lblEnvironment.AutoSize"), Boolean)
        Me.lblEnvironment.Dock = CType(resources.GetObject("lblEnvironment.Dock"), System.Windows.Forms.DockStyle)
        Me.lblEnvironment.Enabled = CType(resources.GetObject("lblEnvironment.Enabled"), Boolean)
        Me.lblEnvironment.Font = CType(resources.GetObject("lblEnvironment.Font"), System.Drawing.Font)
        Me.lblEnvironment.Image = CType(resources.GetObject("lblEnvironment.Image"), System.Drawing.Image)
        Me.lblEnvironment.ImageAlign = CType(resources.GetObject("lblEnvironment.ImageAlign"), System.Drawing.ContentAlignment)
        Me.lblEnvironment.ImageIndex = CType(resources.GetObject("lblEnvironment.ImageIndex"), Integer)
        Me.lblEnvironment.ImeMode = CType(resources.GetObject("lblEnvironment.ImeMode"), System.Windows.Forms.ImeMode)
        Me.lblEnvironment.Location = CType(resources.GetObject("lblEnvironment.Location"), System.Drawing.Point)
        Me.lblEnvironment.Name = "lblEnvironment"
        Me.lblEnvironment.RightToLeft = CType(resources.GetObject("lblEnvironment.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.lblEnvironment.Size = CType(resources.GetObject("lblEnvironment.Size"), System.Drawing.Size)
        Me.lblEnvironment.TabIndex = CType(resources.GetObject("lblEnvironment.TabIndex"), Integer)
        Me.lblEnvironment.Text = resources.GetString("lblEnvironment.Text")
        Me.lblEnvironment.TextAlign = CType(resources.GetObject("lblEnvironment.TextAlign"), System.Drawing.ContentAlignment)
        Me.lblEnvironment.Visible = CType(resources.GetObject("lblEnvironment.Visible"), Boolean)
        '
        'cmbEnvironments
        '
        Me.cmbEnvironments.AccessibleDescription = resources.GetString("cmbEnvironments.AccessibleDescription")
        Me.cmbEnvironments.AccessibleName = resources.GetString("cmbEnvironments.AccessibleName")
        Me.cmbEnvironments.Anchor = CType(resources.GetObject("cmbEnvironments.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.cmbEnvironments.BackgroundImage = CType(resources.GetObject("cmbEnvironments.BackgroundImage"), System.Drawing.Image)
        Me.cmbEnvironments.Dock = CType(resources.GetObject("cmbEnvironments.Dock"), System.Windows.Forms.DockStyle)
        Me.cmbEnvironments.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEnvironments.Enabled = CType(resources.GetObject("cmbEnvironments.Enabled"), Boolean)
        Me.cmbEnvironments.Font = CType(resources.GetObject("cmbEnvironments.Font"), System.Drawing.Font)
        Me.cmbEnvironments.ImeMode = CType(resources.GetObject("cmbEnvironments.ImeMode"), System.Windows.Forms.ImeMode)
        Me.cmbEnvironments.IntegralHeight = CType(resources.GetObject("cmbEnvironments.IntegralHeight"), Boolean)
        Me.cmbEnvironments.ItemHeight = CType(resources.GetObject("cmbEnvironments.ItemHeight"), Integer)
        Me.cmbEnvironments.Location = CType(resources.GetObject("cmbEnvironments.Location"), System.Drawing.Point)
        Me.cmbEnvironments.MaxDropDownItems = CType(resources.GetObject("cmbEnvironments.MaxDropDownItems"), Integer)
        Me.cmbEnvironments.MaxLength = CType(resources.GetObject("cmbEnvironments.MaxLength"), Integer)
        Me.cmbEnvironments.Name = "cmbEnvironments"
        Me.cmbEnvironments.RightToLeft = CType(resources.GetObject("cmbEnvironments.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.cmbEnvironments.Size = CType(resources.GetObject("cmbEnvironments.Size"), System.Drawing.Size)
        Me.cmbEnvironments.TabIndex = CType(resources.GetObject("cmbEnvironments.TabIndex"), Integer)
        Me.cmbEnvironments.Text = resources.GetString("cmbEnvironments.Text")
        Me.cmbEnvironments.Visible = CType(resources.GetObject("cmbEnvironments.Visible"), Boolean)
        '
        'frmSelectFile
        '
        Me.AcceptButton = Me.btnNext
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
        Me.Controls.Add(Me.pnlWizard)
        Me.Controls.Add(Me.pnlTitle)
        Me.Controls.Add(Me.pnlStep2)
        Me.Controls.Add(Me.btnPrev)
        Me.Controls.Add(Me.btnNext)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.pnlStep1)
        Me.Controls.Add(Me.pnlStep4)
        Me.Enabled = CType(resources.GetObject("$this.Enabled"), Boolean)
        Me.Font = CType(resources.GetObject("$this.Font"), System.Drawing.Font)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.ImeMode = CType(resources.GetObject("$this.ImeMode"), System.Windows.Forms.ImeMode)
        Me.Location = CType(resources.GetObject("$this.Location"), System.Drawing.Point)
        Me.MaximizeBox = False
        Me.MaximumSize = CType(resources.GetObject("$this.MaximumSize"), System.Drawing.Size)
        Me.MinimizeBox = False
        Me.MinimumSize = CType(resources.GetObject("$this.MinimumSize"), System.Drawing.Size)
        Me.Name = "frmSelectFile"
        Me.RightToLeft = CType(resources.GetObject("$this.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.ShowInTaskbar = False
        Me.StartPosition = CType(resources.GetObject("$this.StartPosition"), System.Windows.Forms.FormStartPosition)
        Me.Text = resources.GetString("$this.Text")
        Me.TransparencyKey = System.Drawing.Color.DarkRed
        Me.pnlWizard.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.pnlStep1.ResumeLayout(False)
        Me.pnlStep2.ResumeLayout(False)
        Me.pnlTitle.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.pnlStep4.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
