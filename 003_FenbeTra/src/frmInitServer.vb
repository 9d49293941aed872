Option Explicit On

''' <summary>
''' The small window shown while the client connects to the server and logs in: one line of
''' text in a plain frame, centred on the screen, above other windows.
''' </summary>
Public Class frmInitServer
    Inherits System.Windows.Forms.Form

    Private ReadOnly lblMessage As Label

    Public Sub New()
        MyBase.New()
        Text = "JOIN Now"
        FormBorderStyle = FormBorderStyle.FixedSingle
        ControlBox = False
        ShowInTaskbar = False
        TopMost = True
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(320, 64)

        lblMessage = New Label
        lblMessage.Dock = DockStyle.Fill
        lblMessage.TextAlign = ContentAlignment.MiddleCenter
        lblMessage.Text = LoadString("init")
        Controls.Add(lblMessage)
    End Sub

End Class
