' One attachment row in a file list, made of an icon chosen by extension, a label with the file
' name and optional description, a checkbox, and a text box for renaming. SetLayout builds the
' text, picks the icon and sizes the row through SetHeight, so FileName, FileDescription,
' BlobItemKey and Server should be set before calling it. Clicking the label or icon focuses the
' control, and its Enter handler sets Selected, which highlights the label and raises
' SelectedItemChanged with the item key. Checkbox changes update a count shared by all instances
' and raise CheckStateChanged. ChangedFileName reads back the possibly edited name.
Imports Dorneno.Security
Imports System

Public Class RowPicker

#Region "private members"

    ''' <summary>
    ''' Shared, so it counts across all rows rather than per row: each check adds one and each
    ''' uncheck subtracts one.
    ''' </summary>
    Public Shared m_iSelectCount As Integer = 0

#End Region

    Public Sub New()
        InitializeComponent()
        AddHandler Me.SizeChanged, AddressOf RowPicker_SizeChanged
    End Sub


#Region "Shared private functionality"

    ''' <summary>
    ''' Maps an extension without the dot, in any case, to an ImageList index, and several
    ''' extensions share one index (HTM, HTML and MHTML all give Html). Unknown or empty extensions
    ''' return 0, the first image. A Nothing argument throws on Length inside the Try, is logged,
    ''' and also gives 0.
    ''' </summary>
    Private Function GetFileImage(ByVal sExt As String) As Integer


        Dim retval As Integer = 0
        Try
            If sExt.Length > 0 Then
                Select Case sExt.ToUpper
                    Case "DOC"
                        retval = enumImageIndices.Doc
                    Case "DOCX"
                        retval = enumImageIndices.Docx
                    Case "XLS"
                        retval = enumImageIndices.XLS
                    Case "XLSX"
                        retval = enumImageIndices.Xlsx
                    Case "MSG"
                        retval = enumImageIndices.Mail
                    Case "PDF"
                        retval = enumImageIndices.Pdf
                    Case "RTF"
                        retval = enumImageIndices.Rtf
                    Case "TIF"
                        retval = enumImageIndices.Tif
                    Case "TXT"
                        retval = enumImageIndices.Text
                    Case "ZIP"
                        retval = enumImageIndices.Zip
                    Case "HTM"
                        retval = enumImageIndices.Html
                    Case "HTML"
                        retval = enumImageIndices.Html
                    Case "MHTML"
                        retval = enumImageIndices.Html
                    Case "JPG"
                        retval = enumImageIndices.Image
                    Case "JPEG"
                        retval = enumImageIndices.Image
                    Case "PPT"
                        retval = enumImageIndices.Ppt
                    Case "PPTM"
                        retval = enumImageIndices.Pptm
                    Case "PPTX"
                        retval = enumImageIndices.Pptx
                    Case "XLSB"
                        retval = enumImageIndices.Xlsb
                    Case "XLSM"
                        retval = enumImageIndices.Xlsm

                End Select
            End If
        Catch ex As Exception
            Call LogError(ex, "GetFileImage")
        End Try

        Return retval
    End Function


#End Region

#Region "Properties"

    Private m_sFileDescription As String
    Private m_sFileName As String
    Private m_sBlobItemKey As String
    Private m_bSelected As Boolean
    Private m_colorSelectedItemBackColor As System.Drawing.Color
    Private m_sOverwrittenFileName As String = String.Empty
    Private m_Server As clsServerConn
    ''' <summary>
    ''' Set by SetHeight while it changes the height, so the SizeChanged handler does not call
    ''' SetHeight again from inside itself.
    ''' </summary>
    Private m_bDontHandleResizeEvent As Boolean = False

    Public Property Server() As clsServerConn
        Get
            Return m_Server
        End Get
        Set(value As clsServerConn)
            m_Server = value
        End Set
    End Property

    Public Property FileName() As String
        Get
            Return Me.m_sFileName
        End Get
        Set(ByVal value As String)
            Me.m_sFileName = value
            ' A ".dsc" name, in any case, is stored as a PDF name, e.g. "scan.DSC" becomes
            ' "scan.pdf", so the icon, label and ChangedFileName all treat it as a PDF.
            If m_sFileName.ToUpper.EndsWith(".DSC") Then m_sFileName = System.IO.Path.GetFileNameWithoutExtension(m_sFileName) & ".pdf"
        End Set
    End Property

    Public Property FileDescription() As String
        Get
            Return Me.m_sFileDescription
        End Get
        Set(ByVal value As String)
            Me.m_sFileDescription = value
        End Set
    End Property

    Public Property BlobItemKey() As String
        Get
            Return Me.m_sBlobItemKey
        End Get
        Set(ByVal value As String)
            Me.m_sBlobItemKey = value
        End Set
    End Property

