Option Explicit On 

Partial Class frmSelectRelItem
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents dgrRelItems As C1.Win.C1TrueDBGrid.C1TrueDBGrid
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents lblBook As System.Windows.Forms.Label
    Friend WithEvents cmbBooks As System.Windows.Forms.ComboBox
    Friend WithEvents chkAddressContact As System.Windows.Forms.CheckBox
    Friend WithEvents btnColExp As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents lblSelected As System.Windows.Forms.LinkLabel
    Friend WithEvents tltLinked As System.Windows.Forms.ToolTip
    Friend WithEvents btnCreateNewItem As System.Windows.Forms.Button
    Friend WithEvents oSelectRelItem As FenbeTra.SelectRelItemControl


    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmSelectRelItem))
        Me.dgrRelItems = New C1.Win.C1TrueDBGrid.C1TrueDBGrid()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.btnCreateNewItem = New System.Windows.Forms.Button()
        Me.lblSelected = New System.Windows.Forms.LinkLabel()
        Me.chkAddressContact = New System.Windows.Forms.CheckBox()
        Me.lblBook = New System.Windows.Forms.Label()
        Me.btnColExp = New System.Windows.Forms.Button()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.cmbBooks = New System.Windows.Forms.ComboBox()
        Me.tltLinked = New System.Windows.Forms.ToolTip(Me.components)
        Me.oSelectRelItem = New FenbeTra.SelectRelItemControl()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnOK
        '
        Me.btnOK.AccessibleDescription = resources.GetString("btnOK.AccessibleDescription")
        Me.btnOK.AccessibleName = resources.GetString("btnOK.AccessibleName")
        Me.btnOK.Anchor = CType(resources.GetObject("btnOK.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.btnOK.BackColor = System.Drawing.SystemColors.Control
        Me.btnOK.BackgroundImage = CType(resources.GetObject("btnOK.BackgroundImage"), System.Drawing.Image)
        Me.btnOK.Dock = CType(resources.GetObject("btnOK.Dock"), System.Windows.Forms.DockStyle)
        Me.btnOK.Enabled = CType(resources.GetObject("btnOK.Enabled"), Boolean)
        Me.btnOK.FlatStyle = CType(resources.GetObject("btnOK.FlatStyle"), System.Windows.Forms.FlatStyle)
        Me.btnOK.Font = CType(resources.GetObject("btnOK.Font"), System.Drawing.Font)
        Me.btnOK.Image = CType(resources.GetObject("btnOK.Image"), System.Drawing.Image)
        Me.btnOK.ImageAlign = CType(resources.GetObject("btnOK.ImageAlign"), System.Drawing.ContentAlignment)
        Me.btnOK.ImageIndex = CType(resources.GetObject("btnOK.ImageIndex"), Integer)
        Me.btnOK.ImeMode = CType(resources.GetObject("btnOK.ImeMode"), System.Windows.Forms.ImeMode)
        Me.btnOK.Location = CType(resources.GetObject("btnOK.Location"), System.Drawing.Point)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.RightToLeft = CType(resources.GetObject("btnOK.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.btnOK.Size = CType(resources.GetObject("btnOK.Size"), System.Drawing.Size)
        Me.btnOK.TabIndex = CType(resources.GetObject("btnOK.TabIndex"), Integer)
        Me.btnOK.Text = resources.GetString("btnOK.Text")
        Me.btnOK.TextAlign = CType(resources.GetObject("btnOK.TextAlign"), System.Drawing.ContentAlignment)
        Me.tltLinked.SetToolTip(Me.btnOK, resources.GetString("btnOK.ToolTip"))
        Me.ToolTip1.SetToolTip(Me.btnOK, resources.GetString("btnOK.ToolTip1"))
        Me.btnOK.Visible = CType(resources.GetObject("btnOK.Visible"), Boolean)
        '
        'btnCancel
        '
        Me.btnCancel.AccessibleDescription = resources.GetString("btnCancel.AccessibleDescription")
        Me.btnCancel.AccessibleName = resources.GetString("btnCancel.AccessibleName")
        Me.btnCancel.Anchor = CType(resources.GetObject("btnCancel.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.BackColor = System.Drawing.SystemColors.Control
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
        Me.tltLinked.SetToolTip(Me.btnCancel, resources.GetString("btnCancel.ToolTip"))
        Me.ToolTip1.SetToolTip(Me.btnCancel, resources.GetString("btnCancel.ToolTip1"))
        Me.btnCancel.Visible = CType(resources.GetObject("btnCancel.Visible"), Boolean)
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
        Me.Panel1.Controls.Add(Me.btnCreateNewItem)
        Me.Panel1.Controls.Add(Me.lblSelected)
        Me.Panel1.Controls.Add(Me.chkAddressContact)
        Me.Panel1.Controls.Add(Me.lblBook)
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
        Me.tltLinked.SetToolTip(Me.Panel1, resources.GetString("Panel1.ToolTip"))
        Me.ToolTip1.SetToolTip(Me.Panel1, resources.GetString("Panel1.ToolTip1"))
        Me.Panel1.Visible = CType(resources.GetObject("Panel1.Visible"), Boolean)
        '
        'lblSelected
        '
        Me.lblSelected.AccessibleDescription = resources.GetString("lblSelected.AccessibleDescription")
        Me.lblSelected.AccessibleName = resources.GetString("lblSelected.AccessibleName")
        Me.lblSelected.Anchor = CType(resources.GetObject("lblSelected.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.lblSelected.AutoSize = CType(resources.GetObject("lblSelected.AutoSize"), Boolean)
        Me.lblSelected.BackColor = System.Drawing.Color.Transparent
        Me.lblSelected.Dock = CType(resources.GetObject("lblSelected.Dock"), System.Windows.Forms.DockStyle)
        Me.lblSelected.Enabled = CType(resources.GetObject("lblSelected.Enabled"), Boolean)
        Me.lblSelected.Font = CType(resources.GetObject("lblSelected.Font"), System.Drawing.Font)
        Me.lblSelected.Image = CType(resources.GetObject("lblSelected.Image"), System.Drawing.Image)
        Me.lblSelected.ImageAlign = CType(resources.GetObject("lblSelected.ImageAlign"), System.Drawing.ContentAlignment)
        Me.lblSelected.ImageIndex = CType(resources.GetObject("lblSelected.ImageIndex"), Integer)
        Me.lblSelected.ImeMode = CType(resources.GetObject("lblSelected.ImeMode"), System.Windows.Forms.ImeMode)
        Me.lblSelected.LinkArea = CType(resources.GetObject("lblSelected.LinkArea"), System.Windows.Forms.LinkArea)
        Me.lblSelected.LinkColor = System.Drawing.Color.Blue
        Me.lblSelected.Location = CType(resources.GetObject("lblSelected.Location"), System.Drawing.Point)
        Me.lblSelected.Name = "lblSelected"
        Me.lblSelected.RightToLeft = CType(resources.GetObject("lblSelected.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.lblSelected.Size = CType(resources.GetObject("lblSelected.Size"), System.Drawing.Size)
        Me.lblSelected.TabIndex = CType(resources.GetObject("lblSelected.TabIndex"), Integer)
        Me.lblSelected.Text = resources.GetString("lblSelected.Text")
        Me.lblSelected.TextAlign = CType(resources.GetObject("lblSelected.TextAlign"), System.Drawing.ContentAlignment)
        Me.ToolTip1.SetToolTip(Me.lblSelected, resources.GetString("lblSelected.ToolTip"))
        Me.tltLinked.SetToolTip(Me.lblSelected, resources.GetString("lblSelected.ToolTip1"))
        Me.lblSelected.Visible = CType(resources.GetObject("lblSelected.Visible"), Boolean)
        Me.lblSelected.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'chkAddressContact
        '
        Me.chkAddressContact.AccessibleDescription = resources.GetString("chkAddressContact.AccessibleDescription")
        Me.chkAddressContact.AccessibleName = resources.GetString("chkAddressContact.AccessibleName")
        Me.chkAddressContact.Anchor = CType(resources.GetObject("chkAddressContact.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.chkAddressContact.Appearance = CType(resources.GetObject("chkAddressContact.Appearance"), System.Windows.Forms.Appearance)
        Me.chkAddressContact.BackColor = System.Drawing.Color.Transparent
        Me.chkAddressContact.BackgroundImage = CType(resources.GetObject("chkAddressContact.BackgroundImage"), System.Drawing.Image)
        Me.chkAddressContact.CheckAlign = CType(resources.GetObject("chkAddressContact.CheckAlign"), System.Drawing.ContentAlignment)
        Me.chkAddressContact.Dock = CType(resources.GetObject("chkAddressContact.Dock"), System.Windows.Forms.DockStyle)
        Me.chkAddressContact.Enabled = CType(resources.GetObject("chkAddressContact.Enabled"), Boolean)
        Me.chkAddressContact.FlatStyle = CType(resources.GetObject("chkAddressContact.FlatStyle"), System.Windows.Forms.FlatStyle)
        Me.chkAddressContact.Font = CType(resources.GetObject("chkAddressContact.Font"), System.Drawing.Font)
        Me.chkAddressContact.Image = CType(resources.GetObject("chkAddressContact.Image"), System.Drawing.Image)
        Me.chkAddressContact.ImageAlign = CType(resources.GetObject("chkAddressContact.ImageAlign"), System.Drawing.ContentAlignment)
        Me.chkAddressContact.ImageIndex = CType(resources.GetObject("chkAddressContact.ImageIndex"), Integer)
        Me.chkAddressContact.ImeMode = CType(resources.GetObject("chkAddressContact.ImeMode"), System.Windows.Forms.ImeMode)
        Me.chkAddressContact.Location = CType(resources.GetObject("chkAddressContact.Location"), System.Drawing.Point)
        Me.chkAddressContact.Name = "chkAddressContact"
        Me.chkAddressContact.RightToLeft = CType(resources.GetObject("chkAddressContact.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.chkAddressContact.Size = CType(resources.GetObject("chkAddressContact.Size"), System.Drawing.Size)
        Me.chkAddressContact.TabIndex = CType(resources.GetObject("chkAddressContact.TabIndex"), Integer)
        Me.chkAddressContact.Text = resources.GetString("chkAddressContact.Text")
        Me.chkAddressContact.TextAlign = CType(resources.GetObject("chkAddressContact.TextAlign"), System.Drawing.ContentAlignment)
        Me.tltLinked.SetToolTip(Me.chkAddressContact, resources.GetString("chkAddressContact.ToolTip"))
        Me.ToolTip1.SetToolTip(Me.chkAddressContact, resources.GetString("chkAddressContact.ToolTip1"))
        Me.chkAddressContact.Visible = CType(resources.GetObject("chkAddressContact.Visible"), Boolean)
        '
        'lblBook
        '
        Me.lblBook.AccessibleDescription = resources.GetString("lblBook.AccessibleDescription")
        Me.lblBook.AccessibleName = resources.GetString("lblBook.AccessibleName")
        Me.lblBook.Anchor = CType(resources.GetObject("lblBook.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.lblBook.AutoSize = CType(resources.GetObject("lblBook.AutoSize"), Boolean)
        Me.lblBook.BackColor = System.Drawing.Color.Transparent
        Me.lblBook.Dock = CType(resources.GetObject("lblBook.Dock"), System.Windows.Forms.DockStyle)
        Me.lblBook.Enabled = CType(resources.GetObject("lblBook.Enabled"), Boolean)
        Me.lblBook.Font = CType(resources.GetObject("lblBook.Font"), System.Drawing.Font)
        Me.lblBook.Image = CType(resources.GetObject("lblBook.Image"), System.Drawing.Image)
        Me.lblBook.ImageAlign = CType(resources.GetObject("lblBook.ImageAlign"), System.Drawing.ContentAlignment)
        Me.lblBook.ImageIndex = CType(resources.GetObject("lblBook.ImageIndex"), Integer)
        Me.lblBook.ImeMode = CType(resources.GetObject("lblBook.ImeMode"), System.Windows.Forms.ImeMode)
        Me.lblBook.Location = CType(resources.GetObject("lblBook.Location"), System.Drawing.Point)
        Me.lblBook.Name = "lblBook"
        Me.lblBook.RightToLeft = CType(resources.GetObject("lblBook.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.lblBook.Size = CType(resources.GetObject("lblBook.Size"), System.Drawing.Size)
        Me.lblBook.TabIndex = CType(resources.GetObject("lblBook.TabIndex"), Integer)
        Me.lblBook.Text = resources.GetString("lblBook.Text")
        Me.lblBook.TextAlign = CType(resources.GetObject("lblBook.TextAlign"), System.Drawing.ContentAlignment)
        Me.tltLinked.SetToolTip(Me.lblBook, resources.GetString("lblBook.ToolTip"))
        Me.ToolTip1.SetToolTip(Me.lblBook, resources.GetString("lblBook.ToolTip1"))
        Me.lblBook.Visible = CType(resources.GetObject("lblBook.Visible"), Boolean)
        '
        'btnColExp
        '
        Me.btnColExp.AccessibleDescription = resources.GetString("btnColExp.AccessibleDescription")
        Me.btnColExp.AccessibleName = resources.GetString("btnColExp.AccessibleName")
        Me.btnColExp.Anchor = CType(resources.GetObject("btnColExp.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.btnColExp.BackColor = System.Drawing.Color.White
        Me.btnColExp.BackgroundImage = CType(resources.GetObject("btnColExp.BackgroundImage"), System.Drawing.Image)
        Me.btnColExp.Dock = CType(resources.GetObject("btnColExp.Dock"), System.Windows.Forms.DockStyle)
        Me.btnColExp.Enabled = CType(resources.GetObject("btnColExp.Enabled"), Boolean)
        Me.btnColExp.FlatStyle = CType(resources.GetObject("btnColExp.FlatStyle"), System.Windows.Forms.FlatStyle)
        Me.btnColExp.Font = CType(resources.GetObject("btnColExp.Font"), System.Drawing.Font)
        Me.btnColExp.ForeColor = System.Drawing.Color.Black
        Me.btnColExp.Image = CType(resources.GetObject("btnColExp.Image"), System.Drawing.Image)
        Me.btnColExp.ImageIndex = CType(resources.GetObject("btnColExp.ImageIndex"), Integer)
        Me.btnColExp.ImageList = Me.ImageList1
        Me.btnColExp.ImeMode = CType(resources.GetObject("btnColExp.ImeMode"), System.Windows.Forms.ImeMode)
        Me.btnColExp.Location = CType(resources.GetObject("btnColExp.Location"), System.Drawing.Point)
        Me.btnColExp.Name = "btnColExp"
        Me.btnColExp.RightToLeft = CType(resources.GetObject("btnColExp.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.btnColExp.Size = CType(resources.GetObject("btnColExp.Size"), System.Drawing.Size)
        Me.btnColExp.TabIndex = CType(resources.GetObject("btnColExp.TabIndex"), Integer)
        Me.btnColExp.Text = resources.GetString("btnColExp.Text")
        Me.btnColExp.TextAlign = CType(resources.GetObject("btnColExp.TextAlign"), System.Drawing.ContentAlignment)
        Me.tltLinked.SetToolTip(Me.btnColExp, resources.GetString("btnColExp.ToolTip"))
        Me.ToolTip1.SetToolTip(Me.btnColExp, resources.GetString("btnColExp.ToolTip1"))
        Me.btnColExp.Visible = CType(resources.GetObject("btnColExp.Visible"), Boolean)
        '
        'ImageList1
        '
        Me.ImageList1.ImageSize = CType(resources.GetObject("ImageList1.ImageSize"), System.Drawing.Size)
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'cmbBooks
        '
        Me.cmbBooks.AccessibleDescription = resources.GetString("cmbBooks.AccessibleDescription")
        Me.cmbBooks.AccessibleName = resources.GetString("cmbBooks.AccessibleName")
        Me.cmbBooks.Anchor = CType(resources.GetObject("cmbBooks.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.cmbBooks.BackgroundImage = CType(resources.GetObject("cmbBooks.BackgroundImage"), System.Drawing.Image)
        Me.cmbBooks.Dock = CType(resources.GetObject("cmbBooks.Dock"), System.Windows.Forms.DockStyle)
        Me.cmbBooks.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBooks.Enabled = CType(resources.GetObject("cmbBooks.Enabled"), Boolean)
        Me.cmbBooks.Font = CType(resources.GetObject("cmbBooks.Font"), System.Drawing.Font)
        Me.cmbBooks.ImeMode = CType(resources.GetObject("cmbBooks.ImeMode"), System.Windows.Forms.ImeMode)
        Me.cmbBooks.IntegralHeight = CType(resources.GetObject("cmbBooks.IntegralHeight"), Boolean)
        Me.cmbBooks.ItemHeight = CType(resources.GetObject("cmbBooks.ItemHeight"), Integer)
        Me.cmbBooks.Location = CType(resources.GetObject("cmbBooks.Location"), System.Drawing.Point)
        Me.cmbBooks.MaxDropDownItems = CType(resources.GetObject("cmbBooks.MaxDropDownItems"), Integer)
        Me.cmbBooks.MaxLength = CType(resources.GetObject("cmbBooks.MaxLength"), Integer)
        Me.cmbBooks.Name = "cmbBooks"
        Me.cmbBooks.RightToLeft = CType(resources.GetObject("cmbBooks.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.cmbBooks.Size = CType(resources.GetObject("cmbBooks.Size"), System.Drawing.Size)
        Me.cmbBooks.TabIndex = CType(resources.GetObject("cmbBooks.TabIndex"), Integer)
        Me.cmbBooks.Text = resources.GetString("cmbBooks.Text")
        Me.ToolTip1.SetToolTip(Me.cmbBooks, resources.GetString("cmbBooks.ToolTip"))
        Me.tltLinked.SetToolTip(Me.cmbBooks, resources.GetString("cmbBooks.ToolTip1"))
        Me.cmbBooks.Visible = CType(resources.GetObject("cmbBooks.Visible"), Boolean)
        '
        'btnCreateNewItem
        '
        Me.btnCreateNewItem.AccessibleDescription = resources.GetString("btnCreateNewItem.AccessibleDescription")
        Me.btnCreateNewItem.AccessibleName = resources.GetString("btnCreateNewItem.AccessibleName")
        Me.btnCreateNewItem.Anchor = CType(resources.GetObject("btnCreateNewItem.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.btnCreateNewItem.BackColor = System.Drawing.SystemColors.Control
        Me.btnCreateNewItem.BackgroundImage = CType(resources.GetObject("btnCreateNewItem.BackgroundImage"), System.Drawing.Image)
        Me.btnCreateNewItem.Dock = CType(resources.GetObject("btnCreateNewItem.Dock"), System.Windows.Forms.DockStyle)
        Me.btnCreateNewItem.Enabled = CType(resources.GetObject("btnCreateNewItem.Enabled"), Boolean)
        Me.btnCreateNewItem.FlatStyle = CType(resources.GetObject("btnCreateNewItem.FlatStyle"), System.Windows.Forms.FlatStyle)
        Me.btnCreateNewItem.Font = CType(resources.GetObject("btnCreateNewItem.Font"), System.Drawing.Font)
        Me.btnCreateNewItem.Image = CType(resources.GetObject("btnCreateNewItem.Image"), System.Drawing.Image)
        Me.btnCreateNewItem.ImageIndex = CType(resources.GetObject("btnCreateNewItem.ImageIndex"), Integer)
        Me.btnCreateNewItem.ImeMode = CType(resources.GetObject("btnCreateNewItem.ImeMode"), System.Windows.Forms.ImeMode)
        Me.btnCreateNewItem.Location = CType(resources.GetObject("btnCreateNewItem.Location"), System.Drawing.Point)
        Me.btnCreateNewItem.Name = "btnCreateNewItem"
        Me.btnCreateNewItem.RightToLeft = CType(resources.GetObject("btnCreateNewItem.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.btnCreateNewItem.Size = CType(resources.GetObject("btnCreateNewItem.Size"), System.Drawing.Size)
        Me.btnCreateNewItem.TabIndex = CType(resources.GetObject("btnCreateNewItem.TabIndex"), Integer)
        Me.btnCreateNewItem.Text = resources.GetString("btnCreateNewItem.Text")
        Me.tltLinked.SetToolTip(Me.btnCreateNewItem, resources.GetString("btnCreateNewItem.ToolTip"))
        Me.ToolTip1.SetToolTip(Me.btnCreateNewItem, resources.GetString("btnCreateNewItem.ToolTip1"))
        Me.btnCreateNewItem.Visible = CType(resources.GetObject("btnCreateNewItem.Visible"), Boolean)
        '
        'oSelectRelItem
        '
        Me.oSelectRelItem.AccessibleDescription = resources.GetString("oSelectRelItem.AccessibleDescription")
        Me.oSelectRelItem.AccessibleName = resources.GetString("oSelectRelItem.AccessibleName")
        Me.oSelectRelItem.Anchor = CType(resources.GetObject("oSelectRelItem.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.oSelectRelItem.AutoScroll = CType(resources.GetObject("oSelectRelItem.AutoScroll"), Boolean)
        Me.oSelectRelItem.AutoScrollMargin = CType(resources.GetObject("oSelectRelItem.AutoScrollMargin"), System.Drawing.Size)
        Me.oSelectRelItem.AutoScrollMinSize = CType(resources.GetObject("oSelectRelItem.AutoScrollMinSize"), System.Drawing.Size)
        Me.oSelectRelItem.BackColor = System.Drawing.Color.White
        Me.oSelectRelItem.BackgroundImage = CType(resources.GetObject("oSelectRelItem.BackgroundImage"), System.Drawing.Image)
        Me.oSelectRelItem.BookKey = ""
        Me.oSelectRelItem.Cursor = System.Windows.Forms.Cursors.Default
        Me.oSelectRelItem.Dock = CType(resources.GetObject("oSelectRelItem.Dock"), System.Windows.Forms.DockStyle)
        Me.oSelectRelItem.Enabled = CType(resources.GetObject("oSelectRelItem.Enabled"), Boolean)
        Me.oSelectRelItem.Font = CType(resources.GetObject("oSelectRelItem.Font"), System.Drawing.Font)
        Me.oSelectRelItem.ImeMode = CType(resources.GetObject("oSelectRelItem.ImeMode"), System.Windows.Forms.ImeMode)
        Me.oSelectRelItem.IsHierarchicalBook = False
        Me.oSelectRelItem.IsLargeBook = False
        Me.oSelectRelItem.ItemTypeKey = ""
        Me.oSelectRelItem.Location = CType(resources.GetObject("oSelectRelItem.Location"), System.Drawing.Point)
        Me.oSelectRelItem.MaxOneSelection = False
        Me.oSelectRelItem.Name = "oSelectRelItem"
        Me.oSelectRelItem.RightToLeft = CType(resources.GetObject("oSelectRelItem.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.oSelectRelItem.SelectedHierarchicalBookPath = ""
        Me.oSelectRelItem.SelectedItems = Nothing
        Me.oSelectRelItem.Size = CType(resources.GetObject("oSelectRelItem.Size"), System.Drawing.Size)
        Me.oSelectRelItem.TabIndex = CType(resources.GetObject("oSelectRelItem.TabIndex"), Integer)
        Me.tltLinked.SetToolTip(Me.oSelectRelItem, resources.GetString("oSelectRelItem.ToolTip"))
        Me.ToolTip1.SetToolTip(Me.oSelectRelItem, resources.GetString("oSelectRelItem.ToolTip1"))
        Me.oSelectRelItem.UseStrictFilterCondition = False
        Me.oSelectRelItem.Visible = CType(resources.GetObject("oSelectRelItem.Visible"), Boolean)
        '
        'frmSelectRelItem
        '
        Me.AcceptButton = Me.btnOK
        Me.AccessibleDescription = resources.GetString("$this.AccessibleDescription")
        Me.AccessibleName = resources.GetString("$this.AccessibleName")
        Me.AutoScaleBaseSize = CType(resources.GetObject("$this.AutoScaleBaseSize"), System.Drawing.Size)
        Me.AutoScroll = CType(resources.GetObject("$this.AutoScroll"), Boolean)
        Me.AutoScrollMargin = CType(resources.GetObject("$this.AutoScrollMargin"), System.Drawing.Size)
        Me.AutoScrollMinSize = CType(resources.GetObject("$this.AutoScrollMinSize"), System.Drawing.Size)
        Me.BackColor = System.Drawing.Color.White
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = CType(resources.GetObject("$this.ClientSize"), System.Drawing.Size)
        Me.ControlBox = False
        Me.Controls.Add(Me.oSelectRelItem)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.cmbBooks)
        Me.Controls.Add(Me.btnColExp)
        Me.Controls.Add(Me.Panel1)
        Me.Enabled = CType(resources.GetObject("$this.Enabled"), Boolean)
        Me.Font = CType(resources.GetObject("$this.Font"), System.Drawing.Font)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.ImeMode = CType(resources.GetObject("$this.ImeMode"), System.Windows.Forms.ImeMode)
        Me.Location = CType(resources.GetObject("$this.Location"), System.Drawing.Point)
        Me.MaximumSize = CType(resources.GetObject("$this.MaximumSize"), System.Drawing.Size)
        Me.MinimumSize = CType(resources.GetObject("$this.MinimumSize"), System.Drawing.Size)
        Me.Name = "frmSelectRelItem"
        Me.RightToLeft = CType(resources.GetObject("$this.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.ShowInTaskbar = False
        Me.StartPosition = CType(resources.GetObject("$this.StartPosition"), System.Windows.Forms.FormStartPosition)
        Me.Text = resources.GetString("$this.Text")
        Me.tltLinked.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        Me.ToolTip1.SetToolTip(Me, resources.GetString("$this.ToolTip1"))
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
