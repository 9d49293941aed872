Partial Class FilePickerControl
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

    Friend WithEvents pnlScrollable As System.Windows.Forms.Panel
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.pnlScrollable = New System.Windows.Forms.Panel
        Me.SuspendLayout()
        '
        'pnlScrollable
        '
        Me.pnlScrollable.BackColor = System.Drawing.Color.FromArgb(CType(238, Byte), CType(243, Byte), CType(250, Byte))
        Me.pnlScrollable.Location = New System.Drawing.Point(0, 0)
        Me.pnlScrollable.Name = "pnlScrollable"
        Me.pnlScrollable.Size = New System.Drawing.Size(352, 168)
        Me.pnlScrollable.TabIndex = 0
        '
        'FilePickerControl
        '
        Me.Controls.Add(Me.pnlScrollable)
        Me.Name = "FilePickerControl"
        Me.Size = New System.Drawing.Size(352, 168)
        Me.ResumeLayout(False)

    End Sub

End Class
