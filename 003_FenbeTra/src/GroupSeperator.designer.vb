<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GroupSeperator
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblBookName As System.Windows.Forms.Label
    Friend WithEvents lblLine As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblBookName = New System.Windows.Forms.Label
        Me.lblLine = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblBookName
        '
        Me.lblBookName.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBookName.Location = New System.Drawing.Point(0, 3)
        Me.lblBookName.Name = "lblBookName"
        Me.lblBookName.Size = New System.Drawing.Size(72, 13)
        Me.lblBookName.TabIndex = 0
        Me.lblBookName.Text = "Book Name"
        '
        'lblLine
        '
        Me.lblLine.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblLine.BackColor = System.Drawing.SystemColors.ControlDark
        Me.lblLine.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblLine.Location = New System.Drawing.Point(0, 20)
        Me.lblLine.Name = "lblLine"
        Me.lblLine.Size = New System.Drawing.Size(300, 1)
        Me.lblLine.TabIndex = 1
        Me.lblLine.Text = "Label2"
        '
        'GroupSeperator
        '
        Me.Controls.Add(Me.lblLine)
        Me.Controls.Add(Me.lblBookName)
        Me.Name = "GroupSeperator"
        Me.Size = New System.Drawing.Size(300, 25)
        Me.ResumeLayout(False)

    End Sub

End Class
