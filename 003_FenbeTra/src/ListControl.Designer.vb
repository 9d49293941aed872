Option Strict On
Option Explicit On 
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ListControl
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
    Friend WithEvents dgrList As System.Windows.Forms.DataGrid

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ListControl))
        Me.dgrList = New System.Windows.Forms.DataGrid
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.chkCheckOut = New System.Windows.Forms.CheckBox
        CType(Me.dgrList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'dgrList
        '
        Me.dgrList.AccessibleDescription = resources.GetString("dgrList.AccessibleDescription")
        Me.dgrList.AccessibleName = resources.GetString("dgrList.AccessibleName")
        Me.dgrList.AlternatingBackColor = System.Drawing.Color.FromArgb(CType(CType(216, Byte), Integer), CType(CType(228, Byte), Integer), CType(CType(244, Byte), Integer))
        Me.dgrList.Anchor = CType(resources.GetObject("dgrList.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.dgrList.BackColor = System.Drawing.Color.White
        Me.dgrList.BackgroundColor = System.Drawing.Color.FromArgb(CType(CType(181, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.dgrList.BackgroundImage = CType(resources.GetObject("dgrList.BackgroundImage"), System.Drawing.Image)
        Me.dgrList.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.dgrList.CaptionBackColor = System.Drawing.Color.FromArgb(CType(CType(196, Byte), Integer), CType(CType(210, Byte), Integer), CType(CType(237, Byte), Integer))
        Me.dgrList.CaptionFont = CType(resources.GetObject("dgrList.CaptionFont"), System.Drawing.Font)
        Me.dgrList.CaptionText = resources.GetString("dgrList.CaptionText")
        Me.dgrList.CaptionVisible = False
        Me.dgrList.DataMember = ""
        Me.dgrList.Dock = CType(resources.GetObject("dgrList.Dock"), System.Windows.Forms.DockStyle)
        Me.dgrList.Enabled = CType(resources.GetObject("dgrList.Enabled"), Boolean)
        Me.dgrList.FlatMode = True
        Me.dgrList.Font = CType(resources.GetObject("dgrList.Font"), System.Drawing.Font)
        Me.dgrList.HeaderBackColor = System.Drawing.Color.FromArgb(CType(CType(196, Byte), Integer), CType(CType(210, Byte), Integer), CType(CType(237, Byte), Integer))
        Me.dgrList.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgrList.ImeMode = CType(resources.GetObject("dgrList.ImeMode"), System.Windows.Forms.ImeMode)
        Me.dgrList.Location = CType(resources.GetObject("dgrList.Location"), System.Drawing.Point)
        Me.dgrList.Name = "dgrList"
        Me.dgrList.ParentRowsBackColor = System.Drawing.Color.FromArgb(CType(CType(196, Byte), Integer), CType(CType(210, Byte), Integer), CType(CType(237, Byte), Integer))
        Me.dgrList.ReadOnly = True
        Me.dgrList.RightToLeft = CType(resources.GetObject("dgrList.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.dgrList.RowHeadersVisible = False
        Me.dgrList.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(196, Byte), Integer), CType(CType(210, Byte), Integer), CType(CType(237, Byte), Integer))
        Me.dgrList.Size = CType(resources.GetObject("dgrList.Size"), System.Drawing.Size)
        Me.dgrList.TabIndex = CType(resources.GetObject("dgrList.TabIndex"), Integer)
        Me.dgrList.Visible = CType(resources.GetObject("dgrList.Visible"), Boolean)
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
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.chkCheckOut)
        Me.Panel1.Controls.Add(Me.dgrList)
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
        '
        'chkCheckOut
        '
        Me.chkCheckOut.AccessibleDescription = resources.GetString("chkCheckOut.AccessibleDescription")
        Me.chkCheckOut.AccessibleName = resources.GetString("chkCheckOut.AccessibleName")
        Me.chkCheckOut.Anchor = CType(resources.GetObject("chkCheckOut.Anchor"), System.Windows.Forms.AnchorStyles)
        Me.chkCheckOut.Appearance = CType(resources.GetObject("chkCheckOut.Appearance"), System.Windows.Forms.Appearance)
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
        'ListControl
        '
        Me.AccessibleDescription = resources.GetString("$this.AccessibleDescription")
        Me.AccessibleName = resources.GetString("$this.AccessibleName")
        Me.AutoScroll = CType(resources.GetObject("$this.AutoScroll"), Boolean)
        Me.AutoScrollMargin = CType(resources.GetObject("$this.AutoScrollMargin"), System.Drawing.Size)
        Me.AutoScrollMinSize = CType(resources.GetObject("$this.AutoScrollMinSize"), System.Drawing.Size)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(243, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.Controls.Add(Me.Panel1)
        Me.Enabled = CType(resources.GetObject("$this.Enabled"), Boolean)
        Me.Font = CType(resources.GetObject("$this.Font"), System.Drawing.Font)
        Me.ImeMode = CType(resources.GetObject("$this.ImeMode"), System.Windows.Forms.ImeMode)
        Me.Location = CType(resources.GetObject("$this.Location"), System.Drawing.Point)
        Me.Name = "ListControl"
        Me.RightToLeft = CType(resources.GetObject("$this.RightToLeft"), System.Windows.Forms.RightToLeft)
        Me.Size = CType(resources.GetObject("$this.Size"), System.Drawing.Size)
        CType(Me.dgrList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents chkCheckOut As System.Windows.Forms.CheckBox

End Class
