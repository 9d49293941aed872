' Runs the steps of the save wizard and stores the result on the server. UpdateWindow shows the
' panel for m_iVisibleStep and sets up that step's controls, and btnPrev_Click moves back through
' StepHistory. InsertItem sends XML for each item through InsertAndResetXmlItem, building the
' parts with GenerateDocumentXml, InsertAdditionalFiles and GenerateSingleBlobXml. ValidateItem
' checks the new document's XML with the server first and groups the server's messages with
' ProcessValidateItemMessage. The radio buttons rdbNewItem, rdbNewItems and rdbSelectItem choose
' the path through every one of these methods.
Imports FenbeTra.DornenoOdmaNamespace
Imports ICSharpCode.SharpZipLib.Zip
Imports System.Reflection
Imports System.IO
Imports System.Text
Imports Dorneno.Security.Encryption
Imports System.Windows.Forms

Partial Public Class frmSaveFile
    Inherits System.Windows.Forms.Form

    'NB eventuele wijzigingen ook doorvoeren in frmFileManagement o.a. DoAttachWork en/of frmFolderView o.a. AddDocBInder en AddFolderBinder
    ' Current situations:
    ' Source            Target         Settings 
    ' Attachment        DocBinder      Top is selected item [selected folder item]
    ' Attachment        Folder         Top document is selected.       [Top] [selected doc item_parent]
    ' Attachment        Folder Item    [selected folder item] [parent of selected folder item]

    Private Sub UpdateWindow(Optional ByVal bStepBack As Boolean = False)

        ' Panel visibility is set from m_iVisibleStep before the Select Case below runs, so a step
        ' change made later inside this call does not swap the visible panel unless UpdateWindow
        ' is called again.
        pnlWizard.Visible = (m_iVisibleStep = 0)
        pnlStepTypeSelect.Visible = (m_iVisibleStep = STEP_TYPE)
        pnlStep1.Visible = (m_iVisibleStep = STEP_BOOK)
        pnlSaveItem.Visible = (m_iVisibleStep = STEP_ITEMDATA)
        pnlMerge1.Visible = ((m_iVisibleStep = STEP_NEWMERGE) Or (m_iVisibleStep = STEP_SELECTMERGE))
        pnlStepFilter.Visible = (m_iVisibleStep = STEP_FILTER)
        pnlStepSelectItem.Visible = (m_iVisibleStep = STEP_SELECTLINKEDDOCUMENTITEM)
        btnPrev.Enabled = (m_iVisibleStep > 0)
        pnlTitle.Visible = (m_iVisibleStep > 0)
        btnNext.Text = LoadString(IIf(m_iVisibleStep = TotalSteps(), "finish", "next"))

        If m_iVisibleStep = 0 And Environments.Count > 1 Then
            lblEnvironment.Visible = True
            cmbEnvironments.Visible = True
        Else
            lblEnvironment.Visible = False
            cmbEnvironments.Visible = False
        End If

        ' m_iPrevStep still holds the step shown before this call, because it is only updated at
        ' the end, so these checks tidy up the page the user has just left.
        If m_iPrevStep = STEP_ITEMDATA Then
            If lstFormCombo.Visible = True Then
                lstFormCombo.Visible = False
            End If
        ElseIf m_iPrevStep = STEP_TYPE Then
            ' The existing-item path does not use the new-item form, so its controls are cleared
            ' when the user leaves the type step with that option chosen.
            If rdbSelectItem.Checked AndAlso Form IsNot Nothing Then
                Form.ClearControls()
            End If
        End If

        Select Case m_iVisibleStep
            Case STEP_TYPE
                lblTitle.Text = LoadString("saveas")
                lblSubTitle.Text = LoadString("saveassub")
                rdbNewItem.TabIndex = 0
                rdbSelectItem.TabIndex = 1
                btnNext.TabIndex = 2
                btnPrev.TabIndex = 3
                rdbNewItem.Select()

                ' Hides the link-type group and moves the attachments group up by the hidden
                ' group's height, but only when the attachments group sits lower.
                If Environment.OnlyAddNewItems = "1" Then
                    pnlLinkType.Visible = False
                    'If the first group is hidden, we need to reposition the second group to the top
                    If pnlAttachments.Top > pnlLinkType.Top Then
                        pnlAttachments.Top = pnlAttachments.Top - pnlLinkType.Height
                    End If
                End If

                Dim sNewItemSelected As String = User.UserSetting("IsNewItemSelected").Trim
                Dim sNewItemsSelected As String = User.UserSetting("IsNewItemsSelected").Trim

                ' Restores the user's last choice from user settings. Both settings "0" selects an
                ' existing item. IsNewItemsSelected "1" selects several new items. Anything else
                ' keeps the single new item chosen by rdbNewItem.Select above.
                If sNewItemSelected.Length > 0 AndAlso String.Compare(sNewItemSelected, "0") = 0 AndAlso
                         sNewItemsSelected.Length > 0 AndAlso String.Compare(sNewItemsSelected, "0") = 0 Then
                    rdbSelectItem.Select()
                ElseIf sNewItemsSelected.Length > 0 AndAlso String.Compare(sNewItemsSelected, "1") = 0 Then
                    rdbNewItems.Select()
                End If

                btnNext.Enabled = (rdbNewItem.Checked Or rdbSelectItem.Checked Or rdbNewItems.Checked)
            Case STEP_BOOK
                ' Folder books are offered only while StepHistory holds two entries or fewer and
                ' the server allows them, so deeper passes through the book step list document
                ' books only.
                m_bShowFolderBooks = (StepHistory.Count <= 2) And Server.ShowFolderBooks
                ShowBooks()
                lblTitle.Text = LoadString("docbook")
                lblSubTitle.Text = LoadString("savedocbooksub")
                tvBooks.TabIndex = 0
                btnNext.TabIndex = 1
                btnPrev.TabIndex = 2
                If tvBooks.SelectedNode Is Nothing Then
                    btnNext.Enabled = False
                Else
                    ' The tree node Tag holds the book key, and its trailing spaces are trimmed.
                    ' Next is enabled only if the user has rights on that book.
                    btnNext.Enabled = CheckBookRights(Convert.ToString(tvBooks.SelectedNode.Tag).TrimEnd)
                    tvBooks.Focus()
                End If
            Case STEP_ITEMDATA
                ' The check-out box is offered only when the user may check in and out and none of
                ' the ActiveIn… host flags is set. Otherwise it is hidden and unticked, so a
                ' hidden box can never request a check-out.
                If User.MayCheckInOut And Not ActiveInShellIntegration And Not ActiveInOutlook And Not ActiveInGroupwise Then
                    Form.chkCheckOut.Visible = True
                    Form.chkCheckOut.Checked = User.CheckOutByDefault
                Else
                    Form.chkCheckOut.Visible = False
                    Form.chkCheckOut.Checked = False
                End If

                Dim sFileBookKey As String = SelectedDocumentBookKey
                ' The folder context is reset first so that values left from an earlier pass do
                ' not leak into this one. It is filled again only when a folder book is chosen and
                ' the filter step has a selected folder item.
                Form.FolderItemKey = String.Empty
                Form.FolderBooKKey = String.Empty
                Form.ExclusiveDocumentBook = False

                If SelectedFolderBookKey.Length > 0 AndAlso oSelectRelItem.Selection.Count > 0 Then
                    Form.FolderItemKey = oSelectRelItem.Selection(0)
                    Form.FolderBooKKey = SelectedFolderBookKey
                    Form.ExclusiveDocumentBook = RetrieveBookInfo(SelectedFolderBookKey, m_htBookItemTypes).HasExclusiveDocumentBook
                End If

                UpdateFormFields(sFileBookKey)
                Form.TabIndex = 0
                lstFormCombo.TabIndex = 1
                btnNext.TabIndex = 2
                btnPrev.TabIndex = 3
                lblTitle.Text = LoadString("doclist")
                lblSubTitle.Text = LoadString("savedocitemsub")

                btnNext.Enabled = True

                ' When a merge is required, the merge step may be skipped. With m_bSkipMerge, no
                ' merge is chosen. With server template skipping and a default template, that
                ' template is chosen. In either case m_iVisibleStep moves on by one while the item
                ' data panel stays on screen.
                If m_bMustMerge Then
                    If m_bSkipMerge Then
                        rdbNoMerge.Checked = True
                        m_iVisibleStep += 1
                    Else
                        If Server.SkipTemplateSelection Then
                            GetTemplates(sFileBookKey)
                            If m_sDefaultTemplate.Trim.Length > 0 Then
                                rdbMerge.Checked = True
                                m_iVisibleStep += 1
                                cmbTemplates.SelectedValue = m_sDefaultTemplate
                            End If
                        End If
                    End If
                End If

                ' Recomputed because m_iVisibleStep may have just moved on. If the skipped merge
                ' step is the last one, the button reads "finish" here.
                btnNext.Text = LoadString(IIf(m_iVisibleStep = TotalSteps(), "finish", "next"))
            Case STEP_NEWMERGE, STEP_SELECTMERGE
                lblTitle.Text = LoadString("mergeitem")
                lblSubTitle.Text = LoadString("mergeitemsub")
                rdbNoMerge.TabIndex = 0
                rdbMerge.TabIndex = 1
                cmbTemplates.TabIndex = 2
                btnNext.TabIndex = 3
                btnPrev.TabIndex = 4

                'Rather than modify the Environment table, we can work around it
                'to set the proper MERGEDOC value here. Reason for mudifying environment is so the web
                'client correctly transfers this value
                Try
                    ' Any exception while reading MergeDoc, for example when the value is missing,
                    ' falls back to no merge.
                    If Me.Environment.MergeDoc.Equals("1") Then
                        Me.rdbMerge.Select()
                    Else
                        Me.rdbNoMerge.Select()
                    End If
                Catch ex As Exception
                    Me.rdbNoMerge.Select()
                End Try

                ' The template list is reloaded only when the user moves forward or stays on this
                ' step. Going back to it keeps the list and selection already loaded. DoEvents
                ' lets the combo box repaint as disabled before the load starts.
                If m_iPrevStep <= m_iVisibleStep Then
                    cmbTemplates.Enabled = False
                    Application.DoEvents()
                    LoadTemplateSettings()
                End If

                ' Next needs either no merge, or a merge with a template that is not empty.
                btnNext.Enabled = rdbNoMerge.Checked OrElse (rdbMerge.Checked AndAlso ConvertNull(cmbTemplates.SelectedValue).Length > 0)

            Case STEP_FILTER
                If Not tvBooks.SelectedNode Is Nothing Then
                    Dim sBookKey As String = Convert.ToString(tvBooks.SelectedNode.Tag).TrimEnd
                    Dim oReturnValue As BookInfo = RetrieveBookInfo(sBookKey, m_htBookItemTypes)

                    ' btnPrev_Click passes bStepBack = True, so going back to this step keeps the
                    ' selector's loaded data and the user's selection rather than initialising it
                    ' again.
                    If Not bStepBack Then
                        oSelectRelItem.InitializeControl(Server, User, sBookKey, oReturnValue.ItemType)
                        oSelectRelItem.IsHierarchicalBook = oReturnValue.HierachicalBook
                        oSelectRelItem.MetaDataBooKKey = oReturnValue.MetaDataBookKey
                        oSelectRelItem.MaxOneSelection = True
                        ' The strict-filter setting is looked up by DocumentBookKey, not by the
                        ' book key of the selected node.
                        oSelectRelItem.UseStrictFilterCondition = IIf(m_htUseStrictFilterCondition(DocumentBookKey) = "1", True, False)

                        If Not ActiveInShellIntegration AndAlso Not ActiveInOutlook AndAlso Not ActiveInGroupwise AndAlso String.Compare(oReturnValue.ItemType, "FOLDER", True) <> 0 _
                        AndAlso User.MayCheckInOut Then
                            oSelectRelItem.chkCheckOut.Visible = True
                            oSelectRelItem.chkCheckOut.Checked = User.CheckOutByDefault
                        Else
                            oSelectRelItem.chkCheckOut.Visible = False
                            oSelectRelItem.chkCheckOut.Checked = False
                        End If

                        ' Folder items get no file description. Every other item type shows one,
                        ' and FileDescMandatory decides whether it must be filled in.
                        oSelectRelItem.ShowFileDescription = (String.Compare(oReturnValue.ItemType, "FOLDER") <> 0)
                        oSelectRelItem.FileDescription.Mandatory = FileDescMandatory
                        oSelectRelItem.LoadData()
                    End If

                    If String.Compare(oReturnValue.ItemType, "FOLDER") = 0 Then
                        lblTitle.Text = LoadString("folderlist")
                        lblSubTitle.Text = LoadString("folderlistsub")
                    Else
                        lblTitle.Text = LoadString("doclist")
                        lblSubTitle.Text = LoadString("doclistsub")
                    End If

                    ' Next becomes possible only once an item is selected. The linked-document
                    ' step depends on this, because it reads Selection(0) without a check.
                    btnNext.Enabled = (oSelectRelItem.Selection.Count > 0)

                End If

            Case STEP_SELECTLINKEDDOCUMENTITEM
                lblTitle.Text = LoadString("doclist")
                lblSubTitle.Text = LoadString("doclistsub")
                btnNext.TabIndex = 1
                btnPrev.TabIndex = 2

                Dim sBookKey As String = SelectedFolderBookKey
                ' Relies on the filter step having allowed Next only with at least one selection,
                ' since Selection(0) has no guard here.
                Dim sItemKey As String = oSelectRelItem.Selection(0)
                'Current item key points to the binder item of the folder.

                If m_iPrevStep <= m_iVisibleStep Then
                    Dim oReturnValue As BookInfo = RetrieveBookInfo(sBookKey, m_htBookItemTypes)
                    oSelectLinkDocs.InitializeControl(Server, User, sBookKey, oReturnValue.ItemType)
                    oSelectLinkDocs.IsHierarchicalBook = False
                    oSelectLinkDocs.MaxOneSelection = True
                    oSelectLinkDocs.UseStrictFilterCondition = IIf(m_htUseStrictFilterCondition(DocumentBookKey) = "1", True, False)

                    ' When the folder has linked documents and a single item is being saved, the
                    ' user picks one of them. When there are none, or several new items are being
                    ' saved, control goes to the Else branch.
                    If oSelectLinkDocs.LoadLinkedDocuments(sItemKey) AndAlso Not rdbNewItems.Checked Then
                        If User.MayCheckInOut AndAlso Not ActiveInShellIntegration AndAlso Not ActiveInOutlook AndAlso Not ActiveInGroupwise Then
                            oSelectLinkDocs.chkCheckOut.Visible = True
                            oSelectLinkDocs.chkCheckOut.Checked = User.CheckOutByDefault
                        Else
                            oSelectLinkDocs.chkCheckOut.Visible = False
                            oSelectLinkDocs.chkCheckOut.Checked = False
                        End If
                        oSelectLinkDocs.ShowFileDescription = True
                        oSelectLinkDocs.FileDescription.Mandatory = FileDescMandatory
                        btnNext.Enabled = oSelectLinkDocs.Selection.Count > 0

                    Else
                        Dim bJoin As Boolean = rdbNewItems.Checked
                        If Not bJoin Then
                            ' Asks whether to create a new document instead. In several-new-items
                            ' mode the answer is taken as yes without asking.
                            bJoin = MsgBox(LoadString("NOLINKEDDOCUMENT"), MsgBoxStyle.Question + MsgBoxStyle.YesNo, "JOIN Now") = MsgBoxResult.Yes
                        End If

                        If bJoin Then
                            If Not rdbNewItems.Checked Then rdbNewItem.Checked = True

                            ' With an exclusive document book, the folder context and the book
                            ' come from the book info, so the book step is skipped and the wizard
                            ' goes straight to item data. Without one, the user picks a book
                            ' first.
                            If oReturnValue.HasExclusiveDocumentBook Then
                                'When we want to create new item and exclusive book setting enabled we go to the saveitem step. 
                                'If no link documents need to be selected. (Is same as creating an attachment scenario.)
                                Form.FolderItemKey = sItemKey
                                Form.FolderBooKKey = SelectedFolderBookKey
                                Form.ExclusiveDocumentBook = True
                                SelectedDocumentBookKey = oReturnValue.ExclusiveDocumentBookKey

                                m_iVisibleStep = STEP_ITEMDATA
                            Else
                                m_iVisibleStep = STEP_BOOK
                            End If

                            ' This inner call redraws the wizard for the step chosen above. It
                            ' runs while m_iPrevStep still holds the step before this one, and
                            ' after it returns, the button and m_iPrevStep lines below run again
                            ' with the same step.
                            UpdateWindow()
                        Else
                            ' Declining leaves this step by popping the history, exactly as the
                            ' Previous button does.
                            btnPrev_Click(Nothing, Nothing)
                        End If
                    End If
                End If

        End Select

        ' On the item data step no default or cancel button is set, so Enter and Esc pressed in
        ' the item's fields are not taken as Next or Cancel.
        AcceptButton = IIf(m_iVisibleStep = STEP_ITEMDATA, Nothing, btnNext)
        CancelButton = IIf(m_iVisibleStep = STEP_ITEMDATA, Nothing, btnCancel)

        ' Remembered so that the next call can tell moving forward from moving back and can tidy
        ' up the page being left.
        m_iPrevStep = m_iVisibleStep

    End Sub

    Private Sub btnPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrev.Click
        ' bClearBooks is set only when the user leaves the filter step in select-item mode.
        Dim bClearBooks As Boolean

        Select Case m_iVisibleStep
            Case STEP_ITEMDATA
                ' Leaving item data drops the chosen document book and folder context. The forward
                ' path sets them again when the steps are repeated.
                SelectedDocumentBookKey = String.Empty
                Form.FolderItemKey = String.Empty
                Form.FolderBooKKey = String.Empty
            Case STEP_FILTER 'Filter Step
                bClearBooks = rdbSelectItem.Checked
        End Select

        If bClearBooks Then
            ' Only one book choice is undone per step back. The folder book goes first when folder
            ' books are shown, otherwise the document book. The remembered book path is cleared
            ' only once no folder book is left.
            If m_bShowFolderBooks And SelectedFolderBookKey.Length > 0 Then
                SelectedFolderBookKey = String.Empty
                m_sSelectedBookPathToRemember = String.Empty
            ElseIf SelectedDocumentBookKey.Length > 0 Then
                SelectedDocumentBookKey = String.Empty
                If SelectedFolderBookKey.Length = 0 Then
                    m_sSelectedBookPathToRemember = String.Empty
                End If
            End If
        End If

        ' With an empty history the wizard returns to step 0, the opening panel.
        If StepHistory.Count > 0 Then
            m_iVisibleStep = StepHistory.Pop()
        Else
            m_iVisibleStep = 0
        End If

        UpdateWindow(True)
    End Sub

    Private Function InsertItem() As String

        Dim sDocumentItemKey As String = String.Empty
        Dim sbXml As StringBuilder
        Dim n As Integer
        Dim ftp As clsFileTransferProgress = Nothing
        Dim iProgress As Integer = 0
        Dim iPrevProgress As Integer = 0

        Cursor = Cursors.WaitCursor
        sbXml = New StringBuilder("")
        ' The attached-files table is started fresh on each call.
        m_htAttachedFiles = New Hashtable()
        ' Several-new-items mode creates a separate document for each row whose column 3 flag is
        ' true, passing column 1 to GenerateDocumentXml. It then attaches that row's further files
        ' under the new document. Any error hides the progress window, restores the cursor and is
        ' re-thrown.
        If rdbNewItems.Checked Then
            ftp = New clsFileTransferProgress()
            ftp.FadeIn()
            Try
            ' The row count is taken as Length / 4, so m_FilesAndMetaData is read as having four
            ' columns per row.
            For n = 0 To m_FilesAndMetaData.Length / 4 - 1
                If ConvertNullToBool(m_FilesAndMetaData(n, 3)) Then
                    ' first item to store other documents as attachment
                    GenerateDocumentXml(sDocumentItemKey, sbXml, m_FilesAndMetaData(n, 1))
                    InsertAndResetXmlItem(sbXml)
                    Application.DoEvents()
                    InsertAdditionalFiles(n, sDocumentItemKey, sbXml)
                    InsertAndResetXmlItem(sbXml)
                End If
                ' For example, with 10 rows and n = 2: 95 * 2 / 10 = 19, then 19 - 1 + 5 = 23. For
                ' n = 0 the result is 4. The window is updated only when the whole-number value
                ' changes.
                iProgress = 95 * n / (m_FilesAndMetaData.Length / 4) - 1 + 5
                If iProgress <> iPrevProgress Then
                    ftp.SetProgress(iProgress, "registering")
                    iPrevProgress = iProgress
                End If
                Application.DoEvents()
            Next
            Catch
                ftp.FadeOut()
                Cursor = Cursors.Default
                Throw
            End Try
        Else
            ' Single new-item mode creates one document first. Select-item mode reuses the key of
            ' the existing document. The files below are then stored under that key.
            If rdbNewItem.Checked Then
                GenerateDocumentXml(sDocumentItemKey, sbXml, "")
                InsertAndResetXmlItem(sbXml)
            ElseIf rdbSelectItem.Checked Then
                sDocumentItemKey = SelectedDocumentItemKey
            End If

            'Enable storing email or attachment a stand alone document
            If m_FilesAndMetaData Is Nothing Then
                ' With no file table, the document itself is stored as one BLOB child of the
                ' document key.
                GenerateSingleBlobXml(sDocumentItemKey, sbXml)
                InsertAndResetXmlItem(sbXml)

            Else

                ftp = New clsFileTransferProgress()
                ftp.FadeIn()
                For n = 0 To m_FilesAndMetaData.Length / 4 - 1
                    Try
                        ' If StoreCompleteEmail is off, only the rows flagged in column 3 are
                        ' inserted. If it is on, every row is inserted. A row that fails is traced
                        ' and skipped, and the loop goes on with the next row.
                        If Not StoreCompleteEmail Then
                            If ConvertNullToBool(m_FilesAndMetaData(n, 3)) Then
                                ' om nu email alvast op te nemen als BLOB, de overige als attachments toevoegen
                                InsertAdditionalFiles(n, sDocumentItemKey, sbXml)
                                InsertAndResetXmlItem(sbXml)
                            End If
                        Else
                            InsertAdditionalFiles(n, sDocumentItemKey, sbXml)
                            InsertAndResetXmlItem(sbXml)
                        End If
                        iProgress = 95 * n / (m_FilesAndMetaData.Length / 4) - 1 + 5
                        If iProgress <> iPrevProgress Then
                            ftp.SetProgress(iProgress, "registering")
                            iPrevProgress = iProgress
                        End If
                        Application.DoEvents()
                    Catch ex As Exception
                        Trace.WriteLine(ex)
                        ' What a failed row left in the buffer is not sent with the next row.
                        sbXml.Remove(0, sbXml.Length)
                    End Try
                Next
            End If
        End If

        ' ftp exists only when a file loop ran, so this final 100 % update runs only in those
        ' cases.
        If Not ftp Is Nothing Then
            ftp.SetProgress(100, "save")
            ftp.FadeOut()
            Application.DoEvents()
        End If

        Cursor = Cursors.Default

        ' In several-new-items mode this is whatever sDocumentItemKey holds after the last flagged
        ' row.
        Return sDocumentItemKey

    End Function

    ''' <summary>
    ''' Returns True at once in select-item mode. Otherwise the server validates the new document's
    ''' XML inside an ITEMS wrapper. Any warning or error text shown to the user returns False and
    ''' keeps the wizard open. With no such text, MayExit decides.
    ''' </summary>
    Private Function ValidateItem() As Boolean

        Dim sbXml As New StringBuilder("<ITEMS>" & vbCrLf)
        Dim sWarningMessage As String
        Dim sItemKey As String
        Dim res As Boolean

        Try
            'Assume succes. Default
            res = True

            'If sending to someone is the goal then validation is not nesessary
            If rdbSelectItem.Checked Then
                Return True
            End If

            Cursor = Cursors.WaitCursor

            GenerateDocumentXml(sItemKey, sbXml, "")
            sbXml.Append("</ITEMS>")

            If Server.ValidateItem(sbXml.ToString(), sWarningMessage) Then
                If sWarningMessage.Length > 0 Then
                    ' The server message is split at the first "||": warnings come before it and
                    ' errors after. With no "||", IndexOf gives -1 and Substring throws. The Catch
                    ' below then logs the error and returns False.
                    Dim sWarnings As String = sWarningMessage.Substring(0, sWarningMessage.IndexOf("||"))
                    Dim sErrors As String = sWarningMessage.Substring(sWarningMessage.IndexOf("||") + 2)
                    sWarningMessage = ""

                    If sWarnings <> "" Then
                        sWarnings = ProcessValidateItemMessage(sWarnings)
                    End If

                    sWarningMessage = sWarnings

                    ' Error lines are split on line feeds. The text after "|" in the first line
                    ' becomes the heading, then the text before "|" in each line except the last
                    ' element is listed. Example: "K1|Bad\nK2|Bad\n" gives the heading "Bad",
                    ' followed by K1 and K2.
                    Dim IllegalKeywordsArray() As String = sErrors.Split(ControlChars.Lf)
                    If sErrors <> "" Then
                        sWarningMessage &= IllegalKeywordsArray(0).Substring(IllegalKeywordsArray(0).IndexOf("|") + 1) & vbCrLf
                        Dim sValueString As String = ""
                        Dim x As Integer

                        For x = 0 To UBound(IllegalKeywordsArray) - 1
                            sValueString &= IllegalKeywordsArray(x).Substring(0, IllegalKeywordsArray(x).IndexOf("|")) & vbCrLf
                        Next

                        sWarningMessage &= sValueString
                    End If
                End If

                ' Any text left over blocks the save, even text that came only from warnings.
                If ConvertNull(sWarningMessage).Trim <> "" Then
                    MsgBox(sWarningMessage, MsgBoxStyle.Information, "JOIN Now")
                    res = False

                Else
                    res = MayExit()
                End If
            Else
                res = MayExit()
            End If

        Catch ex As Exception
            LogError(ex, "SaveFile.ValidateItem")
            res = False
        End Try

        Cursor = Cursors.Default

        Return res
    End Function

    ''' <summary>
    ''' Groups "key|message" lines by message text. Example: "A|Too long\nB|Too long\nC|Empty\n"
    ''' gives "Too long", A, B, a blank line, then "Empty", C, a blank line. Group order follows
    ''' Hashtable enumeration, not input order.
    ''' </summary>
    Private Function ProcessValidateItemMessage(ByVal sMessage As String) As String
        Dim sReturn As String = String.Empty
        Dim messageArray() As String
        Dim iPipePos As Integer
        Dim idx As Integer
        Dim sKey As String
        Dim htDuplicates As Hashtable = Nothing

        Try
            If sMessage.Length > 0 Then
                messageArray = sMessage.Split(ControlChars.Lf)
                If messageArray.Length > 0 Then
                    htDuplicates = New Hashtable

                    ' The last element after the final line feed is not read. Lines with no "|",
                    ' or with "|" as the first character, are skipped.
                    For idx = 0 To UBound(messageArray) - 1
                        If messageArray(idx).Length > 0 Then
                            iPipePos = messageArray(idx).IndexOf("|")
                            If iPipePos > 0 Then
                                sKey = messageArray(idx).Substring(0, iPipePos)
                                sMessage = messageArray(idx).Substring(iPipePos + 1)
                                If htDuplicates.ContainsKey(sMessage) Then
                                    htDuplicates(sMessage) &= sKey & vbCrLf
                                Else
                                    htDuplicates.Add(sMessage, sKey & vbCrLf)
                                End If
                            End If
                        End If
                    Next idx

                    For Each sMessageKey As String In htDuplicates.Keys
                        sReturn &= sMessageKey & vbCrLf & htDuplicates(sMessageKey) & vbCrLf
                    Next
                End If
            End If
        Catch ex As Exception
            ' On an exception the text built so far is returned, which may be empty.
            LogError(ex, "SaveFile.ProcessValidateItemMessage")
        End Try

        Return sReturn
    End Function

    ''' <summary>
    ''' Adds one BLOB ITEM element to sbXml under the parent sDocumentItemKey, with its key taken
    ''' from DocumentId. sDocumentItemKey is not changed here.
    ''' </summary>
    Private Sub GenerateSingleBlobXml(ByRef sDocumentItemKey As String, ByRef sbXml As StringBuilder)

        sbXml.Append("<ITEM>" & vbCrLf)
        sbXml.Append("  <ITEM_KEY>" & Odma2Dorneno(DocumentId, Environment) & "</ITEM_KEY>")
        sbXml.Append("  <IT_PARENT_KEY>" & sDocumentItemKey & "</IT_PARENT_KEY>" & vbCrLf)
        sbXml.Append("  <ITEMTYPE_KEY>BLOB</ITEMTYPE_KEY>" & vbCrLf)
        ' The chosen merge template is stored in TEXT7, and Extension is changed to the document
        ' type the template produces. Example: "letter.dotm" gives ".DOTM", so Extension becomes
        ' ".DOCX". An .OTT template changes it only when ActiveInOpenOffice is set.
        If m_bMustMerge AndAlso rdbMerge.Checked Then
            Dim sTemplate As String = ConvertNull(cmbTemplates.SelectedValue)

            If Not sTemplate Is Nothing AndAlso sTemplate.Length > 0 Then
                sbXml.Append("  <TEXT7>" & XMLEncode(sTemplate) & "</TEXT7>")
                Select Case Path.GetExtension(sTemplate).ToUpper
                    Case ".OTT"
                        If DornenoOdmaClass.ActiveInOpenOffice Then
                            Extension = ".ODT"
                        End If
                    Case ".DOTX", ".DOTM"
                        Extension = ".DOCX"
                    Case ".DOT", ".RTF", ".WVD"
                        Extension = ".DOC"
                End Select
            End If
        End If
        If ActiveInGroupwise Then
            sbXml.Append(DocumentMemoFromAutoGeneratedMetaData() & System.Environment.NewLine)
        End If

        If ActiveInShellIntegration And (SingleFileName.Length > 0) Then
            sbXml.Append("  <SUBJECT2>" & XMLEncode(SQLEncode(SingleFileName, Server.DatabaseType)) & "</SUBJECT2>" & vbCrLf)
        End If

        ' A description is written only when exactly one file is stored. For a new item it comes
        ' from the item form when that form shows one. For an existing item it comes from the
        ' linked-document selector when a folder book was used, otherwise from the related-item
        ' selector.
        If NumFilesToStore = 1 Then
            ' Subject of single file is in TEXT 1 or document name if attached file is used
            Dim sFileDescription As String = String.Empty
            If rdbNewItem.Checked Then
                If Form.ShowFileDescription Then
                    If Not Form.FileDescriptionControl Is Nothing Then
                        sFileDescription = Form.FileDescriptionControl.GetFileDescription()
                    End If
                End If
            ElseIf rdbSelectItem.Checked Then
                If SelectedFolderBookKey.Length > 0 Then
                    sFileDescription = oSelectLinkDocs.FileDescription.GetFileDescription()
                Else
                    sFileDescription = oSelectRelItem.FileDescription.GetFileDescription()
                End If
            End If

            If sFileDescription.Length > 0 Then
                ' SQLEncode is applied for the server's database type, then XMLEncode, so the
                ' value is safe both in the XML and in the later SQL.
                sbXml.Append("  <TEXT1>" & XMLEncode(SQLEncode(sFileDescription, Server.DatabaseType)) & "</TEXT1>" & vbCrLf)
            End If
        End If

        ' %NEWSEQUENCE% and %NOW% are written as literal placeholder text. No sequence number or
        ' time is computed here.
        sbXml.Append("  <IT_SEQUENCE>%NEWSEQUENCE%</IT_SEQUENCE>" & vbCrLf)
        sbXml.Append("  <ITEM_CREATED>%NOW%</ITEM_CREATED>" & vbCrLf)
        ' The creator is the user name in upper case with trailing spaces removed.
        sbXml.Append("  <ITEM_CREATED_BY>" & User.UserName.ToUpper.TrimEnd & "</ITEM_CREATED_BY>" & vbCrLf)
        sbXml.Append("</ITEM>" & vbCrLf)


    End Sub

End Class
