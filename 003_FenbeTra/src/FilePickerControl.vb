''' <summary>
''' FilePickerControl fills its scrollable panel with DocumentPicker child controls built from a
''' DataSet, relays their selection and check events, and gathers the checked files. The caller sets
''' Server, ItemType and DataSource, then calls SetLayout. SetLayout disposes the old children and
''' builds the pickers through AddDocumentPicker. It keeps each picker in m_colDocumentPickers,
''' keyed by item key, and stacks them vertically. When one picker reports a selection, the other
''' pickers are deselected by key and the event is raised again with this control as sender.
''' SelectedFiles walks every picker's row pickers to map checked blob keys to file paths.
''' </summary>
Public Class FilePickerControl

    Public Event SelectedItemChanged(sender As FilePickerControl, sItemKey As String)
    Public Event CheckStateChanged(checkState as Boolean)

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Dim m_dsDataSource as DataSet
    Dim m_sItemKey as String
    Dim m_sItemType As String
    Dim m_sProcessName as String
    Dim m_Server as clsServerConn
    ''' <summary>
    ''' Number of data rows behind all pickers, reset to zero and recounted on each SetLayout call.
    ''' </summary>
    Dim m_iTotalBlobItems As Integer
    ''' <summary>
    ''' Owned by this control and cleared at the start of every SetLayout, so it only holds the
    ''' pickers of the latest layout.
    ''' </summary>
    Dim m_colDocumentPickers As New DocumentPickerCollection()

    Public ReadOnly Property TotalBlobItems As Integer
        Get
            TotalBlobItems = m_iTotalBlobItems
        End Get
    End Property

    Public ReadOnly Property DocumentPickers As DocumentPickerCollection
        Get
            DocumentPickers = m_colDocumentPickers
        End Get
    End Property

    Public WriteOnly Property ItemKey As String
        Set(value As String)
            m_sItemKey = Value
        End Set
    End Property

    ''' <summary>
    ''' A value equal to "FOLDER" (any case) makes SetLayout build one picker per linked item
    ''' instead of a single picker.
    ''' </summary>
    Public WriteOnly Property ItemType As String
        Set(value As String)
            m_sItemType = Value
        End Set
    End Property

    ''' <summary>
    ''' Passed on to each DocumentPicker when it is created, so it must be set before SetLayout.
    ''' </summary>
    Public Property Server As clsServerConn
        Get
            Server = m_Server
        End Get
        Set(value As clsServerConn)
            m_Server = value
        End Set
    End Property

    Public Property Process As String
        Get
            Process = m_sProcessName
        End Get
        Set(value As String)
            m_sProcessName = value
        End Set
    End Property

    Public Property DataSource As DataSet
        Get
            DataSource = m_dsDataSource
        End Get
        Set(value As DataSet)
            m_dsDataSource = value
        End Set
    End Property

    Public Sub SetLayout()
        'step 1: resize the scrollable panel in this control
        pnlScrollable.Width = Me.Width
        pnlScrollable.Height = Me.Height
        pnlScrollable.Anchor = Me.Anchor

        ' Reset the totans count.
        m_iTotalBlobItems = 0

        Dim drItem As DataRow
        Dim dtHitList As DataTable
        Dim dtRows As DataTable
        Dim iTopPos As Integer = 0
        Dim oDocumentPicker As DocumentPicker
        Dim sHeadingText As String = String.Empty

        Try
            m_colDocumentPickers.Clear()

            pnlScrollable.BorderStyle = BorderStyle.FixedSingle
            pnlScrollable.AutoScroll = True

            ' The old children are copied out, removed from the panel, then disposed; with no
            ' children the array has bounds 0 to -1 and is empty.
            Dim arrOldControls(pnlScrollable.Controls.Count - 1) As Control
            pnlScrollable.Controls.CopyTo(arrOldControls, 0)
            pnlScrollable.Controls.Clear()
            For Each ctlOld As Control In arrOldControls
                ctlOld.Dispose()
            Next

            If Not m_dsDataSource Is Nothing Then
                If m_dsDataSource.Tables.Count > 0 Then

                    ' In folder mode each LINKED_ITEMS row names, by its ITEM_KEY, another table
                    ' in the same DataSet that holds that item's rows.
                    If String.Compare(m_sItemType, "FOLDER", True) = 0 Then
                        dtHitList = m_dsDataSource.Tables("LINKED_ITEMS")
                        For Each drItem In dtHitList.Rows
                            ' Looking up a table by a name the DataSet lacks yields Nothing, so
                            ' that linked item is skipped.
                            dtRows = m_dsDataSource.Tables.Item(drItem("ITEM_KEY"))
                            If Not dtRows Is Nothing Then
                                If dtRows.Rows.Count > 0 Then
                                    ' The heading reads "BOOKNAME/SEQUENCE : SUBJECT1"; for
                                    ' example, book "B", sequence 3 and subject "Memo" give "B/3 :
                                    ' Memo".
                                    sHeadingText = ConvertNull(drItem("BOOKNAME")) & "/" & ConvertNull(drItem("SEQUENCE")) & " : " & ConvertNull(drItem("SUBJECT1"))
                                    oDocumentPicker = AddDocumentPicker(dtRows, True, drItem("ITEM_KEY"), sHeadingText, iTopPos)
                                    If Not oDocumentPicker Is Nothing Then
                                        m_colDocumentPickers.Add(drItem("ITEM_KEY"), oDocumentPicker)
                                        ' Pickers are stacked: if the first is 120 high, the
                                        ' second starts at 120; tables of 3 and 2 rows bring
                                        ' TotalBlobItems to 5.
                                        iTopPos = iTopPos + oDocumentPicker.Height
                                    End If
                                    ' Rows are counted even when no picker could be built for
                                    ' them.
                                    m_iTotalBlobItems = m_iTotalBlobItems + dtRows.Rows.Count
                                End If
                            End If
                        Next
                    Else
                        ' In the other mode, only the first table is shown, as one unheaded picker
                        ' keyed "DOCUMENT" at the top.
                        If m_dsDataSource.Tables(0).Rows.Count > 0 Then
                            oDocumentPicker = AddDocumentPicker(m_dsDataSource.Tables(0), False, "DOCUMENT", String.Empty, 0)
                            If Not oDocumentPicker Is Nothing Then
                                m_colDocumentPickers.Add("DOCUMENT", oDocumentPicker)
                            End If
                            m_iTotalBlobItems = m_dsDataSource.Tables(0).Rows.Count
                        End If
                    End If

                End If
            End If
        Catch exFormLoad As Exception
            ' On failure the error is logged and the panel keeps whatever pickers were added
            ' before it.
            LogError(exFormLoad, "SetLayout")
        End Try
    End Sub

    ''' <summary>
    ''' Sets data, size and position before calling the picker's own SetLayout, so that layout sees
    ''' them. It returns Nothing if construction fails, and the caller checks for that.
    ''' </summary>
    Private Function AddDocumentPicker(ByVal dtDataSource As DataTable, bShowHeading As Boolean, ByVal sId As String, ByVal sTitleText As String, ByVal iTopPos As Integer) As DocumentPicker
        Dim ctlDocumentsPicker As DocumentPicker

        Try

            ctlDocumentsPicker = New DocumentPicker
            ctlDocumentsPicker.Server = Server
            ctlDocumentsPicker.ShowHeading = bShowHeading
            ctlDocumentsPicker.DocumentTitle = sTitleText
            ctlDocumentsPicker.DocumentKey = sId
            ctlDocumentsPicker.DataSource = dtDataSource
            ctlDocumentsPicker.Width = pnlScrollable.Width - 2
            ctlDocumentsPicker.Top = iTopPos
            ctlDocumentsPicker.Left = 0
            ctlDocumentsPicker.TabStop = True
            ctlDocumentsPicker.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right

            ctlDocumentsPicker.SetLayout()

            ' Routing both events through this control lets it enforce a single selection across
            ' pickers and relay check changes.
            AddHandler ctlDocumentsPicker.SelectedItemChanged, AddressOf ctlDocPicker_SelectedItemChanged
            AddHandler ctlDocumentsPicker.CheckStateChanged, AddressOf ctl_CheckStateChangedEvent

            pnlScrollable.Controls.Add(ctlDocumentsPicker)

        Catch ex As Exception
            LogError(ex, "AddDocumentPicker")
        End Try

        Return ctlDocumentsPicker
    End Function

    Private Sub ctlDocPicker_SelectedItemChanged(sender As DocumentPicker, ByVal sSelectedBlobKey As String)
        ' Pick one item from other documents.
        DeSelectDocumentPickers(sender)
        RaiseEvent SelectedItemChanged(Me, sSelectedBlobKey)
    End Sub

    Private Sub ctl_CheckStateChangedEvent(checkState As Boolean)
        RaiseEvent CheckStateChanged(checkState)
    End Sub

    Public Sub DeSelectDocumentPickers(ByVal oSelectedDocumentPicker As DocumentPicker)
        Dim oDocumentPicker As DocumentPicker
        Try
            For Each oDocumentPicker In DocumentPickers.Documents
                If Not oDocumentPicker Is Nothing Then
                    ' Keys are compared ignoring case; the selected picker, and any picker sharing
                    ' its key, keep their selection.
                    If String.Compare(oSelectedDocumentPicker.DocumentKey, oDocumentPicker.DocumentKey, True) <> 0 Then
                        oDocumentPicker.Selected = False
                    End If
                End If
            Next
        Catch ex As Exception
            LogError(ex, "DeSelectDocumentPickers")
        End Try
    End Sub

    ''' <summary>
    ''' Maps BlobItemKey to a path for every checked row in every picker. If two checked rows share
    ''' a key, Hashtable.Add throws, the error is logged and the property returns Nothing.
    ''' </summary>
    Public ReadOnly Property SelectedFiles As Hashtable
        Get
            Dim oNewHashTable as Hashtable
            Dim oDocumentPicker As DocumentPicker
            Dim oRowPicker as RowPicker
            Dim sFilePath as string
            Try
                oNewHashTable = New Hashtable()
                For Each oDocumentPicker in m_colDocumentPickers.Documents
                    For Each oRowPicker in oDocumentPicker.RowPickers.Rows
                        If oRowPicker.chkFile.Checked = True Then
                            sFilePath = oRowPicker.ChangedFileName
                            ' A non-empty ChangedFileName takes precedence over the row's
                            ' FileName.
                            If sFilePath.Length = 0 Then
                                sFilePath = oRowPicker.FileName
                            End If
                            oNewHashTable.Add(oRowPicker.BlobItemKey , sFilePath)
                        End If 
                    Next oRowPicker
                Next oDocumentPicker
                SelectedFiles = oNewHashTable
            Catch ex As Exception
                LogError(ex, "SelectedFiles")
            End Try
        End Get
    End Property
End Class
