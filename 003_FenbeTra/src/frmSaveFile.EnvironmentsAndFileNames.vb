' Supports the save-file dialog: it switches the active environment and converts the current
' document id to it, starting a background login when no user is known. It gives attached file
' names an index suffix when a name repeats, reads the file description from the form or the
' related item, and sends batches of XML items to the server. Several members share form state
' such as m_htAttachedFiles and Environment.
Option Explicit On
Imports C1.Win.C1TrueDBGrid
Imports System.IO
Imports System.Text
Imports System.Xml
Imports ICSharpCode.SharpZipLib.Zip

Partial Public Class frmSaveFile
    Inherits System.Windows.Forms.Form

#Region "Properties"
    ''' <summary>
    ''' Counts four entries per file, so a Length of 12 gives 3; with no data the count falls back
    ''' to 1.
    ''' </summary>
    Private ReadOnly Property NumFilesToStore() As Integer
        Get
            Dim iNumFiles As Integer
            If Not m_FilesAndMetaData Is Nothing Then
                ' CInt rounds to even, so a Length of 10 gives 2.5, which becomes 2.
                iNumFiles = CInt(m_FilesAndMetaData.Length / 4)
            Else
                iNumFiles = 1
            End If
            Return iNumFiles
        End Get
    End Property
#End Region
#Region "Form/control events"
    Public Delegate Sub DoLoginEventHandler(ByVal bForceUI As Boolean, ByVal lClientHwnd As Integer)
    Public Delegate Sub LoginDoneDelegate(ByVal sUserName As String)
    Public Delegate Sub StartLoginInBackGroundEventHandler()

    Private Sub tvBooks_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvBooks.Resize
        Me.tvBooks.Update()
    End Sub
#End Region

#Region "Server Operations"
    ''' <summary>
    ''' Wraps the collected fragments in one ITEMS root before sending, then empties the builder so
    ''' the next batch doesn't send them again.
    ''' </summary>
    Private Sub InsertAndResetXmlItem(ByVal sbXml As StringBuilder)
        ' New items
        Dim sXml As String = "<ITEMS>" & vbNewLine &
            sbXml.ToString &
            "</ITEMS>"
        Server.InsertItem(sXml, Extension)
        sbXml.Remove(0, sbXml.Length)
    End Sub

    Private Sub cmbEnvironments_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEnvironments.SelectedIndexChanged
        Try

            ' SelectedIndex is -1 when the list has no selection, and then the handler does
            ' nothing.
            If sender.SelectedIndex <> -1 Then
                Environment = sender.SelectedItem
                mdlGlobal.CurrentEnvironment = Me.Environment()
                Me.lblUser.Text = String.Empty
                If Not Me.DocumentId Is Nothing Then
                    If Me.DocumentId.Length > 0 Then
                        ' A non-empty id is converted for the newly selected environment, so it
                        ' follows the selection.
                        Me.DocumentId = mdlGlobal.Dorneno2Odma(Me.DocumentId, "", Extension, Environment)
                    End If
                End If

                If Not User Is Nothing Then lblUser.Text = User.LoginName
                ' The label is cleared first, so it stays empty only when no user name is known,
                ' which starts the background login.
                If lblUser.Text = "" Then
                    System.Windows.Forms.Application.DoEvents()
                    RaiseEvent StartLoginInBackGround()
                End If
                mdlGlobal.CurrentEnvironment.MergeDoc = Me.Environment.MergeDoc
            End If
        Catch vbExc As System.Exception
            ' Errors are traced and swallowed, which leaves the dialog open.
            System.Diagnostics.Trace.WriteLine(vbExc)
        End Try
    End Sub

    ''' <summary>
    ''' When the name is already stored, the index goes before the extension: "report.doc" with
    ''' index 3 becomes "report_3.doc". The result is then stored under that index; empty names are
    ''' skipped.
    ''' </summary>
    Private Sub CorrectFileName(ByRef sFileName As String, ByVal iIndex As Integer)
        If Not m_htAttachedFiles Is Nothing AndAlso sFileName.Length > 0 Then
            If m_htAttachedFiles.ContainsValue(sFileName) = True Then
                Dim sExt As String = Path.GetExtension(sFileName)
                Dim iPos As Integer = sFileName.Length - sExt.Length

                If iPos > -1 Then
                    sFileName = sFileName.Substring(0, iPos) & "_" & iIndex.ToString & sExt
                End If
            End If
            m_htAttachedFiles(iIndex) = sFileName
        End If
    End Sub

    Private Function FetchFileDescription() As String
        Dim strFileDescription As String = String.Empty
        Try
            If (Not Me.oSelectRelItem Is Nothing AndAlso Me.oSelectRelItem.ShowFileDescription) OrElse (Not Me.Form Is Nothing AndAlso Me.Form.ShowFileDescription) Then
                ' For new items the form's description control is used; otherwise the related
                ' item's description is used. On any error the result is an empty string.
                If (Me.rdbNewItem.Checked OrElse Me.rdbNewItems.Checked) And Me.Form.ShowFileDescription Then
                    If Not Me.Form.FileDescriptionControl Is Nothing Then
                        strFileDescription = Me.Form.FileDescriptionControl.GetFileDescription
                    End If
                ElseIf Me.oSelectRelItem.ShowFileDescription Then
                    strFileDescription = Me.oSelectRelItem.FileDescription.GetFileDescription
                End If
            End If
        Catch vbEx As System.Exception
            System.Diagnostics.Trace.WriteLine(vbEx)
        End Try

        Return strFileDescription
    End Function

#End Region
    Public Property CompleteGroupWiseFile() As String(,)
        Get
            Return m_saCompleteGroupWiseFile
        End Get
        Set(ByVal value As String(,))
            m_saCompleteGroupWiseFile = value
        End Set
    End Property
End Class
