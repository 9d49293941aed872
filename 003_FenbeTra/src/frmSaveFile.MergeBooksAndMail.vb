#Region "Imports"
Imports System.Text
Imports System.Math
Imports System.Xml
#End Region

Partial Public Class frmSaveFile
    Inherits System.Windows.Forms.Form

#Region "Declarations"
#Region "Documents"

    ''' <summary>
    ''' Needs tvBooks.SelectedNode to be set, because the template is stored under that node's key;
    ''' without a selection the exception is only logged and no merge runs. Uppercasing is required
    ''' because the EndsWith checks below are case-sensitive, so " c:\t\letter.dot " becomes
    ''' "C:\T\LETTER.DOT" and takes the DOT path.
    ''' </summary>
    Private Sub MergeItemWithFile(ByVal sItemKey As String, ByVal sTemplatePath As String)
        Try
            ' Uppercase, so Dorneno will recognise it later
            sTemplatePath = sTemplatePath.TrimEnd.ToUpper
            ' Store template
            User.UserSetting(Convert.ToString(tvBooks.SelectedNode.Tag).TrimEnd & ".MergeWithTemplate") = sTemplatePath

            ' Any extension other than .DOT or .WVD, for example .RTF or .DOCX, falls through to
            ' the RTF merge.
            If sTemplatePath.EndsWith(".DOT") Or sTemplatePath.EndsWith(".WVD") Then
                MergeItemWithDOT(sItemKey, sTemplatePath)
            Else
                MergeItemWithRTF(sItemKey, sTemplatePath)
            End If
        Catch ex As Exception
            ' Failures are only logged, so the caller cannot tell whether a merge happened.
            LogError(ex, "MergeItemWithFile")
        End Try
    End Sub
    ''' <summary>
    ''' merges the currently opened file with the selected template
    ''' * the resulting (merged) file is uploaded to Dorneno
    ''' </summary>
    Private Sub MergeItemWithDOT(ByVal sItemKey As String, ByVal sTemplate As String)
        ' WvdDoc is reset to "0" before anything else so that a "1" from an earlier WVD merge does
        ' not remain; only the WVD branch below sets it back to "1".
        Try
            ' Save to registry
            SaveSetting("DornenoDirect", "Config", "WvdDoc", "0")
            Dim sTemplateFile, sDocumentFile As String
            Dim sEncyFile, sDornenoFile As String
            ' First transfer downloads the merge data for the current document. Template must be
            ' assigned before DownloadFile, and Path is read before TearDown.
            Dim fttrans As New clsFileTransfer("MERGEFILE_" & Odma2Dorneno(DocumentId, Environment), True, User.UserName, User.GetLanguageAsString, Environment)

            fttrans.Template = sTemplate
            fttrans.DownloadFile()
            sEncyFile = fttrans.Path
            fttrans.TearDown()

            ' Second transfer downloads the template itself, keyed by the template path and
            ' requested with an empty language.
            fttrans = New clsFileTransfer("TEMPLATE_" & sTemplate, True, User.UserName, "", Environment)
            fttrans.DownloadFile()
            sTemplateFile = fttrans.Path
            fttrans.TearDown()

            ' Third transfer is never downloaded; only its Path is used, as the destination of the
            ' merged file. It is not torn down because the upload thread at the end still uses it.
            fttrans = New clsFileTransfer(DocumentId, True, User.UserName, "", Environment)
            sDornenoFile = fttrans.Path
            ' When either download is missing, no file is moved, but control still reaches the
            ' upload below.
            If System.IO.File.Exists(sEncyFile) And IO.File.Exists(sTemplateFile) Then
                If sTemplate.ToUpper.EndsWith(".WVD") Then
                    SaveSetting("DornenoDirect", "Config", "WvdDoc", "1")
                    ' For WVD, the downloaded template becomes the document file unchanged, and
                    ' the merge data is parked as LASTMRG.DOC under temp\~DDC\<user>. File.Move
                    ' throws if the destination exists, which ends in the outer Catch before the
                    ' upload starts.
                    System.IO.File.Move(sTemplateFile, sDornenoFile)
                    ' Move dorneno attachment to merge folder
                    Dim sCurFolder As String
                    sCurFolder = System.IO.Path.GetTempPath
                    sCurFolder = IO.Path.Combine(sCurFolder, "~DDC")
                    sCurFolder = IO.Path.Combine(sCurFolder, User.UserName)
                    ' A failed CreateDirectory is only logged; the Exists check that follows then
                    ' skips parking the merge data.
                    If Not IO.Directory.Exists(sCurFolder) Then
                        Try
                            IO.Directory.CreateDirectory(sCurFolder)
                        Catch ex As Exception
                            LogError(ex, "MergeItemWithDot")
                        End Try
                    End If
                    If IO.Directory.Exists(sCurFolder) Then
                        sCurFolder = IO.Path.Combine(sCurFolder, "LASTMRG.DOC")
                        Try
                            ' The old LASTMRG.DOC is deleted first because File.Move does not
                            ' overwrite an existing file.
                            If IO.File.Exists(sCurFolder) Then
                                IO.File.Delete(sCurFolder)
                            End If
                            System.IO.File.Move(sEncyFile, sCurFolder)
                        Catch ex As Exception
                            LogError(ex, "MergeItemWithDot")
                        End Try
                    End If
                Else 'Old file format
                    Dim sDdmerge As String
                    Dim sMergeTemplateFile As String

                    ' The merge tool is expected directly in the folder named by the windir
                    ' environment variable.
                    sDdmerge = IO.Path.Combine(System.Environment.GetEnvironmentVariable("windir"), "ddmerge.exe")
                    sDocumentFile = sEncyFile
                    ' Removes ".dorneno" wherever it occurs in the path, not only at the end.
                    sMergeTemplateFile = sTemplateFile.Replace(".dorneno", "")
                    ' Same delete-before-move rule as above. For example, C:\Temp\TPL.DOT.dorneno
                    ' is moved to C:\Temp\TPL.DOT, replacing any file already there.
                    If IO.File.Exists(sMergeTemplateFile) Then
                        IO.File.Delete(sMergeTemplateFile)
                    End If
                    System.IO.File.Move(sTemplateFile, sMergeTemplateFile)

                    Dim iArg As Integer
                    Dim sbArguments As New StringBuilder

                    ' Builds seven quoted arguments by position; slots 4 and 5 stay as empty
                    ' quotes. The result looks like "tpl" "data" "lang" "" "" "1" "1".
                    For iArg = 1 To 7
                        ' The space goes only between arguments, never before the first one.
                        If sbArguments.Length > 0 Then sbArguments.Append(" ")
                        sbArguments.Append("""")

                        Select Case iArg
                            Case 1
                                sbArguments.Append(sMergeTemplateFile)
                            Case 2
                                sbArguments.Append(sDocumentFile)
                            Case 3
                                sbArguments.Append(User.GetLanguageAsString)
                            Case 6
                                sbArguments.Append("1")
                            Case 7
                                sbArguments.Append("1")
                        End Select

                        sbArguments.Append("""")
                    Next

                    ' Merge DOT file with ENCY file
                    ' Blocks until ddmerge exits, because the merged template file is moved right
                    ' after and must be complete.
                    Diagnostics.Process.Start(sDdmerge, sbArguments.ToString).WaitForExit()
                    ' Move merged file with WVD
                    System.IO.File.Move(sMergeTemplateFile, sDornenoFile)
                End If
            End If
            ' CreateVersion is set before the thread starts so that the upload creates a new
            ' version. The method returns without waiting, and the new thread is a foreground
            ' thread by default, so the process keeps running until the upload ends.
            fttrans.CreateVersion = True
            Dim oUploadThread As New System.Threading.Thread(AddressOf fttrans.UploadFile)
            oUploadThread.Start()
        Catch ex As Exception
            LogError(ex, "frmSaveFile.MergeItemWithDot")
        End Try
    End Sub

    ''' <summary>
    ''' Has no Try of its own; exceptions from the transfer object reach the Catch in
    ''' MergeItemWithFile. GetRTFMergeFile does the whole merge using the item key and the template
    ''' path.
    ''' </summary>
    Private Sub MergeItemWithRTF(ByVal sItemKey As String, ByVal sTemplatePath As String)
        Dim ft_trans As New clsFileTransfer(DocumentId, True, User.UserName, User.GetLanguageAsString, Environment)

        ft_trans.GetRTFMergeFile(sItemKey, sTemplatePath)
        ft_trans.TearDown()
    End Sub

#End Region
#Region "Related Item"

    ''' <summary>
    ''' Next is usable only while at least one related-item row is selected.
    ''' </summary>
    Public Sub oSelectRelItem_GridRowSelected(ByVal sender As Object, ByVal e As GridRowSelectionEventArgs) Handles oSelectRelItem.OnGridRowSelected
        btnNext.Enabled = (e.SelectedKeys.Count > 0)
    End Sub

    ''' <summary>
    ''' Same rule for the linked-documents grid.
    ''' </summary>
    Public Sub oSelectLinkDocs_GridRowSelected(ByVal sender As Object, ByVal e As GridRowSelectionEventArgs) Handles oSelectLinkDocs.OnGridRowSelected
        btnNext.Enabled = (e.SelectedKeys.Count > 0)
    End Sub

#End Region
#End Region
#Region "Procedures"

    ''' <summary>
    ''' A User object is created only when none exists, so an existing User is kept even if
    ''' sUserName differs; the server, however, always receives sUserName.
    ''' </summary>
    Public Sub LoginDone(ByVal sUserName As String)
        If User Is Nothing Then User = New clsUser(sUserName, Environment)
        lblUser.Text = User.LoginName
        If Not Server Is Nothing Then Server.SetUser(sUserName)
    End Sub

    Private Sub frmSaveFile_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' In VB a Static local lives as long as the form instance, so the body below runs only on
        ' the first activation of this form.
        Static bActivated As Boolean

        If bActivated Then Exit Sub

        ' Only checked while the first step is shown, and only once because of the flag above.
        If m_iVisibleStep = 0 Then
            ' The "computer" option is hidden when a merge is required, in Word with Dorneno
            ' buttons, or in GroupWise.
            If m_bMustMerge OrElse ((HasDornenoButtons()) AndAlso (IsWordHwnd(m_iClientHwnd))) OrElse ActiveInGroupwise Then
                btnComputer.Visible = False
                lblStep11.Visible = False
            End If
        End If

        bActivated = True
        ' A blank user label means LoginDone has not run yet. DoEvents lets pending window
        ' messages be processed before the background login is requested.
        If m_iVisibleStep = 0 And lblUser.Text = "" Then
            Application.DoEvents()
            RaiseEvent StartLoginInBackGround()
        End If
    End Sub

    ''' <summary>
    ''' Holds the client window handle that frmSaveFile_Activated passes to IsWordHwnd.
    ''' </summary>
    Public Property ClientHwnd() As Integer
        Get
            Return m_iClientHwnd
        End Get
        Set(ByVal Value As Integer)
            m_iClientHwnd = Value
        End Set
    End Property

    ''' <summary>
    ''' Loads children only on first expansion; HasDummyNode tells an unloaded node from a loaded
    ''' one.
    ''' </summary>
    Private Sub tvBooks_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvBooks.BeforeExpand
        Dim NNode As TreeNode = e.Node

        If HasDummyNode(NNode) Then
            ' Clearing removes the empty placeholder before the real children are added.
            ' BeginUpdate and EndUpdate suppress redraws while they are added.
            e.Node.Nodes.Clear()
            tvBooks.BeginUpdate()
            AddNodes(e.Node.Tag, e.Node.Nodes)
            tvBooks.EndUpdate()
        End If
    End Sub

    ''' <summary>
    ''' Loads the child books of sParentKey into Nodes. sAutoExpandKeys is a pipe-separated key
    ''' path. With "A|B|C", nodes A and B are loaded at once by recursion, and the node keyed C
    ''' becomes m_nSelectedNode. Errors are logged and leave the nodes added so far in place.
    ''' </summary>
    Private Sub AddNodes(ByVal sParentKey As String, ByRef Nodes As TreeNodeCollection, Optional ByVal sAutoExpandKeys As String = "")
        Try
            Dim DSBooks As DataSet
            Dim DRBook As DataRow
            Dim NTVNode As TreeNode
            ' DOCUMENT is used when the parent has no stored book info. The server filter is "A"
            ' only for a new item where neither the parent's type nor its key is FOLDER; otherwise
            ' "C" is used.
            Dim sItemType As String = "DOCUMENT"
            Dim oBookInfo As BookInfo
            Dim bHasStrictFilterColumn As Boolean

            ' Retrieve Book Itemtype
            If Not m_htBookItemTypes(sParentKey) Is Nothing Then sItemType = RetrieveBookInfo(sParentKey, m_htBookItemTypes).ItemType
            ' When creating a new caseitem
            If (rdbNewItem.Checked Or rdbNewItems.Checked) _
           And String.Compare(sItemType, "FOLDER", True) <> 0 _
           And String.Compare(sParentKey, "FOLDER", True) <> 0 Then
                ' use filter, so correct folder is shown
                DSBooks = Server.GetBooks(sParentKey, "CONTAINER", "A")
            Else
                ' Else do not apply filter (show all books)
                DSBooks = Server.GetBooks(sParentKey, "CONTAINER", "C")
            End If
            ' The BOL4 column is optional in the server result, so its presence is checked once
            ' before the loop.
            bHasStrictFilterColumn = DSBooks.Tables(0).Columns.Contains("BOL4")

            ' Select() with no criteria returns every row in table order.
            For Each DRBook In DSBooks.Tables(0).Select()
                NTVNode = New TreeNode
                NTVNode.Text = ConvertNull(DRBook("TEXT1")).TrimEnd
                NTVNode.Tag = ConvertNull(DRBook("ITEM_KEY")).TrimEnd
                sItemType = ConvertNull(DRBook("ITEMTYPE_KEY2")).TrimEnd
                ' Book info is stored per key in m_htBookItemTypes. RetrieveBookInfo reads it back
                ' when this node is expanded or selected.
                oBookInfo = StoreBookInfo(NTVNode.Tag, DRBook, m_htBookItemTypes)

                Nodes.Add(NTVNode)
                ' After Nodes.Add, Parent is Nothing only when Nodes is the tree's top-level
                ' collection. Top-level DOCUMENT books get images 0 and 1, all other types 3 and
                ' 4, and deeper nodes copy their parent's images.
                If NTVNode.Parent Is Nothing Then ' First Level Node: Set ImageIndex
                    NTVNode.ImageIndex = IIf(String.Compare(sItemType, "DOCUMENT", True) = 0, 0, 3)
                    NTVNode.SelectedImageIndex = IIf(String.Compare(sItemType, "DOCUMENT", True) = 0, 1, 4)
                Else ' Lower Level Nodes: use Parents Image (Doc/Box)
                    NTVNode.ImageIndex = NTVNode.Parent.ImageIndex
                    NTVNode.SelectedImageIndex = NTVNode.Parent.SelectedImageIndex
                End If
                If bHasStrictFilterColumn Then
                    ' Stores the trimmed BOL4 text per key, or False when the column is absent.
                    m_htUseStrictFilterCondition(NTVNode.Tag) = ConvertNull(DRBook("BOL4")).TrimEnd
                Else
                    m_htUseStrictFilterCondition(NTVNode.Tag) = False
                End If
                ' Hierarchical books get neither auto-expansion nor a placeholder here.
                If Not oBookInfo.HierachicalBook Then
                    ' The key is matched as a whole key of sAutoExpandKeys; matching nodes are
                    ' loaded at once with the same key list.
                    If sAutoExpandKeys.Length > 0 AndAlso InStr("|" & sAutoExpandKeys & "|", "|" & Convert.ToString(NTVNode.Tag) & "|") > 0 Then
                        AddNodes(NTVNode.Tag, NTVNode.Nodes, sAutoExpandKeys)
                    ElseIf (DRBook("BOOKPROPERTY") Mod 2) = 1 Then ' Viewable Node
                        NTVNode.Nodes.Add("")
                    End If
                End If
                ' Values 0 and 1 mark the book read-only; CheckBookRights rejects any key in this
                ' list.
                If DRBook("BOOKPROPERTY") < 2 Then ' BookProperty 0 or 1: ReadOnly
                    aReadOnlyContainers.Add(NTVNode.Tag)
                End If
                ' Matches only the last key of the path: with "A|B", the test
                ' "|A|B".EndsWith("|B") selects B but not A.
                If ("|" & sAutoExpandKeys).EndsWith("|" & NTVNode.Tag) Then
                    m_nSelectedNode = NTVNode
                End If
            Next
        Catch ex As Exception
            LogError(ex, "SaveFile.AddNodes")
        End Try
    End Sub

    ''' <summary>
    ''' True only when the first child has empty text, which is the placeholder added by AddNodes. A
    ''' node without children makes Item(0) throw, and the Catch returns False.
    ''' </summary>
    Private Function HasDummyNode(ByRef nNode As TreeNode) As Boolean
        Try
            If nNode.Nodes.Item(0).Text = "" Then
                Return True
            End If
            Return False
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' WordListKey is refreshed for every selection. m_bSkipMerge is only updated when the book
    ''' accepts saves, so selecting a read-only book keeps the previous value.
    ''' </summary>
    Private Sub tvBooks_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvBooks.AfterSelect
        Dim sBookKey As String

        If Not tvBooks.SelectedNode Is Nothing Then
            WordListKey = Server.GetWordListKeyFromBookKey(tvBooks.SelectedNode.Tag)

            sBookKey = Convert.ToString(tvBooks.SelectedNode.Tag).TrimEnd
            btnNext.Enabled = CheckBookRights(sBookKey)
            If btnNext.Enabled Then
                ' If selected book itemtype is LBCATALOG then skip mergewithtemplate functions
                m_bSkipMerge = (String.Compare(RetrieveBookInfo(sBookKey, m_htBookItemTypes).ItemType, "LBCATALOG", True) = 0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rejects root item types when custom item types are allowed, then any key collected as
    ''' read-only; everything else is accepted. The key is wrapped in pipes so that "AB" does not
    ''' match inside "|ABC|".
    ''' </summary>
    Private Function CheckBookRights(ByVal sBookKey As String) As Boolean
        Dim i As Integer

        If Server.CustomItemTypeAllowed AndAlso Server.RootItemTypes.IndexOf("|" & sBookKey & "|") >= 0 Then Return False

        For i = 0 To aReadOnlyContainers.Count - 1
            If sBookKey = Convert.ToString(aReadOnlyContainers(i)) Then
                Return False
            End If
        Next i
        Return True
    End Function

#Region "Form Related"

    ''' <summary>
    ''' Re-entrancy guard: setting lstFormCombo.Height raises SizeChanged, which calls the
    ''' LocationChanged handler again.
    ''' </summary>
    Private m_bListBoxResizing As Boolean

    Private Sub lstFormCombo_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstFormCombo.SizeChanged
        lstFormCombo_LocationChanged(sender, e)
    End Sub

    Private Sub lstFormCombo_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstFormCombo.LocationChanged
        Dim MaxHeight As Integer
        Dim ItemCount As Integer

        Try
            If Not m_bListBoxResizing Then
                ' The list never needs more than 8 rows.
                ItemCount = IIf(8 < lstFormCombo.Items.Count, 8, lstFormCombo.Items.Count)
                ' Counts the whole rows that fit between the list top and the client bottom,
                ' keeping a 4-pixel margin. With a client height of 400, Top 300 and ItemHeight
                ' 16, this gives Floor(96 / 16) = 6; with 10 items, ItemCount is 8, so Height
                ' becomes 6 * 16 + 4 = 100. The list is only shrunk, never enlarged.
                MaxHeight = Floor((Me.ClientSize.Height - lstFormCombo.Top - 4) / lstFormCombo.ItemHeight)
                If MaxHeight < ItemCount Then
                    m_bListBoxResizing = True
                    lstFormCombo.Height = MaxHeight * lstFormCombo.ItemHeight + 4
                    m_bListBoxResizing = False
                End If
            End If
        Catch ex As Exception
            LogError(ex, "frmSaveFile.lstFormCombo_LocationChanged")
            ' Clears the guard so that a failure inside the resize does not block every later
            ' resize.
            m_bListBoxResizing = False
        End Try
    End Sub

    ''' <summary>
    ''' The list's Tag holds the FormFieldControl that opened it. InsideListBoxClick is raised
    ''' around inserting the value and returning focus to that field.
    ''' </summary>
    Private Sub lstFormCombo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstFormCombo.Click
        Dim oFFC As FormFieldControl

        If Not (lstFormCombo.Tag Is Nothing) Then

            Try
                oFFC = lstFormCombo.Tag
                Form.InsideListBoxClick = True
                oFFC.InsertValue(lstFormCombo.SelectedIndex, True)
                oFFC.txtField.Select()
                Form.InsideListBoxClick = False
                lstFormCombo.Visible = False
            Catch ex As Exception
                LogError(ex, "frmSaveFile.lstFormCombo_Click()")
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Moving focus to a navigation button closes any open form drop-down.
    ''' </summary>
    Private Sub btnNext_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNext.GotFocus
        HideFormDropDown()
    End Sub

    Private Sub btnCancel_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.GotFocus
        HideFormDropDown()
    End Sub

    Private Sub btnPrev_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrev.GotFocus
        HideFormDropDown()
    End Sub

    ''' <summary>
    ''' Acts only on the item-data step with the list visible, and is skipped while the left mouse
    ''' button is down. The owning field's MyLeave is what closes the list.
    ''' </summary>
    Private Sub HideFormDropDown()
        If m_iVisibleStep = STEP_ITEMDATA Then 'Details
            If lstFormCombo.Visible Then
                If Not MouseButtons.Equals(MouseButtons.Left) Then
                    If Not (lstFormCombo.Tag Is Nothing) Then
                        DirectCast(lstFormCombo.Tag, FormFieldControl).MyLeave()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Size and position are stored only after component initialization, so changes made during
    ''' form setup are not saved.
    ''' </summary>
    Private Sub frmSaveFile_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        If m_bComponentsInitialized Then StoreWindowSize(Me)
    End Sub

    Private Sub frmSaveFile_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged
        If m_bComponentsInitialized Then StoreWindowSize(Me)
    End Sub

#End Region
#Region "Messages"

    ''' <summary>
    ''' Wired to two radio buttons, but it also counts rdbNewItems as a valid choice.
    ''' </summary>
    Private Sub CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rdbNewItem.CheckedChanged, rdbSelectItem.CheckedChanged
        btnNext.Enabled = (rdbNewItem.Checked Or rdbSelectItem.Checked Or rdbNewItems.Checked)
    End Sub

    Private Sub cmbTemplates_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTemplates.SelectedIndexChanged
        Try
            ' Next is allowed when no merge is wanted, or when merging with a non-empty template
            ' value. If the check itself fails, Next is enabled rather than left blocked.
            btnNext.Enabled = rdbNoMerge.Checked OrElse (rdbMerge.Checked AndAlso ConvertNull(cmbTemplates.SelectedValue).Length > 0)
        Catch ex As Exception
            LogError(ex, "cmbTemplates_SelectedIndexChanged")
            btnNext.Enabled = True
        End Try
    End Sub

#End Region
#Region "MailOut"

    ''' <summary>
    ''' Handles ADDRESS, CONTACT and FOLDER in that order. For each type, no server match does
    ''' nothing, one match is taken directly, and several open a selection dialog. The first chosen
    ''' key's field values go to the form, and all chosen keys go to every field control. Cancelling
    ''' a dialog ends the whole method, keeping the fields already filled by earlier passes.
    ''' </summary>
    Private Sub UpdateFieldsByEmail(ByVal sBookKey As String)
        Try
            Dim xmlDoc As XmlDocument
            Dim nlList As XmlNodeList
            Dim tRelDataFFC As FormFieldControl
            Dim sEmailAddress, sRelItemKey As String
            Dim sRelItemKeys As System.Collections.ArrayList
            Dim sRelItemKeysFilteredBySelectedAddress As ArrayList
            Dim alContactKeysOfSelectedAddress As ArrayList
            ' The order matters: the ADDRESS pass collects contact keys of the chosen address for
            ' the CONTACT pass. sLabels must stay index-aligned with these types.
            Dim sRelItemTypes() As String = "ADDRESS|CONTACT|FOLDER".Split("|")
            Dim sLabels() As String = "addresses|contacts|folders".Split("|")
            Dim sFieldItemType As String
            Dim sMailFolder As String
            Dim iPos As Short
            Dim bMultiCon As Boolean
            Dim sRelatedData As String
            Dim alSelectedRelItemKeys As ArrayList
            Dim iArrayLength As Short
            Dim bAddressSelected As Boolean

            sRelItemKeysFilteredBySelectedAddress = New ArrayList
            alContactKeysOfSelectedAddress = New ArrayList

            ' Retrieve folder of document
            nlList = AutoGeneratedMetaData.GetElementsByTagName("FOLDERNAME")
            ' sMailFolder stays Nothing when FOLDERNAME is absent; Nothing then compares unequal
            ' to SENTITEMS, so the sender branch runs.
            If nlList.Count > 0 Then sMailFolder = nlList.Item(0).InnerText

            ' Outside sent items, the sender address EMAIL1 is used. For sent items, the loop
            ' below tries EMAIL2 and then EMAIL3 until the server returns data.
            If String.Compare(sMailFolder, "SENTITEMS") <> 0 Then
                nlList = AutoGeneratedMetaData.GetElementsByTagName("EMAIL1")
                If nlList.Count > 0 Then sEmailAddress = nlList.Item(0).InnerText
                ' Get Related data from server
                sRelatedData = Server.GetEmailRelatedData(sEmailAddress)
            Else ' Document is located in Folder ITEMDONE, get recipient address
                iPos = 2
                ' VB string equality treats Nothing as "", so the loop is entered while
                ' sRelatedData is still unset.
                While sRelatedData = "" And iPos <= 3
                    nlList = AutoGeneratedMetaData.GetElementsByTagName("EMAIL" & iPos.ToString)
                    ' If an EMAIL tag is missing, sEmailAddress keeps its previous value and the
                    ' server is asked again with it.
                    If nlList.Count > 0 Then sEmailAddress = nlList.Item(0).InnerText
                    ' Get Related data from server
                    sRelatedData = Server.GetEmailRelatedData(sEmailAddress)
                    iPos += 1
                End While
                iPos = 0
            End If
            If sRelatedData IsNot Nothing AndAlso sRelatedData.Length > 0 Then
                ' Load related data in xml structure
                xmlDoc = New XmlDocument
                xmlDoc.LoadXml(sRelatedData)
                ' Check Multi Contact rights
                nlList = xmlDoc.GetElementsByTagName("MULTICON")
                ' Multi-contact mode is on only when the first attribute of the first MULTICON
                ' element is "1".
                If nlList.Count > 0 Then bMultiCon = IIf(nlList.Item(0).Attributes(0).Value.Trim = "1", True, False)
                ' Fill first Related Item type field with related data
                iArrayLength = sRelItemTypes.Length - 1
                For iPos = 0 To iArrayLength
                    ' The address filter is rebuilt for every item type.
                    sRelItemKeysFilteredBySelectedAddress.Clear()
                    sFieldItemType = sRelItemTypes(iPos)
                    If String.Compare(sFieldItemType, "ADDRESS", True) = 0 Then
                        bAddressSelected = True
                    End If
                    ' When the ADDRESS pass found contacts under the chosen address, the CONTACT
                    ' pass uses those keys without querying the XML or showing a dialog.
                    If alContactKeysOfSelectedAddress.Count > 0 AndAlso sRelItemTypes(iPos) = "CONTACT" Then
                        ' Contact is already added when contact is child of address in mailrecipient field
                        sRelItemKeys = alContactKeysOfSelectedAddress
                    Else
                        alContactKeysOfSelectedAddress.Clear()
                        nlList = xmlDoc.GetElementsByTagName(sFieldItemType)
                        If nlList.Count > 0 Then
                            ' Multi Values allowed -> use ADDRESS from sender of emailaddress
                            ' Not allowed -> use first RELITEM for new CASEITEM and Title
                            If nlList.Count > 1 Then ' MessageBox available for selection
                                ' Heading placeholders: %2 becomes the address, or a generic text
                                ' when several addresses separated by ";" are present; %1 becomes
                                ' the plural label; a literal \n becomes a line break.
                                Using dlg As New frmMultiSelect
                                dlg.lblHeading.Text = LoadString("MultiSelMsg")
                                dlg.lblHeading.Text = dlg.lblHeading.Text.Replace("%2", IIf(sEmailAddress.IndexOf(";") = -1, sEmailAddress, LoadString("MultiMailAddressesMsg")))
                                dlg.lblHeading.Text = dlg.lblHeading.Text.Replace("%1", LoadString(sLabels(iPos)))
                                dlg.lblHeading.Text = dlg.lblHeading.Text.Replace("\n", System.Environment.NewLine)
                                dlg.Text = LoadString("MultiSelHeading")
                                dlg.Text = dlg.Text.Replace("%1", LoadString(sLabels(iPos)))

                                ' When SetList returns False, the dialog is not shown and its
                                ' selection is read as is.
                                If dlg.SetList(nlList, sRelItemTypes(iPos)) Then
                                    dlg.ShowDialog(Me)
                                    If dlg.DialogResult = Windows.Forms.DialogResult.Cancel OrElse dlg.SelectedItems("").Count() = 0 Then
                                        Exit Sub
                                    End If
                                    sRelItemKeys = dlg.SelectedItems("")

                                    ' For addresses, the first selected key is matched against
                                    ' ADDRESSKEY, and the CONTACTKEY of that address's first child
                                    ' node is kept for the CONTACT pass.
                                    If sRelItemTypes(iPos) = "ADDRESS" AndAlso sRelItemKeys.Count > 0 Then

                                        For Each addressNode As XmlNode In nlList
                                            Dim keyAttributeNode As XmlNode = addressNode.Attributes.GetNamedItem("ADDRESSKEY")

                                            If Not keyAttributeNode Is Nothing AndAlso _
                                                keyAttributeNode.InnerText = CStr(sRelItemKeys(0)) AndAlso _
                                                addressNode.ChildNodes.Count > 0 Then

                                                Dim contactKeyAttributeNode As XmlNode = addressNode.ChildNodes(0).Attributes.GetNamedItem("CONTACTKEY")

                                                If Not contactKeyAttributeNode Is Nothing Then
                                                    alContactKeysOfSelectedAddress.Add(contactKeyAttributeNode.InnerText)
                                                End If
                                            End If
                                        Next
                                    End If

                                    ' Remembers the chosen addresses for the single-contact check
                                    ' in later passes.
                                    alSelectedRelItemKeys = sRelItemKeys
                                Else ' list not set : no valid data
                                    sRelItemKeys = dlg.SelectedItems("")
                                End If
                                ' With multi-contact off, the CONTACT pass also takes the
                                ' addresses chosen in the dialog.
                                If Not bMultiCon And sRelItemTypes(iPos) = "CONTACT" Then ' Multi Contact set to false!!!
                                    sRelItemKeysFilteredBySelectedAddress = dlg.SelectedItems("ADDRESS")
                                End If
                                End Using
                            Else ' Only one value found for field sRelItemTypes(iPos)
                                ' The attribute name is built from the type, so CONTACT reads
                                ' CONTACTKEY. A missing attribute throws, which the outer Catch
                                ' logs, ending the method.
                                sRelItemKey = nlList.Item(0).Attributes(sRelItemTypes(iPos) & "KEY").Value
                                If sRelItemKeys Is Nothing Then
                                    sRelItemKeys = New ArrayList
                                    ' With multi-contact off, a single contact is kept only when
                                    ' its parent node is an ADDRESS and, if addresses were chosen
                                    ' earlier, that parent is among them; its address key is then
                                    ' kept as well. A contact without an address parent is
                                    ' dropped.
                                    If Not bMultiCon AndAlso sRelItemTypes(iPos) = "CONTACT" Then 'Only address relitem is allowed for datafields mailout senders and receivers
                                        If nlList.Item(0).ParentNode.Name = "ADDRESS" Then
                                            If (Not alSelectedRelItemKeys Is Nothing) Then
                                                If alSelectedRelItemKeys.Contains(nlList.Item(0).ParentNode.Attributes("ADDRESSKEY").Value.Trim) Then
                                                    sRelItemKeys.Add(sRelItemKey)
                                                    sRelItemKeysFilteredBySelectedAddress.Add(nlList.Item(0).ParentNode.Attributes("ADDRESSKEY").Value.Trim)
                                                End If
                                            Else
                                                sRelItemKeys.Add(sRelItemKey)
                                            End If
                                        End If
                                    Else
                                        sRelItemKeys.Add(sRelItemKey)
                                    End If
                                End If
                            End If
                            If bMultiCon AndAlso sRelItemTypes(iPos) = "CONTACT" AndAlso Not bAddressSelected Then
                                sFieldItemType = "ADDRESS"
                            End If
                        End If
                    End If
                    If sRelItemKeys Is Nothing Then sRelItemKeys = New ArrayList
                    ' Address values from the filter are applied first, then the values of the
                    ' current type; only the first key of each list is used.
                    If sRelItemKeysFilteredBySelectedAddress.Count > 0 Then
                        sRelItemKey = Server.GetRelItemFieldValues("ADDRESS", sRelItemKeysFilteredBySelectedAddress.Item(0).ToString, sBookKey)
                        Form.SetRelatedData(sRelItemKey)
                    End If
                    If sRelItemKeys.Count > 0 Then
                        sRelItemKey = Server.GetRelItemFieldValues(sFieldItemType, sRelItemKeys.Item(0).ToString, sBookKey)
                        Form.SetRelatedData(sRelItemKey)
                        ' The field matching the current type also records the data as its
                        ' previous value.
                        tRelDataFFC = Form.GetFormFieldControl(sFieldItemType)
                        If Not tRelDataFFC Is Nothing Then
                            tRelDataFFC.PreviousFieldData = sRelItemKey
                        End If
                        tRelDataFFC = Nothing

                    End If
                    ' Only controls whose exact type is FormFieldControl are updated. A failure in
                    ' one control is logged, and the loop goes on with the next.
                    For Each ctrl As Control In Form.pnlForm.Controls
                        Try
                            If ctrl.GetType Is GetType(FormFieldControl) Then
                                'Get related data
                                Dim tFFC As FormFieldControl
                                tFFC = ctrl
                                If sRelItemKeys.Count > 0 Then tFFC.SetSelRelItem(sRelItemKeys, sFieldItemType)
                                If sRelItemKeysFilteredBySelectedAddress.Count > 0 Then tFFC.SetSelRelItem(sRelItemKeysFilteredBySelectedAddress, "ADDRESS")
                            End If
                        Catch ex As Exception
                            LogError(ex, "UpdateFieldsByEmail (for each control loop)")
                        End Try
                    Next
                    ' Reset so that the next pass starts without keys.
                    sRelItemKeys = Nothing
                Next
            End If
        Catch ex As Exception
            LogError(ex, "UpdateFieldsByEmail")
        End Try
    End Sub

#End Region
#Region "Retrieval of mail properties"

    ''' <summary>
    ''' Returns an empty string unless ActiveInOutlook is set and a non-empty FOLDERNAME exists.
    ''' Otherwise the folder name gets a fixed prefix and a dot, so INBOX yields the prefix followed
    ''' by ".INBOX".
    ''' </summary>
    Private Function GetOutlookFolderName() As String
        Dim sReturnValue As String = String.Empty
        Dim _nList As XmlNodeList

        Try
            If ActiveInOutlook Then
                If Not AutoGeneratedMetaData Is Nothing Then
                    _nList = AutoGeneratedMetaData.GetElementsByTagName("FOLDERNAME")
                    If _nList.Count > 0 AndAlso _nList.Item(0).InnerText.Length > 0 Then
                        sReturnValue = "Outlook." & _nList.Item(0).InnerText
                    End If
                End If
            End If
        Catch ex As Exception
            LogError(ex, "GetOutlookFolderName")
        End Try

        Return sReturnValue
    End Function

#End Region
#Region "Template"

    ''' <summary>Gets the templates of the book and determines the default template</summary>
    Private Function GetTemplates(ByVal sBookKey As String) As String
        ' Asks the server for the book's templates, passing the current process name, and keeps
        ' the XML in m_sXMLTemplates. The default is found by text search, not XML parsing: the
        ' first default='yes', then the text from the next TEMPLATELOCATION opening tag up to the
        ' following "<". For example,
        ' ...default='yes'...<TEMPLATELOCATION>C:\T\A.DOT</TEMPLATELOCATION> gives C:\T\A.DOT.
        Static sSearchCriteria As String = String.Empty
        Dim i As Integer
        Dim iBegin As Integer
        Dim iEnd As Integer

        Try
            ' The server is queried only when sSearchCriteria differs from sBookKey.
            If String.Compare(sSearchCriteria, sBookKey) <> 0 Then m_sXMLTemplates = Server.GetTemplatesForProcess(sBookKey, System.Diagnostics.Process.GetCurrentProcess().ProcessName)

            'Try to find the default template
            Try
                i = m_sXMLTemplates.IndexOf("default='yes'")
                If i > -1 Then
                    iBegin = m_sXMLTemplates.IndexOf("<TEMPLATELOCATION>", i) + "<TEMPLATELOCATION>".Length
                    iEnd = m_sXMLTemplates.IndexOf("<", iBegin)
                    m_sDefaultTemplate = m_sXMLTemplates.Substring(iBegin, iEnd - iBegin)
                Else
                    m_sDefaultTemplate = ""
                End If
            Catch
                ' A failed search clears only the default; the template XML is still returned.
                m_sDefaultTemplate = ""
            End Try

            Return m_sXMLTemplates
        Catch
            m_sDefaultTemplate = ""
            Return ""
        End Try
    End Function

#End Region
#Region "Doc Memo"

    ''' <summary>
    ''' Returns an empty string unless ActiveInGroupwise is set and the metadata root has a MEMO
    ''' child. InnerXml is used, so markup inside the memo is kept inside the DOCUMENTMEMO wrapper.
    ''' </summary>
    Private Function DocumentMemoFromAutoGeneratedMetaData() As String
        Dim sReturnValue As String = String.Empty

        Try
            If ActiveInGroupwise Then
                If Not AutoGeneratedMetaData Is Nothing Then
                    Dim _MemoNode As XmlNode = AutoGeneratedMetaData.DocumentElement.SelectSingleNode("MEMO")
                    If Not _MemoNode Is Nothing Then
                        sReturnValue = "<DOCUMENTMEMO>" & _MemoNode.InnerXml & "</DOCUMENTMEMO>"
                    End If
                End If
            End If
        Catch ex As Exception
            LogError(ex, "MemoNodeFromAutoGeneratedMetaData")
        End Try

        Return sReturnValue
    End Function

#End Region

#End Region
#Region "Groupwise"
    ''' <summary>
    ''' Runs on both checking and unchecking. While attachments are chosen, Next requires at least
    ''' one checked attachment, and rdbNewItems is shown.
    ''' </summary>
    Private Sub rdbAttachments_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbAttachments.CheckedChanged
        chkAttachments.Enabled = True
        If rdbAttachments.Checked Then
            btnNext.Enabled = chkAttachments.CheckedItems.Count > 0
        End If
        rdbNewItems.Visible = True
    End Sub

    ''' <summary>
    ''' If the now-hidden rdbNewItems was checked, the selection moves to rdbSelectItem so that a
    ''' hidden option does not stay selected.
    ''' </summary>
    Private Sub rdbCompleteMsg_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbCompleteMsg.CheckedChanged
        chkAttachments.Enabled = False
        rdbNewItems.Visible = False
        If rdbCompleteMsg.Checked Then
            btnNext.Enabled = True
        End If
        If rdbNewItems.Checked Then rdbSelectItem.Select()
    End Sub
#End Region

End Class
