Imports JoinNow.Ribbon
Imports JoinNow.Entities


Partial Public Class WordAddin
    Implements OfficeAddin

    Public Sub New(ByVal Application As Object, ByVal sExecutable As String)
        Try
            m_Global = New AddinGlobal()
            InstantiateTracing()
            m_App = Application
            AddEventHandlers()
            m_sExecutable = sExecutable
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Handles the buttons of the ribbon
    ''' </summary>
    ''' <param name="control">Id passed by ribbon when item is clicked</param>
    ''' <remarks>Handles the creating, saving and opening of documents</remarks>
    Public Sub ProcessAction(ByVal control As Microsoft.Office.Core.IRibbonControl) Implements OfficeAddin.ProcessAction
        Select Case control.Id
            Case "btnNew"
                Me.ShowDornenoFileNew()
            Case "btnOpen"
                Me.ShowDornenoFileOpen()
            Case "btnSave"
                System.Diagnostics.Trace.WriteLine("Calling ShowDornenoFileSaveAs")
                Me.ShowDornenoFileSaveAs()
                System.Diagnostics.Trace.WriteLine("Calling ShowDornenoFileSaveAs Completed")
        End Select
    End Sub


    Public Sub ShowDornenoFileNew()

        ' The default value is replaced by GetDefaultExt, which returns the extension with a
        ' leading dot.
        Dim sDefaultExt As String = "DOCX", sDoc As String, bNewFile As Boolean

        Try

            ' bNewFile is always True here, so MergeDoc is always set to "1".
            bNewFile = True
            sDefaultExt = GetDefaultExt()

            'Name 'DornenoMergedReport' will be used in case of opening Word report as back-end

            'Environment has to be flagged for opening.
            FenbeTra.mdlGlobal.CurrentEnvironment.MergeDoc = IIf(bNewFile, "1", "0")
            FenbeTra.mdlGlobal.CurrentEnvironment.WVDDocument = "0"
            FenbeTra.mdlGlobal.CurrentEnvironment.DefaultExtension = sDefaultExt

            ' The macros below run only when ShowDornenoFileOpen returns True, which happens only
            ' after Word's own open dialog returns -1.
            If Me.ShowDornenoFileOpen(True) Then

                ' The extension is removed whatever its case. For example, "Letter.DOC" gives "Letter".
                sDoc = System.IO.Path.GetFileNameWithoutExtension(m_App.ActiveDocument.Name)

                If FenbeTra.mdlGlobal.CurrentEnvironment.UploadEmptyFiles = "1" Then
                    FenbeTra.mdlGlobal.CurrentEnvironment.UploadEmptyFiles = "1"
                    ' Marking the document unsaved makes Save write it even when nothing changed.
                    m_App.ActiveDocument.Saved = False
                    m_App.ActiveDocument.Save()
                End If

                'Is a Dialog-File (WVD) has been chosen or newly created?
                If FenbeTra.mdlGlobal.CurrentEnvironment.WVDDocument = "1" Then
                    'Environment has to be cleaned on opening or creating of Dialog file.
                    FenbeTra.mdlGlobal.CurrentEnvironment.WVDDocument = "0"		'Switch off the dialogfile switch


                    ' The quotes allow spaces in the document name inside the macro reference.
                    m_App.Run("'" & sDoc & "'" & "!DornenoWvd")			'This macro will activate the backend code of the dialog

                End If

                ' This runs for every opened document, after the WVD macro when that one applied.
                m_App.Run("'" & sDoc & "'" & "!DornenoDirectMerge")					'This macro will load the sourcedata (backend)

            End If

        Catch ex As Exception
            System.Diagnostics.Trace.Write(ex)
        End Try

    End Sub

    Private Function GetDefaultExt() As String

        Try

            ' An empty DefaultSaveFormat gives ".DOCX" and any other value gives ".DOC". An error
            ' also gives ".DOCX".
            If m_App.DefaultSaveFormat = "" Then
                GetDefaultExt = ".DOCX"
            Else
                GetDefaultExt = ".DOC"
            End If

        Catch
            GetDefaultExt = ".DOCX"

        End Try

    End Function


    ''' <summary>
    ''' Opens file to dorneno Joinnow screen
    ''' </summary>
    ''' <returns>File was opened</returns>
    ''' <remarks>Return parameter is odd but is used in white wizzard.</remarks>
    Public Function ShowDornenoFileOpen(Optional ByVal bJoinNowNewDocument As Boolean = False) As Boolean

        m_Global.SetDornenoButtonActive(True)

        Dim bReturn As Boolean
        Dim iResult As Long
        Dim iOpenResult As Integer

        Try

            Dim joinNowWordWrapper As New JoinNow.WordProcessor(m_App)

            If bJoinNowNewDocument Then
                ' These registry values are written only for new documents, before the open dialog
                ' runs.
                JoinNow.Common.SaveReg("JOINNOWNEWDOCUMENT", "1")


                JoinNow.Common.SaveReg("JOINNOWDEFAULTEXTENSION", GetDefaultExt())
            End If

            Dim response As JoinNowOpenFileResponse = joinNowWordWrapper.OpenFile()
            If response IsNot Nothing Then
                iOpenResult = response.DialogResult
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.Write(ex)
            ' An exception is treated like a result of 6 and falls back to Word's open dialog.
            iOpenResult = JoinNow.Common.ResponseCode.ErrorFileNameInUse
        End Try

        m_Global.SetDornenoButtonActive(False)

        If iOpenResult = JoinNow.Common.ResponseCode.ErrorFileNameInUse Then
            'The iResult is interpreted to see if the dialog was canceled.
            iResult = m_App.Dialogs(Microsoft.Office.Interop.Word.WdWordDialog.wdDialogFileOpen).Show()            'Show the Dorneno dialog for opening	

        End If

        ' This is True only when Word's dialog returned -1. A JoinNow open without fallback
        ' returns False.
        bReturn = (iResult = -1)

        If bReturn Then
            ' The blob key is set only on a document opened through Word's dialog.
            FenbeTra.mdlGlobal.SetBlobItemKey(m_App.ActiveDocument, False, False)
        End If

        Return bReturn
    End Function

    Private Sub InstantiateTracing()
        JoinNow.DornenoTraceListener.AddTraceListener()
    End Sub

    Private m_App As Microsoft.Office.Interop.Word.Application
    Private m_Global As AddinGlobal
    Private m_sExecutable As String

    Public Function GetGlobal() As AddinGlobal Implements OfficeAddin.GetGlobal
        Return (Me.m_Global)
    End Function

    Public Function App() As Object Implements OfficeAddin.App
        Return m_App
    End Function

    Public Sub Dispose() Implements OfficeAddin.Dispose
        Try
            System.Runtime.InteropServices.Marshal.ReleaseComObject(m_App)
            m_App = Nothing
        Catch exc As Exception
            ' Do nothing, we are closing.
        End Try
    End Sub

    Private Sub App_DocumentBeforeSave(ByVal Doc As Microsoft.Office.Interop.Word.Document, ByRef SaveAsUI As Boolean, ByRef Cancel As Boolean)
        Try
            ' Errors are logged and not rethrown, so the save still goes ahead.
            JoinNow.WordProcessor.SaveContentControlDataInRegistry(Doc)
        Catch ex As Exception
            System.Diagnostics.Trace.Write(ex)
        End Try
    End Sub

    Private Sub App_DocumentBeforeClose(ByVal Doc As Microsoft.Office.Interop.Word.Document, ByRef Cancel As Boolean)
        Try
            ' Saving and marking the document saved stops Word's save prompt. Cancel is never set,
            ' so the close always continues.
            Doc.Save()
            Doc.Saved = True
        Catch ex As Exception
            System.Diagnostics.Trace.Write(ex)
        End Try
    End Sub
End Class
