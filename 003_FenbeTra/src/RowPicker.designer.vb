<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RowPicker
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
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents imgFile As System.Windows.Forms.PictureBox
    Friend WithEvents chkFile As System.Windows.Forms.CheckBox
    Friend WithEvents txtFile As System.Windows.Forms.TextBox
    Friend WithEvents lblFile As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(RowPicker))
        Me.imgFile = New System.Windows.Forms.PictureBox()
        Me.lblFile = New System.Windows.Forms.Label()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        If mdlFormsGlobal.ActiveInGroupWise Or mdlFormsGlobal.ActiveInOutLook Then
            Me.chkFile = New System.Windows.Forms.CheckBox()
            Me.txtFile = New System.Windows.Forms.TextBox()
        End If
        Me.SuspendLayout()
        '
        'imgFile
        '
        Me.imgFile.Name = "imgFile"
        Me.imgFile.Size = New System.Drawing.Size(24, 31)
        Me.imgFile.TabStop = False
        Me.imgFile.Visible = False
        If mdlFormsGlobal.ActiveInGroupWise Or mdlFormsGlobal.ActiveInOutLook Then
            '
            'chkFile
            '
            Me.chkFile.Location = New System.Drawing.Point(7, 4)
            Me.chkFile.Name = "chkFile"
            Me.chkFile.Size = New System.Drawing.Size(24, 31)
            Me.chkFile.TabIndex = 0
            Me.chkFile.TabStop = True
            Me.chkFile.Visible = False
            Me.chkFile.CheckAlign = System.Drawing.ContentAlignment.TopLeft
            '
            'txtFile
            '
            Me.txtFile.Name = "txtFile"
            Me.txtFile.Size = New System.Drawing.Size(24, 31)
            Me.txtFile.TabIndex = 2
            Me.txtFile.TabStop = True
            Me.txtFile.Visible = False
            Me.txtFile.MaxLength = 100
            '
            'imgFile
            '
            Me.imgFile.Location = New System.Drawing.Point(Me.chkFile.Location.X + Me.chkFile.Size.Width, 4)
            Me.imgFile.TabIndex = 1
            '
            'lblFile
            '
            Me.lblFile.Location = New System.Drawing.Point(Me.imgFile.Location.X + Me.imgFile.Size.Width, 1)
            Me.lblFile.TabIndex = 2
        Else
            '
            'imgFile
            '
            Me.imgFile.Location = New System.Drawing.Point(7, 4)
            Me.imgFile.TabIndex = 0
            '
            'lblFile
            '
            Me.lblFile.Location = New System.Drawing.Point(37, 1)
            Me.lblFile.TabIndex = 1
        End If
        '
        'lblFile
        '
        Me.lblFile.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(243, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.lblFile.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblFile.Font = New System.Drawing.Font("Tahoma", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFile.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.lblFile.Name = "lblFile"
        Me.lblFile.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFile.Size = New System.Drawing.Size(275, 31)
        Me.lblFile.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblFile.Visible = False
        '
        'ImageList1
        '
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'RowPicker
        '
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(243, Byte), Integer), CType(CType(250, Byte), Integer))
        Me.Controls.Add(Me.lblFile)
        Me.Controls.Add(Me.imgFile)
        If mdlFormsGlobal.ActiveInGroupWise Or mdlFormsGlobal.ActiveInOutLook Then
            Me.Controls.Add(Me.chkFile)
            Me.Controls.Add(Me.txtFile)
        End If
        Me.Name = "RowPicker"
        Me.Size = New System.Drawing.Size(320, 32)
        Me.ResumeLayout(False)

    End Sub

End Class
