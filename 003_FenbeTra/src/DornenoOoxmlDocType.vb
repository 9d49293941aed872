Option Explicit On

Imports ICSharpCode.SharpZipLib.Zip

''' <summary>
''' Tells what an Office Open XML file (a ZIP package) really is from its [Content_Types].xml,
''' so that a ".DOCX" that is a macro document or a template is stored with its own extension.
''' </summary>
Public NotInheritable Class DornenoOoxmlDocType

    Private Const CONTENTTYPESPART As String = "[Content_Types].xml"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The content type of the package's main part: the first Override in [Content_Types].xml
    ''' whose content type ends in ".main+xml" (or ".main", Excel's binary workbook), e.g.
    ''' "application/vnd.ms-word.document.macroEnabled.main+xml". Empty when the file is no
    ''' such package.
    ''' </summary>
    Public Shared Function GetMainContentType(ByVal sZipPath As String) As String
        Try
            Using oZipFile As New ZipFile(sZipPath)
                Dim oEntry As ZipEntry = oZipFile.GetEntry(CONTENTTYPESPART)
                If oEntry Is Nothing Then Return String.Empty

                Dim xmlContentTypes As New XmlDocument
                Using oStream As IO.Stream = oZipFile.GetInputStream(oEntry)
                    xmlContentTypes.Load(oStream)
                End Using

                For Each xmlOverride As XmlElement In xmlContentTypes.GetElementsByTagName("Override")
                    Dim sContentType As String = xmlOverride.GetAttribute("ContentType")
                    If sContentType.EndsWith(".main+xml", StringComparison.OrdinalIgnoreCase) OrElse sContentType.EndsWith(".main", StringComparison.OrdinalIgnoreCase) Then
                        Return sContentType
                    End If
                Next
            End Using
        Catch ex As Exception
            LogError(ex, "DornenoOoxmlDocType.GetMainContentType")
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' The extension (upper case, no dot, as the server's SetExtension takes it) of a main
    ''' content type, e.g. "DOCM"; empty for a type not known here.
    ''' </summary>
    Public Shared Function GetExtensionForContentType(ByVal sContentType As String) As String
        Select Case ConvertNull(sContentType).ToLowerInvariant()
            Case "application/vnd.openxmlformats-officedocument.wordprocessingml.document.main+xml"
                Return "DOCX"
            Case "application/vnd.ms-word.document.macroenabled.main+xml"
                Return "DOCM"
            Case "application/vnd.openxmlformats-officedocument.wordprocessingml.template.main+xml"
                Return "DOTX"
            Case "application/vnd.ms-word.template.macroenabledtemplate.main+xml"
                Return "DOTM"
            Case "application/vnd.openxmlformats-officedocument.spreadsheetml.sheet.main+xml"
                Return "XLSX"
            Case "application/vnd.ms-excel.sheet.macroenabled.main+xml"
                Return "XLSM"
            Case "application/vnd.openxmlformats-officedocument.spreadsheetml.template.main+xml"
                Return "XLTX"
            Case "application/vnd.ms-excel.template.macroenabled.main+xml"
                Return "XLTM"
            Case "application/vnd.ms-excel.sheet.binary.macroenabled.main"
                Return "XLSB"
            Case "application/vnd.openxmlformats-officedocument.presentationml.presentation.main+xml"
                Return "PPTX"
            Case "application/vnd.ms-powerpoint.presentation.macroenabled.main+xml"
                Return "PPTM"
            Case "application/vnd.openxmlformats-officedocument.presentationml.template.main+xml"
                Return "POTX"
            Case "application/vnd.ms-powerpoint.template.macroenabled.main+xml"
                Return "POTM"
            Case "application/vnd.openxmlformats-officedocument.presentationml.slideshow.main+xml"
                Return "PPSX"
            Case "application/vnd.ms-powerpoint.slideshow.macroenabled.main+xml"
                Return "PPSM"
            Case Else
                Return String.Empty
        End Select
    End Function

End Class
