''' <summary>
''' Dialog with a link label: clicking the link opens the WebURL string through Process.Start if one
''' is set, and the OK button disposes the form.
''' </summary>
Public Class LinkMessageBox

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub btn_ok_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn_ok.Click
        ' Disposes the form directly instead of setting a DialogResult.
        Me.Dispose(True)
    End Sub


    ''' <summary>
    ''' Starts empty, so clicking the link does nothing until WebURL is assigned.
    ''' </summary>
    Private m_Url As String = String.Empty
    Public Property WebURL() As String
        Get
            Return m_Url
        End Get

        Set(ByVal Value As String)
            m_Url = Value
        End Set

    End Property
    
    Private Sub linklbl_msg_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linklbl_msg.LinkClicked
        If WebURL.Length > 0 Then
            System.Diagnostics.Process.Start(WebURL)
        End If
    End Sub

End Class