#End Region

    Public Sub SetLayout()
        Try
            '// a specific layout need to be made..
            Dim ext As String

            Dim sFileNameWithDescription As String
            ' Without rename mode the description is always appended, even when empty ("a.doc -
            ' "). In rename mode it goes before the extension only if non-empty and the server
            ' asks for it, e.g. "report.pdf" with "Q1" gives "report - Q1.pdf", so the name still
            ' ends in the real extension.
            If Not AllowFileNameOverwrite Then
                sFileNameWithDescription = Me.FileName & " - " & Me.FileDescription
            Else
                If Me.FileDescription.Length > 0 AndAlso Server.AppendFileDescriptionToAttachmentNames Then
                    sFileNameWithDescription = System.IO.Path.GetFileNameWithoutExtension(Me.FileName) & " - " & Me.FileDescription & System.IO.Path.GetExtension(Me.FileName)
                Else
                    sFileNameWithDescription = Me.FileName
                End If
            End If
            ' Characters not allowed in file names are stripped, since this text also seeds the
            ' rename box.
            sFileNameWithDescription = StripIllegalDirChars(sFileNameWithDescription, String.Empty, Nothing)

            '// get the width of the label..
            Dim lblWidth As Integer = Me.Width - Me.imgFile.Width

            ' In GroupWise or Outlook mode 30 more pixels are left free beside the label, and only
            ' in that mode is the text box width set here.
            If mdlFormsGlobal.ActiveInGroupWise Or mdlFormsGlobal.ActiveInOutLook Then
                lblWidth -= 30
                Me.txtFile.Width = lblWidth
            End If

            Me.lblFile.Width = lblWidth

            Me.lblFile.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right
            If txtFile IsNot Nothing Then txtFile.Anchor = Me.lblFile.Anchor

            ' Keeps the blob item key on the label itself.
            Me.lblFile.Tag = Me.m_sBlobItemKey
            Me.lblFile.BackColor = Me.BackColor
            Me.lblFile.Font = New System.Drawing.Font("Tahoma", 9, FontStyle.Regular)
            Me.lblFile.Visible = True
            Me.lblFile.TabStop = True

            ext = System.IO.Path.GetExtension(Me.m_sFileName)
            ' ".pdf" becomes "PDF"; a name without extension gives an empty string, which
            ' GetFileImage maps to index 0.
            ext = CStr(IIf(ext.Length > 0, ext.Substring(1).ToUpper, String.Empty))

            Me.imgFile.Image = Me.ImageList1.Images.Item(GetFileImage(ext))
            Me.imgFile.Visible = True
            If chkFile IsNot Nothing Then chkFile.Visible = mdlFormsGlobal.AllowFileNameOverwrite
            Me.lblFile.Text = sFileNameWithDescription
            If txtFile IsNot Nothing Then txtFile.Text = sFileNameWithDescription
            ' Must run after the label text is set, because the height is measured from that text.
            Me.SetHeight()

        Catch ex As Exception
            Call LogError(ex, "SetLayout")
        End Try
    End Sub


    ' De 'm_iSelectCount' worden gebruikt voor het uitzetten van menuopties
    Private Sub chkFile_CheckStateChanged(sender As Object, e As EventArgs) Handles chkFile.CheckStateChanged
        ' retval is True while the shared count is above zero, i.e. at least one row across all
        ' instances counts as checked.
        Dim retval As Boolean = False
        If chkFile.Checked Then
            m_iSelectCount = m_iSelectCount + 1
        Else
            m_iSelectCount = m_iSelectCount - 1
        End If

        If m_iSelectCount > 0 Then
            retval = True
        Else
            retval = False
        End If

        RaiseEvent CheckStateChanged(retval)
    End Sub

    ''' <summary>
    ''' Measures the label text wrapped to the label width, with height capped at 5000, and resizes
    ''' the row to fit with 5 px padding; empty text measures 0 and gets a fixed 35. E.g. a measured
    ''' 31.6 gives 36.6, stored as 37.
    ''' </summary>
    Private Sub SetHeight()

        Try
            Dim height As Integer = Me.Height

            Dim psize As SizeF = New SizeF(Me.lblFile.Width, 5000)
            Dim gr As System.Drawing.Graphics = System.Drawing.Graphics.FromHwnd(Me.lblFile.Handle)
            Dim szText As SizeF = gr.MeasureString(Me.lblFile.Text, Me.lblFile.Font, psize)
            gr.Dispose()

            Dim lblHeight As Integer = szText.Height + 5

            If szText.Height = 0 Then
                lblHeight = 35
            End If

            If lblHeight <> height Then
                ' Changing Me.Height raises SizeChanged; the flag stops RowPicker_SizeChanged from
                ' re-entering this method before the child heights are set.
                m_bDontHandleResizeEvent = True

                Me.Height = lblHeight
                Me.lblFile.Height = Me.Height
                Me.imgFile.Height = Me.Height
                If mdlFormsGlobal.ActiveInGroupWise Or mdlFormsGlobal.ActiveInOutLook Then
                    Me.chkFile.Height = Me.Height
                End If

                m_bDontHandleResizeEvent = False

            End If

        Catch ex As Exception
            Call LogError(ex, "SetHeight")
        End Try

    End Sub

    ''' <summary>
    ''' Used only when Selected becomes True, so set it before selecting or the label gets this
    ''' field's default color.
    ''' </summary>
    Public WriteOnly Property SetSelectedItemColor() As System.Drawing.Color
        Set(ByVal value As System.Drawing.Color)
            Me.m_colorSelectedItemBackColor = value
        End Set
    End Property

    Private Sub lblFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblFile.Click
        Try
            ' Moving focus to this control raises Enter, which sets Selected through
            ' RowPicker_Enter.
            Me.Select()

            ' In rename mode the label is replaced by the text box at the same place and size, so
            ' the name is edited in place.
            If AllowFileNameOverwrite Then
                txtFile.Location = lblFile.Location
                txtFile.Visible = True
                lblFile.Visible = False
                txtFile.Size = lblFile.Size
            End If

        Catch ex As Exception
            Call LogError(ex, "lblFile_Click")
        End Try
    End Sub

    Public Property Selected() As Boolean
        Get
            Return Me.m_bSelected
        End Get
        Set(ByVal value As Boolean)
            ' Setting True raises SelectedItemChanged every time, even if already selected;
            ' setting False only restores the label color and raises nothing.
            Me.m_bSelected = value
            If value Then
                '// highlight it as the selected item
                Me.lblFile.BackColor = Me.m_colorSelectedItemBackColor
                '// let the form know as which element is selected
                RaiseEvent SelectedItemChanged(Me, Me.BlobItemKey)
            Else
                '// set the item back to original color
                Me.lblFile.BackColor = Me.BackColor
            End If

        End Set
    End Property

    Private Sub imgFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles imgFile.Click
        Try
            Me.Select()
        Catch ex As Exception
            Call LogError(ex, "imgFile_Click")
        End Try
    End Sub

    Private Sub RowPicker_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        ' sender is this control typed as Object, so Selected is reached by late binding.
        sender.Selected = True
    End Sub


    ''' <summary>
    ''' A blank text box yields FileName. Otherwise the text is returned with FileName's extension
    ''' appended if the text does not already end with it, compared case-insensitively: for
    ''' "report.pdf", "Final" gives "Final.pdf" and "Final.PDF" stays as is.
    ''' </summary>
    Public ReadOnly Property ChangedFileName() As String
        Get
            ''// return the selected filename
            Dim str As String = Me.FileName
            If Me.txtFile.Text.Trim.Length > 0 Then
                str = txtFile.Text
                If Not str.ToLower.EndsWith(System.IO.Path.GetExtension(Me.FileName.ToLower)) Then str = str & System.IO.Path.GetExtension(Me.FileName)
            End If
            Return str
        End Get
    End Property

    Private Sub txtFile_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtFile.KeyUp
        Try
            ' Any key released in the box marks the row checked; setting Checked when it is
            ' already checked raises no CheckStateChanged, so the shared count grows only once.
            If AllowFileNameOverwrite Then
                Me.chkFile.Checked = True
            End If
        Catch ex As Exception
            Call LogError(ex, "txtFile_KeyUp")
        End Try
    End Sub

    ''' <summary>
    ''' Wired in New rather than with Handles; recalculates the height after outside resizes, such
    ''' as a width change that rewraps the label text.
    ''' </summary>
    Private Sub RowPicker_SizeChanged(sender As Object, e As EventArgs)
        '// recalc the correct height
        If Not m_bDontHandleResizeEvent Then Me.SetHeight()
    End Sub

    ''' <summary>
    ''' Raised from Selected with this row and its BlobItemKey.
    ''' </summary>
    Public Event SelectedItemChanged(sender As RowPicker, sItemKey As String)
    ''' <summary>
    ''' Tells whether the count shared by all rows is above zero, not this row's own check state.
    ''' </summary>
    Public Event CheckStateChanged(checkState As Boolean)

End Class
