' Connects PowerPoint ribbon buttons to the JoinNow open and save dialogs. ProcessAction routes
' button ids to ShowDornenoFileOpen or ShowDornenoFileSaveAs, and each of these builds a
' PowerPointProcessor over the late-bound application object in m_App. Save-as records each
' non-WebDAV result as a "localpath;filekey" entry in m_alOdmaDocuments. A later save of a
' presentation with the same file name finds that entry through GetDocId and is checked in through
' SaveBook without a dialog. GetCustomUI reads ribbon XML from embedded resources, and Dispose
' releases the COM application object.
Imports JoinNow.Ribbon
Imports JoinNow.Entities
Imports System.IO
Imports System.Reflection
Imports JoinNow

Public Class PowerpointAddin
    Implements OfficeAddin


    ''' <summary>
    ''' m_Global is created first because every other method reads it. An exception in any step is
    ''' swallowed, so fields after the failing step stay Nothing.
    ''' </summary>
    Public Sub New(ByVal Application As Object, ByVal sExecutable As String)
        Try
            m_Global = New AddinGlobal()
            InstantiateTracing()

            m_App = Application
            m_DornenoOdmaClass = New JoinNow.DornenoOdmaClass()
            m_sExecutable = sExecutable
            m_alOdmaDocuments = New ArrayList()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Handles the buttons of the ribbon
    ''' </summary>
    ''' <param name="control">Id passed by ribbon when item is clicked</param>
    ''' <remarks>Handles the saving and opening of documents</remarks>
    Public Sub ProcessAction(ByVal control As Microsoft.Office.Core.IRibbonControl) Implements OfficeAddin.ProcessAction

        ' Ids other than "btnOpen" and "btnSave" do nothing, and the Boolean results of both calls
        ' are discarded.
        Select Case control.Id
            Case "btnOpen"
                Me.ShowDornenoFileOpen()
            Case "btnSave"
                Me.ShowDornenoFileSaveAs()

        End Select

    End Sub
    ''' <summary>
    ''' Tries the JoinNow dialog first and falls back to PowerPoint's own file dialog only when
    ''' JoinNow reports ErrorFileNameInUse or throws. The result is True only when that fallback
    ''' dialog returns -1, so a successful JoinNow open still returns False.
    ''' </summary>
    Public Function ShowDornenoFileOpen() As Boolean
        System.Diagnostics.Trace.WriteLine("ShowDornenoFileOpen")
        ' The button is flagged active only while the JoinNow dialog runs, and is reset before any
        ' fallback dialog is shown.
        m_Global.SetDornenoButtonActive(True)

        Dim bReturn As Boolean
        Dim iResult As Long
        Dim returnVal As Integer

        Try
            Dim joinNowPowerPointWrapper As New PowerPointProcessor(m_App)
            System.Diagnostics.Trace.WriteLine("Calling OpenFile")
            Dim response As JoinNowOpenFileResponse = joinNowPowerPointWrapper.OpenFile()
            System.Diagnostics.Trace.WriteLine("ShowDornenoFileOpen Finished")
            If response IsNot Nothing Then
                ' If response is Nothing, returnVal keeps its default of 0, and no fallback
                ' follows.
                returnVal = response.DialogResult
                System.Diagnostics.Trace.WriteLine("Return vale:" + returnVal.ToString())
            End If
        Catch ex As Exception
            System.Diagnostics.Trace.Write(ex)
            ' Any exception is mapped to ErrorFileNameInUse so that the native dialog below is
            ' shown instead.
            returnVal = Common.ResponseCode.ErrorFileNameInUse
            System.Diagnostics.Trace.WriteLine("In catch")
        End Try

        m_Global.SetDornenoButtonActive(False)

        If returnVal = Common.ResponseCode.ErrorFileNameInUse Then
            'The iResult is interpreted to see if the dialog was canceled.
            System.Diagnostics.Trace.WriteLine("All failed now call ODMA")
            ' The same FileDialog(1) object is shown first, and Execute then opens the selection
            ' only when Show returned -1.
            iResult = m_App.FileDialog(1).Show        'Show the Dorneno dialog for opening	

            System.Diagnostics.Trace.WriteLine("ODMA Succedded:" + iResult.ToString())
            If iResult = -1 Then
                Me.m_App.FileDialog(1).Execute()
            End If

            System.Diagnostics.Trace.WriteLine("Call ODMA second time")
        End If

        bReturn = (iResult = -1)

        System.Diagnostics.Trace.WriteLine("ShowDornenoFileOpen Finished:" + bReturn.ToString())
        Return bReturn
    End Function

    ''' <summary>
    ''' Re-saves a presentation already linked to a JoinNow document; otherwise it saves a copy
    ''' under a new blob key and hands it to the JoinNow save dialog. It always returns False, and
    ''' errors are only traced.
    ''' </summary>
    Public Function ShowDornenoFileSaveAs() As Boolean
        Try
            'get the ODMADOCNR 
            Dim sDocId As String = GetDocId(m_App.ActivePresentation.Name)

            ' An id is found only for a presentation whose file name was recorded by the
            ' non-WebDAV branch below, earlier in this instance's lifetime.
            If sDocId <> "" Then
                'Add the document back to the main Decosnamespace 
                SaveBook(sDocId, m_App.ActivePresentation)
            Else

                ' The extension defaults to ".PPTX" and is replaced by the name's own extension.
                ' For example, "Deck.ppt" gives ".ppt", while an unsaved "Presentation1" has none
                ' and keeps ".PPTX".
                Dim sFileExt As String = ".PPTX",
                    sFullFilePath As String,
                    sBlobKey As String

                If m_App.ActivePresentation.Name.Length > 0 Then
                    Dim sExtension As String = IO.Path.GetExtension(m_App.ActivePresentation.Name)

                    If Not String.IsNullOrEmpty(sExtension) Then
                        sFileExt = sExtension
                    End If
                End If

                sFullFilePath = FenbeTra.mdlGlobal.DornenoConfig(FenbeTra.mdlGlobal.RegSettingKey.rsTempDirectory)
                sBlobKey = JoinNow.Common.GetNewBlobItemKey()

                ' The temp file is named with the blob key plus the extension, so key K and
                ' ".pptx" give "<temp dir>\K.pptx". The presentation is written there before
                ' SaveFile receives that path.
                sFullFilePath = Path.Combine(sFullFilePath, sBlobKey + sFileExt)
                Call m_App.ActivePresentation.SaveAs(sFullFilePath)

                Dim joinNowFiles As List(Of JoinNowFileMetaData) = New List(Of JoinNowFileMetaData)()
                Dim joinNowFile As JoinNowFileMetaData = New JoinNowFileMetaData()
                joinNowFile.BlobKey = sBlobKey
                joinNowFile.FullFilePath = sFullFilePath
                joinNowFiles.Add(joinNowFile)

                Dim oPowerPointProcessor As PowerPointProcessor = New PowerPointProcessor(m_App)
                Dim response As JoinNowSaveFileResponse = oPowerPointProcessor.SaveFile(JoinNowAppType.PowerPoint, sFileExt, joinNowFiles)
                If response IsNot Nothing Then
                    ' The processor's ODMA object replaces the stored one, so SaveBook later uses
                    ' the instance that handled this save.
                    m_DornenoOdmaClass = oPowerPointProcessor.JoinNowOdma
                    ' And evaluates both sides. A success code and a non-empty file key are both
                    ' required.
                    If response.DialogResult = Common.ResponseCode.Success And Not String.IsNullOrEmpty(response.FileKey) Then
                        ' A WebDAV key becomes the presentation's new location directly. Other
                        ' keys are remembered with the local path so that GetDocId can match them
                        ' by file name.
                        If Common.IsWebDavPath(response.FileKey) Then
                            m_App.ActivePresentation.SaveAs(response.FileKey)
                            oPowerPointProcessor.SetWebDavCaption(response.FileKey)
                        Else
                            m_alOdmaDocuments.Add(response.LocalFilePath + ";" + response.FileKey)
                        End If
                    ElseIf response.DialogResult = Common.ResponseCode.ErrorFileNameInUse Then
                        ' On ErrorFileNameInUse, PowerPoint's Dialogs(5) is shown instead.
                        m_App.Dialogs(5).Show()

                    End If
                End If
            End If

        Catch ex As Exception
            System.Diagnostics.Trace.Write(ex)
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Retrieves the id number from arraylist by path document
    ''' </summary>
    ''' <param name="sPath">Document path</param>
    ''' <returns>Odmadocnr of searched path</returns>
    ''' <remarks></remarks>
    Private Function GetDocId(ByVal sPath As String) As String
        Dim i As Integer
        Dim lPos As Integer

        ' The empty string is the not-found result, and it is also what remains after an error,
        ' which callers read as "not yet linked".
        GetDocId = ""

        Try

            For i = 0 To m_alOdmaDocuments.Count - 1
                ' The file name of the local path part must equal the presentation name; the
                ' first such entry wins.
                lPos = InStr(m_alOdmaDocuments.Item(i).ToString, ";")
                If lPos > 0 AndAlso String.Equals(Path.GetFileName(Microsoft.VisualBasic.Left(m_alOdmaDocuments.Item(i).ToString, lPos - 1)), sPath, StringComparison.OrdinalIgnoreCase) Then
                    ' Everything after the first ';' is the id. For example, "C:\t\K.pptx;42" has
                    ' lPos 12, so Right takes 14 - 12 = 2 characters and gives "42".
                    GetDocId = Microsoft.VisualBasic.Right(m_alOdmaDocuments.Item(i).ToString, m_alOdmaDocuments.Item(i).ToString.Length - lPos)
                    Exit For
                End If
            Next
        Catch ex As Exception
            FenbeTra.mdlGlobal.LogError(ex, "WelriNor.PowerpointAddin.GetDocId")
        End Try

    End Function

    ''' <summary>
    ''' Performs checkin/save of the active presentation
    ''' </summary>
    ''' <param name="sDocId">Document id</param>
    ''' <param name="ppt">Document object</param>
    ''' <returns>True: Document was saved on the server. False: it was not</returns>
    ''' <remarks></remarks>
    Public Function SaveBook(ByVal sDocId As String, ByVal ppt As Object) As Boolean
        ' The presentation is saved locally before SaveDoc is asked to save sDocId. odmaReturn
        ' starts at 0, so the result is True unless SaveDoc leaves a different value in it.
        ppt.Save()
        Dim odmaReturn As Integer
        m_DornenoOdmaClass.SaveDoc(odmaReturn, sDocId)
        If odmaReturn = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub InstantiateTracing()
        JoinNow.DornenoTraceListener.AddTraceListener()
    End Sub

    ''' <summary>
    ''' Used by ribbon to load the custom user interface 
    ''' </summary>
    ''' <param name="ribbonID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetCustomUI(ByVal ribbonID As String) As String Implements OfficeAddin.GetCustomUI
        ' Returns an empty string, meaning no custom ribbon, when the add-in is disabled for
        ' m_sExecutable, when bShow is False, or when reading the resource throws.
        Dim sRibbonXML As String
        Dim oStreamReader As IO.StreamReader
        Dim oEA As Assembly

        sRibbonXML = ""

        If Not m_Global.IsEnabled(m_sExecutable) Then Return sRibbonXML
        Try

            oEA = Assembly.GetExecutingAssembly()

            Dim bShow As Boolean = (m_Global.UseDornenoButtons() OrElse m_Global.IsOffice2013(m_App))

            ' UseSeparateMenu chooses between the two embedded ribbon layouts, and bShow decides
            ' whether either is loaded at all.
            If m_Global.UseSeparateMenu Then
                If bShow Then
                    oStreamReader = New IO.StreamReader(oEA.GetManifestResourceStream("WelriNor.OfficeRibbonAllSeperate.xml"))
                Else
                    oStreamReader = Nothing
                End If
            Else
                If bShow Then
                    oStreamReader = New IO.StreamReader(oEA.GetManifestResourceStream("WelriNor.OfficeRibbonAllHome.xml"))
                Else
                    oStreamReader = Nothing
                End If
            End If

            If oStreamReader IsNot Nothing Then
                sRibbonXML = oStreamReader.ReadToEnd()
                oStreamReader.Close()
            End If


        Catch ex As Exception

        End Try


        Return sRibbonXML
    End Function

    ''' <summary>
    ''' The application object is late-bound, so every member call on it is resolved at run time.
    ''' </summary>
    Private m_App As Object
    Private m_Global As AddinGlobal
    Private m_sExecutable As String
    Private m_DornenoOdmaClass As JoinNow.DornenoOdmaClass
    ''' <summary>
    ''' Holds "localpath;filekey" strings that ShowDornenoFileSaveAs adds and GetDocId scans in
    ''' insertion order.
    ''' </summary>
    Private m_alOdmaDocuments As ArrayList

    Public Function GetGlobal() As AddinGlobal Implements OfficeAddin.GetGlobal
        Return (Me.m_Global)
    End Function

    Public Function App() As Object Implements OfficeAddin.App
        Return m_App
    End Function

    Public Sub Dispose() Implements OfficeAddin.Dispose
        Try
            ' Releases the COM reference and clears the field, so no method that uses m_App can
            ' follow Dispose.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(m_App)
            m_App = Nothing
        Catch exc As Exception
            ' Do nothing, we are closing.
        End Try
    End Sub
End Class
