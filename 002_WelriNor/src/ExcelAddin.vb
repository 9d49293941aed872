' Connects Excel's ribbon buttons and workbook events to the JoinNow document store.
' ShowDornenoFileOpen and ShowDornenoFileSaveAs record each stored workbook in m_alOdmaDocuments
' as a "path;id" string. GetDocId looks a workbook up there by its FullNameURLEncoded to decide
' whether a save or close concerns a stored document. The before-save and before-close handlers
' share the flags m_bBeforeSave, m_bBeforeClose and m_bAfterODMASave. SaveWorkBook clears
' m_bBeforeSave around its own Save so the handler lets that save through, and the close and
' after-save flags together make the following save call CloseDoc. The ribbon action and both
' workbook handlers first set the thread culture from Excel's UI language.
Imports System.IO
Imports System.Threading

Imports Microsoft.Office.Core
Imports MSWord = Microsoft.Office.Interop.Word
Imports MSExcel = Microsoft.Office.Interop.Excel
Imports MSOutlook = Microsoft.Office.Interop.Outlook
Imports FenbeTra
Imports JoinNow
Imports JoinNow.Entities

Partial Public Class ExcelAddin
    Implements OfficeAddin

    ''' <summary>
    ''' Released in Dispose; SetThreadCulture reads it, so it must be assigned before that method
    ''' runs.
    ''' </summary>
    Private m_App As MSExcel.Application
    ''' <summary>
    ''' Replaced by the JoinNowOdma of the last ExcelProcessor that opened or saved a file, so later
    ''' SaveDoc and CloseDoc calls go through that object.
    ''' </summary>
    Private m_DornenoOdmaClass As JoinNow.DornenoOdmaClass
    ''' <summary>
    ''' Holds strings of the form "localpath;id", added on open and on a successful first save and
    ''' searched by GetDocId.
    ''' </summary>
    Private m_alOdmaDocuments As System.Collections.ArrayList
    Private m_Global As AddinGlobal
    ''' <summary>
    ''' Executable name that AddinGlobal.IsEnabled must accept before any ribbon XML is returned.
    ''' </summary>
    Private m_sExecutable As String
    ''' <summary>
    ''' Set by the WorkbookBeforeClose of a stored workbook. Together with m_bAfterODMASave, it makes
    ''' the next non-dialog save also close the stored document.
    ''' </summary>
    Private m_bBeforeClose As Boolean = False
    ''' <summary>
    ''' True except while SaveWorkBook's own Save runs; both the before-save handler and
    ''' SaveWorkBook check it so that inner save is not handled a second time.
    ''' </summary>
    Private m_bBeforeSave As Boolean = True
    ''' <summary>
    ''' Set after SaveWorkBook calls SaveDoc, and cleared together with m_bBeforeClose once the
    ''' before-save handler has called CloseDoc.
    ''' </summary>
    Private m_bAfterODMASave As Boolean = False
    Private m_bEventsAdded As Boolean = False

    ''' <summary>
    ''' Holds the culture the thread had before the constructor switched it.
    ''' </summary>
    Private m_culture As System.Globalization.CultureInfo

    Public Sub New(ByVal Application As Object, ByVal sExecutable As String)
        Try
            m_Global = New AddinGlobal
            m_App = Application
            m_DornenoOdmaClass = New JoinNow.DornenoOdmaClass
            m_sExecutable = sExecutable
            m_alOdmaDocuments = New System.Collections.ArrayList
            ' Must follow the m_App assignment, because SetThreadCulture reads the UI language
            ' from m_App.
            m_culture = SetThreadCulture()
        Catch ex As System.Exception
            LogError(ex, "WelriNor.ExcelAddin.New")
        End Try
    End Sub

    Public Sub ProcessAction(ByVal control As Microsoft.Office.Core.IRibbonControl) Implements OfficeAddin.ProcessAction
        ' True only when the foreground window class starts with EXCEL or XL; otherwise the
        ' embeddedWarning string is shown and no button acts.
        Dim isExcel As Boolean = Connect.IsExcel()
        SetThreadCulture()
        If isExcel Then

            Select Case control.Id
                Case "btnOpen"
                    Call ShowDornenoFileOpen()

                Case "btnSave"
                    Call ShowDornenoFileSaveAs()

            End Select
            ' Runs after either button and also for any unrecognised control id.
            AddRemoveEventHandlers(True)
        Else
            MsgBox(m_Global.LoadString(m_App, "embeddedWarning"))
        End If

    End Sub
    Public Sub ShowDornenoFileOpen()
        Try
            Dim oDorneno As JoinNow.ExcelProcessor
            Dim configResponse As JoinNowOpenFileResponse

            oDorneno = New JoinNow.ExcelProcessor(m_App)
            ' A Nothing response opens and records nothing.
            configResponse = oDorneno.OpenFile()

            If configResponse IsNot Nothing Then
                m_App.Workbooks.Open(configResponse.LocalFilePath)
                m_DornenoOdmaClass = oDorneno.JoinNowOdma
                ' Recorded after the workbook opens so that later saves and closes of it find its
                ' id through GetDocId.
                m_alOdmaDocuments.Add(configResponse.LocalFilePath & ";" & configResponse.DocId)
            End If
        Catch ex As System.Exception
            LogError(ex, "WelriNor.ExcelAddin.ShowDornenoFileOpen")
        End Try
    End Sub
    ''' <summary>
    ''' Maps an Excel file format to an upper-case extension: xlExcel8 gives ".XLS", and any format
    ''' not listed, such as the default workbook format, gives ".XLSX".
    ''' </summary>
    Private Function GetExtensionForFileFormat(ByVal FileFormat As MSExcel.XlFileFormat) As String
        Dim Extension As String = ".XLSX"
        Try
            Select Case (FileFormat)

                Case MSExcel.XlFileFormat.xlExcel12
                    Extension = ".XLSB"
                Case MSExcel.XlFileFormat.xlExcel8
                    Extension = ".XLS"
                Case MSExcel.XlFileFormat.xlOpenXMLWorkbookMacroEnabled
                    Extension = ".XLSM"
                Case MSExcel.XlFileFormat.xlCSV, MSExcel.XlFileFormat.xlCSVMac, MSExcel.XlFileFormat.xlCSVMSDOS, MSExcel.XlFileFormat.xlCSVUTF8
                    Extension = ".CSV"
            End Select
        Catch ex As System.Exception
            LogError(ex, "WelriNor.ExcelAddin.GetExtensionForFileFormat")
        End Try
        Return Extension
    End Function
    Public Sub ShowDornenoFileSaveAs()
        Try
            ' An empty id means the workbook is not stored yet, so it is written to a new temp
            ' file and uploaded; otherwise it is saved in place and reported through SaveDoc.
            Dim sPath As String = GetDocId(CType(m_App.ActiveWorkbook, MSExcel._Workbook).FullNameURLEncoded)
            Dim fileName As String
            Dim Extension As String = ".XLSX"
            If sPath <> "" Then 'document already stored in dorneno
                SaveWorkBook(sPath, m_App.ActiveWorkbook)
            Else
                Dim Format As MSExcel.XlFileFormat = CType(m_App.ActiveWorkbook, MSExcel._Workbook).FileFormat
                ' A format of zero or less falls back to the extension of the workbook's Name.
                ' That stays ".XLSX" when the name is empty and becomes empty when the name has no
                ' extension.
                If Format > 0 Then
                    Extension = GetExtensionForFileFormat(Format)
                Else
                    If CType(m_App.ActiveWorkbook, MSExcel._Workbook).Name.Length > 0 Then
                        Extension = System.IO.Path.GetExtension(CType(m_App.ActiveWorkbook, MSExcel._Workbook).Name)
                    End If
                End If
                fileName = mdlGlobal.DornenoConfig(mdlGlobal.RegSettingKey.rsTempDirectory)
                Dim newBlobitemKey As String = JoinNow.Common.GetNewBlobItemKey()
                ' The temp file name is the new blob key plus the extension, so key K with ".XLSM"
                ' gives K.XLSM in the configured temp directory.
                fileName = System.IO.Path.Combine(fileName, newBlobitemKey & Extension)

                ' The workbook has no entry in m_alOdmaDocuments yet, so m_App_WorkbookBeforeSave
                ' leaves this save to Excel. Passing the current format keeps the file contents in
                ' line with the chosen extension.
                CType(m_App.ActiveWorkbook, MSExcel._Workbook).SaveAs(Filename:=fileName, FileFormat:=CType(m_App.ActiveWorkbook, MSExcel._Workbook).FileFormat)

                Dim filenames As List(Of JoinNowFileMetaData) = New List(Of JoinNowFileMetaData)
                Dim metadata As JoinNowFileMetaData = New JoinNowFileMetaData
                metadata.BlobKey = newBlobitemKey
                metadata.FullFilePath = fileName

                filenames.Add(metadata)

                Dim oDorneno As New JoinNow.ExcelProcessor(m_App)

                Dim configResponse As JoinNowSaveFileResponse
                ' The single metadata entry ties the blob key to the local file just written.
                configResponse = oDorneno.SaveFile(JoinNowAppType.Excel, Extension, filenames)
                If configResponse IsNot Nothing Then
                    m_DornenoOdmaClass = oDorneno.JoinNowOdma
                    ' Only a success with a non-empty FileKey records the workbook. A name already
                    ' in use opens Excel's own Save As dialog instead, and any other result
                    ' records nothing.
                    If configResponse.DialogResult = Common.ResponseCode.Success And Not String.IsNullOrEmpty(configResponse.FileKey) Then
                        m_alOdmaDocuments.Add(configResponse.LocalFilePath & ";" & configResponse.FileKey)
                    ElseIf configResponse.DialogResult = Common.ResponseCode.ErrorFileNameInUse Then
                        m_App.Dialogs(MSExcel.XlBuiltInDialog.xlDialogSaveAs).Show()
                    End If
                End If
            End If


        Catch ex As System.Exception
            LogError(ex, "WelriNor.ExcelAddin.ShowDornenoFileSaveAs")
        End Try
    End Sub

    Public Function GetCustomUI(ByVal ribbonID As String) As String Implements OfficeAddin.GetCustomUI
        Dim strRet As String = ""
        Dim myAssembly As System.Reflection.Assembly
        Dim manifestReader As StreamReader
        ' When the add-in is not enabled for this executable, an empty string is returned and
        ' Office loads no custom ribbon.
        If m_Global.IsEnabled(m_sExecutable) Then
            Try
                myAssembly = System.Reflection.Assembly.GetExecutingAssembly()
                If m_Global.UseSeparateMenu Then
                    ' A missing resource makes GetManifestResourceStream return Nothing, so the
                    ' StreamReader constructor throws and the catch leaves strRet empty.
                    manifestReader = New StreamReader(myAssembly.GetManifestResourceStream("WelriNor.OfficeRibbonAllSeperate.xml"))
                Else
                    manifestReader = New StreamReader(myAssembly.GetManifestResourceStream("WelriNor.OfficeRibbonAllHome.xml"))

                End If
                If Not manifestReader Is Nothing Then
                    strRet = manifestReader.ReadToEnd()
                    manifestReader.Close()

                End If
            Catch ex As System.Exception
                LogError(ex, "WelriNor.ExcelAddin.GetCustomUI")
            End Try
        End If

        Return strRet
    End Function
    ''' <summary>
    ''' A SaveAsUI of True means Excel shows its own Save As dialog; that branch never cancels and
    ''' does not involve the store.
    ''' </summary>
    Private Sub m_App_WorkbookBeforeSave(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook, ByVal SaveAsUI As Boolean, ByRef Cancel As Boolean)
        SetThreadCulture()
        If SaveAsUI = False Then
            Dim sPath As String = GetDocId(CType(Wb, MSExcel._Workbook).FullNameURLEncoded)
            Try
                If Not String.IsNullOrEmpty(sPath) Then
                    ' Cancel is True whenever SaveWorkBook returns False, but not for the save that
                    ' SaveWorkBook itself makes (m_bBeforeSave False), which must write the file.
                    If m_bBeforeSave AndAlso Not SaveWorkBook(sPath, Wb) Then Cancel = True Else Cancel = False
                    ' When a close of this workbook came first and SaveWorkBook has run since,
                    ' CloseDoc is called and both flags are reset so later saves are not treated
                    ' as part of a close.
                    If m_bBeforeClose And m_bAfterODMASave AndAlso Not String.IsNullOrEmpty(sPath) Then
                        m_DornenoOdmaClass.CloseDoc(sPath, 0, 0, String.Empty, 0)
                        m_bBeforeClose = False
                        m_bAfterODMASave = False
                    End If
                End If
            Catch ex As System.Exception
                LogError(ex, "WelriNor.ExcelAddin.m_App_WorkbookBeforeSave")
            End Try
        Else
            Cancel = False

        End If
    End Sub
    ''' <summary>
    ''' Calls CloseDoc for a stored workbook and sets m_bBeforeClose; Cancel is never changed here,
    ''' so Excel goes on with the close.
    ''' </summary>
    Private Sub m_App_WorkbookBeforeClose(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook, ByRef Cancel As Boolean)
        SetThreadCulture()
        Try
            Dim sPath As String = GetDocId(CType(Wb, MSExcel._Workbook).FullNameURLEncoded)
            If sPath <> "" Then
                m_DornenoOdmaClass.CloseDoc(sPath, 0, 0, "", 0)
                m_bBeforeClose = True
            End If
        Catch ex As System.Exception
            LogError(ex, "WelriNor.ExcelAddin.m_App_WorkbookBeforeClose")
        End Try
    End Sub
    Public Function GetGlobal() As AddinGlobal Implements OfficeAddin.GetGlobal
        Return m_Global
    End Function

    Public Function App() As Object Implements OfficeAddin.App

        Return m_App

    End Function

    ''' <summary>
    ''' Returns the text after the first ";" of the first entry whose path is sPath, ignoring case,
    ''' or "" when none does. Example: "C:\x\a.xlsx;42" has ";" at position 12 of 14, so Right
    ''' gives "42".
    ''' </summary>
    Public Function GetDocId(ByVal sPath As String) As String
        Dim Pos As Integer
        Dim SepPos As Integer
        Dim strID As String = ""

        Try
            For Pos = 0 To m_alOdmaDocuments.Count - 1
                ' Appending ";" to the prefix keeps "a.xls" from matching an entry for "a.xlsx;7".
                ' When a path was added more than once, the first entry wins.
                If m_alOdmaDocuments(Pos).ToString.StartsWith(sPath & ";", StringComparison.OrdinalIgnoreCase) Then
                    SepPos = InStr(m_alOdmaDocuments(Pos).ToString, ";")
                    strID = Right(m_alOdmaDocuments(Pos).ToString, m_alOdmaDocuments(Pos).ToString.Length - SepPos)
                    Exit For
                End If
            Next
        Catch ex As System.Exception
            LogError(ex, "WelriNor.ExcelAddin.GetDocId")
        End Try
        Return strID
    End Function

    ''' <summary>
    ''' Saves Wb, then reports it to the store through SaveDoc, and returns True when iErr is 0.
    ''' When m_bBeforeSave is already False, so this call came from inside its own Save, it does
    ''' nothing and returns False.
    ''' </summary>
    Public Function SaveWorkBook(ByVal sDocId As String, ByVal Wb As MSExcel.Workbook) As Boolean
        Dim iErr As Integer
        If m_bBeforeSave Then
            m_bBeforeSave = False
            Try
                CType(Wb, MSExcel._Workbook).Save()
            Finally
                m_bBeforeSave = True
            End Try
            ' Runs only after Save returns, so the workbook is written before the store is told.
            m_DornenoOdmaClass.SaveDoc(iErr, sDocId)
            m_bAfterODMASave = True
            If iErr = 0 Then SaveWorkBook = True Else SaveWorkBook = False
        End If
    End Function
    Public Sub Dispose() Implements OfficeAddin.Dispose
        Try
            ' Errors from releasing the COM reference are ignored so that shutdown continues.
            Runtime.InteropServices.Marshal.ReleaseComObject(m_App)
            m_App = Nothing

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Sets the thread culture from Excel's UI language, with ID 1043 giving nl-NL and any other ID
    ''' giving en-US, and returns the culture the thread had before.
    ''' </summary>
    Private Function SetThreadCulture() As Globalization.CultureInfo
        Dim oldCulture As Globalization.CultureInfo = Thread.CurrentThread.CurrentCulture
        Dim lngId As Integer = CType(m_App, MSExcel._Application).LanguageSettings.LanguageID(MsoAppLanguageID.msoLanguageIDUI)

        If lngId = 1043 Then
            Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("nl-NL")
        Else
            Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        End If

        Return oldCulture
    End Function


End Class
