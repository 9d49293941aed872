' Builds the XML item records that save a document and its extra files, and drives the save
' dialog's book tree, step validation, template choice and the layout of the property form beside
' the hierarchical sub-book selector. ShowBooks fills tvBooks and picks the node to select, and
' UpdateFormFields then loads that book's item profile into Form and shows or hides the selector.
' BookSelectionChanged reloads the profile whenever the selector picks another book.
' GenerateDocumentXml needs tvBooks.SelectedNode to be set, reads Form's field controls and any
' generated metadata, and returns the new document key through its ByRef argument.
' InsertAdditionalFiles then uses that key as the parent of each BLOB item. The code shares state
' through m_htBookItemTypes, Form, HierarchicalBookSelector and tvBooks.
Imports ICSharpCode.SharpZipLib.Zip
Imports System.IO
Imports System.Resources
Imports System.Xml
Imports System.Text
Imports FenbeTra.mdlGlobal
Imports FenbeTra.mdlFormsGlobal
Imports FenbeTra.DornenoOdmaNamespace

Partial Public Class frmSaveFile
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Appends one ITEM element for the new document to sbXml and writes its freshly generated UID
    ''' into sDocumentItemKey, so the caller can pass it on as the parent key for additional files.
    ''' When m_htBookItemTypes is Nothing, sItemType is never assigned and ITEMTYPE_KEY is written
    ''' empty.
    ''' </summary>
    Private Sub GenerateDocumentXml(ByRef sDocumentItemKey As String, ByRef sbXml As StringBuilder, Optional sGeneratedMetaData As String = "")
        Dim docXML As XmlDocument = Nothing
        Dim oControl As Control
        Dim oFormFieldControl As FormFieldControl
        Dim sField As String
        Dim oValue As Object
        Dim oMetaData As Object = Nothing
        Dim sValue As String
        Dim sBookKey As String
        Dim sItemType As String
        Dim bInsertSubject1 As Boolean = True
        Dim iDB As DornenoDbType

        ' The metadata is parsed only when text was given. LoadXml throws on malformed text, and
        ' nothing in this method catches that, so the exception reaches the caller.
        If sGeneratedMetaData.Length > 0 Then
            docXML = New System.Xml.XmlDocument
            docXML.LoadXml(sGeneratedMetaData)
        End If

        iDB = CType(Server.DatabaseType, DornenoDbType)
        sDocumentItemKey = DornenoGetUID()
        ' The parent book comes from the Tag of the selected tree node, so a node must be selected
        ' before this runs. Trailing spaces are removed because the keys may be padded.
        sBookKey = Convert.ToString(tvBooks.SelectedNode.Tag).TrimEnd
        If m_htBookItemTypes IsNot Nothing Then
            Dim bookInfo As BookInfo = RetrieveBookInfo(sBookKey, m_htBookItemTypes)
            If Not (IsNullOrEmpty(bookInfo.ItemType)) Then
                sItemType = bookInfo.ItemType
                ' A FOLDER book (compared ignoring case) that has an exclusive document book
                ' stores the item as a DOCUMENT under that exclusive book. For example, a folder
                ' book with exclusive key X gives ITEMTYPE_KEY DOCUMENT and IT_PARENT_KEY X.
                If (String.Compare(sItemType, "FOLDER", True) = 0) And bookInfo.HasExclusiveDocumentBook Then
                    sItemType = "DOCUMENT"
                    sBookKey = bookInfo.ExclusiveDocumentBookKey
                End If

            Else
                sItemType = "DOCUMENT"
            End If
        End If

        ' When document saved to hierarchical selected book
        If HierarchicalBookSelector.BookKey = sBookKey AndAlso _
                            HierarchicalBookSelector.SelectedHierarchyBook.Length > 0 Then
            ' The comparison uses the key after any exclusive-book swap above, so the override
            ' applies only when the selector is bound to that same key and a sub-book has been
            ' chosen.
            sBookKey = HierarchicalBookSelector.SelectedHierarchyBook
        End If

        sbXml.Append("<ITEM>" & vbNewLine)
        sbXml.Append("  <ITEM_KEY>" & sDocumentItemKey & "</ITEM_KEY>" & vbNewLine)
        sbXml.Append("  <IT_PARENT_KEY>" & sBookKey & "</IT_PARENT_KEY>" & vbNewLine)
        sbXml.Append("  <ITEMTYPE_KEY>" & sItemType & "</ITEMTYPE_KEY>" & vbNewLine)
        ' %NEWSEQUENCE% and %NOW% are written as literal tokens, not as computed values.
        sbXml.Append("  <IT_SEQUENCE>%NEWSEQUENCE%</IT_SEQUENCE>" & vbNewLine)
        ' The EMAIL profile is added only while a mail client integration is active and the server
        ' flag asks for mail to be marked. Plain Or/And evaluate every operand.
        If ((ActiveInGroupwise Or ActiveInOutlook) And Server.MarkMailAsEmail) Then
            sbXml.Append("  <ITEMPROFILE_KEY2>EMAIL</ITEMPROFILE_KEY2>" & vbNewLine)
        End If
        sbXml.Append("  <ITEM_CREATED>%NOW%</ITEM_CREATED>" & vbNewLine)
        ' The user name is upper-cased and trimmed but not XML-encoded.
        sbXml.Append("  <ITEM_CREATED_BY>" & User.UserName.ToUpper.TrimEnd & "</ITEM_CREATED_BY>" & vbNewLine)
        For Each oControl In Form.pnlForm.Controls
            ' GetType.Equals needs the exact type, so controls that only derive from
            ' FormFieldControl are skipped.
            If oControl.GetType.Equals(GetType(FormFieldControl)) Then
                oFormFieldControl = CType(oControl, FormFieldControl)
                sField = oFormFieldControl.Field
                oMetaData = Nothing
                ' Check if the field is generated as a meta data
                oValue = Nothing
                If docXML IsNot Nothing Then
                    Try
                        ' GetElementsByTagName matches case-sensitively and returns an empty list
                        ' when nothing matches. Item(0) is then Nothing, reading InnerText throws,
                        ' and the Catch leaves oMetaData as Nothing, so a missing tag behaves like
                        ' no metadata.
                        Dim nodes As XmlNodeList = docXML.GetElementsByTagName(sField)
                        If nodes IsNot Nothing Then
                            oMetaData = nodes.Item(0).InnerText
                            If oFormFieldControl.FldType = FormFieldControl.FieldType.DateTime Then
                                ' The checked state of the time picker decides whether the time
                                ' part is kept when the timestamp is converted.
                                Dim isTime As Boolean = oFormFieldControl.dtpTime.Checked
                                oMetaData = Timestamp2Date(oMetaData.ToString(), isTime)
                            End If
                        End If
                    Catch ex As Exception
                        oMetaData = Nothing
                    End Try
                End If
                ' AndAlso binds tighter than OrElse, so the test reads (control has a non-empty
                ' value) OrElse (no metadata). A value typed by the user therefore wins. Metadata
                ' is used only when the control is empty and the metadata is non-blank. For
                ' example, an empty control with metadata "ABC" stores "ABC", while blank metadata
                ' "  " falls back to the control through the next branch.
                If Not oFormFieldControl.FieldValue Is Nothing AndAlso ConvertNull(oFormFieldControl.FieldValue).Length > 0 OrElse oMetaData Is Nothing Then
                    ' Numeric fields that have both an input mask and a display mask store the
                    ' trimmed text as shown, not the FieldValue.
                    If oFormFieldControl.FldType = FormFieldControl.FieldType.Num AndAlso oFormFieldControl.InputMask.Length > 0 AndAlso oFormFieldControl.DisplayValueMask.Length > 0 Then
                        ' Do not use value from autogenerated XmlData
                        oValue = oFormFieldControl.txtField.Text.Trim
                    Else
                        oValue = oFormFieldControl.FieldValue
                    End If
                ElseIf oMetaData.ToString.Trim.Length = 0 Then
                    If oFormFieldControl.FldType = FormFieldControl.FieldType.Num AndAlso oFormFieldControl.InputMask.Length > 0 AndAlso oFormFieldControl.DisplayValueMask.Length > 0 Then
                        ' Do not use value from autogenerated XmlData
                        oValue = oFormFieldControl.txtField.Text.Trim
                    Else
                        oValue = oFormFieldControl.FieldValue
                    End If
                Else
                    oValue = oMetaData
                End If
                If Not oValue Is Nothing Then
                    ' Save the folder tabs with the file description for folder book item
                    If (String.Compare(sField, "TEXT2", True) = 0 And oSelectRelItem.FolderTabSelection.Count > 0 _
                        And oFormFieldControl.FolderTabsAttributes.Length = 0) Then

                        ' This runs before FieldAttributes is read below, and only for TEXT2 when
                        ' folder tabs are selected and the control has no folder tab attributes
                        ' yet.
                        oFormFieldControl.FolderTabKeysFromFolderStep = SetFolderTabKeysFromFolderStep()
                    End If

                    Dim sAttributes As String = oFormFieldControl.FieldAttributes

                    sValue = ""
                    Try
                        Select Case oFormFieldControl.FldType
                            Case FormFieldControl.FieldType.Bol
                                If oFormFieldControl.Field = "PROCESSED" Then
                                    ' Booleans rely on late-bound comparison with True. PROCESSED
                                    ' is stored as Y or J (the language decides, with EN giving Y)
                                    ' or as N, and every other boolean is stored as 1 or 0. IIf
                                    ' evaluates both of its branches.
                                    sValue = CStr(IIf(oValue = True, IIf(String.Compare(User.GetLanguageAsString, "EN", True) = 0, "Y", "J"), "N"))
                                Else
                                    sValue = CStr(IIf(oValue = True, "1", "0"))
                                End If
                            Case FormFieldControl.FieldType.DateTime
                                ' CDate throws when the value is not a date. The Catch below logs
                                ' it and leaves sValue empty, so the element is usually skipped.
                                sValue = Date2Sql(CDate(oValue), iDB, True)
                            Case FormFieldControl.FieldType.Num
                                sValue = oValue.ToString
                            Case FormFieldControl.FieldType.Text
                                sValue = oValue.ToString
                        End Select
                        ' Escaping happens after conversion. Field types not listed in the Select
                        ' Case leave sValue empty.
                        sValue = XMLEncode(sValue)
                    Catch ex As Exception
                        LogError(ex, "InsertItem")
                    End Try

                    ' An empty value is still written for TEXT2 or COMPANY when they carry
                    ' attributes. sAttributes is inserted unchanged right after the tag name, so
                    ' it must bring its own leading space.
                    If sValue <> "" Or ((sField = "TEXT2" Or sField = "COMPANY") And sAttributes.Trim() <> "") Then
                        sbXml.Append("  <" & sField & sAttributes & ">" & sValue & "</" & sField & ">" & vbNewLine)
                        If String.Compare(sField, "TEXT2", True) = 0 Then
                            ' Folder step selected by user, don't set this in ODMA_BACK_LINK as text2
                            bInsertSubject1 = False
                        End If
                    End If
                End If
            End If
        Next

        ' Save the folder tabs with the file description for folder book item
        If (bInsertSubject1 AndAlso Form.FolderItemKey.Length > 0) Then
            ' This TEXT2 is written only when the loop emitted no TEXT2 and a folder item key
            ' exists. The attribute values are XML-encoded and single-quoted, and the element body
            ' stays empty.
            Dim sFolderTabKeys As String = SetFolderTabKeysFromFolderStep()
            If sFolderTabKeys.Length > 0 Then
                Dim sFolderKey As String = XMLEncode(Form.FolderItemKey)
                sbXml.Append("  <TEXT2 KEY='" + sFolderKey + "' FOLDERTAB='" + XMLEncode(sFolderTabKeys) + "'>" + String.Empty + "</TEXT2>" & vbNewLine)
            Else
                sbXml.Append("  <TEXT2 KEY='" + XMLEncode(Form.FolderItemKey) + "'>" + String.Empty + "</TEXT2>" & vbNewLine)
            End If
        End If
        sbXml.Append("</ITEM>" & vbNewLine)
    End Sub

    ''' <summary>
    ''' Get meta data attributes generated when document open
    ''' </summary>
    Private Function GetGeneratedMetaData(ByVal xdMetaData As XmlDocument, ByVal sField As String) As Object
        ' The field name is upper-cased and trimmed before the lookup. The InnerText of the first
        ' matching element is returned; no match, a missing document or any error returns Nothing.
        Dim oMetaData As Object
        Try
            GetGeneratedMetaData = Nothing
            oMetaData = Nothing
            If xdMetaData IsNot Nothing Then
                Dim nodes As XmlNodeList = xdMetaData.GetElementsByTagName(sField.ToUpper.TrimEnd)
                If nodes.Count > 0 Then
                    oMetaData = nodes.Item(0).InnerText
                    Return oMetaData
                End If
            End If
        Catch
            oMetaData = Nothing
        End Try
        Return Nothing
    End Function

    ' Additional file handling
    Private Sub InsertAdditionalFiles(ByVal iIndex As Integer, ByVal sDocumentKey As String, ByRef sbXml As StringBuilder)
        ' m_FilesAndMetaData is a two-dimensional array in which column 0 holds the file path.
        ' Column 2 receives the generated key for this blob, so later code can read it by the same
        ' index. When the array is Nothing, nothing is appended.
        If Not m_FilesAndMetaData Is Nothing Then
            m_FilesAndMetaData(iIndex, 2) = Odma2Dorneno(DornenoGetUID(), Environment)

            sbXml.Append("<ITEM>" & vbNewLine)
            sbXml.Append("  <ITEM_KEY>" & m_FilesAndMetaData(iIndex, 2) & "</ITEM_KEY>" & vbNewLine)
            sbXml.Append("  <IT_PARENT_KEY>" & sDocumentKey & "</IT_PARENT_KEY>" & vbNewLine)
            sbXml.Append("  <ITEMTYPE_KEY>BLOB</ITEMTYPE_KEY>" & vbNewLine)
            If ActiveInShellIntegration Then
                ' The full path goes into TEXT7 only under shell integration. It is SQL-encoded
                ' first and then XML-encoded; reversing that order would escape the XML entities
                ' again.
                sbXml.Append("  <TEXT7>" & XMLEncode(SQLEncode(m_FilesAndMetaData(iIndex, 0), CType(Server.DatabaseType, DornenoDbType))) & "</TEXT7>" & vbNewLine)
            End If
            ' Memo metadata goes only into the blob at index 0, only under GroupWise, and only
            ' when neither new-item option is checked.
            If iIndex = 0 AndAlso ActiveInGroupwise Then
                If Not rdbNewItem.Checked AndAlso Not rdbNewItems.Checked Then
                    ' Only store email memo meta data in first blob of first email selected in Outlook
                    sbXml.Append(DocumentMemoFromAutoGeneratedMetaData() + System.Environment.NewLine)
                End If
            End If
            ' The description comes from the property form's control when a new item is being
            ' created, and otherwise from the related-item selector. Empty or Nothing descriptions
            ' are left out.
            If (Not oSelectRelItem Is Nothing AndAlso oSelectRelItem.ShowFileDescription) OrElse (Not Form Is Nothing AndAlso Form.ShowFileDescription) Then
                Dim sFileDescription As String = Nothing
                If (rdbNewItem.Checked OrElse rdbNewItems.Checked) Then
                    If Not Form.FileDescriptionControl Is Nothing Then
                        sFileDescription = Form.FileDescriptionControl.GetFileDescription
                    End If
                Else
                    sFileDescription = oSelectRelItem.FileDescription.GetFileDescription
                End If
                If Not sFileDescription Is Nothing AndAlso sFileDescription.Length > 0 Then
                    sbXml.Append("  <TEXT1>" & XMLEncode(SQLEncode(sFileDescription, CType(Server.DatabaseType, DornenoDbType))) & "</TEXT1>" & vbNewLine)
                End If
            End If
            ' SUBJECT2 holds only the file name, without its directory, after CorrectFileName has
            ' processed it for this index.
            Dim sSubject2 As String = Path.GetFileName(m_FilesAndMetaData(iIndex, 0))
            CorrectFileName(sSubject2, iIndex)
            sbXml.Append("  <SUBJECT2>" & XMLEncode(SQLEncode(sSubject2, CType(Server.DatabaseType, DornenoDbType))) & "</SUBJECT2>" & vbNewLine)
            sbXml.Append("  <IT_SEQUENCE>%NEWSEQUENCE%</IT_SEQUENCE>" & vbNewLine)
            sbXml.Append("  <ITEM_CREATED>%NOW%</ITEM_CREATED>" & vbNewLine)
            sbXml.Append("  <ITEM_CREATED_BY>" & User.UserName.ToUpper.TrimEnd & "</ITEM_CREATED_BY>" & vbNewLine)
            sbXml.Append("</ITEM>" & vbNewLine)
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the current step may be left. Messages are collected in a fixed order: the
    ''' property form first, then the mandatory sub-book check, and then the step-specific check,
    ''' which runs only if nothing failed so far. Any message is shown and blocks the exit.
    ''' Otherwise, an addressee reported as not alive asks the user to confirm with Yes or No.
    ''' </summary>
    Private Function MayExit() As Boolean
        Dim sMessage As String = String.Empty

        sMessage = Form.MayExit()

        If HierarchicalBookSelector.MandatorySubBook Then
            ' Validate the hierarchical book is not selected with filed
            If HierarchicalBookSelector.SelectedHierarchyBook.Length = 0 OrElse HierarchicalBookSelector.SelectedHierarchyBook = HierarchicalBookSelector.BookKey Then
                If IsNullOrEmpty(sMessage) Then
                    ' The first failure adds the mandatory-fields heading. Later failures only
                    ' append the field label, with its asterisk marker removed.
                    sMessage = LoadString("mandatoryfault") & vbNewLine & HierarchicalBookSelector.lblBookFieldDesc.Text.Replace("*", "") & vbNewLine
                Else
                    sMessage = sMessage & HierarchicalBookSelector.lblBookFieldDesc.Text.Replace("*", "") & vbNewLine
                End If
            End If
        End If

        If sMessage = String.Empty Then
            ' Only the filter step and the linked-document step have extra checks; other steps
            ' pass here.
            If m_iVisibleStep = STEP_FILTER Then
                sMessage = oSelectRelItem.MayExit()
            ElseIf m_iVisibleStep = STEP_SELECTLINKEDDOCUMENTITEM Then
                sMessage = oSelectLinkDocs.MayExit()
            End If
        End If
        If sMessage <> "" Then
            'JOIN 2537
            '09/06/06 ODMA activation does not work with a file that begins with the term "Microsoft Office"
            MsgBox(sMessage, MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, "JOIN Now")
            MayExit = False
        Else
            If Form.AddresseeIsAlive = False Then
                ' Yes allows the exit despite the addressee warning, and No keeps the dialog on
                ' this step.
                If MsgBox(LoadString("addresseenotalive"), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "JOIN Now") = MsgBoxResult.Yes Then
                    MayExit = True
                Else
                    MayExit = False
                End If
            Else
                MayExit = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Rebuilds the book tree and selects the remembered book. The preselected path is chosen in
    ''' this order: a GroupWise or Outlook folder setting, then the book of an open content-control
    ''' template (which replaces the folder setting), then the user's DocumentBook.Save setting. On
    ''' Error Resume Next makes every failing statement continue, so the cursor is always restored.
    ''' </summary>
    Private Sub ShowBooks()
        Dim oDs As New DataSet()
        Dim sBookKeySelected As String
        Dim sParent As String
        Dim sLastWordlist As String

        Me.Cursor = Cursors.WaitCursor

        On Error Resume Next
        tvBooks.Nodes.Clear()
        tvBooks.BeginUpdate()

        sBookKeySelected = ""
        ' GroupWise counts as active when there is no client window and either the all-users mail
        ' subscription or the no-window flag is set. Other methods read this flag.
        ActiveInGroupwise = (m_iClientHwnd = 0 And (ws_mail_allusers_subscribe Or m_bGroupwiseNoHwnd))

        If ActiveInOutlook Then
            Dim sFolderName As String = GetOutlookFolderName()
            If sFolderName.Length > 0 Then
                ' The saved book is read from a setting named after the folder with ".Save"
                ' appended.
                sBookKeySelected = User.UserSetting(sFolderName & ".Save")
            End If
        End If

        ' Regarding JOIN 18488 use the book key from open document
        If m_bMustMerge = False AndAlso CanUseContentControlTemplate(m_iClientHwnd) AndAlso BookKeyFromContentTemplate.Length > 0 Then
            ' The book key of the open template replaces any folder-based choice and is then
            ' expanded into a full path.
            sBookKeySelected = BookKeyFromContentTemplate
            sParent = Server.GetItemParent(sBookKeySelected)
            ' Builds the pipe-separated path from the book up to the root. For example, book B
            ' under A under DOCUMENT gives "DOCUMENT|A|B". The loop ends when a returned
            ' parent equals DOCUMENT, ignoring case, or is empty.
            While String.Compare(sParent, "DOCUMENT", True) <> 0 AndAlso Not IsNullOrEmpty(sParent)
                sBookKeySelected = sParent & "|" & sBookKeySelected
                Dim sChild As String = sParent
                sParent = String.Empty
                sParent = Server.GetItemParent(sChild)
            End While
            sBookKeySelected = "DOCUMENT|" & sBookKeySelected
        End If

        If sBookKeySelected = "" Then
            sBookKeySelected = User.UserSetting("DocumentBook.Save")
        End If
        ' These caches are cleared so that entries from an earlier tree fill do not survive the
        ' rebuild.
        m_nSelectedNode = Nothing
        aReadOnlyContainers.Clear()
        m_htBookItemTypes.Clear()
        m_htUseStrictFilterCondition.Clear()
        If Server.HasPersonalBooks() Then
            Dim nnode As TreeNode
            nnode = New TreeNode
            nnode.Text = LoadString("personalbook")
            nnode.ImageIndex = 2
            nnode.SelectedImageIndex = 1
            ' The personal book uses "PERSONAL_" plus the user name as its key and is added before
            ' the other roots.
            nnode.Tag = "PERSONAL_" & User.UserName
            tvBooks.Nodes.Add(nnode)
        End If
        ' JOIN 7028
        If Server.CustomItemTypeAllowed Then
            ' Custom item type images are loaded into the image list only once per form instance.
            If m_bTreeNodeImageLoaded = False Then
                LoadCustomItemTypeImages(ilsTree, Server)
            End If
            m_bTreeNodeImageLoaded = True
            Dim dtValidRootItemTypes As DataTable = Server.GetValidRootItemTypesAsDataTable
            AddValidRootItemTypeNodes(tvBooks, dtValidRootItemTypes, m_bShowFolderBooks)
            If sBookKeySelected.Length > 0 Then
                Dim oNode As TreeNode
                For Each oNode In tvBooks.Nodes
                    ' Only a root whose tag followed by "|" starts the saved path is filled. For
                    ' example, the path "DOCUMENT|A|B" fills the root tagged DOCUMENT.
                    If sBookKeySelected.StartsWith(Convert.ToString(oNode.Tag).Trim & "|") Then
                        oNode.Nodes.Clear()
                        AddNodes(Convert.ToString(oNode.Tag), oNode.Nodes, sBookKeySelected)
                    End If
                Next
            End If
        Else
            ' Without custom item types, the whole tree is built from DOCUMENT and the saved path
            ' is passed in for selection.
            AddNodes("DOCUMENT", tvBooks.Nodes, sBookKeySelected)
        End If
        If Not m_nSelectedNode Is Nothing Then
            ' m_nSelectedNode is set to Nothing before the tree is built, so it is non-Nothing
            ' here only when node building marked a selection. The word list of that book becomes
            ' the current one.
            sLastWordlist = Server.GetWordListKeyFromBookKey(CType(m_nSelectedNode.Tag, String))
            WordListKey = sLastWordlist
            tvBooks.SelectedNode = m_nSelectedNode
            tvBooks.Select()
        End If
        m_nSelectedNode = Nothing
        ' DoEvents handles pending messages while updates are still suspended.
        Application.DoEvents()
        tvBooks.EndUpdate()
        If Not tvBooks.SelectedNode Is Nothing Then
            tvBooks.SelectedNode.EnsureVisible()
        End If
        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Init variables for MS-Word merging
    ''' </summary>
    Public Function InitMerge(ByVal ClientHwnd As Int32)
        ' Merging is turned on only for a Word window or OpenOffice when the environment's
        ' MergeDoc is "1". MergeDoc is reset to "0" in every case, so each request is used once.
        Dim sMergeDoc As String

        m_bMustMerge = False
        ' Check if file has to be opened in template or not
        If IsWordHwnd(ClientHwnd) OrElse DornenoOdmaClass.ActiveInOpenOffice Then
            sMergeDoc = Environment.MergeDoc
            If sMergeDoc = "1" Then
                m_bMustMerge = True
                Me.Text = LoadString("merge")
                lblOpenIntro.Text = Me.Text
            End If
        End If

        Environment.MergeDoc = "0"
    End Function

    ''' <summary>
    ''' Loads the item profile of the chosen book into Form and sets up the hierarchical selector.
    ''' The profile is assigned after User, Server and BookKey. An empty key leaves the form
    ''' unchanged but still disables btnNext. The file description is shown only when exactly one
    ''' file is stored.
    ''' </summary>
    Private Sub UpdateFormFields(ByVal sBookKey As String)
        Dim oDs As DataSet
        Dim arrMergeFields() As String
        Dim bookInfo As BookInfo

        Cursor.Current = Cursors.WaitCursor
        btnNext.Enabled = False

        If sBookKey <> "" Then
            Form.Visible = False
            ' Show fields for choosen book
            oDs = New DataSet()
            oDs = Server.GetItemProfile(sBookKey, False, True)
            ' Values from content controls are added to the profile only for a new single item
            ' without merging, in a window that can use a content-control template.
            If Not m_bMustMerge AndAlso rdbNewItem.Checked AndAlso CanUseContentControlTemplate(ClientHwnd) Then
                arrMergeFields = Server.GetMergeFieldMacros
                oDs = GetContentControlFieldValues(oDs, arrMergeFields, CType(Server.DatabaseType, DornenoDbType))
            End If

            Form.ListBox = lstFormCombo
            ' Tekst2 attribute determine the visiblility of the link and last tab of the form.
            If Not AutoGeneratedMetaData Is Nothing Then
                Form.AutoGeneratedMetaData = AutoGeneratedMetaData
            End If
            Form.User = User
            Form.Server = Server
            Form.BookKey = sBookKey
            Form.ShowFileDescription = (NumFilesToStore = 1)
            Form.ItemProfile = oDs

            If (Form.ShowFileDescription AndAlso Not Form.FileDescriptionControl Is Nothing) Then
                Form.FileDescriptionControl.Mandatory = FileDescMandatory
            End If

            bookInfo = RetrieveBookInfo(sBookKey, m_htBookItemTypes)

            ' When the form carries a folder book and the chosen book is not hierarchical, the
            ' folder's book decides whether the selector appears. Otherwise, the chosen book
            ' decides.
            If Form.FolderBooKKey.Length > 0 AndAlso Not bookInfo.HierachicalBook Then
                ' Get the details of folder BookKey
                bookInfo = RetrieveBookInfo(Form.FolderBooKKey, m_htBookItemTypes)
                Dim bAllowToCreateHierarchical As Boolean = bookInfo.HierachicalBook
                ' If the hierarchical book is an exclusive document buk of the folder do not show additional list
                If bookInfo.HierarchicalExclusiveDocumentBook Then
                    ' For an exclusive hierarchical document book, the selector appears unless the
                    ' single selected item sits directly in the folder book.
                    If AllowToAddHierarchicalSelector() Then
                        bAllowToCreateHierarchical = True
                    Else
                        ' Cancel save and Open action, do not show additional list
                        bAllowToCreateHierarchical = False
                    End If
                End If

                If bAllowToCreateHierarchical Then
                    ' The default book of the property sheet is a hierarchical book
                    Form.PreserveData = True

                    ToggleHierarchicalBookSelector(True, bookInfo.ExclusiveDocumentBookKey, Form.FolderItemKey,
                                                   bookInfo.MandatorySubBook)
                Else
                    Dim oBookInfo As BookInfo = RetrieveBookInfo(Me.SelectedDocumentBookKey, m_htBookItemTypes)

                    ' If it is a hierarchical subbok show the sub level radio list
                    If oBookInfo.HierachicalBook Then
                        ToggleHierarchicalBookSelector(True, Me.SelectedDocumentBookKey, Form.FolderItemKey,
                                                       oBookInfo.MandatorySubBook)
                    Else
                        ToggleHierarchicalBookSelector(False)
                    End If
                End If
            Else
                ToggleHierarchicalBookSelector(bookInfo.HierachicalBook, sBookKey, String.Empty, bookInfo.MandatorySubBook)
            End If

            If ActiveInOutlook Or ActiveInGroupwise Then
                UpdateFieldsByEmail(sBookKey)
            End If

            Form.Visible = True

            ' The check-out box keeps its current visibility only when no mail or shell
            ' integration is active.
            Form.chkCheckOut.Visible = Form.chkCheckOut.Visible AndAlso
                                        (Not ActiveInGroupwise AndAlso
                                        Not ActiveInOutlook AndAlso
                                        Not ActiveInShellIntegration)

        End If
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Returns False only for a single selection whose first row has IT_PARENT_KEY equal to the
    ''' folder book key, ignoring case. Errors such as an empty table are traced, and the method
    ''' then returns True.
    ''' </summary>
    Private Function AllowToAddHierarchicalSelector() As Boolean
        Try
            If oSelectRelItem.MaxOneSelection AndAlso
               oSelectRelItem.SelectedItems IsNot Nothing AndAlso
               oSelectRelItem.SelectedItems.Tables.Count > 0 Then

                Dim sFolderKey As String = ConvertNull(oSelectRelItem.SelectedItems.Tables(0).Rows(0)("IT_PARENT_KEY"))
                ' if it is subfolder of the selected folder return false
                If sFolderKey.Length > 0 AndAlso
                   String.Compare(Form.FolderBooKKey, sFolderKey, True) = 0 Then

                    Return False
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex)
        End Try
        Return True
    End Function

    ''' <summary>
    ''' For a different book, the form shrinks by HeightDifference and moves down by the same
    ''' amount, which keeps its bottom edge fixed. For example, height 400 at Y 50 with a difference
    ''' of 30 becomes height 370 at Y 80. The profile is then reloaded with PreserveData set.
    ''' </summary>
    Public Sub BookSelectionChanged(sender As Object, e As BookSelectionChangedEventArgs)
        Try
            If String.Compare(Form.BookKey, e.BookKey, True) <> 0 Then
                Me.SuspendLayout()
                Form.Height -= e.HeightDifference
                Form.Location = New System.Drawing.Point(Form.Location.X, Form.Location.Y + e.HeightDifference)
                Form.BookKey = e.BookKey
                Form.PreserveData = True
                Form.ItemProfile = Server.GetItemProfile(e.BookKey, False, True)

                Me.ResumeLayout()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex)
        End Try
    End Sub

    Private Sub ToggleHierarchicalBookSelector(bShow As Boolean, Optional sBookKey As String = "", Optional sExclusiveParentFolderKey As String = "", Optional bMandatorySubBook As Boolean = False)
        If bShow Then
            ' When shown, the form starts 10 pixels below the selector and loses as much height as
            ' its top moved. For example, a selector 60 high puts the top at 70, and a form that
            ' was at 0 becomes 70 shorter.
            Dim iTotalPanelHeight As Integer = HierarchicalBookSelector.Height + 10

            Dim iDifferenceInHeight As Integer = iTotalPanelHeight - Form.Top

            Form.Location = New System.Drawing.Point(Form.Location.X, iTotalPanelHeight)
            Form.Height -= iDifferenceInHeight
            HierarchicalBookSelector.Location = New System.Drawing.Point(25, 10)
            HierarchicalBookSelector.Visible = True
            HierarchicalBookSelector.Server = Server
            HierarchicalBookSelector.tltHierarchicalBookSelector.SetToolTip(Me.HierarchicalBookSelector.btnSearchBooks, LoadString("SELECT_SUB_LEVEL"))
            HierarchicalBookSelector.btnSearchBooks.Location = New System.Drawing.Point(Form.HierarchicalSearchPosition, HierarchicalBookSelector.btnSearchBooks.Location.Y)
            HierarchicalBookSelector.ExclusiveParentFolderKey = sExclusiveParentFolderKey
            HierarchicalBookSelector.MandatorySubBook = bMandatorySubBook
            HierarchicalBookSelector.BookKey = sBookKey

            ' The metadata book is looked up for the key passed in, which may be empty.
            Dim bookInfo As BookInfo = RetrieveBookInfo(sBookKey, m_htBookItemTypes)
            HierarchicalBookSelector.MetaDataBookKey = bookInfo.MetaDataBookKey

            ' The handler is removed before it is added, so repeated calls leave exactly one
            ' subscription.
            RemoveHandler HierarchicalBookSelector.SelectedItemChanged, AddressOf BookSelectionChanged
            AddHandler HierarchicalBookSelector.SelectedItemChanged, AddressOf BookSelectionChanged
        Else
            ' When hidden, the form fills the whole save panel again and the selector is cleared.
            Form.Location = New System.Drawing.Point(0, 0)
            Form.Size = New System.Drawing.Size(pnlSaveItem.Width, pnlSaveItem.Height)
            HierarchicalBookSelector.ResetHeight()
            HierarchicalBookSelector.BookKey = String.Empty
            HierarchicalBookSelector.Visible = False
            HierarchicalBookSelector.MandatorySubBook = False
        End If
    End Sub

    Public Property DocumentId() As String
        Get
            Return m_sDocumentId
        End Get
        Set(ByVal value As String)
            m_sDocumentId = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the stored extension. The setter normalizes its input to a leading-dot
    ''' form.
    ''' </summary>
    Public Property Extension() As Object
        Get
            Return m_sExtension
        End Get
        Set(ByVal value As Object)
            'JOIN 11307
            'Extension load from sreg must be checked.
            'Extension should begin with a dot

            Dim sTmpExt As String = CStr(value)

            ' A value with a dot keeps only its upper-cased extension, so "report.docx" gives
            ' ".DOCX". A three-character value without a dot gets a dot and keeps its case, so
            ' "pdf" gives ".pdf". Anything else, including an empty value, gives ".DOC".
            If sTmpExt.IndexOf(".") >= 0 Then
                sTmpExt = Path.GetExtension(sTmpExt).ToUpper()
            Else
                'JOIN 14041 'not ODMA' extension
                If (sTmpExt.Length = 3) Then
                    sTmpExt = "." & sTmpExt
                Else
                    sTmpExt = ".DOC"
                End If
            End If
            m_sExtension = sTmpExt

        End Set
    End Property

    Private Sub frmSaveFile_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        ' A background table load that is still running is aborted when the dialog closes.
        If Not TableLoadThread Is Nothing AndAlso TableLoadThread.IsAlive Then
            TableLoadThread.Abort()
        End If
    End Sub

    Private Sub llblRelogin_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llblRelogin.LinkClicked
        ' Asks the listener to log in again, passing True and the client window handle.
        RaiseEvent DoLogin(True, m_iClientHwnd)
    End Sub

    Private Sub lblUser_VisibleChanged(sender As Object, e As EventArgs) Handles lblUser.VisibleChanged
        ' User changed or wants to change.
        If lblUser.Visible Then
            Try
                ' If reading the login name fails, the label keeps its previous text.
                lblUser.Text = User.LoginName
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Fills the template list for the selected book and sets the merge options. The templates XML
    ''' is cached per book key and fetched again only when the book changes or the cache is empty.
    ''' Any error in parsing or binding is ignored, and the cursor is restored afterwards.
    ''' </summary>
    Private Sub LoadTemplateSettings()
        Dim oDs As DataSet
        Dim oSr As StringReader
        Dim sTemplate As String                 'template location for selected book
        Dim sBookKey As String
        Dim sDefaultTemplate As String
        Dim oDt As DataTable

        Me.Cursor = Cursors.WaitCursor
        btnNext.Enabled = False

        sTemplate = User.UserSetting(CStr(tvBooks.SelectedNode.Tag).TrimEnd & ".MergeWithTemplate")
        ' Val of "0" plus the setting treats a missing value as 0. For example, "1" becomes "01",
        ' which is 1 and selects merge.
        If Val("0" & User.UserSetting("MergeDoc")) > 0 Then
            rdbMerge.Checked = True
        Else
            rdbNoMerge.Checked = True
        End If
        sBookKey = CStr(tvBooks.SelectedNode.Tag).TrimEnd
        ' An exclusive document book takes its templates from the form's book key, not from the
        ' tree node.
        If Form.ExclusiveDocumentBook Then
            sBookKey = Form.BookKey
        End If

        If sBookKey <> m_sXMLTemplatesBookKey OrElse m_sXMLTemplates.Length() = 0 Then
            m_sXMLTemplates = GetTemplates(sBookKey)
            m_sXMLTemplatesBookKey = sBookKey
        End If
        sDefaultTemplate = m_sDefaultTemplate

        Try
            oSr = New StringReader(m_sXMLTemplates)
            oDs = New DataSet
            oDs.ReadXml(oSr)
            If oDs.Tables.Count > 0 Then
                cmbTemplates.DataSource = oDs.Tables("ITEM").DefaultView
            Else
                cmbTemplates.Items.Clear()
                sDefaultTemplate = String.Empty
            End If
            ' Check default template from property
            oDt = oDs.Tables("ITEM")
            CheckDefaultTemplateField(oDt, sDefaultTemplate)
            ' A default template from the form or from earlier calls takes priority over the
            ' per-book template saved in the user settings.
            If sDefaultTemplate <> "" Then
                cmbTemplates.SelectedValue = sDefaultTemplate
            Else
                If sTemplate <> "" Then
                    cmbTemplates.SelectedValue = sTemplate
                End If
            End If
            m_sDefaultTemplate = sDefaultTemplate
            ' The template list is enabled only for merging and only when it has entries.
            If rdbMerge.Checked And cmbTemplates.Items.Count > 0 Then
                cmbTemplates.Enabled = True
            End If

        Catch ex As Exception
        End Try
        Me.Cursor = Cursors.Default
    End Sub
    ''' <summary>
    ''' Replaces sDefaultTemplate with the TEMPLATELOCATION of the row whose TEXT1 equals the form's
    ''' default template name. Quotes are doubled for the filter, so Sales 'A' gives TEXT1 = 'Sales
    ''' ''A'''. No match or an empty location leaves the value unchanged, and errors are logged.
    ''' </summary>
    Private Sub CheckDefaultTemplateField(ByRef dt As DataTable, ByRef sDefaultTemplate As String)
        Dim sTemplName As String
        Dim sTemplate As String
        Dim dr() As DataRow

        Try
            sTemplName = Form.GetDefaultTemplate
            If (sTemplName.Length > 0) Then
                dr = dt.Select("TEXT1 = '" & sTemplName.Replace("'", "''") & "'")
                If (dr.Length > 0) Then
                    sTemplate = ConvertNull(dr(0).Item("TEMPLATELOCATION")).TrimEnd
                    If (sTemplate <> "") Then sDefaultTemplate = sTemplate
                End If
            End If
        Catch ex As Exception
            LogError(ex, "CheckDefaultTemplateField")
        End Try
    End Sub

    Private Sub rdbMerge_CheckedChanged(sender As Object, e As EventArgs) Handles rdbMerge.CheckedChanged
        ' Either merge option keeps the template list enabled only while merging and enables Next
        ' again after it was disabled during loading.
        cmbTemplates.Enabled = rdbMerge.Checked
        btnNext.Enabled = True
    End Sub

    Private Sub rdbNoMerge_CheckedChanged(sender As Object, e As EventArgs) Handles rdbNoMerge.CheckedChanged
        cmbTemplates.Enabled = Not rdbNoMerge.Checked
        btnNext.Enabled = True
    End Sub
End Class
