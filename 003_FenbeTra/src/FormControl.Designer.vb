Imports System.ComponentModel
Partial Class FormControl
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents pnlForm As FenbeTra.MyPanel
    Friend WithEvents lstCombo As System.Windows.Forms.ListBox
    Friend WithEvents tmrAutoScroll As System.Windows.Forms.Timer
    Friend WithEvents chkCheckOut As System.Windows.Forms.CheckBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormControl))
        Me.pnlForm = New FenbeTra.MyPanel()
        Me.lstCombo = New System.Windows.Forms.ListBox()
        Me.tmrAutoScroll = New System.Windows.Forms.Timer(components)
        Me.chkCheckOut = New System.Windows.Forms.CheckBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.pnlContent = New System.Windows.Forms.Panel()
        Me.pnlForm.SuspendLayout()
        Me.pnlContent.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlForm
        '
        Me.pnlForm.AccessibleDescription = resources.GetString("pnlForm.AccessibleDescription")
        Me.pnlForm.AccessibleName = resources.GetString("pnlForm.AccessibleName")
        Me.pnlForm.Anchor = CType(resources.GetObject("pnlForm.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.pnlForm.AutoScroll = CType(resources.GetObject("pnlForm.AutoScroll"), Boolean)
        Me.pnlForm.AutoScrollMargin = CType(resources.GetObject("pnlForm.AutoScrollMargin"), System.Drawing.Size)
        Me.pnlForm.AutoScrollMinSize = CType(resources.GetObject("pnlForm.AutoScrollMinSize"), System.Drawing.Size)
        Me.pnlForm.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(243, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.pnlForm.BackgroundImage = CType(resources.GetObject("pnlForm.BackgroundImage"), System.Drawing.Image)
        Me.pnlForm.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlForm.Controls.Add(Me.lstCombo)
        Me.pnlForm.Dock = CType(resources.GetObject("pnlForm.Dock"), System.Windows.Forms.DockStyle)
        Me.pnlForm.Enabled = CType(resources.GetObject("pnlForm.Enabled"), Boolean)
        Me.pnlForm.Font = CType(resources.GetObject("pnlForm.Font"), System.Drawing.Font)
        Me.pnlForm.ImeMode = CType(resources.GetObject("pnlForm.ImeMode"), System.Windows.Forms.ImeMode)
        Me.pnlForm.Location = CType(resources.GetObject("pnlForm.Location"), System.Drawing.Point)
        Me.pnlForm.Name = "pnlForm"
        Me.pnlForm.RightToLeft = CType(resources.GetObject("pnlForm.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.pnlForm.Size = CType(resources.GetObject("pnlForm.Size"), System.Drawing.Size)
        Me.pnlForm.SuppressScroll = False
        Me.pnlForm.TabIndex = CType(resources.GetObject("pnlForm.TabIndex"), Integer)
        Me.pnlForm.Text = resources.GetString("pnlForm.Text")
        Me.pnlForm.Visible = CType(resources.GetObject("pnlForm.Visible"), Boolean)
        '
        'lstCombo
        '
        Me.lstCombo.AccessibleDescription = resources.GetString("lstCombo.AccessibleDescription")
        Me.lstCombo.AccessibleName = resources.GetString("lstCombo.AccessibleName")
        Me.lstCombo.Anchor = CType(resources.GetObject("lstCombo.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.lstCombo.BackgroundImage = CType(resources.GetObject("lstCombo.BackgroundImage"), System.Drawing.Image)
        Me.lstCombo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lstCombo.ColumnWidth = CType(resources.GetObject("lstCombo.ColumnWidth"), Integer)
        Me.lstCombo.DisplayMember = "DISPLAYMEMBER"
        Me.lstCombo.Dock = CType(resources.GetObject("lstCombo.Dock"), System.Windows.Forms.DockStyle)
        Me.lstCombo.Enabled = CType(resources.GetObject("lstCombo.Enabled"), Boolean)
        Me.lstCombo.Font = CType(resources.GetObject("lstCombo.Font"), System.Drawing.Font)
        Me.lstCombo.HorizontalExtent = CType(resources.GetObject("lstCombo.HorizontalExtent"), Integer)
        Me.lstCombo.HorizontalScrollbar = CType(resources.GetObject("lstCombo.HorizontalScrollbar"), Boolean)
        Me.lstCombo.ImeMode = CType(resources.GetObject("lstCombo.ImeMode"), System.Windows.Forms.ImeMode)
        Me.lstCombo.IntegralHeight = CType(resources.GetObject("lstCombo.IntegralHeight"), Boolean)
        Me.lstCombo.ItemHeight = CType(resources.GetObject("lstCombo.ItemHeight"), Integer)
        Me.lstCombo.Location = CType(resources.GetObject("lstCombo.Location"), System.Drawing.Point)
        Me.lstCombo.Name = "lstCombo"
        Me.lstCombo.RightToLeft = CType(resources.GetObject("lstCombo.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.lstCombo.ScrollAlwaysVisible = CType(resources.GetObject("lstCombo.ScrollAlwaysVisible"), Boolean)
        Me.lstCombo.Size = CType(resources.GetObject("lstCombo.Size"), System.Drawing.Size)
        Me.lstCombo.TabIndex = CType(resources.GetObject("lstCombo.TabIndex"), Integer)
        Me.lstCombo.ValueMember = "VALUEMEMBER"
        Me.lstCombo.Visible = CType(resources.GetObject("lstCombo.Visible"), Boolean)
        '
        'tmrAutoScroll
        '
        '
        'chkCheckOut
        '
        Me.chkCheckOut.AccessibleDescription = resources.GetString("chkCheckOut.AccessibleDescription")
        Me.chkCheckOut.AccessibleName = resources.GetString("chkCheckOut.AccessibleName")
        Me.chkCheckOut.Anchor = CType(resources.GetObject("chkCheckOut.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.chkCheckOut.Appearance = CType(resources.GetObject("chkCheckOut.Appearance"), System.Windows.Forms.Appearance)
        Me.chkCheckOut.BackColor = System.Drawing.Color.Transparent
        Me.chkCheckOut.BackgroundImage = CType(resources.GetObject("chkCheckOut.BackgroundImage"), System.Drawing.Image)
        Me.chkCheckOut.CheckAlign = CType(resources.GetObject("chkCheckOut.CheckAlign"), System.Drawing.ContentAlignment)
        Me.chkCheckOut.Dock = CType(resources.GetObject("chkCheckOut.Dock"), System.Windows.Forms.DockStyle)
        Me.chkCheckOut.Enabled = CType(resources.GetObject("chkCheckOut.Enabled"), Boolean)
        Me.chkCheckOut.FlatStyle = CType(resources.GetObject("chkCheckOut.FlatStyle"), System.Windows.Forms.FlatStyle)
        Me.chkCheckOut.Font = CType(resources.GetObject("chkCheckOut.Font"), System.Drawing.Font)
        Me.chkCheckOut.Image = CType(resources.GetObject("chkCheckOut.Image"), System.Drawing.Image)
        Me.chkCheckOut.ImageAlign = CType(resources.GetObject("chkCheckOut.ImageAlign"), System.Drawing.ContentAlignment)
        Me.chkCheckOut.ImageIndex = CType(resources.GetObject("chkCheckOut.ImageIndex"), Integer)
        Me.chkCheckOut.ImeMode = CType(resources.GetObject("chkCheckOut.ImeMode"), System.Windows.Forms.ImeMode)
        Me.chkCheckOut.Location = CType(resources.GetObject("chkCheckOut.Location"), System.Drawing.Point)
        Me.chkCheckOut.Name = "chkCheckOut"
        Me.chkCheckOut.RightToLeft = CType(resources.GetObject("chkCheckOut.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.chkCheckOut.Size = CType(resources.GetObject("chkCheckOut.Size"), System.Drawing.Size)
        Me.chkCheckOut.TabIndex = CType(resources.GetObject("chkCheckOut.TabIndex"), Integer)
        Me.chkCheckOut.Text = resources.GetString("chkCheckOut.Text")
        Me.chkCheckOut.TextAlign = CType(resources.GetObject("chkCheckOut.TextAlign"), System.Drawing.ContentAlignment)
        Me.chkCheckOut.Visible = CType(resources.GetObject("chkCheckOut.Visible"), Boolean)
        '
        'Label9
        '
        Me.Label9.AccessibleDescription = resources.GetString("Label9.AccessibleDescription")
        Me.Label9.AccessibleName = resources.GetString("Label9.AccessibleName")
        Me.Label9.Anchor = CType(resources.GetObject("Label9.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.Label9.AutoSize = CType(resources.GetObject("Label9.AutoSize"), Boolean)
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Dock = CType(resources.GetObject("Label9.Dock"), System.Windows.Forms.DockStyle)
        Me.Label9.Enabled = CType(resources.GetObject("Label9.Enabled"), Boolean)
        Me.Label9.Font = CType(resources.GetObject("Label9.Font"), System.Drawing.Font)
        Me.Label9.Image = CType(resources.GetObject("Label9.Image"), System.Drawing.Image)
        Me.Label9.ImageAlign = CType(resources.GetObject("Label9.ImageAlign"), System.Drawing.ContentAlignment)
        Me.Label9.ImageIndex = CType(resources.GetObject("Label9.ImageIndex"), Integer)
        Me.Label9.ImeMode = CType(resources.GetObject("Label9.ImeMode"), System.Windows.Forms.ImeMode)
        Me.Label9.Location = CType(resources.GetObject("Label9.Location"), System.Drawing.Point)
        Me.Label9.Name = "Label9"
        Me.Label9.RightToLeft = CType(resources.GetObject("Label9.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.Label9.Size = CType(resources.GetObject("Label9.Size"), System.Drawing.Size)
        Me.Label9.TabIndex = CType(resources.GetObject("Label9.TabIndex"), Integer)
        Me.Label9.Text = resources.GetString("Label9.Text")
        Me.Label9.TextAlign = CType(resources.GetObject("Label9.TextAlign"), System.Drawing.ContentAlignment)
        Me.Label9.Visible = CType(resources.GetObject("Label9.Visible"), Boolean)
        '
        'pnlContent
        '
        Me.pnlContent.AccessibleDescription = resources.GetString("pnlContent.AccessibleDescription")
        Me.pnlContent.AccessibleName = resources.GetString("pnlContent.AccessibleName")
        Me.pnlContent.Anchor = CType(resources.GetObject("pnlContent.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.pnlContent.AutoScroll = CType(resources.GetObject("pnlContent.AutoScroll"), Boolean)
        Me.pnlContent.AutoScrollMargin = CType(resources.GetObject("pnlContent.AutoScrollMargin"), System.Drawing.Size)
        Me.pnlContent.AutoScrollMinSize = CType(resources.GetObject("pnlContent.AutoScrollMinSize"), System.Drawing.Size)
        Me.pnlContent.BackgroundImage = CType(resources.GetObject("pnlContent.BackgroundImage"), System.Drawing.Image)
        Me.pnlContent.Controls.Add(Me.Label9)
        Me.pnlContent.Controls.Add(Me.pnlForm)
        Me.pnlContent.Controls.Add(Me.chkCheckOut)
        Me.pnlContent.Dock = CType(resources.GetObject("pnlContent.Dock"), System.Windows.Forms.DockStyle)
        Me.pnlContent.Enabled = CType(resources.GetObject("pnlContent.Enabled"), Boolean)
        Me.pnlContent.Font = CType(resources.GetObject("pnlContent.Font"), System.Drawing.Font)
        Me.pnlContent.ImeMode = CType(resources.GetObject("pnlContent.ImeMode"), System.Windows.Forms.ImeMode)
        Me.pnlContent.Location = CType(resources.GetObject("pnlContent.Location"), System.Drawing.Point)
        Me.pnlContent.Name = "pnlContent"
        Me.pnlContent.RightToLeft = CType(resources.GetObject("pnlContent.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.pnlContent.Size = CType(resources.GetObject("pnlContent.Size"), System.Drawing.Size)
        Me.pnlContent.TabIndex = CType(resources.GetObject("pnlContent.TabIndex"), Integer)
        Me.pnlContent.Text = resources.GetString("pnlContent.Text")
        Me.pnlContent.Visible = CType(resources.GetObject("pnlContent.Visible"), Boolean)
        '
        'FormControl
        '
        Me.AccessibleDescription = resources.GetString("$this.AccessibleDescription")
        Me.AccessibleName = resources.GetString("$this.AccessibleName")
        Me.AutoScroll = CType(resources.GetObject("$this.AutoScroll"), Boolean)
        Me.AutoScrollMargin = CType(resources.GetObject("$this.AutoScrollMargin"), System.Drawing.Size)
        Me.AutoScrollMinSize = CType(resources.GetObject("$this.AutoScrollMinSize"), System.Drawing.Size)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(243, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.Controls.Add(Me.pnlContent)
        Me.Enabled = CType(resources.GetObject("$this.Enabled"), Boolean)
        Me.Font = CType(resources.GetObject("$this.Font"), System.Drawing.Font)
        Me.ImeMode = CType(resources.GetObject("$this.ImeMode"), System.Windows.Forms.ImeMode)
        Me.Location = CType(resources.GetObject("$this.Location"), System.Drawing.Point)
        Me.Name = "FormControl"
        Me.RightToLeft = CType(resources.GetObject("$this.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.Size = CType(resources.GetObject("$this.Size"), System.Drawing.Size)
        Me.Size = New Size(Me.Size.Width, Me.Size.Height * DpiScale)
        Me.pnlForm.ResumeLayout(False)
        Me.pnlContent.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pnlContent As System.Windows.Forms.Panel

End Class
