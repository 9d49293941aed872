' A user control that lets the user pick items of one item type from a book. It loads a field
' profile from the server, builds the grid's columns from that profile, turns the grid's
' filter-bar text into server queries, and tracks which rows are checked. LoadData fetches the
' profile and calls FormatDataGrid, and runs QueryData when the list is empty; QueryData builds a
' column list and a selection clause, asks the server for rows and rebinds through FormatDataGrid.
' Checked keys live in m_sSelectedKeys and are mirrored into SelectedItems by UpdateSelectedItems,
' while the checkbox column reads them back in UnboundColumnFetch. For hierarchical books, the
' m_sSelectedBooks path drives drop-down columns that reload the profile and the list when
' changed.
Imports C1.Win.C1TrueDBGrid

Public Class SelectRelItemControl

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Becomes True only at the end of the constructor, after the designer setup and the grid
    ''' scaling have both run.
    ''' </summary>
    Private m_bComponentsInitialized As Boolean = False

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Runs after InitializeComponent because the grid control must already exist before it can
        ' be scaled.
        ScaleTrueDbGrid(dgrRelItems)

        'Add any initialization after the InitializeComponent() call
        m_bComponentsInitialized = True
    End Sub

#End Region

    ''' <summary>
    ''' Empty by default. QueryHierarchicalSubBooks and ToggleCheckboxValue branch on whether it has
    ''' any length, so Nothing would make those length checks throw.
    ''' </summary>
    Private m_sExclusiveParentFolderKey As String = String.Empty

    Public FormField As FormFieldControl = Nothing
    Public DefaultFolderBookKey As String

