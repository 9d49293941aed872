' Lets the user pick related items from a book chosen in a combo box. The item kind depends on
' Field: addresses or contacts, folders, another item type, or the custom item type of FormField.
' The caller sets Server, User, Field and related properties, then shows the form. Load calls
' LoadBooks, which binds the book list, picks a default book and drives
' cmbBooks_SelectedValueChanged. That handler saves per-kind user settings, configures the hosted
' oSelectRelItem control and makes it load data. The control's row-selection event keeps the label
' and OK button current, and OK copies the control's selection, folder tabs and path back into
' this form's properties.
Option Explicit On 

Imports System.IO
Imports System.Text
Imports C1.Win.C1TrueDBGrid
Imports FenbeTra.mdlGlobal
Imports FenbeTra.mdlFormsGlobal

Public Class frmSelectRelItem
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Set only at the end of the constructor, so move and resize events raised by
    ''' InitializeComponent and SetWindowSize do not write the window size back.
    ''' </summary>
    Private m_bComponentsInitialized As Boolean = False
#Region "Declarations"
    Public Server As clsServerConn
    ''' <summary>
    ''' Chooses the book source: "COMPANY" gives address books, "TEXT2" gives folder books, and any
    ''' other non-empty value gives books of that item type in upper case. When empty, the custom
    ''' item type of FormField is used.
    ''' </summary>
    Public Field As String
    Public FormField As FormFieldControl = Nothing      'Only is filled when a relation from tab is handled
    Public User As clsUser
    Public DefaultFolderBookKey As String
#End Region
#Region "Private"
    Private m_DbType As DornenoDbType
    ''' <summary>
    ''' Keys of the selected items. The Selection setter and btnOK_Click replace this list, and it
    ''' is handed to the control again on every book change.
    ''' </summary>
    Private m_sSelectedKeys As New ArrayList
    ''' <summary>
    ''' True while the combo box is being bound, so SelectedValueChanged events raised by the
    ''' binding itself are ignored.
    ''' </summary>
    Private m_bLoadingDataSource As Boolean
    Private m_bMaxOneSelection As Boolean
    ''' <summary>
    ''' Position of the "CONTACTS" row in the book drop-down, or -1. Rows at or after this position
    ''' are treated as contact books.
    ''' </summary>
    Private m_iContactIndexInBookDropDown As Short
    Private sLastItemKey As String

    Private m_sSelectedFolderTabsKeys As New ArrayList
    Private m_saFolderTabs() As String = {}
    ''' <summary>
    ''' Together with the strict-filter and hierarchical arrays, this holds one flag per book row,
    ''' in the same order as the combo box rows. LoadBooks sizes all three.
    ''' </summary>
    Private m_bLargeBooks() As Boolean
    Private m_bUseStrictFilterCondition() As Boolean
    Private m_alCurrentFilteredSelectedKeys As New ArrayList

    Private m_bExecuteFilterEvent As Boolean = True

    Private m_sFilterCheckboxPrevValue As String = String.Empty
    Private m_htBooleanPrevValue As New Hashtable
    Private m_bIsSelectionList As Boolean = False
    ''' <summary>
    ''' Count taken when Selection is assigned. It keeps OK enabled even after the user removes
    ''' every preselected item.
    ''' </summary>
    Private m_iInitialSelectionCount As Integer = 0
    Private m_bHierarchicalBooks() As Boolean
    Private m_sHierarchicalSubBooks As Hashtable
    Private m_sSelectedBooks As ArrayList
    Private m_bHasChildBooks As Boolean
    Private m_sLastSelectedBook As String = String.Empty
    Private m_htInputMaskFields As New Hashtable
    Private m_bActiveInOfficeLink As Boolean = False
    ''' <summary>
    ''' Book key to integer rights, taken from the RIGHTS column and read when deciding whether a
    ''' new item may be created.
    ''' </summary>
    Private m_htBookRights As New Hashtable
    ''' <summary>
    ''' Once a new-item placeholder has been added, later book changes no longer re-enable the
    ''' create button.
    ''' </summary>
    Private m_bCreateNewButtonClicked As Boolean = False
    Private m_sSelectedHierarchicalBookPath As String = String.Empty
    Private m_sHierarchicalRootBookToSearch As String = String.Empty
    Private m_sMetaDataBooKey As String = String.Empty
    Private m_sExclusiveParentFolderKey As String = String.Empty


#End Region
#Region "New"
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        'Set the dialog metrics for best position
        Call SetWindowSize(Me)
        ReplaceCustomNames(Me)

        m_bComponentsInitialized = True
    End Sub
#End Region


#Region "public properties"
    Public Property MetaDataBookKey() As String
        Get
            ' Normalizes Nothing to an empty string, so callers can test the length without a null
            ' check.
            If m_sMetaDataBooKey Is Nothing Then
                m_sMetaDataBooKey = String.Empty
            End If
            Return m_sMetaDataBooKey
        End Get
        Set(ByVal Value As String)
            m_sMetaDataBooKey = Value
        End Set
    End Property

    Public Property SelectedHierarchicalBookPath() As String
        Get
            Return m_sSelectedHierarchicalBookPath
        End Get
        Set(ByVal Value As String)
            m_sSelectedHierarchicalBookPath = Value
        End Set
    End Property
#End Region

#Region "Properties to be used when searching in hierarchical books (PA.4186 6.1)"

    ''' <summary>
    ''' The setter lays out and runs the search immediately. Server, MetaDataBookKey and
    ''' ExclusiveParentFolderKey must therefore already be set before this property is assigned.
    ''' </summary>
    Public Property HierarchicalRootBookToSearch() As String
        Get
            Return m_sHierarchicalRootBookToSearch
        End Get
        Set(ByVal Value As String)
            m_sHierarchicalRootBookToSearch = Value
            SetHierarchicalBookSearchLayout()
        End Set
    End Property

    ''' <summary>
    ''' Hides the book picker in every case. With a non-empty root it configures the control for a
    ''' single selection of "CONTAINER" items, including sub books, and starts the search.
    ''' Exceptions are only traced.
    ''' </summary>
    Private Sub SetHierarchicalBookSearchLayout()
        Try
            'Code added for Task 14291
            cmbBooks.Visible = False
            btnColExp.Visible = False
            lblBook.Visible = False

            If Not IsNullOrEmpty(HierarchicalRootBookToSearch) Then
                oSelectRelItem.Server = Server
                oSelectRelItem.MaxOneSelection = True ' can only select one.
                oSelectRelItem.MetaDataBooKKey = MetaDataBookKey
                oSelectRelItem.ItemTypeKey = "CONTAINER"

                oSelectRelItem.SearchSubBooks = True

                oSelectRelItem.ExclusiveParentFolderKey = ExclusiveParentFolderKey

                'This should be enough to do the search, we pass the other values from the code behind.
                oSelectRelItem.IsHierarchicalBook = True
                oSelectRelItem.ExecuteHierarchicalBookSearch(HierarchicalRootBookToSearch)
                oSelectRelItem.Focus()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex)
        End Try
    End Sub
