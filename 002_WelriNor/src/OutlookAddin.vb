''' <summary>
''' The add-in in Outlook. Its buttons (filing mails, attaching stored documents) are not here yet:
''' until then Outlook gets no add-in (it is no OfficeAddin, so Connect keeps none).
''' </summary>
Partial Public Class OutlookAddin

    Public Sub New(ByVal Application As Object, ByVal sExecutable As String)
    End Sub
End Class
