' Builds a vertical list of RowPicker controls, one per row of a DataTable, optionally under a
' bold heading label, and keeps them in a RowPickerCollection keyed by each row's ITEM_KEY.
' Callers set Server, DataSource, ShowHeading and DocumentTitle first and then call SetLayout.
' SetLayout reads those values, along with the control's own width and back colour, only at the
' moment it runs. Selecting one row deselects the others and is re-raised as SelectedItemChanged,
' while check changes are relayed unchanged. DocumentPickerCollection stores several pickers by
' string key in a HybridDictionary.
Imports System.ComponentModel
Imports System.Windows.Forms

''' -----------------------------------------------------------------------------
''' Project	 : Dorneno2ODMA
''' Class	 : DocumentPicker
''' -----------------------------------------------------------------------------
''' <summary>
''' 	Container for RowPicker objects
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------

Public Class DocumentPicker
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Raised after the other rows have been deselected, carrying this picker and the key that the
    ''' selected row reported.
    ''' </summary>
    Public Event SelectedItemChanged(ByVal sender As DocumentPicker, ByVal sItemKey As String)

    ''' <summary>
    ''' Relays a row's check state unchanged; the event does not say which row changed.
    ''' </summary>
    Public Event CheckStateChanged(ByVal checkState As Boolean)

    Public Sub New()
        MyBase.New()

        InitializeComponent()
    End Sub

#Region " Declarations "

    Private m_dtDataSource As DataTable

    Private m_bShowHeading As Boolean

    Private m_sDocumentTitle As String

    Private m_sDocumentKey As String

    ''' <summary>
    ''' Emptied and refilled on every SetLayout call; RowPickers returns this same instance, so a
    ''' reference a caller holds sees the new contents.
    ''' </summary>
    Private m_colRowPickers As RowPickerCollection = New RowPickerCollection()

    ''' <summary>
    ''' Running vertical position for the next control; it starts at 10, grows by the heading height
    ''' and by each row's height, and finally sets the control's Height.
    ''' </summary>
    Private m_iRowPickerTopPos As Integer = 10

    Private m_bSelected As Boolean

    ''' <summary>
    ''' Holds the row being built while SetLayout runs; afterwards it refers to the last row added.
    ''' </summary>
    Private ctlRowPicker As RowPicker

    Private m_Server As clsServerConn

#End Region

#Region " Properties "


    ''' <summary>
    ''' Handed to each RowPicker as it is created, so a new connection reaches existing rows only
    ''' after SetLayout is called again.
    ''' </summary>
    Property Server() As clsServerConn
        Get
            Return m_Server
        End Get

        Set(ByVal Value As clsServerConn)
            m_Server = Value
        End Set

    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets or sets the DocumentPicker's datasource
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Property DataSource() As DataTable
        Get
            Return m_dtDataSource
        End Get

        Set(ByVal Value As DataTable)
            ' Only SetLayout reads this table; assigning a new one does not rebuild the rows by
            ' itself.
            m_dtDataSource = Value
        End Set

    End Property


    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets a reference to the RowPicker collection
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    ReadOnly Property RowPickers() As RowPickerCollection
        Get
            Return m_colRowPickers
        End Get
    End Property

#End Region