#End Region

#Region "Formload handler"
    Private Sub frmSelectRelItem_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Without a Server nothing is configured, but the label and create button below are
            ' still updated.
            If Not Server Is Nothing Then
                m_DbType = Server.DatabaseType

                'PA.4031
                'The paging is implemented in SelectRelItemControl
                AddHandler oSelectRelItem.OnGridRowSelected, AddressOf oSelectRelItem_GridRowSelected

                If Field = "COMPANY" Then
                    ' The address/contact checkbox only appears when the server offers the profile
                    ' method. It starts checked only when the config value is exactly "1".
                    If Server.IsMethodAvailable("GetAddressContactProfile") Then
                        chkAddressContact.Visible = True
                        If String.Compare(DornenoConfig("AddressContactLookup", "0"), "1") = 0 Then
                            chkAddressContact.Checked = True
                        End If
                    Else
                        chkAddressContact.Checked = False
                    End If
                End If

                LoadBooks()
                If Not Field = "COMPANY" Then
                Else

                    ' Recomputed after LoadBooks, because the contacts row position is only known
                    ' once the books are bound.
                    chkAddressContact.Enabled = Not (SelectedBookIndex >= m_iContactIndexInBookDropDown And m_iContactIndexInBookDropDown <> -1) AndAlso Not Server.ExternalBookList.IndexOf(SelectedBookIndex) <> -1
                End If

                Dim sText As String = String.Empty
                ' Fills the "%1" in the window title, for example with the localized "folders"
                ' text when Field is "TEXT2".
                If Not FormField Is Nothing AndAlso mdlFormsGlobal.IsCustomItemType(FormField.TableChildType) Then
                    sText = FormField.GetCustomItemTypeString(FormField.TableChildType, True)
                ElseIf Field = "COMPANY" Then
                    sText = LoadString("addresses")
                ElseIf Field = "TEXT2" Then
                    sText = LoadString("folders")
                ElseIf Not String.IsNullOrEmpty(Field) Then
                    sText = LoadString(Field.ToLower)
                End If
                Text = Text.Replace("%1", sText)
            End If

            UpdateSelectedLabel(oSelectRelItem.Selection.Count)
            ' The create button is offered only for folder selection, in single-selection mode,
            ' and only while the ActiveInOfficeLink flag is set.
            btnCreateNewItem.Visible = Field = "TEXT2" And ActiveInOfficeLink And MaxOneSelection

        Catch ex As Exception
            LogError(ex, "frmSelectRelItem.frmSelectRelItem_Load()")
        End Try
    End Sub
#End Region
#Region "oSelectRelItem_GridRowSelected handler"

    ''' <summary>
    ''' Uses the key count reported by the control, because this form's Selection is only
    ''' overwritten from the control when OK is pressed.
    ''' </summary>
    Public Sub oSelectRelItem_GridRowSelected(ByVal sender As Object, ByVal e As GridRowSelectionEventArgs)
        Dim iCount As Integer
        iCount = e.SelectedKeys.Count
        Call UpdateSelectedLabel(iCount)
        Call UpdateOKButton(iCount)
    End Sub
