Option Explicit On

''' <summary>
''' Turns a bitmap into the OLE picture that an Office toolbar button takes as its image or mask.
''' AxHost holds the conversion; it is inherited only to reach it.
''' </summary>
Public Class DornenoOfficeImages
    Inherits System.Windows.Forms.AxHost

    Private Sub New()
        MyBase.New(Nothing)
    End Sub

    Public Shared Function BitmapToIPictureDisp(ByVal oBitmap As System.Drawing.Bitmap) As stdole.IPictureDisp
        Return CType(GetIPictureDispFromPicture(oBitmap), stdole.IPictureDisp)
    End Function

End Class
