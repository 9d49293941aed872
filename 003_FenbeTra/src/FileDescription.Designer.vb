<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class FileDescription
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents txtFileDescription As System.Windows.Forms.TextBox
    Friend WithEvents lblFileDescription As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FileDescription))
        Me.txtFileDescription = New System.Windows.Forms.TextBox
        Me.lblFileDescription = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'txtFileDescription
        '
        Me.txtFileDescription.AccessibleDescription = resources.GetString("txtFileDescription.AccessibleDescription")
        Me.txtFileDescription.AccessibleName = resources.GetString("txtFileDescription.AccessibleName")
        Me.txtFileDescription.Anchor = CType(resources.GetObject("txtFileDescription.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.txtFileDescription.AutoSize = CType(resources.GetObject("txtFileDescription.AutoSize"), Boolean)
        Me.txtFileDescription.BackgroundImage = CType(resources.GetObject("txtFileDescription.BackgroundImage"), System.Drawing.Image)
        Me.txtFileDescription.Dock = CType(resources.GetObject("txtFileDescription.Dock"), System.Windows.Forms.DockStyle)
        Me.txtFileDescription.Enabled = CType(resources.GetObject("txtFileDescription.Enabled"), Boolean)
        Me.txtFileDescription.Font = CType(resources.GetObject("txtFileDescription.Font"), System.Drawing.Font)
        Me.txtFileDescription.ImeMode = CType(resources.GetObject("txtFileDescription.ImeMode"), System.Windows.Forms.ImeMode)
        Me.txtFileDescription.Location = CType(resources.GetObject("txtFileDescription.Location"), System.Drawing.Point)
        Me.txtFileDescription.MaxLength = CType(resources.GetObject("txtFileDescription.MaxLength"), Integer)
        Me.txtFileDescription.Multiline = CType(resources.GetObject("txtFileDescription.Multiline"), Boolean)
        Me.txtFileDescription.Name = "txtFileDescription"
        Me.txtFileDescription.PasswordChar = CType(resources.GetObject("txtFileDescription.PasswordChar"), Char)
        Me.txtFileDescription.RightToLeft = CType(resources.GetObject("txtFileDescription.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.txtFileDescription.ScrollBars = CType(resources.GetObject("txtFileDescription.ScrollBars"), System.Windows.Forms.ScrollBars)
        Me.txtFileDescription.Size = CType(resources.GetObject("txtFileDescription.Size"), System.Drawing.Size)
        Me.txtFileDescription.TabIndex = CType(resources.GetObject("txtFileDescription.TabIndex"), Integer)
        Me.txtFileDescription.Text = resources.GetString("txtFileDescription.Text")
        Me.txtFileDescription.TextAlign = CType(resources.GetObject("txtFileDescription.TextAlign"), System.Windows.Forms.HorizontalAlignment)
        Me.txtFileDescription.Visible = CType(resources.GetObject("txtFileDescription.Visible"), Boolean)
        Me.txtFileDescription.WordWrap = CType(resources.GetObject("txtFileDescription.WordWrap"), Boolean)
        '
        'lblFileDescription
        '
        Me.lblFileDescription.AccessibleDescription = resources.GetString("lblFileDescription.AccessibleDescription")
        Me.lblFileDescription.AccessibleName = resources.GetString("lblFileDescription.AccessibleName")
        Me.lblFileDescription.Anchor = CType(resources.GetObject("lblFileDescription.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.lblFileDescription.AutoSize = CType(resources.GetObject("lblFileDescription.AutoSize"), Boolean)
        Me.lblFileDescription.Dock = CType(resources.GetObject("lblFileDescription.Dock"), System.Windows.Forms.DockStyle)
        Me.lblFileDescription.Enabled = CType(resources.GetObject("lblFileDescription.Enabled"), Boolean)
        Me.lblFileDescription.Font = CType(resources.GetObject("lblFileDescription.Font"), System.Drawing.Font)
        Me.lblFileDescription.Image = CType(resources.GetObject("lblFileDescription.Image"), System.Drawing.Image)
        Me.lblFileDescription.ImageAlign = CType(resources.GetObject("lblFileDescription.ImageAlign"), System.Drawing.ContentAlignment)
        Me.lblFileDescription.ImageIndex = CType(resources.GetObject("lblFileDescription.ImageIndex"), Integer)
        Me.lblFileDescription.ImeMode = CType(resources.GetObject("lblFileDescription.ImeMode"), System.Windows.Forms.ImeMode)
        Me.lblFileDescription.Location = CType(resources.GetObject("lblFileDescription.Location"), System.Drawing.Point)
        Me.lblFileDescription.Name = "lblFileDescription"
        Me.lblFileDescription.RightToLeft = CType(resources.GetObject("lblFileDescription.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.lblFileDescription.Size = CType(resources.GetObject("lblFileDescription.Size"), System.Drawing.Size)
        Me.lblFileDescription.TabIndex = CType(resources.GetObject("lblFileDescription.TabIndex"), Integer)
        Me.lblFileDescription.Text = resources.GetString("lblFileDescription.Text")
        Me.lblFileDescription.TextAlign = CType(resources.GetObject("lblFileDescription.TextAlign"), System.Drawing.ContentAlignment)
        Me.lblFileDescription.Visible = CType(resources.GetObject("lblFileDescription.Visible"), Boolean)
        '
        'FileDescription
        '
        Me.AccessibleDescription = resources.GetString("$this.AccessibleDescription")
        Me.AccessibleName = resources.GetString("$this.AccessibleName")
        Me.AutoScroll = CType(resources.GetObject("$this.AutoScroll"), Boolean)
        Me.AutoScrollMargin = CType(resources.GetObject("$this.AutoScrollMargin"), System.Drawing.Size)
        Me.AutoScrollMinSize = CType(resources.GetObject("$this.AutoScrollMinSize"), System.Drawing.Size)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(243, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.Controls.Add(Me.txtFileDescription)
        Me.Controls.Add(Me.lblFileDescription)
        Me.Enabled = CType(resources.GetObject("$this.Enabled"), Boolean)
        Me.Font = CType(resources.GetObject("$this.Font"), System.Drawing.Font)
        Me.ImeMode = CType(resources.GetObject("$this.ImeMode"), System.Windows.Forms.ImeMode)
        Me.Location = CType(resources.GetObject("$this.Location"), System.Drawing.Point)
        Me.Name = "FileDescription"
        Me.RightToLeft = CType(resources.GetObject("$this.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.Size = CType(resources.GetObject("$this.Size"), System.Drawing.Size)
        Me.ResumeLayout(False)

    End Sub
End Class
