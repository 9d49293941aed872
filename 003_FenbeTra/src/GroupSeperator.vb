Imports System.Windows.Forms

Public Class GroupSeperator

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public Sub New(ByVal sBookName As String, ByVal iWidth As Integer)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        lblBookName.Text = FirstUpper(sBookName)
        ' Both labels take the given width, replacing the designer's 72 and 300 pixels.
        lblBookName.Width = iWidth
        lblLine.Width = iWidth
    End Sub

End Class
