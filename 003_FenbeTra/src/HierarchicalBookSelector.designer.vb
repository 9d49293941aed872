<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class HierarchicalBookSelector
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents pnlControls As System.Windows.Forms.Panel

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents lblBookFieldDesc As System.Windows.Forms.Label
    Friend WithEvents btnSearchBooks As System.Windows.Forms.Button
    Friend WithEvents tltHierarchicalBookSelector As System.Windows.Forms.ToolTip
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(HierarchicalBookSelector))
        Me.pnlControls = New System.Windows.Forms.Panel
        Me.btnSearchBooks = New System.Windows.Forms.Button
        Me.lblBookFieldDesc = New System.Windows.Forms.Label
        Me.tltHierarchicalBookSelector = New System.Windows.Forms.ToolTip(Me.components)
        Me.pnlControls.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlControls
        '
        Me.pnlControls.AccessibleDescription = resources.GetString("pnlControls.AccessibleDescription")
        Me.pnlControls.AccessibleName = resources.GetString("pnlControls.AccessibleName")
        Me.pnlControls.Anchor = CType(resources.GetObject("pnlControls.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.pnlControls.AutoScroll = CType(resources.GetObject("pnlControls.AutoScroll"), Boolean)
        Me.pnlControls.AutoScrollMargin = CType(resources.GetObject("pnlControls.AutoScrollMargin"), System.Drawing.Size)
        Me.pnlControls.AutoScrollMinSize = CType(resources.GetObject("pnlControls.AutoScrollMinSize"), System.Drawing.Size)
        Me.pnlControls.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(243, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.pnlControls.BackgroundImage = CType(resources.GetObject("pnlControls.BackgroundImage"), System.Drawing.Image)
        Me.pnlControls.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlControls.Controls.Add(Me.btnSearchBooks)
        Me.pnlControls.Controls.Add(Me.lblBookFieldDesc)
        Me.pnlControls.Dock = CType(resources.GetObject("pnlControls.Dock"), System.Windows.Forms.DockStyle)
        Me.pnlControls.Enabled = CType(resources.GetObject("pnlControls.Enabled"), Boolean)
        Me.pnlControls.Font = CType(resources.GetObject("pnlControls.Font"), System.Drawing.Font)
        Me.pnlControls.ImeMode = CType(resources.GetObject("pnlControls.ImeMode"), System.Windows.Forms.ImeMode)
        Me.pnlControls.Location = CType(resources.GetObject("pnlControls.Location"), System.Drawing.Point)
        Me.pnlControls.Name = "pnlControls"
        Me.pnlControls.RightToLeft = CType(resources.GetObject("pnlControls.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.pnlControls.Size = CType(resources.GetObject("pnlControls.Size"), System.Drawing.Size)
        Me.pnlControls.TabIndex = CType(resources.GetObject("pnlControls.TabIndex"), Integer)
        Me.pnlControls.Text = resources.GetString("pnlControls.Text")
        Me.tltHierarchicalBookSelector.SetToolTip(Me.pnlControls, resources.GetString("pnlControls.ToolTip"))
        Me.pnlControls.Visible = CType(resources.GetObject("pnlControls.Visible"), Boolean)
        '
        'btnSearchBooks
        '
        Me.btnSearchBooks.AccessibleDescription = resources.GetString("btnSearchBooks.AccessibleDescription")
        Me.btnSearchBooks.AccessibleName = resources.GetString("btnSearchBooks.AccessibleName")
        Me.btnSearchBooks.Anchor = CType(resources.GetObject("btnSearchBooks.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.btnSearchBooks.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(243, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.btnSearchBooks.BackgroundImage = CType(resources.GetObject("btnSearchBooks.BackgroundImage"), System.Drawing.Image)
        Me.btnSearchBooks.Dock = CType(resources.GetObject("btnSearchBooks.Dock"), System.Windows.Forms.DockStyle)
        Me.btnSearchBooks.Enabled = CType(resources.GetObject("btnSearchBooks.Enabled"), Boolean)
        Me.btnSearchBooks.FlatStyle = CType(resources.GetObject("btnSearchBooks.FlatStyle"), System.Windows.Forms.FlatStyle)
        Me.btnSearchBooks.Font = CType(resources.GetObject("btnSearchBooks.Font"), System.Drawing.Font)
        Me.btnSearchBooks.Image = CType(resources.GetObject("btnSearchBooks.Image"), System.Drawing.Image)
        Me.btnSearchBooks.ImageAlign = CType(resources.GetObject("btnSearchBooks.ImageAlign"), System.Drawing.ContentAlignment)
        Me.btnSearchBooks.ImageIndex = CType(resources.GetObject("btnSearchBooks.ImageIndex"), Integer)
        Me.btnSearchBooks.ImeMode = CType(resources.GetObject("btnSearchBooks.ImeMode"), System.Windows.Forms.ImeMode)
        Me.btnSearchBooks.Location = CType(resources.GetObject("btnSearchBooks.Location"), System.Drawing.Point)
        Me.btnSearchBooks.Name = "btnSearchBooks"
        Me.btnSearchBooks.RightToLeft = CType(resources.GetObject("btnSearchBooks.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.btnSearchBooks.Size = CType(resources.GetObject("btnSearchBooks.Size"), System.Drawing.Size)
        Me.btnSearchBooks.TabIndex = CType(resources.GetObject("btnSearchBooks.TabIndex"), Integer)
        Me.btnSearchBooks.Text = resources.GetString("btnSearchBooks.Text")
        Me.btnSearchBooks.TextAlign = CType(resources.GetObject("btnSearchBooks.TextAlign"), System.Drawing.ContentAlignment)
        Me.tltHierarchicalBookSelector.SetToolTip(Me.btnSearchBooks, resources.GetString("btnSearchBooks.ToolTip"))
        Me.btnSearchBooks.Visible = CType(resources.GetObject("btnSearchBooks.Visible"), Boolean)
        '
        'lblBookFieldDesc
        '
        Me.lblBookFieldDesc.AccessibleDescription = resources.GetString("lblBookFieldDesc.AccessibleDescription")
        Me.lblBookFieldDesc.AccessibleName = resources.GetString("lblBookFieldDesc.AccessibleName")
        Me.lblBookFieldDesc.Anchor = CType(resources.GetObject("lblBookFieldDesc.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.lblBookFieldDesc.AutoSize = CType(resources.GetObject("lblBookFieldDesc.AutoSize"), Boolean)
        Me.lblBookFieldDesc.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(243, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.lblBookFieldDesc.Dock = CType(resources.GetObject("lblBookFieldDesc.Dock"), System.Windows.Forms.DockStyle)
        Me.lblBookFieldDesc.Enabled = CType(resources.GetObject("lblBookFieldDesc.Enabled"), Boolean)
        Me.lblBookFieldDesc.Font = CType(resources.GetObject("lblBookFieldDesc.Font"), System.Drawing.Font)
        Me.lblBookFieldDesc.Image = CType(resources.GetObject("lblBookFieldDesc.Image"), System.Drawing.Image)
        Me.lblBookFieldDesc.ImageAlign = CType(resources.GetObject("lblBookFieldDesc.ImageAlign"), System.Drawing.ContentAlignment)
        Me.lblBookFieldDesc.ImageIndex = CType(resources.GetObject("lblBookFieldDesc.ImageIndex"), Integer)
        Me.lblBookFieldDesc.ImeMode = CType(resources.GetObject("lblBookFieldDesc.ImeMode"), System.Windows.Forms.ImeMode)
        Me.lblBookFieldDesc.Location = CType(resources.GetObject("lblBookFieldDesc.Location"), System.Drawing.Point)
        Me.lblBookFieldDesc.Name = "lblBookFieldDesc"
        Me.lblBookFieldDesc.RightToLeft = CType(resources.GetObject("lblBookFieldDesc.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.lblBookFieldDesc.Size = CType(resources.GetObject("lblBookFieldDesc.Size"), System.Drawing.Size)
        Me.lblBookFieldDesc.TabIndex = CType(resources.GetObject("lblBookFieldDesc.TabIndex"), Integer)
        Me.lblBookFieldDesc.Text = resources.GetString("lblBookFieldDesc.Text")
        Me.lblBookFieldDesc.TextAlign = CType(resources.GetObject("lblBookFieldDesc.TextAlign"), System.Drawing.ContentAlignment)
        Me.tltHierarchicalBookSelector.SetToolTip(Me.lblBookFieldDesc, resources.GetString("lblBookFieldDesc.ToolTip"))
        Me.lblBookFieldDesc.Visible = CType(resources.GetObject("lblBookFieldDesc.Visible"), Boolean)
        '
        'HierarchicalBookSelector
        '
        Me.AccessibleDescription = resources.GetString("$this.AccessibleDescription")
        Me.AccessibleName = resources.GetString("$this.AccessibleName")
        Me.AutoScroll = CType(resources.GetObject("$this.AutoScroll"), Boolean)
        Me.AutoScrollMargin = CType(resources.GetObject("$this.AutoScrollMargin"), System.Drawing.Size)
        Me.AutoScrollMinSize = CType(resources.GetObject("$this.AutoScrollMinSize"), System.Drawing.Size)
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.Controls.Add(Me.pnlControls)
        Me.Enabled = CType(resources.GetObject("$this.Enabled"), Boolean)
        Me.Font = CType(resources.GetObject("$this.Font"), System.Drawing.Font)
        Me.ImeMode = CType(resources.GetObject("$this.ImeMode"), System.Windows.Forms.ImeMode)
        Me.Location = CType(resources.GetObject("$this.Location"), System.Drawing.Point)
        Me.Name = "HierarchicalBookSelector"
        Me.RightToLeft = CType(resources.GetObject("$this.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.Size = CType(resources.GetObject("$this.Size"), System.Drawing.Size)
        Me.tltHierarchicalBookSelector.SetToolTip(Me, resources.GetString("$this.ToolTip"))
        Me.pnlControls.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
