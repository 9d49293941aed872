''' <summary>
''' Shows a chain of combo boxes inside pnlControls, one per level of a book hierarchy, each listing
''' the sub-books of the item picked in the box above it. Setting BookKey clears the chain and
''' builds level 0 from the server's sub-books. Picking an item removes every deeper box and, if the
''' item has children, fetches and adds the next level. Boxes are named DropDownBaseName plus their
''' level, and lookup, removal and the change handler all depend on these names running 0, 1, 2
''' without gaps. The control changes its own height by the net number of boxes added and reports
''' that count through SelectedItemChanged, and a search dialog can instead fill the whole chain
''' from a "|"-separated path.
''' </summary>
Public Class HierarchicalBookSelector
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Entry stored in each combo box: Key is the book key passed to the server, Text is the shown
    ''' label, and HasChildren decides whether choosing the entry adds another level.
    ''' </summary>
    Private Class ComboBoxBookItem


        Private m_sKey As String = String.Empty
        Property Key() As String
            Get
                Return m_sKey
            End Get
            Set(ByVal Value As String)
                m_sKey = Value
            End Set
        End Property


        Private m_sText As String = String.Empty
        Property Text() As String
            Get
                Return m_sText
            End Get
            Set(ByVal Value As String)
                m_sText = Value
            End Set
        End Property

        Private m_bHasChildren As Boolean
        Property HasChildren() As Boolean
            Get
                Return m_bHasChildren
            End Get
            Set(ByVal Value As Boolean)
                m_bHasChildren = Value
            End Set
        End Property
        ''' <summary>
        ''' ComboBox displays items through ToString, so the box shows Text rather than the key.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Text
        End Function ' ToString
        ''' <summary>
        ''' bHasChildren defaults to False, so the blank first entry added in CreateDropDown never
        ''' opens a deeper level.
        ''' </summary>
        Public Sub New(ByVal sKey As String, ByVal sText As String, Optional ByVal bHasChildren As Boolean = False)
            Me.Key = sKey
            Me.Text = sText
            Me.HasChildren = bHasChildren
        End Sub ' New
    End Class

    ''' <summary>
    ''' A box's name is this prefix plus its level, e.g. level 2 gives "cmbBook_2"; the change
    ''' handler reads exactly one character after the prefix as the level.
    ''' </summary>
    Private Const DropDownBaseName = "cmbBook_"
    ''' <summary>
    ''' Pixel layout: level n sits at top 5 + 21 * n, 5 pixels right of btnSearchBooks, 300 wide.
    ''' </summary>
    Private Const CmbFixMarginTop = 5
    Private Const CmbFixMarginLeft = 5
    Private Const CmbFixWidth = 300
    Private Const CmbFixHeight = 21

    ''' <summary>
    ''' Cleared whenever a non-empty BookKey is set, so that the next GetSubBooks call refills the
    ''' description label once.
    ''' </summary>
    Private m_bBookFieldDescSet As Boolean = False

    Private m_sBookKey As String = String.Empty
    Public Property BookKey() As String
        Get
            Return m_sBookKey
        End Get
        Set(ByVal Value As String)
            m_sBookKey = Value
            ' A null or empty key leaves the existing boxes in place; otherwise the chain is
            ' rebuilt from level 0. This setter does not change the control's height.
            If Not Value Is Nothing AndAlso Value.Length > 0 Then
                RemoveDropDowns(0)
                m_bBookFieldDescSet = False
                CreateDropDown(pnlControls, 0, m_sBookKey)
            End If
        End Set
    End Property

    ''' <summary>
    ''' When non-empty, the fetch for the root BookKey is limited to this folder, and a search
    ''' result is applied only by selecting in level 0.
    ''' </summary>
    Private m_sExclusiveParentFolderKey As String = String.Empty
    Public Property ExclusiveParentFolderKey() As String
        Get
            Return m_sExclusiveParentFolderKey
        End Get
        Set(ByVal Value As String)
            m_sExclusiveParentFolderKey = Value
        End Set
    End Property

    Private m_oServer As clsServerConn
    Public Property Server() As clsServerConn
        Get
            Return m_oServer
        End Get
        Set(ByVal Value As clsServerConn)
            m_oServer = Value
        End Set
    End Property

    Private m_sMetaDataBookKey As String = String.Empty
    Public Property MetaDataBookKey() As String
        Get
            Return m_sMetaDataBookKey
        End Get
        Set(ByVal Value As String)
            m_sMetaDataBookKey = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds the key of the last item picked at any level; it is not cleared when boxes are removed
    ''' or BookKey changes.
    ''' </summary>
    Private m_sDeepestHieararchyKey As String = String.Empty
    Public ReadOnly Property SelectedHierarchyBook() As String
        Get
            Return m_sDeepestHieararchyKey
        End Get
    End Property

    Private m_bMandatorySubBook As Boolean = False
    Public Property MandatorySubBook() As Boolean
        Get
            Return m_bMandatorySubBook
        End Get
        Set(ByVal Value As Boolean)
            m_bMandatorySubBook = Value
        End Set
    End Property

    ''' <summary>
    ''' Event arguments carry the chosen key, the fixed row height and the net number of boxes
    ''' added, so a host can resize around the control.
    ''' </summary>
    Public Delegate Sub BookSelectionChangedEvent(ByVal sender As Object, ByVal e As BookSelectionChangedEventArgs)

    Public Event SelectedItemChanged As BookSelectionChangedEvent

    Private Sub cmbSubBook_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Dim cb As ComboBox = CType(sender, ComboBox)

            ' Level is read back from the name, e.g. "cmbBook_1" gives 1.
            Dim nCurLevel As Integer = Integer.Parse(cb.Name.Substring(Len(DropDownBaseName), 1))

            If cb.SelectedIndex <> -1 Then
                Dim item As ComboBoxBookItem = CType(cb.SelectedItem, ComboBoxBookItem)
                If Not item Is Nothing Then
                    'DeSelect complete hierarchical path
                    Dim nRowsAdded As Integer = RemoveDropDowns(nCurLevel + 1) * -1

                    If item.HasChildren Then
                        'create new item
                        If CreateDropDown(pnlControls, nCurLevel + 1, item.Key) Then
                            nRowsAdded = nRowsAdded + 1
                        End If
                    End If

                    ' Continuing the example, -2 + 1 = -1, so the control shrinks by one box
                    ' height.
                    Me.Height = Me.Height + cb.Height * nRowsAdded

                    RaiseEvent SelectedItemChanged(sender, New BookSelectionChangedEventArgs(item.Key, CmbFixHeight, nRowsAdded))

                    ' Set after the event is raised, so handlers reading SelectedHierarchyBook
                    ' during the event still see the previous key.
                    m_sDeepestHieararchyKey = item.Key
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex)
        End Try
    End Sub

    Private Sub btnSearchBooks_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearchBooks.Click
        ShowSubBookSearchUI(m_sBookKey)
    End Sub

    ''' <summary>
    ''' Collapses the control to 30 pixels and returns the height taken away, e.g. 93 returns 63.
    ''' </summary>
    Public Function ResetHeight() As Integer
        Dim nHeight As Integer = Me.Height - 30
        Me.Height = 30
        Return nHeight
    End Function

    ''' <summary>
    ''' Returns Nothing when the key is empty or the server call throws; exceptions only go to
    ''' Trace.
    ''' </summary>
    Private Function GetSubBooks(ByVal sParentBookKey As String) As DataSet
        Dim data As DataSet = Nothing
        Try
            If sParentBookKey.Length > 0 Then
                ' Only a fetch for the root key uses the exclusive folder; deeper levels pass an
                ' empty folder key.
                If sParentBookKey = m_sBookKey And m_sExclusiveParentFolderKey.Length > 0 Then
                    data = Server.GetSubBooks((m_sBookKey), m_sExclusiveParentFolderKey)
                Else
                    data = Server.GetSubBooks(sParentBookKey, String.Empty)
                End If
                ' The label is set once per BookKey, on the first fetch with a non-empty key.
                ' Changing MandatorySubBook after that does not update it.
                If Not m_bBookFieldDescSet Then
                    ' The label comes from the first row's FieldDesc in the "SubBookFieldDesc"
                    ' table when present, else from the control's resource text.
                    If Not data Is Nothing AndAlso data.Tables.Count > 1 AndAlso data.Tables.Contains("SubBookFieldDesc") AndAlso data.Tables("SubBookFieldDesc").Rows.Count > 0 Then
                        lblBookFieldDesc.Text = ConvertNull(data.Tables("SubBookFieldDesc").Rows(0)("FieldDesc"))
                    Else
                        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(HierarchicalBookSelector))
                        lblBookFieldDesc.Text = resources.GetString("lblBookFieldDesc.Text")
                    End If
                    ' The trailing " *" marks the sub-book as mandatory.
                    If MandatorySubBook Then
                        lblBookFieldDesc.Text &= " *"
                    End If
                    m_bBookFieldDescSet = True
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex)
        End Try
        Return data
    End Function

    ''' <summary>
    ''' Removes boxes from the given level upward while the next consecutive name exists, stopping
    ''' at the first gap, and returns how many were removed; a negative start removes nothing.
    ''' </summary>
    Private Function RemoveDropDowns(ByVal iStartIndex As Integer) As Integer
        Dim nRowsRemoved As Integer = 0
        If iStartIndex >= 0 Then
            Dim sControlToDelete As String = DropDownBaseName & iStartIndex.ToString
            Dim cb As Control = FindControl(pnlControls, sControlToDelete)

            While Not cb Is Nothing
                pnlControls.Controls.Remove(cb)
                nRowsRemoved = nRowsRemoved + 1

                iStartIndex = iStartIndex + 1
                sControlToDelete = DropDownBaseName & iStartIndex.ToString
                cb = FindControl(pnlControls, sControlToDelete)
            End While

        End If

        Return nRowsRemoved
    End Function

    ''' <summary>
    ''' Reads the DISPLAYMEMBER, VALUEMEMBER and CHILDS columns, where only "1" in CHILDS marks
    ''' children. If reading a row throws, nothing is added and an empty string is returned.
    ''' </summary>
    Private Function AddComboItem(ByVal oRow As DataRow, ByVal oDropDown As ComboBox) As String
        Dim sBookKey As String = String.Empty
        Try
            Dim sText As String = ConvertNull(oRow("DISPLAYMEMBER"))
            sBookKey = ConvertNull(oRow("VALUEMEMBER"))
            Dim bHasChildren As Boolean = False
            If ConvertNull(oRow("CHILDS")) = "1" Then
                bHasChildren = True
            End If
            oDropDown.Items.Add(New ComboBoxBookItem(sBookKey, sText, bHasChildren))
            Return sBookKey
        Catch ex As Exception
            Trace.WriteLine(ex)
        End Try
        Return String.Empty
    End Function

    ''' <summary>
    ''' Builds the box for one level and returns True only if the server returned rows and the box
    ''' was added; sSelectedValue preselects the entry whose key matches it, ignoring case.
    ''' </summary>
    Private Function CreateDropDown(ByVal oContainer As Control, _
                                    ByVal iLevel As Integer, _
                                    ByVal sParentBookKey As String, _
                                    Optional ByVal sSelectedValue As String = "") As Boolean
        Dim bRetVal As Boolean = False

        Try
            If Not oContainer Is Nothing And ConvertNull(sParentBookKey).Length > 0 Then
                Dim data As DataSet = GetSubBooks(sParentBookKey)

                If Not data Is Nothing AndAlso data.Tables.Count > 0 AndAlso data.Tables(0).Rows.Count > 0 Then

                    'create a combobox for a subbook level
                    Dim cb As New ComboBox()
                    cb.Name = DropDownBaseName & iLevel.ToString
                    cb.Size = New Size(CmbFixWidth, CmbFixHeight)

                    ' E.g. level 2 gives 5 + 21 * 2 = 47.
                    Dim nVPos As Integer = CmbFixMarginTop + (CmbFixHeight * iLevel)
                    Dim nHPos As Integer = btnSearchBooks.Location.X + btnSearchBooks.Width + CmbFixMarginLeft

                    cb.Location = New Point(nHPos, nVPos)
                    cb.Anchor = AnchorStyles.Left Or AnchorStyles.Top

                    cb.Items.Clear()
                    ' Blank first entry carrying the parent key; it shifts every row's position by
                    ' one, hence the + 1 when selecting.
                    cb.Items.Add(New ComboBoxBookItem(sParentBookKey, String.Empty))

                    Dim nSelectedIndex As Integer = -1
                    Dim sSelectedKey As String = String.Empty
                    For iRow As Integer = 0 To data.Tables(0).Rows.Count - 1
                        ' If several rows match, the last one is preselected.
                        If (String.Compare(AddComboItem(data.Tables(0).Rows(iRow), cb), sSelectedValue, True) = 0) Then
                            nSelectedIndex = iRow
                        End If
                    Next
                    If nSelectedIndex >= 0 Then
                        ' Selected before the handler is attached, so this raises no event and
                        ' adds no deeper level.
                        cb.SelectedItem = CType(cb.Items.Item(nSelectedIndex + 1), ComboBoxBookItem)
                    End If

                    AddHandler cb.SelectedIndexChanged, AddressOf cmbSubBook_SelectedIndexChanged

                    oContainer.Controls.Add(cb)
                    bRetVal = True
                End If

            End If
        Catch ex As Exception
            Trace.WriteLine(ex)
        End Try

        Return bRetVal
    End Function

    ''' <summary>
    ''' Searches direct children only, ignoring case, and returns the first match or Nothing.
    ''' </summary>
    Private Function FindControl(ByVal oContainer As Control, ByVal sControlToFind As String) As Control
        If Not oContainer Is Nothing AndAlso oContainer.Controls.Count > 0 Then
            For Each ctrl As Control In oContainer.Controls
                If String.Compare(ctrl.Name, sControlToFind, True) = 0 Then
                    Return ctrl
                End If
            Next
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Opens a modal search rooted at sParentBookKey; only an OK result with a non-empty path
    ''' changes the boxes.
    ''' </summary>
    Private Sub ShowSubBookSearchUI(ByVal sParentBookKey As String)
        Try
            Dim frm As New frmSelectRelItem
            frm.MaxOneSelection = True
            frm.Server = Server
            frm.oSelectRelItem.InitializeControl(Server, _
                                                 frm.User, _
                                                 BookKey, _
                                                 "CONTAINER")
            frm.Text = LoadString("SELECT_SUB_LEVEL")
            frm.MetaDataBookKey = MetaDataBookKey
            frm.ExclusiveParentFolderKey = ExclusiveParentFolderKey
            frm.HierarchicalRootBookToSearch = sParentBookKey

            If frm.ShowDialog(Me.ParentForm) = DialogResult.OK Then
                If frm.SelectedHierarchicalBookPath.Length > 0 Then
                    'result is searched for books in the users organisation
                    'result is displayed in separate dropdowns as if users 
                    'was browsing to this item himself:
                    'Group1 > Group2 > Book System > Folder > Book
                    Dim items As String() = frm.SelectedHierarchicalBookPath.Split("|"c)
                    Dim alBooks As New ArrayList
                    For Each sBookKey As String In items
                        alBooks.Add(sBookKey)
                    Next
                    ' Here only the first path key is matched in level 0; setting SelectedItem
                    ' fires the change handler, which rebuilds the deeper levels.
                    If ExclusiveParentFolderKey.Length > 0 Then
                        'if baltype with exclusive subtype then 
                        Dim cb As ComboBox = CType(pnlControls.Controls(DropDownBaseName & "0"), ComboBox)
                        If Not cb Is Nothing Then
                            For Each item As ComboBoxBookItem In cb.Items
                                If String.Compare(item.Key, CStr(alBooks.Item(0)), True) = 0 Then
                                    cb.SelectedItem = item
                                    Exit For
                                End If
                            Next
                        End If
                    Else
                        LoadDropDownsWithSearchedBooks(alBooks)
                    End If
                End If

            End If
            frm.Dispose()
        Catch ex As Exception
            Trace.WriteLine(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Box i lists the children of path key i with key i + 1 preselected, so a path of n keys gives
    ''' n - 1 boxes; for "A|B|C", box 0 shows A's children with B selected and box 1 shows B's
    ''' children with C selected.
    ''' </summary>
    Private Sub LoadDropDownsWithSearchedBooks(ByVal alBooks As ArrayList)
        If Not alBooks Is Nothing Then
            Dim nRowsAdded As Integer = 0
            Dim nRows As Integer = 0
            'remove current selection
            nRowsAdded = RemoveDropDowns(0) * -1

            'now add first book
            Dim i As Integer
            For i = 0 To alBooks.Count - 2 'The last item in the array is the book corresponding to the (last) selected item in the popup.
                CreateDropDown(pnlControls, i, CStr(alBooks.Item(i)), CStr(alBooks.Item(i + 1)))
            Next
            ' After the loop i equals Count - 1, or 0 when the path has a single key.
            nRows = i
            ' nRows counts loop passes, not boxes that CreateDropDown actually added.
            nRowsAdded = nRowsAdded + nRows

            ' Raised with a new Object as sender and the last path key as the selection.
            RaiseEvent SelectedItemChanged(New Object, New BookSelectionChangedEventArgs(CStr(alBooks.Item(alBooks.Count - 1)), CmbFixHeight, nRowsAdded))
            Dim cb As Control = FindControl(pnlControls, DropDownBaseName & (i - 1).ToString)
            If Not cb Is Nothing Then
                ' Running the handler on the last box adds a further level if its selected entry
                ' has children, adjusts Height itself, raises the event again and records the
                ' deepest key.
                Call cmbSubBook_SelectedIndexChanged(cb, New System.EventArgs)
            End If

            ' Height changes by the fixed row height times the net count computed above.
            Me.Height = Me.Height + (CmbFixHeight * nRowsAdded)
        End If

    End Sub

End Class
