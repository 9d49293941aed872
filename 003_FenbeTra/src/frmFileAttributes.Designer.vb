Partial Class frmFileAttributes
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents tabFile As System.Windows.Forms.TabPage
    Friend WithEvents tabDorneno As System.Windows.Forms.TabPage
    Friend WithEvents lblKey As System.Windows.Forms.Label
    Friend WithEvents lblServerFile As System.Windows.Forms.Label
    Friend WithEvents lblLocalFile As System.Windows.Forms.Label
    Friend WithEvents lblItem As System.Windows.Forms.Label
    Friend WithEvents lblSubject1 As System.Windows.Forms.Label
    Friend WithEvents lblBlobDate As System.Windows.Forms.Label
    Friend WithEvents txtOdmaKey As System.Windows.Forms.TextBox
    Friend WithEvents txtServerLoc As System.Windows.Forms.TextBox
    Friend WithEvents txtLocalLoc As System.Windows.Forms.TextBox
    Friend WithEvents lblDornenoWebLink As System.Windows.Forms.LinkLabel
    Friend WithEvents txtAuthor As System.Windows.Forms.TextBox
    Friend WithEvents lblAuthor As System.Windows.Forms.Label
    Friend WithEvents tabAttributes As System.Windows.Forms.TabControl
    Friend WithEvents txtItem As System.Windows.Forms.TextBox
    Friend WithEvents txtBlobDate As System.Windows.Forms.TextBox
    Friend WithEvents lblExtraInfo As System.Windows.Forms.Label
    Friend WithEvents txtSubject As System.Windows.Forms.TextBox
    Friend WithEvents chkHideDocument As System.Windows.Forms.CheckBox
    Friend WithEvents tabVersion As System.Windows.Forms.TabPage
    Friend WithEvents lblServerVersion As System.Windows.Forms.Label
    Friend WithEvents lblClientVersion As System.Windows.Forms.Label
    Friend WithEvents txtServerVersion As System.Windows.Forms.TextBox
    Friend WithEvents txtClientVersion As System.Windows.Forms.TextBox

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmFileAttributes))
        Me.tabAttributes = New System.Windows.Forms.TabControl()
        Me.tabDorneno = New System.Windows.Forms.TabPage()
        Me.chkHideDocument = New System.Windows.Forms.CheckBox()
        Me.txtSubject = New System.Windows.Forms.TextBox()
        Me.lblExtraInfo = New System.Windows.Forms.Label()
        Me.txtAuthor = New System.Windows.Forms.TextBox()
        Me.lblAuthor = New System.Windows.Forms.Label()
        Me.lblDornenoWebLink = New System.Windows.Forms.LinkLabel()
        Me.txtItem = New System.Windows.Forms.TextBox()
        Me.lblSubject1 = New System.Windows.Forms.Label()
        Me.lblItem = New System.Windows.Forms.Label()
        Me.lblBlobDate = New System.Windows.Forms.Label()
        Me.txtBlobDate = New System.Windows.Forms.TextBox()
        Me.tabFile = New System.Windows.Forms.TabPage()
        Me.lblLocalFile = New System.Windows.Forms.Label()
        Me.lblServerFile = New System.Windows.Forms.Label()
        Me.lblKey = New System.Windows.Forms.Label()
        Me.txtOdmaKey = New System.Windows.Forms.TextBox()
        Me.txtServerLoc = New System.Windows.Forms.TextBox()
        Me.txtLocalLoc = New System.Windows.Forms.TextBox()
        Me.tabVersion = New System.Windows.Forms.TabPage()
        Me.txtClientVersion = New System.Windows.Forms.TextBox()
        Me.txtServerVersion = New System.Windows.Forms.TextBox()
        Me.lblServerVersion = New System.Windows.Forms.Label()
        Me.lblClientVersion = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.tabAttributes.SuspendLayout()
        Me.tabDorneno.SuspendLayout()
        Me.tabFile.SuspendLayout()
        Me.tabVersion.SuspendLayout()
        Me.SuspendLayout()
        ' 
        'tabAttributes
        ' 
        Me.tabAttributes.AccessibleDescription = resources.GetString("tabAttributes.AccessibleDescription")
        Me.tabAttributes.AccessibleName = resources.GetString("tabAttributes.AccessibleName")
        Me.tabAttributes.Alignment = CType((resources.GetObject("tabAttributes.Alignment")), System.Windows.Forms.TabAlignment)
        Me.tabAttributes.Anchor = CType((resources.GetObject("tabAttributes.Anchor")), System.Windows.Forms.AnchorStyles)
        Me.tabAttributes.Appearance = CType((resources.GetObject("tabAttributes.Appearance")), System.Windows.Forms.TabAppearance)
        Me.tabAttributes.BackgroundImage = CType((resources.GetObject("tabAttributes.BackgroundImage")), System.Drawing.Image)
        Me.tabAttributes.Controls.Add(Me.tabDorneno)
        Me.tabAttributes.Controls.Add(Me.tabFile)
        Me.tabAttributes.Controls.Add(Me.tabVersion)
        Me.tabAttributes.Dock = CType((resources.GetObject("tabAttributes.Dock")), System.Windows.Forms.DockStyle)
        Me.tabAttributes.Enabled = CType((resources.GetObject("tabAttributes.Enabled")), Boolean)
        Me.tabAttributes.Font = CType((resources.GetObject("tabAttributes.Font")), System.Drawing.Font)
        Me.tabAttributes.HotTrack = True
        Me.tabAttributes.ImeMode = CType((resources.GetObject("tabAttributes.ImeMode")), System.Windows.Forms.ImeMode)
        Me.tabAttributes.ItemSize = CType((resources.GetObject("tabAttributes.ItemSize")), System.Drawing.Size)
        Me.tabAttributes.Location = CType((resources.GetObject("tabAttributes.Location")), System.Drawing.Point)
        Me.tabAttributes.Name = "tabAttributes"
        Me.tabAttributes.Padding = CType((resources.GetObject("tabAttributes.Padding")), System.Drawing.Point)
        Me.tabAttributes.RightToLeft = CType((resources.GetObject("tabAttributes.RightToLeft")), System.Windows.Forms.RightToLeft)
        Me.tabAttributes.SelectedIndex = 0
        Me.tabAttributes.ShowToolTips = CType((resources.GetObject("tabAttributes.ShowToolTips")), Boolean)
        Me.tabAttributes.Size = CType((resources.GetObject("tabAttributes.Size")), System.Drawing.Size)
        Me.tabAttributes.TabIndex = CType((resources.GetObject("tabAttributes.TabIndex")), Integer)
        Me.tabAttributes.Text = resources.GetString("tabAttributes.Text")
        Me.tabAttributes.Visible = CType((resources.GetObject("tabAttributes.Visible")), Boolean)
        ' 
        'tabDorneno
        ' 
        Me.tabDorneno.AccessibleDescription = resources.GetString("tabDorneno.AccessibleDescription")
        Me.tabDorneno.AccessibleName = resources.GetString("tabDorneno.AccessibleName")
        Me.tabDorneno.Anchor = CType((resources.GetObject("tabDorneno.Anchor")), System.Windows.Forms.AnchorStyles)
        Me.tabDorneno.AutoScroll = CType((resources.GetObject("tabDorneno.AutoScroll")), Boolean)
        Me.tabDorneno.AutoScrollMargin = CType((resources.GetObject("tabDorneno.AutoScrollMargin")), System.Drawing.Size)
        Me.tabDorneno.AutoScrollMinSize = CType((resources.GetObject("tabDorneno.AutoScrollMinSize")), System.Drawing.Size)
        Me.tabDorneno.BackColor = System.Drawing.Color.White
        Me.tabDorneno.BackgroundImage = CType((resources.GetObject("tabDorneno.BackgroundImage")), System.Drawing.Image)
        Me.tabDorneno.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tabDorneno.Controls.Add(Me.chkHideDocument)
        Me.tabDorneno.Controls.Add(Me.txtSubject)
        Me.tabDorneno.Controls.Add(Me.lblExtraInfo)
        Me.tabDorneno.Controls.Add(Me.txtAuthor)
        Me.tabDorneno.Controls.Add(Me.lblAuthor)
        Me.tabDorneno.Controls.Add(Me.lblDornenoWebLink)
        Me.tabDorneno.Controls.Add(Me.txtItem)
        Me.tabDorneno.Controls.Add(Me.lblSubject1)
        Me.tabDorneno.Controls.Add(Me.lblItem)
        Me.tabDorneno.Controls.Add(Me.lblBlobDate)
        Me.tabDorneno.Controls.Add(Me.txtBlobDate)
        Me.tabDorneno.Dock = CType((resources.GetObject("tabDorneno.Dock")), System.Windows.Forms.DockStyle)
        Me.tabDorneno.Enabled = CType((resources.GetObject("tabDorneno.Enabled")), Boolean)
        Me.tabDorneno.Font = CType((resources.GetObject("tabDorneno.Font")), System.Drawing.Font)
        Me.tabDorneno.ImageIndex = CType((resources.GetObject("tabDorneno.ImageIndex")), Integer)
        Me.tabDorneno.ImeMode = CType((resources.GetObject("tabDorneno.ImeMode")), System.Windows.Forms.ImeMode)
        Me.tabDorneno.Location = CType((resources.GetObject("tabDorneno.Location")), System.Drawing.Point)
        Me.tabDorneno.Name = "tabDorneno"
        Me.tabDorneno.RightToLeft = CType((resources.GetObject("tabDorneno.RightToLeft")), System.Windows.Forms.RightToLeft)
        Me.tabDorneno.Size = CType((resources.GetObject("tabDorneno.Size")), System.Drawing.Size)
        Me.tabDorneno.TabIndex = CType((resources.GetObject("tabDorneno.TabIndex")), Integer)
        Me.tabDorneno.Text = resources.GetString("tabDorneno.Text")
        Me.tabDorneno.ToolTipText = resources.GetString("tabDorneno.ToolTipText")
        Me.tabDorneno.Visible = CType((resources.GetObject("tabDorneno.Visible")), Boolean)
        ' 
        'chkHideDocument
        ' 
        Me.chkHideDocument.AccessibleDescription = resources.GetString("chkHideDocument.AccessibleDescription")
        Me.chkHideDocument.AccessibleName = resources.GetString("chkHideDocument.AccessibleName")
        Me.chkHideDocument.Anchor = CType((resources.GetObject("chkHideDocument.Anchor")), System.Windows.Forms.AnchorStyles)
        Me.chkHideDocument.Appearance = CType((resources.GetObject("chkHideDocument.Appearance")), System.Windows.Forms.Appearance)
        Me.chkHideDocument.BackColor = System.Drawing.Color.Transparent
        Me.chkHideDocument.BackgroundImage = CType((resources.GetObject("chkHideDocument.BackgroundImage")), System.Drawing.Image)
        Me.chkHideDocument.CheckAlign = CType((resources.GetObject("chkHideDocument.CheckAlign")), System.Drawing.ContentAlignment)
        Me.chkHideDocument.Dock = CType((resources.GetObject("chkHideDocument.Dock")), System.Windows.Forms.DockStyle)
        Me.chkHideDocument.Enabled = CType((resources.GetObject("chkHideDocument.Enabled")), Boolean)
        Me.chkHideDocument.FlatStyle = CType((resources.GetObject("chkHideDocument.FlatStyle")), System.Windows.Forms.FlatStyle)
        Me.chkHideDocument.Font = CType((resources.GetObject("chkHideDocument.Font")), System.Drawing.Font)
        Me.chkHideDocument.Image = CType((resources.GetObject("chkHideDocument.Image")), System.Drawing.Image)
        Me.chkHideDocument.ImageAlign = CType((resources.GetObject("chkHideDocument.ImageAlign")), System.Drawing.ContentAlignment)
        Me.chkHideDocument.ImageIndex = CType((resources.GetObject("chkHideDocument.ImageIndex")), Integer)
        Me.chkHideDocument.ImeMode = CType((resources.GetObject("chkHideDocument.ImeMode")), System.Windows.Forms.ImeMode)
        Me.chkHideDocument.Location = CType((resources.GetObject("chkHideDocument.Location")), System.Drawing.Point)
        Me.chkHideDocument.Name = "chkHideDocument"
        Me.chkHideDocument.RightToLeft = CType((resources.GetObject("chkHideDocument.RightToLeft")), System.Windows.Forms.RightToLeft)
        Me.chkHideDocument.Size = CType((resources.GetObject("chkHideDocument.Size")), System.Drawing.Size)
        Me.chkHideDocument.TabIndex = CType((resources.GetObject("chkHideDocument.TabIndex")), Integer)
        Me.chkHideDocument.Text = resources.GetString("chkHideDocument.Text")
        Me.chkHideDocument.TextAlign = CType((resources.GetObject("chkHideDocument.TextAlign")), System.Drawing.ContentAlignment)
        Me.chkHideDocument.Visible = CType((resources.GetObject("chkHideDocument.Visible")), Boolean)
        ' 
        'txtSubject
        ' 
        Me.txtSubject.AccessibleDescription = resources.GetString("txtSubject.AccessibleDescription")
        Me.txtSubject.AccessibleName = resources.GetString("txtSubject.AccessibleName")
        Me.txtSubject.Anchor = CType((resources.GetObject("txtSubject.Anchor")), System.Windows.Forms.AnchorStyles)
        Me.txtSubject.AutoSize = CType((resources.GetObject("txtSubject.AutoSize")), Boolean)
        Me.txtSubject.BackgroundImage = CType((resources.GetObject("txtSubject.BackgroundImage")), System.Drawing.Image)
        Me.txtSubject.Dock = CType((resources.GetObject("txtSubject.Dock")), System.Windows.Forms.DockStyle)
        Me.txtSubject.Enabled = CType((resources.GetObject("txtSubject.Enabled")), Boolean)
        Me.txtSubject.Font = CType((resources.GetObject("txtSubject.Font")), System.Drawing.Font)
        Me.txtSubject.ImeMode = CType((resources.GetObject("txtSubject.ImeMode")), System.Windows.Forms.ImeMode)
        Me.txtSubject.Location = CType((resources.GetObject("txtSubject.Location")), System.Drawing.Point)
        Me.txtSubject.MaxLength = CType((resources.GetObject("txtSubject.MaxLength")), Integer)
        Me.txtSubject.Multiline = CType((resources.GetObject("txtSubject.Multiline")), Boolean)
        Me.txtSubject.Name = "txtSubject"
        Me.txtSubject.PasswordChar = CType((resources.GetObject("txtSubject.PasswordChar")), Char)
        Me.txtSubject.RightToLeft = CType((resources.GetObject("txtSubject.RightToLeft")), System.Windows.Forms.RightToLeft)
        Me.txtSubject.ScrollBars = CType((resources.GetObject("txtSubject.ScrollBars")), System.Windows.Forms.ScrollBars)
        Me.txtSubject.Size = CType((resources.GetObject("txtSubject.Size")), System.Drawing.Size)
        Me.txtSubject.TabIndex = CType((resources.GetObject("txtSubject.TabIndex")), Integer)
        Me.txtSubject.Text = resources.GetString("txtSubject.Text")
        Me.txtSubject.TextAlign = CType((resources.GetObject("txtSubject.TextAlign")), System.Windows.Forms.HorizontalAlignment)
        Me.txtSubject.Visible = CType((resources.GetObject("txtSubject.Visible")), Boolean)
        Me.txtSubject.WordWrap = CType((resources.GetObject("txtSubject.WordWrap")), Boolean)
        ' 
        'lblExtraInfo
        ' 
        Me.lblExtraInfo.AccessibleDescription = resources.GetString("lblExtraInfo.AccessibleDescription")
        Me.lblExtraInfo.AccessibleName = resources.GetString("lblExtraInfo.AccessibleName")
        Me.lblExtraInfo.Anchor = CType((resources.GetObject("lblExtraInfo.Anchor")), System.Windows.Forms.AnchorStyles)
        Me.lblExtraInfo.AutoSize = CType((resources.GetObject("lblExtraInfo.AutoSize")), Boolean)
        Me.lblExtraInfo.BackColor = System.Drawing.Color.Transparent
        Me.lblExtraInfo.Dock = CType((resources.GetObject("lblExtraInfo.Dock")), System.Windows.Forms.DockStyle)
        Me.lblExtraInfo.Enabled = CType((resources.GetObject("lblExtraInfo.Enabled")), Boolean)
        Me.lblExtraInfo.Font = CType((resources.GetObject("lblExtraInfo.Font")), System.Drawing.Font)
        Me.lblExtraInfo.Image = CType((resources.GetObject("lblExtraInfo.Image")), System.Drawing.Image)
        Me.lblExtraInfo.ImageAlign = CType((resources.GetObject("lblExtraInfo.ImageAlign")), System.Drawing.ContentAlignment)
        Me.lblExtraInfo.ImageIndex = CType((resources.GetObject("lblExtraInfo.ImageIndex")), Integer)
        Me.lblExtraInfo.ImeMode = CType((resources.GetObject("lblExtraInfo.ImeMode")), System.Windows.Forms.ImeMode)
        Me.lblExtraInfo.Location = CType((resources.GetObject("lblExtraInfo.Location")), System.Drawing.Point)
        Me.lblExtraInfo.Name = "lblExtraInfo"
        Me.lblExtraInfo.RightToLeft = CType((resources.GetObject("lblExtraInfo.RightToLeft")), System.Windows.Forms.RightToLeft)
        Me.lblExtraInfo.Size = CType((resources.GetObject("lblExtraInfo.Size")), System.Drawing.Size)
        Me.lblExtraInfo.TabIndex = CType((resources.GetObject("lblExtraInfo.TabIndex")), Integer)
        Me.lblExtraInfo.Text = resources.GetString("lblExtraInfo.Text")
        Me.lblExtraInfo.TextAlign = CType((resources.GetObject("lblExtraInfo.TextAlign")), System.Drawing.ContentAlignment)
        Me.lblExtraInfo.Visible = CType((resources.GetObject("lblExtraInfo.Visible")), Boolean)
        ' 
        'txtAuthor
        ' 
        Me.txtAuthor.AccessibleDescription = resources.GetString("txtAuthor.AccessibleDescription")
        Me.txtAuthor.AccessibleName = resources.GetString("txtAuthor.AccessibleName")
        Me.txtAuthor.Anchor = CType((resources.GetObject("txtAuthor.Anchor")), System.Windows.Forms.AnchorStyles)
        Me.txtAuthor.AutoSize = CType((resources.GetObject("txtAuthor.AutoSize")), Boolean)
        Me.txtAuthor.BackColor = System.Drawing.Color.LightGray
        Me.txtAuthor.BackgroundImage = CType((resources.GetObject("txtAuthor.BackgroundImage")), System.Drawing.Image)
        Me.txtAuthor.Dock = CType((resources.GetObject("txtAuthor.Dock")), System.Windows.Forms.DockStyle)
        Me.txtAuthor.Enabled = CType((resources.GetObject("txtAuthor.Enabled")), Boolean)
        Me.txtAuthor.Font = CType((resources.GetObject("txtAuthor.Font")), System.Drawing.Font)
        Me.txtAuthor.ImeMode = CType((resources.GetObject("txtAuthor.ImeMode")), System.Windows.Forms.ImeMode)
        Me.txtAuthor.Location = CType((resources.GetObject("txtAuthor.Location")), System.Drawing.Point)
        Me.txtAuthor.MaxLength = CType((resources.GetObject("txtAuthor.MaxLength")), Integer)
        Me.txtAuthor.Multiline = CType((resources.GetObject("txtAuthor.Multiline")), Boolean)
        Me.txtAuthor.Name = "txtAuthor"
        Me.txtAuthor.PasswordChar = CType((resources.GetObject("txtAuthor.PasswordChar")), Char)
        Me.txtAuthor.ReadOnly = True
        Me.txtAuthor.RightToLeft = CType((resources.GetObject("txtAuthor.RightToLeft")), System.Windows.Forms.RightToLeft)
        Me.txtAuthor.ScrollBars = CType((resources.GetObject("txtAuthor.ScrollBars")), System.Windows.Forms.ScrollBars)
        Me.txtAuthor.Size = CType((resources.GetObject("txtAuthor.Size")), System.Drawing.Size)
        Me.txtAuthor.TabIndex = CType((resources.GetObject("txtAuthor.TabIndex")), Integer)
        Me.txtAuthor.Text = resources.GetString("txtAuthor.Text")
        Me.txtAuthor.TextAlign = CType((resources.GetObject("txtAuthor.TextAlign")), System.Windows.Forms.HorizontalAlignment)
        Me.txtAuthor.Visible = CType((resources.GetObject("txtAuthor.Visible")), Boolean)
        Me.txtAuthor.WordWrap = CType((resources.GetObject("txtAuthor.WordWrap")), Boolean)
        ' 
        'lblAuthor
        ' 
        Me.lblAuthor.AccessibleDescription = resources.GetString("lblAuthor.AccessibleDescription")
        Me.lblAuthor.AccessibleName = resources.GetString("lblAuthor.AccessibleName")
        Me.lblAuthor.Anchor = CType((resources.GetObject("lblAuthor.Anchor")), System.Windows.Forms.AnchorStyles)
        Me.lblAuthor.AutoSize = CType((resources.GetObject("lblAuthor.AutoSize")), Boolean)
        Me.lblAuthor.BackColor = System.Drawing.Color.Transparent
        Me.lblAuthor.Dock = CType((resources.GetObject("lblAuthor.Dock")), System.Windows.Forms.DockStyle)
        Me.lblAuthor.Enabled = CType((resources.GetObject("lblAuthor.Enabled")), Boolean)
        Me.lblAuthor.Font = CType((resources.GetObject("lblAuthor.Font")), System.Drawing.Font)
        Me.lblAuthor.Image = CType((resources.GetObject("lblAuthor.Image")), System.Drawing.Image)
        Me.lblAuthor.ImageAlign = CType((resources.GetObject("lblAuthor.ImageAlign")), System.Drawing.ContentAlignment)
        Me.lblAuthor.ImageIndex = CType((resources.GetObject("lblAuthor.ImageIndex")), Integer)
        Me.lblAuthor.ImeMode = CType((resources.GetObject("lblAuthor.ImeMode")), System.Windows.Forms.ImeMode)
        Me.lblAuthor.Location = CType((resources.GetObject("lblAuthor.Location")), System.Drawing.Point)
        Me.lblAuthor.Name = "lblAuthor"
        Me.lblAuthor.RightToLeft = CType((resources.GetObject("lblAuthor.RightToLeft")), System.Windows.Forms.RightToLeft)
        Me.lblAuthor.Size = CType((resources.GetObject("lblAuthor.Size")), System.Drawing.Size)
        Me.lblAuthor.TabIndex = CType((resources.GetObject("lblAuthor.TabIndex")), Integer)
        Me.lblAuthor.Text = resources.GetString("lblAuthor.Text")
        Me.lblAuthor.TextAlign = CType((resources.GetObject("lblAuthor.TextAlign")), System.Drawing.ContentAlignment)
        Me.lblAuthor.Visible = CType((resources.GetObject("lblAuthor.Visible")), Boolean)
        ' 
        'lblDornenoWebLink
        ' 
        Me.lblDornenoWebLink.AccessibleDescription = resources.GetString("lblDornenoWebLink.AccessibleDescription")
        Me.lblDornenoWebLink.AccessibleName = resources.GetString("lblDornenoWebLink.AccessibleName")
        Me.lblDornenoWebLink.Anchor = CType((resources.GetObject("lblDornenoWebLink.Anchor")), System.Windows.Forms.AnchorStyles)
        Me.lblDornenoWebLink.AutoSize = CType((resources.GetObject("lblDornenoWebLink.AutoSize")), Boolean)
        Me.lblDornenoWebLink.BackColor = System.Drawing.Color.Transparent
        Me.lblDornenoWebLink.Dock = CType((resources.GetObject("lblDornenoWebLink.Dock")), System.Windows.Forms.DockStyle)
        Me.lblDornenoWebLink.Enabled = CType((resources.GetObject("lblDornenoWebLink.Enabled")), Boolean)
        Me.lblDornenoWebLink.Font = CType((resources.GetObject("lblDornenoWebLink.Font")), System.Drawing.Font)
        Me.lblDornenoWebLink.Image = CType((resources.GetObject("lblDornenoWebLink.Image")), System.Drawing.Image)
        Me.lblDornenoWebLink.ImageAlign = CType((resources.GetObject("lblDornenoWebLink.ImageAlign")), System.Drawing.ContentAlignment)
        Me.lblDornenoWebLink.ImageIndex = CType((resources.GetObject("lblDornenoWebLink.ImageIndex")), Integer)
        Me.lblDornenoWebLink.ImeMode = CType((resources.GetObject("lblDornenoWebLink.ImeMode")), System.Windows.Forms.ImeMode)
        Me.lblDornenoWebLink.LinkArea = CType((resources.GetObject("lblDornenoWebLink.LinkArea")), System.Windows.Forms.LinkArea)
        Me.lblDornenoWebLink.Location = CType((resources.GetObject("lblDornenoWebLink.Location")), System.Drawing.Point)
        Me.lblDornenoWebLink.Name = "lblDornenoWebLink"
        Me.lblDornenoWebLink.RightToLeft = CType((resources.GetObject("lblDornenoWebLink.RightToLeft")), System.Windows.Forms.RightToLeft)
        Me.lblDornenoWebLink.Size = CType((resources.GetObject("lblDornenoWebLink.Size")), System.Drawing.Size)
        Me.lblDornenoWebLink.TabIndex = CType((resources.GetObject("lblDornenoWebLink.TabIndex")), Integer)
        Me.lblDornenoWebLink.TabStop = True
        Me.lblDornenoWebLink.Text = resources.GetString("lblDornenoWebLink.Text")
        Me.lblDornenoWebLink.TextAlign = CType((resources.GetObject("lblDornenoWebLink.TextAlign")), System.Drawing.ContentAlignment)
        Me.lblDornenoWebLink.Visible = CType((resources.GetObject("lblDornenoWebLink.Visible")), Boolean)
        ' 
        'txtItem
        ' 
        Me.txtItem.AccessibleDescription = resources.GetString("txtItem.AccessibleDescription")
        Me.txtItem.AccessibleName = resources.GetString("txtItem.AccessibleName")
        Me.txtItem.Anchor = CType((resources.GetObject("txtItem.Anchor")), System.Windows.Forms.AnchorStyles)
        Me.txtItem.AutoSize = CType((resources.GetObject("txtItem.AutoSize")), Boolean)
        Me.txtItem.BackColor = System.Drawing.Color.LightGray
        Me.txtItem.BackgroundImage = CType((resources.GetObject("txtItem.BackgroundImage")), System.Drawing.Image)
        Me.txtItem.Dock = CType((resources.GetObject("txtItem.Dock")), System.Windows.Forms.DockStyle)
        Me.txtItem.Enabled = CType((resources.GetObject("txtItem.Enabled")), Boolean)
        Me.txtItem.Font = CType((resources.GetObject("txtItem.Font")), System.Drawing.Font)
        Me.txtItem.ImeMode = CType((resources.GetObject("txtItem.ImeMode")), System.Windows.Forms.ImeMode)
        Me.txtItem.Location = CType((resources.GetObject("txtItem.Location")), System.Drawing.Point)
        Me.txtItem.MaxLength = CType((resources.GetObject("txtItem.MaxLength")), Integer)
        Me.txtItem.Multiline = CType((resources.GetObject("txtItem.Multiline")), Boolean)
        Me.txtItem.Name = "txtItem"
        Me.txtItem.PasswordChar = CType((resources.GetObject("txtItem.PasswordChar")), Char)
        Me.txtItem.ReadOnly = True
        Me.txtItem.RightToLeft = CType((resources.GetObject("txtItem.RightToLeft")), System.Windows.Forms.RightToLeft)
        Me.txtItem.ScrollBars = CType((resources.GetObject("txtItem.ScrollBars")), System.Windows.Forms.ScrollBars)
        Me.txtItem.Size = CType((resources.GetObject("txtItem.Size")), System.Drawing.Size)
        Me.txtItem.TabIndex = CType((resources.GetObject("txtItem.TabIndex")), Integer)
        Me.txtItem.Text = resources.GetString("txtItem.Text")
        Me.txtItem.TextAlign = CType((resources.GetObject("txtItem.TextAlign")), System.Windows.Forms.HorizontalAlignment)
        Me.txtItem.Visible = CType((resources.GetObject("txtItem.Visible")), Boolean)
        Me.txtItem.WordWrap = CType((resources.GetObject("txtItem.WordWrap")), Boolean)
        ' 
        'lblSubject1
        ' 
        Me.lblSubject1.AccessibleDescription = resources.GetString("lblSubject1.AccessibleDescription")
        Me.lblSubject1.AccessibleName = resources.GetString("lblSubject1.AccessibleName")
        Me.lblSubject1.Anchor = CType((resources.GetObject("lblSubject1.Anchor")), System.Windows.Forms.AnchorStyles)
        Me.lblSubject1.AutoSize = CType((resources.GetObject("lblSubject1.AutoSize")), Boolean)
        Me.lblSubject1.BackColor = System.Drawing.Color.Transparent
        Me.lblSubject1.Dock = CType((resources.GetObject("lblSubject1.Dock")), System.Windows.Forms.DockStyle)
        Me.lblSubject1.Enabled = CType((resources.GetObject("lblSubject1.Enabled")), Boolean)
        Me.lblSubject1.Font = CType((resources.GetObject("lblSubject1.Font")), System.Drawing.Font)
        Me.lblSubject1.Image = CType((resources.GetObject("lblSubject1.Image")), System.Drawing.Image)
        Me.lblSubject1.ImageAlign = CType((resources.GetObject("lblSubject1.ImageAlign")), System.Drawing.ContentAlignment)
        Me.lblSubject1.ImageIndex = CType((resources.GetObject("lblSubject1.ImageIndex")), Integer)
        Me.lblSubject1.ImeMode = CType((resources.GetObject("lblSubject1.ImeMode")), System.Windows.Forms.ImeMode)
        Me.lblSubject1.Location = CType((resources.GetObject("lblSubject1.Location")), System.Drawing.Point)
        Me.lblSubject1.Name = "lblSubject1"
        Me.lblSubject1.RightToLeft = CType((resources.GetObject("lblSubject1.RightToLeft")), System.Windows.Forms.RightToLeft)
        Me.lblSubject1.Size = CType((resources.GetObject("lblSubject1.Size")), System.Drawing.Size)
        Me.lblSubject1.TabIndex = CType((resources.GetObject("lblSubject1.TabIndex")), Integer)
        Me.lblSubject1.Text = resources.GetString("lblSubject1.Text")
        Me.lblSubject1.TextAlign = CType((resources.GetObject("lblSubject1.TextAlign")), System.Drawing.ContentAlignment)
        Me.lblSubject1.Visible = CType((resources.GetObject("lblSubject1.Visible")), Boolean)
        ' 
        'lblItem
        ' 
        Me.lblItem.AccessibleDescription = resources.GetString("lblItem.AccessibleDescription")
        Me.lblItem.AccessibleName = resources.GetString("lblItem.AccessibleName")
        Me.lblItem.Anchor = CType((resources.GetObject("lblItem.Anchor")), System.Windows.Forms.AnchorStyles)
        Me.lblItem.AutoSize = CType((resources.GetObject("lblItem.AutoSize")), Boolean)
        Me.lblItem.BackColor = System.Drawing.Color.Transparent
        Me.lblItem.Dock = CType((resources.GetObject("lblItem.Dock")), System.Windows.Forms.DockStyle)
        Me.lblItem.Enabled = CType((resources.GetObject("lblItem.Enabled")), Boolean)
        Me.lblItem.Font = CType((resources.GetObject("lblItem.Font")), System.Drawing.Font)
        Me.lblItem.Image = CType((resources.GetObject("lblItem.Image")), System.Drawing.Image)
        Me.lblItem.ImageAlign = CType((resources.GetObject("lblItem.ImageAlign")), System.Drawing.ContentAlignment)
        Me.lblItem.ImageIndex = CType((resources.GetObject("lblItem.ImageIndex")), Integer)
        Me.lblItem.ImeMode = CType((resources.GetObject("lblItem.ImeMode")), System.Windows.Forms.ImeMode)
        Me.lblItem.Location = CType((resources.GetObject("lblItem.Location")), System.Drawing.Point)
        Me.lblItem.Name = "lblItem"
        Me.lblItem.RightToLeft = CType((resources.GetObject("lblItem.RightToLeft")), System.Windows.Forms.RightToLeft)
        Me.lblItem.Size = CType((resources.GetObject("lblItem.Size")), System.Drawing.Size)
        Me.lblItem.TabIndex = CType((resources.GetObject("lblItem.TabIndex")), Integer)
        Me.lblItem.Text = resources.GetString("lblItem.Text")
        Me.lblItem.TextAlign = CType((resources.GetObject("lblItem.TextAlign")), System.Drawing.ContentAlignment)
        Me.lblItem.Visible = CType((resources.GetObject("lblItem.Visible")), Boolean)
        ' 
        'lblBlobDate
        ' 
        Me.lblBlobDate.AccessibleDescription = resources.GetString("lblBlobDate.AccessibleDescription")
        Me.lblBlobDate.AccessibleName = resources.GetString("lblBlobDate.AccessibleName")
        Me.lblBlobDate.Anchor = CType((resources.GetObject("lblBlobDate.Anchor")), System.Windows.Forms.AnchorStyles)
        Me.lblBlobDate.AutoSize = CType((resources.GetObject("lblBlobDate.AutoSize")), Boolean)
        Me.lblBlobDate.BackColor = System.Drawing.Color.Transparent
        Me.lblBlobDate.Dock = CType((resources.GetObject("lblBlobDate.Dock")), System.Windows.Forms.DockStyle)
        Me.lblBlobDate.Enabled = CType((resources.GetObject("lblBlobDate.Enabled")), Boolean)
        Me.lblBlobDate.Font = CType((resources.GetObject("lblBlobDate.Font")), System.Drawing.Font)
        Me.lblBlobDate.Image = CType((resources.GetObject("lblBlobDate.Image")), System.Drawing.Image)
        Me.lblBlobDate.ImageAlign = CType((resources.GetObject("lblBlobDate.ImageAlign")), System.Drawing.ContentAlignment)
        Me.lblBlobDate.ImageIndex = CType((resources.GetObject("lblBlobDate.ImageIndex")), Integer)
        Me.lblBlobDate.ImeMode = CType((resources.GetObject("lblBlobDate.ImeMode")), System.Windows.Forms.ImeMode)
        Me.lblBlobDate.Location = CType((resources.GetObject("lblBlobDate.Location")), System.Drawing.Point)
        Me.lblBlobDate.Name = "lblBlobDate"
        Me.lblBlobDate.RightToLeft = CType((resources.GetObject("lblBlobDate.RightToLeft")), System.Windows.Forms.RightToLeft)
        Me.lblBlobDate.Size = CType((resources.GetObject("lblBlobDate.Size")), System.Drawing.Size)
        Me.lblBlobDate.TabIndex = CType((resources.GetObject("lblBlobDate.TabIndex")), Integer)
        Me.lblBlobDate.Text = resources.GetString("lblBlobDate.Text")
        Me.lblBlobDate.TextAlign = CType((resources.GetObject("lblBlobDate.TextAlign")), System.Drawing.ContentAlignment)
        Me.lblBlobDate.Visible = CType((resources.GetObject("lblBlobDate.Visible")), Boolean)
        ' 
        'txtBlobDate
        ' 
        Me.txtBlobDate.AccessibleDescription = resources.GetString("txtBlobDate.AccessibleDescription")
        Me.txtBlobDate.AccessibleName = resources.GetString("txtBlobDate.AccessibleName")
        Me.txtBlobDate.Anchor = CType((resources.GetObject("txtBlobDate.Anchor")), System.Windows.Forms.AnchorStyles)
        Me.txtBlobDate.AutoSize = CType((resources.GetObject("txtBlobDate.AutoSize")), Boolean)
        Me.txtBlobDate.BackColor = System.Drawing.Color.LightGray
        Me.txtBlobDate.BackgroundImage = CType((resources.GetObject("txtBlobDate.BackgroundImage")), System.Drawing.Image)
        Me.txtBlobDate.Dock = CType((resources.GetObject("txtBlobDate.Dock")), System.Windows.Forms.DockStyle)
        Me.txtBlobDate.Enabled = CType((resources.GetObject("txtBlobDate.Enabled")), Boolean)
        Me.txtBlobDate.Font = CType((resources.GetObject("txtBlobDate.Font")), System.Drawing.Font)
        Me.txtBlobDate.ImeMode = CType((resources.GetObject("txtBlobDate.ImeMode")), System.Windows.Forms.ImeMode)
        Me.txtBlobDate.Location = CType((resources.GetObject("txtBlobDate.Location")), System.Drawing.Point)
        Me.txtBlobDate.MaxLength = CType((resources.GetObject("txtBlobDate.MaxLength")), Integer)
        Me.txtBlobDate.Multiline = CType((resources.GetObject("txtBlobDate.Multiline")), Boolean)
        Me.txtBlobDate.Name = "txtBlobDate"
        Me.txtBlobDate.PasswordChar = CType((resources.GetObject("txtBlobDate.PasswordChar")), Char)
        Me.txtBlobDate.ReadOnly = True
        Me.txtBlobDate.RightToLeft = CType((resources.GetObject("txtBlobDate.RightToLeft")), System.Windows.Forms.RightToLeft)
        Me.txtBlobDate.ScrollBars = CType((resources.GetObject("txtBlobDate.ScrollBars")), System.Windows.Forms.ScrollBars)
        Me.txtBlobDate.Size = CType((resources.GetObject("txtBlobDate.Size")), System.Drawing.Size)
        Me.txtBlobDate.TabIndex = CType((resources.GetObject("txtBlobDate.TabIndex")), Integer)
        Me.txtBlobDate.Text = resources.GetString("txtBlobDate.Text")
        Me.txtBlobDate.TextAlign = CType((resources.GetObject("txtBlobDate.TextAlign")), System.Windows.Forms.HorizontalAlignment)
        Me.txtBlobDate.Visible = CType((resources.GetObject("txtBlobDate.Visible")), Boolean)
        Me.txtBlobDate.WordWrap = CType((resources.GetObject("txtBlobDate.WordWrap")), Boolean)
        ' 
        'tabFile
        ' 
        Me.tabFile.AccessibleDescription = resources.GetString("tabFile.AccessibleDescription")
        Me.tabFile.AccessibleName = resources.GetString("tabFile.AccessibleName")
        Me.tabFile.Anchor = CType((resources.GetObject("tabFile.Anchor")), System.Windows.Forms.AnchorStyles)
        Me.tabFile.AutoScroll = CType((resources.GetObject("tabFile.AutoScroll")), Boolean)
        Me.tabFile.AutoScrollMargin = CType((resources.GetObject("tabFile.AutoScrollMargin")), System.Drawing.Size)
        Me.tabFile.AutoScrollMinSize = CType((resources.GetObject("tabFile.AutoScrollMinSize")), System.Drawing.Size)
        Me.tabFile.BackColor = System.Drawing.Color.White
        Me.tabFile.BackgroundImage = CType((resources.GetObject("tabFile.BackgroundImage")), System.Drawing.Image)
        Me.tabFile.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tabFile.Controls.Add(Me.lblLocalFile)
        Me.tabFile.Controls.Add(Me.lblServerFile)
        Me.tabFile.Controls.Add(Me.lblKey)
        Me.tabFile.Controls.Add(Me.txtOdmaKey)
        Me.tabFile.Controls.Add(Me.txtServerLoc)
        Me.tabFile.Controls.Add(Me.txtLocalLoc)
        Me.tabFile.Dock = CType((resources.GetObject("tabFile.Dock")), System.Windows.Forms.DockStyle)
        Me.tabFile.Enabled = CType((resources.GetObject("tabFile.Enabled")), Boolean)
        Me.tabFile.Font = CType((resources.GetObject("tabFile.Font")), System.Drawing.Font)
        Me.tabFile.ImageIndex = CType((resources.GetObject("tabFile.ImageIndex")), Integer)
        Me.tabFile.ImeMode = CType((resources.GetObject("tabFile.ImeMode")), System.Windows.Forms.ImeMode)
        Me.tabFile.Location = CType((resources.GetObject("tabFile.Location")), System.Drawing.Point)
        Me.tabFile.Name = "tabFile"
        Me.tabFile.RightToLeft = CType((resources.GetObject("tabFile.RightToLeft")), System.Windows.Forms.RightToLeft)
        Me.tabFile.Size = CType((resources.GetObject("tabFile.Size")), System.Drawing.Size)
        Me.tabFile.TabIndex = CType((resources.GetObject("tabFile.TabIndex")), Integer)
        Me.tabFile.Text = resources.GetString("tabFile.Text")
        Me.tabFile.ToolTipText = resources.GetString("tabFile.ToolTipText")
        Me.tabFile.Visible = CType((resources.GetObject("tabFile.Visible")), Boolean)
        ' 
        'lblLocalFile
        ' 
        Me.lblLocalFile.AccessibleDescription = resources.GetString("lblLocalFile.AccessibleDescription")
        Me.lblLocalFile.AccessibleName = resources.GetString("lblLocalFile.AccessibleName")
        Me.lblLocalFile.Anchor = CType((resources.GetObject("lblLocalFile.Anchor")), System.Windows.Forms.AnchorStyles)
        Me.lblLocalFile.AutoSize = CType((resources.GetObject("lblLocalFile.AutoSize")), Boolean)
        Me.lblLocalFile.BackColor = System.Drawing.Color.Transparent
        Me.lblLocalFile.Dock = CType((resources.GetObject("lblLocalFile.Dock")), System.Windows.Forms.DockStyle)
        Me.lblLocalFile.Enabled = CType((resources.GetObject("lblLocalFile.Enabled")), Boolean)
        Me.lblLocalFile.Font = CType((resources.GetObject("lblLocalFile.Font")), System.Drawing.Font)
        Me.lblLocalFile.Image = CType((resources.GetObject("lblLocalFile.Image")), System.Drawing.Image)
        Me.lblLocalFile.ImageAlign = CType((resources.GetObject("lblLocalFile.ImageAlign")), System.Drawing.ContentAlignment)
        Me.lblLocalFile.ImageIndex = CType((resources.GetObject("lblLocalFile.ImageIndex")), Integer)
        Me.lblLocalFile.ImeMode = CType((resources.GetObject("lblLocalFile.ImeMode")), System.Windows.Forms.ImeMode)
        Me.lblLocalFile.Location = CType((resources.GetObject("lblLocalFile.Location")), System.Drawing.Point)
        Me.lblLocalFile.Name = "lblLocalFile"
        Me.lblLocalFile.RightToLeft = CType((resources.GetObject("lblLocalFile.RightToLeft")), System.Windows.Forms.RightToLeft)
        Me.lblLocalFile.Size = CType((resources.GetObject("lblLocalFile.Size")), System.Drawing.Size)
        Me.lblLocalFile.TabIndex = CType((resources.GetObject("lblLocalFile.TabIndex")), Integer)
        Me.lblLocalFile.Text = resources.GetString("lblLocalFile.Text")
        Me.lblLocalFile.TextAlign = CType((resources.GetObject("lblLocalFile.TextAlign")), System.Drawing.ContentAlignment)
        Me.lblLocalFile.Visible = CType((resources.GetObject("lblLocalFile.Visible")), Boolean)
        ' 
        'lblServerFile
        ' 
        Me.lblServerFile.AccessibleDescription = resources.GetString("lblServerFile.AccessibleDescription")
        Me.lblServerFile.AccessibleName = resources.GetString("lblServerFile.AccessibleName")
        Me.lblServerFile.Anchor = CType((resources.GetObject("lblServerFile.Anchor")), System.Windows.Forms.AnchorStyles)
        Me.lblServerFile.AutoSize = CType((resources.GetObject("lblServerFile.AutoSize")), Boolean)
        Me.lblServerFile.BackColor = System.Drawing.Color.Transparent
        Me.lblServerFile.Dock = CType((resources.GetObject("lblServerFile.Dock")), System.Windows.Forms.DockStyle)
        Me.lblServerFile.Enabled = CType((resources.GetObject("lblServerFile.Enabled")), Boolean)
        Me.lblServerFile.Font = CType((resources.GetObject("lblServerFile.Font")), System.Drawing.Font)
        Me.lblServerFile.Image = CType((resources.GetObject("lblServerFile.Image")), System.Drawing.Image)
        Me.lblServerFile.ImageAlign = CType((resources.GetObject("lblServerFile.ImageAlign")), System.Drawing.ContentAlignment)
        Me.lblServerFile.ImageIndex = CType((resources.GetObject("lblServerFile.ImageIndex")), Integer)
        Me.lblServerFile.ImeMode = CType((resources.GetObject("lblServerFile.ImeMode")), System.Windows.Forms.ImeMode)
        Me.lblServerFile.Location = CType((resources.GetObject("lblServerFile.Location")), System.Drawing.Point)
        Me.lblServerFile.Name = "lblServerFile"
        Me.lblServerFile.RightToLeft = CType((resources.GetObject("lblServerFile.RightToLeft")), System.Windows.Forms.RightToLeft)
        Me.lblServerFile.Size = CType((resources.GetObject("lblServerFile.Size")), System.Drawing.Size)
        Me.lblServerFile.TabIndex = CType((resources.GetObject("lblServerFile.TabIndex")), Integer)
        Me.lblServerFile.Text = resources.GetString("lblServerFile.Text")
        Me.lblServerFile.TextAlign = CType((resources.GetObject("lblServerFile.TextAlign")), System.Drawing.ContentAlignment)
        Me.lblServerFile.Visible = CType((resources.GetObject("lblServerFile.Visible")), Boolean)
        ' 
        'lblKey
        ' 
        Me.lblKey.AccessibleDescription = resources.GetString("lblKey.AccessibleDescription")
        Me.lblKey.AccessibleName = resources.GetString("lblKey.AccessibleName")
        Me.lblKey.Anchor = CType((resources.GetObject("lblKey.Anchor")), System.Windows.Forms.AnchorStyles)
        Me.lblKey.AutoSize = CType((resources.GetObject("lblKey.AutoSize")), Boolean)
        Me.lblKey.BackColor = System.Drawing.Color.Transparent
        Me.lblKey.Dock = CType((resources.GetObject("lblKey.Dock")), System.Windows.Forms.DockStyle)
        Me.lblKey.Enabled = CType((resources.GetObject("lblKey.Enabled")), Boolean)
        Me.lblKey.Font = CType((resources.GetObject("lblKey.Font")), System.Drawing.Font)
        Me.lblKey.Image = CType((resources.GetObject("lblKey.Image")), System.Drawing.Image)
        Me.lblKey.ImageAlign = CType((resources.GetObject("lblKey.ImageAlign")), System.Drawing.ContentAlignment)
        Me.lblKey.ImageIndex = CType((resources.GetObject("lblKey.ImageIndex")), Integer)
        Me.lblKey.ImeMode = CType((resources.GetObject("lblKey.ImeMode")), System.Windows.Forms.ImeMode)
        Me.lblKey.Location = CType((resources.GetObject("lblKey.Location")), System.Drawing.Point)
        Me.lblKey.Name = "lblKey"
        Me.lblKey.RightToLeft = CType((resources.GetObject("lblKey.RightToLeft")), System.Windows.Forms.RightToLeft)
        Me.lblKey.Size = CType((resources.GetObject("lblKey.Size")), System.Drawing.Size)
        Me.lblKey.TabIndex = CType((resources.GetObject("lblKey.TabIndex")), Integer)
        Me.lblKey.Text = resources.GetString("lblKey.Text")
        Me.lblKey.TextAlign = CType((resources.GetObject("lblKey.TextAlign")), System.Drawing.ContentAlignment)
        Me.lblKey.Visible = CType((resources.GetObject("lblKey.Visible")), Boolean)
        ' 
        'txtOdmaKey
        ' 
        Me.txtOdmaKey.AccessibleDescription = resources.GetString("txtOdmaKey.AccessibleDescription")
        Me.txtOdmaKey.AccessibleName = resources.GetString("txtOdmaKey.AccessibleName")
        Me.txtOdmaKey.Anchor = CType((resources.GetObject("txtOdmaKey.Anchor")), System.Windows.Forms.AnchorStyles)
        Me.txtOdmaKey.AutoSize = CType((resources.GetObject("txtOdmaKey.AutoSize")), Boolean)
        Me.txtOdmaKey.BackColor = System.Drawing.Color.LightGray
        Me.txtOdmaKey.BackgroundImage = CType((resources.GetObject("txtOdmaKey.BackgroundImage")), System.Drawing.Image)
        Me.txtOdmaKey.Dock = CType((resources.GetObject("txtOdmaKey.Dock")), System.Windows.Forms.DockStyle)
        Me.txtOdmaKey.Enabled = CType((resources.GetObject("txtOdmaKey.Enabled")), Boolean)
        Me.txtOdmaKey.Font = CType((resources.GetObject("txtOdmaKey.Font")), System.Drawing.Font)
        Me.txtOdmaKey.ImeMode = CType((resources.GetObject("txtOdmaKey.ImeMode")), System.Windows.Forms.ImeMode)
        Me.txtOdmaKey.Location = CType((resources.GetObject("txtOdmaKey.Location")), System.Drawing.Point)
        Me.txtOdmaKey.MaxLength = CType((resources.GetObject("txtOdmaKey.MaxLength")), Integer)
        Me.txtOdmaKey.Multiline = CType((resources.GetObject("txtOdmaKey.Multiline")), Boolean)
        Me.txtOdmaKey.Name = "txtOdmaKey"
        Me.txtOdmaKey.PasswordChar = CType((resources.GetObject("txtOdmaKey.PasswordChar")), Char)
        Me.txtOdmaKey.ReadOnly = True
        Me.txtOdmaKey.RightToLeft = CType((resources.GetObject("txtOdmaKey.RightToLeft")), System.Windows.Forms.RightToLeft)
        Me.txtOdmaKey.ScrollBars = CType((resources.GetObject("txtOdmaKey.ScrollBars")), System.Windows.Forms.ScrollBars)
        Me.txtOdmaKey.Size = CType((resources.GetObject("txtOdmaKey.Size")), System.Drawing.Size)
        Me.txtOdmaKey.TabIndex = CType((resources.GetObject("txtOdmaKey.TabIndex")), Integer)
        Me.txtOdmaKey.Text = resources.GetString("txtOdmaKey.Text")
        Me.txtOdmaKey.TextAlign = CType((resources.GetObject("txtOdmaKey.TextAlign")), System.Windows.Forms.HorizontalAlignment)
        Me.txtOdmaKey.Visible = CType((resources.GetObject("txtOdmaKey.Visible")), Boolean)
        Me.txtOdmaKey.WordWrap = CType((resources.GetObject("txtOdmaKey.WordWrap")), Boolean)
        ' 
        'txtServerLoc
        ' 
        Me.txtServerLoc.AccessibleDescription = resources.GetString("txtServerLoc.AccessibleDescription")
        Me.txtServerLoc.AccessibleName = resources.GetString("txtServerLoc.AccessibleName")
        Me.txtServerLoc.Anchor = CType((resources.GetObject("txtServerLoc.Anchor")), System.Windows.Forms.AnchorStyles)
        Me.txtServerLoc.AutoSize = CType((resources.GetObject("txtServerLoc.AutoSize")), Boolean)
        Me.txtServerLoc.BackColor = System.Drawing.Color.LightGray
        Me.txtServerLoc.BackgroundImage = CType((resources.GetObject("txtServerLoc.BackgroundImage")), System.Drawing.Image)
        Me.txtServerLoc.Dock = CType((resources.GetObject("txtServerLoc.Dock")), System.Windows.Forms.DockStyle)
        Me.txtServerLoc.Enabled = CType((resources.GetObject("txtServerLoc.Enabled")), Boolean)
        Me.txtServerLoc.Font = CType((resources.GetObject("txtServerLoc.Font")), System.Drawing.Font)
        Me.txtServerLoc.ImeMode = CType((resources.GetObject("txtServerLoc.ImeMode")), System.Windows.Forms.ImeMode)
        Me.txtServerLoc.Location = CType((resources.GetObject("txtServerLoc.Location")), System.Drawing.Point)
        Me.txtServerLoc.MaxLength = CType((resources.GetObject("txtServerLoc.MaxLength")), Integer)
        Me.txtServerLoc.Multiline = CType((resources.GetObject("txtServerLoc.Multiline")), Boolean)
        Me.txtServerLoc.Name = "txtServerLoc"
        Me.txtServerLoc.PasswordChar = CType((resources.GetObject("txtServerLoc.PasswordChar")), Char)
        Me.txtServerLoc.ReadOnly = True
        Me.txtServerLoc.RightToLeft = CType((resources.GetObject("txtServerLoc.RightToLeft")), System.Windows.Forms.RightToLeft)
        Me.txtServerLoc.ScrollBars = CType((resources.GetObject("txtServerLoc.ScrollBars")), System.Windows.Forms.ScrollBars)
        Me.txtServerLoc.Size = CType((resources.GetObject("txtServerLoc.Size")), System.Drawing.Size)
        Me.txtServerLoc.TabIndex = CType((resources.GetObject("txtServerLoc.TabIndex")), Integer)
        Me.txtServerLoc.Text = resources.GetString("txtServerLoc.Text")
        Me.txtServerLoc.TextAlign = CType((resources.GetObject("txtServerLoc.TextAlign")), System.Windows.Forms.HorizontalAlignment)
        Me.txtServerLoc.Visible = CType((resources.GetObject("txtServerLoc.Visible")), Boolean)
        Me.txtServerLoc.WordWrap = CType((resources.GetObject("txtServerLoc.WordWrap")), Boolean)
        ' 
        'txtLocalLoc
        ' 
        Me.txtLocalLoc.AccessibleDescription = resources.GetString("txtLocalLoc.AccessibleDescription")
        Me.txtLocalLoc.AccessibleName = resources.GetString("txtLocalLoc.AccessibleName")
        Me.txtLocalLoc.Anchor = CType((resources.GetObject("txtLocalLoc.Anchor")), System.Windows.Forms.AnchorStyles)
        Me.txtLocalLoc.AutoSize = CType((resources.GetObject("txtLocalLoc.AutoSize")), Boolean)
        Me.txtLocalLoc.BackColor = System.Drawing.Color.LightGray
        Me.txtLocalLoc.BackgroundImage = CType((resources.GetObject("txtLocalLoc.BackgroundImage")), System.Drawing.Image)
        Me.txtLocalLoc.Dock = CType((resources.GetObject("txtLocalLoc.Dock")), System.Windows.Forms.DockStyle)
        Me.txtLocalLoc.Enabled = CType((resources.GetObject("txtLocalLoc.Enabled")), Boolean)
        Me.txtLocalLoc.Font = CType((resources.GetObject("txtLocalLoc.Font")), System.Drawing.Font)
        Me.txtLocalLoc.ImeMode = CType((resources.GetObject("txtLocalLoc.ImeMode")), System.Windows.Forms.ImeMode)
        Me.txtLocalLoc.Location = CType((resources.GetObject("txtLocalLoc.Location")), System.Drawing.Point)
        Me.txtLocalLoc.MaxLength = CType((resources.GetObject("txtLocalLoc.MaxLength")), Integer)
        Me.txtLocalLoc.Multiline = CType((resources.GetObject("txtLocalLoc.Multiline")), Boolean)
        Me.txtLocalLoc.Name = "txtLocalLoc"
        Me.txtLocalLoc.PasswordChar = CType((resources.GetObject("txtLocalLoc.PasswordChar")), Char)
        Me.txtLocalLoc.ReadOnly = True
        Me.txtLocalLoc.RightToLeft = CType((resources.GetObject("txtLocalLoc.RightToLeft")), System.Windows.Forms.RightToLeft)
        Me.txtLocalLoc.ScrollBars = CType((resources.GetObject("txtLocalLoc.ScrollBars")), System.Windows.Forms.ScrollBars)
        Me.txtLocalLoc.Size = CType((resources.GetObject("txtLocalLoc.Size")), System.Drawing.Size)
        Me.txtLocalLoc.TabIndex = CType((resources.GetObject("txtLocalLoc.TabIndex")), Integer)
        Me.txtLocalLoc.Text = resources.GetString("txtLocalLoc.Text")
        Me.txtLocalLoc.TextAlign = CType((resources.GetObject("txtLocalLoc.TextAlign")), System.Windows.Forms.HorizontalAlignment)
        Me.txtLocalLoc.Visible = CType((resources.GetObject("txtLocalLoc.Visible")), Boolean)
        Me.txtLocalLoc.WordWrap = CType((resources.GetObject("txtLocalLoc.WordWrap")), Boolean)
        ' 
        'tabVersion
        ' 
        Me.tabVersion.AccessibleDescription = resources.GetString("tabVersion.AccessibleDescription")
        Me.tabVersion.AccessibleName = resources.GetString("tabVersion.AccessibleName")
        Me.tabVersion.Anchor = CType((resources.GetObject("tabVersion.Anchor")), System.Windows.Forms.AnchorStyles)
        Me.tabVersion.AutoScroll = CType((resources.GetObject("tabVersion.AutoScroll")), Boolean)
        Me.tabVersion.AutoScrollMargin = CType((resources.GetObject("tabVersion.AutoScrollMargin")), System.Drawing.Size)
        Me.tabVersion.AutoScrollMinSize = CType((resources.GetObject("tabVersion.AutoScrollMinSize")), System.Drawing.Size)
        Me.tabVersion.BackgroundImage = CType((resources.GetObject("tabVersion.BackgroundImage")), System.Drawing.Image)
        Me.tabVersion.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.tabVersion.Controls.Add(Me.txtClientVersion)
        Me.tabVersion.Controls.Add(Me.txtServerVersion)
        Me.tabVersion.Controls.Add(Me.lblServerVersion)
        Me.tabVersion.Controls.Add(Me.lblClientVersion)
        Me.tabVersion.Dock = CType((resources.GetObject("tabVersion.Dock")), System.Windows.Forms.DockStyle)
        Me.tabVersion.Enabled = CType((resources.GetObject("tabVersion.Enabled")), Boolean)
        Me.tabVersion.Font = CType((resources.GetObject("tabVersion.Font")), System.Drawing.Font)
        Me.tabVersion.ImageIndex = CType((resources.GetObject("tabVersion.ImageIndex")), Integer)
        Me.tabVersion.ImeMode = CType((resources.GetObject("tabVersion.ImeMode")), System.Windows.Forms.ImeMode)
        Me.tabVersion.Location = CType((resources.GetObject("tabVersion.Location")), System.Drawing.Point)
        Me.tabVersion.Name = "tabVersion"
        Me.tabVersion.RightToLeft = CType((resources.GetObject("tabVersion.RightToLeft")), System.Windows.Forms.RightToLeft)
        Me.tabVersion.Size = CType((resources.GetObject("tabVersion.Size")), System.Drawing.Size)
        Me.tabVersion.TabIndex = CType((resources.GetObject("tabVersion.TabIndex")), Integer)
        Me.tabVersion.Text = resources.GetString("tabVersion.Text")
        Me.tabVersion.ToolTipText = resources.GetString("tabVersion.ToolTipText")
        Me.tabVersion.Visible = CType((resources.GetObject("tabVersion.Visible")), Boolean)
        ' 
        'txtClientVersion
        ' 
        Me.txtClientVersion.AccessibleDescription = resources.GetString("txtClientVersion.AccessibleDescription")
        Me.txtClientVersion.AccessibleName = resources.GetString("txtClientVersion.AccessibleName")
        Me.txtClientVersion.Anchor = CType((resources.GetObject("txtClientVersion.Anchor")), System.Windows.Forms.AnchorStyles)
        Me.txtClientVersion.AutoSize = CType((resources.GetObject("txtClientVersion.AutoSize")), Boolean)
        Me.txtClientVersion.BackColor = System.Drawing.Color.LightGray
        Me.txtClientVersion.BackgroundImage = CType((resources.GetObject("txtClientVersion.BackgroundImage")), System.Drawing.Image)
        Me.txtClientVersion.Dock = CType((resources.GetObject("txtClientVersion.Dock")), System.Windows.Forms.DockStyle)
        Me.txtClientVersion.Enabled = CType((resources.GetObject("txtClientVersion.Enabled")), Boolean)
        Me.txtClientVersion.Font = CType((resources.GetObject("txtClientVersion.Font")), System.Drawing.Font)
        Me.txtClientVersion.ImeMode = CType((resources.GetObject("txtClientVersion.ImeMode")), System.Windows.Forms.ImeMode)
        Me.txtClientVersion.Location = CType((resources.GetObject("txtClientVersion.Location")), System.Drawing.Point)
        Me.txtClientVersion.MaxLength = CType((resources.GetObject("txtClientVersion.MaxLength")), Integer)
        Me.txtClientVersion.Multiline = CType((resources.GetObject("txtClientVersion.Multiline")), Boolean)
        Me.txtClientVersion.Name = "txtClientVersion"
        Me.txtClientVersion.PasswordChar = CType((resources.GetObject("txtClientVersion.PasswordChar")), Char)
        Me.txtClientVersion.ReadOnly = True
        Me.txtClientVersion.RightToLeft = CType((resources.GetObject("txtClientVersion.RightToLeft")), System.Windows.Forms.RightToLeft)
        Me.txtClientVersion.ScrollBars = CType((resources.GetObject("txtClientVersion.ScrollBars")), System.Windows.Forms.ScrollBars)
        Me.txtClientVersion.Size = CType((resources.GetObject("txtClientVersion.Size")), System.Drawing.Size)
        Me.txtClientVersion.TabIndex = CType((resources.GetObject("txtClientVersion.TabIndex")), Integer)
        Me.txtClientVersion.Text = resources.GetString("txtClientVersion.Text")
        Me.txtClientVersion.TextAlign = CType((resources.GetObject("txtClientVersion.TextAlign")), System.Windows.Forms.HorizontalAlignment)
        Me.txtClientVersion.Visible = CType((resources.GetObject("txtClientVersion.Visible")), Boolean)
        Me.txtClientVersion.WordWrap = CType((resources.GetObject("txtClientVersion.WordWrap")), Boolean)
        ' 
        'txtServerVersion
        ' 
        Me.txtServerVersion.AccessibleDescription = resources.GetString("txtServerVersion.AccessibleDescription")
        Me.txtServerVersion.AccessibleName = resources.GetString("txtServerVersion.AccessibleName")
        Me.txtServerVersion.Anchor = CType((resources.GetObject("txtServerVersion.Anchor")), System.Windows.Forms.AnchorStyles)
        Me.txtServerVersion.AutoSize = CType((resources.GetObject("txtServerVersion.AutoSize")), Boolean)
        Me.txtServerVersion.BackColor = System.Drawing.Color.LightGray
        Me.txtServerVersion.BackgroundImage = CType((resources.GetObject("txtServerVersion.BackgroundImage")), System.Drawing.Image)
        Me.txtServerVersion.Dock = CType((resources.GetObject("txtServerVersion.Dock")), System.Windows.Forms.DockStyle)
        Me.txtServerVersion.Enabled = CType((resources.GetObject("txtServerVersion.Enabled")), Boolean)
        Me.txtServerVersion.Font = CType((resources.GetObject("txtServerVersion.Font")), System.Drawing.Font)
        Me.txtServerVersion.ImeMode = CType((resources.GetObject("txtServerVersion.ImeMode")), System.Windows.Forms.ImeMode)
        Me.txtServerVersion.Location = CType((resources.GetObject("txtServerVersion.Location")), System.Drawing.Point)
        Me.txtServerVersion.MaxLength = CType((resources.GetObject("txtServerVersion.MaxLength")), Integer)
        Me.txtServerVersion.Multiline = CType((resources.GetObject("txtServerVersion.Multiline")), Boolean)
        Me.txtServerVersion.Name = "txtServerVersion"
        Me.txtServerVersion.PasswordChar = CType((resources.GetObject("txtServerVersion.PasswordChar")), Char)
        Me.txtServerVersion.ReadOnly = True
        Me.txtServerVersion.RightToLeft = CType((resources.GetObject("txtServerVersion.RightToLeft")), System.Windows.Forms.RightToLeft)
        Me.txtServerVersion.ScrollBars = CType((resources.GetObject("txtServerVersion.ScrollBars")), System.Windows.Forms.ScrollBars)
        Me.txtServerVersion.Size = CType((resources.GetObject("txtServerVersion.Size")), System.Drawing.Size)
        Me.txtServerVersion.TabIndex = CType((resources.GetObject("txtServerVersion.TabIndex")), Integer)
        Me.txtServerVersion.Text = resources.GetString("txtServerVersion.Text")
        Me.txtServerVersion.TextAlign = CType((resources.GetObject("txtServerVersion.TextAlign")), System.Windows.Forms.HorizontalAlignment)
        Me.txtServerVersion.Visible = CType((resources.GetObject("txtServerVersion.Visible")), Boolean)
        Me.txtServerVersion.WordWrap = CType((resources.GetObject("txtServerVersion.WordWrap")), Boolean)
        ' 
        'lblServerVersion
        ' 
        Me.lblServerVersion.AccessibleDescription = resources.GetString("lblServerVersion.AccessibleDescription")
        Me.lblServerVersion.AccessibleName = resources.GetString("lblServerVersion.AccessibleName")
        Me.lblServerVersion.Anchor = CType((resources.GetObject("lblServerVersion.Anchor")), System.Windows.Forms.AnchorStyles)
        Me.lblServerVersion.AutoSize = CType((resources.GetObject("lblServerVersion.AutoSize")), Boolean)
        Me.lblServerVersion.BackColor = System.Drawing.Color.Transparent
        Me.lblServerVersion.Dock = CType((resources.GetObject("lblServerVersion.Dock")), System.Windows.Forms.DockStyle)
        Me.lblServerVersion.Enabled = CType((resources.GetObject("lblServerVersion.Enabled")), Boolean)
        Me.lblServerVersion.Font = CType((resources.GetObject("lblServerVersion.Font")), System.Drawing.Font)
        Me.lblServerVersion.Image = CType((resources.GetObject("lblServerVersion.Image")), System.Drawing.Image)
        Me.lblServerVersion.ImageAlign = CType((resources.GetObject("lblServerVersion.ImageAlign")), System.Drawing.ContentAlignment)
        Me.lblServerVersion.ImageIndex = CType((resources.GetObject("lblServerVersion.ImageIndex")), Integer)
        Me.lblServerVersion.ImeMode = CType((resources.GetObject("lblServerVersion.ImeMode")), System.Windows.Forms.ImeMode)
        Me.lblServerVersion.Location = CType((resources.GetObject("lblServerVersion.Location")), System.Drawing.Point)
        Me.lblServerVersion.Name = "lblServerVersion"
        Me.lblServerVersion.RightToLeft = CType((resources.GetObject("lblServerVersion.RightToLeft")), System.Windows.Forms.RightToLeft)
        Me.lblServerVersion.Size = CType((resources.GetObject("lblServerVersion.Size")), System.Drawing.Size)
        Me.lblServerVersion.TabIndex = CType((resources.GetObject("lblServerVersion.TabIndex")), Integer)
        Me.lblServerVersion.Text = resources.GetString("lblServerVersion.Text")
        Me.lblServerVersion.TextAlign = CType((resources.GetObject("lblServerVersion.TextAlign")), System.Drawing.ContentAlignment)
        Me.lblServerVersion.Visible = CType((resources.GetObject("lblServerVersion.Visible")), Boolean)
        ' 
        'lblClientVersion
        ' 
        Me.lblClientVersion.AccessibleDescription = resources.GetString("lblClientVersion.AccessibleDescription")
        Me.lblClientVersion.AccessibleName = resources.GetString("lblClientVersion.AccessibleName")
        Me.lblClientVersion.Anchor = CType((resources.GetObject("lblClientVersion.Anchor")), System.Windows.Forms.AnchorStyles)
        Me.lblClientVersion.AutoSize = CType((resources.GetObject("lblClientVersion.AutoSize")), Boolean)
        Me.lblClientVersion.BackColor = System.Drawing.Color.Transparent
        Me.lblClientVersion.Dock = CType((resources.GetObject("lblClientVersion.Dock")), System.Windows.Forms.DockStyle)
        Me.lblClientVersion.Enabled = CType((resources.GetObject("lblClientVersion.Enabled")), Boolean)
        Me.lblClientVersion.Font = CType((resources.GetObject("lblClientVersion.Font")), System.Drawing.Font)
        Me.lblClientVersion.Image = CType((resources.GetObject("lblClientVersion.Image")), System.Drawing.Image)
        Me.lblClientVersion.ImageAlign = CType((resources.GetObject("lblClientVersion.ImageAlign")), System.Drawing.ContentAlignment)
        Me.lblClientVersion.ImageIndex = CType((resources.GetObject("lblClientVersion.ImageIndex")), Integer)
        Me.lblClientVersion.ImeMode = CType((resources.GetObject("lblClientVersion.ImeMode")), System.Windows.Forms.ImeMode)
        Me.lblClientVersion.Location = CType((resources.GetObject("lblClientVersion.Location")), System.Drawing.Point)
        Me.lblClientVersion.Name = "lblClientVersion"
        Me.lblClientVersion.RightToLeft = CType((resources.GetObject("lblClientVersion.RightToLeft")), System.Windows.Forms.RightToLeft)
        Me.lblClientVersion.Size = CType((resources.GetObject("lblClientVersion.Size")), System.Drawing.Size)
        Me.lblClientVersion.TabIndex = CType((resources.GetObject("lblClientVersion.TabIndex")), Integer)
        Me.lblClientVersion.Text = resources.GetString("lblClientVersion.Text")
        Me.lblClientVersion.TextAlign = CType((resources.GetObject("lblClientVersion.TextAlign")), System.Drawing.ContentAlignment)
        Me.lblClientVersion.Visible = CType((resources.GetObject("lblClientVersion.Visible")), Boolean)
        ' 
        'btnCancel
        ' 
        Me.btnCancel.AccessibleDescription = resources.GetString("btnCancel.AccessibleDescription")
        Me.btnCancel.AccessibleName = resources.GetString("btnCancel.AccessibleName")
        Me.btnCancel.Anchor = CType((resources.GetObject("btnCancel.Anchor")), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.BackgroundImage = CType((resources.GetObject("btnCancel.BackgroundImage")), System.Drawing.Image)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Dock = CType((resources.GetObject("btnCancel.Dock")), System.Windows.Forms.DockStyle)
        Me.btnCancel.Enabled = CType((resources.GetObject("btnCancel.Enabled")), Boolean)
        Me.btnCancel.FlatStyle = CType((resources.GetObject("btnCancel.FlatStyle")), System.Windows.Forms.FlatStyle)
        Me.btnCancel.Font = CType((resources.GetObject("btnCancel.Font")), System.Drawing.Font)
        Me.btnCancel.Image = CType((resources.GetObject("btnCancel.Image")), System.Drawing.Image)
        Me.btnCancel.ImageAlign = CType((resources.GetObject("btnCancel.ImageAlign")), System.Drawing.ContentAlignment)
        Me.btnCancel.ImageIndex = CType((resources.GetObject("btnCancel.ImageIndex")), Integer)
        Me.btnCancel.ImeMode = CType((resources.GetObject("btnCancel.ImeMode")), System.Windows.Forms.ImeMode)
        Me.btnCancel.Location = CType((resources.GetObject("btnCancel.Location")), System.Drawing.Point)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.RightToLeft = CType((resources.GetObject("btnCancel.RightToLeft")), System.Windows.Forms.RightToLeft)
        Me.btnCancel.Size = CType((resources.GetObject("btnCancel.Size")), System.Drawing.Size)
        Me.btnCancel.TabIndex = CType((resources.GetObject("btnCancel.TabIndex")), Integer)
        Me.btnCancel.Text = resources.GetString("btnCancel.Text")
        Me.btnCancel.TextAlign = CType((resources.GetObject("btnCancel.TextAlign")), System.Drawing.ContentAlignment)
        Me.btnCancel.Visible = CType((resources.GetObject("btnCancel.Visible")), Boolean)
        ' 
        'btnOk
        ' 
        Me.btnOk.AccessibleDescription = resources.GetString("btnOk.AccessibleDescription")
        Me.btnOk.AccessibleName = resources.GetString("btnOk.AccessibleName")
        Me.btnOk.Anchor = CType((resources.GetObject("btnOk.Anchor")), System.Windows.Forms.AnchorStyles)
        Me.btnOk.BackgroundImage = CType((resources.GetObject("btnOk.BackgroundImage")), System.Drawing.Image)
        Me.btnOk.Dock = CType((resources.GetObject("btnOk.Dock")), System.Windows.Forms.DockStyle)
        Me.btnOk.Enabled = CType((resources.GetObject("btnOk.Enabled")), Boolean)
        Me.btnOk.FlatStyle = CType((resources.GetObject("btnOk.FlatStyle")), System.Windows.Forms.FlatStyle)
        Me.btnOk.Font = CType((resources.GetObject("btnOk.Font")), System.Drawing.Font)
        Me.btnOk.Image = CType((resources.GetObject("btnOk.Image")), System.Drawing.Image)
        Me.btnOk.ImageAlign = CType((resources.GetObject("btnOk.ImageAlign")), System.Drawing.ContentAlignment)
        Me.btnOk.ImageIndex = CType((resources.GetObject("btnOk.ImageIndex")), Integer)
        Me.btnOk.ImeMode = CType((resources.GetObject("btnOk.ImeMode")), System.Windows.Forms.ImeMode)
        Me.btnOk.Location = CType((resources.GetObject("btnOk.Location")), System.Drawing.Point)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.RightToLeft = CType((resources.GetObject("btnOk.RightToLeft")), System.Windows.Forms.RightToLeft)
        Me.btnOk.Size = CType((resources.GetObject("btnOk.Size")), System.Drawing.Size)
        Me.btnOk.TabIndex = CType((resources.GetObject("btnOk.TabIndex")), Integer)
        Me.btnOk.Text = resources.GetString("btnOk.Text")
        Me.btnOk.TextAlign = CType((resources.GetObject("btnOk.TextAlign")), System.Drawing.ContentAlignment)
        Me.btnOk.Visible = CType((resources.GetObject("btnOk.Visible")), Boolean)
        ' 
        'frmFileAttributes
        ' 
        Me.AcceptButton = Me.btnOk
        Me.AccessibleDescription = resources.GetString("$this.AccessibleDescription")
        Me.AccessibleName = resources.GetString("$this.AccessibleName")
        Me.AutoScaleBaseSize = CType((resources.GetObject("$this.AutoScaleBaseSize")), System.Drawing.Size)
        Me.AutoScroll = CType((resources.GetObject("$this.AutoScroll")), Boolean)
        Me.AutoScrollMargin = CType((resources.GetObject("$this.AutoScrollMargin")), System.Drawing.Size)
        Me.AutoScrollMinSize = CType((resources.GetObject("$this.AutoScrollMinSize")), System.Drawing.Size)
        Me.BackgroundImage = CType((resources.GetObject("$this.BackgroundImage")), System.Drawing.Image)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = CType((resources.GetObject("$this.ClientSize")), System.Drawing.Size)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.tabAttributes)
        Me.Enabled = CType((resources.GetObject("$this.Enabled")), Boolean)
        Me.Font = CType((resources.GetObject("$this.Font")), System.Drawing.Font)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType((resources.GetObject("$this.Icon")), System.Drawing.Icon)
        Me.ImeMode = CType((resources.GetObject("$this.ImeMode")), System.Windows.Forms.ImeMode)
        Me.Location = CType((resources.GetObject("$this.Location")), System.Drawing.Point)
        Me.MaximizeBox = False
        Me.MaximumSize = CType((resources.GetObject("$this.MaximumSize")), System.Drawing.Size)
        Me.MinimizeBox = False
        Me.MinimumSize = CType((resources.GetObject("$this.MinimumSize")), System.Drawing.Size)
        Me.Name = "frmFileAttributes"
        Me.RightToLeft = CType((resources.GetObject("$this.RightToLeft")), System.Windows.Forms.RightToLeft)
        Me.ShowInTaskbar = False
        Me.StartPosition = CType((resources.GetObject("$this.StartPosition")), System.Windows.Forms.FormStartPosition)
        Me.Text = resources.GetString("$this.Text")
        Me.tabAttributes.ResumeLayout(False)
        Me.tabDorneno.ResumeLayout(False)
        Me.tabFile.ResumeLayout(False)
        Me.tabVersion.ResumeLayout(False)
        Me.ResumeLayout(False)
    End Sub
End Class