#End Region
#Region "LoadBooks"
    ''' <summary>
    ''' Picks the books XML and the user's default book key from Field. DefaultFolderBookKey
    ''' overrides the default only in the generic item-type branch. Custom item type books are
    ''' fetched only when the type appears in Server.RootItemTypes, matched as "|type|".
    ''' </summary>
    Private Sub LoadBooks()
        Try
            Dim sBooksXML, sDefBookKey As String
            Dim oData As DataSet
            sBooksXML = ""

            If Field = "COMPANY" Then
                sBooksXML = Server.GetAddressBooks
                sDefBookKey = User.UserSetting("ADDRESSBook")
            ElseIf Field = "TEXT2" Then
                sBooksXML = Server.GetFolderBooks
                sDefBookKey = User.UserSetting("FOLDERBook")
            ElseIf Not String.IsNullOrEmpty(Field) Then
                'GetBooksAsXML returns all books including archived books. not deleted books.
                sBooksXML = Server.GetBooksAsXML(Field.ToUpper, "R")
                sDefBookKey = User.UserSetting(Field.ToUpper & "Book")

                If DefaultFolderBookKey <> "" Then
                    sDefBookKey = DefaultFolderBookKey
                End If

            ElseIf Not FormField Is Nothing AndAlso FormField.TableChildType.Length > 0 Then
                'Case custom itemtype
                If (Server.RootItemTypes.IndexOf("|" & FormField.TableChildType & "|") >= 0) Then
                    sBooksXML = Server.GetBooksAsXML(FormField.TableChildType, "R")
                End If
            End If

            If Not sBooksXML = "" Then
                Dim oReader As StringReader
                Dim i As Integer
                Dim iBookIndex As Integer = 0
                ' The table and its six string columns are declared first so that ReadXml with
                ' IgnoreSchema reads the BOOK elements into exactly these columns and drops any
                ' other data.
                oData = New DataSet()
                oData.Clear()
                m_bLoadingDataSource = True
                'Add item key 
                oData.Tables.Add("BOOK")    'Add new Table to the DataSet and name it "BOOK".
                oData.Tables("BOOK").Columns.Add("ITEM_KEY", "".GetType)
                oData.Tables("BOOK").Columns.Add("TEXT1", "".GetType)
                oData.Tables("BOOK").Columns.Add("BOL3", "".GetType)
                oData.Tables("BOOK").Columns.Add("BOL4", "".GetType)
                oData.Tables("BOOK").Columns.Add("NUM1", "".GetType)
                oData.Tables("BOOK").Columns.Add("RIGHTS", "".GetType)
                oReader = New StringReader(sBooksXML)
                oData.ReadXml(oReader, XmlReadMode.IgnoreSchema)
                oReader.Close()
                oReader = Nothing
                If oData.Tables(0).Rows.Count > 0 Then
                    ' The three flag arrays are sized to the row count, so a row's position is its
                    ' index everywhere.
                    ReDim m_bLargeBooks(oData.Tables(0).Rows.Count - 1)
                    ReDim m_bUseStrictFilterCondition(oData.Tables(0).Rows.Count - 1)
                    ReDim m_bHierarchicalBooks(oData.Tables(0).Rows.Count - 1)
                    i = 0

                    For Each oDataRow As DataRow In oData.Tables(0).Rows
                        ' A flag is true only for the string "1"; null converts to a non-matching
                        ' value.
                        m_bLargeBooks(i) = ConvertNull(oDataRow.Item("BOL3")) = "1"
                        m_bUseStrictFilterCondition(i) = ConvertNull(oDataRow.Item("BOL4")) = "1"
                        m_bHierarchicalBooks(i) = False
                        If ConvertNull(oDataRow.Item("NUM1")).Length > 0 Then
                            Try
                                Dim iNUM1Value As Integer = Convert.ToInt32(oDataRow.Item("NUM1"))
                                ' Hierarchical when bit &H20 of NUM1 is set. For example, "33"
                                ' gives 33 And 32 = 32, so True, while "16" gives False. A
                                ' non-numeric value is logged and leaves the flag False.
                                m_bHierarchicalBooks(i) = (iNUM1Value And &H20) <> 0 'Code check for Task 14291
                            Catch ex As Exception
                                LogError(ex, "LoadBooks")
                            End Try

                        End If
                        If ConvertNull(oDataRow.Item("RIGHTS")).Length > 0 Then
                            Try
                                ' A repeated ITEM_KEY makes Hashtable.Add throw. The error is
                                ' logged and the first value stays.
                                m_htBookRights.Add(ConvertNull(oDataRow.Item("ITEM_KEY")), Convert.ToInt32(oDataRow.Item("RIGHTS")))
                            Catch ex As Exception
                                LogError(ex, "LoadBooks")
                            End Try

                        End If
                        i = i + 1
                    Next
                End If

                cmbBooks.ValueMember = "ITEM_KEY"
                cmbBooks.DisplayMember = "TEXT1"
                ' Value and display members are set before DataSource. The loading flag is still
                ' True here, so the handler skips any events the binding raises.
                cmbBooks.DataSource = oData.Tables(0)
                m_bLoadingDataSource = False


                If Field = "COMPANY" Then
                    'PA.4162: Disable the Adressen en Contacts checkbox.
                    m_iContactIndexInBookDropDown = -1
                    ' Locates the "CONTACTS" row by key. It stays -1 when there is none.
                    For Each oItem As DataRowView In cmbBooks.Items
                        If oItem("ITEM_KEY") = "CONTACTS" Then
                            m_iContactIndexInBookDropDown = cmbBooks.Items.IndexOf(oItem)
                            Exit For
                        End If
                    Next
                End If

                If Not sDefBookKey = "" Then
                    Dim bFound As Boolean

                    ' iBookIndex counts rows in table order, which is also the combo box order.
                    ' That lets it index both the flag arrays and cmbBooks.
                    For Each oDataRow As DataRow In oData.Tables(0).Select()
                        'Find the bookkey in the books-container and select it.
                        If ConvertNull(oDataRow.Item("ITEM_KEY")).TrimEnd = sDefBookKey Then
                            If m_bHierarchicalBooks(iBookIndex) Then
                                btnColExp.Visible = True
                                If Field = "COMPANY" Then
                                    m_sLastSelectedBook = "ADDRESS"
                                ElseIf Field = "TEXT2" Then
                                    m_sLastSelectedBook = "FOLDER"
                                ElseIf Not String.IsNullOrEmpty(Field) Then
                                    m_sLastSelectedBook = Field.ToUpper
                                End If
                                ' m_sLastSelectedBook first holds the setting prefix and is then
                                ' replaced by the stored value. For example, Field "TEXT2" reads
                                ' "FOLDERLastHierarchyBook".
                                m_sLastSelectedBook = User.UserSetting(m_sLastSelectedBook & "LastHierarchyBook")
                                Dim oRes As New System.Resources.ResourceManager(GetType(frmSelectRelItem))
                                ' When a last hierarchy book is stored, the button shows the
                                ' expand state. Otherwise it shows collapse and the selected-book
                                ' path starts with this book alone.
                                If (m_sLastSelectedBook.Length > 0) Then
                                    btnColExp.Tag = "EXPAND"
                                    btnColExp.Image = ImageList1.Images(1)
                                    ToolTip1.SetToolTip(btnColExp, oRes.GetString("Tooltip1.ExpandTooltip"))
                                Else
                                    btnColExp.Tag = "COLLAPSE"
                                    ToolTip1.SetToolTip(btnColExp, oRes.GetString("Tooltip1.CollapseTooltip"))
                                    m_sSelectedBooks = New ArrayList
                                    m_sSelectedBooks.Add(ConvertNull(oDataRow.Item("ITEM_KEY")).TrimEnd)
                                End If
                            End If

                            cmbBooks.SelectedIndex = iBookIndex

                            ' Assigning the index the combo box already holds raises no change
                            ' event, so for the first row the handler is called directly.
                            If iBookIndex = 0 Then
                                cmbBooks_SelectedValueChanged(VariantType.Null, New System.EventArgs)
                            End If
                            bFound = True
                            Exit For
                        End If
                        iBookIndex = iBookIndex + 1
                    Next

                    ' When the default key is missing from the list, the first book is used.
                    If Not bFound Then
                        cmbBooks.SelectedIndex = 0
                        cmbBooks_SelectedValueChanged(VariantType.Null, New System.EventArgs)
                    End If

                Else
                    cmbBooks.SelectedIndex = 0
                    cmbBooks_SelectedValueChanged(VariantType.Null, New System.EventArgs)
                End If
            End If
        Catch ex As Exception
            LogError(ex, "LoadBooks")
        End Try
    End Sub
#End Region
#Region "Properties SelectedBookKey, MaxOneSelection"
    Public ReadOnly Property SelectedBookKey() As String
        Get
            ' Returns Nothing instead of throwing when the combo box has no usable value.
            Try
                Return cmbBooks.SelectedValue
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

    Private ReadOnly Property SelectedBookIndex() As String
        Get
            ' Returns -1 when the index cannot be read. Callers guard array access with "> -1".
            Try
                Return cmbBooks.SelectedIndex
            Catch ex As Exception
                Return -1
            End Try
        End Get
    End Property


    Public Property MaxOneSelection() As Boolean
        Get
            Return m_bMaxOneSelection
        End Get
        Set(ByVal bValue As Boolean)
            m_bMaxOneSelection = bValue
            ' Forwarded immediately, so the control's selection mode follows the form.
            oSelectRelItem.MaxOneSelection = bValue
        End Set
    End Property
#End Region

#Region "cmbBooks_SelectedValueChanged handler"
    ''' <summary>
    ''' Rebuilds the grid for the chosen book. Calls are ignored for "CONTACTS", for an empty key
    ''' and during binding. Field is matched without regard to case here. For "COMPANY", a row at or
    ''' after the contacts row maps to the setting prefix "CONTACT", and any other row maps to
    ''' "ADDRESS".
    ''' </summary>
    Private Sub cmbBooks_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbBooks.SelectedValueChanged
        Dim sBookKey As String = SelectedBookKey
        Dim sField As String

        If Not sBookKey = "CONTACTS" And Not sBookKey = "" And Not m_bLoadingDataSource Then

            sField = String.Empty
            If String.Compare(Field, "COMPANY", True) = 0 Then
                If cmbBooks.SelectedIndex >= m_iContactIndexInBookDropDown And m_iContactIndexInBookDropDown <> -1 Then
                    sField = "CONTACT"
                Else
                    sField = "ADDRESS"
                End If

                chkAddressContact.Enabled = Not (SelectedBookIndex >= m_iContactIndexInBookDropDown And m_iContactIndexInBookDropDown <> -1)
            ElseIf String.Compare(Field, "TEXT2", True) = 0 Then
                sField = "FOLDER"
            ElseIf Not String.IsNullOrEmpty(Field) Then
                sField = Field.ToUpper
            End If

            ' Custom item types use their type name as the setting prefix only when Field gave
            ' none.
            If sField.Length = 0 AndAlso Not FormField Is Nothing AndAlso mdlFormsGlobal.IsCustomItemType(FormField.TableChildType) Then
                sField = FormField.TableChildType
            End If

            ' Settings are written only when the stored book differs, so picking the same book
            ' again does not reset its LastHierarchyBook value.
            If sField.Length > 0 AndAlso Not User.UserSetting(sField & "Book") = sBookKey Then
                User.UserSetting(sField & "Book") = sBookKey

                If SelectedBookIndex > -1 AndAlso m_bHierarchicalBooks(SelectedBookIndex) Then
                    User.UserSetting(sField & "IsHierarchical") = "1"
                    User.UserSetting(sField & "LastHierarchyBook") = sBookKey
                    m_sSelectedBooks = New ArrayList
                    m_sSelectedBooks.Add(sBookKey)
                    btnColExp.Visible = True
                Else
                    User.UserSetting(sField & "IsHierarchical") = "0"
                    User.UserSetting(sField & "LastHierarchyBook") = String.Empty
                    btnColExp.Visible = False
                End If

                If SelectedBookIndex > -1 AndAlso m_bLargeBooks(SelectedBookIndex) Then
                    User.UserSetting(sField & "LargeTable") = "1"
                Else
                    User.UserSetting(sField & "LargeTable") = "0"
                End If

            End If

            If m_bCreateNewButtonClicked = False Then
                Me.btnCreateNewItem.Enabled = False
                ' A book missing from the rights table converts to 0 and leaves the button
                ' disabled. It is enabled when bit 4 is set and bit 64 is clear: rights 4 or 5
                ' enable it, and rights 68 does not.
                Dim iRights As Integer = Convert.ToInt32(m_htBookRights.Item(sBookKey))
                'check the user rights to see if he is allowed to create new items in this book
                If (iRights And 4) <> 0 AndAlso (iRights And 64) = 0 Then
                    Me.btnCreateNewItem.Enabled = True
                End If
            End If

            ' A sender whose text is "HIERARCHICAL" loads the last entry of the selected-book
            ' path, the deepest sub book chosen, instead of the combo box value.
            If Not sender Is Nothing AndAlso
                String.Compare(sender.ToString, "HIERARCHICAL") = 0 AndAlso
                Not m_sSelectedBooks Is Nothing Then

                sBookKey = CType(m_sSelectedBooks(m_sSelectedBooks.Count - 1), String)
            End If

            ' The control is initialized for the book first, then given the selection and the
            ' book's flags; LoadData runs only after all of them are set.
            oSelectRelItem.InitializeControl(Server, User, sBookKey, sField)
            oSelectRelItem.Selection = m_sSelectedKeys
            oSelectRelItem.IsHierarchicalBook = m_bHierarchicalBooks(SelectedBookIndex)
            oSelectRelItem.IsLargeBook = m_bLargeBooks(SelectedBookIndex)
            oSelectRelItem.UseStrictFilterCondition = m_bUseStrictFilterCondition(SelectedBookIndex)
            ' Address/contact lookup applies only while the checkbox is both enabled and checked.
            oSelectRelItem.AddressContactLookup = chkAddressContact.Enabled AndAlso chkAddressContact.Checked
            oSelectRelItem.LoadData()
        Else
            'PA.4162: Adressen en Contacts checkbox.
            If sBookKey = "CONTACTS" Then
                chkAddressContact.Enabled = False
            End If
        End If

    End Sub
#End Region
#Region "UpdateOKButton"
    ''' <summary>
    ''' OK is normally enabled by any current or initial selection. In root-search mode only the
    ''' passed count counts, so a call without an argument disables it.
    ''' </summary>
    Private Sub UpdateOKButton(Optional ByVal iSelectedCount As Integer = 0)

        btnOK.Enabled = Me.Selection.Count > 0 OrElse m_iInitialSelectionCount > 0
        If Me.HierarchicalRootBookToSearch.Length > 0 Then
            btnOK.Enabled = iSelectedCount > 0
        End If

    End Sub
#End Region
#Region "Properties Selection, SelectedItems"
    Public Property Selection() As ArrayList
        Get
            Return m_sSelectedKeys
        End Get
        Set(ByVal sValue As ArrayList)
            ' Reassigning the list also resets the initial count that keeps OK enabled.
            m_sSelectedKeys = sValue
            m_iInitialSelectionCount = m_sSelectedKeys.Count
        End Set
    End Property

    Public Property SelectedItems() As DataSet
        Get
            Return oSelectRelItem.SelectedItems
        End Get
        Set(ByVal oData As DataSet)
            oSelectRelItem.SelectedItems = oData
        End Set
    End Property
#End Region
#Region "btnOK_Click"
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        ' The result and the control's path, selection and folder tabs are stored before hiding,
        ' so the caller can read them after the dialog returns.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        m_sSelectedHierarchicalBookPath = oSelectRelItem.SelectedHierarchicalBookPath
        Me.Selection = oSelectRelItem.Selection
        Me.FolderTabSelection = oSelectRelItem.FolderTabSelection
        Me.Hide()
    End Sub
#End Region
#Region "btnCancel_Click"
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Cancel leaves Selection as the caller set it. Only OK copies the control's selection
        ' back.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
#End Region
#Region "Store WindowSize"
    Private Sub frmSelectRelItem_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged
        ' Guarded so that sizes are stored only after construction has finished.
        If m_bComponentsInitialized Then
            StoreWindowSize(Me)
        End If
    End Sub
    Private Sub frmSelectRelItem_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        If m_bComponentsInitialized Then
            StoreWindowSize(Me)
        End If
    End Sub
#End Region

#Region "Properties FolderTabSelection"
    Public Property FolderTabSelection() As ArrayList
        Get
            Return m_sSelectedFolderTabsKeys
        End Get
        Set(ByVal sValue As ArrayList)
            m_sSelectedFolderTabsKeys = sValue
        End Set
    End Property
#End Region

#Region "GetGridSubBooks"
    ''' <summary>
    ''' Fills a grid drop-down with sub books. An optional localized "selection" row goes on top,
    ''' followed by the root book with empty display text, then the server rows. For example, rows A
    ''' and B with bShowSelection give [selection, root, A, B]. DefaultItem is then forced to 0,
    ''' overriding any match FillGridDropdownValues found.
    ''' </summary>
    Private Sub GetGridSubBooks(ByVal sRootBookKey As String, ByRef dsSubBooks As DataSet, ByRef viCollection As ValueItems, ByVal iHierarchyBookIndex As Integer, ByVal bShowSelection As Boolean)
        'PA.4179- Add a "Select all" option in the dropdown on the level below the root.       
        Dim resources As New System.Resources.ResourceManager(GetType(frmSelectRelItem))
        Me.Cursor = Cursors.WaitCursor
        Try
            Call viCollection.Values.Clear()
            If Not dsSubBooks Is Nothing AndAlso dsSubBooks.Tables.Count > 0 AndAlso dsSubBooks.Tables(0).Rows.Count > 0 Then
                Dim oRow As DataRow
                Dim iInd As Integer = 0

                If bShowSelection Then
                    oRow = dsSubBooks.Tables(0).NewRow()
                    oRow.Item("DISPLAYMEMBER") = resources.GetString("dgrRelItems.Subbooks.Selection")
                    oRow.Item("VALUEMEMBER") = resources.GetString("dgrRelItems.Subbooks.Selection")
                    oRow.Item("CHILDS") = 0
                    dsSubBooks.Tables(0).Rows.InsertAt(oRow, iInd)
                    iInd += 1
                End If

                oRow = dsSubBooks.Tables(0).NewRow()
                oRow.Item("DISPLAYMEMBER") = String.Empty
                oRow.Item("VALUEMEMBER") = sRootBookKey
                oRow.Item("CHILDS") = 0
                dsSubBooks.Tables(0).Rows.InsertAt(oRow, iInd)

                Call FillGridDropdownValues(dsSubBooks, viCollection, True, iHierarchyBookIndex)
                If bShowSelection Then
                    viCollection.DefaultItem = 0
                End If
            End If
        Catch ex As Exception
            LogError(ex, "GetGridSubBooks")
        End Try
        ' Runs after the Try block, so the cursor is restored even when an error was logged.
        Me.Cursor = Cursors.Default
    End Sub
#End Region

#Region "GetGridFolderTab"
    Private Sub GetGridFolderTab(ByVal sFolderItemKey As String, ByRef viCollection As ValueItems)
        Me.Cursor = Cursors.WaitCursor
        Try
            ' An empty folder key leaves the value items untouched.
            If sFolderItemKey.Length > 0 Then
                Dim oData As DataSet = Server.GetFolderTabs(sFolderItemKey)
                Call FillGridDropdownValues(oData, viCollection)
            End If
        Catch ex As Exception
            LogError(ex, "GetGridFolderTab")
        End Try
        Me.Cursor = Cursors.Default
    End Sub
#End Region
#Region "FillGridDropdownValues"
    ''' <summary>
    ''' Converts the DISPLAYMEMBER and VALUEMEMBER columns into translated ValueItems, with both
    ''' values trimmed.
    ''' </summary>
    Private Sub FillGridDropdownValues(ByVal dsData As DataSet, ByRef viCollection As ValueItems, Optional ByVal bHierarchicalBooks As Boolean = False, Optional ByVal iHierarchyBookIndex As Integer = -1)
        Try
            If Not viCollection Is Nothing Then
                With viCollection
                    Dim iRow As Integer
                    Dim oValueItem As ValueItem
                    .Translate = True
                    .Values.Clear()
                    If dsData.Tables.Count > 0 And dsData.Tables(0).Rows.Count > 0 Then
                        With dsData.Tables(0)
                            Dim sDisplay, sVal As String
                            For iRow = 0 To .Rows.Count - 1
                                sDisplay = ConvertNull(.Rows(iRow).Item("DISPLAYMEMBER")).Trim
                                sVal = ConvertNull(.Rows(iRow).Item("VALUEMEMBER")).Trim
                                oValueItem = New ValueItem

                                oValueItem.DisplayValue = sDisplay
                                oValueItem.Value = sVal
                                viCollection.Values.Add(oValueItem)

                                ' For hierarchical books each row with display text is also
                                ' recorded as display to "value|CHILDS". A repeated display text
                                ' makes Add throw, and the catch then ends the loop for the
                                ' remaining rows.
                                If bHierarchicalBooks AndAlso sDisplay.Length > 0 Then
                                    m_sHierarchicalSubBooks.Add(sDisplay, sVal & "|" & ConvertNull(.Rows(iRow).Item("CHILDS")).Trim)
                                    ' Preselects the row whose value equals the book chosen at
                                    ' this hierarchy level.
                                    If iHierarchyBookIndex > -1 AndAlso m_sSelectedBooks.Count > iHierarchyBookIndex AndAlso
                                        String.Compare(sVal, m_sSelectedBooks(iHierarchyBookIndex)) = 0 Then

                                        viCollection.DefaultItem = iRow
                                    End If
                                End If
                            Next
                        End With
                    End If
                End With
            End If
        Catch ex As Exception
            LogError(ex, "FillGridDropdownValues")
        End Try
    End Sub
#End Region

#Region "UpdateSelectedLabel"
    Private Sub UpdateSelectedLabel(ByVal iSelectedItemCount As Integer)
        ' The label is hidden when nothing is selected and during a hierarchical root search.
        If iSelectedItemCount = 0 OrElse HierarchicalRootBookToSearch.Length > 0 Then
            lblSelected.Visible = False
            Exit Sub
        Else
            lblSelected.Visible = True
        End If

        If Not FormField Is Nothing AndAlso mdlFormsGlobal.IsCustomItemType(FormField.TableChildType) Then
            UpdateSelectedLabelForCustomItemType(iSelectedItemCount)
            Exit Sub
        End If

        Dim sBookName As String = ""

        If Field = "COMPANY" Then
            sBookName = "ADDRESS"
        ElseIf Field = "TEXT2" Then
            sBookName = "FOLDER"
        ElseIf Len(Field) > 0 Then
            sBookName = Field.ToUpper
        End If

        Dim resources As New System.Resources.ResourceManager(GetType(frmSelectRelItem))
        Dim rKey As String
        Dim sTipRelText As String
        Dim sLabelRelText As String

        ' Resource keys are built from the kind name. For example, Field "TEXT2" with 3 items uses
        ' "ClickFOLDER" for the tooltip and "LinkedFOLDER" for the label, with "%1" replaced by
        ' "3". With 1 item the key becomes "LinkedFOLDER1".
        rKey = "Click" & sBookName
        sTipRelText = mdlWordList.ReplaceCustomNames(resources.GetString(rKey))
        tltLinked.SetToolTip(lblSelected, sTipRelText)

        rKey = "Linked" & sBookName
        If iSelectedItemCount = 1 Then
            rKey = rKey & "1"
        End If
        sLabelRelText = mdlWordList.ReplaceCustomNames(resources.GetString(rKey))
        sLabelRelText = sLabelRelText.Replace("%1", iSelectedItemCount.ToString)

        lblSelected.Text = sLabelRelText
    End Sub
#End Region
#Region "UpdateSelectedItemsInGrid"
    ''' <summary>
    ''' Refreshes the label from this form's Selection, then tells the control about the added or
    ''' removed key.
    ''' </summary>
    Private Function UpdateSelectedItemsInGrid(ByVal sItemKey As String, ByVal bAdded As Boolean) As Integer
        Try
            UpdateSelectedLabel(Selection.Count)
            oSelectRelItem.UpdateSelectedItems(sItemKey, bAdded)
        Catch ex As Exception
            LogError(ex, "UpdateSelectedItems")
        End Try
    End Function
#End Region
#Region "lblSelected_LinkClicked"
    Private Sub lblSelected_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblSelected.LinkClicked
        Try
            ' The filter is cleared first so that reloading can show every selected item.
            oSelectRelItem.ClearFilter()
            oSelectRelItem.ReloadSelectedItems(True)
        Catch ex As Exception
            LogError(ex, "lblSelected_LinkClicked")
        End Try
    End Sub
#End Region

#Region "chkAddressContact_CheckedChanged"
    ''PA.4162: Adressen en Contacts checkbox.
    Private Sub chkAddressContact_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAddressContact.CheckedChanged
        ' Persists the choice and reloads the current book, so the new AddressContactLookup value
        ' reaches the control.
        SaveSetting("DornenoDirect", "Config", "AddressContactLookup", IIf(chkAddressContact.Checked, "1", "0"))
        cmbBooks_SelectedValueChanged(VariantType.Null, New System.EventArgs)
    End Sub
#End Region

#Region "ActiveInOfficeLink"
    Public Property ActiveInOfficeLink() As Boolean
        Get
            Return m_bActiveInOfficeLink
        End Get
        Set(ByVal value As Boolean)
            m_bActiveInOfficeLink = value
        End Set

    End Property

    Private Sub btnCreateNewItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCreateNewItem.Click
        Try
            ' Adds a placeholder key built from the book key, for example book "F1" gives
            ' "F1-%NEWITEM%". The label is replaced with a notice, and the flag stops book changes
            ' from re-enabling the button. UpdateOKButton is called without a count, so OK is then
            ' enabled in normal mode.
            Dim sResult As String = SelectedBookKey & "-%NEWITEM%"
            Dim sNewFolderCreatedOnFinishText As String = LoadString("NewFolderCreatedOnFinish")

            Me.Selection.Add(sResult)
            UpdateSelectedItemsInGrid(sResult, True)
            lblSelected.Text = sNewFolderCreatedOnFinishText
            btnCreateNewItem.Enabled = False
            m_bCreateNewButtonClicked = True
            UpdateOKButton()
        Catch ex As Exception
            LogError(ex, "dgrRelItems_FormatText")
        End Try
    End Sub
#End Region

#Region "ExclusiveParentFolder"
    Public Property ExclusiveParentFolderKey() As String

        Get
            Return m_sExclusiveParentFolderKey
        End Get
        Set(ByVal Value As String)
            m_sExclusiveParentFolderKey = Value
        End Set

    End Property
#End Region

#Region "UpdateSelectedLabelForCustomItemType"
    ''' <summary>
    ''' The tooltip uses the plural type name. One item uses the singular name in "%1", while other
    ''' counts put the count in "%1" and the plural name in "%2". For example, 4 items give "%1" =
    ''' "4". Errors are only traced.
    ''' </summary>
    Private Sub UpdateSelectedLabelForCustomItemType(ByVal iSelectedItemCount As Integer)
        Try
            Dim resources As New System.Resources.ResourceManager(GetType(frmSelectRelItem))
            Dim sElementName As String = FormField.GetCustomItemTypeString(FormField.TableChildType, True)

            Dim sBookName As String = "CUSTOMITEMTYPE"
            Dim rKey As String = "Click" & sBookName
            Dim sTipRelText As String = mdlWordList.ReplaceCustomNames(resources.GetString(rKey)).Replace("%1", sElementName)
            tltLinked.SetToolTip(lblSelected, sTipRelText)

            Dim sLabelRelText As String
            rKey = "Linked" & sBookName
            If iSelectedItemCount = 1 Then
                rKey = rKey & "1"
                sElementName = FormField.GetCustomItemTypeString(FormField.TableChildType, False)
                sLabelRelText = mdlWordList.ReplaceCustomNames(resources.GetString(rKey)).Replace("%1", sElementName)
            Else
                'The %2 is used as plural string of %1. The %1 will be replaced with an amount. 
                'At this point, no effort is done to check if the sElementName is a plural or not.
                '%1 : Aantal inzendingen %2 zijn verbonden.
                sLabelRelText = mdlWordList.ReplaceCustomNames(resources.GetString(rKey)).Replace("%1", iSelectedItemCount.ToString).Replace("%2", sElementName)
            End If

            lblSelected.Text = sLabelRelText
        Catch ex As Exception
            Trace.WriteLine(ex)
        End Try
    End Sub
#End Region
End Class
