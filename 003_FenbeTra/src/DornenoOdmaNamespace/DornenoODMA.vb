' Declares handler signatures for deleting mail and for copying attachments, the latter given each
' file's name, path and attachment number.
Namespace DornenoOdmaNamespace
#Region "delegates"
Public Delegate Sub DeleteMailEventHandler()
Public Delegate Sub CopyMailAttachMentsEventHandler(ByVal sFileName As String, ByVal sFilePath As String, ByVal iFileAttachmentNumber As Integer)
#End Region
End Namespace
