Partial Public Class frmSaveFile
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmSaveFile))
        Me.pnlWizard = New System.Windows.Forms.Panel
        Me.btnComputer = New System.Windows.Forms.Button
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.lblUser = New System.Windows.Forms.Label
        Me.llblRelogin = New System.Windows.Forms.LinkLabel
        Me.lblReLogon = New System.Windows.Forms.Label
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
        Me.lblSaveComponents = New System.Windows.Forms.Label
        Me.rdbCompleteMsg = New System.Windows.Forms.RadioButton
        Me.rdbAttachments = New System.Windows.Forms.RadioButton
        Me.chkAttachments = New System.Windows.Forms.CheckedListBox
        Me.lblSelectType = New System.Windows.Forms.Label
        Me.rdbNewItem = New System.Windows.Forms.RadioButton
        Me.rdbSelectItem = New System.Windows.Forms.RadioButton
        Me.pnlTitle = New System.Windows.Forms.Panel
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.lblSubTitle = New System.Windows.Forms.Label
        Me.lblTitle = New System.Windows.Forms.Label
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.pnlMerge1 = New System.Windows.Forms.Panel
        Me.cmbTemplates = New System.Windows.Forms.ComboBox
        Me.rdbNoMerge = New System.Windows.Forms.RadioButton
        Me.lblMergeIntro = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.rdbMerge = New System.Windows.Forms.RadioButton
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.pnlStepTypeSelect = New System.Windows.Forms.Panel
        Me.pnlAttachments = New System.Windows.Forms.Panel
        Me.DeleteMailCheckBox = New System.Windows.Forms.CheckBox
        Me.pnlLinkType = New System.Windows.Forms.Panel
        Me.rdbNewItems = New System.Windows.Forms.RadioButton
        Me.HierarchicalBookSelector = New FenbeTra.HierarchicalBookSelector
        Me.pnlStepSelectItem = New System.Windows.Forms.Panel
        Me.lblSelectDocument = New System.Windows.Forms.Label
        Me.oSelectLinkDocs = New FenbeTra.SelectRelItemControl
        Me.oSelectRelItem = New FenbeTra.SelectRelItemControl
        Me.pnlSaveItem = New System.Windows.Forms.Panel
        Me.Form = New FenbeTra.FormControl
        Me.pnlStepFilter = New System.Windows.Forms.Panel
        Me.lblFilterIntro = New System.Windows.Forms.Label
        Me.lstFormCombo = New System.Windows.Forms.ListBox
        Me.lblEnvironment = New System.Windows.Forms.Label
        Me.cmbEnvironments = New System.Windows.Forms.ComboBox
        Me.pnlWizard.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.pnlStep1.SuspendLayout()
        Me.pnlTitle.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.pnlMerge1.SuspendLayout()
        Me.pnlStepTypeSelect.SuspendLayout()
        Me.pnlAttachments.SuspendLayout()
        Me.pnlLinkType.SuspendLayout()
        Me.pnlStepSelectItem.SuspendLayout()
        Me.pnlSaveItem.SuspendLayout()
        Me.pnlStepFilter.SuspendLayout()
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
        Me.pnlWizard.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(243, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.pnlWizard.BackgroundImage = CType(resources.GetObject("pnlWizard.BackgroundImage"), System.Drawing.Image)
        Me.pnlWizard.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlWizard.Controls.Add(Me.cmbEnvironments)
        Me.pnlWizard.Controls.Add(Me.lblEnvironment)
        Me.pnlWizard.Controls.Add(Me.btnComputer)
        Me.pnlWizard.Controls.Add(Me.Panel2)
        Me.pnlWizard.Controls.Add(Me.lblUser)
        Me.pnlWizard.Controls.Add(Me.llblRelogin)
        Me.pnlWizard.Controls.Add(Me.lblReLogon)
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
        'btnComputer
        '
        Me.btnComputer.AccessibleDescription = resources.GetString("btnComputer.AccessibleDescription")
        Me.btnComputer.AccessibleName = resources.GetString("btnComputer.AccessibleName")
        Me.btnComputer.Anchor = CType(resources.GetObject("btnComputer.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.btnComputer.BackColor = System.Drawing.Color.FromArgb(CType(CType(213, Byte), Integer), CType(CType(221, Byte), Integer), CType(CType(235, Byte), Integer))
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
        'Panel2
        '
        Me.Panel2.AccessibleDescription = resources.GetString("Panel2.AccessibleDescription")
        Me.Panel2.AccessibleName = resources.GetString("Panel2.AccessibleName")
        Me.Panel2.Anchor = CType(resources.GetObject("Panel2.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.Panel2.AutoScroll = CType(resources.GetObject("Panel2.AutoScroll"), Boolean)
        Me.Panel2.AutoScrollMargin = CType(resources.GetObject("Panel2.AutoScrollMargin"), System.Drawing.Size)
        Me.Panel2.AutoScrollMinSize = CType(resources.GetObject("Panel2.AutoScrollMinSize"), System.Drawing.Size)
        Me.Panel2.BackColor = System.Drawing.Color.FromArgb(CType(CType(84, Byte), Integer), CType(CType(179, Byte), Integer), CType(CType(222, Byte), Integer))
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
        Me.pnlStep1.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(243, Byte), Integer), CType(CType(250, Byte), Integer))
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
        'lblSaveComponents
        '
        Me.lblSaveComponents.AccessibleDescription = resources.GetString("lblSaveComponents.AccessibleDescription")
        Me.lblSaveComponents.AccessibleName = resources.GetString("lblSaveComponents.AccessibleName")
        Me.lblSaveComponents.Anchor = CType(resources.GetObject("lblSaveComponents.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.lblSaveComponents.AutoSize = CType(resources.GetObject("lblSaveComponents.AutoSize"), Boolean)
        Me.lblSaveComponents.BackColor = System.Drawing.Color.Transparent
        Me.lblSaveComponents.Dock = CType(resources.GetObject("lblSaveComponents.Dock"), System.Windows.Forms.DockStyle)
        Me.lblSaveComponents.Enabled = CType(resources.GetObject("lblSaveComponents.Enabled"), Boolean)
        Me.lblSaveComponents.Font = CType(resources.GetObject("lblSaveComponents.Font"), System.Drawing.Font)
        Me.lblSaveComponents.Image = CType(resources.GetObject("lblSaveComponents.Image"), System.Drawing.Image)
        Me.lblSaveComponents.ImageAlign = CType(resources.GetObject("lblSaveComponents.ImageAlign"), System.Drawing.ContentAlignment)
        Me.lblSaveComponents.ImageIndex = CType(resources.GetObject("lblSaveComponents.ImageIndex"), Integer)
        Me.lblSaveComponents.ImeMode = CType(resources.GetObject("lblSaveComponents.ImeMode"), System.Windows.Forms.ImeMode)
        Me.lblSaveComponents.Location = CType(resources.GetObject("lblSaveComponents.Location"), System.Drawing.Point)
        Me.lblSaveComponents.Name = "lblSaveComponents"
        Me.lblSaveComponents.RightToLeft = CType(resources.GetObject("lblSaveComponents.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.lblSaveComponents.Size = CType(resources.GetObject("lblSaveComponents.Size"), System.Drawing.Size)
        Me.lblSaveComponents.TabIndex = CType(resources.GetObject("lblSaveComponents.TabIndex"), Integer)
        Me.lblSaveComponents.Text = resources.GetString("lblSaveComponents.Text")
        Me.lblSaveComponents.TextAlign = CType(resources.GetObject("lblSaveComponents.TextAlign"), System.Drawing.ContentAlignment)
        Me.lblSaveComponents.Visible = CType(resources.GetObject("lblSaveComponents.Visible"), Boolean)
        '
        'rdbCompleteMsg
        '
        Me.rdbCompleteMsg.AccessibleDescription = resources.GetString("rdbCompleteMsg.AccessibleDescription")
        Me.rdbCompleteMsg.AccessibleName = resources.GetString("rdbCompleteMsg.AccessibleName")
        Me.rdbCompleteMsg.Anchor = CType(resources.GetObject("rdbCompleteMsg.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.rdbCompleteMsg.Appearance = CType(resources.GetObject("rdbCompleteMsg.Appearance"), System.Windows.Forms.Appearance)
        Me.rdbCompleteMsg.BackColor = System.Drawing.Color.Transparent
        Me.rdbCompleteMsg.BackgroundImage = CType(resources.GetObject("rdbCompleteMsg.BackgroundImage"), System.Drawing.Image)
        Me.rdbCompleteMsg.CheckAlign = CType(resources.GetObject("rdbCompleteMsg.CheckAlign"), System.Drawing.ContentAlignment)
        Me.rdbCompleteMsg.Checked = True
        Me.rdbCompleteMsg.Dock = CType(resources.GetObject("rdbCompleteMsg.Dock"), System.Windows.Forms.DockStyle)
        Me.rdbCompleteMsg.Enabled = CType(resources.GetObject("rdbCompleteMsg.Enabled"), Boolean)
        Me.rdbCompleteMsg.FlatStyle = CType(resources.GetObject("rdbCompleteMsg.FlatStyle"), System.Windows.Forms.FlatStyle)
        Me.rdbCompleteMsg.Font = CType(resources.GetObject("rdbCompleteMsg.Font"), System.Drawing.Font)
        Me.rdbCompleteMsg.Image = CType(resources.GetObject("rdbCompleteMsg.Image"), System.Drawing.Image)
        Me.rdbCompleteMsg.ImageAlign = CType(resources.GetObject("rdbCompleteMsg.ImageAlign"), System.Drawing.ContentAlignment)
        Me.rdbCompleteMsg.ImageIndex = CType(resources.GetObject("rdbCompleteMsg.ImageIndex"), Integer)
        Me.rdbCompleteMsg.ImeMode = CType(resources.GetObject("rdbCompleteMsg.ImeMode"), System.Windows.Forms.ImeMode)
        Me.rdbCompleteMsg.Location = CType(resources.GetObject("rdbCompleteMsg.Location"), System.Drawing.Point)
        Me.rdbCompleteMsg.Name = "rdbCompleteMsg"
        Me.rdbCompleteMsg.RightToLeft = CType(resources.GetObject("rdbCompleteMsg.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.rdbCompleteMsg.Size = CType(resources.GetObject("rdbCompleteMsg.Size"), System.Drawing.Size)
        Me.rdbCompleteMsg.TabIndex = CType(resources.GetObject("rdbCompleteMsg.TabIndex"), Integer)
        Me.rdbCompleteMsg.TabStop = True
        Me.rdbCompleteMsg.Text = resources.GetString("rdbCompleteMsg.Text")
        Me.rdbCompleteMsg.TextAlign = CType(resources.GetObject("rdbCompleteMsg.TextAlign"), System.Drawing.ContentAlignment)
        Me.rdbCompleteMsg.Visible = CType(resources.GetObject("rdbCompleteMsg.Visible"), Boolean)
        '
        'rdbAttachments
        '
        Me.rdbAttachments.AccessibleDescription = resources.GetString("rdbAttachments.AccessibleDescription")
        Me.rdbAttachments.AccessibleName = resources.GetString("rdbAttachments.AccessibleName")
        Me.rdbAttachments.Anchor = CType(resources.GetObject("rdbAttachments.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.rdbAttachments.Appearance = CType(resources.GetObject("rdbAttachments.Appearance"), System.Windows.Forms.Appearance)
        Me.rdbAttachments.BackColor = System.Drawing.Color.Transparent
        Me.rdbAttachments.BackgroundImage = CType(resources.GetObject("rdbAttachments.BackgroundImage"), System.Drawing.Image)
        Me.rdbAttachments.CheckAlign = CType(resources.GetObject("rdbAttachments.CheckAlign"), System.Drawing.ContentAlignment)
        Me.rdbAttachments.Dock = CType(resources.GetObject("rdbAttachments.Dock"), System.Windows.Forms.DockStyle)
        Me.rdbAttachments.Enabled = CType(resources.GetObject("rdbAttachments.Enabled"), Boolean)
        Me.rdbAttachments.FlatStyle = CType(resources.GetObject("rdbAttachments.FlatStyle"), System.Windows.Forms.FlatStyle)
        Me.rdbAttachments.Font = CType(resources.GetObject("rdbAttachments.Font"), System.Drawing.Font)
        Me.rdbAttachments.Image = CType(resources.GetObject("rdbAttachments.Image"), System.Drawing.Image)
        Me.rdbAttachments.ImageAlign = CType(resources.GetObject("rdbAttachments.ImageAlign"), System.Drawing.ContentAlignment)
        Me.rdbAttachments.ImageIndex = CType(resources.GetObject("rdbAttachments.ImageIndex"), Integer)
        Me.rdbAttachments.ImeMode = CType(resources.GetObject("rdbAttachments.ImeMode"), System.Windows.Forms.ImeMode)
        Me.rdbAttachments.Location = CType(resources.GetObject("rdbAttachments.Location"), System.Drawing.Point)
        Me.rdbAttachments.Name = "rdbAttachments"
        Me.rdbAttachments.RightToLeft = CType(resources.GetObject("rdbAttachments.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.rdbAttachments.Size = CType(resources.GetObject("rdbAttachments.Size"), System.Drawing.Size)
        Me.rdbAttachments.TabIndex = CType(resources.GetObject("rdbAttachments.TabIndex"), Integer)
        Me.rdbAttachments.Text = resources.GetString("rdbAttachments.Text")
        Me.rdbAttachments.TextAlign = CType(resources.GetObject("rdbAttachments.TextAlign"), System.Drawing.ContentAlignment)
        Me.rdbAttachments.Visible = CType(resources.GetObject("rdbAttachments.Visible"), Boolean)
        '
        'chkAttachments
        '
        Me.chkAttachments.AccessibleDescription = resources.GetString("chkAttachments.AccessibleDescription")
        Me.chkAttachments.AccessibleName = resources.GetString("chkAttachments.AccessibleName")
        Me.chkAttachments.Anchor = CType(resources.GetObject("chkAttachments.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.chkAttachments.BackgroundImage = CType(resources.GetObject("chkAttachments.BackgroundImage"), System.Drawing.Image)
        Me.chkAttachments.CheckOnClick = True
        Me.chkAttachments.ColumnWidth = CType(resources.GetObject("chkAttachments.ColumnWidth"), Integer)
        Me.chkAttachments.Dock = CType(resources.GetObject("chkAttachments.Dock"), System.Windows.Forms.DockStyle)
        Me.chkAttachments.Enabled = CType(resources.GetObject("chkAttachments.Enabled"), Boolean)
        Me.chkAttachments.Font = CType(resources.GetObject("chkAttachments.Font"), System.Drawing.Font)
        Me.chkAttachments.HorizontalExtent = CType(resources.GetObject("chkAttachments.HorizontalExtent"), Integer)
        Me.chkAttachments.HorizontalScrollbar = CType(resources.GetObject("chkAttachments.HorizontalScrollbar"), Boolean)
        Me.chkAttachments.ImeMode = CType(resources.GetObject("chkAttachments.ImeMode"), System.Windows.Forms.ImeMode)
        Me.chkAttachments.IntegralHeight = CType(resources.GetObject("chkAttachments.IntegralHeight"), Boolean)
        Me.chkAttachments.Location = CType(resources.GetObject("chkAttachments.Location"), System.Drawing.Point)
        Me.chkAttachments.Name = "chkAttachments"
        Me.chkAttachments.RightToLeft = CType(resources.GetObject("chkAttachments.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.chkAttachments.ScrollAlwaysVisible = CType(resources.GetObject("chkAttachments.ScrollAlwaysVisible"), Boolean)
        Me.chkAttachments.Size = CType(resources.GetObject("chkAttachments.Size"), System.Drawing.Size)
        Me.chkAttachments.TabIndex = CType(resources.GetObject("chkAttachments.TabIndex"), Integer)
        Me.chkAttachments.Visible = CType(resources.GetObject("chkAttachments.Visible"), Boolean)
        '
        'lblSelectType
        '
        Me.lblSelectType.AccessibleDescription = resources.GetString("lblSelectType.AccessibleDescription")
        Me.lblSelectType.AccessibleName = resources.GetString("lblSelectType.AccessibleName")
        Me.lblSelectType.Anchor = CType(resources.GetObject("lblSelectType.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.lblSelectType.AutoSize = CType(resources.GetObject("lblSelectType.AutoSize"), Boolean)
        Me.lblSelectType.BackColor = System.Drawing.Color.Transparent
        Me.lblSelectType.Dock = CType(resources.GetObject("lblSelectType.Dock"), System.Windows.Forms.DockStyle)
        Me.lblSelectType.Enabled = CType(resources.GetObject("lblSelectType.Enabled"), Boolean)
        Me.lblSelectType.Font = CType(resources.GetObject("lblSelectType.Font"), System.Drawing.Font)
        Me.lblSelectType.Image = CType(resources.GetObject("lblSelectType.Image"), System.Drawing.Image)
        Me.lblSelectType.ImageAlign = CType(resources.GetObject("lblSelectType.ImageAlign"), System.Drawing.ContentAlignment)
        Me.lblSelectType.ImageIndex = CType(resources.GetObject("lblSelectType.ImageIndex"), Integer)
        Me.lblSelectType.ImeMode = CType(resources.GetObject("lblSelectType.ImeMode"), System.Windows.Forms.ImeMode)
        Me.lblSelectType.Location = CType(resources.GetObject("lblSelectType.Location"), System.Drawing.Point)
        Me.lblSelectType.Name = "lblSelectType"
        Me.lblSelectType.RightToLeft = CType(resources.GetObject("lblSelectType.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.lblSelectType.Size = CType(resources.GetObject("lblSelectType.Size"), System.Drawing.Size)
        Me.lblSelectType.TabIndex = CType(resources.GetObject("lblSelectType.TabIndex"), Integer)
        Me.lblSelectType.Text = resources.GetString("lblSelectType.Text")
        Me.lblSelectType.TextAlign = CType(resources.GetObject("lblSelectType.TextAlign"), System.Drawing.ContentAlignment)
        Me.lblSelectType.Visible = CType(resources.GetObject("lblSelectType.Visible"), Boolean)
        '
        'rdbNewItem
        '
        Me.rdbNewItem.AccessibleDescription = resources.GetString("rdbNewItem.AccessibleDescription")
        Me.rdbNewItem.AccessibleName = resources.GetString("rdbNewItem.AccessibleName")
        Me.rdbNewItem.Anchor = CType(resources.GetObject("rdbNewItem.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.rdbNewItem.Appearance = CType(resources.GetObject("rdbNewItem.Appearance"), System.Windows.Forms.Appearance)
        Me.rdbNewItem.BackColor = System.Drawing.Color.Transparent
        Me.rdbNewItem.BackgroundImage = CType(resources.GetObject("rdbNewItem.BackgroundImage"), System.Drawing.Image)
        Me.rdbNewItem.CheckAlign = CType(resources.GetObject("rdbNewItem.CheckAlign"), System.Drawing.ContentAlignment)
        Me.rdbNewItem.Dock = CType(resources.GetObject("rdbNewItem.Dock"), System.Windows.Forms.DockStyle)
        Me.rdbNewItem.Enabled = CType(resources.GetObject("rdbNewItem.Enabled"), Boolean)
        Me.rdbNewItem.FlatStyle = CType(resources.GetObject("rdbNewItem.FlatStyle"), System.Windows.Forms.FlatStyle)
        Me.rdbNewItem.Font = CType(resources.GetObject("rdbNewItem.Font"), System.Drawing.Font)
        Me.rdbNewItem.Image = CType(resources.GetObject("rdbNewItem.Image"), System.Drawing.Image)
        Me.rdbNewItem.ImageAlign = CType(resources.GetObject("rdbNewItem.ImageAlign"), System.Drawing.ContentAlignment)
        Me.rdbNewItem.ImageIndex = CType(resources.GetObject("rdbNewItem.ImageIndex"), Integer)
        Me.rdbNewItem.ImeMode = CType(resources.GetObject("rdbNewItem.ImeMode"), System.Windows.Forms.ImeMode)
        Me.rdbNewItem.Location = CType(resources.GetObject("rdbNewItem.Location"), System.Drawing.Point)
        Me.rdbNewItem.Name = "rdbNewItem"
        Me.rdbNewItem.RightToLeft = CType(resources.GetObject("rdbNewItem.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.rdbNewItem.Size = CType(resources.GetObject("rdbNewItem.Size"), System.Drawing.Size)
        Me.rdbNewItem.TabIndex = CType(resources.GetObject("rdbNewItem.TabIndex"), Integer)
        Me.rdbNewItem.Text = resources.GetString("rdbNewItem.Text")
        Me.rdbNewItem.TextAlign = CType(resources.GetObject("rdbNewItem.TextAlign"), System.Drawing.ContentAlignment)
        Me.rdbNewItem.Visible = CType(resources.GetObject("rdbNewItem.Visible"), Boolean)
        '
        'rdbSelectItem
        '
        Me.rdbSelectItem.AccessibleDescription = resources.GetString("rdbSelectItem.AccessibleDescription")
        Me.rdbSelectItem.AccessibleName = resources.GetString("rdbSelectItem.AccessibleName")
        Me.rdbSelectItem.Anchor = CType(resources.GetObject("rdbSelectItem.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.rdbSelectItem.Appearance = CType(resources.GetObject("rdbSelectItem.Appearance"), System.Windows.Forms.Appearance)
        Me.rdbSelectItem.BackColor = System.Drawing.Color.Transparent
        Me.rdbSelectItem.BackgroundImage = CType(resources.GetObject("rdbSelectItem.BackgroundImage"), System.Drawing.Image)
        Me.rdbSelectItem.CheckAlign = CType(resources.GetObject("rdbSelectItem.CheckAlign"), System.Drawing.ContentAlignment)
        Me.rdbSelectItem.Dock = CType(resources.GetObject("rdbSelectItem.Dock"), System.Windows.Forms.DockStyle)
        Me.rdbSelectItem.Enabled = CType(resources.GetObject("rdbSelectItem.Enabled"), Boolean)
        Me.rdbSelectItem.FlatStyle = CType(resources.GetObject("rdbSelectItem.FlatStyle"), System.Windows.Forms.FlatStyle)
        Me.rdbSelectItem.Font = CType(resources.GetObject("rdbSelectItem.Font"), System.Drawing.Font)
        Me.rdbSelectItem.Image = CType(resources.GetObject("rdbSelectItem.Image"), System.Drawing.Image)
        Me.rdbSelectItem.ImageAlign = CType(resources.GetObject("rdbSelectItem.ImageAlign"), System.Drawing.ContentAlignment)
        Me.rdbSelectItem.ImageIndex = CType(resources.GetObject("rdbSelectItem.ImageIndex"), Integer)
        Me.rdbSelectItem.ImeMode = CType(resources.GetObject("rdbSelectItem.ImeMode"), System.Windows.Forms.ImeMode)
        Me.rdbSelectItem.Location = CType(resources.GetObject("rdbSelectItem.Location"), System.Drawing.Point)
        Me.rdbSelectItem.Name = "rdbSelectItem"
        Me.rdbSelectItem.RightToLeft = CType(resources.GetObject("rdbSelectItem.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.rdbSelectItem.Size = CType(resources.GetObject("rdbSelectItem.Size"), System.Drawing.Size)
        Me.rdbSelectItem.TabIndex = CType(resources.GetObject("rdbSelectItem.TabIndex"), Integer)
        Me.rdbSelectItem.Text = resources.GetString("rdbSelectItem.Text")
        Me.rdbSelectItem.TextAlign = CType(resources.GetObject("rdbSelectItem.TextAlign"), System.Drawing.ContentAlignment)
        Me.rdbSelectItem.Visible = CType(resources.GetObject("rdbSelectItem.Visible"), Boolean)
        '
        'pnlTitle
        '
        Me.pnlTitle.AccessibleDescription = resources.GetString("pnlTitle.AccessibleDescription")
        Me.pnlTitle.AccessibleName = resources.GetString("pnlTitle.AccessibleName")
        Me.pnlTitle.Anchor = CType(resources.GetObject("pnlTitle.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.pnlTitle.AutoScroll = CType(resources.GetObject("pnlTitle.AutoScroll"), Boolean)
        Me.pnlTitle.AutoScrollMargin = CType(resources.GetObject("pnlTitle.AutoScrollMargin"), System.Drawing.Size)
        Me.pnlTitle.AutoScrollMinSize = CType(resources.GetObject("pnlTitle.AutoScrollMinSize"), System.Drawing.Size)
        Me.pnlTitle.BackColor = System.Drawing.Color.FromArgb(CType(CType(195, Byte), Integer), CType(CType(209, Byte), Integer), CType(CType(237, Byte), Integer))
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
        Me.Panel1.Tag = "IsTopPanel"
        Me.Panel1.Text = resources.GetString("Panel1.Text")
        Me.Panel1.Visible = CType(resources.GetObject("Panel1.Visible"), Boolean)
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
        Me.PictureBox2.Tag = "IsTopPanel"
        Me.PictureBox2.Text = resources.GetString("PictureBox2.Text")
        Me.PictureBox2.Visible = CType(resources.GetObject("PictureBox2.Visible"), Boolean)
        '
        'pnlMerge1
        '
        Me.pnlMerge1.AccessibleDescription = resources.GetString("pnlMerge1.AccessibleDescription")
        Me.pnlMerge1.AccessibleName = resources.GetString("pnlMerge1.AccessibleName")
        Me.pnlMerge1.Anchor = CType(resources.GetObject("pnlMerge1.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.pnlMerge1.AutoScroll = CType(resources.GetObject("pnlMerge1.AutoScroll"), Boolean)
        Me.pnlMerge1.AutoScrollMargin = CType(resources.GetObject("pnlMerge1.AutoScrollMargin"), System.Drawing.Size)
        Me.pnlMerge1.AutoScrollMinSize = CType(resources.GetObject("pnlMerge1.AutoScrollMinSize"), System.Drawing.Size)
        Me.pnlMerge1.BackgroundImage = CType(resources.GetObject("pnlMerge1.BackgroundImage"), System.Drawing.Image)
        Me.pnlMerge1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlMerge1.Controls.Add(Me.cmbTemplates)
        Me.pnlMerge1.Controls.Add(Me.rdbNoMerge)
        Me.pnlMerge1.Controls.Add(Me.lblMergeIntro)
        Me.pnlMerge1.Controls.Add(Me.Label2)
        Me.pnlMerge1.Controls.Add(Me.rdbMerge)
        Me.pnlMerge1.Controls.Add(Me.Label3)
        Me.pnlMerge1.Controls.Add(Me.Label7)
        Me.pnlMerge1.Dock = CType(resources.GetObject("pnlMerge1.Dock"), System.Windows.Forms.DockStyle)
        Me.pnlMerge1.Enabled = CType(resources.GetObject("pnlMerge1.Enabled"), Boolean)
        Me.pnlMerge1.Font = CType(resources.GetObject("pnlMerge1.Font"), System.Drawing.Font)
        Me.pnlMerge1.ImeMode = CType(resources.GetObject("pnlMerge1.ImeMode"), System.Windows.Forms.ImeMode)
        Me.pnlMerge1.Location = CType(resources.GetObject("pnlMerge1.Location"), System.Drawing.Point)
        Me.pnlMerge1.Name = "pnlMerge1"
        Me.pnlMerge1.RightToLeft = CType(resources.GetObject("pnlMerge1.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.pnlMerge1.Size = CType(resources.GetObject("pnlMerge1.Size"), System.Drawing.Size)
        Me.pnlMerge1.TabIndex = CType(resources.GetObject("pnlMerge1.TabIndex"), Integer)
        Me.pnlMerge1.Text = resources.GetString("pnlMerge1.Text")
        Me.pnlMerge1.Visible = CType(resources.GetObject("pnlMerge1.Visible"), Boolean)
        '
        'cmbTemplates
        '
        Me.cmbTemplates.AccessibleDescription = resources.GetString("cmbTemplates.AccessibleDescription")
        Me.cmbTemplates.AccessibleName = resources.GetString("cmbTemplates.AccessibleName")
        Me.cmbTemplates.Anchor = CType(resources.GetObject("cmbTemplates.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.cmbTemplates.BackgroundImage = CType(resources.GetObject("cmbTemplates.BackgroundImage"), System.Drawing.Image)
        Me.cmbTemplates.DisplayMember = "TEXT1"
        Me.cmbTemplates.Dock = CType(resources.GetObject("cmbTemplates.Dock"), System.Windows.Forms.DockStyle)
        Me.cmbTemplates.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbTemplates.Enabled = CType(resources.GetObject("cmbTemplates.Enabled"), Boolean)
        Me.cmbTemplates.Font = CType(resources.GetObject("cmbTemplates.Font"), System.Drawing.Font)
        Me.cmbTemplates.ImeMode = CType(resources.GetObject("cmbTemplates.ImeMode"), System.Windows.Forms.ImeMode)
        Me.cmbTemplates.IntegralHeight = CType(resources.GetObject("cmbTemplates.IntegralHeight"), Boolean)
        Me.cmbTemplates.ItemHeight = CType(resources.GetObject("cmbTemplates.ItemHeight"), Integer)
        Me.cmbTemplates.Items.AddRange(New Object() {resources.GetString("cmbTemplates.Items"), resources.GetString("cmbTemplates.Items1")})
        Me.cmbTemplates.Location = CType(resources.GetObject("cmbTemplates.Location"), System.Drawing.Point)
        Me.cmbTemplates.MaxDropDownItems = CType(resources.GetObject("cmbTemplates.MaxDropDownItems"), Integer)
        Me.cmbTemplates.MaxLength = CType(resources.GetObject("cmbTemplates.MaxLength"), Integer)
        Me.cmbTemplates.Name = "cmbTemplates"
        Me.cmbTemplates.RightToLeft = CType(resources.GetObject("cmbTemplates.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.cmbTemplates.Size = CType(resources.GetObject("cmbTemplates.Size"), System.Drawing.Size)
        Me.cmbTemplates.TabIndex = CType(resources.GetObject("cmbTemplates.TabIndex"), Integer)
        Me.cmbTemplates.Text = resources.GetString("cmbTemplates.Text")
        Me.cmbTemplates.ValueMember = "TEMPLATELOCATION"
        Me.cmbTemplates.Visible = CType(resources.GetObject("cmbTemplates.Visible"), Boolean)
        '
        'rdbNoMerge
        '
        Me.rdbNoMerge.AccessibleDescription = resources.GetString("rdbNoMerge.AccessibleDescription")
        Me.rdbNoMerge.AccessibleName = resources.GetString("rdbNoMerge.AccessibleName")
        Me.rdbNoMerge.Anchor = CType(resources.GetObject("rdbNoMerge.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.rdbNoMerge.Appearance = CType(resources.GetObject("rdbNoMerge.Appearance"), System.Windows.Forms.Appearance)
        Me.rdbNoMerge.BackColor = System.Drawing.Color.Transparent
        Me.rdbNoMerge.BackgroundImage = CType(resources.GetObject("rdbNoMerge.BackgroundImage"), System.Drawing.Image)
        Me.rdbNoMerge.CheckAlign = CType(resources.GetObject("rdbNoMerge.CheckAlign"), System.Drawing.ContentAlignment)
        Me.rdbNoMerge.Dock = CType(resources.GetObject("rdbNoMerge.Dock"), System.Windows.Forms.DockStyle)
        Me.rdbNoMerge.Enabled = CType(resources.GetObject("rdbNoMerge.Enabled"), Boolean)
        Me.rdbNoMerge.FlatStyle = CType(resources.GetObject("rdbNoMerge.FlatStyle"), System.Windows.Forms.FlatStyle)
        Me.rdbNoMerge.Font = CType(resources.GetObject("rdbNoMerge.Font"), System.Drawing.Font)
        Me.rdbNoMerge.Image = CType(resources.GetObject("rdbNoMerge.Image"), System.Drawing.Image)
        Me.rdbNoMerge.ImageAlign = CType(resources.GetObject("rdbNoMerge.ImageAlign"), System.Drawing.ContentAlignment)
        Me.rdbNoMerge.ImageIndex = CType(resources.GetObject("rdbNoMerge.ImageIndex"), Integer)
        Me.rdbNoMerge.ImeMode = CType(resources.GetObject("rdbNoMerge.ImeMode"), System.Windows.Forms.ImeMode)
        Me.rdbNoMerge.Location = CType(resources.GetObject("rdbNoMerge.Location"), System.Drawing.Point)
        Me.rdbNoMerge.Name = "rdbNoMerge"
        Me.rdbNoMerge.RightToLeft = CType(resources.GetObject("rdbNoMerge.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.rdbNoMerge.Size = CType(resources.GetObject("rdbNoMerge.Size"), System.Drawing.Size)
        Me.rdbNoMerge.TabIndex = CType(resources.GetObject("rdbNoMerge.TabIndex"), Integer)
        Me.rdbNoMerge.Text = resources.GetString("rdbNoMerge.Text")
        Me.rdbNoMerge.TextAlign = CType(resources.GetObject("rdbNoMerge.TextAlign"), System.Drawing.ContentAlignment)
        Me.rdbNoMerge.Visible = CType(resources.GetObject("rdbNoMerge.Visible"), Boolean)
        '
        'lblMergeIntro
        '
        Me.lblMergeIntro.AccessibleDescription = resources.GetString("lblMergeIntro.AccessibleDescription")
        Me.lblMergeIntro.AccessibleName = resources.GetString("lblMergeIntro.AccessibleName")
        Me.lblMergeIntro.Anchor = CType(resources.GetObject("lblMergeIntro.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.lblMergeIntro.AutoSize = CType(resources.GetObject("lblMergeIntro.AutoSize"), Boolean)
        Me.lblMergeIntro.BackColor = System.Drawing.Color.Transparent
        Me.lblMergeIntro.Dock = CType(resources.GetObject("lblMergeIntro.Dock"), System.Windows.Forms.DockStyle)
        Me.lblMergeIntro.Enabled = CType(resources.GetObject("lblMergeIntro.Enabled"), Boolean)
        Me.lblMergeIntro.Font = CType(resources.GetObject("lblMergeIntro.Font"), System.Drawing.Font)
        Me.lblMergeIntro.Image = CType(resources.GetObject("lblMergeIntro.Image"), System.Drawing.Image)
        Me.lblMergeIntro.ImageAlign = CType(resources.GetObject("lblMergeIntro.ImageAlign"), System.Drawing.ContentAlignment)
        Me.lblMergeIntro.ImageIndex = CType(resources.GetObject("lblMergeIntro.ImageIndex"), Integer)
        Me.lblMergeIntro.ImeMode = CType(resources.GetObject("lblMergeIntro.ImeMode"), System.Windows.Forms.ImeMode)
        Me.lblMergeIntro.Location = CType(resources.GetObject("lblMergeIntro.Location"), System.Drawing.Point)
        Me.lblMergeIntro.Name = "lblMergeIntro"
        Me.lblMergeIntro.RightToLeft = CType(resources.GetObject("lblMergeIntro.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.lblMergeIntro.Size = CType(resources.GetObject("lblMergeIntro.Size"), System.Drawing.Size)
        Me.lblMergeIntro.TabIndex = CType(resources.GetObject("lblMergeIntro.TabIndex"), Integer)
        Me.lblMergeIntro.Text = resources.GetString("lblMergeIntro.Text")
        Me.lblMergeIntro.TextAlign = CType(resources.GetObject("lblMergeIntro.TextAlign"), System.Drawing.ContentAlignment)
        Me.lblMergeIntro.Visible = CType(resources.GetObject("lblMergeIntro.Visible"), Boolean)
        '
        'Label2
        '
        Me.Label2.AccessibleDescription = resources.GetString("Label2.AccessibleDescription")
        Me.Label2.AccessibleName = resources.GetString("Label2.AccessibleName")
        Me.Label2.Anchor = CType(resources.GetObject("Label2.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = CType(resources.GetObject("Label2.AutoSize"), Boolean)
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Dock = CType(resources.GetObject("Label2.Dock"), System.Windows.Forms.DockStyle)
        Me.Label2.Enabled = CType(resources.GetObject("Label2.Enabled"), Boolean)
        Me.Label2.Font = CType(resources.GetObject("Label2.Font"), System.Drawing.Font)
        Me.Label2.Image = CType(resources.GetObject("Label2.Image"), System.Drawing.Image)
        Me.Label2.ImageAlign = CType(resources.GetObject("Label2.ImageAlign"), System.Drawing.ContentAlignment)
        Me.Label2.ImageIndex = CType(resources.GetObject("Label2.ImageIndex"), Integer)
        Me.Label2.ImeMode = CType(resources.GetObject("Label2.ImeMode"), System.Windows.Forms.ImeMode)
        Me.Label2.Location = CType(resources.GetObject("Label2.Location"), System.Drawing.Point)
        Me.Label2.Name = "Label2"
        Me.Label2.RightToLeft = CType(resources.GetObject("Label2.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.Label2.Size = CType(resources.GetObject("Label2.Size"), System.Drawing.Size)
        Me.Label2.TabIndex = CType(resources.GetObject("Label2.TabIndex"), Integer)
        Me.Label2.Text = resources.GetString("Label2.Text")
        Me.Label2.TextAlign = CType(resources.GetObject("Label2.TextAlign"), System.Drawing.ContentAlignment)
        Me.Label2.Visible = CType(resources.GetObject("Label2.Visible"), Boolean)
        '
        'rdbMerge
        '
        Me.rdbMerge.AccessibleDescription = resources.GetString("rdbMerge.AccessibleDescription")
        Me.rdbMerge.AccessibleName = resources.GetString("rdbMerge.AccessibleName")
        Me.rdbMerge.Anchor = CType(resources.GetObject("rdbMerge.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.rdbMerge.Appearance = CType(resources.GetObject("rdbMerge.Appearance"), System.Windows.Forms.Appearance)
        Me.rdbMerge.BackColor = System.Drawing.Color.Transparent
        Me.rdbMerge.BackgroundImage = CType(resources.GetObject("rdbMerge.BackgroundImage"), System.Drawing.Image)
        Me.rdbMerge.CheckAlign = CType(resources.GetObject("rdbMerge.CheckAlign"), System.Drawing.ContentAlignment)
        Me.rdbMerge.Dock = CType(resources.GetObject("rdbMerge.Dock"), System.Windows.Forms.DockStyle)
        Me.rdbMerge.Enabled = CType(resources.GetObject("rdbMerge.Enabled"), Boolean)
        Me.rdbMerge.FlatStyle = CType(resources.GetObject("rdbMerge.FlatStyle"), System.Windows.Forms.FlatStyle)
        Me.rdbMerge.Font = CType(resources.GetObject("rdbMerge.Font"), System.Drawing.Font)
        Me.rdbMerge.Image = CType(resources.GetObject("rdbMerge.Image"), System.Drawing.Image)
        Me.rdbMerge.ImageAlign = CType(resources.GetObject("rdbMerge.ImageAlign"), System.Drawing.ContentAlignment)
        Me.rdbMerge.ImageIndex = CType(resources.GetObject("rdbMerge.ImageIndex"), Integer)
        Me.rdbMerge.ImeMode = CType(resources.GetObject("rdbMerge.ImeMode"), System.Windows.Forms.ImeMode)
        Me.rdbMerge.Location = CType(resources.GetObject("rdbMerge.Location"), System.Drawing.Point)
        Me.rdbMerge.Name = "rdbMerge"
        Me.rdbMerge.RightToLeft = CType(resources.GetObject("rdbMerge.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.rdbMerge.Size = CType(resources.GetObject("rdbMerge.Size"), System.Drawing.Size)
        Me.rdbMerge.TabIndex = CType(resources.GetObject("rdbMerge.TabIndex"), Integer)
        Me.rdbMerge.Text = resources.GetString("rdbMerge.Text")
        Me.rdbMerge.TextAlign = CType(resources.GetObject("rdbMerge.TextAlign"), System.Drawing.ContentAlignment)
        Me.rdbMerge.Visible = CType(resources.GetObject("rdbMerge.Visible"), Boolean)
        '
        'Label3
        '
        Me.Label3.AccessibleDescription = resources.GetString("Label3.AccessibleDescription")
        Me.Label3.AccessibleName = resources.GetString("Label3.AccessibleName")
        Me.Label3.Anchor = CType(resources.GetObject("Label3.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = CType(resources.GetObject("Label3.AutoSize"), Boolean)
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Dock = CType(resources.GetObject("Label3.Dock"), System.Windows.Forms.DockStyle)
        Me.Label3.Enabled = CType(resources.GetObject("Label3.Enabled"), Boolean)
        Me.Label3.Font = CType(resources.GetObject("Label3.Font"), System.Drawing.Font)
        Me.Label3.Image = CType(resources.GetObject("Label3.Image"), System.Drawing.Image)
        Me.Label3.ImageAlign = CType(resources.GetObject("Label3.ImageAlign"), System.Drawing.ContentAlignment)
        Me.Label3.ImageIndex = CType(resources.GetObject("Label3.ImageIndex"), Integer)
        Me.Label3.ImeMode = CType(resources.GetObject("Label3.ImeMode"), System.Windows.Forms.ImeMode)
        Me.Label3.Location = CType(resources.GetObject("Label3.Location"), System.Drawing.Point)
        Me.Label3.Name = "Label3"
        Me.Label3.RightToLeft = CType(resources.GetObject("Label3.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.Label3.Size = CType(resources.GetObject("Label3.Size"), System.Drawing.Size)
        Me.Label3.TabIndex = CType(resources.GetObject("Label3.TabIndex"), Integer)
        Me.Label3.Text = resources.GetString("Label3.Text")
        Me.Label3.TextAlign = CType(resources.GetObject("Label3.TextAlign"), System.Drawing.ContentAlignment)
        Me.Label3.Visible = CType(resources.GetObject("Label3.Visible"), Boolean)
        '
        'Label7
        '
        Me.Label7.AccessibleDescription = resources.GetString("Label7.AccessibleDescription")
        Me.Label7.AccessibleName = resources.GetString("Label7.AccessibleName")
        Me.Label7.Anchor = CType(resources.GetObject("Label7.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.Label7.AutoSize = CType(resources.GetObject("Label7.AutoSize"), Boolean)
        Me.Label7.BackColor = System.Drawing.Color.Transparent
        Me.Label7.Dock = CType(resources.GetObject("Label7.Dock"), System.Windows.Forms.DockStyle)
        Me.Label7.Enabled = CType(resources.GetObject("Label7.Enabled"), Boolean)
        Me.Label7.Font = CType(resources.GetObject("Label7.Font"), System.Drawing.Font)
        Me.Label7.Image = CType(resources.GetObject("Label7.Image"), System.Drawing.Image)
        Me.Label7.ImageAlign = CType(resources.GetObject("Label7.ImageAlign"), System.Drawing.ContentAlignment)
        Me.Label7.ImageIndex = CType(resources.GetObject("Label7.ImageIndex"), Integer)
        Me.Label7.ImeMode = CType(resources.GetObject("Label7.ImeMode"), System.Windows.Forms.ImeMode)
        Me.Label7.Location = CType(resources.GetObject("Label7.Location"), System.Drawing.Point)
        Me.Label7.Name = "Label7"
        Me.Label7.RightToLeft = CType(resources.GetObject("Label7.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.Label7.Size = CType(resources.GetObject("Label7.Size"), System.Drawing.Size)
        Me.Label7.TabIndex = CType(resources.GetObject("Label7.TabIndex"), Integer)
        Me.Label7.Text = resources.GetString("Label7.Text")
        Me.Label7.TextAlign = CType(resources.GetObject("Label7.TextAlign"), System.Drawing.ContentAlignment)
        Me.Label7.Visible = CType(resources.GetObject("Label7.Visible"), Boolean)
        '
        'pnlStepTypeSelect
        '
        Me.pnlStepTypeSelect.AccessibleDescription = resources.GetString("pnlStepTypeSelect.AccessibleDescription")
        Me.pnlStepTypeSelect.AccessibleName = resources.GetString("pnlStepTypeSelect.AccessibleName")
        Me.pnlStepTypeSelect.Anchor = CType(resources.GetObject("pnlStepTypeSelect.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.pnlStepTypeSelect.AutoScroll = CType(resources.GetObject("pnlStepTypeSelect.AutoScroll"), Boolean)
        Me.pnlStepTypeSelect.AutoScrollMargin = CType(resources.GetObject("pnlStepTypeSelect.AutoScrollMargin"), System.Drawing.Size)
        Me.pnlStepTypeSelect.AutoScrollMinSize = CType(resources.GetObject("pnlStepTypeSelect.AutoScrollMinSize"), System.Drawing.Size)
        Me.pnlStepTypeSelect.BackgroundImage = CType(resources.GetObject("pnlStepTypeSelect.BackgroundImage"), System.Drawing.Image)
        Me.pnlStepTypeSelect.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlStepTypeSelect.Controls.Add(Me.pnlAttachments)
        Me.pnlStepTypeSelect.Controls.Add(Me.pnlLinkType)
        Me.pnlStepTypeSelect.Dock = CType(resources.GetObject("pnlStepTypeSelect.Dock"), System.Windows.Forms.DockStyle)
        Me.pnlStepTypeSelect.Enabled = CType(resources.GetObject("pnlStepTypeSelect.Enabled"), Boolean)
        Me.pnlStepTypeSelect.Font = CType(resources.GetObject("pnlStepTypeSelect.Font"), System.Drawing.Font)
        Me.pnlStepTypeSelect.ImeMode = CType(resources.GetObject("pnlStepTypeSelect.ImeMode"), System.Windows.Forms.ImeMode)
        Me.pnlStepTypeSelect.Location = CType(resources.GetObject("pnlStepTypeSelect.Location"), System.Drawing.Point)
        Me.pnlStepTypeSelect.Name = "pnlStepTypeSelect"
        Me.pnlStepTypeSelect.RightToLeft = CType(resources.GetObject("pnlStepTypeSelect.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.pnlStepTypeSelect.Size = CType(resources.GetObject("pnlStepTypeSelect.Size"), System.Drawing.Size)
        Me.pnlStepTypeSelect.TabIndex = CType(resources.GetObject("pnlStepTypeSelect.TabIndex"), Integer)
        Me.pnlStepTypeSelect.Text = resources.GetString("pnlStepTypeSelect.Text")
        Me.pnlStepTypeSelect.Visible = CType(resources.GetObject("pnlStepTypeSelect.Visible"), Boolean)
        '
        'pnlAttachments
        '
        Me.pnlAttachments.AccessibleDescription = resources.GetString("pnlAttachments.AccessibleDescription")
        Me.pnlAttachments.AccessibleName = resources.GetString("pnlAttachments.AccessibleName")
        Me.pnlAttachments.Anchor = CType(resources.GetObject("pnlAttachments.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.pnlAttachments.AutoScroll = CType(resources.GetObject("pnlAttachments.AutoScroll"), Boolean)
        Me.pnlAttachments.AutoScrollMargin = CType(resources.GetObject("pnlAttachments.AutoScrollMargin"), System.Drawing.Size)
        Me.pnlAttachments.AutoScrollMinSize = CType(resources.GetObject("pnlAttachments.AutoScrollMinSize"), System.Drawing.Size)
        Me.pnlAttachments.BackColor = System.Drawing.Color.Transparent
        Me.pnlAttachments.BackgroundImage = CType(resources.GetObject("pnlAttachments.BackgroundImage"), System.Drawing.Image)
        Me.pnlAttachments.Controls.Add(Me.rdbAttachments)
        Me.pnlAttachments.Controls.Add(Me.chkAttachments)
        Me.pnlAttachments.Controls.Add(Me.DeleteMailCheckBox)
        Me.pnlAttachments.Controls.Add(Me.lblSaveComponents)
        Me.pnlAttachments.Controls.Add(Me.rdbCompleteMsg)
        Me.pnlAttachments.Dock = CType(resources.GetObject("pnlAttachments.Dock"), System.Windows.Forms.DockStyle)
        Me.pnlAttachments.Enabled = CType(resources.GetObject("pnlAttachments.Enabled"), Boolean)
        Me.pnlAttachments.Font = CType(resources.GetObject("pnlAttachments.Font"), System.Drawing.Font)
        Me.pnlAttachments.ImeMode = CType(resources.GetObject("pnlAttachments.ImeMode"), System.Windows.Forms.ImeMode)
        Me.pnlAttachments.Location = CType(resources.GetObject("pnlAttachments.Location"), System.Drawing.Point)
        Me.pnlAttachments.Name = "pnlAttachments"
        Me.pnlAttachments.RightToLeft = CType(resources.GetObject("pnlAttachments.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.pnlAttachments.Size = CType(resources.GetObject("pnlAttachments.Size"), System.Drawing.Size)
        Me.pnlAttachments.TabIndex = CType(resources.GetObject("pnlAttachments.TabIndex"), Integer)
        Me.pnlAttachments.Text = resources.GetString("pnlAttachments.Text")
        Me.pnlAttachments.Visible = CType(resources.GetObject("pnlAttachments.Visible"), Boolean)
        '
        'DeleteMailCheckBox
        '
        Me.DeleteMailCheckBox.AccessibleDescription = resources.GetString("DeleteMailCheckBox.AccessibleDescription")
        Me.DeleteMailCheckBox.AccessibleName = resources.GetString("DeleteMailCheckBox.AccessibleName")
        Me.DeleteMailCheckBox.Anchor = CType(resources.GetObject("DeleteMailCheckBox.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.DeleteMailCheckBox.Appearance = CType(resources.GetObject("DeleteMailCheckBox.Appearance"), System.Windows.Forms.Appearance)
        Me.DeleteMailCheckBox.BackColor = System.Drawing.Color.Transparent
        Me.DeleteMailCheckBox.BackgroundImage = CType(resources.GetObject("DeleteMailCheckBox.BackgroundImage"), System.Drawing.Image)
        Me.DeleteMailCheckBox.CheckAlign = CType(resources.GetObject("DeleteMailCheckBox.CheckAlign"), System.Drawing.ContentAlignment)
        Me.DeleteMailCheckBox.Dock = CType(resources.GetObject("DeleteMailCheckBox.Dock"), System.Windows.Forms.DockStyle)
        Me.DeleteMailCheckBox.Enabled = CType(resources.GetObject("DeleteMailCheckBox.Enabled"), Boolean)
        Me.DeleteMailCheckBox.FlatStyle = CType(resources.GetObject("DeleteMailCheckBox.FlatStyle"), System.Windows.Forms.FlatStyle)
        Me.DeleteMailCheckBox.Font = CType(resources.GetObject("DeleteMailCheckBox.Font"), System.Drawing.Font)
        Me.DeleteMailCheckBox.Image = CType(resources.GetObject("DeleteMailCheckBox.Image"), System.Drawing.Image)
        Me.DeleteMailCheckBox.ImageAlign = CType(resources.GetObject("DeleteMailCheckBox.ImageAlign"), System.Drawing.ContentAlignment)
        Me.DeleteMailCheckBox.ImageIndex = CType(resources.GetObject("DeleteMailCheckBox.ImageIndex"), Integer)
        Me.DeleteMailCheckBox.ImeMode = CType(resources.GetObject("DeleteMailCheckBox.ImeMode"), System.Windows.Forms.ImeMode)
        Me.DeleteMailCheckBox.Location = CType(resources.GetObject("DeleteMailCheckBox.Location"), System.Drawing.Point)
        Me.DeleteMailCheckBox.Name = "DeleteMailCheckBox"
        Me.DeleteMailCheckBox.RightToLeft = CType(resources.GetObject("DeleteMailCheckBox.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.DeleteMailCheckBox.Size = CType(resources.GetObject("DeleteMailCheckBox.Size"), System.Drawing.Size)
        Me.DeleteMailCheckBox.TabIndex = CType(resources.GetObject("DeleteMailCheckBox.TabIndex"), Integer)
        Me.DeleteMailCheckBox.Text = resources.GetString("DeleteMailCheckBox.Text")
        Me.DeleteMailCheckBox.TextAlign = CType(resources.GetObject("DeleteMailCheckBox.TextAlign"), System.Drawing.ContentAlignment)
        Me.DeleteMailCheckBox.Visible = CType(resources.GetObject("DeleteMailCheckBox.Visible"), Boolean)
        '
        'pnlLinkType
        '
        Me.pnlLinkType.AccessibleDescription = resources.GetString("pnlLinkType.AccessibleDescription")
        Me.pnlLinkType.AccessibleName = resources.GetString("pnlLinkType.AccessibleName")
        Me.pnlLinkType.Anchor = CType(resources.GetObject("pnlLinkType.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.pnlLinkType.AutoScroll = CType(resources.GetObject("pnlLinkType.AutoScroll"), Boolean)
        Me.pnlLinkType.AutoScrollMargin = CType(resources.GetObject("pnlLinkType.AutoScrollMargin"), System.Drawing.Size)
        Me.pnlLinkType.AutoScrollMinSize = CType(resources.GetObject("pnlLinkType.AutoScrollMinSize"), System.Drawing.Size)
        Me.pnlLinkType.BackColor = System.Drawing.Color.Transparent
        Me.pnlLinkType.BackgroundImage = CType(resources.GetObject("pnlLinkType.BackgroundImage"), System.Drawing.Image)
        Me.pnlLinkType.Controls.Add(Me.rdbNewItems)
        Me.pnlLinkType.Controls.Add(Me.lblSelectType)
        Me.pnlLinkType.Controls.Add(Me.rdbNewItem)
        Me.pnlLinkType.Controls.Add(Me.rdbSelectItem)
        Me.pnlLinkType.Dock = CType(resources.GetObject("pnlLinkType.Dock"), System.Windows.Forms.DockStyle)
        Me.pnlLinkType.Enabled = CType(resources.GetObject("pnlLinkType.Enabled"), Boolean)
        Me.pnlLinkType.Font = CType(resources.GetObject("pnlLinkType.Font"), System.Drawing.Font)
        Me.pnlLinkType.ImeMode = CType(resources.GetObject("pnlLinkType.ImeMode"), System.Windows.Forms.ImeMode)
        Me.pnlLinkType.Location = CType(resources.GetObject("pnlLinkType.Location"), System.Drawing.Point)
        Me.pnlLinkType.Name = "pnlLinkType"
        Me.pnlLinkType.RightToLeft = CType(resources.GetObject("pnlLinkType.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.pnlLinkType.Size = CType(resources.GetObject("pnlLinkType.Size"), System.Drawing.Size)
        Me.pnlLinkType.TabIndex = CType(resources.GetObject("pnlLinkType.TabIndex"), Integer)
        Me.pnlLinkType.Text = resources.GetString("pnlLinkType.Text")
        Me.pnlLinkType.Visible = CType(resources.GetObject("pnlLinkType.Visible"), Boolean)
        '
        'rdbNewItems
        '
        Me.rdbNewItems.AccessibleDescription = resources.GetString("rdbNewItems.AccessibleDescription")
        Me.rdbNewItems.AccessibleName = resources.GetString("rdbNewItems.AccessibleName")
        Me.rdbNewItems.Anchor = CType(resources.GetObject("rdbNewItems.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.rdbNewItems.Appearance = CType(resources.GetObject("rdbNewItems.Appearance"), System.Windows.Forms.Appearance)
        Me.rdbNewItems.BackColor = System.Drawing.Color.Transparent
        Me.rdbNewItems.BackgroundImage = CType(resources.GetObject("rdbNewItems.BackgroundImage"), System.Drawing.Image)
        Me.rdbNewItems.CheckAlign = CType(resources.GetObject("rdbNewItems.CheckAlign"), System.Drawing.ContentAlignment)
        Me.rdbNewItems.Dock = CType(resources.GetObject("rdbNewItems.Dock"), System.Windows.Forms.DockStyle)
        Me.rdbNewItems.Enabled = CType(resources.GetObject("rdbNewItems.Enabled"), Boolean)
        Me.rdbNewItems.FlatStyle = CType(resources.GetObject("rdbNewItems.FlatStyle"), System.Windows.Forms.FlatStyle)
        Me.rdbNewItems.Font = CType(resources.GetObject("rdbNewItems.Font"), System.Drawing.Font)
        Me.rdbNewItems.Image = CType(resources.GetObject("rdbNewItems.Image"), System.Drawing.Image)
        Me.rdbNewItems.ImageAlign = CType(resources.GetObject("rdbNewItems.ImageAlign"), System.Drawing.ContentAlignment)
        Me.rdbNewItems.ImageIndex = CType(resources.GetObject("rdbNewItems.ImageIndex"), Integer)
        Me.rdbNewItems.ImeMode = CType(resources.GetObject("rdbNewItems.ImeMode"), System.Windows.Forms.ImeMode)
        Me.rdbNewItems.Location = CType(resources.GetObject("rdbNewItems.Location"), System.Drawing.Point)
        Me.rdbNewItems.Name = "rdbNewItems"
        Me.rdbNewItems.RightToLeft = CType(resources.GetObject("rdbNewItems.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.rdbNewItems.Size = CType(resources.GetObject("rdbNewItems.Size"), System.Drawing.Size)
        Me.rdbNewItems.TabIndex = CType(resources.GetObject("rdbNewItems.TabIndex"), Integer)
        Me.rdbNewItems.Text = resources.GetString("rdbNewItems.Text")
        Me.rdbNewItems.TextAlign = CType(resources.GetObject("rdbNewItems.TextAlign"), System.Drawing.ContentAlignment)
        Me.rdbNewItems.Visible = CType(resources.GetObject("rdbNewItems.Visible"), Boolean)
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
        'pnlStepSelectItem
        '
        Me.pnlStepSelectItem.AccessibleDescription = resources.GetString("pnlStepSelectItem.AccessibleDescription")
        Me.pnlStepSelectItem.AccessibleName = resources.GetString("pnlStepSelectItem.AccessibleName")
        Me.pnlStepSelectItem.Anchor = CType(resources.GetObject("pnlStepSelectItem.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.pnlStepSelectItem.AutoScroll = CType(resources.GetObject("pnlStepSelectItem.AutoScroll"), Boolean)
        Me.pnlStepSelectItem.AutoScrollMargin = CType(resources.GetObject("pnlStepSelectItem.AutoScrollMargin"), System.Drawing.Size)
        Me.pnlStepSelectItem.AutoScrollMinSize = CType(resources.GetObject("pnlStepSelectItem.AutoScrollMinSize"), System.Drawing.Size)
        Me.pnlStepSelectItem.BackgroundImage = CType(resources.GetObject("pnlStepSelectItem.BackgroundImage"), System.Drawing.Image)
        Me.pnlStepSelectItem.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlStepSelectItem.Controls.Add(Me.lblSelectDocument)
        Me.pnlStepSelectItem.Controls.Add(Me.oSelectLinkDocs)
        Me.pnlStepSelectItem.Dock = CType(resources.GetObject("pnlStepSelectItem.Dock"), System.Windows.Forms.DockStyle)
        Me.pnlStepSelectItem.Enabled = CType(resources.GetObject("pnlStepSelectItem.Enabled"), Boolean)
        Me.pnlStepSelectItem.Font = CType(resources.GetObject("pnlStepSelectItem.Font"), System.Drawing.Font)
        Me.pnlStepSelectItem.ImeMode = CType(resources.GetObject("pnlStepSelectItem.ImeMode"), System.Windows.Forms.ImeMode)
        Me.pnlStepSelectItem.Location = CType(resources.GetObject("pnlStepSelectItem.Location"), System.Drawing.Point)
        Me.pnlStepSelectItem.Name = "pnlStepSelectItem"
        Me.pnlStepSelectItem.RightToLeft = CType(resources.GetObject("pnlStepSelectItem.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.pnlStepSelectItem.Size = CType(resources.GetObject("pnlStepSelectItem.Size"), System.Drawing.Size)
        Me.pnlStepSelectItem.TabIndex = CType(resources.GetObject("pnlStepSelectItem.TabIndex"), Integer)
        Me.pnlStepSelectItem.Text = resources.GetString("pnlStepSelectItem.Text")
        Me.pnlStepSelectItem.Visible = CType(resources.GetObject("pnlStepSelectItem.Visible"), Boolean)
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
        'oSelectLinkDocs
        '
        Me.oSelectLinkDocs.AccessibleDescription = resources.GetString("oSelectLinkDocs.AccessibleDescription")
        Me.oSelectLinkDocs.AccessibleName = resources.GetString("oSelectLinkDocs.AccessibleName")
        Me.oSelectLinkDocs.AddressContactLookup = False
        Me.oSelectLinkDocs.Anchor = CType(resources.GetObject("oSelectLinkDocs.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.oSelectLinkDocs.AutoScroll = CType(resources.GetObject("oSelectLinkDocs.AutoScroll"), Boolean)
        Me.oSelectLinkDocs.AutoScrollMargin = CType(resources.GetObject("oSelectLinkDocs.AutoScrollMargin"), System.Drawing.Size)
        Me.oSelectLinkDocs.AutoScrollMinSize = CType(resources.GetObject("oSelectLinkDocs.AutoScrollMinSize"), System.Drawing.Size)
        Me.oSelectLinkDocs.BackColor = System.Drawing.Color.White
        Me.oSelectLinkDocs.BackgroundImage = CType(resources.GetObject("oSelectLinkDocs.BackgroundImage"), System.Drawing.Image)
        Me.oSelectLinkDocs.BookKey = ""
        Me.oSelectLinkDocs.Dock = CType(resources.GetObject("oSelectLinkDocs.Dock"), System.Windows.Forms.DockStyle)
        Me.oSelectLinkDocs.Enabled = CType(resources.GetObject("oSelectLinkDocs.Enabled"), Boolean)
        Me.oSelectLinkDocs.Font = CType(resources.GetObject("oSelectLinkDocs.Font"), System.Drawing.Font)
        Me.oSelectLinkDocs.ImeMode = CType(resources.GetObject("oSelectLinkDocs.ImeMode"), System.Windows.Forms.ImeMode)
        Me.oSelectLinkDocs.IsHierarchicalBook = False
        Me.oSelectLinkDocs.IsLargeBook = False
        Me.oSelectLinkDocs.ItemTypeKey = Nothing
        Me.oSelectLinkDocs.Location = CType(resources.GetObject("oSelectLinkDocs.Location"), System.Drawing.Point)
        Me.oSelectLinkDocs.MaxOneSelection = False
        Me.oSelectLinkDocs.Name = "oSelectLinkDocs"
        Me.oSelectLinkDocs.RightToLeft = CType(resources.GetObject("oSelectLinkDocs.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.oSelectLinkDocs.SelectedHierarchicalBookPath = ""
        Me.oSelectLinkDocs.Server = Nothing
        Me.oSelectLinkDocs.Size = CType(resources.GetObject("oSelectLinkDocs.Size"), System.Drawing.Size)
        Me.oSelectLinkDocs.TabIndex = CType(resources.GetObject("oSelectLinkDocs.TabIndex"), Integer)
        Me.oSelectLinkDocs.User = Nothing
        Me.oSelectLinkDocs.UseStrictFilterCondition = False
        Me.oSelectLinkDocs.Visible = CType(resources.GetObject("oSelectLinkDocs.Visible"), Boolean)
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
        'pnlSaveItem
        '
        Me.pnlSaveItem.AccessibleDescription = resources.GetString("pnlSaveItem.AccessibleDescription")
        Me.pnlSaveItem.AccessibleName = resources.GetString("pnlSaveItem.AccessibleName")
        Me.pnlSaveItem.Anchor = CType(resources.GetObject("pnlSaveItem.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.pnlSaveItem.AutoScroll = CType(resources.GetObject("pnlSaveItem.AutoScroll"), Boolean)
        Me.pnlSaveItem.AutoScrollMargin = CType(resources.GetObject("pnlSaveItem.AutoScrollMargin"), System.Drawing.Size)
        Me.pnlSaveItem.AutoScrollMinSize = CType(resources.GetObject("pnlSaveItem.AutoScrollMinSize"), System.Drawing.Size)
        Me.pnlSaveItem.BackgroundImage = CType(resources.GetObject("pnlSaveItem.BackgroundImage"), System.Drawing.Image)
        Me.pnlSaveItem.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlSaveItem.Controls.Add(Me.HierarchicalBookSelector)
        Me.pnlSaveItem.Controls.Add(Me.Form)
        Me.pnlSaveItem.Dock = CType(resources.GetObject("pnlSaveItem.Dock"), System.Windows.Forms.DockStyle)
        Me.pnlSaveItem.Enabled = CType(resources.GetObject("pnlSaveItem.Enabled"), Boolean)
        Me.pnlSaveItem.Font = CType(resources.GetObject("pnlSaveItem.Font"), System.Drawing.Font)
        Me.pnlSaveItem.ImeMode = CType(resources.GetObject("pnlSaveItem.ImeMode"), System.Windows.Forms.ImeMode)
        Me.pnlSaveItem.Location = CType(resources.GetObject("pnlSaveItem.Location"), System.Drawing.Point)
        Me.pnlSaveItem.Name = "pnlSaveItem"
        Me.pnlSaveItem.RightToLeft = CType(resources.GetObject("pnlSaveItem.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.pnlSaveItem.Size = CType(resources.GetObject("pnlSaveItem.Size"), System.Drawing.Size)
        Me.pnlSaveItem.TabIndex = CType(resources.GetObject("pnlSaveItem.TabIndex"), Integer)
        Me.pnlSaveItem.Text = resources.GetString("pnlSaveItem.Text")
        Me.pnlSaveItem.Visible = CType(resources.GetObject("pnlSaveItem.Visible"), Boolean)
        '
        'Form
        '
        Me.Form.AccessibleDescription = resources.GetString("Form.AccessibleDescription")
        Me.Form.AccessibleName = resources.GetString("Form.AccessibleName")
        Me.Form.Anchor = CType(resources.GetObject("Form.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.Form.AutoGeneratedMetaData = Nothing
        Me.Form.AutoScroll = CType(resources.GetObject("Form.AutoScroll"), Boolean)
        Me.Form.AutoScrollMargin = CType(resources.GetObject("Form.AutoScrollMargin"), System.Drawing.Size)
        Me.Form.AutoScrollMinSize = CType(resources.GetObject("Form.AutoScrollMinSize"), System.Drawing.Size)
        Me.Form.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(243, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.Form.BackgroundImage = CType(resources.GetObject("Form.BackgroundImage"), System.Drawing.Image)
        Me.Form.BookKey = Nothing
        Me.Form.Dock = CType(resources.GetObject("Form.Dock"), System.Windows.Forms.DockStyle)
        Me.Form.Enabled = CType(resources.GetObject("Form.Enabled"), Boolean)
        Me.Form.Font = CType(resources.GetObject("Form.Font"), System.Drawing.Font)
        Me.Form.ImeMode = CType(resources.GetObject("Form.ImeMode"), System.Windows.Forms.ImeMode)
        Me.Form.InsideListBoxClick = False
        Me.Form.ItemProfile = Nothing
        Me.Form.ListBox = Nothing
        Me.Form.Location = CType(resources.GetObject("Form.Location"), System.Drawing.Point)
        Me.Form.Name = "Form"
        Me.Form.RightToLeft = CType(resources.GetObject("Form.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.Form.Server = Nothing
        Me.Form.ShowFileDescription = False
        Me.Form.Size = CType(resources.GetObject("Form.Size"), System.Drawing.Size)
        Me.Form.TabIndex = CType(resources.GetObject("Form.TabIndex"), Integer)
        Me.Form.User = Nothing
        Me.Form.Visible = CType(resources.GetObject("Form.Visible"), Boolean)
        '
        'pnlStepFilter
        '
        Me.pnlStepFilter.AccessibleDescription = resources.GetString("pnlStepFilter.AccessibleDescription")
        Me.pnlStepFilter.AccessibleName = resources.GetString("pnlStepFilter.AccessibleName")
        Me.pnlStepFilter.Anchor = CType(resources.GetObject("pnlStepFilter.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.pnlStepFilter.AutoScroll = CType(resources.GetObject("pnlStepFilter.AutoScroll"), Boolean)
        Me.pnlStepFilter.AutoScrollMargin = CType(resources.GetObject("pnlStepFilter.AutoScrollMargin"), System.Drawing.Size)
        Me.pnlStepFilter.AutoScrollMinSize = CType(resources.GetObject("pnlStepFilter.AutoScrollMinSize"), System.Drawing.Size)
        Me.pnlStepFilter.BackgroundImage = CType(resources.GetObject("pnlStepFilter.BackgroundImage"), System.Drawing.Image)
        Me.pnlStepFilter.Controls.Add(Me.oSelectRelItem)
        Me.pnlStepFilter.Controls.Add(Me.lblFilterIntro)
        Me.pnlStepFilter.Dock = CType(resources.GetObject("pnlStepFilter.Dock"), System.Windows.Forms.DockStyle)
        Me.pnlStepFilter.Enabled = CType(resources.GetObject("pnlStepFilter.Enabled"), Boolean)
        Me.pnlStepFilter.Font = CType(resources.GetObject("pnlStepFilter.Font"), System.Drawing.Font)
        Me.pnlStepFilter.ImeMode = CType(resources.GetObject("pnlStepFilter.ImeMode"), System.Windows.Forms.ImeMode)
        Me.pnlStepFilter.Location = CType(resources.GetObject("pnlStepFilter.Location"), System.Drawing.Point)
        Me.pnlStepFilter.Name = "pnlStepFilter"
        Me.pnlStepFilter.RightToLeft = CType(resources.GetObject("pnlStepFilter.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.pnlStepFilter.Size = CType(resources.GetObject("pnlStepFilter.Size"), System.Drawing.Size)
        Me.pnlStepFilter.TabIndex = CType(resources.GetObject("pnlStepFilter.TabIndex"), Integer)
        Me.pnlStepFilter.Text = resources.GetString("pnlStepFilter.Text")
        Me.pnlStepFilter.Visible = CType(resources.GetObject("pnlStepFilter.Visible"), Boolean)
        '
        'lblFilterIntro
        '
        Me.lblFilterIntro.AccessibleDescription = resources.GetString("lblFilterIntro.AccessibleDescription")
        Me.lblFilterIntro.AccessibleName = resources.GetString("lblFilterIntro.AccessibleName")
        Me.lblFilterIntro.Anchor = CType(resources.GetObject("lblFilterIntro.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.lblFilterIntro.AutoSize = CType(resources.GetObject("lblFilterIntro.AutoSize"), Boolean)
        Me.lblFilterIntro.BackColor = System.Drawing.Color.Transparent
        Me.lblFilterIntro.Dock = CType(resources.GetObject("lblFilterIntro.Dock"), System.Windows.Forms.DockStyle)
        Me.lblFilterIntro.Enabled = CType(resources.GetObject("lblFilterIntro.Enabled"), Boolean)
        Me.lblFilterIntro.Font = CType(resources.GetObject("lblFilterIntro.Font"), System.Drawing.Font)
        Me.lblFilterIntro.Image = CType(resources.GetObject("lblFilterIntro.Image"), System.Drawing.Image)
        Me.lblFilterIntro.ImageAlign = CType(resources.GetObject("lblFilterIntro.ImageAlign"), System.Drawing.ContentAlignment)
        Me.lblFilterIntro.ImageIndex = CType(resources.GetObject("lblFilterIntro.ImageIndex"), Integer)
        Me.lblFilterIntro.ImeMode = CType(resources.GetObject("lblFilterIntro.ImeMode"), System.Windows.Forms.ImeMode)
        Me.lblFilterIntro.Location = CType(resources.GetObject("lblFilterIntro.Location"), System.Drawing.Point)
        Me.lblFilterIntro.Name = "lblFilterIntro"
        Me.lblFilterIntro.RightToLeft = CType(resources.GetObject("lblFilterIntro.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.lblFilterIntro.Size = CType(resources.GetObject("lblFilterIntro.Size"), System.Drawing.Size)
        Me.lblFilterIntro.TabIndex = CType(resources.GetObject("lblFilterIntro.TabIndex"), Integer)
        Me.lblFilterIntro.Text = resources.GetString("lblFilterIntro.Text")
        Me.lblFilterIntro.TextAlign = CType(resources.GetObject("lblFilterIntro.TextAlign"), System.Drawing.ContentAlignment)
        Me.lblFilterIntro.Visible = CType(resources.GetObject("lblFilterIntro.Visible"), Boolean)
        '
        'lstFormCombo
        '
        Me.lstFormCombo.AccessibleDescription = resources.GetString("lstFormCombo.AccessibleDescription")
        Me.lstFormCombo.AccessibleName = resources.GetString("lstFormCombo.AccessibleName")
        Me.lstFormCombo.Anchor = CType(resources.GetObject("lstFormCombo.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.lstFormCombo.BackgroundImage = CType(resources.GetObject("lstFormCombo.BackgroundImage"), System.Drawing.Image)
        Me.lstFormCombo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstFormCombo.ColumnWidth = CType(resources.GetObject("lstFormCombo.ColumnWidth"), Integer)
        Me.lstFormCombo.DisplayMember = "DISPLAYMEMBER"
        Me.lstFormCombo.Dock = CType(resources.GetObject("lstFormCombo.Dock"), System.Windows.Forms.DockStyle)
        Me.lstFormCombo.Enabled = CType(resources.GetObject("lstFormCombo.Enabled"), Boolean)
        Me.lstFormCombo.Font = CType(resources.GetObject("lstFormCombo.Font"), System.Drawing.Font)
        Me.lstFormCombo.HorizontalExtent = CType(resources.GetObject("lstFormCombo.HorizontalExtent"), Integer)
        Me.lstFormCombo.HorizontalScrollbar = CType(resources.GetObject("lstFormCombo.HorizontalScrollbar"), Boolean)
        Me.lstFormCombo.ImeMode = CType(resources.GetObject("lstFormCombo.ImeMode"), System.Windows.Forms.ImeMode)
        Me.lstFormCombo.IntegralHeight = CType(resources.GetObject("lstFormCombo.IntegralHeight"), Boolean)
        Me.lstFormCombo.ItemHeight = CType(resources.GetObject("lstFormCombo.ItemHeight"), Integer)
        Me.lstFormCombo.Location = CType(resources.GetObject("lstFormCombo.Location"), System.Drawing.Point)
        Me.lstFormCombo.Name = "lstFormCombo"
        Me.lstFormCombo.RightToLeft = CType(resources.GetObject("lstFormCombo.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.lstFormCombo.ScrollAlwaysVisible = CType(resources.GetObject("lstFormCombo.ScrollAlwaysVisible"), Boolean)
        Me.lstFormCombo.Size = CType(resources.GetObject("lstFormCombo.Size"), System.Drawing.Size)
        Me.lstFormCombo.TabIndex = CType(resources.GetObject("lstFormCombo.TabIndex"), Integer)
        Me.lstFormCombo.ValueMember = "VALUEMEMBER"
        Me.lstFormCombo.Visible = CType(resources.GetObject("lstFormCombo.Visible"), Boolean)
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
        'frmSaveFile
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
        Me.Controls.Add(Me.pnlStepTypeSelect)
        Me.Controls.Add(Me.pnlSaveItem)
        Me.Controls.Add(Me.pnlTitle)
        Me.Controls.Add(Me.btnPrev)
        Me.Controls.Add(Me.btnNext)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.pnlStepFilter)
        Me.Controls.Add(Me.pnlMerge1)
        Me.Controls.Add(Me.pnlStepSelectItem)
        Me.Controls.Add(Me.lstFormCombo)
        Me.Controls.Add(Me.pnlStep1)
        Me.Controls.Add(Me.pnlWizard)
        Me.Enabled = CType(resources.GetObject("$this.Enabled"), Boolean)
        Me.Font = CType(resources.GetObject("$this.Font"), System.Drawing.Font)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.ImeMode = CType(resources.GetObject("$this.ImeMode"), System.Windows.Forms.ImeMode)
        Me.Location = CType(resources.GetObject("$this.Location"), System.Drawing.Point)
        Me.MaximizeBox = False
        Me.MaximumSize = CType(resources.GetObject("$this.MaximumSize"), System.Drawing.Size)
        Me.MinimizeBox = False
        Me.MinimumSize = CType(resources.GetObject("$this.MinimumSize"), System.Drawing.Size)
        Me.Name = "frmSaveFile"
        Me.RightToLeft = CType(resources.GetObject("$this.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.ShowInTaskbar = False
        Me.StartPosition = CType(resources.GetObject("$this.StartPosition"), System.Windows.Forms.FormStartPosition)
        Me.Text = resources.GetString("$this.Text")
        Me.pnlWizard.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.pnlStep1.ResumeLayout(False)
        Me.pnlTitle.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.pnlMerge1.ResumeLayout(False)
        Me.pnlStepTypeSelect.ResumeLayout(False)
        Me.pnlAttachments.ResumeLayout(False)
        Me.pnlLinkType.ResumeLayout(False)
        Me.pnlStepSelectItem.ResumeLayout(False)
        Me.pnlSaveItem.ResumeLayout(False)
        Me.pnlStepFilter.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
