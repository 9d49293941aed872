Imports System.IO
Imports System.Reflection
Imports JoinNow

''' <summary>
''' The add-in in Outlook: its Save button files the mails selected in the explorer, or the mail open
''' in its own window, into the document system; its Attach button adds stored documents to the mail
''' being written.
''' </summary>
Partial Public Class OutlookAddin
    Implements OfficeAddin

    Private m_App As Object
    Private m_Global As AddinGlobal
    Private m_sExecutable As String

    ''' <summary>
    ''' Any exception is swallowed, so the fields after the failing step stay Nothing.
    ''' </summary>
    Public Sub New(ByVal Application As Object, ByVal sExecutable As String)
        Try
            m_Global = New AddinGlobal()
            JoinNow.DornenoTraceListener.AddTraceListener()
            m_App = Application
            m_sExecutable = sExecutable
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Save has no Tag in the explorer's list and a Tag in a mail's own window.
    ''' </summary>
    Public Sub ProcessAction(ByVal control As Microsoft.Office.Core.IRibbonControl) Implements OfficeAddin.ProcessAction
        Select Case control.Id
            Case "btnSave"
                Me.SaveMailItems(control.Tag IsNot Nothing)
            Case "btnAttach"
                Me.AddAttachments()
        End Select
    End Sub

    ''' <summary>
    ''' Hands the selected mails (or the open one) to JoinNow, which files them where the user
    ''' picks. An empty selection shows no window.
    ''' </summary>
    Public Sub SaveMailItems(ByVal bOpenMail As Boolean)
        m_Global.SetDornenoButtonActive(True)
        Try
            Dim lstItems As New List(Of Object)
            If bOpenMail Then
                lstItems.Add(m_App.ActiveInspector().CurrentItem)
            Else
                Dim oSelection As Object = m_App.ActiveExplorer().Selection
                For i As Integer = 1 To oSelection.Count
                    lstItems.Add(oSelection(i))
                Next
            End If
            Dim oProcessor As New OutlookItemProcessor(m_App, lstItems)
            oProcessor.JoinNowForm = frmMain.Instance
            oProcessor.ProcessOutlookItems()
        Catch ex As Exception
            System.Diagnostics.Trace.Write(ex)
        End Try
        m_Global.SetDornenoButtonActive(False)
    End Sub

    ''' <summary>The documents the user picks in JoinNow become attachments of the open mail.</summary>
    Public Sub AddAttachments()
        m_Global.SetDornenoButtonActive(True)
        Try
            Dim oItem As New JoinNow.OutlookItem(m_App.ActiveInspector().CurrentItem, m_App, 0)
            oItem.JoinNowForm = frmMain.Instance
            oItem.AddAttachments()
        Catch ex As Exception
            System.Diagnostics.Trace.Write(ex)
        End Try
        m_Global.SetDornenoButtonActive(False)
    End Sub

    ''' <summary>
    ''' The explorer gets Save, a mail being written Attach, a mail read Save; on a tab of their
    ''' own, or on the window's main tab. Other windows get no buttons.
    ''' </summary>
    Public Function GetCustomUI(ByVal ribbonID As String) As String Implements OfficeAddin.GetCustomUI
        Dim sRibbonXML As String = ""
        Dim sWindow As String = "", sMainTab As String = ""
        Select Case ribbonID
            Case "Microsoft.Outlook.Explorer"
                sWindow = "Explorer" : sMainTab = "TabMail"
            Case "Microsoft.Outlook.Mail.Compose"
                sWindow = "Compose" : sMainTab = "TabNewMailMessage"
            Case "Microsoft.Outlook.Mail.Read"
                sWindow = "Read" : sMainTab = "TabReadMessage"
        End Select
        If sWindow = "" OrElse Not m_Global.IsEnabled(m_sExecutable) Then Return sRibbonXML
        Try
            Using oReader As New StreamReader(Assembly.GetExecutingAssembly().GetManifestResourceStream("WelriNor.OutlookRibbon" & sWindow & ".xml"))
                sRibbonXML = oReader.ReadToEnd()
            End Using
            If Not m_Global.UseSeparateMenu Then sRibbonXML = sRibbonXML.Replace("id=""tabDorneno"" getLabel=""GetLabel""", "idMso=""" & sMainTab & """")
        Catch ex As Exception
            System.Diagnostics.Trace.Write(ex)
        End Try
        Return sRibbonXML
    End Function

    Public Function GetGlobal() As AddinGlobal Implements OfficeAddin.GetGlobal
        Return m_Global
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
End Class
