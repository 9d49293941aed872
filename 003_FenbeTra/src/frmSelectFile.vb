' Runs a wizard in which the user logs in, picks a book from a lazily loaded tree, picks one item
' in that book, and then picks one of its stored files. m_iVisibleStep drives everything.
' StepForward and btnPrev_Click change it, skipping step 3 in both directions, and UpdateWindow
' shows the matching panel and loads that step's data. The host answers DoLogin and
' StartLoginInBackGround by calling LoginDone. After the form hides itself, the caller reads
' Result, BlobKey and FilePicker. Server and User are not stored on the form; they are read and
' written through the current environment object.
Option Strict Off
Option Explicit On
Imports FenbeTra.SelectRelItemControl
Imports FenbeTra.HierarchicalBookSelector


Public Class frmSelectFile

    ''' <summary>
    ''' Current wizard step: 0 is login, 1 is the book tree, 2 is the item grid and 4 is the file
    ''' list. The value 3 only remains after a declined check-out question, while step 2 is still
    ''' showing; Next then moves to 4 and Prev to 2.
    ''' </summary>
    Private m_iVisibleStep As Integer
    Private Const m_iTotalSteps As Integer = 4
    ''' <summary>
    ''' Outcome for the caller after the form hides: 0 for Finish, 1 when the server connection
    ''' fails, 2 for Cancel and 6 for btnComputer.
    ''' </summary>
    Public Result As Integer
    ''' <summary>
    ''' Key of the chosen file. GetBlobs sets it when there is exactly one file; chkBlob_ItemCheck
    ''' and OnSelectedBlobItemChanged set it from a user choice.
    ''' </summary>
    Public BlobKey As String
    ''' <summary>
    ''' Client window handle set through ClientHwnd; it is passed with DoLogin and used by
    ''' ProcessName and the Activated handler.
    ''' </summary>
    Private m_iHwnd As Integer

    ''' <summary>
    ''' Node that ShowBooks or AddNodes marks for preselection; ShowBooks clears it again once the
    ''' tree is built.
    ''' </summary>
    Private m_nSelectedNode As System.Windows.Forms.TreeNode
    ''' <summary>
    ''' Stays False until the constructor has restored the saved window size, so the SizeChanged and
    ''' LocationChanged events raised by that restore are not written back.
    ''' </summary>
    Private m_bComponentsInitialized As Boolean = False
    ''' <summary>
    ''' True when Finish must add BlobKey to the user's check-out list; UpdateWindow resets it each
    ''' time step 4 is entered.
    ''' </summary>
    Private m_bCheckedOut As Boolean = False
    ''' <summary>
    ''' True when the item is not yet checked out and StepForward must check it out on the server at
    ''' Finish.
    ''' </summary>
    Private m_bCheckOutOnFinish As Boolean = False

    ''' <summary>
    ''' StepForward tests lblUser right after raising this, so the wizard only advances if the
    ''' handler has completed the login through LoginDone before returning. bForceUI is True only
    ''' from the relogin link.
    ''' </summary>
    Event DoLogin(ByVal bForceUI As Boolean, ByVal iClientHwnd As Integer)
    ''' <summary>
    ''' Raised once on first activation and again after an environment switch when no user is known
    ''' for the new environment.
    ''' </summary>
    Event StartLoginInBackGround()

    ''' <summary>
    ''' Has the same signature as LoginDone.
    ''' </summary>
    Public Delegate Sub LoginDoneDelegate(ByVal sUserName As String)

    Private m_bActiveInOutlook As Boolean = False
    Private m_bActiveInGroupWise As Boolean = False

    ''' <summary>
    ''' Book info keyed by node Tag, filled by AddNodes through StoreBookInfo and read at step 2
    ''' through RetrieveBookInfo; ShowBooks clears it whenever it rebuilds the tree.
    ''' </summary>
    Private m_htBookItemTypes As New Hashtable
    ''' <summary>
    ''' Root node types that cannot be chosen as a book. Step 1 wraps both sides in pipes before
    ''' searching, so a node tagged "FOLDER" matches "|FOLDER|" and Next stays disabled.
    ''' </summary>
    Private m_sBookTypes As String = "DOCUMENT|FOLDER|LBCATALOG"
    ''' <summary>
    ''' Item type of the chosen book, set at step 2. An empty value falls back to document wording;
    ''' "FOLDER" makes GetBlobs use the folder call and stops the single-file shortcut.
    ''' </summary>
    Private m_sSelectedBookType As String = String.Empty
    ''' <summary>
    ''' Ensures the custom item type images are added to ilsTree at most once per form.
    ''' </summary>
    Private m_bTreeNodeImageLoaded As Boolean = False
    ''' <summary>
    ''' Most recent file picker, replaced on each pass through step 4 and exposed by FilePicker.
    ''' </summary>
    Private m_FilePickerControl As FilePickerControl = Nothing

    'Added to display multiple environment
    Private m_oEnvironment As clsEnvironment

    Private Const CONTROLS_MARGIN As Integer = 6

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        'Change the custom names...
        ReplaceCustomNames(Me)
        SetWindowSize(Me)
        PictureBox2.BringToFront()

        ' The flag is set only after SetWindowSize, so moves and resizes caused by restoring the
        ' saved size are not stored again.
        m_bComponentsInitialized = True

        'Load all available environments into combobox
        LoadEnvironments()

        'Set focus to OK button
        btnNext.Select()
    End Sub


    ''' <summary>
    ''' Add all environment in the registry to combobox 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadEnvironments()
        'Load environment to the combobox
        AddEnvironmentsFromRegistry(cmbEnvironments, lblEnvironment)
        ' The form works on the globally current environment. Server and User read through this
        ' property, so reading them before it is set fails on a null reference.
        Environment = CurrentEnvironment
    End Sub

    Property Environment() As clsEnvironment
        Get
            Return m_oEnvironment
        End Get
        Set(ByVal Value As clsEnvironment)
            m_oEnvironment = Value
        End Set
    End Property

    Public Property Server() As clsServerConn
        Get
            ' The connection belongs to the environment, so replacing it here also replaces it for
            ' every other holder of the same environment object.
            Return Environment.ServerObject
        End Get
        Set(ByVal Value As clsServerConn)
            Environment.ServerObject = Value
        End Set
    End Property

    Private Property User() As clsUser
        Get
            Return Environment.User
        End Get
        Set(ByVal Value As clsUser)
            Environment.User = Value
        End Set
    End Property


    ''' <summary>
    ''' Applies m_iVisibleStep to the form. It loads a step's data only when moving forward or
    ''' staying, then sets titles and button state, and finally shows one panel.
    ''' </summary>
    Private Sub UpdateWindow()
        ' Step shown by the previous call. Because of it, going back does not reload data. For
        ' example, Prev from 4 to 2 gives 2 < 4, so the grid keeps its selection.
        Static iLastStep As Short
        Dim BlobCount As Short
        Dim sSelectedItemKey As String
        Dim sItemType As String = "document"

        RowPicker.m_iSelectCount = 0

        Select Case m_iVisibleStep
            Case 0
                btnNext.Select()
                btnNext.Enabled = True
                lblUser.Text = ""
                'Multiple environment
                If Environments.Count > 1 Then
                    lblEnvironment.Visible = True
                    cmbEnvironments.Visible = True
                Else
                    lblEnvironment.Visible = False
                    cmbEnvironments.Visible = False
                End If
            Case 1
                If m_iVisibleStep >= iLastStep Then
                    ShowBooks()
                End If

                lblTitle.Text = LoadString("docbook")
                lblSubTitle.Text = LoadString("docbooksub")

                tvBooks.TabIndex = 0
                btnNext.TabIndex = 1
                btnPrev.TabIndex = 2

                If Not (tvBooks.SelectedNode Is Nothing) Then
                    ' Next needs a selected node whose Tag is non-empty and not one of
                    ' m_sBookTypes. A personal root tagged "PERSONAL_<user>" therefore counts as a
                    ' book.
                    btnNext.Enabled = tvBooks.SelectedNode.Tag <> "" AndAlso (InStr("|" & m_sBookTypes & "|", "|" & ConvertNull(tvBooks.SelectedNode.Tag) & "|") = 0)
                Else
                    btnNext.Enabled = False
                End If
            Case 2
                Dim sBookKey As String

                ' Assumes a node is selected; step 1 only enables Next when one is, through this
                ' step's check or tvBooks_AfterSelect.
                sBookKey = System.Convert.ToString(tvBooks.SelectedNode.Tag).TrimEnd
                Dim oBookInfo As BookInfo = RetrieveBookInfo(sBookKey, m_htBookItemTypes)
                m_sSelectedBookType = oBookInfo.ItemType

                sItemType = IIf(m_sSelectedBookType.Length > 0, m_sSelectedBookType.ToLower, "document")
                If m_iVisibleStep >= iLastStep Then
                    ' The item grid is only reinitialised for the chosen book when coming forward
                    ' from step 1.
                    oSelectRelItem.InitializeControl(Server, User, sBookKey, m_sSelectedBookType)
                    oSelectRelItem.IsHierarchicalBook = oBookInfo.HierachicalBook
                    oSelectRelItem.MaxOneSelection = True
                    oSelectRelItem.ProcessName = ProcessName
                    ' The check-out box is offered only when the user may check in and out and
                    ' ActiveInOutlook is False; its initial state comes from the user's default.
                    If User.MayCheckInOut And Not ActiveInOutlook Then
                        oSelectRelItem.chkCheckOut.Visible = True
                        oSelectRelItem.chkCheckOut.Checked = User.CheckOutByDefault
                    Else
                        oSelectRelItem.chkCheckOut.Visible = False
                        oSelectRelItem.chkCheckOut.Checked = False
                    End If
                    oSelectRelItem.LoadData()
                End If

                ' Lower-cased type used to build resource keys, falling back to "document" when
                ' the type is empty or has no string. For example, "LBCATALOG" gives the keys
                ' "lbcatalog", "rightlbcatalog" and "albcatalog".
                sItemType = IIf(m_sSelectedBookType.Length > 0, m_sSelectedBookType.ToLower, "document")
                If LoadString(sItemType).Length = 0 Then sItemType = "document"

                lblTitle.Text = LoadString("selectfile_doclist").Replace("%1", LoadString(sItemType))
                lblSubTitle.Text = LoadString("selectfile_doclistsub").Replace("%1", LoadString("right" & sItemType))
                lblSelectDocument.Text = LoadString("selectfile_lblSelectDocument").Replace("%1", LoadString("a" & sItemType))
                Label5.Text = LoadString("selectfile_label5")

                btnNext.TabIndex = 1
                btnPrev.TabIndex = 2

                ' An item may already be selected when returning from step 4, in which case Next
                ' is enabled straight away.
                If oSelectRelItem.SelectedItems.Tables(0).Rows.Count > 0 Then
                    btnNext.Enabled = True
                Else
                    btnNext.Enabled = False
                End If
            Case 4
                Dim iMayCheckInOut As mdlGlobal.CheckInOutStatus

                ' Reset on each entry so a check-out decision from an earlier pass cannot carry
                ' over.
                m_bCheckedOut = False
                m_bCheckOutOnFinish = False
                sSelectedItemKey = oSelectRelItem.Selection.Item(0)
                iMayCheckInOut = Server.MayCheckInOutItem(sSelectedItemKey)

                ' With the box shown and checked, an item checked out by someone else triggers a
                ' question. No returns to step 3 and exits before any panel changes; Yes continues
                ' with both flags False.
                If oSelectRelItem.chkCheckOut.Visible And oSelectRelItem.chkCheckOut.Checked Then
                    If iMayCheckInOut = CheckInOutStatus.checkedOutByOther Then
                        'Document blob is checked out by someone else,
                        'don't allow check in.
                        If MsgBox(LoadString("checkoutques"), MsgBoxStyle.YesNo + MsgBoxStyle.Question, "JOIN Now") = MsgBoxResult.No Then
                            m_iVisibleStep = 3
                            Exit Sub
                        End If
                    Else
                        'Check out the document on Finish if necessary (= not already checked out).
                        If iMayCheckInOut <> CheckInOutStatus.checkedOut Then
                            User.UserSetting("DoCheckOut") = "1"
                            m_bCheckOutOnFinish = True
                        End If
                        m_bCheckedOut = True
                    End If
                Else
                    ' Without a check-out request, the file is still listed at Finish if the item
                    ' is already checked out, and the saved default becomes "0".
                    If iMayCheckInOut = CheckInOutStatus.checkedOut Then
                        m_bCheckedOut = True
                    End If
                    User.UserSetting("DoCheckOut") = "0"
                End If

                chkBlob.Visible = False

                ' Files are fetched only when arriving from step 2, not when Next is pressed again
                ' from the leftover step 3.
                If m_iVisibleStep >= iLastStep Then
                    BlobCount = GetBlobs
                    ' With no files, the step returns to 2 and exits before the panel code, so the
                    ' step 2 panel stays visible.
                    If BlobCount = 0 Then
                        m_iVisibleStep = 2
                        Exit Sub
                    ElseIf BlobCount = 1 AndAlso Not (ActiveInGroupWise Or ActiveInOutlook) AndAlso String.Compare(m_sSelectedBookType, "FOLDER", True) <> 0 Then
                        m_iVisibleStep = 4
                        StepForward()
                    End If
                End If

                lblTitle.Text = LoadString("bloblist")
                lblSubTitle.Text = LoadString("bloblistsub")

                sItemType = IIf(m_sSelectedBookType.Length > 0, m_sSelectedBookType.ToLower, "document")
                If LoadString(sItemType).Length = 0 Then sItemType = "document"

                lblSelectBlob.Text = LoadString("selectfile_lblSelectBlob").Replace("%1", LoadString("the" & sItemType))

                ' Next stays disabled until the picker or chkBlob reports a selection.
                btnNext.Enabled = False
                btnNext.TabIndex = 1
                btnPrev.TabIndex = 2
        End Select


        ' Step 3 has no panel, and pnlWizard doubles as the step 0 panel.
        pnlWizard.Visible = m_iVisibleStep = 0
        pnlStep1.Visible = m_iVisibleStep = 1
        pnlStep2.Visible = m_iVisibleStep = 2
        pnlStep4.Visible = m_iVisibleStep = 4

        btnPrev.Enabled = m_iVisibleStep > 0
        pnlTitle.Visible = m_iVisibleStep > 0
        ' On the last step the Next button reads "finish" and completes the wizard.
        btnNext.Text = LoadString(IIf(m_iVisibleStep = 4, "finish", "next"))

        iLastStep = m_iVisibleStep

        If oSelectRelItem.Visible Then
            oSelectRelItem.CorrectGridSize()
        End If
    End Sub

    Private Sub btnNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNext.Click
        StepForward()
    End Sub

    ''' <summary>
    ''' Moves the wizard one step on, or at step 4 completes it. It handles login and the first
    ''' server connection on the way.
    ''' </summary>
    Private Sub StepForward()
        Try
            Cursor = Cursors.WaitCursor
            ' With no user shown at step 0, login is requested. If no user name appears
            ' afterwards, the wizard stays on step 0.
            If m_iVisibleStep = 0 And lblUser.Text = "" Then
                RaiseEvent DoLogin(False, m_iHwnd)
                If lblUser.Text = "" Then
                    Cursor = Cursors.Arrow
                    Exit Sub
                End If
            End If

            ' The connection is created lazily with the logged-in user's name. If it cannot
            ' connect, the form reports Result 1 and closes.
            If Server Is Nothing Then
                Server = New clsServerConn(False, User.UserName, "", True, Environment, "")
                If Not Server.Connected(True) Then
                    Result = 1
                    Me.Hide()
                    Cursor = Cursors.Arrow
                    Exit Sub
                End If
            End If

            If m_iVisibleStep = 4 Then
                ' Saves the path of the chosen book so that the next ShowBooks can reopen and
                ' select it.
                User.UserSetting("DocumentBook.Open") = GetPath(tvBooks.SelectedNode)
                Result = 0
                If m_bCheckedOut Then
                    ' The key added here is the chosen file key in BlobKey, while the document
                    ' key is the one checked out.
                    If m_bCheckOutOnFinish Then Server.CheckOutDocument(oSelectRelItem.Selection.Item(0))
                    User.AddToCheckOutList(BlobKey)
                End If
                Me.Hide()
            Else
                ' Step 3 is skipped, so 2 becomes 4.
                If m_iVisibleStep = 2 Then
                    m_iVisibleStep += 1
                End If
                m_iVisibleStep = m_iVisibleStep + 1
                UpdateWindow()
            End If
            Cursor = Cursors.Arrow
        Catch ex As Exception
            LogError(ex, "frmSelectFile.StepForward()")
        End Try
    End Sub

    ''' <summary>
    ''' Walks from the node up to its root, putting each parent's Tag in front. For example, node
    ''' "B2" under "B1" under root "DOCUMENT" gives "DOCUMENT|B1|B2". A Nothing node returns
    ''' Nothing.
    ''' </summary>
    Private Function GetPath(ByVal nNode As System.Windows.Forms.TreeNode) As String
        While Not (nNode Is Nothing)
            If GetPath = "" Then
                GetPath = nNode.Tag
            Else
                GetPath = nNode.Tag & "|" & GetPath
            End If
            nNode = nNode.Parent
        End While
    End Function

    Private Sub btnPrev_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrev.Click
        ' Mirrors StepForward by skipping step 3, so 4 goes back to 2. Prev is disabled at step 0
        ' by UpdateWindow.
        If m_iVisibleStep = 4 Then
            m_iVisibleStep -= 1
        End If

        m_iVisibleStep = m_iVisibleStep - 1
        UpdateWindow()
    End Sub

    Private Sub btnComputer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnComputer.Click
        ' Result 6 tells the caller that btnComputer was chosen instead of a stored file.
        Result = 6
        Me.Hide()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Result = 2
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Rebuilds the book tree and reopens the path saved at the last Finish. With On Error Resume
    ''' Next, a failing statement is skipped and the rest still runs.
    ''' </summary>
    Private Sub ShowBooks()
        Dim dsBooks As New Data.DataSet
        Dim SelectedBookKeys As String
        Dim nNode As System.Windows.Forms.TreeNode
        Dim sSelectedBookType As String = String.Empty
        Dim iPos As Integer

        Cursor = Cursors.WaitCursor
        On Error Resume Next
        tvBooks.Nodes.Clear()
        tvBooks.BeginUpdate()
        m_htBookItemTypes.Clear()

        'Get selected book from user settings.
        SelectedBookKeys = User.UserSetting("DocumentBook.Open")

        ' The first path segment is the root type to reopen. For example, "FOLDER|K1|K2" gives
        ' "FOLDER", and a path without "|" is used whole.
        If SelectedBookKeys.Length > 0 Then
            iPos = SelectedBookKeys.IndexOf("|")
            sSelectedBookType = IIf(iPos > 0, SelectedBookKeys.Substring(0, iPos), SelectedBookKeys.Substring(0))
        End If

        m_nSelectedNode = Nothing
        ' The personal root comes first and is the default selection; AddNodes can override it
        ' with the saved book.
        If Server.HasPersonalBooks Then
            nNode = CreateRootNode("PERSONAL", "")
            If Not (nNode Is Nothing) Then tvBooks.Nodes.Add(nNode)
            m_nSelectedNode = nNode
        End If

        Dim sItemType, sText As String

        ' With custom item types there is one root per valid root type. A FOLDER row is appended
        ' if missing, but its root is only created when the server offers GetFolderBlobItems.
        If Server.CustomItemTypeAllowed Then
            If Not m_bTreeNodeImageLoaded Then
                LoadCustomItemTypeImages(ilsTree, Server)
            End If
            m_bTreeNodeImageLoaded = True

            Dim dtItemtype As Data.DataTable = Server.GetValidRootItemTypesAsDataTable(False)

            If Not dtItemtype Is Nothing Then
                Dim dv As New Data.DataView(dtItemtype, "ITEM_KEY='FOLDER'", String.Empty, DataViewRowState.CurrentRows)
                If dv.Count = 0 Then
                    Dim folder As Data.DataRow = dtItemtype.NewRow()
                    folder.Item("ITEM_KEY") = "FOLDER"
                    dtItemtype.Rows.Add(folder)
                End If

                For Each row As Data.DataRow In dtItemtype.Rows
                    nNode = Nothing
                    sItemType = ConvertNull(row.Item("ITEM_KEY")).Trim
                    sText = ConvertNull(row.Item("DESCRIPTION")).Trim

                    If String.Compare(sItemType, "FOLDER", True) = 0 Then
                        If Server.IsMethodAvailable("GetFolderBlobItems") Then
                            nNode = CreateRootNode(sItemType, sText)
                        End If
                    Else
                        nNode = CreateRootNode(sItemType, sText)
                    End If

                    If Not (nNode Is Nothing) Then
                        ' Only the root of the saved type is expanded at once. The others get a
                        ' blank placeholder child, which shows the expander and makes
                        ' tvBooks_BeforeExpand load them on demand.
                        If sSelectedBookType.Length > 0 AndAlso String.Compare(sSelectedBookType, sItemType, True) = 0 Then
                            AddNodes(sItemType, nNode.Nodes, SelectedBookKeys)
                        Else
                            'Create a DummyNode
                            nNode.Nodes.Add("")
                        End If

                        tvBooks.Nodes.Add(nNode)
                    End If
                Next
            End If
        Else
            ' Without custom types, document books are loaded straight into the top level, already
            ' expanded along the saved path.
            AddNodes("DOCUMENT", tvBooks.Nodes, SelectedBookKeys)
        End If

        If Not (m_nSelectedNode Is Nothing) Then
            tvBooks.SelectedNode = m_nSelectedNode
            tvBooks.Select()
        End If
        m_nSelectedNode = Nothing

        tvBooks.EndUpdate()
        ' Lets the tree finish painting before the selected node is scrolled into view.
        Application.DoEvents()
        If Not (tvBooks.SelectedNode Is Nothing) Then tvBooks.SelectedNode.EnsureVisible()

        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Loads the files of the selected item and returns how many there are; 0 on any exception.
    ''' Folders use the folder call and always get a picker. Other items are read from an XML
    ''' string, and a single file outside both hosts is taken directly into BlobKey.
    ''' </summary>
    Private Function GetBlobs() As Integer
        Dim dsBlobs As New DataSet
        Dim sBlobs As String
        Dim dtBlobs As New DataTable
        Dim ctlFilePicker As FilePickerControl

        Try

            GetBlobs = 0

            If String.Compare(m_sSelectedBookType, "FOLDER", True) = 0 Then
                ' For folders, the count comes from the picker itself, so no picker means 0 and
                ' the no-files message.
                dsBlobs = Server.GetFolderBlobItems(oSelectRelItem.Selection.Item(0), ProcessName)
                If Not dsBlobs Is Nothing AndAlso dsBlobs.Tables.Count > 0 Then
                    ctlFilePicker = AddFilePickerControl(pnlStep4, "ctlFilePicker", dsBlobs)
                    If Not ctlFilePicker Is Nothing Then
                        GetBlobs = ctlFilePicker.TotalBlobItems
                    End If
                End If
                If GetBlobs = 0 Then
                    MsgBox(LoadString("nofiles"), MsgBoxStyle.Information, "JOIN Now")
                End If
            Else
                sBlobs = Server.GetBlobItems(oSelectRelItem.Selection.Item(0), ProcessName)
                Dim srBlobs As New System.IO.StringReader(sBlobs)
                ' The XML must produce an ITEM table. Otherwise the later use of Tables("ITEM")
                ' throws, which is logged, and 0 is returned.
                dsBlobs.ReadXml(srBlobs)

                If dsBlobs.Tables.Count > 0 Then

                    If mdlFormsGlobal.AllowFileNameOverwrite Then
                        dtBlobs = dsBlobs.Tables("ITEM")
                    Else
                        ' Unless overwriting file names is allowed, rows whose BOL1 is neither '0'
                        ' nor empty are deleted and committed, so the count and the picker only
                        ' see the remaining rows.
                        If dsBlobs.Tables("ITEM").Columns.Contains("BOL1") Then
                            dsBlobs.Tables("ITEM").DefaultView.RowFilter = "BOL1='0' OR BOL1 IS NULL"
                            For Each rowExcluded As DataRow In dsBlobs.Tables("ITEM").Select("NOT (BOL1='0' OR BOL1 IS NULL)")
                                rowExcluded.Delete()
                            Next
                            dsBlobs.Tables("ITEM").AcceptChanges()
                        End If
                        ' DefaultView.Table is the ITEM table itself, so dtBlobs.DataSet below is
                        ' dsBlobs.
                        dtBlobs = dsBlobs.Tables("ITEM").DefaultView.Table
                    End If

                    GetBlobs = dsBlobs.Tables("ITEM").Rows.Count

                    If GetBlobs = 1 And Not ActiveInOutlook And Not ActiveInGroupWise Then
                        BlobKey = dsBlobs.Tables("ITEM").Rows(0).Item("ITEM_KEY")
                    Else
                        ctlFilePicker = AddFilePickerControl(pnlStep4, "ctlFilePicker", dtBlobs.DataSet)
                    End If
                End If
            End If
        Catch ex As Exception
            LogError(ex, "frmSelectFile.GetBlobs()")
            GetBlobs = 0
        End Try

    End Function

    Private Sub frmSelectFile_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
    End Sub

    Private Sub llblRelogin_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llblRelogin.LinkClicked
        ' Forces the login UI for a different user. The tree is cleared so no books from the
        ' previous login remain.
        tvBooks.Nodes.Clear()
        RaiseEvent DoLogin(True, m_iHwnd)
    End Sub

    Private Sub lblUser_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblUser.VisibleChanged
        If lblUser.Visible Then
            Try
                ' Any failure here, for example no User yet for the environment, leaves the label
                ' unchanged.
                lblUser.Text = User.LoginName
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Makes the checked list act as a single choice, with BlobKey following the checked entry. The
    ''' static flag ignores the ItemCheck events raised by its own SetItemChecked calls.
    ''' </summary>
    Private Sub chkBlob_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles chkBlob.ItemCheck
        Static bReEntrant As Boolean
        Dim ix As Integer

        If bReEntrant Then Exit Sub
        bReEntrant = True

        If e.NewValue = CheckState.Checked Then
            BlobKey = ""
            For ix = 0 To chkBlob.Items.Count - 1
                If ix <> e.Index Then
                    If chkBlob.GetItemChecked(ix) And ix <> e.Index Then
                        chkBlob.SetItemChecked(ix, False)
                    End If
                Else
                    BlobKey = chkBlob.SelectedValue
                End If
            Next
        Else
            BlobKey = ""
        End If

        BlobKey = BlobKey.TrimEnd
        btnNext.Enabled = BlobKey <> ""
        bReEntrant = False
    End Sub

#Region "Events"

    Public Sub oSelectRelItem_GridRowSelected(ByVal sender As Object, ByVal e As GridRowSelectionEventArgs) Handles oSelectRelItem.OnGridRowSelected
        ' Next follows whether the grid currently has any selected keys.
        btnNext.Enabled = e.SelectedKeys.Count > 0
    End Sub

    Public WriteOnly Property ClientHwnd() As Integer
        Set(ByVal Value As Integer)
            m_iHwnd = Value
        End Set
    End Property

    ''' <summary>
    ''' The process name is cached per form after the first non-empty result, so ClientHwnd must be
    ''' set before the first read. It is found first from the client handle and otherwise from the
    ''' current process, read under an asserted unrestricted permission. An empty result is looked
    ''' up again on the next read.
    ''' </summary>
    Public ReadOnly Property ProcessName() As String
        Get
            Static sProcessName As String
            Try
                If sProcessName = "" Then
                    'Used for editor slot
                    sProcessName = mdlGlobal.DornenoGetHwndProcessName(m_iHwnd)
                    If sProcessName = "" Then
                        Dim Permission As New System.Security.Permissions.SecurityPermission(Security.Permissions.PermissionState.Unrestricted)
                        Permission.Assert()
                        sProcessName = System.Diagnostics.Process.GetCurrentProcess.ProcessName
                        Permission.RevertAssert()
                    End If
                End If
                ProcessName = sProcessName
            Catch ex As Exception
                LogError(ex, "ProcessName")
                ProcessName = ""
            End Try
        End Get
    End Property


    ''' <summary>
    ''' Called by the host when a login finishes. It creates a User only if the environment has
    ''' none, shows the login name and tells an existing connection about the user.
    ''' </summary>
    Public Sub LoginDone(ByVal sUserName As String)
        If User Is Nothing Then
            User = New clsUser(sUserName, Environment)
        End If

        lblUser.Text = User.LoginName

        If Not (Server Is Nothing) Then
            Server.SetUser(sUserName)
        End If
    End Sub

    Private Sub frmSelectFile_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Runs only on the first activation of this form.
        Static bCalled As Boolean
        If bCalled Then Exit Sub

        bCalled = True
        If m_iVisibleStep = 0 And lblUser.Text = "" Then
            Application.DoEvents()
            RaiseEvent StartLoginInBackGround()
        End If

        ' Both conditions are evaluated for the client handle. When both hold, the btnComputer
        ' option and its step label are hidden.
        If m_iVisibleStep = 0 AndAlso (HasDornenoButtons() And IsWordHwnd(m_iHwnd)) Then
            btnComputer.Visible = False
            lblStep11.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Replaces a blank placeholder child with the real children of the expanding node, loaded by
    ''' its Tag without auto-expansion.
    ''' </summary>
    Private Sub tvBooks_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles tvBooks.BeforeExpand
        Dim nNode As System.Windows.Forms.TreeNode = e.Node

        If HasDummyNode(nNode) Then
            e.Node.Nodes.Clear()
            tvBooks.BeginUpdate()
            AddNodes(e.Node.Tag, e.Node.Nodes, "")
            tvBooks.EndUpdate()
        End If
    End Sub

    ''' <summary>
    ''' Adds the child books of sParentKey, records their info and images, and handles placeholders
    ''' and the saved path. A book whose key appears in sAutoExpandKeys is filled recursively;
    ''' otherwise a book with an odd BOOKPROPERTY gets a placeholder child.
    ''' </summary>
    Private Sub AddNodes(ByVal sParentKey As String, ByRef Nodes As System.Windows.Forms.TreeNodeCollection, Optional ByVal sAutoExpandKeys As String = "")
        Dim dsBooks As Data.DataSet
        Dim drBooks As Data.DataRow
        Dim nNode As System.Windows.Forms.TreeNode
        Dim sItemTypeKey2 As String

        dsBooks = Server.GetBooks(sParentKey, "CONTAINER", "R")

        If Not dsBooks Is Nothing AndAlso dsBooks.Tables.Count > 0 Then

            For Each drBooks In dsBooks.Tables(0).Select
                nNode = New System.Windows.Forms.TreeNode
                nNode.Text = ConvertNull(drBooks.Item("TEXT1")).TrimEnd
                nNode.Tag = ConvertNull(drBooks.Item("ITEM_KEY")).TrimEnd
                sItemTypeKey2 = ConvertNull(drBooks.Item("ITEMTYPE_KEY2")).TrimEnd
                StoreBookInfo(nNode.Tag, drBooks, m_htBookItemTypes)

                '--- Set image for selected and non selected state
                nNode.ImageIndex = BookTypeImageIndex(sItemTypeKey2, False)
                nNode.SelectedImageIndex = BookTypeImageIndex(sItemTypeKey2, True)

                'Als het boek tot de te expanden boeken behoord
                If sAutoExpandKeys.Length > 0 AndAlso InStr("|" & sAutoExpandKeys & "|", "|" & nNode.Tag & "|") > 0 Then
                    AddNodes(nNode.Tag, nNode.Nodes, sAutoExpandKeys)
                ElseIf drBooks.Item("BOOKPROPERTY") Mod 2 = 1 Then
                    nNode.Nodes.Add("")

                End If

                Nodes.Add(nNode)

                ' The book whose key ends the saved path becomes the selection. With
                ' "DOCUMENT|B1|B2", B1 is expanded and B2 is selected.
                If ("|" & sAutoExpandKeys).EndsWith("|" & nNode.Tag) Then
                    m_nSelectedNode = nNode
                End If
            Next

        End If
    End Sub

    ''' <summary>
    ''' A blank first child marks a placeholder. A node without children makes Nodes(0) throw, which
    ''' counts as no placeholder.
    ''' </summary>
    Private Function HasDummyNode(ByRef nNode As System.Windows.Forms.TreeNode) As Boolean
        Try
            If nNode.Nodes(0).Text = "" Then
                HasDummyNode = True
            End If
        Catch ex As Exception
            ' If nNode has no childnodes then ignore.
            HasDummyNode = False
        End Try
    End Function

    Private Sub tvBooks_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvBooks.AfterSelect
        If Server.CustomItemTypeAllowed Then
            ' With custom types, nodes whose Tag is listed in the server's pipe-delimited root
            ' types cannot be chosen. Without custom types every node can.
            If Server.RootItemTypes.IndexOf("|" & System.Convert.ToString(e.Node.Tag) & "|") < 0 Then
                btnNext.Enabled = True
            Else
                btnNext.Enabled = False
            End If
        Else
            btnNext.Enabled = True
        End If
    End Sub

    Private Sub frmSelectFile_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        ' Saves the window size and position each time they change after construction.
        If m_bComponentsInitialized Then StoreWindowSize(Me)
    End Sub

    Private Sub frmSelectFile_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LocationChanged
        If m_bComponentsInitialized Then StoreWindowSize(Me)
    End Sub

    'Activate CheckOut Tick-box when not active in Outlook
    Public Property ActiveInOutlook() As Boolean
        Get
            ActiveInOutlook = m_bActiveInOutlook
        End Get
        Set(ByVal Value As Boolean)
            m_bActiveInOutlook = Value
        End Set
    End Property

    Public Property ActiveInGroupWise() As Boolean
        Get
            ActiveInGroupWise = m_bActiveInGroupWise
        End Get
        Set(ByVal Value As Boolean)
            m_bActiveInGroupWise = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the image index for a book type, or 1 for unknown types. A Nothing type makes
    ''' ToUpper throw; that is logged and 1 is returned.
    ''' </summary>
    Private Function BookTypeImageIndex(ByVal sItemType As String, ByVal bSelectedIndex As Boolean) As Integer
        BookTypeImageIndex = 1

        Try
            Select Case sItemType.ToUpper
                Case "PERSONAL"
                    BookTypeImageIndex = IIf(bSelectedIndex, 2, 0)
                Case "DOCUMENT"
                    BookTypeImageIndex = IIf(bSelectedIndex, 2, 1)
                Case "FOLDER"
                    BookTypeImageIndex = IIf(bSelectedIndex, 4, 3)
                Case "LBCATALOG"
                    BookTypeImageIndex = IIf(bSelectedIndex, 6, 5)
            End Select
        Catch ex As Exception
            ' BookTypes other than the standard ones can cause an exception here
            ' Therefore exceptions are catched and logged.
            LogError(ex, "BookTypeImageIndex")
        End Try
    End Function

    ''' <summary>
    ''' Builds a root node whose Tag is the type itself, or "PERSONAL_" followed by the user name
    ''' for the personal root (user "u1" gives "PERSONAL_u1"). It returns Nothing for an empty type
    ''' or on failure. The text is the given description or the resource "&lt;type&gt;book".
    ''' </summary>
    Private Function CreateRootNode(ByVal sBookType As String, Optional ByVal sText As String = "") As TreeNode
        Dim nNode As System.Windows.Forms.TreeNode


        CreateRootNode = Nothing

        Try
            If sBookType.Length > 0 Then
                nNode = New System.Windows.Forms.TreeNode()
                CreateRootNode = nNode
                If sText.Length > 0 Then
                    nNode.Text = sText
                Else
                    nNode.Text = LoadString(sBookType.ToLower & "book")
                End If

                nNode.ImageIndex = BookTypeImageIndex(sBookType, False)
                nNode.SelectedImageIndex = BookTypeImageIndex(sBookType, True)
                nNode.Tag = sBookType & IIf(String.Compare(sBookType, "PERSONAL", True) = 0, "_" & User.UserName, "")
            End If
        Catch ex As Exception
            LogError(ex, "CreateRootNode")
        End Try
    End Function

    Private Sub OnSelectedBlobItemChanged(ByVal sender As FilePickerControl, ByVal sItemKey As String)
        Try
            ' An empty key from the picker disables Next and leaves BlobKey as it was.
            If sItemKey.Length > 0 Then
                BlobKey = sItemKey.TrimEnd
                btnNext.Enabled = True
            Else
                btnNext.Enabled = False
            End If
        Catch ex As Exception
            LogError(ex, "OnSelectedBlobItemChanged")
        End Try
    End Sub

    ''' <summary>
    ''' Removes and disposes every child of frmCtl whose name matches sControlId, ignoring case, so
    ''' the picker from a previous pass is dropped.
    ''' </summary>
    Private Sub RemoveControl(ByRef frmCtl As Control, ByVal sControlId As String)
        Try
            If sControlId.Length = 0 Then Exit Sub

            For Each ctl As Control In frmCtl.Controls
                If String.Compare(ctl.Name, sControlId, True) = 0 Then
                    frmCtl.Controls.Remove(ctl)
                    ctl.Dispose()
                End If
            Next
        Catch ex As Exception
            LogError(ex, "RemoveControl")
        End Try
    End Sub

    ''' <summary>
    ''' Puts a new file picker exactly where chkBlob sits, with the same position, size and anchors.
    ''' It connects the picker's selection and check events to Next and replaces any control with
    ''' the same name. It returns Nothing when sControlId is empty or on failure.
    ''' </summary>
    Private Function AddFilePickerControl(ByRef ctlContainer As Control, ByVal sControlId As String, ByVal dsDataSource As DataSet) As FilePickerControl
        Dim ctlPicker As FilePickerControl

        Try
            If sControlId.Length = 0 Then Exit Function

            ctlPicker = New FilePickerControl()
            AddFilePickerControl = ctlPicker
            ctlPicker.Name = sControlId
            ctlPicker.ItemKey = oSelectRelItem.Selection.Item(0)
            ctlPicker.Process = ProcessName
            ctlPicker.DataSource = dsDataSource
            ctlPicker.ItemType = m_sSelectedBookType
            ctlPicker.Server = Server
            ctlPicker.Top = chkBlob.Top
            ctlPicker.TabStop = True
            ctlPicker.Left = chkBlob.Left
            ctlPicker.Width = chkBlob.Width
            chkBlob.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Bottom
            ctlPicker.Anchor = chkBlob.Anchor
            ctlPicker.Height = chkBlob.Height
            ctlPicker.SetLayout()
            AddHandler ctlPicker.SelectedItemChanged, New FilePickerControl.SelectedItemChangedEventHandler(AddressOf OnSelectedBlobItemChanged)
            AddHandler ctlPicker.CheckStateChanged, New FilePickerControl.CheckStateChangedEventHandler(AddressOf OnCheckStateChanged)
            RemoveControl(ctlContainer, sControlId)
            ctlContainer.Controls.Add(ctlPicker)

            'Store an instance of a FilePickerControl type
            m_FilePickerControl = ctlPicker
        Catch ex As Exception
            LogError(ex, "AddFilePickerControl")
        End Try
    End Function

    Private Sub OnCheckStateChanged(ByVal checkState As Boolean)
        ' A checked file enables Next and an unchecked one disables it.
        If checkState Then
            btnNext.Enabled = True
        Else
            btnNext.Enabled = False
        End If
    End Sub

    Public ReadOnly Property FilePicker() As FilePickerControl
        Get
            Return m_FilePickerControl
        End Get
    End Property

    Private Sub tvBooks_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles tvBooks.Resize
        tvBooks.Update()
    End Sub

#End Region

#Region "Identify Environtment"
    Private Sub cmbEnvironments_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbEnvironments.SelectedIndexChanged
        ' Switching environments makes the chosen one current. It shows that environment's user if
        ' one exists, and otherwise starts a background login.
        Try
            If sender.SelectedIndex <> -1 Then
                'Get environment on selected index
                Environment = sender.SelectedItem
                CurrentEnvironment = Environment()

                ' When the document folder is close, user in the treenode set to nothing
                lblUser.Text = String.Empty
                If Not User Is Nothing Then
                    lblUser.Text = User.LoginName
                End If

                'Start login process for user
                If lblUser.Text = "" Then
                    Application.DoEvents()
                    RaiseEvent StartLoginInBackGround()
                End If
                CurrentEnvironment.MergeDoc = Environment.MergeDoc
            End If
        Catch ex As Exception
            Trace.WriteLine(ex)
        End Try
    End Sub

#End Region


End Class
