' Serves as the entry point Office loads as a COM add-in. OnConnection picks one OfficeAddin
' implementation from the host's name, the class of the foreground window and the host version. It
' creates that add-in only when AddinGlobal.IsEnabled accepts the host executable. Every ribbon
' callback then forwards to that add-in, or returns an empty string or Nothing when none was
' created. OnBeginShutdown disposes it.
Imports Extensibility
Imports System.Runtime.InteropServices
Imports MSWord = Microsoft.Office.Interop.Word
Imports MSExcel = Microsoft.Office.Interop.Excel
Imports MSOutlook = Microsoft.Office.Interop.Outlook
Imports FenbeTra
Imports System.Text
Imports JoinNow.Entities

<GuidAttribute("0E05853E-3EA8-4B17-8AEA-38C55C715C32"), ProgIdAttribute("WelriNor.Connect")> _
Public Class Connect
    Implements Extensibility.IDTExtensibility2
    Implements Microsoft.Office.Core.IRibbonExtensibility

    ''' <summary>
    ''' Stays Nothing when the host is not recognised, is not enabled, or OnConnection failed before
    ''' creating an add-in; every callback checks it first.
    ''' </summary>
    Private m_Addin As OfficeAddin = Nothing

    Public Sub OnBeginShutdown(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown
        If Not m_Addin Is Nothing Then
            ' Dispose runs the add-in's own cleanup, which for Excel releases the host object. The
            ' field is cleared before GC.Collect so the add-in itself can be collected.
            m_Addin.Dispose()
            m_Addin = Nothing
        End If
        GC.Collect()
    End Sub

    Public Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate
        System.Diagnostics.Trace.WriteLine("OnAddInsUpdate")
    End Sub

    Public Sub OnStartupComplete(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete
    End Sub

    Public Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection

    End Sub
    ''' <summary>
    ''' Win32 calls that read the class name of the foreground window, which the Word and Excel
    ''' branches use to judge what kind of window is active.
    ''' </summary>
    <DllImport("user32.dll", SetLastError:=False, ExactSpelling:=True, CharSet:=CharSet.Auto)> _
    Public Shared Function GetForegroundWindow() As IntPtr
    End Function
    <DllImport("user32.dll", CharSet:=CharSet.Auto)> _
    Public Shared Function GetClassName(ByVal hWnd As IntPtr, ByVal _
        lpClassName As StringBuilder, ByVal nMaxCount As Integer) As Integer
    End Function
    Public Sub OnConnection(ByVal Application As Object, ByVal connectMode As Extensibility.ext_ConnectMode, ByVal addInInst As Object, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnConnection
        ' Any exception is swallowed, leaving m_Addin as it stood at the failure, so the host
        ' keeps running with or without an add-in.
        Try
            ' Host names are compared upper-cased, so "Microsoft Excel" becomes "MICROSOFT EXCEL";
            ' a host that matches no branch gets no add-in.
            Dim sAppName As String = Application.Name.ToUpper()
            Dim oGlobal As AddinGlobal = New AddinGlobal
#If DEBUG Then
            EO.WebBrowser.Runtime.RemoteDebugPort = 1234
#End If
            m_Addin = Nothing

            System.Windows.Forms.Application.EnableVisualStyles()
            Dim sbcls As StringBuilder = New StringBuilder(256)
            ' At most 99 characters are copied although the buffer holds 256. Trimming the builder
            ' to the returned length gives an empty class name when the call fails and returns 0.
            Dim lenCls As Integer = GetClassName(GetForegroundWindow(), sbcls, 100)
            sbcls.Length = lenCls
            Dim sWindowClass As String = sbcls.ToString().ToUpper()

            If String.Compare(sAppName, "MICROSOFT WORD") = 0 Then
                ' Word is accepted for these window classes or, whatever the class, from version
                ' 14 on; Val("16.0") gives 16.
                If sWindowClass = "IEFRAME" OrElse sWindowClass = "OPUSAPP" _
                    OrElse sWindowClass.StartsWith("_WW") OrElse Val(Application.Version) >= 14 Then
                    If oGlobal.IsEnabled("WINWORD.EXE") Then
                        m_Addin = New WordAddin(Application, "WINWORD.EXE")
                        ' Only the Word branch also stores the application in
                        ' mdlFormsGlobal.WordApp.
                        mdlFormsGlobal.WordApp = Application

                    End If
                End If
            ElseIf String.Compare(sAppName, "OUTLOOK") = 0 Then
                If oGlobal.IsEnabled("OUTLOOK.EXE") Then
                    m_Addin = New OutlookAddin(Application, "OUTLOOK.EXE")

                End If
            ElseIf String.Compare(sAppName, "MICROSOFT POWERPOINT") = 0 Then
                If oGlobal.IsEnabled("POWERPNT.EXE") Then
                    m_Addin = New PowerpointAddin(Application, "POWERPNT.EXE")

                End If
            ElseIf String.Compare(sAppName, "MICROSOFT EXCEL") = 0 Then
                ' Excel is accepted when the foreground class starts with EXCEL or XL, or from
                ' version 14 on whatever the window.
                If (IsExcel(sWindowClass)) OrElse GetVersion(Application) >= 14 Then


                    If oGlobal.IsEnabled("EXCEL.EXE") Then
                        m_Addin = New ExcelAddin(Application, "EXCEL.EXE")


                    End If
                End If
            End If
            oGlobal = Nothing
        Catch ex As System.Exception
        End Try
    End Sub
    ''' <summary>
    ''' Returns the host version as a number using Val on Version. When that gives 0, it uses
    ''' CalculationVersion divided by 10000, so 150000 gives 15. On Error Resume Next skips a
    ''' failing property, so 0 comes back when both fail.
    ''' </summary>
    Private Function GetVersion(ByRef App As Object) As Double
        On Error Resume Next
        Dim dblRet As Double = 0
        dblRet = Val(App.Version)
        If dblRet = 0 Then
            dblRet = App.CalculationVersion / 10000
        End If
        Return dblRet
    End Function
    ''' <summary>
    ''' Ribbon onAction callback, called by name from the ribbon markup rather than through an
    ''' interface; it forwards to the active add-in.
    ''' </summary>
    Public Sub ProcessAction(ByVal control As Microsoft.Office.Core.IRibbonControl)
        If Not m_Addin Is Nothing Then
            m_Addin.ProcessAction(control)

        End If
    End Sub

    Public Function GetCustomUI(ByVal ribbonID As String) As String _
    Implements Microsoft.Office.Core.IRibbonExtensibility.GetCustomUI

        If Not m_Addin Is Nothing Then
            Return m_Addin.GetCustomUI(ribbonID)
        Else
            Return String.Empty
        End If
    End Function

    Public Function GetImage(ByVal control As Microsoft.Office.Core.IRibbonControl) As Object

        If Not m_Addin Is Nothing Then
            Return m_Addin.GetGlobal.GetImage(control.Id)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Ribbon text comes from AddinGlobal.LoadString keyed by control id: the label uses the id
    ''' itself, and the screentip uses the id plus "Screentip".
    ''' </summary>
    Public Function GetLabel(ByVal control As Microsoft.Office.Core.IRibbonControl) As String

        If Not m_Addin Is Nothing Then
            Return m_Addin.GetGlobal.LoadString(m_Addin.App, control.Id)
        Else
            Return String.Empty
        End If
    End Function

    Public Function GetScreentip(ByVal control As Microsoft.Office.Core.IRibbonControl) As String

        If Not m_Addin Is Nothing Then
            Return m_Addin.GetGlobal.LoadString(m_Addin.App, control.Id & "Screentip")
        Else
            Return String.Empty
        End If
    End Function

    Public Function GetSupertip(ByVal control As Microsoft.Office.Core.IRibbonControl) As String

        If Not m_Addin Is Nothing Then
            ' Outlook controls get one of two supertip keys depending on whether Tag is set. Other
            ' hosts use the id plus "Supertip", so btnSave gives btnSaveSupertip.
            If (m_Addin.GetType Is GetType(OutlookAddin)) Then
                If (control.Tag Is Nothing) Then
                    Return m_Addin.GetGlobal.LoadString(m_Addin.App, control.Id & "SupertipOutlookExplorerList")
                Else
                    Return m_Addin.GetGlobal.LoadString(m_Addin.App, control.Id & "SupertipOutlookSingleWindow")
                End If
            Else
                Return m_Addin.GetGlobal.LoadString(m_Addin.App, control.Id & "Supertip")
            End If
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Tells whether the active window belongs to Excel. With no class name given, it reads the
    ''' foreground window's class upper-cased, so "xlmain" becomes "XLMAIN" and passes the XL test.
    ''' </summary>
    Friend Shared Function IsExcel(Optional ByVal sWindowClass As String = "") As Boolean
        If sWindowClass Is Nothing OrElse sWindowClass = "" Then
            Dim sbcls As StringBuilder = New StringBuilder(256)
            Dim lenCls As Integer = GetClassName(GetForegroundWindow(), sbcls, 100)
            sbcls.Length = lenCls
            sWindowClass = sbcls.ToString().ToUpper()
        End If
        Return sWindowClass.StartsWith("EXCEL") OrElse sWindowClass.StartsWith("XL")
    End Function

End Class