#Region " Methods "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Sets the DocumentTemplate's layout dynamically
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Sub SetLayout()

        ' Any exception below goes to LogError and is not rethrown; rows added before it stay on
        ' screen and Height keeps its old value.
        Try

            Dim oOldRow As RowPicker
            ' Rows is Nothing while the collection is empty.
            If m_colRowPickers.Count > 0 Then
                For Each oOldRow In m_colRowPickers.Rows
                    If Not oOldRow Is Nothing Then
                        ' Handlers are detached before disposal so the dropped row no longer holds
                        ' a reference to this picker or raises events into it.
                        RemoveHandler oOldRow.SelectedItemChanged, AddressOf Me.ctlRowPicker_Selected
                        RemoveHandler oOldRow.CheckStateChanged, AddressOf Me.ctl_CheckStateChangedEvent
                        Me.Controls.Remove(oOldRow)
                        oOldRow.Dispose()
                    End If
                Next
            End If
            ' Matches the Name given in CreateHeadingRow, so repeated layouts do not stack heading
            ' labels; when no heading exists this does nothing.
            Me.Controls.RemoveByKey("lblHeading")
            ' Reset before the heading is built, because CreateHeadingRow adds its height to this
            ' value.
            m_iRowPickerTopPos = 10

            m_colRowPickers.Clear()

            ' The heading sits at Top 0 but pushes rows down from the base of 10; with a DpiScale
            ' of 1 its height is 20, so the first row starts at 30.
            If m_bShowHeading = True Then CreateHeadingRow()

            ' With no table or an empty one, only the heading, if any, is shown and the control's
            ' Height is left as it was.
            If Not m_dtDataSource Is Nothing AndAlso m_dtDataSource.Rows.Count > 0 Then
                ' we've got something to work with

                Dim objRow As DataRow
                ' Tab order follows the table's row order, starting at 1.
                Dim j As Integer = 1

                For Each objRow In m_dtDataSource.Rows


                    ctlRowPicker = New RowPicker

                    ctlRowPicker.Server = Me.Server

                    AddHandler ctlRowPicker.SelectedItemChanged, AddressOf Me.ctlRowPicker_Selected

                    AddHandler ctlRowPicker.CheckStateChanged, AddressOf Me.ctl_CheckStateChangedEvent

                    ' FILENAME goes to FileDescription and SUBJECT2 to FileName; each value passes
                    ' through ConvertNull first.
                    ctlRowPicker.FileDescription = ConvertNull(objRow.Item("FILENAME"))
                    ctlRowPicker.FileName = ConvertNull(objRow.Item("SUBJECT2"))
                    ' BlobItemKey is the value DeSelectRowPickers compares to decide which rows
                    ' stay selected.
                    ctlRowPicker.BlobItemKey = ConvertNull(objRow.Item("ITEM_KEY"))
                    ctlRowPicker.BackColor = Me.BackColor

                    ' The width is copied from the container at layout time, and the
                    ' left/top/right anchor keeps the row stretching with later resizes.
                    ctlRowPicker.Width = Me.Width

                    ctlRowPicker.Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right

                    ctlRowPicker.Left = 0

                    ctlRowPicker.Top = m_iRowPickerTopPos

                    ctlRowPicker.TabStop = True

                    ctlRowPicker.TabIndex = j

                    ctlRowPicker.SetSelectedItemColor = Drawing.Color.FromArgb(System.Convert.ToInt32(System.Convert.ToByte(193)), System.Convert.ToInt32(System.Convert.ToByte(221)), System.Convert.ToInt32(System.Convert.ToByte(240)))

                    ctlRowPicker.SetLayout()

                    Me.Controls.Add(ctlRowPicker)

                    ' Keyed by ITEM_KEY through CStr, the same column that supplies BlobItemKey
                    ' above.
                    m_colRowPickers.Add(CStr(objRow.Item("ITEM_KEY")), ctlRowPicker)

                    ' Rows stack with no gap: rows 25 pixels high under a 20-pixel heading start
                    ' at 30, 55 and 80.
                    m_iRowPickerTopPos = m_iRowPickerTopPos + ctlRowPicker.Height


                    j = j + 1

                Next objRow
                ' Adds a 5-pixel bottom margin; in the example above, three rows end at 105, so
                ' Height becomes 110.
                Me.Height = m_iRowPickerTopPos + 5
            End If

        Catch ex As Exception

            LogError(ex, "SetLayout")

        End Try


    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Property showheading. (e.g. "Template Documents" or "Uploaded Scans").
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Property ShowHeading() As Boolean
        Get
            Return m_bShowHeading
        End Get

        Set(ByVal Value As Boolean)
            ' Takes effect only at the next SetLayout; changing it does not add or remove the
            ' heading by itself.
            m_bShowHeading = Value
        End Set

    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Property documentkey (item_key of the document's cv).
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Property DocumentKey() As String
        Get
            Return m_sDocumentKey
        End Get

        Set(ByVal Value As String)
            m_sDocumentKey = Value
        End Set

    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Property documentTitle.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Property DocumentTitle() As String
        Get
            Return m_sDocumentTitle
        End Get

        Set(ByVal Value As String)
            ' Becomes the heading label's text when SetLayout builds the heading, so set it before
            ' that call.
            m_sDocumentTitle = Value
        End Set

    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Add a heading row (e.g. "Template Documents").
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Private Sub CreateHeadingRow()

        Dim ctlHeadingRow As Label = New Label()

        Try

            Dim fontHeading As Font = New Font("Tahoma", 8, FontStyle.Bold)

            ctlHeadingRow.Name = "lblHeading"
            ' The height scales with DpiScale and is rounded by CInt; a factor of 1.25 gives 25.
            ctlHeadingRow.Height = CInt(20 * DpiScale)
            ctlHeadingRow.BorderStyle = BorderStyle.Fixed3D
            ctlHeadingRow.BackColor = Drawing.Color.FromArgb(System.Convert.ToInt32(System.Convert.ToByte(0)), System.Convert.ToInt32(System.Convert.ToByte(72)), System.Convert.ToInt32(System.Convert.ToByte(118)))
            ' The width is copied once, and the label keeps the default top-left anchor, so it
            ' does not stretch on resize the way the rows do.
            ctlHeadingRow.Width = Me.Width
            ctlHeadingRow.TabStop = False
            ctlHeadingRow.Left = 0
            ctlHeadingRow.Top = 0
            ctlHeadingRow.Text = m_sDocumentTitle
            ctlHeadingRow.ForeColor = Drawing.Color.White
            ctlHeadingRow.Font = fontHeading

            Me.Controls.Add(ctlHeadingRow)

            ' Starting from the base of 10, this puts the first row at 10 plus the label height.
            m_iRowPickerTopPos = m_iRowPickerTopPos + ctlHeadingRow.Height

        Catch ex As Exception

            LogError(ex, "CreateHeadingRow")

        End Try

    End Sub


#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' Deselects first and then raises the event, so listeners see only the chosen row, and any row
    ''' sharing its key, still selected; the sender's own state is not touched here.
    ''' </summary>
    Private Sub ctlRowPicker_Selected(ByVal sender As RowPicker, ByVal sSelectedBlobKey As String)

        DeSelectRowPickers(sender)

        RaiseEvent SelectedItemChanged(Me, sSelectedBlobKey)

    End Sub

    Private Sub ctl_CheckStateChangedEvent(ByVal checkState As Boolean)

        RaiseEvent CheckStateChanged(checkState)

    End Sub

#End Region

#Region " Exposed Component propertyBag actions "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Property Used to select all component sub controls
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Property Selected() As Boolean
        Get
            Return m_bSelected
        End Get

        Set(ByVal Value As Boolean)
            Try

                ' The flag is stored before the loop, so it keeps the new value even if setting a
                ' row fails; every row gets the same value, unlike DeSelectRowPickers, which
                ' spares one key.
                m_bSelected = Value

                'select em all :)
                Dim oRowPicker As RowPicker

                For Each oRowPicker In Me.RowPickers.Rows

                    oRowPicker.Selected = Value

                Next

            Catch ex As Exception

                LogError(ex, "Selected()")

            End Try
        End Set

    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Method Used to deselect all component sub controls except the passed
    ''' along object (provided by the event handler)
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Sub DeSelectRowPickers(ByVal oSelectedRowPicker As RowPicker)

        Try

            Dim oRowPicker As RowPicker

            For Each oRowPicker In Me.RowPickers.Rows
                If Not oRowPicker Is Nothing Then
                    ' The comparison ignores case, so with a selected key "ab12" a row keyed
                    ' "AB12" stays selected while "ab13" is cleared; this method only clears rows
                    ' and never selects one.
                    If String.Compare(oSelectedRowPicker.BlobItemKey, oRowPicker.BlobItemKey, True) <> 0 Then
                        oRowPicker.Selected = False
                    End If
                End If
            Next

        Catch ex As Exception

            LogError(ex, "DeSelectRowPickers")

        End Try

    End Sub

#End Region

End Class

#Region " Selectors Collection "


''' -----------------------------------------------------------------------------
''' Project	 : Dorneno2ODMA
''' Class	 : DocumentPickerCollection : Implements ICollection, IEnumerable
''' -----------------------------------------------------------------------------
''' <summary>
''' 	Implements a collection of CheckBox Panels. (DocumentPickers)
'''     Derived from: ICollection, IEnumerable
''' </summary>
''' <remarks>
''' </remarks>
''' -----------------------------------------------------------------------------

Public Class DocumentPickerCollection
    Implements System.Collections.ICollection, System.Collections.IEnumerable

#Region " Internal Storage "

    ''' <summary>
    ''' Maps string keys to DocumentPicker values; both constructors below build a case-sensitive
    ''' HybridDictionary, so "A1" and "a1" are separate entries.
    ''' </summary>
    Private innerList As Collections.Specialized.HybridDictionary

#End Region

#Region " Constructors "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Create an empty collection
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Sub New()

        Me.innerList = New Collections.Specialized.HybridDictionary

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Create an empty collection with a specificed size
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Sub New(ByVal iSize As Integer)

        ' The size is only a starting capacity; the dictionary still grows past it.
        Me.innerList = New Collections.Specialized.HybridDictionary(iSize)

    End Sub


#End Region

#Region " Icollection / IEnumerable implementation "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Copies the stuff to a specified array
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Sub CopyTo(ByVal array As Array, ByVal index As Integer) Implements ICollection.CopyTo

        ' The array receives DictionaryEntry items, not DocumentPicker values, starting at index.
        Me.innerList.CopyTo(array, index)

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets the number of objects in the collection
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    ReadOnly Property Count() As Integer Implements ICollection.Count
        Get
            Try

                Return Me.innerList.Count

            Catch ex As Exception

                LogError(ex, "Count")

            End Try
        End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets a value indicating whether access to the ICollection is synchronized (thread-safe)
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    ReadOnly Property IsSynchronized() As Boolean Implements ICollection.IsSynchronized
        Get
            ' Always False; the class adds no locking of its own, and SyncRoot is the inner
            ' dictionary's lock object.
            Return False
        End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets the object that can be used to synchonize access to the ICollection.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    ReadOnly Property SyncRoot() As Object Implements ICollection.SyncRoot
        Get
            Return Me.innerList.SyncRoot
        End Get
    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Returns an enumerator to browse all items in the collection
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Function GetEnumerator() As Collections.IEnumerator Implements IEnumerable.GetEnumerator

        ' Yields DictionaryEntry items, so a For Each over this collection must read Value to
        ' reach each DocumentPicker.
        Return Me.innerList.GetEnumerator()

    End Function

#End Region

#Region " Collection methods "

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Remove a specific itme from the collection
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Function RemoveByKey(ByVal sKey As String) As Boolean

        ' True only when the key was present and removed; a missing key leaves the dictionary
        ' unchanged and the result False.
        Dim bReturnValue As Boolean = False

        Try

            If Me.innerList.Contains(sKey) Then
                Me.innerList.Remove(sKey)
                bReturnValue = True
            End If

        Catch ex As Exception

            LogError(ex, "RemoveByKey")

        End Try

        Return bReturnValue

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Remove all items from the collection
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Sub Clear()

        Try
            Me.innerList.Clear()
        Catch ex As Exception
            LogError(ex, "Clear")
        End Try

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Checks if the specified key exists in the collection
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Function Contains(ByVal sKey As String) As Boolean

        Try

            Return Me.innerList.Contains(sKey)

        Catch ex As Exception

            LogError(ex, "Contains")

        End Try

    End Function

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Adds a item. If it already exists replace if with the new value.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Sub Add(ByVal sKey As String, ByVal dpValue As DocumentPicker)

        Try

            ' Removing first turns Add into replace: adding "K1" twice leaves one entry holding
            ' the second picker, whereas HybridDictionary.Add alone throws on a duplicate key.
            If Me.innerList.Contains(sKey) Then
                Me.innerList.Remove(sKey)
            End If
            Me.innerList.Add(sKey, dpValue)


        Catch ex As Exception

            LogError(ex, "Add")

        End Try

    End Sub

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets a specifik page from the collection.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Default ReadOnly Property Document(ByVal sKey As String) As DocumentPicker
        Get

            Try

                ' A missing key yields Nothing rather than an exception, so callers must check the
                ' result.
                If Me.innerList.Contains(sKey) Then
                    Document = CType(Me.innerList.Item(sKey), DocumentPicker)
                Else
                    Document = Nothing
                End If

            Catch ex As Exception

                LogError(ex, "Document")

                Document = Nothing

            End Try

        End Get


    End Property

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Gets All documents from the collection.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    ReadOnly Property Documents() As DocumentPicker()
        Get
            Try

                Dim aryDocs As DocumentPicker()

                Dim dicEntry As DictionaryEntry

                Dim iCount As Integer = 0

                ' With no entries the array is never allocated and the property returns Nothing,
                ' not an empty array.
                If Me.innerList.Count > 0 Then

                    ReDim aryDocs(Me.innerList.Count - 1)

                    ' Values are copied in the dictionary's enumeration order, which need not
                    ' match the order they were added.
                    Dim dicEnumerator As IDictionaryEnumerator = Me.innerList.GetEnumerator

                    While dicEnumerator.MoveNext()

                        dicEntry = CType(dicEnumerator.Current, DictionaryEntry)

                        aryDocs(iCount) = CType(dicEntry.Value, DocumentPicker)

                        iCount = iCount + 1

                    End While
                End If

                Documents = aryDocs

            Catch ex As Exception

                LogError(ex, "Documents")

            End Try

        End Get
    End Property

#End Region

End Class

#End Region