#Region "Events"
    ' we define the eventhandler
    Public Delegate Sub GridRowSelectedEvent(ByVal sender As Object, ByVal e As GridRowSelectionEventArgs)
    ''' <summary>
    ''' Raised at the start of every UpdateSelectedItems call with the Selection key list. Callers
    ''' in this class have already added or removed the key by then, but SelectedItems is changed
    ''' only after the event.
    ''' </summary>
    Public Event OnGridRowSelected As GridRowSelectedEvent
#End Region

#Region "Properties "
    Private m_oServer As clsServerConn
    Private m_oUser As clsUser

    Public Property Server() As clsServerConn
        Get
            Return m_oServer
        End Get
        Set(ByVal Value As clsServerConn)
            m_oServer = Value
        End Set
    End Property

    Public Property User() As clsUser
        Get
            Return m_oUser
        End Get
        Set(ByVal Value As clsUser)
            m_oUser = Value
        End Set
    End Property

    ''' <summary>
    ''' Copied from Server.DatabaseType in InitializeControl and handed to GetFilterQuery, so the
    ''' filter syntax follows the connected database.
    ''' </summary>
    Private m_DbType As DornenoDbType
    ''' <summary>
    ''' Field profile whose first table has one row per field (FIELD, DECOSSTRING, LIST_SEQUENCE,
    ''' DISPLAY_WIDTH_LIST, optional INPUTMASK). FormatDataGrid builds grid columns only while this
    ''' holds at least one table.
    ''' </summary>
    Private m_dsItemProfile As DataSet
    ''' <summary>
    ''' The dataset currently bound to the grid. FormatDataGrid overwrites it with whatever it is
    ''' given, so AddRemoveItemKeys always searches the rows shown last, not a fixed master list.
    ''' </summary>
    Private m_dsListItems As DataSet
    ''' <summary>
    ''' Checked rows copied out of the bound list. The SelectedItems getter creates it lazily with
    ''' one empty ITEM table.
    ''' </summary>
    Private m_dsSelectedItems As DataSet

    Private m_bLoadingDataSource As Boolean
    Private m_iIndex As Short

    Private m_sBookKey As String = String.Empty
    Private m_sItemTypeKey As String

    ''' <summary>
    ''' A "|"-separated chain of book keys ending with the picked item key. ToggleCheckboxValue
    ''' writes it for hierarchical or exclusive-parent selections, and ShowSubBookSearchUI reads it
    ''' from the nested dialog.
    ''' </summary>
    Private m_sSelectedHierarchicalBookPath As String = String.Empty

    ''' <summary>
    ''' When it is non-empty and SearchSubBooks is on, LoadData and QueryHierarchicalSubBooks take
    ''' the field profile from this book instead of BookKey.
    ''' </summary>
    Private m_sMetaDataBooKey As String = String.Empty
    Private m_bSearchSubBooks As Boolean = False

    Private m_bIsHierarchicalBook As Boolean = False
    Public Property SelectedHierarchicalBookPath() As String
        Get
            Return m_sSelectedHierarchicalBookPath
        End Get
        Set(ByVal Value As String)
            m_sSelectedHierarchicalBookPath = Value
        End Set
    End Property

    Public Property BookKey() As String
        Get
            Return m_sBookKey
        End Get
        Set(ByVal Value As String)
            m_sBookKey = Value
        End Set
    End Property

    Public Property MetaDataBooKKey() As String
        Get
            ' Normalises Nothing to an empty string so that callers can test .Length without a
            ' null check.
            If m_sMetaDataBooKey Is Nothing Then
                m_sMetaDataBooKey = String.Empty
            End If
            Return m_sMetaDataBooKey
        End Get
        Set(ByVal Value As String)
            m_sMetaDataBooKey = Value
        End Set
    End Property

    Public Property SearchSubBooks() As Boolean
        Get
            Return m_bSearchSubBooks
        End Get
        Set(ByVal Value As Boolean)
            m_bSearchSubBooks = Value
        End Set
    End Property

    Public Property ItemTypeKey() As String
        Get
            Return m_sItemTypeKey
        End Get
        Set(Value As String)
            m_sItemTypeKey = Value
        End Set
    End Property


    Public Property IsHierarchicalBook() As Boolean
        Get
            ' Reads True only when the flag is set and the server also reports
            ' GetHierarchicalBookListItems as available, so a server without that method always
            ' gets the flat query path.
            Return m_bIsHierarchicalBook AndAlso Server.IsMethodAvailable("GetHierarchicalBookListItems")
        End Get
        Set(ByVal Value As Boolean)
            m_bIsHierarchicalBook = Value

            ' Turning the flag on resets the selected-book path to a single element holding the
            ' current BookKey, so BookKey has to be assigned before this property.
            If m_bIsHierarchicalBook Then
                'check if any book is cliced on, but by default, the current highest book should be returned 
                m_sSelectedBooks = New ArrayList
                m_sSelectedBooks.Add(BookKey)
            End If
        End Set
    End Property

    Private m_bIsLargeBook As Boolean
    Public Property IsLargeBook() As Boolean
        Get
            Return m_bIsLargeBook
        End Get
        Set(ByVal Value As Boolean)
            m_bIsLargeBook = Value
        End Set
    End Property

    Private m_bUseStrictFilterCondition As Boolean
    Public Property UseStrictFilterCondition() As Boolean
        Get
            Return m_bUseStrictFilterCondition
        End Get
        Set(ByVal Value As Boolean)
            m_bUseStrictFilterCondition = Value
        End Set
    End Property

    Private m_bAddressContactLookup As Boolean
    Public Property AddressContactLookup() As Boolean
        Get
            Return m_bAddressContactLookup
        End Get
        Set(ByVal Value As Boolean)
            m_bAddressContactLookup = Value
        End Set
    End Property

    Private m_bShowFileDesc As Boolean = True
    Public Property ShowFileDescription() As Boolean
        Get
            Return m_bShowFileDesc
        End Get
        Set(ByVal Value As Boolean)
            Dim bPrevVal As Boolean = m_bShowFileDesc

            m_bShowFileDesc = Value
            ' Shows or hides the description panel, then reruns the resize layout so the grid
            ' takes up or gives back the height.
            Me.FileDescription.Visible = m_bShowFileDesc
            SelectRelItemControl_Resize(Nothing, New System.EventArgs())
        End Set
    End Property

    ''' <summary>
    ''' Lets a host form redo the vertical layout, for example after changing the check-out box's
    ''' visibility.
    ''' </summary>
    Public Sub CorrectGridSize()
        SelectRelItemControl_Resize(Nothing, New System.EventArgs())
    End Sub

    Private m_bMaxOneSelection As Boolean
    Public Property MaxOneSelection() As Boolean
        Get
            Return m_bMaxOneSelection
        End Get
        Set(ByVal Value As Boolean)
            m_bMaxOneSelection = Value
        End Set
    End Property

    Private m_sProcessName As String = String.Empty

    Public Property ProcessName() As String
        Get
            Return m_sProcessName
        End Get
        Set(ByVal Value As String)
            m_sProcessName = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps an upper-case DataField to its trimmed input mask. FormatDataGrid rebuilds it for every
    ''' profile, and FormatText uses it to mask the displayed values.
    ''' </summary>
    Private m_htInputMaskFields As New Hashtable

    Public ReadOnly Property InputMaskFields() As Hashtable
        Get
            Return m_htInputMaskFields
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Stores the server, user, book and item type that every later query depends on, so it has to
    ''' run before LoadData. Every exception, including the ArgumentException raised for missing
    ''' arguments, is caught and only traced, which leaves the control uninitialised without telling
    ''' the caller. The selection list is replaced first on every call, even when the arguments are
    ''' rejected.
    ''' </summary>
    Public Sub InitializeControl(ByVal oServer As clsServerConn, ByVal oUser As clsUser, ByVal sBookKey As String, ByVal sItemType As String)
        Try

            'always initialize selectedkeys because in merge operation we set it to comparison keys
            m_sSelectedKeys = New ArrayList

            'should have white backcolor or none
            Me.BackColor = Me.FileDescription.BackColor

            ' An empty item type defaults to DOCUMENT only for books whose key starts with
            ' PERSONAL; for any other book, an empty type is rejected below.
            If IsNullOrEmpty(sItemType) AndAlso sBookKey.StartsWith("PERSONAL") Then
                sItemType = "DOCUMENT"
            End If

            If Not oServer Is Nothing AndAlso Not IsNullOrEmpty(sBookKey) AndAlso Not IsNullOrEmpty(sItemType) Then

                Server = oServer
                User = oUser
                BookKey = sBookKey
                ItemTypeKey = sItemType

                ' The %1 placeholder in the check-out text gets the lower-cased "thedocument"
                ' resource, and then the first letter of the result is capitalised.
                chkCheckOut.Text = FirstUpper(LoadString("selectfile_chkCheckOut").Replace("%1", LoadString("thedocument").ToLower()))
            Else
                ' Caught by the Catch below, so the caller sees no exception and only the trace
                ' records it.
                Throw New ArgumentException("Could not initialize SelectRelItemControl without Server, BookKey and ItemType")
            End If

            If Not Server Is Nothing Then
                ' Server can only be set in the branch above, so this check fails only when that
                ' branch threw partway through.
                m_DbType = Server.DatabaseType
            End If

            ' Lays out the check-out box, the description and the grid for the current height.
            SelectRelItemControl_Resize(Nothing, New System.EventArgs())
        Catch ex As Exception
            Trace.WriteLine(ex)
        End Try
    End Sub

    ''' <summary>
    ''' FormatDataGrid adds the hierarchy columns only while this is empty.
    ''' ToggleHierarchicalBookColumns fills it with the joined path on collapse and empties it on
    ''' expand.
    ''' </summary>
    Private m_sLastSelectedBook As String = String.Empty

    ''' <summary>
    ''' Replaces the selected-book path with the segments of the given path and reloads. For example
    ''' "|B1|B2|" trims to "B1|B2" and becomes [B1, B2]. An empty or Nothing path does nothing at
    ''' all, not even a reload.
    ''' </summary>
    Public Sub LoadData(ByVal sSelectedHierarchicalBookPath As String)
        Try
            If Not IsNullOrEmpty(sSelectedHierarchicalBookPath) Then
                Dim saSelectedNestedFolderBooks() As String

                saSelectedNestedFolderBooks = sSelectedHierarchicalBookPath.Trim(New Char() {"|"c}).Split(New Char() {"|"c})
                m_sSelectedBooks.Clear()
                For Each sSelectedBookKey As String In saSelectedNestedFolderBooks
                    m_sSelectedBooks.Add(sSelectedBookKey)
                Next

                LoadData()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Resets the filters, prepares an empty list (unless a selection list is shown), loads the
    ''' field profile and builds the columns. It queries the server only when nothing is bound and
    ''' the book path has fewer than two entries.
    ''' </summary>
    Public Sub LoadData()

        Try
            ' Also clears m_sPrevFilter, so the columns rebuilt below start with empty filter text
            ' instead of restoring the old filters.
            ClearFilter()

            ' In selection-list mode the rows already bound are kept, so the previously chosen
            ' items stay visible.
            If Not m_bIsSelectionList Then

                If Not m_dsListItems Is Nothing Then
                    m_dsListItems.Clear()
                End If

                m_dsListItems = New DataSet("ITEMS")
                m_dsListItems.Tables.Add("ITEM")
            End If

            Dim sSearchBookKey As String

            ' Uses the non-short-circuit And; both sides are plain property reads, so the result
            ' is the same.
            If MetaDataBooKKey.Length > 0 And SearchSubBooks Then
                sSearchBookKey = MetaDataBooKKey
            Else
                sSearchBookKey = BookKey
            End If
            ' Address lookups use the address-contact profile; every other book uses the normal
            ' item profile of the search book.
            If AddressContactLookup Then
                m_dsItemProfile = Server.GetAddressContactProfile(sSearchBookKey)
            Else
                m_dsItemProfile = Server.GetItemProfile(sSearchBookKey, True, False)
            End If

            ' Columns must exist before QueryData runs, because QueryData builds its column list
            ' and filters from the grid's columns.
            FormatDataGrid(m_dsListItems, m_bIsSelectionList)

            If m_dsListItems Is Nothing OrElse m_dsListItems.Tables.Count = 0 OrElse m_dsListItems.Tables(0).Rows.Count = 0 Then
                ' With a path of two or more books, no query runs here; the grid shows its columns
                ' and filter bar, and listing waits for the user.
                If m_sSelectedBooks.Count < 2 Then
                    QueryData()
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex)
        End Try

    End Sub


    ''' <summary>
    ''' Rebinds the selected-items dataset instead of the search list, reusing the current profile.
    ''' Passing True with rows present puts the grid into selection-list mode, where LoadData keeps
    ''' the rows and checkbox edits are cancelled.
    ''' </summary>
    Public Sub ReloadSelectedItems(ByVal bIsSelectionList As Boolean)
        FormatDataGrid(m_dsSelectedItems, bIsSelectionList)
    End Sub

    ''' <summary>
    ''' Copies the rows for one key from the bound list into SelectedItems, or removes them from it,
    ''' and returns how many rows SelectedItems then holds. If an exception is logged, the function
    ''' falls through and returns 0.
    ''' </summary>
    Public Function UpdateSelectedItems(ByVal sItemKey As String, ByVal bAdded As Boolean) As Integer
        Try
            Dim drNewRows() As DataRow
            Dim drDeleteRows() As DataRow

            ' The sender is a new Object, not this control, so handlers cannot identify the source
            ' through it.
            RaiseEvent OnGridRowSelected(New Object(), New GridRowSelectionEventArgs(Selection))

            If bAdded Then
                drNewRows = AddRemoveItemKeys(sItemKey)
                If Not drNewRows Is Nothing AndAlso drNewRows.Length > 0 Then
                    ' With MaxOneSelection the table is emptied before merging, so afterwards it
                    ' holds only the rows just found.
                    If (MaxOneSelection) Then
                        ' onlyselect one item, so clear datarow collection.
                        SelectedItems.Tables(0).Clear()
                    End If
                    ' AddWithKey carries the list table's schema, including any primary key, into
                    ' SelectedItems on the first merge.
                    SelectedItems.Merge(drNewRows, False, MissingSchemaAction.AddWithKey)
                End If
            Else
                drDeleteRows = AddRemoveItemKeys(sItemKey)
                If Not drDeleteRows Is Nothing AndAlso drDeleteRows.Length > 0 Then
                    ' Select() returns a snapshot array, so removing a row inside the loop does
                    ' not disturb the enumeration; only the first match is removed.
                    For Each drSelected As DataRow In SelectedItems.Tables(0).Select()
                        ' A row matches when it is the same object, or has the same ITEM_KEY and,
                        ' if a PARENT_KEY column exists, the same PARENT_KEY. Only the first row
                        ' returned by the lookup is compared.
                        If drSelected Is drDeleteRows(0) OrElse (drSelected("ITEM_KEY").Equals(drDeleteRows(0)("ITEM_KEY")) AndAlso (Not SelectedItems.Tables(0).Columns.Contains("PARENT_KEY") OrElse drSelected("PARENT_KEY").Equals(drDeleteRows(0)("PARENT_KEY")))) Then
                            SelectedItems.Tables(0).Rows.Remove(drSelected)
                            Exit For
                        End If
                    Next
                End If

            End If
            Return SelectedItems.Tables(0).Rows.Count
        Catch ex As Exception
            LogError(ex, "UpdateSelectedItems")
        End Try
    End Function

    Public Sub ClearFilter()
        Try
            'Clear filters
            Dim iCurCol As Integer

            ' Previous filters are forgotten too, so GetPrevFilterText returns empty until the
            ' next query records new ones.
            m_sPrevFilter.Clear()

            ' Only non-empty filters are written, which avoids setting FilterText on columns that
            ' have no filter.
            For iCurCol = 0 To dgrRelItems.Columns.Count - 1
                If dgrRelItems.Columns(iCurCol).FilterText.Length > 0 Then
                    dgrRelItems.Columns(iCurCol).FilterText = String.Empty
                End If
            Next
        Catch ex As Exception
            Trace.WriteLine(ex)
        End Try
    End Sub

#Region "DataGrid Formatting and Fill"
    ''' <summary>
    ''' True only when FormatDataGrid was told to show a selection list and the data has at least
    ''' one row.
    ''' </summary>
    Private m_bIsSelectionList As Boolean = False


    ''' <summary>
    ''' Binds the given dataset and rebuilds every grid column from the field profile: a checkbox
    ''' column first, optional hierarchy columns, one column per distinct FIELD in LIST_SEQUENCE
    ''' order, then ITEM_KEY, IT_PARENT_KEY and, for address lookups, PARENT_KEY. Filter texts
    ''' recorded by the last query are put back on matching columns. With no profile table it
    ''' rebinds nothing and only replaces m_dsListItems.
    ''' </summary>
    Private Sub FormatDataGrid(ByVal dsDataSet As DataSet, ByVal bIsSelectionList As Boolean)
        Dim drDatarow As DataRowView
        Dim dcDatacolumn As C1DataColumn
        Dim iColumnIndex As Integer
        Dim iColumnWidth As Integer, sFieldName As String
        Dim i As Integer
        Dim iLastColumnIndex As Integer

        'Load string resources
        Dim rm As New Resources.ResourceManager(GetType(frmSelectRelItem))

        Try
            ' Stored before any checks, so m_dsListItems follows this argument even when the
            ' profile turns out to be missing.
            m_dsListItems = dsDataSet

            'CheckWhether data is available or not
            Dim bNoData As Boolean = Not (Not m_dsListItems Is Nothing AndAlso m_dsListItems.Tables.Count > 0 AndAlso m_dsListItems.Tables(0).Rows.Count > 0)
            ' bNoData is True when the dataset is Nothing, has no tables, or its first table has
            ' no rows.
            m_bIsSelectionList = bIsSelectionList AndAlso Not bNoData

            If Not m_dsItemProfile Is Nothing AndAlso m_dsItemProfile.Tables.Count > 0 Then
                Dim dtTable As DataTable

                ' remove the current filtered selected item key.
                ' so that when bind the data, it will enter only filtered
                ' records.
                m_alCurrentFilteredSelectedKeys.Clear()

                ' Resets the first eight display columns to the base style before the columns are
                ' rebuilt.
                If Not m_sSelectedBooks Is Nothing Then
                    For i = 0 To 7
                        If Not dgrRelItems.Splits(0).DisplayColumns.Item(i) Is Nothing Then
                            dgrRelItems.Splits(0).DisplayColumns.Item(i).Style = dgrRelItems.Styles(0)
                        End If
                    Next
                ElseIf Not dgrRelItems.Splits(0).DisplayColumns.Item(i) Is Nothing Then
                    dgrRelItems.Splits(0).DisplayColumns.Item(0).Style = dgrRelItems.Styles(0)
                End If

                ' Wrapped in its own Try so that a missing FOLDERTABS column does not abort the
                ' formatting.
                If Not Server.HideFolderTabsInLinkScreen Then
                    Try
                        If Not dgrRelItems.Splits(0).DisplayColumns.Item("FOLDERTABS") Is Nothing Then
                            dgrRelItems.Splits(0).DisplayColumns.Item("FOLDERTABS").Style = dgrRelItems.Styles(0)
                        End If
                    Catch ex As Exception
                    End Try
                End If

                ' Unbinds before any new data source is assigned.
                dgrRelItems.DataSource = Nothing

                ' With no rows, and outside a sub-book search, an empty ITEMS/ITEM table is bound
                ' so the columns and filter bar can still be shown.
                If bNoData AndAlso Not SearchSubBooks Then
                    If Not m_dsListItems Is Nothing Then
                        m_dsListItems.Clear()
                    End If
                    m_dsListItems = New DataSet("ITEMS")
                    m_dsListItems.Tables.Add("ITEM")
                End If

                ' Binding makes the grid generate columns, which are then cleared so that only the
                ' columns added below remain.
                dgrRelItems.DataSource = m_dsListItems.Tables(0)
                dgrRelItems.Columns.Clear()

                ' Add CHECKBOX Column as the 1st column
                dtTable = m_dsItemProfile.Tables(0)
                dtTable.DefaultView.Sort = "LIST_SEQUENCE"

                ' The caption asks for a filter when the grid is empty or shows a selection list,
                ' except during a sub-book search.
                If (Not m_bIsSelectionList AndAlso Not bNoData) OrElse SearchSubBooks Then
                    dgrRelItems.Caption = ""
                Else
                    dgrRelItems.Caption = LoadString("enterfilter")
                End If

                ' The checkbox column has no DataField, so its value comes from
                ' UnboundColumnFetch, which reads the selection. Its default value is "0" and its
                ' caption is a non-breaking space.
                dcDatacolumn = New C1DataColumn
                dcDatacolumn.Caption = ChrW(160)
                dcDatacolumn.DataField = ""
                dcDatacolumn.ValueItems.Presentation = C1.Win.C1TrueDBGrid.PresentationEnum.CheckBox
                dcDatacolumn.ValueItems.CycleOnClick = True
                dcDatacolumn.DefaultValue = "0"
                dgrRelItems.Columns.Insert(0, dcDatacolumn)
                ' iColumnIndex is still 0 here, so this styles the checkbox column just inserted.
                dgrRelItems.Splits(0).DisplayColumns.Item(iColumnIndex).Style = dgrRelItems.Styles(13)
                dgrRelItems.Splits(0).DisplayColumns.Item(0).Visible = True
                dgrRelItems.Splits(0).DisplayColumns.Item(0).Width = 15

                ' The hierarchy columns are added only while they are not collapsed
                ' (m_sLastSelectedBook empty), a BookKey is set and the book counts as
                ' hierarchical.
                If m_sLastSelectedBook.Length = 0 AndAlso BookKey.Length > 0 AndAlso IsHierarchicalBook Then
                    If (SearchSubBooks) Then
                        If (m_dsListItems.Tables(0).Columns.Contains("BOOKNAME")) Then
                            ' During a sub-book search, a "sublevel" BOOKNAME column goes at
                            ' position 1, but only when the result has that column.
                            dcDatacolumn = CreateGridColumn(LoadString("sublevel"), "BOOKNAME", String.Empty, C1.Win.C1TrueDBGrid.PresentationEnum.Normal)
                            AddGridColumn(dcDatacolumn, iColumnIndex + 1, True, 50, 0)

                            dgrRelItems.Columns.Item(iColumnIndex + 1).FilterText = GetPrevFilterText(dcDatacolumn.DataField)

                            ' increase the column index
                            iColumnIndex = iColumnIndex + 2
                        End If
                    Else
                        ' A fresh map from each drop-down's display text to "bookkey|childcount";
                        ' FillGridDropdownValues fills it and ComboSelect reads it.
                        m_sHierarchicalSubBooks = New Hashtable

                        Dim bIsRootLevelSubBook As Boolean = False

                        If Not m_sSelectedBooks Is Nothing Then
                            ' The first drop-down gets a leading "selection" entry only when the
                            ' path holds one book and a previous query recorded filters.
                            If m_sSelectedBooks.Count = 1 AndAlso m_sPrevFilter.Count > 0 Then
                                bIsRootLevelSubBook = True
                            End If

                            ' One drop-down per book in the path. For the last entry (when it is
                            ' not also the first), a drop-down is added only if that book has
                            ' child books. For example, with [B0, B1, B2] and m_bHasChildBooks
                            ' False, drop-downs are built for B0 and B1 only.
                            For i = 0 To m_sSelectedBooks.Count - 1

                                If i > 0 AndAlso i = m_sSelectedBooks.Count - 1 Then
                                    If (m_bHasChildBooks) Then
                                        iLastColumnIndex = AddHierarchicalDropdown("HIERARCHICALSUBBOOK" & (i + 1), i + 1, CStr(m_sSelectedBooks(i)), bIsRootLevelSubBook)
                                    End If
                                Else
                                    ' For the first book, AddHierarchicalDropdown also inserts the
                                    ' search button at position 1 and puts the drop-down at 2; the
                                    ' next book's drop-down lands at 3. The return value is the
                                    ' last drop-down's index.
                                    iLastColumnIndex = AddHierarchicalDropdown("HIERARCHICALSUBBOOK" & (i + 1), i + 1, CStr(m_sSelectedBooks(i)), bIsRootLevelSubBook)
                                End If
                            Next

                            ' Places the collapse/expand button right after the last drop-down;
                            ' with an empty path iLastColumnIndex is 0 and the button goes to
                            ' position 1.
                            AddColExpColumn(iLastColumnIndex + 1)
                        End If
                    End If
                Else
                    dtTable.DefaultView.Sort = "LIST_SEQUENCE"
                End If

                Dim bIsInputMaskField As Boolean = False
                ' The INPUTMASK column is optional in the profile, so it is checked once here
                ' instead of on each row.
                Dim bInputMaskColExists As Boolean = dtTable.Columns.Contains("INPUTMASK")
                Dim alColumnNames As New ArrayList(dtTable.Rows.Count)

                ' Cleared so masks from a previous profile cannot apply to the new columns.
                m_htInputMaskFields.Clear()


                For Each drDatarow In dtTable.DefaultView
                    bIsInputMaskField = False
                    ' Field names are trimmed and upper-cased; a field named SEQUENCE, in any
                    ' case, is bound as IT_SEQUENCE.
                    sFieldName = ConvertNull(drDatarow("FIELD")).TrimEnd.ToUpper

                    If String.Compare(sFieldName, "SEQUENCE", True) = 0 Then
                        sFieldName = "IT_SEQUENCE"
                    End If

                    ' A field repeated in the profile is added only once; because of the
                    ' LIST_SEQUENCE sort, the earliest one wins.
                    If (alColumnNames.IndexOf(sFieldName) < 0) Then

                        alColumnNames.Add(sFieldName)
                        dcDatacolumn = New C1.Win.C1TrueDBGrid.C1DataColumn
                        dcDatacolumn.Caption = FirstUpper(ConvertNull(drDatarow("DECOSSTRING")).TrimEnd)
                        dcDatacolumn.DataField = sFieldName

                        ' Dates get a short-date format, text and decimal fields with a mask are
                        ' marked for masking, and unmasked decimals use "0.##", so 2.50 shows as
                        ' "2.5" and 3.00 as "3". Booleans become cycling checkboxes formatted in
                        ' FormatText.
                        If mdlFormsGlobal.GetFieldType(dcDatacolumn.DataField) = FieldType.adDBDate Then
                            dcDatacolumn.NumberFormat = "Short Date"
                        ElseIf mdlFormsGlobal.GetFieldType(dcDatacolumn.DataField) = FieldType.adVarChar Then
                            'Set Inputmask as format for textfields
                            If bInputMaskColExists AndAlso ConvertNull(drDatarow("INPUTMASK")).Trim().Length > 0 Then
                                bIsInputMaskField = True
                            End If
                        ElseIf mdlFormsGlobal.GetFieldType(dcDatacolumn.DataField) = FieldType.adDecimal Then
                            'Set Inputmask as format for decimal field
                            If bInputMaskColExists AndAlso ConvertNull(drDatarow("INPUTMASK")).Trim().Length > 0 Then
                                bIsInputMaskField = True
                            Else
                                'Set default number format for decimal fields
                                dcDatacolumn.NumberFormat = "0.##"
                            End If
                        ElseIf mdlFormsGlobal.GetFieldType(dcDatacolumn.DataField) = FieldType.adBoolean Then
                            dcDatacolumn.ValueItems.Presentation = C1.Win.C1TrueDBGrid.PresentationEnum.CheckBox
                            dcDatacolumn.ValueItems.CycleOnClick = True
                            dcDatacolumn.NumberFormat = "FormatText Event"
                        End If

                        ' Masked fields are rendered through the FormatText event, which looks up
                        ' the mask stored here by DataField.
                        If bIsInputMaskField Then
                            m_htInputMaskFields.Add(dcDatacolumn.DataField.Trim(), ConvertNull(drDatarow("INPUTMASK")).Trim())
                            dcDatacolumn.NumberFormat = "FormatText Event"
                        End If

                        ' Columns.Add returns the new column's index, which the display-column
                        ' settings below rely on.
                        iColumnIndex = dgrRelItems.Columns.Add(dcDatacolumn)
                        If mdlFormsGlobal.GetFieldType(dcDatacolumn.DataField) = FieldType.adBoolean Then
                            dgrRelItems.Splits(0).DisplayColumns.Item(iColumnIndex).Width = 50
                        End If
                        ' Puts back the filter text the last query used for this field, so the
                        ' filter bar survives the rebuild.
                        dgrRelItems.Columns.Item(iColumnIndex).FilterText = GetPrevFilterText(dcDatacolumn.DataField)

                        ' FOLDERTABS becomes a non-cycling combo; its values are loaded per row in
                        ' MouseDown through GetGridFolderTab.
                        If Not Server.HideFolderTabsInLinkScreen AndAlso dgrRelItems.Columns.Item(iColumnIndex).DataField = "FOLDERTABS" Then
                            With dgrRelItems.Columns.Item(iColumnIndex)
                                .Tag = String.Empty
                                .ValueItems.CycleOnClick = False
                                .ValueItems.Presentation = C1.Win.C1TrueDBGrid.PresentationEnum.ComboBox
                                .Caption = rm.GetString("dgrRelItems.FolderTabs.Caption")
                            End With
                        End If

                        ' Only fields with a positive list width are styled and made visible here.
                        ' The width in characters is capped at 50 and converted to pixels as
                        ' characters × width of "0" ÷ 1.5; for example 30 characters with a
                        ' 9-pixel "0" gives 180 pixels.
                        If drDatarow("DISPLAY_WIDTH_LIST") > 0 Then
                            dgrRelItems.Splits(0).DisplayColumns.Item(iColumnIndex).Style = dgrRelItems.Styles(0)
                            dgrRelItems.Splits(0).DisplayColumns.Item(iColumnIndex).Visible = True
                            iColumnWidth = CInt(drDatarow("DISPLAY_WIDTH_LIST"))
                            If iColumnWidth > 50 Then
                                iColumnWidth = 50
                            End If
                            Using g As System.Drawing.Graphics = Me.dgrRelItems.CreateGraphics()
                                dgrRelItems.Splits(0).DisplayColumns.Item(iColumnIndex).Width = CInt(iColumnWidth * g.MeasureString("0", Me.dgrRelItems.Font).Width / 1.5)
                            End Using
                        End If
                    End If
                Next

                ' ITEM_KEY must be a grid column because UnboundColumnFetch, BeforeColUpdate,
                ' MouseDown and FilterChange read keys from the grid row by this name.
                AddItemKeyColumn()

                'Store the IT_PARENT_KEY in an extra hidden unbound column.
                dcDatacolumn = New C1DataColumn
                ' QueryData builds its column list from every DataField, so this column also makes
                ' each query fetch IT_PARENT_KEY.
                dcDatacolumn.Caption = ""
                dcDatacolumn.DataField = "IT_PARENT_KEY"
                dgrRelItems.Columns.Add(dcDatacolumn)

                ' Address lookups also carry PARENT_KEY, which forms the "item|parent" selection
                ' key for each contact row.
                If AddressContactLookup Then
                    dcDatacolumn = New C1DataColumn
                    dcDatacolumn.Caption = ""
                    dcDatacolumn.DataField = "PARENT_KEY"
                    dgrRelItems.Columns.Add(dcDatacolumn)
                End If

                ' bind the data.
                If Not bNoData Then
                    ' Rebinding happens only when there are rows; an empty grid keeps its new
                    ' columns unbound.
                    dgrRelItems.Rebind(True)
                End If
            End If
        Catch ex As Exception
            LogError(ex, "FormatDataGrid")
        End Try
    End Sub

    ''' <summary>
    ''' Appends a column bound to ITEM_KEY; both grid builders use it so that row keys can be read
    ''' back by name.
    ''' </summary>
    Private Sub AddItemKeyColumn()
        Dim dcDatacolumn As C1DataColumn

        'Store the ITEM_KEY in an extra hidden unbound column.
        dcDatacolumn = New C1DataColumn
        dcDatacolumn.Caption = ""
        dcDatacolumn.DataField = "ITEM_KEY"
        dgrRelItems.Columns.Add(dcDatacolumn)
    End Sub

    ''' <summary>
    ''' Entries in m_sPrevFilter look like "FIELD|text", and the text after the first "|" is
    ''' returned. For example "SUBJECT|abc" gives "abc" for SUBJECT, while "TITLE2|x" does not match
    ''' TITLE because the prefix includes the "|". Returns an empty string when no entry matches.
    ''' </summary>
    Private Function GetPrevFilterText(ByVal sField As String) As String
        Dim iColIdx As Integer
        Dim sFilter As String

        Try
            iColIdx = m_sPrevFilter.Count

            If iColIdx > 0 Then
                Dim i As Integer

                For i = 0 To (m_sPrevFilter.Count - 1)
                    sFilter = m_sPrevFilter(i).ToString
                    If sFilter.StartsWith(sField & "|") Then
                        Return sFilter.Substring(sFilter.IndexOf("|") + 1)
                    End If
                Next
            End If
        Catch ex As Exception
            LogError(ex, "GetPrevFilterText")
        End Try

        Return ""

    End Function

    Private Sub CreateCheckBoxColumn(ByRef dtTable As DataTable)
        Try

            If Not dtTable.Columns.Contains("CHECKED") Then
                Dim column As New System.Data.DataColumn()

                column.ColumnName = "CHEKCED"
                column.DefaultValue = 0
                dtTable.Columns.Add(column)
            End If
        Catch ex As Exception
            LogError(ex, "CreateCheckBoxColumn")
        End Try
    End Sub

#End Region

#Region "Grid Events"
    ''' <summary>
    ''' In the filter bar, Enter runs the query, except when the hierarchy is active and the cursor
    ''' is on an IT_PARENT_KEY drop-down, whose choices go through ComboSelect. Tab moves between
    ''' filter cells.
    ''' </summary>
    Private Sub dgrRelItems_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles dgrRelItems.KeyPress
        If dgrRelItems.FilterActive Then
            If e.KeyChar = vbCr Then
                ' do the query on the enter normally 
                If Not IsHierarchicalBook OrElse String.Compare(dgrRelItems.Columns.Item(dgrRelItems.Col).DataField, "IT_PARENT_KEY", True) <> 0 Then
                    QueryData()
                End If
            ElseIf e.KeyChar = vbTab Then
                ' Shift+Tab moves one column left; plain Tab moves one column right.
                If Convert.ToBoolean(Control.ModifierKeys And Keys.Shift) Then
                    dgrRelItems.Col = dgrRelItems.Col - 1
                Else
                    dgrRelItems.Col = dgrRelItems.Col + 1
                End If

                ' Editing is re-enabled on every column except the checkbox column at index 0.
                If dgrRelItems.Col <> 0 Then
                    dgrRelItems.EditActive = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds a query from the book, the item type and the filter bar, checks the filter lengths,
    ''' and then picks a server call: hierarchical listing, sub-book search, filtered or plain
    ''' listing. The results are rebound through FormatDataGrid. If a length check fails, it returns
    ''' early with the cursor reset and nothing rebound. Errors are logged and never rethrown.
    ''' </summary>
    Private Sub QueryData()

        Try

            Dim sSelect As String
            Dim sFilter As String = String.Empty
            Dim sValue As String
            Dim sItemType As String
            Dim i As Integer
            Dim rm As New Resources.ResourceManager(GetType(frmSelectRelItem))
            Dim sDefault As String = rm.GetString("sDefault")
            Dim bIsFolder As Boolean
            Dim bCheckHidingOfOldVersions As Boolean = False

            ' Processed items may be hidden when the parent form, or the form that owns it, is a
            ' save dialog, or when the parent is a selection form with ActiveInOfficeLink set. The
            ' flag is also passed to every listing call below.
            If Me.ParentForm IsNot Nothing AndAlso Me.ParentForm.Owner IsNot Nothing Then
                If TypeOf Me.ParentForm.Owner Is frmSaveFile Then
                    bCheckHidingOfOldVersions = True
                End If
            End If


            If Not bCheckHidingOfOldVersions AndAlso Me.ParentForm IsNot Nothing Then
                If TypeOf Me.ParentForm Is frmSaveFile Then
                    bCheckHidingOfOldVersions = True
                End If
            End If

            If Not bCheckHidingOfOldVersions AndAlso Me.ParentForm IsNot Nothing Then
                If TypeOf Me.ParentForm Is frmSelectRelItem Then
                    bCheckHidingOfOldVersions = DirectCast(Me.ParentForm, frmSelectRelItem).ActiveInOfficeLink
                End If
            End If

            ' The wait cursor is reset on every path that leaves this method, including the early
            ' exits.
            Cursor = Cursors.WaitCursor

            Dim alColumns As New ArrayList
            Dim alFilters As New ArrayList

            Try
                sValue = String.Empty

                'You may not search outside a book.
                If BookKey.Length > 0 AndAlso String.Compare(BookKey, "CONTACTS") <> 0 Then

                    ' Nothing is queried when BookKey is empty or is exactly CONTACTS; only the
                    ' cursor is reset.
                    sItemType = ItemTypeKey

                    ' Address lookups join addresses (A), their relations (R) and contacts (I),
                    ' skipping deleted rows. Otherwise A is filtered by item type with quotes
                    ' doubled, so O'X becomes 'O''X'.
                    If AddressContactLookup Then
                        sSelect = " A.ITEMTYPE_KEY='ADDRESS' AND A.ITEM_DELETED IS NULL" & _
                                  " AND R.PARENT_KEY = A.ITEM_KEY AND R.CHILD_KEY = I.ITEM_KEY AND R.CHILD_TYPE = 'CONTACT' AND R.ITEMREL_DELETED IS NULL" & _
                                  " AND I.ITEMTYPE_KEY='CONTACT' AND I.ITEM_DELETED IS NULL"
                    Else
                        sSelect = "A.ITEMTYPE_KEY = '" & sItemType.Replace("'", "''") & "' AND A.ITEM_DELETED IS NULL"
                    End If

                    ' Flat books restrict A to direct children of BookKey; hierarchical books
                    ' leave the parent to the hierarchical server call.
                    If Not IsHierarchicalBook Then
                        sSelect = "A.IT_PARENT_KEY = '" & BookKey.Replace("'", "''") & "' AND " & sSelect
                    End If

                    ' Root types use a "|TYPE|" list. Replacing "|ADDRESS|" with "|" keeps the
                    ' separators, so "|DOCUMENT|ADDRESS|FOLDER|" becomes "|DOCUMENT|FOLDER|".
                    Dim sRootItemTypes As String = Server.RootItemTypes

                    If sRootItemTypes.Length = 0 Then
                        sRootItemTypes = "|DOCUMENT|FOLDER|LBCATALOG|DSPITEM|"
                    Else
                        sRootItemTypes = sRootItemTypes.Replace("|ADDRESS|", "|")
                        sRootItemTypes = sRootItemTypes.Replace("|CONTACT|", "|")
                    End If

                    ' Processed items are hidden only when the item type is a root type, the
                    ' book's handled items are read-only, the user may not edit processed items,
                    ' and the hiding check above is on.
                    If sRootItemTypes.IndexOf("|" & sItemType.Trim.ToUpper & "|") >= 0 AndAlso Server.AreHandledItemReadOnly(BookKey) Then
                        If Not User.MayEditProcessedItem Then
                            If bCheckHidingOfOldVersions Then
                                sSelect = sSelect & " AND (A.PROCESSED='N' OR A.PROCESSED IS NULL)"
                            End If
                        End If
                    End If


                    ' build the what and where parts of the new sql statement.
                    Dim iCol As Integer
                    Dim sWhat As String
                    sWhat = ""
                    ' Rebuilt from the columns below, so it holds exactly the filters used by this
                    ' query.
                    m_sPrevFilter.Clear()

                    Dim bSearchFilterAsXML As Boolean = False
                    ' Server-side XML filtering is used only outside a sub-book search.
                    If Not SearchSubBooks Then
                        bSearchFilterAsXML = Server.FilterAsXML
                    End If

                    Dim sFilterXML As String = String.Empty

                    Dim sPrefix As String = String.Empty
                    ' -1 means no column had filter text; the lengths below count trimmed
                    ' characters.
                    Dim i_iMaxFilterLength As Integer = -1
                    Dim i_iMaxStrictFilterLength As Integer = -1, bFilterLength As Boolean = False, sHiddenField As String = String.Empty, sFieldNames As String = String.Empty

                    For iCol = 0 To dgrRelItems.Columns.Count - 1
                        ' Columns without a DataField (the checkbox and button columns) add
                        ' nothing to the query.
                        If dgrRelItems.Columns(iCol).DataField.Length > 0 Then
                            'only use it for the where clause not for building the what clause.
                            sValue = dgrRelItems.Columns.Item(iCol).DataField

                            ' FOLDERTABS and columns whose DataField starts with
                            ' HIERARCHICALSUBBOOK are left out of both the column list and the
                            ' filters.
                            If String.Compare(sValue, "FOLDERTABS") <> 0 AndAlso Not sValue.StartsWith("HIERARCHICALSUBBOOK") Then
                                ' In address lookups COMPANY comes from the address, PARENT_KEY is
                                ' the address key under that alias, and every other field comes
                                ' from the contact.
                                If AddressContactLookup Then
                                    If sValue = "COMPANY" Then
                                        sValue = "A." & sValue
                                    ElseIf sValue = "PARENT_KEY" Then 'contact
                                        sValue = "A.ITEM_KEY AS PARENT_KEY" 'contact
                                    Else
                                        sValue = "I." & sValue
                                    End If
                                End If

                                ' Builds a comma-separated column list such as "SUBJECT,
                                ' ITEM_KEY"; later steps prefix each entry by replacing every ",
                                ' ".
                                If sWhat <> "" Then
                                    sWhat = sWhat & ", " & sValue
                                Else
                                    sWhat = sValue
                                End If

                                'Set the maximum length filter to check
                                If dgrRelItems.Columns.Item(iCol).FilterText.Trim.Length <> 0 Then
                                    ' Tracks the longest trimmed filter over all columns; the
                                    ' large-book check below needs at least 3 characters.
                                    i_iMaxFilterLength = Math.Max(dgrRelItems.Columns.Item(iCol).FilterText.Trim.Length, i_iMaxFilterLength)
                                End If

                                'Set the strict filtering length
                                If UseStrictFilterCondition AndAlso Server.IndexFieldList.Length > 0 Then
                                    ' Strict mode tracks the longest filter among index fields,
                                    ' matched as a substring of IndexFieldList, and collects their
                                    ' quoted captions joined by "|" for the warning message.
                                    If (Server.IndexFieldList.IndexOf(dgrRelItems.Columns.Item(iCol).DataField) >= 0) Then
                                        i_iMaxStrictFilterLength = Math.Max(dgrRelItems.Columns.Item(iCol).FilterText.Trim.Length, i_iMaxStrictFilterLength)
                                        If sFieldNames.Length > 0 Then
                                            sFieldNames &= "|"
                                        End If
                                        sFieldNames &= "'" & dgrRelItems.Columns.Item(iCol).Caption & "'"
                                    End If
                                End If

                                ' A company filter under 3 characters, including none, blocks the
                                ' address query; any other field only sets the contact prefix.
                                If AddressContactLookup Then
                                    'to allow the filter to be applied in charging this should 
                                    'also be set!
                                    'ignore company, it is in the where part
                                    If sValue = "A.COMPANY" Then 'contact
                                        If dgrRelItems.Columns.Item(iCol).FilterText.Length >= 3 Then
                                            sPrefix = "A."
                                        Else
                                            bFilterLength = True
                                            sHiddenField = dgrRelItems.Columns.Item(iCol).Caption
                                        End If
                                    Else
                                        sPrefix = "I."
                                    End If
                                End If

                                ' A sub-book search with a metadata book filters on the BD alias.
                                If IsHierarchicalBook AndAlso SearchSubBooks AndAlso MetaDataBooKKey.Length > 0 Then
                                    sPrefix = "BD."
                                End If

                                'the filter is applied in the profiling query.
                                If IsHierarchicalBook And Not SearchSubBooks Then
                                    ' In the hierarchical path the filters are not turned into
                                    ' SQL; the column names and texts go to the server call as
                                    ' arrays. sFilterXML stays empty in this path, so the block
                                    ' below is skipped.
                                    If dgrRelItems.Columns.Item(iCol).FilterText.Trim.Length > 0 Then
                                        m_sPrevFilter.Add(dgrRelItems.Columns.Item(iCol).DataField & "|" & dgrRelItems.Columns.Item(iCol).FilterText)

                                        'To Set the sub book ka_item_header table and also the subbook prefix
                                        alColumns.Add(sPrefix & dgrRelItems.Columns.Item(iCol).DataField)
                                        alFilters.Add(dgrRelItems.Columns.Item(iCol).FilterText)
                                    End If
                                Else
                                    'filter the colum value.
                                    sFilterXML = GetFilterQuery(dgrRelItems.Columns.Item(iCol).FilterText, dgrRelItems.Columns.Item(iCol).DataField, m_DbType, sPrefix, String.Empty, False, bSearchFilterAsXML)
                                End If

                                ' GetFilterQuery yields a filter fragment, or "INVALID", or text
                                ' starting with "StrictFilter"; an empty result means the column
                                ' had no usable filter.
                                If sFilterXML.Length > 0 Then
                                    ' Stops at the first invalid filter and keeps "INVALID
                                    ' text|caption" for the message shown below.
                                    If String.Compare(sFilterXML, "INVALID", True) = 0 Then
                                        sFilter = "INVALID " & dgrRelItems.Columns.Item(iCol).FilterText & "|" & dgrRelItems.Columns.Item(iCol).Caption
                                        Exit For
                                    End If

                                    ' Stops with "key|caption", where the key is the resource name
                                    ' of the strict-filter message shown below.
                                    If UseStrictFilterCondition And sFilterXML.StartsWith("StrictFilter") Then
                                        sFilter = sFilterXML & "|" & dgrRelItems.Columns.Item(iCol).Caption
                                        Exit For
                                    End If

                                    ' Recorded so FormatDataGrid can restore this filter after the
                                    ' rebind.
                                    m_sPrevFilter.Add(dgrRelItems.Columns.Item(iCol).DataField & "|" & dgrRelItems.Columns.Item(iCol).FilterText)

                                    'add additional filter syntax so to join the previous column filters
                                    'only when filtering is not done at the server side
                                    If sFilter <> "" AndAlso Not bSearchFilterAsXML Then
                                        ' SQL fragments are joined with AND; XML fragments are
                                        ' simply concatenated after one another.
                                        sFilter &= " AND "
                                    End If

                                    sFilter = sFilter & sFilterXML
                                End If
                            End If
                        End If
                    Next

                    ' Large books need a filter of at least 3 characters. With no filter at all,
                    ' the method returns silently; the message appears only when some filter was
                    ' typed.
                    If IsLargeBook AndAlso i_iMaxFilterLength < 3 Then

                        Cursor = Cursors.Default

                        If i_iMaxFilterLength > 0 Then
                            MsgBox(LoadString("FilterTooShort"), MsgBoxStyle.OkOnly + MsgBoxStyle.ApplicationModal, "JOIN Now")
                        End If

                        Exit Sub
                    ElseIf bFilterLength Then
                        ' The short company filter flag is also set when company has no filter, so
                        ' then any other typed filter brings up this message.
                        Cursor = Cursors.Default

                        If i_iMaxFilterLength > 0 Then
                            MsgBox(LoadString("ADDRESSLOOKUPERROR").Replace("%1", sHiddenField), MsgBoxStyle.OkOnly + MsgBoxStyle.ApplicationModal, "JOIN Now")
                        End If
                        Exit Sub
                    ElseIf UseStrictFilterCondition AndAlso i_iMaxStrictFilterLength < 4 Then
                        ' Strict mode needs an index-field filter of at least 4 characters; the
                        ' message lists those fields.
                        Cursor = Cursors.Default

                        If i_iMaxFilterLength > 0 Then
                            ' The last "|" becomes the localised "or", the rest become commas:
                            ' "'A'|'B'|'C'" turns into "'A', 'B' or 'C'".
                            Dim iIndexOf As Integer = sFieldNames.LastIndexOf("|")
                            If iIndexOf > 0 Then
                                sFieldNames = sFieldNames.Substring(0, iIndexOf) + " " + LoadString("StrictFilterOr") + " " + sFieldNames.Substring(iIndexOf + 1)
                            End If
                            sFieldNames = sFieldNames.Replace("|", ", ")
                            MsgBox(LoadString("StrictFilterTextLength").Replace("%1", sFieldNames), MsgBoxStyle.OkOnly + MsgBoxStyle.ApplicationModal, "JOIN Now")
                        End If

                        Exit Sub
                    End If

                    ' Folder results get a FOLDERTABS column filled with the default tab name
                    ' before binding.
                    If String.Compare(ItemTypeKey, "FOLDER", True) = 0 Then
                        bIsFolder = True
                    End If

                    ' The process name is the default search context; address lookups replace it
                    ' below.
                    Dim sSearchAs As String = ProcessName

                    ' Add the filter where part to the existing search string...
                    If sFilter.Length > 0 OrElse (IsHierarchicalBook AndAlso sSelect.Length > 0) Then

                        ' Invalid or strict-filter results only show a message; nothing is queried
                        ' or rebound.
                        If sFilter.StartsWith("INVALID") Then
                            Dim arrInvalid As String()

                            ' "INVALID abc|Subject" splits into the filter text and the column
                            ' caption for the %1 and %2 placeholders.
                            arrInvalid = sFilter.Replace("INVALID ", "").Split(New Char() {"|"c})
                            MsgBox(LoadString("InvalidFilter").Replace("%1", arrInvalid(0)).Replace("%2", arrInvalid(1)), MsgBoxStyle.Information + MsgBoxStyle.ApplicationModal, "JOIN Now")
                        ElseIf UseStrictFilterCondition And sFilter.StartsWith("StrictFilter") Then
                            ' The first part names the message resource and the second replaces %1
                            ' with the caption.
                            Dim arrStrictFilter() As String = sFilter.Split(New Char() {"|"c})
                            MsgBox(LoadString(arrStrictFilter(0)).Replace("%1", arrStrictFilter(1)), MsgBoxStyle.Information + MsgBoxStyle.ApplicationModal, "JOIN Now")
                        ElseIf sFilter.Length = 0 AndAlso IsHierarchicalBook AndAlso alFilters.Count = 0 AndAlso m_sSelectedBooks.Count < 2 AndAlso Not SearchSubBooks Then
                            'bind the complete sub booklist if no filter is applied and single sublevel got selected
                            If sSelect.Length > 0 Then
                                sSelect = sSelect & " AND"
                            End If
                            ' A single hierarchical level with no filters lists the direct
                            ' children of BookKey through the plain call, and keeps selection-list
                            ' mode.
                            sSelect &= " A.IT_PARENT_KEY = '" & BookKey.Replace("'", "''") & "'"
                            m_dsListItems = Server.GetListItems(sWhat, sSelect, String.Empty, bCheckHidingOfOldVersions)
                            FormatDataGrid(m_dsListItems, m_bIsSelectionList)
                        Else
                            ' In XML mode the base clause is XML-encoded inside a FILTERSQL
                            ' element followed by the filter fragments; otherwise the filter is
                            ' appended with AND.
                            If sFilter.Length > 0 Then
                                If bSearchFilterAsXML Then
                                    sSelect = "<FILTERSQL>" & XMLEncode(sSelect) & "</FILTERSQL>" & sFilter
                                Else
                                    sSelect = sSelect & " AND " & sFilter
                                End If
                            End If

                            ' Address lookups always run under the ADDRESSCONTACTLOOKUP search
                            ' context.
                            If AddressContactLookup Then
                                sSearchAs = "ADDRESSCONTACTLOOKUP"
                            End If

                            Dim dsListItems As DataSet

                            ' A sub-book search hands off to QueryHierarchicalSubBooks, with "1=1"
                            ' standing in for an empty filter, and returns; that method resets the
                            ' cursor.
                            If IsHierarchicalBook Then
                                If SearchSubBooks Then
                                    If sFilter Is Nothing OrElse sFilter.Length = 0 Then
                                        sFilter = "1=1"
                                    End If
                                    QueryHierarchicalSubBooks(sFilter)
                                    Exit Sub
                                End If

                                ' sValue holds the last DataField the column loop read.
                                ' FormatDataGrid adds IT_PARENT_KEY or PARENT_KEY last, so this
                                ' normally picks the A. prefix.
                                If String.Compare(sValue, "COMPANY", True) = 0 OrElse sValue.EndsWith("PARENT_KEY") Then
                                    'contact selection
                                    sPrefix = "A."
                                End If

                                ' Prefixes every column entry and every column in the list:
                                ' "SUBJECT, ITEM_KEY" with "A." becomes "A.SUBJECT, A.ITEM_KEY".
                                ' Address lookups were already prefixed in the loop.
                                If Not AddressContactLookup Then
                                    For i = 0 To alColumns.ToArray.Length - 1
                                        alColumns(i) = sPrefix + alColumns(i)
                                    Next

                                    sWhat = sPrefix + sWhat.Replace(", ", ", " + sPrefix)
                                End If

                                ' With a deeper path, the last selected book is queried with True
                                ' as the second argument; otherwise BookKey is queried with False.
                                If Not m_sSelectedBooks Is Nothing AndAlso m_sSelectedBooks.Count > 1 Then
                                    dsListItems = Server.GetHierarchicalBookListItems(CStr(m_sSelectedBooks(m_sSelectedBooks.Count - 1)), True, DirectCast(alColumns.ToArray(String.Empty.GetType), String()), DirectCast(alFilters.ToArray(String.Empty.GetType), String()), sWhat, sSelect, sSearchAs, sPrefix, bCheckHidingOfOldVersions)
                                Else
                                    dsListItems = Server.GetHierarchicalBookListItems(BookKey, False, DirectCast(alColumns.ToArray(String.Empty.GetType), String()), DirectCast(alFilters.ToArray(String.Empty.GetType), String()), sWhat, sSelect, sSearchAs, sPrefix, bCheckHidingOfOldVersions)
                                End If
                            Else
                                ' Go get the items of requested type that are linked to the collection
                                Dim sPrefix1 As String

                                ' The prefix is a bare letter here; the "." is added when the
                                ' column list is rewritten.
                                If String.Compare(sValue, "COMPANY", True) = 0 OrElse sValue.EndsWith("PARENT_KEY") Then
                                    sPrefix1 = "A"
                                Else
                                    sPrefix1 = "I"
                                End If

                                If Not AddressContactLookup Then
                                    sWhat = sPrefix1 & "." & sWhat.Replace(", ", ", " & sPrefix1 & ".")
                                End If


                                ' The server's FilterAsXML setting decides the call, and the
                                ' filtered call also receives the prefix and the book key.
                                If Server.FilterAsXML Then
                                    dsListItems = Server.GetFilteredListItems(sWhat, sSelect, sSearchAs, bCheckHidingOfOldVersions, sPrefix1, BookKey)
                                Else
                                    dsListItems = Server.GetListItems(sWhat, sSelect, sSearchAs, bCheckHidingOfOldVersions)
                                End If
                            End If

                            ' A Nothing or table-less result leaves the grid as it was; otherwise
                            ' it is rebound with selection-list mode off.
                            If Not dsListItems Is Nothing AndAlso dsListItems.Tables.Count > 0 Then
                                If bIsFolder Then
                                    FillDefaultFolderTabs(dsListItems, sDefault)
                                End If

                                FormatDataGrid(dsListItems, False)
                            End If
                        End If
                    Else
                        ' Go get the items of requested type that are linked to the collection
                        m_dsListItems = Server.GetListItems(sWhat, sSelect, sSearchAs, bCheckHidingOfOldVersions)


                        If bIsFolder Then
                            FillDefaultFolderTabs(m_dsListItems, sDefault)
                        End If

                        ' With no filter, the plain listing is bound and keeps the current
                        ' selection-list mode.
                        FormatDataGrid(m_dsListItems, m_bIsSelectionList)
                    End If
                End If
            Catch ex As Exception
                LogError(ex, "QueryData")
            End Try

            ' Reached on every path that does not return early, including after a logged
            ' exception.
            Cursor = Cursors.Default
        Catch ex As Exception
            LogError(ex, "frmSelectRelItem.QueryData()")
        End Try
    End Sub

    ''' <summary>
    ''' Gives every row the default folder tab and resets the per-row tab array. ReDim uses the row
    ''' count as the upper bound, so 3 rows give slots 0 to 3, all Nothing.
    ''' </summary>
    Private Sub FillDefaultFolderTabs(ByRef dsDataSet As DataSet, ByVal sDefaultFolderTab As String)
        Dim iDataRowCount As Long

        Try
            If Not dsDataSet Is Nothing AndAlso dsDataSet.Tables.Count > 0 Then

                ReDim m_saFolderTabs(dsDataSet.Tables.Item(0).Rows.Count)

                ' The FOLDERTABS column is added only when missing, so a server-supplied column is
                ' reused.
                If Not dsDataSet.Tables.Item(0).Columns.Contains("FOLDERTABS") Then
                    Dim dcColumn As DataColumn = New DataColumn("FOLDERTABS", GetType(String))
                    dsDataSet.Tables(0).Columns.Add(dcColumn)
                End If

                For iDataRowCount = 0 To dsDataSet.Tables.Item(0).Rows.Count - 1
                    dsDataSet.Tables.Item(0).Rows(CInt(iDataRowCount)).Item("FOLDERTABS") = sDefaultFolderTab
                Next
            End If
        Catch ex As Exception
            LogError(ex, "SelectRelItemControl.FillDefaultFolderTabs()")
        End Try
    End Sub

    ''' <summary>
    ''' Lists sub-books for a sub-book search. Without an exclusive parent, or with a metadata book,
    ''' the server searches with the filter. Otherwise the sub-books of the exclusive parent are
    ''' fetched and filtered locally. A metadata book gets the normal profile-driven grid; otherwise
    ''' a minimal checkbox, sublevel and ITEM_KEY grid is built.
    ''' </summary>
    Private Sub QueryHierarchicalSubBooks(ByVal sFilter As String)
        Dim dsTree As DataSet
        Dim dt As DataTable = Nothing
        Dim Rws() As DataRow

        Try
            If BookKey.Length > 0 Then
                ' Uses the non-short-circuit Or; both sides are length checks on properties that
                ' never return Nothing here.
                If (ExclusiveParentFolderKey.Length = 0 Or MetaDataBooKKey.Length > 0) Then
                    ' BD.BOOKNAME is replaced first so it becomes B.TEXT1 rather than BD.TEXT1;
                    ' the remaining bare BOOKNAME names become TEXT1.
                    sFilter = Replace(sFilter, "BD.BOOKNAME", "B.TEXT1")
                    sFilter = Replace(sFilter, "BOOKNAME", "TEXT1")

                    dsTree = Server.SearchSubBooks(BookKey, sFilter, -1, 50)
                    If Not dsTree Is Nothing AndAlso dsTree.Tables.Count > 0 Then
                        dt = dsTree.Tables(0)
                    End If
                Else
                    ' The local path renames DISPLAYMEMBER and VALUEMEMBER to BOOKNAME and
                    ' ITEM_KEY, so the filter and the grid can use those names.
                    dsTree = Server.GetSubBooks(BookKey, ExclusiveParentFolderKey)
                    If Not dsTree Is Nothing AndAlso dsTree.Tables.Count > 0 Then
                        dsTree.Tables(0).Columns.Item("DISPLAYMEMBER").ColumnName = "BOOKNAME"
                        dsTree.Tables(0).Columns.Item("VALUEMEMBER").ColumnName = "ITEM_KEY"

                        ' Undoes the TEXT1 naming, because the local table calls the column
                        ' BOOKNAME.
                        sFilter = Replace(sFilter, "TEXT1", "BOOKNAME")

                        ' Matching rows are copied into an empty clone, so the bound table holds
                        ' only the filtered sub-books.
                        dt = dsTree.Clone.Tables(0)
                        Rws = dsTree.Tables(0).Select(sFilter)

                        If (Not Rws Is Nothing) Then
                            Dim Rw As DataRow
                            For Each Rw In Rws
                                dt.Rows.Add(Rw.ItemArray)
                            Next
                        End If
                    End If
                End If
                If Not dt Is Nothing Then
                    ' The metadata branch is reached only through the server search, so dsTree
                    ' here is that search result. The profile is reloaded only if one was already
                    ' loaded.
                    If (MetaDataBooKKey.Length > 0) Then
                        If Not m_dsItemProfile Is Nothing Then
                            If AddressContactLookup Then
                                m_dsItemProfile = Server.GetAddressContactProfile(MetaDataBooKKey)
                            Else
                                m_dsItemProfile = Server.GetItemProfile(MetaDataBooKKey, True, False)
                            End If
                        End If

                        FormatDataGrid(dsTree, False)
                    Else
                        Dim dcColumn As C1DataColumn
                        Dim iColumnIndex As Integer

                        Try
                            ' A failed unbind is retried once and ignored.
                            dgrRelItems.DataSource = Nothing
                        Catch e As ArgumentException
                            ' ignore exception
                            dgrRelItems.DataSource = Nothing
                        End Try

                        ' The filter bar is switched on so the user can keep filtering the
                        ' sub-book list.
                        dgrRelItems.FilterBar = True
                        dgrRelItems.DataSource = dt
                        dgrRelItems.Columns.Clear()

                        'col[0] the checkbox column
                        iColumnIndex = 0

                        ' Unbound checkbox column with default "0" and style 13, sized like the
                        ' one FormatDataGrid builds.
                        dcColumn = CreateGridColumn(" ", String.Empty, "0", C1.Win.C1TrueDBGrid.PresentationEnum.CheckBox)
                        AddGridColumn(dcColumn, iColumnIndex, True, 15, 13)
                        iColumnIndex += 1

                        If dt.Columns.Contains("BOOKNAME") Then
                            dcColumn = CreateGridColumn(LoadString("sublevel"), "BOOKNAME", String.Empty, C1.Win.C1TrueDBGrid.PresentationEnum.Normal)
                            AddGridColumn(dcColumn, iColumnIndex, True, 50, 0)
                            iColumnIndex += 1
                        End If

                        ' Keeps ITEM_KEY available by name for selection handling on these rows.
                        AddItemKeyColumn()
                        dgrRelItems.Rebind(True)
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex)
        End Try

        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Holds the folder tab chosen on each grid row, indexed by bookmark. FillDefaultFolderTabs
    ''' resizes it, ComboSelect writes it and the selection code reads it.
    ''' </summary>
    Private m_saFolderTabs(-1) As String ' stores the currently selected foldertab values.
    Private m_bLargeBooks() As Boolean ' Indicates folders that should show hierarchical listbooks criteria.

    ''' <summary>
    ''' Supplies the checkbox column's value for each row: "1" when the row's key is in the
    ''' selection, otherwise "0". Any lookup error also gives "0".
    ''' </summary>
    Private Sub dgrRelItems_UnboundColumnFetch(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.UnboundColumnFetchEventArgs) Handles dgrRelItems.UnboundColumnFetch
        Dim sKey As String

        Try
            ' Address rows use "item|parent" keys, matching how BeforeColUpdate stores them.
            If AddressContactLookup Then
                sKey = dgrRelItems.Item(e.Row)("ITEM_KEY").ToString.TrimEnd & "|" & dgrRelItems.Item(e.Row, "PARENT_KEY").ToString.TrimEnd
            Else
                sKey = dgrRelItems.Item(e.Row)("ITEM_KEY").ToString.TrimEnd
            End If

            e.Value = CStr(IIf(IsSelected(sKey).Length > 0, "1", "0"))
        Catch ex As Exception
            e.Value = "0"
        End Try
    End Sub

    ''' <summary>
    ''' Returns the stored key that matches sItemKey, or an empty string. Trailing '|' is trimmed
    ''' from the argument first. A longer stored key matches when it starts with the argument and '|',
    ''' compared case-sensitively, so "K1" finds "K1|P9". Otherwise the whole key is compared
    ''' case-insensitively.
    ''' </summary>
    Private Function IsSelected(ByVal sItemKey As String) As String
        Dim bResult As Boolean

        ' An empty or Nothing key never matches anything.
        If sItemKey Is Nothing OrElse sItemKey.Length = 0 Then
            Return String.Empty
        Else
            sItemKey = sItemKey.TrimEnd("|"c)
        End If

        For Each sKey As String In m_sSelectedKeys
            If sKey.Length > sItemKey.Length Then
                bResult = sKey.StartsWith(sItemKey & "|", StringComparison.Ordinal)
            Else
                bResult = (String.Compare(sKey, sItemKey, True) = 0)
            End If

            If bResult Then
                Return sKey
            End If
        Next

        Return String.Empty
    End Function

    ''' <summary>
    ''' Handles edits outside the filter bar only. A checkbox edit toggles the row's key in the
    ''' selection; a FOLDERTABS edit records the row's folder tab. The wait cursor is always reset.
    ''' </summary>
    Private Sub dgrRelItems_BeforeColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs) Handles dgrRelItems.BeforeColUpdate
        Dim iCurRow As Integer
        Dim sKey As String

        'Load string resources
        Dim rm As New Resources.ResourceManager(GetType(frmSelectRelItem))

        Try
            If Not dgrRelItems.FilterActive Then
                Cursor = Cursors.WaitCursor

                ' Bookmark is the current row, used for both the key lookup and the folder-tab
                ' index.
                iCurRow = dgrRelItems.Bookmark
                sKey = dgrRelItems.Item(iCurRow)("ITEM_KEY").ToString.TrimEnd

                If AddressContactLookup Then
                    sKey &= "|" & dgrRelItems.Item(iCurRow, "PARENT_KEY").ToString.TrimEnd
                End If

                ' Column 0 is the checkbox column that FormatDataGrid and
                ' QueryHierarchicalSubBooks both insert first.
                If e.ColIndex = 0 Then
                    'Toggles the selected value and updates list.
                    ToggleCheckboxValue(sKey, iCurRow)
                    'Set cancel on True, to prevent user from toggling on mouse
                    If m_bIsSelectionList Then
                        ' In selection-list mode the grid's own edit is cancelled, leaving the
                        ' display to UnboundColumnFetch, which already reflects the toggle.
                        e.Cancel = True
                    End If
                ElseIf String.Compare(e.Column.DataColumn.DataField, "FOLDERTABS") = 0 Then
                    SetSelectedFolderTabKey(sKey, iCurRow)
                End If
            End If

        Catch ex As Exception
            LogError(ex, "dgrRelItems.BeforeColUpdate")
        End Try

        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Flips one key. Unchecking removes the stored key and that row's folder tab. Checking first
    ''' clears everything under MaxOneSelection, records the hierarchical path, adds the key and its
    ''' tab, and then syncs SelectedItems through UpdateSelectedItems.
    ''' </summary>
    Private Sub ToggleCheckboxValue(ByVal sItemKey As String, ByVal iCurrentRow As Integer)
        Try
            Dim sSelectedFolderTabKey As String = String.Empty
            Dim bAdded As Boolean = False
            Dim sKey As String

            'Is CheckBox checked?
            sKey = IsSelected(sItemKey)

            ' IsSelected returns the stored form of the key, which is what has to be removed from
            ' the list.
            If sKey.Length > 0 Then 'currently checked?
                m_sSelectedKeys.Remove(sKey)

                ' The folder-tab array may be shorter than the grid, for example before any folder
                ' results are loaded, so the row index is checked first.
                If sItemKey.Length > 0 AndAlso m_saFolderTabs.Length > iCurrentRow Then
                    sSelectedFolderTabKey = m_saFolderTabs(iCurrentRow)

                    If Not sSelectedFolderTabKey Is Nothing AndAlso m_sSelectedFolderTabsKeys.Contains(sSelectedFolderTabKey) Then
                        m_sSelectedFolderTabsKeys.Remove(sSelectedFolderTabKey)
                    End If
                End If
            Else
                If (MaxOneSelection) Then
                    ' only one selection is allowed so make sure that we clear it.
                    m_sSelectedKeys.Clear()
                    m_sSelectedFolderTabsKeys.Clear()
                End If

                ' For a hierarchical row with BOOKDEPARTMENT "B0|B1" and key "K", the path becomes
                ' "B0|B1|K". With an exclusive parent, the path is the key alone.
                If IsHierarchicalBook AndAlso ContainsColumn(CType(dgrRelItems.DataSource, DataTable), "BOOKDEPARTMENT") Then
                    SelectedHierarchicalBookPath = dgrRelItems.Item(iCurrentRow)("BOOKDEPARTMENT").ToString.TrimEnd
                    SelectedHierarchicalBookPath = SelectedHierarchicalBookPath & "|" & sItemKey
                ElseIf ExclusiveParentFolderKey.Length > 0 Then
                    SelectedHierarchicalBookPath = sItemKey
                End If

                ' Added before UpdateSelectedItems runs, so the event it raises already sees the
                ' new key.
                m_sSelectedKeys.Add(sItemKey)
                'selected folder tab key
                SetSelectedFolderTabKey(sItemKey, iCurrentRow)
                bAdded = True
            End If

            'updaste seletedItemKeys and rowIds
            UpdateSelectedItems(sItemKey, bAdded)
        Catch ex As Exception
            LogError(ex, "ToggleCheckboxValue")
        End Try
    End Sub

    ''' <summary>
    ''' Returns False for a Nothing table or an empty column name, so callers need no null checks.
    ''' </summary>
    Private Function ContainsColumn(ByVal oDataTable As DataTable, ByVal sColumnName As String) As Boolean
        Dim bResult As Boolean = False

        If Not IsNullOrEmpty(sColumnName) Then
            bResult = Not oDataTable Is Nothing AndAlso oDataTable.Columns.Contains(sColumnName)
        End If

        Return bResult
    End Function

    ''' <summary>
    ''' While in the filter bar, Tab moves between columns; in the data rows it moves focus to the
    ''' next control.
    ''' </summary>
    Private Sub dgrRelItems_RowColChange(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.RowColChangeEventArgs) Handles dgrRelItems.RowColChange
        If dgrRelItems.FilterActive Then
            dgrRelItems.TabAction = C1.Win.C1TrueDBGrid.TabActionEnum.ColumnNavigation
        Else
            dgrRelItems.TabAction = C1.Win.C1TrueDBGrid.TabActionEnum.ControlNavigation
        End If
    End Sub

    ''' <summary>
    ''' Each entry is an ITEM_KEY, or "ITEM_KEY|PARENT_KEY" for address lookups. InitializeControl
    ''' and the Selection setter replace the whole list.
    ''' </summary>
    Private m_sSelectedKeys As New ArrayList ' contain the current selected keys.
    ''' <summary>
    ''' Folder tab keys of the selected rows, each kept once.
    ''' </summary>
    Private m_sSelectedFolderTabsKeys As New ArrayList
    ''' <summary>
    ''' The setter keeps the caller's ArrayList itself, so later changes on either side are shared;
    ''' it also records the initial count.
    ''' </summary>
    Public Property Selection() As ArrayList
        Get
            Return m_sSelectedKeys
        End Get
        Set(ByVal Value As ArrayList)
            m_sSelectedKeys = Value
            m_iInitialSelectionCount = m_sSelectedKeys.Count
        End Set
    End Property

    Public Property SelectedItems() As DataSet
        Get
            ' Created on first read with one empty ITEM table, so Tables(0) always exists for
            ' UpdateSelectedItems.
            If m_dsSelectedItems Is Nothing Then
                m_dsSelectedItems = New DataSet
                m_dsSelectedItems.Tables.Add("ITEM")
            End If
            Return m_dsSelectedItems
        End Get
        Set(ByVal Value As DataSet)
            m_dsSelectedItems = Value
        End Set
    End Property


    Public Property FolderTabSelection() As ArrayList
        Get
            Return m_sSelectedFolderTabsKeys
        End Get
        Set(ByVal Value As ArrayList)
            m_sSelectedFolderTabsKeys = Value
        End Set
    End Property

    ''' <summary>
    ''' Key of the row whose folder-tab list was loaded last, so clicking the same row again skips
    ''' the server call.
    ''' </summary>
    Private sLastItemKey As String
    ''' <summary>
    ''' Clicking a FOLDERTABS cell loads that row's folder tabs into the combo. Under
    ''' MaxOneSelection, clicking any other non-checkbox cell toggles the row, which unchecks it if
    ''' it was already selected.
    ''' </summary>
    Private Sub dgrRelItems_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles dgrRelItems.MouseDown
        Dim iCell As Integer, iCol As Integer
        Dim sKey As String
        Dim dcComboColumn As C1DataColumn

        Try
            Cursor = Cursors.WaitCursor

            ' CellContaining reports whether the point is over a cell and returns its row and
            ' column.
            If dgrRelItems.CellContaining(e.X, e.Y, iCell, iCol) Then

                If iCell > -1 And iCol > -1 Then
                    sKey = dgrRelItems.Item(iCell, "ITEM_KEY").ToString.TrimEnd

                    If dgrRelItems.Columns.Item(iCol).DataField = "FOLDERTABS" Then
                        If sKey <> sLastItemKey Then
                            dgrRelItems.AllowUpdate = True
                            dgrRelItems.Splits(0).DisplayColumns.Item(iCol).Style = dgrRelItems.Styles(13)
                            dgrRelItems.Columns.Item(iCol).ValueItems.Values.Clear()
                            sLastItemKey = sKey

                            ' Add the folder tab values to the drop down box values.
                            If sKey <> String.Empty Then
                                ' Items are read through the column's ValueItems, so the combo
                                ' offers only this row's tabs.
                                dcComboColumn = dgrRelItems.Columns.Item(iCol)
                                Call GetGridFolderTab(sKey, dcComboColumn.ValueItems)
                            End If
                        End If
                    ElseIf MaxOneSelection And iCol > 0 Then
                        ' The checkbox cell is set before the toggle; the rebind then redraws
                        ' every row from the selection list.
                        dgrRelItems.Item(iCell, 0) = "1"
                        Call ToggleCheckboxValue(sKey, iCell)
                        dgrRelItems.Rebind(True)
                    End If
                End If
            End If
        Catch ex As Exception
            LogError(ex, "dgrRelItems_MouseDown")
        End Try

        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Fills one level's drop-down. It optionally starts with a "selection" entry, then an entry
    ''' with empty text whose value is the root book, followed by the server's sub-books. Both
    ''' entries are inserted into the given dataset itself. With the selection entry, the default
    ''' becomes item 0 even when a path match was found. An empty dataset leaves the list cleared.
    ''' </summary>
    Private Sub GetGridSubBooks(ByVal sRootBookKey As String, ByRef dsSubBooks As DataSet, ByRef viCollection As C1.Win.C1TrueDBGrid.ValueItems, ByVal iHierarchyBookIndex As Integer, ByVal bShowSelection As Boolean)
        Dim drNewRow As DataRow
        Dim iCurrentRow As Integer
        'Load string resources
        Dim rm As New Resources.ResourceManager(GetType(frmSelectRelItem))

        Cursor = Cursors.WaitCursor
        Try
            viCollection.Values.Clear()

            ' Requires at least one sub-book row; otherwise the drop-down stays empty.
            If Not (dsSubBooks Is Nothing) AndAlso dsSubBooks.Tables.Count > 0 AndAlso dsSubBooks.Tables(0).Rows.Count > 0 AndAlso Not dsSubBooks Is Nothing AndAlso dsSubBooks.Tables.Count > 0 AndAlso dsSubBooks.Tables(0).Rows.Count > 0 Then
                iCurrentRow = 0

                If bShowSelection Then
                    drNewRow = dsSubBooks.Tables(0).NewRow
                    drNewRow.Item("DISPLAYMEMBER") = rm.GetString("dgrRelItems.Subbooks.Selection")
                    drNewRow.Item("VALUEMEMBER") = rm.GetString("dgrRelItems.Subbooks.Selection")
                    drNewRow.Item("CHILDS") = 0
                    dsSubBooks.Tables(0).Rows.InsertAt(drNewRow, iCurrentRow)

                    iCurrentRow += 1
                End If

                drNewRow = dsSubBooks.Tables(0).NewRow
                drNewRow.Item("DISPLAYMEMBER") = String.Empty
                drNewRow.Item("VALUEMEMBER") = sRootBookKey
                drNewRow.Item("CHILDS") = 0

                dsSubBooks.Tables(0).Rows.InsertAt(drNewRow, iCurrentRow)

                ' iHierarchyBookIndex is the column position, so subtracting one gives the index
                ' in m_sSelectedBooks of the book to preselect.
                Call FillGridDropdownValues(dsSubBooks, viCollection, True, iHierarchyBookIndex - 1)

                If bShowSelection Then
                    viCollection.DefaultItem = 0
                End If
            End If
        Catch ex As Exception
            LogError(ex, "GetGridSubBooks")
        End Try

        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Loads the folder tabs of one folder item from the server into a combo's list; an empty key
    ''' loads nothing.
    ''' </summary>
    Private Sub GetGridFolderTab(ByVal sFolderItemKey As String, ByRef viCollection As C1.Win.C1TrueDBGrid.ValueItems)
        Dim dsFolderTabs As DataSet

        Cursor = Cursors.WaitCursor

        Try
            If sFolderItemKey.Length > 0 Then
                dsFolderTabs = Server.GetFolderTabs(sFolderItemKey)
                FillGridDropdownValues(dsFolderTabs, viCollection)
            End If
        Catch ex As Exception
            LogError(ex, "GetGridFolderTab")
        End Try

        Cursor = Cursors.Default
    End Sub

    Private m_sHierarchicalSubBooks As Hashtable
    Private m_bHierarchicalBooks() As Boolean ' Indicate the hierarchical books.

    ''' <summary>
    ''' Turns DISPLAYMEMBER/VALUEMEMBER rows into combo entries. Translate lets the grid show the
    ''' display text for a stored value. For hierarchy drop-downs, each non-empty display text is
    ''' also mapped to "value|CHILDS". The entry matching the next book in the path becomes the
    ''' default, so the drop-down listing B0's sub-books preselects B1.
    ''' </summary>
    Private Sub FillGridDropdownValues(ByVal dsData As DataSet, ByRef viCollection As C1.Win.C1TrueDBGrid.ValueItems, Optional ByVal bHierarchicalBooks As Boolean = False, Optional ByVal iHierarchyBookIndex As Integer = -1)
        Dim iCurrentRow As Integer
        Dim viFolDropDownValues As C1.Win.C1TrueDBGrid.ValueItem
        Dim sDisplayValue As String
        Dim sValue As String

        Try
            If Not viCollection Is Nothing Then
                With viCollection
                    .Translate = True
                    .Values.Clear()

                    If dsData.Tables.Count > 0 And dsData.Tables(0).Rows.Count > 0 Then
                        For iCurrentRow = 0 To dsData.Tables(0).Rows.Count - 1
                            sDisplayValue = ConvertNull(dsData.Tables(0).Rows(iCurrentRow).Item("DISPLAYMEMBER")).Trim
                            sValue = ConvertNull(dsData.Tables(0).Rows(iCurrentRow).Item("VALUEMEMBER")).Trim
                            viFolDropDownValues = New C1.Win.C1TrueDBGrid.ValueItem
                            viFolDropDownValues.DisplayValue = sDisplayValue
                            viFolDropDownValues.Value = sValue

                            .Values.Add(viFolDropDownValues)

                            If bHierarchicalBooks AndAlso sDisplayValue.Length > 0 Then
                                ' Hashtable.Add throws on a repeated display text; the exception
                                ' is logged and the remaining rows are not added.
                                m_sHierarchicalSubBooks.Add(sDisplayValue, sValue & "|" & ConvertNull(dsData.Tables(0).Rows(iCurrentRow).Item("CHILDS")).Trim)
                                ' Matches with a case-sensitive comparison against the path entry
                                ' at the given index, and only when the path is long enough.
                                If iHierarchyBookIndex > -1 AndAlso m_sSelectedBooks.Count > iHierarchyBookIndex AndAlso String.Compare(sValue, CStr(m_sSelectedBooks(iHierarchyBookIndex))) = 0 Then
                                    .DefaultItem = iCurrentRow
                                End If
                            End If
                        Next
                    End If
                End With
            End If
        Catch ex As Exception
            LogError(ex, "FillGridDropdownValues")
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the folder-tab list in step with the selection: a tab is added when its item is
    ''' selected and removed when it is not. Nothing, empty and "None" tabs are ignored.
    ''' </summary>
    Private Sub SetSelectedFolderTabKey(ByVal sItemKey As String, ByVal sFolderTabKey As String)
        Try
            If Not sFolderTabKey Is Nothing AndAlso Not String.Compare(sFolderTabKey, "None", True) = 0 And sFolderTabKey.Length <> 0 Then
                If IsSelected(sItemKey).Length > 0 Then
                    If Not m_sSelectedFolderTabsKeys.Contains(sFolderTabKey) Then
                        m_sSelectedFolderTabsKeys.Add(sFolderTabKey)
                    End If
                Else
                    If m_sSelectedFolderTabsKeys.Contains(sFolderTabKey) Then
                        m_sSelectedFolderTabsKeys.Remove(sFolderTabKey)
                    End If
                End If
            End If
        Catch ex As Exception
            LogError(ex, "SetSelectedFolderTabKey")
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the row's recorded folder tab and applies the rule above; rows beyond the array are
    ''' ignored.
    ''' </summary>
    Private Sub SetSelectedFolderTabKey(ByVal sItemKey As String, ByVal iCurrentRow As Integer)
        Dim sFolderTabKey As String

        Try
            If sItemKey.Length > 0 AndAlso m_saFolderTabs.Length > iCurrentRow Then
                sFolderTabKey = m_saFolderTabs(iCurrentRow)
                Call SetSelectedFolderTabKey(sItemKey, sFolderTabKey)
            End If
        Catch ex As Exception
            LogError(ex, "SetSelectedFolderTabKey")
        End Try
    End Sub

    ''' <summary>
    ''' Handles two kinds of combo. A hierarchy drop-down rewrites the book path and reloads the
    ''' grid. A folder-tab combo records the row's new tab, and switching it to "None" drops the old
    ''' tab from the selected tabs.
    ''' </summary>
    Private Sub dgrRelItems_ComboSelect(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles dgrRelItems.ComboSelect
        Dim sFolderTabKey As String

        Try
            ' Any combo that is not FOLDERTABS and whose position minus one does not exceed the
            ' path length counts as a hierarchy drop-down.
            If Not m_sSelectedBooks Is Nothing AndAlso e.ColIndex - 1 <= m_sSelectedBooks.Count AndAlso Not dgrRelItems.Columns.Item(e.ColIndex).DataField = "FOLDERTABS" Then
                Dim sKey As String
                Dim iSelectedBooksIndex As Integer

                ' The chosen display text is looked up as "bookkey|childcount".
                sKey = CStr(m_sHierarchicalSubBooks.Item(e.Column.DataColumn.FilterText.Trim))
                iSelectedBooksIndex = e.ColIndex

                ' Text not in the map, such as the entry with empty text, falls back to the
                ' column's own book (its Tag) with a child count of 1, one level shallower.
                If sKey Is Nothing OrElse sKey.Length = 0 Then
                    sKey = e.Column.DataColumn.Tag.ToString & "|" & "1"
                    iSelectedBooksIndex = iSelectedBooksIndex - 1
                End If

                If sKey.Length > 0 Then
                    Dim arrKeyDetails() As String
                    Dim iRowSelected As Integer

                    arrKeyDetails = sKey.Split(New Char() {"|"c})

                    ' Cuts the path from the changed level onward. With [B0, B1, B2], picking
                    ' "BX|0" in the column at 2 trims the path to [B0], giving [B0, BX] once
                    ' appended. The fallback for the same column trims it to [] and appends B0.
                    If m_sSelectedBooks.Count >= e.ColIndex Then
                        iSelectedBooksIndex = iSelectedBooksIndex - 1
                        For iRowSelected = iSelectedBooksIndex To m_sSelectedBooks.Count - 1
                            m_sSelectedBooks.RemoveAt(iSelectedBooksIndex)
                        Next
                    End If

                    ' The chosen book is appended only if it is not already in the path.
                    If arrKeyDetails(0).Length > 0 AndAlso Not m_sSelectedBooks.Contains(arrKeyDetails(0)) Then
                        m_sSelectedBooks.Add(arrKeyDetails(0))
                    End If

                    ' Decides whether FormatDataGrid adds a drop-down for the new last book.
                    m_bHasChildBooks = Convert.ToInt32(arrKeyDetails(1)) > 0

                    Call GridHierarchicalDropDownValueChanged(New Object, New System.EventArgs())
                End If
            ElseIf m_saFolderTabs.Length > dgrRelItems.Bookmark Then
                'all further grid layout change done based on the last selected value
                sFolderTabKey = m_saFolderTabs(dgrRelItems.Bookmark)

                ' A case-insensitive comparison against the row's previous tab; only an actual
                ' change to "None" removes that tab.
                If String.Compare(sFolderTabKey, dgrRelItems.Columns.Item(e.ColIndex).Value, True) <> 0 Then
                    ' if the new selected value is None then need to unselect the current row.
                    If dgrRelItems.Columns.Item(e.ColIndex).Value = "None" Then
                        ' remove the current selected folder tab key from the selected collection.
                        m_sSelectedFolderTabsKeys.Remove(sFolderTabKey)
                    End If
                End If

                ' The row's new tab is always recorded, even when it did not change.
                m_saFolderTabs(dgrRelItems.Bookmark) = CStr(dgrRelItems.Columns.Item(e.ColIndex).Value)
            End If
        Catch ex As Exception
            LogError(ex, "dgrRelItems_ComboSelect")
        End Try
    End Sub


    ''' <summary>
    ''' The path of book keys chosen so far. Element 0 is BookKey after IsHierarchicalBook is set,
    ''' and the last element is the book being listed.
    ''' </summary>
    Private m_sSelectedBooks As New ArrayList
    ''' <summary>
    ''' Whether the last chosen book has sub-books, as reported by its drop-down entry.
    ''' </summary>
    Private m_bHasChildBooks As Boolean
    ''' <summary>
    ''' After a path change, reloads the profile of the deepest book, forgets the old filters,
    ''' resets the list outside selection-list mode, rebuilds the columns and queries again.
    ''' </summary>
    Private Sub GridHierarchicalDropDownValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim sSearchBookKey As String = BookKey

        If Not m_bLoadingDataSource Then

            If Not m_sSelectedBooks Is Nothing Then
                ' The deepest entry of the path is the book whose fields are shown.
                sSearchBookKey = CStr(m_sSelectedBooks(m_sSelectedBooks.Count - 1))
            End If

            If AddressContactLookup Then
                m_dsItemProfile = Server.GetAddressContactProfile(sSearchBookKey)
            Else
                m_dsItemProfile = Server.GetItemProfile(sSearchBookKey, True, False)
            End If


            ' Cleared so the rebuilt columns start without filters from the previous book.
            m_sPrevFilter.Clear()


            If Not m_bIsSelectionList Then

                If Not m_dsListItems Is Nothing Then
                    m_dsListItems.Clear()
                End If

                m_dsListItems = New DataSet("ITEMS")
                m_dsListItems.Tables.Add("ITEM")
            End If

            ' set grid properties according to the new profile you just loaded.
            FormatDataGrid(m_dsListItems, m_bIsSelectionList)
            ' get the new group of items that match the exisitng condition.
            QueryData()
        End If
    End Sub

    ''' <summary>
    ''' Set by FilterChange to tell whether the checkbox column's filter text changed since last
    ''' time.
    ''' </summary>
    Private m_bExecuteFilterEvent As Boolean = True
    ''' <summary>
    ''' Last filter text seen on the checkbox column; AfterColUpdate pre-sets it so that its own
    ''' write does not count as a change.
    ''' </summary>
    Private m_sFilterCheckboxPrevValue As String = String.Empty
    ''' <summary>
    ''' Last filter text per boolean column, so a query runs only when it actually changes.
    ''' </summary>
    Private m_htBooleanPrevValue As New Hashtable

    ''' <summary>
    ''' Runs a query when the current boolean column's filter text differs, case-insensitively, from
    ''' the stored value, and then stores the new value. A first change differs from the missing
    ''' entry, so it always queries.
    ''' </summary>
    Private Sub ExecuteFilterForBooleanFields()
        Try
            Dim iColIndex As Short = dgrRelItems.Col

            If Not m_htBooleanPrevValue Is Nothing Then
                ' Remove then Add replaces the entry, because Hashtable.Remove of a missing key
                ' does nothing.
                If String.Compare(CType(m_htBooleanPrevValue(dgrRelItems.Columns.Item(iColIndex).DataField), String), dgrRelItems.Columns.Item(iColIndex).FilterText, True) <> 0 Then
                    m_htBooleanPrevValue.Remove(dgrRelItems.Columns.Item(iColIndex).DataField)
                    m_htBooleanPrevValue.Add(dgrRelItems.Columns.Item(iColIndex).DataField, dgrRelItems.Columns.Item(iColIndex).FilterText)
                    QueryData()
                End If
            Else
                If Not m_htBooleanPrevValue.ContainsKey(dgrRelItems.Columns.Item(iColIndex).DataField) Then
                    m_htBooleanPrevValue.Add(dgrRelItems.Columns.Item(iColIndex).DataField, dgrRelItems.Columns.Item(iColIndex).FilterText)
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Boolean columns query as soon as their filter changes. The checkbox column's filter works as
    ''' select-all or select-none: when its text changes to a non-empty value, every visible row is
    ''' checked or unchecked and SelectedItems is updated for each.
    ''' </summary>
    Private Sub dgrRelItems_FilterChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgrRelItems.FilterChange
        Dim bValue As Boolean
        Dim i As Short
        Dim sKey As String
        Dim sItemKey As String

        Try
            ' The lookup uses the current column's DataField, so this fires for whichever boolean
            ' filter is being edited.
            If mdlFormsGlobal.GetFieldType(dgrRelItems.Columns.Item(dgrRelItems.Col).DataField) = FieldType.adBoolean Then
                ExecuteFilterForBooleanFields()
            End If

            'only if it is changed from the state earlier 
            If Not (String.Compare(m_sFilterCheckboxPrevValue, dgrRelItems.Columns.Item(0).FilterText, True) = 0) Then
                ' AfterColUpdate writes this value before changing the filter text, so its own
                ' change compares equal here and skips the bulk loop.
                m_sFilterCheckboxPrevValue = dgrRelItems.Columns.Item(0).FilterText
                m_bExecuteFilterEvent = True
            Else
                m_bExecuteFilterEvent = False
            End If

            If m_bExecuteFilterEvent Then
                bValue = False

                If (dgrRelItems.Columns.Item(0).FilterText.Length > 0) Then
                    ' Convert.ToBoolean accepts "True" or "False" in any case; other text throws
                    ' and is logged, and nothing changes.
                    bValue = Convert.ToBoolean(dgrRelItems.Columns.Item(0).FilterText)
                    sKey = String.Empty

                    'to ensure that when all row is unselected then allowrowselect 
                    'is reset/reinitialized
                    dgrRelItems.AllowRowSelect = True

                    ' Goes over the visible rows from last to first, comparing bare ITEM_KEY
                    ' values without the parent part.
                    For i = dgrRelItems.Splits(0).Rows.Count - 1 To 0 Step -1
                        sKey = dgrRelItems.Item(i, "ITEM_KEY").ToString.TrimEnd
                        dgrRelItems.Item(i, 0) = bValue

                        If bValue Then
                            If Not m_alCurrentFilteredSelectedKeys.Contains(sKey) Then
                                m_alCurrentFilteredSelectedKeys.Add(sKey)
                            End If

                            ' Keys already selected are skipped, so the bulk check adds no
                            ' duplicates to the list or to SelectedItems.
                            If Me.IsSelected(sKey).Length = 0 Then
                                m_sSelectedKeys.Add(sKey)
                                Call UpdateSelectedItems(sKey, True)
                            End If
                        Else
                            If m_alCurrentFilteredSelectedKeys.Contains(sKey) Then
                                m_alCurrentFilteredSelectedKeys.Remove(sKey)
                            End If

                            ' IsSelected returns the stored form of the key, which is the one
                            ' removed.
                            sItemKey = Me.IsSelected(sKey)

                            If sItemKey.Length > 0 Then
                                m_sSelectedKeys.Remove(sItemKey)
                                Call UpdateSelectedItems(sKey, False)
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            LogError(ex, "dgrRelItems_FilterChange")
        End Try
    End Sub

    ''' <summary>
    ''' After a checkbox edit, sets the checkbox column's filter text to "True" when every visible
    ''' row is checked and "False" otherwise. With no visible rows, the count equals 0 and the text
    ''' becomes "True".
    ''' </summary>
    Private Sub dgrRelItems_AfterColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles dgrRelItems.AfterColUpdate
        Dim intFilterCheck As Integer = 0

        Try
            If e.ColIndex = 0 Then

                ' Stops at the first row whose checkbox is not "1"; with 5 rows all checked, the
                ' index ends at 5, equal to the row count.
                For intFilterCheck = 0 To dgrRelItems.Splits(0).Rows.Count - 1

                    If dgrRelItems.Item(intFilterCheck, 0) <> "1" Then
                        Exit For
                    End If
                Next

                m_bExecuteFilterEvent = False

                If dgrRelItems.Splits(0).Rows.Count = intFilterCheck Then
                    m_sFilterCheckboxPrevValue = "True"
                    dgrRelItems.Columns.Item(0).FilterText = m_sFilterCheckboxPrevValue
                Else
                    m_sFilterCheckboxPrevValue = "False"
                    dgrRelItems.Columns.Item(0).FilterText = m_sFilterCheckboxPrevValue
                End If

                m_bExecuteFilterEvent = True
            End If
        Catch ex As Exception
            LogError(ex, "dgrRelItems_AfterColUpdate")
        End Try
    End Sub

    Private m_iInitialSelectionCount As Integer = 0

    ''' <summary>
    ''' Finds the rows of the bound list for a selection key. "K1|P9" matches ITEM_KEY K1 with
    ''' PARENT_KEY P9; a plain key matches ITEM_KEY only. Quotes are doubled. Returns Nothing when
    ''' the lookup throws, for example when no list is bound.
    ''' </summary>
    Public Function AddRemoveItemKeys(ByVal sItemKey As String) As DataRow()
        Dim rwsIDs() As DataRow = Nothing
        Dim arrSelectedKeys() As String

        Try
            If sItemKey.IndexOf("|") >= 0 Then
                arrSelectedKeys = sItemKey.Split(New Char() {"|"c})
                ' Only the first two "|" parts are used; the parent match requires a PARENT_KEY
                ' column in the list.
                rwsIDs = m_dsListItems.Tables(0).Select("ITEM_KEY='" & arrSelectedKeys(0).Replace("'", "''") & "' and PARENT_KEY ='" & arrSelectedKeys(1).Replace("'", "''") & "' ")
            Else
                rwsIDs = m_dsListItems.Tables(0).Select("ITEM_KEY='" & sItemKey.Replace("'", "''") & "'")
            End If
        Catch ex As Exception
            LogError(ex, "AddRemoveItemKeys")
        End Try

        Return rwsIDs
    End Function

    ''' <summary>
    ''' Inserts one hierarchy drop-down, bound to IT_PARENT_KEY with the book key as Tag, 125 pixels
    ''' wide, with a filter button. Its values come from the book's sub-books. For the first level
    ''' it first inserts the search button column. Returns the drop-down's index; an empty book key
    ''' adds nothing and returns the position unchanged.
    ''' </summary>
    Private Function AddHierarchicalDropdown(ByVal sDataField As String, ByVal iPosition As Integer, ByVal sTag As String, ByVal bShowSelection As Boolean) As Integer
        Dim dcSubBookColumn As C1DataColumn
        Dim dsSubBooks As DataSet
        Dim sCaption As String

        Try
            If sTag.Length > 0 Then

                ' Only the first level gets the search button, which takes the position and shifts
                ' the drop-down one place right.
                If iPosition <= 1 Then
                    AddSearchHierarchicalBookColumn(iPosition)
                End If

                iPosition = iPosition + 1

                dcSubBookColumn = New C1DataColumn
                ' The empty second argument asks for all sub-books of the given book; the same
                ' dataset supplies both the caption and the values.
                dsSubBooks = Server.GetSubBooks(sTag, "")
                sCaption = GetSubBookFieldDescFromDataSet(dsSubBooks)

                dcSubBookColumn.Caption = sCaption
                ' Every level is bound to IT_PARENT_KEY, which QueryData and the Enter handling
                ' use to spot drop-down columns.
                dcSubBookColumn.DataField = "IT_PARENT_KEY"
                dcSubBookColumn.Tag = sTag
                dcSubBookColumn.ValueItems.Presentation = C1.Win.C1TrueDBGrid.PresentationEnum.ComboBox
                dcSubBookColumn.ValueItems.Translate = True
                dcSubBookColumn.ValueItems.CycleOnClick = False

                dgrRelItems.Columns.Insert(iPosition, dcSubBookColumn)
                dgrRelItems.Splits(0).DisplayColumns.Item(iPosition).Style = dgrRelItems.Styles(13)
                dgrRelItems.Splits(0).DisplayColumns.Item(iPosition).Visible = True
                dgrRelItems.Splits(0).DisplayColumns.Item(iPosition).Width = 125
                dgrRelItems.Splits(0).DisplayColumns.Item(iPosition).FilterButton = True

                ' The drop-down's final index is passed so that GetGridSubBooks can preselect the
                ' matching path entry.
                Call GetGridSubBooks(sTag, dsSubBooks, dgrRelItems.Columns.Item(iPosition).ValueItems, iPosition, bShowSelection)
            End If
        Catch ex As Exception
            LogError(ex, "AddHierarchicalDropdown")
        End Try

        Return iPosition
    End Function

    ''' <summary>
    ''' Takes the caption from a second result table named SubBookFieldDesc, first row, FieldDesc;
    ''' otherwise uses the localised default, then capitalises the first letter.
    ''' </summary>
    Private Function GetSubBookFieldDescFromDataSet(ByRef dsSubBooks As DataSet) As String
        'Load string resources
        Dim sSubBookFieldDesc As String = String.Empty

        Try
            Dim rm As New Resources.ResourceManager(GetType(SelectRelItemControl))

            ' The description table is used only when the dataset holds more than one table and
            ' that table has a row.
            If Not dsSubBooks Is Nothing AndAlso dsSubBooks.Tables.Count > 1 AndAlso dsSubBooks.Tables.Contains("SubBookFieldDesc") AndAlso dsSubBooks.Tables("SubBookFieldDesc").Rows.Count > 0 Then
                sSubBookFieldDesc = ConvertNull(dsSubBooks.Tables("SubBookFieldDesc").Rows(0).Item("FieldDesc"))
            Else
                sSubBookFieldDesc = rm.GetString("dgrRelItems.Subbooks.SelectSubBook")
            End If
        Catch ex As Exception
            Trace.WriteLine(ex)
        End Try

        Return FirstUpper(sSubBookFieldDesc)
    End Function

    ''' <summary>
    ''' Inserts a 15-pixel button column whose filter button is always shown; FilterButtonClick
    ''' opens the sub-book search for it.
    ''' </summary>
    Private Sub AddSearchHierarchicalBookColumn(ByVal iColumnPosition As Integer)
        Try
            Dim dcSearchFolderBookColumn As C1DataColumn

            dcSearchFolderBookColumn = New C1DataColumn
            dcSearchFolderBookColumn.Caption = String.Empty
            ' The btnSearch Tag is how FilterButtonClick and FormatText recognise this column.
            dcSearchFolderBookColumn.Tag = "btnSearch"
            dcSearchFolderBookColumn.FilterButtonPicture = ImageList1.Images.Item(2)
            dcSearchFolderBookColumn.NumberFormat = "FormatText Event"

            dgrRelItems.Columns.Insert(iColumnPosition, dcSearchFolderBookColumn)
            dgrRelItems.Splits(0).DisplayColumns.Item(iColumnPosition).Visible = True
            dgrRelItems.Splits(0).DisplayColumns.Item(iColumnPosition).Width = 15
            dgrRelItems.Splits(0).DisplayColumns.Item(iColumnPosition).FilterButton = True
            dgrRelItems.Splits(0).DisplayColumns.Item(iColumnPosition).ButtonAlways = True
        Catch ex As Exception
            Trace.WriteLine(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts the collapse/expand button after the last drop-down, starting in the COLLAPSE state
    ''' with the first image.
    ''' </summary>
    Private Sub AddColExpColumn(ByVal iColumnPosition As Integer)
        Try

            Dim dcColExpButton As C1DataColumn

            dcColExpButton = New C1DataColumn
            dcColExpButton.Caption = String.Empty
            ' Starts as COLLAPSE, so the first click hides the hierarchy columns.
            dcColExpButton.Tag = "COLLAPSE"
            dcColExpButton.FilterButtonPicture = ImageList1.Images.Item(0)
            dcColExpButton.NumberFormat = "FormatText Event"

            dgrRelItems.Columns.Insert(iColumnPosition, dcColExpButton)
            dgrRelItems.Splits(0).DisplayColumns.Item(iColumnPosition).Visible = True
            dgrRelItems.Splits(0).DisplayColumns.Item(iColumnPosition).Width = 15
            dgrRelItems.Splits(0).DisplayColumns.Item(iColumnPosition).FilterButton = True
            dgrRelItems.Splits(0).DisplayColumns.Item(iColumnPosition).ButtonAlways = True
        Catch ex As Exception
            LogError(ex, "AddColExpColumn")
        End Try
    End Sub

    ''' <summary>
    ''' Toggles the button between COLLAPSE and EXPAND, with the matching image, and shows or hides
    ''' every column between the checkbox and the button. A button at 4 hides or shows columns 1 to
    ''' 3.
    ''' </summary>
    Private Sub ColExpHierarchicalSearchColumns(ByVal iCurrentColumnPosition As Integer)
        Dim oDCColExpButtonColumn As C1DataColumn
        Dim iColumnIntr As Integer

        oDCColExpButtonColumn = dgrRelItems.Columns.Item(iCurrentColumnPosition)

        Try
            ' A case-insensitive match; any Tag other than EXPAND is treated as COLLAPSE and leads
            ' to hiding.
            If String.Compare(CStr(oDCColExpButtonColumn.Tag), "EXPAND", True) = 0 Then
                oDCColExpButtonColumn.Tag = "COLLAPSE"
                oDCColExpButtonColumn.FilterButtonPicture = ImageList1.Images.Item(0)

                For iColumnIntr = 1 To iCurrentColumnPosition - 1
                    dgrRelItems.Splits(0).DisplayColumns.Item(iColumnIntr).Visible = True
                Next
            Else
                oDCColExpButtonColumn.Tag = "EXPAND"
                oDCColExpButtonColumn.FilterButtonPicture = ImageList1.Images.Item(1)

                For iColumnIntr = iCurrentColumnPosition - 1 To 1 Step -1
                    dgrRelItems.Splits(0).DisplayColumns.Item(iColumnIntr).Visible = False
                Next
            End If
        Catch ex As Exception
            LogError(ex, "ColExpHierarchicalSearchColumns")
        End Try
    End Sub

    ''' <summary>
    ''' A Tag containing btnSearch opens the nested sub-book search; a Tag found inside the text
    ''' "EXPAND|COLLAPSE" toggles the hierarchy columns. Both need a BookKey.
    ''' </summary>
    Private Sub dgrRelItems_FilterButtonClick(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles dgrRelItems.FilterButtonClick
        Dim sFilterButtonTag As String

        sFilterButtonTag = CStr(dgrRelItems.Columns.Item(e.ColIndex).Tag)

        If sFilterButtonTag.IndexOf("btnSearch") >= 0 AndAlso BookKey.Length > 0 Then
            ShowSubBookSearchUI(BookKey)
        End If

        If "EXPAND|COLLAPSE".IndexOf(sFilterButtonTag) >= 0 AndAlso BookKey.Length > 0 Then
            Call ColExpHierarchicalSearchColumns(e.ColIndex)
        End If
    End Sub

    ''' <summary>
    ''' Blanks the search and collapse buttons' cell text, applies input masks, and shows boolean
    ''' values as "1" or "0".
    ''' </summary>
    Private Sub dgrRelItems_FormatText(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FormatTextEventArgs) Handles dgrRelItems.FormatText
        Try

            ' A button in the EXPAND state is not blanked here.
            If e.Column.Tag = "btnSearch" Or e.Column.Tag = "COLLAPSE" Then
                e.Value = String.Empty
            End If

            ' The mask is looked up by DataField, so every column bound to a masked field is
            ' formatted.
            If Not IsNothing(m_htInputMaskFields(e.Column.DataField)) Then
                e.Value = AddInputMaskToValue(ConvertNull(m_htInputMaskFields(e.Column.DataField)).Trim, ConvertNull(e.Value).Trim)
            End If

            If (mdlFormsGlobal.GetFieldType(e.Column.DataField) = FieldType.adBoolean) Then
                ' The whole value is searched for inside that text, so "Yes" and "Ja" give "0"
                ' while a single "y" gives "1"; an empty value gives "0".
                If Not String.IsNullOrEmpty(e.Value) AndAlso ("1JjYy".IndexOf(e.Value) <> -1) Then ' j/J/y/Y/1
                    e.Value = "1"
                Else
                    e.Value = "0"
                End If
            End If

        Catch ex As Exception
            LogError(ex, "dgrRelItems_FormatText")
        End Try
    End Sub

    ''' <summary>
    ''' Switches to sub-book search under the given root and reloads. SearchSubBooks stays True
    ''' afterwards, and BookKey now points at that root.
    ''' </summary>
    Public Sub ExecuteHierarchicalBookSearch(ByVal sHierarchicalRootBookToSearch As String)

        Try
            If sHierarchicalRootBookToSearch.Length > 0 Then
                BookKey = sHierarchicalRootBookToSearch
                SearchSubBooks = True
                LoadData()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a cycling column with the given caption, field, default value and presentation;
    ''' returns Nothing only if construction throws.
    ''' </summary>
    Private Function CreateGridColumn(ByVal sCaption As String, ByVal sDataField As String, ByVal sDefaultValue As String, ByVal ePresentation As C1.Win.C1TrueDBGrid.PresentationEnum) As C1DataColumn
        Dim dcColumn As C1DataColumn = Nothing

        Try
            dcColumn = New C1DataColumn

            dcColumn.Caption = sCaption
            dcColumn.DataField = sDataField
            dcColumn.ValueItems.Presentation = ePresentation
            dcColumn.ValueItems.CycleOnClick = True
            dcColumn.DefaultValue = sDefaultValue
        Catch ex As Exception
            Trace.WriteLine(ex)
        End Try

        Return dcColumn
    End Function

    ''' <summary>
    ''' Inserts the column and styles its display column. Later columns shift one place, so indexes
    ''' kept by callers must allow for that.
    ''' </summary>
    Private Sub AddGridColumn(ByVal oColumn As C1DataColumn, ByVal iInsertAtPos As Integer, ByVal bVisible As Boolean, ByVal iWidth As Integer, ByVal iStyleIndex As Integer)
        dgrRelItems.Columns.Insert(iInsertAtPos, oColumn)
        dgrRelItems.Splits(0).DisplayColumns.Item(iInsertAtPos).Style = dgrRelItems.Styles(iStyleIndex)
        dgrRelItems.Splits(0).DisplayColumns.Item(iInsertAtPos).Visible = bVisible
        dgrRelItems.Splits(0).DisplayColumns.Item(iInsertAtPos).Width = iWidth
    End Sub

    ''' <summary>
    ''' Expanding reads the last path from a user setting keyed by item type plus
    ''' "LastHierarchyBook", but only when no path list exists, and clears m_sLastSelectedBook so
    ''' FormatDataGrid draws the hierarchy. Collapsing stores the path joined by "|", so [B0, B1]
    ''' becomes "B0|B1". The setting is written on every call, and expanding writes an empty string.
    ''' </summary>
    Private Sub ToggleHierarchicalBookColumns(ByVal oColExpButtonColumn As C1DataColumn)

        'Load string resources
        Dim rm As New Resources.ResourceManager(GetType(frmSelectRelItem))

        Try
            Dim sItemTypeKey As String

            sItemTypeKey = ItemTypeKey

            ' A case-sensitive comparison: only the exact text EXPAND expands.
            If String.Compare(CStr(oColExpButtonColumn.Tag), "EXPAND") = 0 Then
                oColExpButtonColumn.Tag = "COLLAPSE"
                m_sLastSelectedBook = User.UserSetting(sItemTypeKey & "LastHierarchyBook")

                If m_sSelectedBooks Is Nothing Then
                    Dim saSelectedBooks() As String

                    saSelectedBooks = m_sLastSelectedBook.Split(New Char() {"|"c})
                    m_sSelectedBooks = New ArrayList
                    For i As Integer = 0 To saSelectedBooks.Length - 1
                        m_sSelectedBooks.Add(saSelectedBooks(i))
                    Next
                End If
                m_sLastSelectedBook = String.Empty
            ElseIf Not m_sSelectedBooks Is Nothing Then
                ' Collapsing with an empty path saves an empty string.
                m_sLastSelectedBook = String.Empty

                For i As Integer = 0 To m_sSelectedBooks.Count - 1
                    If m_sLastSelectedBook.Length > 0 Then
                        m_sLastSelectedBook = m_sLastSelectedBook & "|"
                    End If

                    m_sLastSelectedBook = m_sLastSelectedBook & m_sSelectedBooks(i)
                Next
            End If
            ' Written after both branches, so expanding also overwrites the saved path.
            User.UserSetting(sItemTypeKey & "LastHierarchyBook") = m_sLastSelectedBook
        Catch ex As Exception
            LogError(ex, "btnColExp_Click")
        End Try
    End Sub

    ''' <summary>
    ''' Binds the documents related to the given item, using their related-item profile for the
    ''' columns. Returns True when at least one row came back; an empty key returns False without a
    ''' query.
    ''' </summary>
    Public Function LoadLinkedDocuments(ByVal sRelatedItemKey As String) As Boolean
        Dim dsRelatedItems As DataSet
        Dim bRelatedItemsExist As Boolean = False

        Try
            If sRelatedItemKey.Length > 0 Then
                dsRelatedItems = Server.GetRelatedItems(sRelatedItemKey, "DOCUMENT")
                m_dsItemProfile = Server.GetRelatedItemProfile(sRelatedItemKey, "DOCUMENT")
                FormatDataGrid(dsRelatedItems, False)
                ' Reads the first table directly, so a result without tables throws and the method
                ' returns False.
                bRelatedItemsExist = Not dsRelatedItems Is Nothing AndAlso dsRelatedItems.Tables(0).Rows.Count > 0
            End If
        Catch ex As Exception
            Trace.WriteLine(ex)
        End Try

        Return bRelatedItemsExist
    End Function

#End Region

    ''' <summary>
    ''' Stacks the check-out box at the bottom and the description above it, each with a 3-pixel
    ''' gap, and gives the grid the remaining height. With height 300, box 20 and description 60,
    ''' the box goes to 280, the description to 217 and the grid gets 214. The grid's top is never
    ''' moved.
    ''' </summary>
    Private Sub SelectRelItemControl_Resize(sender As Object, e As EventArgs) Handles MyBase.Resize
        Dim iOffset As Integer = 3
        Dim bCheckOutVisible As Boolean = chkCheckOut.Visible
        Dim bDescVisible As Boolean = Me.FileDescription.Visible
        Dim iFileDesc_Top As Integer = -1
        Dim iChkOut_Top As Integer = -1
        Dim iHeight As Integer = Me.Height

        ' Hidden controls take no space and keep their current position.
        If bCheckOutVisible Then
            iHeight = iHeight - chkCheckOut.Height
            iChkOut_Top = iHeight
            'remove gab
            iHeight = iHeight - iOffset
        End If

        If bDescVisible Then
            iHeight = iHeight - Me.FileDescription.Height
            iFileDesc_Top = iHeight
            'remove gab
            iHeight = iHeight - iOffset
        End If

        ' Properties are written only on change, so repeated resizes do not reassign identical
        ' values.
        If Me.dgrRelItems.Height <> iHeight Then
            Me.dgrRelItems.Height = iHeight
        End If

        If iChkOut_Top > -1 AndAlso chkCheckOut.Top <> iChkOut_Top Then
            chkCheckOut.Top = iChkOut_Top
        End If

        If iFileDesc_Top > -1 AndAlso Me.FileDescription.Top <> iFileDesc_Top Then
            Me.FileDescription.Top = iFileDesc_Top
        End If
    End Sub

    ''' <summary>
    ''' Opens a modal selection form limited to one choice that searches under the given book with
    ''' the same metadata book. On OK with a non-empty path, this grid reloads with that path. The
    ''' form is always disposed.
    ''' </summary>
    Private Sub ShowSubBookSearchUI(ByVal sParentBookKey As String)
        Dim frmSearch As frmSelectRelItem = Nothing

        Try

            'create a subform (frmSelectRelItem) to select the sub level
            frmSearch = New frmSelectRelItem
            ' Must be set before the form is shown, like the other settings, because they
            ' configure its search.
            frmSearch.MaxOneSelection = True
            frmSearch.Server = Server
            frmSearch.User = User
            frmSearch.Text = LoadString("SELECT_SUB_LEVEL")

            frmSearch.MetaDataBookKey = Me.MetaDataBooKKey
            frmSearch.HierarchicalRootBookToSearch = sParentBookKey

            ' A Cancel, or an OK with an empty path, leaves this grid unchanged.
            If (frmSearch.ShowDialog(Me.ParentForm) = DialogResult.OK) AndAlso (frmSearch.SelectedHierarchicalBookPath.Length > 0) Then
                LoadData(frmSearch.SelectedHierarchicalBookPath)
            End If

        Catch ex As Exception
            Trace.WriteLine(ex)
        Finally
            If Not frmSearch Is Nothing Then
                frmSearch.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Keys checked by the checkbox column's select-all filter; FormatDataGrid clears it on every
    ''' rebuild.
    ''' </summary>
    Private m_alCurrentFilteredSelectedKeys As New ArrayList() ' stores the filtered keys which are selected.
    ''' <summary>
    ''' "FIELD|text" entries of the filters used by the last query. Cleared by ClearFilter,
    ''' QueryData and path changes; FormatDataGrid uses it to restore filter text and to decide
    ''' whether to add the first drop-down's selection entry.
    ''' </summary>
    Private m_sPrevFilter As New ArrayList

#Region "Public Properties"
    ''' <summary>
    ''' When set, sub-book listing fetches only this parent's sub-books, and checking a row stores
    ''' just its key as the path.
    ''' </summary>
    Public Property ExclusiveParentFolderKey() As String
        Get
            Return m_sExclusiveParentFolderKey
        End Get
        Set(ByVal Value As String)
            m_sExclusiveParentFolderKey = Value
        End Set
    End Property
#End Region

#Region "Test for mandatory fields"
    ''' <summary>
    ''' Returns the mandatory-field message followed by the description's caption when the
    ''' description violates its mandatory rule, and an empty string otherwise.
    ''' </summary>
    Friend Function MayExit() As String

        Try
            ' A missing description panel counts as no violation.
            If Not FileDescription Is Nothing AndAlso FileDescription.MandatoryViolation Then
                Return LoadString("mandatoryfault") & vbCrLf & FileDescription.Caption
            End If
        Catch ex As Exception
            Trace.WriteLine(ex)
        End Try

        Return String.Empty
    End Function
#End Region

End Class
