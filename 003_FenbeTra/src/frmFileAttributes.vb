''' <summary>
''' Shows the stored properties of one document, picked by the key passed to the constructor, and
''' lets the subject and the hidden flag be edited. On load it opens a file transfer connection and
''' fills the fields. It keeps the original subject and checkbox state in their Tag properties. OK
''' compares the fields against those tags, writes back only what changed and then hides the form.
''' Each handler opens its own connection and tears it down in a Finally block. User must be set
''' before the form loads, because loading and OK both read its UserName.
''' </summary>
Public Class frmFileAttributes
    Inherits System.Windows.Forms.Form

    Public Sub New(ByVal bReadOnly As Boolean, ByVal sOdmaKey As String)
        MyBase.New()

        ' The flag is stored before InitializeComponent so the constructor can grey out the
        ' subject box; Load later replaces it with the server's value.
        IsReadOnly = bReadOnly
        m_sOdmaKey = sOdmaKey

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        'Set custom strings
        mdlWordList.ReplaceCustomNames(Me)

        'init readonly status
        txtSubject.ReadOnly = IsReadOnly
        txtSubject.BackColor = IIf(IsReadOnly, Drawing.Color.LightGray, Drawing.Color.White)
    End Sub

    Dim IsReadOnly As Boolean = False
    Dim m_sOdmaKey As String
    Public User As clsUser
    Public Connected As Boolean

    Private Sub frmFileAttributes_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'save values
        Dim file As New clsFileTransfer(m_sOdmaKey, True, User.UserName, "", Nothing)

        'init connection
        Connected = file.Connected
        ' On a failed connection the fields keep their designer values, and Connected stays False
        ' for the caller to check.
        If Connected = False Then
            file.TearDown()
            Exit Sub
        End If

        Try
        file.GetFileInfo()
        'get readonly status
        IsReadOnly = file.IsReadOnly()

        'subject
        With file.Properties
            txtSubject.Text = .Subject
            ' The original subject is kept in Tag so btnOk_Click can tell whether it was edited.
            txtSubject.Tag = .Subject

            txtAuthor.Text = .Author
            txtBlobDate.Text = .DocumentDate

            txtLocalLoc.Text = .LocalPath
            txtServerLoc.Text = .ServerPath
            txtOdmaKey.Text = .OdmaKey

            txtItem.Text = .ItemLocation

            ' The link target is kept in Tag and opened by lblDornenoWebLink_LinkClicked.
            lblDornenoWebLink.Tag = .Url
        End With

        If IsReadOnly Then
            txtSubject.ReadOnly = True
            txtSubject.BackColor = System.Drawing.Color.LightGray
        Else
            txtSubject.ReadOnly = False
            txtSubject.BackColor = System.Drawing.SystemColors.Window
        End If

        txtServerVersion.Text = file.ServerConn.GetServerVersion()
        txtClientVersion.Text = file.ServerConn.GetClientVersion(True)

        'item visibility
        Dim sVisible As String
        sVisible = GetItemVisible(file.ServerConn)
        ' Any reply other than "1" or "0" leaves the checkbox hidden, so OK never writes
        ' visibility for this item.
        chkHideDocument.Visible = False
        Select Case sVisible
            Case "1"
                chkHideDocument.Visible = True
                chkHideDocument.Checked = True
            Case "0"
                chkHideDocument.Visible = True
                chkHideDocument.Checked = False
        End Select

        ' Saves the initial state so OK can detect a change.
        chkHideDocument.Tag = chkHideDocument.Checked

        Finally
            'clean up
            file.TearDown()
        End Try
    End Sub

    Private Sub lblDornenoWebLink_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblDornenoWebLink.LinkClicked
        Dim sWebLink As String

        ' Any failure to open the link, such as an empty Tag after a failed load, is shown in a
        ' message box.
        On Error GoTo ErrorHandler
        sWebLink = lblDornenoWebLink.Tag
        Process.Start(sWebLink)
        Exit Sub

ErrorHandler:
        MsgBox(Err.Description)
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        If IsReadOnly = False Then
            ' Or evaluates both sides. When either value differs, the subject and, if its
            ' checkbox is shown, the visibility are written.
            If txtSubject.Tag <> txtSubject.Text _
                        Or chkHideDocument.Checked <> chkHideDocument.Tag Then
                ' A new connection is needed because the one opened on load was already torn down.
                Dim file As New clsFileTransfer(m_sOdmaKey, True, User.UserName, "", Nothing)

                Try
                    file.SetSubject(txtSubject.Text)
                    If chkHideDocument.Visible Then SetItemVisible(file.ServerConn, CStr(IIf(chkHideDocument.Checked, "1", "0")))
                Finally
                    file.TearDown()
                End Try
            End If
        End If

        ' The form is hidden rather than closed, so the caller can still read its fields.
        Me.Hide()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Hide()
    End Sub

    Private Overloads Function GetItemVisible(ByVal server As clsServerConn) As String
        ' Both helpers convert the stored key with Odma2Dorneno before calling the server.
        Return server.GetItemVisible(Odma2Dorneno(m_sOdmaKey))
    End Function

    Private Overloads Sub SetItemVisible(ByVal server As clsServerConn, ByVal sNewValue As String)
        server.SetItemVisible(Odma2Dorneno(m_sOdmaKey), sNewValue)
    End Sub

End Class
