Partial Class FilterFieldControl
   Inherits System.Windows.Forms.UserControl

   'UserControl overrides dispose to clean up the component list.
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

   'NOTE: The following procedure is required by the Windows Form Designer
   'It can be modified using the Windows Form Designer.  
   'Do not modify it using the code editor.
   Friend WithEvents chkFilter As System.Windows.Forms.CheckBox
   Friend WithEvents txtFilter As System.Windows.Forms.TextBox
   Friend WithEvents dtpFilter As System.Windows.Forms.DateTimePicker
   Friend WithEvents cmbOperator As System.Windows.Forms.ComboBox
   Friend WithEvents chkValue As System.Windows.Forms.CheckBox
   <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
      Me.chkFilter = New System.Windows.Forms.CheckBox()
      Me.txtFilter = New System.Windows.Forms.TextBox()
      Me.dtpFilter = New System.Windows.Forms.DateTimePicker()
      Me.cmbOperator = New System.Windows.Forms.ComboBox()
      Me.chkValue = New System.Windows.Forms.CheckBox()
      Me.SuspendLayout()
      '
      'chkFilter
      '
      Me.chkFilter.Location = New System.Drawing.Point(8, 0)
      Me.chkFilter.Name = "chkFilter"
      Me.chkFilter.Size = New System.Drawing.Size(200, 24)
      Me.chkFilter.TabIndex = 0
      Me.chkFilter.Text = "CheckBox1"
      '
      'txtFilter
      '
      Me.txtFilter.Location = New System.Drawing.Point(136, 0)
      Me.txtFilter.Name = "txtFilter"
      Me.txtFilter.Size = New System.Drawing.Size(320, 20)
      Me.txtFilter.TabIndex = 1
      Me.txtFilter.Text = ""
      Me.txtFilter.Visible = False
      '
      'dtpFilter
      '
      Me.dtpFilter.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
      Me.dtpFilter.Location = New System.Drawing.Point(216, 0)
      Me.dtpFilter.Name = "dtpFilter"
      Me.dtpFilter.ShowUpDown = True
      Me.dtpFilter.Size = New System.Drawing.Size(96, 20)
      Me.dtpFilter.TabIndex = 2
      Me.dtpFilter.Value = New Date(2003, 7, 8, 0, 0, 0, 0)
      Me.dtpFilter.Visible = False
      '
      'cmbOperator
      '
      Me.cmbOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
      Me.cmbOperator.Items.AddRange(New Object() {"=", ">", "<", ">=", "<="})
      Me.cmbOperator.Location = New System.Drawing.Point(136, 0)
      Me.cmbOperator.Name = "cmbOperator"
      Me.cmbOperator.Size = New System.Drawing.Size(72, 21)
      Me.cmbOperator.TabIndex = 3
      Me.cmbOperator.Visible = False
      '
      'chkValue
      '
      Me.chkValue.Location = New System.Drawing.Point(136, 0)
      Me.chkValue.Name = "chkValue"
      Me.chkValue.Size = New System.Drawing.Size(24, 24)
      Me.chkValue.TabIndex = 4
      Me.chkValue.Visible = False
      '
      'FilterFieldControl
      '
      Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(243, Byte), Integer), CType(CType(250, Byte), Integer))
      Me.Controls.Add(Me.cmbOperator)
      Me.Controls.Add(Me.chkValue)
      Me.Controls.Add(Me.dtpFilter)
      Me.Controls.Add(Me.txtFilter)
      Me.Controls.Add(Me.chkFilter)
      Me.Name = "FilterFieldControl"
      Me.Size = New System.Drawing.Size(464, CInt(24 * DpiScale))
      Me.ResumeLayout(False)

   End Sub

End Class
