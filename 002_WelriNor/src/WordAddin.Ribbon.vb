Imports System.IO
Imports System.Reflection
Imports JoinNow.Entities

Partial Public Class WordAddin

    Private m_DornenoOdmaClass As New JoinNow.DornenoOdmaClass
    ''' <summary>
    ''' Each entry is "localPath;docId" of a document saved in the store from here.
    ''' </summary>
    Private m_alOdmaDocuments As New ArrayList

    Public Function GetCustomUI(ByVal ribbonID As String) As String Implements OfficeAddin.GetCustomUI
        Dim strRet As String = ""
        Dim manifestReader As StreamReader
        ' A disabled executable gets an empty ribbon.
        If m_Global.IsEnabled(m_sExecutable) Then
            Try
                If m_Global.UseSeparateMenu Then
                    manifestReader = New StreamReader(Assembly.GetExecutingAssembly().GetManifestResourceStream("WelriNor.OfficeRibbonAllSeperate.xml"))
                Else
                    manifestReader = New StreamReader(Assembly.GetExecutingAssembly().GetManifestResourceStream("WelriNor.OfficeRibbonAllHome.xml"))
                End If
                strRet = manifestReader.ReadToEnd()
                manifestReader.Close()
            Catch ex As Exception
                System.Diagnostics.Trace.Write(ex)
            End Try
        End If
        Return strRet
    End Function

    ''' <summary>
    ''' A document saved in the store from here is saved and checked in again. Any other document
    ''' is saved in the store as a new document: once the user picked where, Word saves it as the
    ''' local file of that document, whose content then goes up.
    ''' </summary>
    Public Sub ShowDornenoFileSaveAs()
        Dim iErr As Integer
        Try
            Dim oDoc As Microsoft.Office.Interop.Word.Document = m_App.ActiveDocument
            Dim sDocId As String = GetDocId(oDoc.FullName)
            If sDocId <> "" Then
                oDoc.Save()
                m_DornenoOdmaClass.SaveDoc(iErr, sDocId)
            Else
                Dim sExt As String = Path.GetExtension(oDoc.Name)
                If sExt = "" Then sExt = GetDefaultExt()
                Dim sBlobKey As String = JoinNow.Common.GetNewBlobItemKey()
                Dim oFile As New JoinNowFileMetaData
                oFile.BlobKey = sBlobKey
                oFile.FullFilePath = oDoc.FullName
                oFile.FileODMAKey = JoinNow.Common.Dorneno2Odma(sBlobKey, Nothing, "", sExt)

                Dim oProcessor As New JoinNow.WordProcessor(m_App)
                Dim response As JoinNowSaveFileResponse = oProcessor.SaveFile(JoinNowAppType.MICROSOFT_WORD, sExt, New List(Of JoinNowFileMetaData) From {oFile})
                If response IsNot Nothing AndAlso response.DialogResult = JoinNow.Common.ResponseCode.Success AndAlso Not String.IsNullOrEmpty(response.FileKey) Then
                    m_DornenoOdmaClass = oProcessor.JoinNowOdma
                    Dim sLocalPath As String = Path.Combine(FenbeTra.mdlGlobal.DornenoConfig(FenbeTra.mdlGlobal.RegSettingKey.rsTempDirectory), sBlobKey & sExt)
                    oDoc.SaveAs(sLocalPath)
                    m_alOdmaDocuments.Add(sLocalPath & ";" & response.FileKey)
                    m_DornenoOdmaClass.SaveDoc(iErr, response.FileKey)
                End If
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.Write(ex)
        End Try
    End Sub

    ''' <summary>The text after the first ";" of the first entry whose path is sPath, ignoring case, or "".</summary>
    Private Function GetDocId(ByVal sPath As String) As String
        For Each sEntry As String In m_alOdmaDocuments
            If sPath <> "" AndAlso sEntry.StartsWith(sPath & ";", StringComparison.OrdinalIgnoreCase) Then Return sEntry.Substring(sEntry.IndexOf(";") + 1)
        Next
        Return ""
    End Function

    ''' <summary>Word's before-save and before-close events go to the handlers of this add-in.</summary>
    Private Sub AddEventHandlers()
        AddHandler m_App.DocumentBeforeSave, AddressOf App_DocumentBeforeSave
        AddHandler m_App.DocumentBeforeClose, AddressOf App_DocumentBeforeClose
    End Sub
End Class
