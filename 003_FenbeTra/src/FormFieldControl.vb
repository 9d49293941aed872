' Implements one data-entry field of a form as a user control: it reads the field's definition
' row, shows a check box, a date and time picker pair or a text box according to the field name,
' and returns the entered value and related-item attributes for saving. Text fields tied to a
' table or book look values up on a background thread and show them in a list box that other
' fields may also use; this control claims the list by putting itself in its Tag. Picking a value
' stores its key in m_sTableValue or m_sSelectedTableValue and pushes related field data to the
' FormControl three parents up, which calls back into InsertRelatedText and TableLevelSelected.
' Server, User and BookKey must be set before SetLayout, which already uses them, and the list box
' must be set before any search runs.
Imports System.IO.File
Imports System.IO.Stream
Imports System.Windows.Forms
Imports System.Windows.Forms.ListBox
Imports System.Threading
Imports System.Globalization.CultureInfo
Imports System.Xml

''' <summary>
''' Placed three container levels below a FormControl: most handlers cast Me.Parent.Parent.Parent to
''' FormControl, and inside their Try blocks a different nesting only logs an error.
''' </summary>
Public Class FormFieldControl
    Inherits System.Windows.Forms.UserControl
    ''' <summary>
    ''' Editor kind, taken from the field name by GetFieldType: Bol gets a check box, DateTime a
    ''' date and time picker pair, Text and Num a text box.
    ''' </summary>
    Enum FieldType
        Text
        Num
        DateTime
        Bol
    End Enum

#Region "Declarations"
    ''' <summary>
    ''' Handed in through the ListBox property and possibly used by several fields; ShowDropDown
    ''' sets its Tag to the field now using it, and SetListBoxIndex, MyLeave and
    ''' FormFieldControl_Enter check that Tag before touching the selection.
    ''' </summary>
    Private m_DropDownBox As System.Windows.Forms.ListBox
    Private m_User As clsUser
    Private m_Server As clsServerConn
    ''' <summary>
    ''' Key of the book the form belongs to; passed to GetTable, GetRelItemFieldValues and the
    ''' default folder book lookup.
    ''' </summary>
    Private m_sBookKey As String
    Private m_sField As String
    ''' <summary>
    ''' Column length from USED_LEN; it becomes the text box MaxLength and the cut-off for ZIPCODE
    ''' values in FieldValue.
    ''' </summary>
    Private m_iUsedLen As Integer
    ''' <summary>
    ''' Width in characters from DISPLAY_WIDTH_FORM; SetWidth multiplies it by the width of N, and
    ''' above 75 a Text field becomes multi-line.
    ''' </summary>
    Private m_iDisplayWidth As Integer
    ''' <summary>
    ''' Book or table whose entries feed the drop-down; when empty, no search runs. The book menu,
    ''' the related-item dialog and ITEM_DATA messages can change it at run time.
    ''' </summary>
    Private m_sTableKey As String
    ''' <summary>
    ''' Position of this field in a cascading table section, 0 when none; level n only searches once
    ''' levels 1 to n-1 have values (see TableLevelIsValid).
    ''' </summary>
    Private m_iTableLevel As Integer
    ''' <summary>
    ''' Kind of source behind the lookup: TABLECON, ADDRESS, CONTACT, FOLDER, FOLDERTAB or a custom
    ''' item type; it decides the server query, the book menu and how picks are stored.
    ''' </summary>
    Private m_sTableChildType As String = String.Empty
    Private m_sFieldDescription As String
    ''' <summary>
    ''' Single-value lookup: the whole text is one value, a typed ; is removed again, and searches
    ''' use the full text instead of the last segment.
    ''' </summary>
    Private m_bOnlyOneTableValue As Boolean
    ''' <summary>
    ''' Only list values are accepted, so FieldValue returns the stored keys rather than the typed
    ''' text.
    ''' </summary>
    Private m_bOnlyTableValues As Boolean
    Private m_bMandatory As Boolean
    ''' <summary>
    ''' When True, m_sDefaultValue holds a macro that SetDefaultValue evaluates; the Macro property
    ''' returns it only in that case.
    ''' </summary>
    Private m_bMacro As Boolean
    Private m_sDefaultValue As String
    Private m_bUnique As Boolean
    ''' <summary>
    ''' The book is not loaded whole: searches wait for three typed characters and the server
    ''' filters.
    ''' </summary>
    Private m_bLargeTable As Boolean
    Private m_ftFieldType As FieldType
    ''' <summary>
    ''' Key of the item last picked in a related-item lookup; cleared when the text stops matching a
    ''' list entry, and the base of the KEY attribute.
    ''' </summary>
    Private m_sSelectedTableValue As String = String.Empty
    ''' <summary>
    ''' Keys of the picked TABLECON values, one per ;-separated segment of the text, kept in step by
    ''' InsertTableValue and CheckTableValue.
    ''' </summary>
    Private m_sTableValue As String
    Private m_bReadonly As Boolean
    Public Index As Integer
    ''' <summary>
    ''' Related field=value pairs last pushed to the form; btnSelRelItem_Click blanks exactly these
    ''' fields when the selection becomes empty.
    ''' </summary>
    Private m_sPreviousFieldData As String
    ''' <summary>
    ''' While True, text written by the code starts no search; it is set around each programmatic
    ''' write and cleared again afterwards.
    ''' </summary>
    Private m_bDisableCharacterSearch As Boolean
    ''' <summary>
    ''' Set by KeyDown when ; is typed into a single-value field so KeyUp deletes it; KeyUp clears
    ''' it after every key.
    ''' </summary>
    Private m_bDisableKey As Boolean
    ''' <summary>
    ''' Set when the user types or moves through the list, cleared when a value is inserted or a new
    ''' list is shown.
    ''' </summary>
    Private m_bSelectedIndexChanged As Boolean
    ''' <summary>
    ''' Book key of each context menu entry, indexed like the menu items; m_bLargeBooks and
    ''' m_bStrictFilteredBooks use the same index, so LoadMenu resizes all three together.
    ''' </summary>
    Private m_sDropDownBookKeys() As String
    Private m_bLargeBooks() As Boolean
    ''' <summary>
    ''' Latest search worker; CharacterSearch waits for it only when it is loading a full list.
    ''' </summary>
    Private m_tCharacterSearchThread As Thread
    ''' <summary>
    ''' Hand-off to the worker: CharacterSearch writes the text and the force flag just before
    ''' Start, and the worker reads them when it begins.
    ''' </summary>
    Private m_sSearchText As String
    ''' <summary>
    ''' Value a macro produced when the form opened, set from outside; SetDefaultValue uses it when
    ''' the default itself yields nothing.
    ''' </summary>
    Private m_sGeneratedMetaData As String
    Private m_bForceSearch As Boolean
    ''' <summary>
    ''' Selected related item keys; an entry may hold two keys joined by |, which FieldAttributes
    ''' splits for ADDRESS lookups.
    ''' </summary>
    Private m_sRelItemKeys As New ArrayList
    ''' <summary>
    ''' Rows of the selected items, merged in from server queries, so their book key (IT_PARENT_KEY)
    ''' can be read without another call.
    ''' </summary>
    Private m_dsSelectedItems As DataSet = New DataSet
    ''' <summary>
    ''' Values chosen on lower levels of the same table, keyed by level number, sent with each
    ''' GetTable call to narrow this level's list.
    ''' </summary>
    Private m_htPrevTableLevels As Hashtable
    ''' <summary>
    ''' One-shot flag: the next CharacterSearch call clears it and returns without searching.
    ''' </summary>
    Private m_bSkipDropDownExpand As Boolean
    Private m_sDefaultFolderBookKey As String = String.Empty
    ''' <summary>
    ''' Shared by all instances: the form's folder tab keys, emptied by every SetLayout and replaced
    ''' by the related-item dialog.
    ''' </summary>
    Private Shared m_sFolderTabKeys As ArrayList = New ArrayList
    ''' <summary>
    ''' Folder tab key this control last added to the shared list, so a new pick replaces it rather
    ''' than adding a second key.
    ''' </summary>
    Private sPrevFolderTabKey As String = String.Empty
    Private m_bIsContactTableField As Boolean = False
    Private m_bIsLinkRelItemsTableField As Boolean = False
    ''' <summary>
    ''' Tells KeyPress to swallow the Enter that just inserted a list value into a multi-line box.
    ''' </summary>
    Private m_bSuppressKeyPress As Boolean = False
    ''' <summary>
    ''' Digits typed into the focused date or time picker since it got focus, compared with that
    ''' picker's digit limit.
    ''' </summary>
    Private m_sDateDigits As String = String.Empty
    ''' <summary>
    ''' Auto-advance is on from picker focus until a non-digit, a Right arrow, or a first digit
    ''' typed into an already checked picker.
    ''' </summary>
    Private m_bHandleDateDigits As Boolean = False
    Private m_bStrictFilteredBooks() As Boolean
    Private m_bStrictFilteredTable As Boolean
    ''' <summary>
    ''' Hierarchical book: like a large book it needs typed text before a search, and GetTable is
    ''' told about the hierarchy.
    ''' </summary>
    Private m_bHierachicalBook As Boolean = False
    ''' <summary>
    ''' |-separated path of books last used in a hierarchy; its last entry is the book searched.
    ''' </summary>
    Private m_sLastHierarchyBook As String = String.Empty
    Private m_sInputMask As String = String.Empty
    ''' <summary>
    ''' The mask as displayed with _ in the open places; only filled for editable masked fields.
    ''' </summary>
    Private m_sDisplayValueMask As String = String.Empty
    ''' <summary>
    ''' Input positions of the mask, filled by GetDefaultInputMaskValue and used by
    ''' HandleMaskTextChange.
    ''' </summary>
    Private m_htInputMaskCharPos As Hashtable
    ''' <summary>
    ''' Macro that decides conditional mandatory status; a non-empty one marks the label with ^
    ''' instead of *.
    ''' </summary>
    Private m_sMandatoryMacro As String
    Private m_bExclusiveDocumentBook As Boolean
    Private m_sFolderTabKeysFromFolderStep As String = String.Empty

    ''' <summary>
    ''' Returns the virtual key (low byte) and shift state (high byte) the current keyboard layout
    ''' needs to type a character.
    ''' </summary>
    Private Declare Function VkKeyScanW Lib "user32" (ByVal ichar As Integer) As Integer
    ''' <summary>
    ''' RtlMoveMemory, used to copy the raw bytes of a character into an Integer.
    ''' </summary>
    Private Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByRef dest As Integer, ByRef Source As Byte, ByVal bytes As Long)
    ''' <summary>
    ''' Lets the worker thread set this control's cursor on the UI thread through Invoke.
    ''' </summary>
    Private Delegate Sub SetCursorDelegate(ByVal crCursor As Cursor)
#End Region

    ''' <summary>
    ''' Scales the designer height by DpiScale and then lets ScaleUserControl adjust the children;
    ''' layout is suspended so the changes cause a single relayout.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Me.SuspendLayout()
        Me.Size = New Size(Me.Size.Width, CInt(Me.Size.Height * DpiScale))
        ScaleUserControl(Me)
        Me.ResumeLayout(False)
    End Sub

#Region "Properties"

    ''' <summary>
    ''' Must be set before SetLayout, which makes a TEXT2 field of an exclusive document book
    ''' read-only.
    ''' </summary>
    Public Property ExclusiveDocumentBook() As Boolean
        Get
            Return m_bExclusiveDocumentBook
        End Get
        Set(ByVal Value As Boolean)
            m_bExclusiveDocumentBook = Value
        End Set
    End Property

    ''' <summary>
    ''' Friend so the form can read or reset the remembered related data.
    ''' </summary>
    Friend Property PreviousFieldData() As String
        Get
            PreviousFieldData = m_sPreviousFieldData
        End Get
        Set(ByVal setValue As String)
            m_sPreviousFieldData = setValue
        End Set
    End Property

    ''' <summary>
    ''' These accessors are untyped, so an assigned value is converted at run time into the typed
    ''' field behind each one.
    ''' </summary>
    Public Property ListBox()
        Get
            ListBox = m_DropDownBox
        End Get
        Set(ByVal setValue)
            m_DropDownBox = setValue
        End Set
    End Property

    Public Property User()
        Get
            User = m_User
        End Get
        Set(ByVal setValue)
            m_User = setValue
        End Set
    End Property

    Public Property Server()
        Get
            Server = m_Server
        End Get
        Set(ByVal setValue)
            m_Server = setValue
        End Set
    End Property

    Public Property BookKey() As String
        Get
            BookKey = m_sBookKey
        End Get
        Set(ByVal setValue As String)
            m_sBookKey = setValue
        End Set
    End Property

    Public ReadOnly Property Field() As String
        Get
            Field = m_sField
        End Get
    End Property

    Public ReadOnly Property Mandatory() As Boolean
        Get
            Mandatory = m_bMandatory
        End Get
    End Property

    Public ReadOnly Property TableLevel() As Integer
        Get
            TableLevel = m_iTableLevel
        End Get
    End Property

    ''' <summary>
    ''' Changing the key affects the next search; SetRelatedData sets it to the selected folder for
    ''' folder-tab fields.
    ''' </summary>
    Public Property TableKey() As String
        Get
            TableKey = m_sTableKey
        End Get
        Set(ByVal setValue As String)
            m_sTableKey = setValue
        End Set
    End Property

    ''' <summary>
    ''' Returns the macro text for macro fields and an empty string otherwise, so callers can
    ''' compare with a macro name without testing the flag.
    ''' </summary>
    Public ReadOnly Property Macro() As String
        Get
            If m_bMacro Then
                Macro = m_sDefaultValue
            Else
                Macro = ""
            End If
        End Get
    End Property

    ''' <summary>
    ''' SetDefaultValue empties it for macro fields before evaluating, so there only non-macro
    ''' fields fall back to it.
    ''' </summary>
    Public Property GeneratedMetaData() As String
        Get
            Return m_sGeneratedMetaData
        End Get
        Set(ByVal Value As String)
            m_sGeneratedMetaData = Value
        End Set
    End Property

    Public ReadOnly Property InputMask() As String
        Get
            Return m_sInputMask
        End Get
    End Property

    Public ReadOnly Property DisplayValueMask() As String
        Get
            Return m_sDisplayValueMask
        End Get
    End Property

    Public ReadOnly Property InputMaskCharPos() As Hashtable
        Get
            Return m_htInputMaskCharPos
        End Get
    End Property

    ''' <summary>
    ''' Folder tab keys supplied by a folder step; FieldAttributes emits them as FOLDERTAB when no
    ''' tab was picked in this control.
    ''' </summary>
    Public Property FolderTabKeysFromFolderStep() As String
        Get
            Return m_sFolderTabKeysFromFolderStep
        End Get
        Set(ByVal Value As String)
            m_sFolderTabKeysFromFolderStep = Value
        End Set
    End Property
#End Region

#Region "Methods"

    ''' <summary>
    ''' Sets the control up from one form-field row: reads the attributes, resolves the lookup
    ''' source, shows the matching editor, applies the default and sizes the box. Two Try blocks
    ''' keep a failure while reading the row from stopping the layout step.
    ''' </summary>
    Public Sub SetLayout(ByRef drFormField As DataRow)
        Dim sItemType As String
        Dim sRelItemType As String
        Dim bCheckForContacts As Boolean = True
        Dim sTooltipText As String
        Dim iPosAppliesTo As Integer
        Try
            ' Names are trimmed and upper-cased, so later checks such as = "COMPANY" can be exact
            ' matches.
            m_sField = ConvertNull(drFormField("FIELD")).TrimEnd.ToUpper
            ' Prefixing 0 turns a null or empty column into 0: "" gives Val("0") = 0, and "25"
            ' gives Val("025") = 25.
            m_iUsedLen = Val("0" & ConvertNull(drFormField("USED_LEN")))
            m_iDisplayWidth = Val("0" & ConvertNull(drFormField("DISPLAY_WIDTH_FORM")))
            m_sFieldDescription = ConvertNull(drFormField("DECOSSTRING")).TrimEnd
            'Check if the field is ITEMAPPLIESTO
            If m_sFieldDescription = "%ITEMAPPLIESTO%" Then
                'if yes in LoadString function load the string from ADDITIONALWORDS table
                m_sFieldDescription = LoadString("appliesto")
            End If
            ' Flags are True only for the exact text 1; blank or any other value means False.
            m_bOnlyOneTableValue = ConvertNull(drFormField("MAX_ONE_TABLEVALUE")).Equals("1")
            m_bReadonly = ConvertNull(drFormField("READONLY")).Equals("1")
            m_bOnlyTableValues = ConvertNull(drFormField("TABLEVALUES")).Equals("1")
            m_bMandatory = ConvertNull(drFormField("MANDATORY")).Equals("1")
            m_bMacro = ConvertNull(drFormField("DEFAULT_IS_MACRO")).Equals("1")
            m_sDefaultValue = ConvertNull(drFormField("DEFAULTVALUE")).TrimEnd
            ' Optional columns are tested first, so field tables without them still load.
            If drFormField.Table.Columns.Contains("MANDATORY_MACRO") Then
                m_sMandatoryMacro = ConvertNull(drFormField("MANDATORY_MACRO")).TrimEnd
            Else
                m_sMandatoryMacro = String.Empty
            End If
            ' Everything from @ on is cut off, so a default X@Y keeps only X.
            iPosAppliesTo = m_sDefaultValue.IndexOf("@")
            If iPosAppliesTo >= 0 Then 'Applies to was not resolved for tables other than the first tab
                m_sDefaultValue = m_sDefaultValue.Substring(0, iPosAppliesTo)
            End If
            ' The editor type comes from the field name alone, not from a column of the row.
            m_ftFieldType = GetFieldType(m_sField)
            m_iTableLevel = Val("0" & ConvertNull(drFormField("TABLE_LEVEL")))

            ' Tooltip
            If drFormField.Table.Columns.Contains("TOOLTIPTEXT") Then
                If ConvertNull(drFormField("TOOLTIPTEXT")) <> "" Then
                    PicToolTip.Visible = True
                    sTooltipText = ConvertNull(drFormField("TOOLTIPTEXT")).TrimEnd
                    ' The text is wrapped at 40 only when DornenoWrapInit succeeds, and the
                    ' terminate call pairs with that init; otherwise it is used unwrapped.
                    If DornenoWrapInit(Me.Font) Then
                        sTooltipText = DornenoWrap(sTooltipText, 40)
                        DornenoWrapTerminate()
                    End If
                    tltRightClick.SetToolTip(Me.PicToolTip, sTooltipText)
                Else
                    PicToolTip.Visible = False
                End If
            Else
                PicToolTip.Visible = False
            End If

            'Check for input mask and store it for further processing
            If drFormField.Table.Columns.Contains("INPUTMASK") Then
                m_sInputMask = String.Empty
                If Not ConvertNull(drFormField("INPUTMASK")).Trim.Length = 0 Then
                    m_sInputMask = ConvertNull(drFormField("INPUTMASK")).Trim
                End If
            Else
                m_sInputMask = String.Empty
            End If
        Catch ex As Exception
            ' A failure here is logged and layout continues with the attributes read so far.
            LogError(ex, "FormFieldControl.SetLayout Part 1")
        End Try

        Try
            ' By default table section fields needs to be made as table values only
            If m_iTableLevel > 0 Then
                m_bOnlyTableValues = True
                m_bOnlyOneTableValue = True
            End If
            ' The source is chosen in order: an explicit TABLE_KEY, then the COMPANY, SURNAME and
            ' TEXT2 names, then a _MARK macro naming a root item type.
            m_sTableKey = ConvertNull(drFormField("TABLE_KEY")).TrimEnd
            If m_sTableKey <> "" Then
                m_sTableChildType = "TABLECON"
            ElseIf m_sField = "COMPANY" Then
                m_sTableChildType = "ADDRESS"
                ' Starts from the book this user picked last for the type, restoring its flags;
                ' with none stored, LoadMenu builds the book menu and returns its first book.
                m_sTableKey = GetLastUsedBookKey(m_sTableChildType)
                tltRightClick.SetToolTip(Me.lblField, LoadString("rightclick"))
            ElseIf m_sField = "SURNAME" Then
                ' SURNAME becomes a contact lookup only when the same form also has a COMPANY
                ' field, whose address pick later points it at that address's contacts.
                m_bIsContactTableField = IsFormField("COMPANY", drFormField)
                If m_bIsContactTableField Then
                    m_sTableChildType = "CONTACT"
                    'Default, get all contacts from all available addresses
                    m_sTableKey = ""
                End If
            ElseIf m_sField = "TEXT2" Then
                m_sTableChildType = "FOLDER"
                m_sTableKey = GetLastUsedBookKey(m_sTableChildType)
                ' Get the Default Folder Book from the server
                m_sDefaultFolderBookKey = m_Server.GetDefaultFolderBookKey(m_sBookKey)
                If Not m_sDefaultFolderBookKey = "" Then
                    Me.m_sTableKey = m_sDefaultFolderBookKey
                Else
                    tltRightClick.SetToolTip(Me.lblField, LoadString("rightclick"))
                End If
                ' In case of an exclusive document book, we need to make sure that the field is not editable
                If ExclusiveDocumentBook Then
                    m_bReadonly = True
                End If
            ElseIf IsCustomItemTypeTableField(sItemType, sRelItemType) Then
                m_sTableChildType = sItemType
                If sRelItemType.Length = 0 Then
                    'The field is linked to a family item type; $AUTHOR for instance
                    m_sTableKey = ConvertNull(GetLastUsedBookKey(sItemType))
                Else
                    'This may be a LINK REL ITEMS field without a macro
                    m_bIsLinkRelItemsTableField = True
                    m_sTableChildType = sRelItemType
                    m_sTableKey = ""
                End If
                ' With no book known, the label gets the right-click hint.
                If m_sTableKey Is Nothing OrElse m_sTableKey.Length = 0 Then
                    tltRightClick.SetToolTip(Me.lblField, LoadString("rightclick"))
                End If
            End If


            ' Each layout starts with an empty level map; TableLevelSelected fills it later.
            m_htPrevTableLevels = New Hashtable
            ShowControls()
            lblField.Text = m_sFieldDescription

            ' Check boxes get no marker; other fields show * when mandatory, or ^ when a mandatory
            ' macro decides it.
            If m_ftFieldType <> FieldType.Bol Then
                If m_bMandatory Then
                    lblField.Text = m_sFieldDescription & "*"
                ElseIf m_sMandatoryMacro.Length > 0 Then
                    lblField.Text = m_sFieldDescription & "^"
                End If
            End If

            ' Order matters: ShowControls must run first, because SetDefaultValue writes into the
            ' editor it shows and SetWidth sizes it.
            SetDefaultValue(m_sDefaultValue)
            SetWidth()
            If bCheckForContacts Then
                ' Empties the shared folder tab list and this control's selections, so a re-layout
                ' starts with nothing selected.
                m_sFolderTabKeys.Clear()
                m_sRelItemKeys.Clear()
                m_dsSelectedItems.Clear()
            End If
        Catch ex As Exception
            LogError(ex, "FormFieldControl.SetLayout")
        End Try

    End Sub

    ''' <summary>
    ''' Splits data like NAME=x|CITY=y into pairs and passes each to InsertRelatedText; a TEXT2
    ''' field with the %FOLDER_TAB% macro then takes the picked folder as its source of folder tabs.
    ''' </summary>
    Private Sub SetRelatedData(ByVal sRelData As String)
        Dim arrRelData() As String
        Dim arrThisData() As String
        Dim i As Integer
        If sRelData <> "" Then
            arrRelData = Split(sRelData, "|")
            For i = 0 To UBound(arrRelData)
                If arrRelData(i) <> "" Then
                    ' Only the first two parts are used, so A=B=C gives field A and value B.
                    arrThisData = Split(arrRelData(i), "=")
                    InsertRelatedText(arrThisData(0), arrThisData(1).Trim)
                    ' Check if the given field value is FOLDER_TAB. If yes then set the field value and the Table Level
                    If String.Compare(Field, "TEXT2", True) = 0 AndAlso String.Compare(Macro, "%FOLDER_TAB%", True) = 0 Then
                        Me.TableKey = SelectedTableValue
                        Me.TableChildType = "FOLDERTAB"
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reads the user's stored book for a type and its flags; whether the book is large is asked
    ''' from the server once and cached in the setting as 1 or 0.
    ''' </summary>
    Private Function GetLastUsedBookKey(ByVal sType As String) As String
        Dim sLastUsedBookKey As String
        ' Settings are keyed by type plus a suffix, e.g. FOLDERBook and FOLDERLargeTable for type
        ' FOLDER.
        sLastUsedBookKey = m_User.UserSetting(sType + "Book")
        If sLastUsedBookKey = "" Then
            ' With no stored book, the menu is built and its first book returned, its flags set by
            ' LoadMenu.
            GetLastUsedBookKey = LoadMenu()
        Else
            If m_User.UserSetting(sType + "LargeTable").Length = 0 Then
                If m_Server.IsLargeBook(sLastUsedBookKey) Then
                    m_User.UserSetting(sType + "LargeTable") = "1"
                Else
                    m_User.UserSetting(sType + "LargeTable") = "0"
                End If
            End If
            m_bLargeTable = m_User.UserSetting(sType + "LargeTable") = "1"
            m_bStrictFilteredTable = m_User.UserSetting(sType + "StrictFilteredTable") = "1"
            m_bHierachicalBook = (m_User.UserSetting(sType + "IsHierarchical") = "1")
            ' For a hierarchical book, the last book of the stored path is used (A|B|C gives C)
            ' and then searched as an ordinary book, so the hierarchy flag is cleared.
            If m_bHierachicalBook Then
                Dim strHierarchyBooks() As String
                m_sLastHierarchyBook = m_User.UserSetting(sType + "LastHierarchyBook")
                If m_sLastHierarchyBook.Length > 0 Then
                    strHierarchyBooks = m_sLastHierarchyBook.Split("|")
                    sLastUsedBookKey = strHierarchyBooks(strHierarchyBooks.Length - 1)
                    m_bHierachicalBook = False
                End If
            End If
            GetLastUsedBookKey = sLastUsedBookKey
        End If
    End Function

    ''' <summary>
    ''' Builds the label's context menu of books once and returns the first book's key when no
    ''' source is set yet; while a menu exists it does nothing and returns Nothing.
    ''' </summary>
    Private Function LoadMenu() As String
        Dim sAddressBooks As String
        Dim xmlAddressBooks As New XmlDocument
        Dim xnFirstNode As XmlNode
        Dim cmBookItem As MenuItem
        Dim ctlContextMenu As ContextMenu
        Dim iBookKeyCounter As Integer
        Dim iBookKey As Integer
        Dim sBookKey As String
        Dim sFirstBookKey As String
        Dim sBookText As String
        Dim bIsLargeTable As Boolean
        Dim bIsStrictFilteredTable As Boolean

        ' The existing menu shows that the books were already loaded.
        If lblField.ContextMenu Is Nothing Then
            Me.Cursor = Cursors.WaitCursor
            ' COMPANY lists address books, TEXT2 folder books, and a root item type its books from
            ' GetBooksAsXML with "R" when custom item types are allowed.
            If (m_sField = "COMPANY") And (m_sTableChildType = "ADDRESS") Then
                sAddressBooks = m_Server.GetAddressBooks()
            ElseIf (m_sField = "TEXT2") And (m_sTableChildType = "FOLDER") Then
                sAddressBooks = m_Server.GetFolderBooks()
            ElseIf m_sTableChildType.Length > 0 AndAlso m_Server.RootItemTypes.IndexOf("|" + m_sTableChildType + "|") >= 0 AndAlso m_Server.CustomItemTypeAllowed Then
                ' In case of $author, $receiver, $sender and other family item types, we need table values (item keys) of the same type, L/R of the selected document
                sAddressBooks = m_Server.GetBooksAsXML(m_sTableChildType, "R")
            End If

            ' No XML (no matching case, or an empty answer) leaves the label without a menu.
            If sAddressBooks <> "" Then
                'Load the XMLDocument 
                xmlAddressBooks.LoadXml(sAddressBooks)
                ' The first node is the list root; each child is a book whose ITEM_KEY, TEXT1,
                ' BOL3 and BOL4 give its key, caption, large flag and strict-filter flag.
                Dim xmlFirstNode As XmlNode = xmlAddressBooks.FirstChild
                ctlContextMenu = New ContextMenu
                ctlContextMenu.MenuItems.Clear()
                iBookKeyCounter = xmlFirstNode.ChildNodes.Count

                ' Assign this value to Module level variable. When the MenuItem is to be clicked, this table value would help.

                If iBookKeyCounter > 0 Then
                    ' Sized to the item count so a menu item's Index maps straight to its book; an
                    ' empty list still gets one slot.
                    ReDim m_sDropDownBookKeys(iBookKeyCounter - 1)
                    ReDim m_bLargeBooks(iBookKeyCounter - 1)
                    ReDim m_bStrictFilteredBooks(iBookKeyCounter - 1)
                Else
                    ReDim m_sDropDownBookKeys(0)
                    ReDim m_bLargeBooks(0)
                    ReDim m_bStrictFilteredBooks(0)
                End If
                For iBookKey = 0 To iBookKeyCounter - 1
                    sBookKey = GetXmlNodeValue(xmlFirstNode.ChildNodes(iBookKey), "ITEM_KEY")
                    sBookText = GetXmlNodeValue(xmlFirstNode.ChildNodes(iBookKey), "TEXT1")
                    Dim bIsLargeBook As Boolean
                    ' A missing or unreadable BOL3 or BOL4 counts as not set.
                    Try
                        bIsLargeBook = GetXmlNodeValue(xmlFirstNode.ChildNodes(iBookKey), "BOL3") = "1"
                    Catch
                        bIsLargeBook = False
                    End Try
                    Try
                        bIsStrictFilteredTable = (GetXmlNodeValue(xmlFirstNode.ChildNodes(iBookKey), "BOL4") = "1")
                    Catch
                        bIsStrictFilteredTable = False
                    End Try
                    ' All entries share one click handler, which finds the book by the item's
                    ' Index.
                    cmBookItem = ctlContextMenu.MenuItems.Add(sBookText, New EventHandler(AddressOf ContextMenu_Clicked))
                    m_sDropDownBookKeys(iBookKey) = sBookKey
                    m_bLargeBooks(iBookKey) = bIsLargeBook
                    m_bStrictFilteredBooks(iBookKey) = bIsStrictFilteredTable
                    'When there is no value provided in .xml defaults file
                    If m_sTableKey = "" And iBookKey = 0 Then
                        ' With no source yet the first book becomes the source; otherwise the
                        ' entry equal to the current source is checked and its flags restored.
                        sFirstBookKey = m_sDropDownBookKeys(iBookKey)
                        m_bLargeTable = m_bLargeBooks(iBookKey)
                        m_bStrictFilteredTable = m_bStrictFilteredBooks(iBookKey)
                        cmBookItem.Checked = True
                    ElseIf m_sTableKey = m_sDropDownBookKeys(iBookKey) Then
                        m_bLargeTable = m_bLargeBooks(iBookKey)
                        m_bStrictFilteredTable = m_bStrictFilteredBooks(iBookKey)
                        cmBookItem.Checked = True
                    Else
                        cmBookItem.Checked = False
                    End If

                Next
                lblField.ContextMenu = ctlContextMenu
                xmlFirstNode = Nothing
            End If
            Me.Cursor = Cursors.Default
        End If
        LoadMenu = sFirstBookKey
    End Function

    ''' <summary>
    ''' Switches the lookup to the clicked book, saves it and its flags as the user's choice for
    ''' this type, ticks only that entry and reloads the list.
    ''' </summary>
    Private Sub ContextMenu_Clicked(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim cmClicked As MenuItem
        Dim cmMenuChild As MenuItem
        Dim sBookKey As String
        Dim bIsLargeTable As Boolean
        Try
            cmClicked = CType(sender, MenuItem)
            ' Index into the parallel arrays that LoadMenu filled.
            sBookKey = m_sDropDownBookKeys(cmClicked.Index)
            bIsLargeTable = m_bLargeBooks(cmClicked.Index)

            m_sTableKey = sBookKey
            m_bLargeTable = bIsLargeTable
            m_bStrictFilteredTable = m_bStrictFilteredBooks(cmClicked.Index)

            ' Saved per type, so GetLastUsedBookKey returns this book next time for the same type.
            m_User.UserSetting(m_sTableChildType + "Book") = sBookKey
            m_User.UserSetting(m_sTableChildType + "LargeTable") = IIf(m_bLargeTable, "1", "0")
            m_User.UserSetting(m_sTableChildType + "StrictFilteredTable") = IIf(m_bStrictFilteredTable, "1", "0")
            cmClicked.Checked = True
            'Set the remaining items As unchecked
            For Each cmMenuChild In lblField.ContextMenu.MenuItems
                If Not cmClicked.Index.Equals(cmMenuChild.Index) Then
                    cmMenuChild.Checked = False
                End If
            Next
            ' The old book's list is hidden before the new one loads.
            If m_DropDownBox.Visible Then
                m_DropDownBox.Visible = False
            End If
            ' A forced empty search loads the new book afresh.
            CharacterSearch("", True)
        Catch ex As Exception
            LogError(ex, "ContextMenu_Clicked")
        End Try
    End Sub

    ''' <summary>
    ''' First match wins: DATE anywhere makes DateTime, so a name with both DATE and NUM is a date;
    ''' then NUM or SEQUENCE makes Num; names starting with BOL, or PROCESSED, are Bol; everything
    ''' else is Text. E.g. NUM3 is Num and BOL1 is Bol.
    ''' </summary>
    Private Function GetFieldType(ByVal sFieldName As String) As FieldType
        sFieldName = sFieldName.ToUpper
        ' InStr returns a 1-based position, so any non-zero result counts as True.
        If InStr(sFieldName, "DATE") Then
            GetFieldType = FieldType.DateTime
        ElseIf InStr(sFieldName, "NUM") Or InStr(sFieldName, "SEQUENCE") Then
            GetFieldType = FieldType.Num
        ElseIf sFieldName.StartsWith("BOL") Or sFieldName.Equals("PROCESSED") Then
            GetFieldType = FieldType.Bol
        Else
            GetFieldType = FieldType.Text
        End If
    End Function

    ''' <summary>
    ''' Lines the parts up from a left edge: tooltip icon, a 5 pixel gap, the related-item button,
    ''' another gap, then the editors; the time picker sits 5 pixels right of the date picker.
    ''' </summary>
    Friend Sub SetLeft(ByVal iLeft As Integer)
        Try
            PicToolTip.Left = iLeft
            btnSelRelItem.Left = PicToolTip.Left + PicToolTip.Width + 5
            iLeft = btnSelRelItem.Left + btnSelRelItem.Width + 5
            chkField.Left = iLeft
            txtField.Left = iLeft
            dtpDate.Left = iLeft
            dtpTime.Left = dtpDate.Left + dtpDate.Width + 5
        Catch ex As Exception
            LogError(ex, "FormFieldControl.SetLeft")
        End Try
    End Sub

    ' Shows or hides the controls depending on the field type
    Private Sub ShowControls()
        ' Every editor is hidden first, so a re-layout never leaves another type's editor on
        ' screen.
        chkField.Visible = False
        txtField.Visible = False
        dtpDate.Visible = False
        dtpTime.Visible = False
        btnSelRelItem.Visible = False
        Select Case m_ftFieldType
            Case FieldType.Bol
                chkField.Visible = True
                ' Read-only fields keep the editor visible but disabled.
                chkField.Enabled = Not m_bReadonly
            Case FieldType.DateTime
                dtpDate.Visible = True
                dtpTime.Visible = True
                ' 12-hour time with AM/PM only on US-locale servers for English users; the picker
                ' is widened by 20 to fit the suffix.
                If m_Server.USLocale AndAlso String.Compare(m_User.GetLanguageAsString(), "EN", True) = 0 Then
                    dtpTime.CustomFormat = "hh:mm tt"
                    dtpTime.Width += 20
                End If
                ' Unchecked pickers mean no value until a default or the user fills them.
                dtpDate.Checked = False
                dtpTime.Checked = False
                dtpDate.Enabled = Not m_bReadonly
                dtpTime.Enabled = Not m_bReadonly
            Case FieldType.Text, FieldType.Num
                txtField.Visible = True
                ' Read-only text is shown like a label: no border, no tab stop, moved down and on
                ' a light background.
                If m_bReadonly Then
                    txtField.ReadOnly = m_bReadonly
                    txtField.BorderStyle = BorderStyle.None
                    txtField.TabStop = False
                    txtField.Top = 5
                    txtField.BackColor = Color.FromArgb(238, 243, 250)
                Else
                    txtField.BackColor = SystemColors.Window
                End If

                ' The button is hidden for contact lookups, shown for COMPANY, TEXT2 and root item
                ' types when editable, and becomes a postcode lookup for ZIPCODE when the server
                ' allows it.
                If (m_sField = "SURNAME") AndAlso (String.Compare(m_sTableChildType, "CONTACT", True) = 0) Then
                    btnSelRelItem.Visible = False
                ElseIf ((m_sField = "COMPANY" OrElse m_sField = "TEXT2" OrElse
                         Not m_Server.RootItemTypes.IndexOf("|" + m_sTableChildType + "|") < 0) And Not m_bReadonly) Then
                    Dim resources As System.Resources.ResourceManager
                    resources = New System.Resources.ResourceManager(GetType(FormFieldControl))
                    btnSelRelItem.Visible = True
                    btnSelRelItem.Image = CType(resources.GetObject("btnSelRelItem.Image"), System.Drawing.Image)
                    tltRightClick.SetToolTip(btnSelRelItem, resources.GetString("btnSelRelItem.ToolTip"))
                    ' TEXT2 shows the selection count in the button tooltip.
                    If String.Compare(m_sField, "TEXT2", True) = 0 Then
                        UpdateSelRelItemToolTip()
                    End If
                ElseIf m_Server.PostCodeEnabled And m_sField = "ZIPCODE" Then
                    Dim resources As System.Resources.ResourceManager
                    resources = New System.Resources.ResourceManager(GetType(FormFieldControl))
                    btnSelRelItem.Visible = True
                    If m_Server.PostcodeBAG Then
                        btnSelRelItem.Image = CType(resources.GetObject("postCodeBagImage"), System.Drawing.Image)
                    Else
                        btnSelRelItem.Image = CType(resources.GetObject("postCodeImage"), System.Drawing.Image)
                    End If
                    tltRightClick.SetToolTip(btnSelRelItem, resources.GetString("postCodeToolTip"))
                End If
        End Select

        ' Read-only fields are skipped by Tab.
        Me.TabStop = Not m_bReadonly

    End Sub

    ''' <summary>
    ''' Sizes the text box in character units, display width times the width of N: if N is 7 pixels
    ''' and the width 20, the box is 140 pixels wide. It also sets MaxLength and the single or
    ''' multi-line height.
    ''' </summary>
    Private Sub SetWidth()
        Dim controlGraphics As Graphics
        controlGraphics = txtField.CreateGraphics
        txtField.Width = controlGraphics.MeasureString("N", txtField.Font).Width * m_iDisplayWidth
        ' A ZIPCODE with postcode lookup accepts at least 16 characters; FieldValue cuts it back
        ' to USED_LEN.
        If m_sField = "ZIPCODE" AndAlso m_Server.PostCodeEnabled AndAlso m_iUsedLen < 16 Then
            txtField.MaxLength = 16
        Else
            txtField.MaxLength = m_iUsedLen
        End If
        ' MEMO is always a 16000 character multi-line box, 140 scaled pixels high and as wide as
        ' the server's MaxListColumnWidth.
        If m_sField = "MEMO" Then
            txtField.Multiline = True
            txtField.MaxLength = 16000
            txtField.Width = controlGraphics.MeasureString("N", txtField.Font).Width * m_Server.MaxListColumnWidth
            txtField.Height = 140 * DpiScale
            Me.Height = 145 * DpiScale
        Else
            If (m_iDisplayWidth > 75) And (m_ftFieldType = FieldType.Text) Then
                txtField.Width = controlGraphics.MeasureString("N", txtField.Font).Width * m_Server.MaxListColumnWidth
                txtField.Multiline = True
                txtField.Height = 60 * DpiScale
                Me.Height = 64 * DpiScale
            Else
                txtField.Width = controlGraphics.MeasureString("N", txtField.Font).Width * m_iDisplayWidth
                txtField.Multiline = False
                txtField.Height = 20 * DpiScale
                Me.Height = 24 * DpiScale
            End If
        End If
        ' Never wider than the control: a 300 pixel control with the box at 120 and 240 wide cuts
        ' it to 180.
        If Me.Width < txtField.Width + txtField.Left Then
            txtField.Width = Me.Width - txtField.Left
        End If
        ' Releases the Graphics from CreateGraphics.
        controlGraphics.Dispose()

    End Sub

    ' Centralize all formatting and setting of default values here
    ' For Macros which are generated during form initiation, the 
    ' generated metadata should be stored in the module level variable m_sGeneratedMetaData 
    ' of the TabHolder before invoking this function
    Private Sub SetDefaultValue(ByVal oValue As Object)
        Dim dtDefaultDate As DateTime
        Dim sDefaultValue As String
        Dim bIsSetInvMacro As Boolean
        ' Search is off while defaults are written, so filling the box opens no list; it is
        ' switched back on at the end.
        m_bDisableCharacterSearch = True
        If m_bMacro Then
            ' Macro fields drop any generated value before the macro runs.
            m_sGeneratedMetaData = ""
        End If
        If m_ftFieldType = FieldType.DateTime Then
            Try
                ' Date defaults are trimmed and upper-cased before evaluation.
                sDefaultValue = ConvertNull(oValue).TrimEnd.ToUpper
                If sDefaultValue <> "" Then
                    If m_bMacro Then
                        dtDefaultDate = CalculateDateMacro(sDefaultValue, m_User)
                        ' Nothing for a DateTime is DateTime.MinValue, so this test means a real
                        ' date came out.
                        If dtDefaultDate > Nothing Then
                            dtpDate.Value = dtDefaultDate
                            dtpDate.Checked = True
                        End If
                    Else
                        dtDefaultDate = Timestamp2Date(sDefaultValue, True)
                        If dtDefaultDate > Nothing Then
                            dtpDate.Value = dtDefaultDate
                            dtpDate.Checked = True
                        End If
                    End If
                    ' The time picker is filled only for a non-zero hour or minute, so midnight
                    ' reads as a date without a time.
                    If (dtDefaultDate.Hour > 0) Or (dtDefaultDate.Minute > 0) Then
                        dtpTime.Value = dtDefaultDate
                        dtpTime.Checked = True
                    End If
                ElseIf m_sGeneratedMetaData <> "" Then
                    ' A date from the generated metadata fills both pickers, time included.
                    dtpDate.Value = Timestamp2Date(m_sGeneratedMetaData, True)
                    dtpDate.Checked = True
                    dtpTime.Value = dtpDate.Value
                    dtpTime.Checked = True
                End If
            Catch
                ' A date that fails to convert leaves the pickers as they were.
                Exit Sub
            End Try
        Else
            sDefaultValue = ConvertNull(oValue).TrimEnd
            If m_bMacro Then
                ' The set-in check runs on the raw macro text before CalculateTextMacro replaces
                ' it; such a macro that yields 1 checks the box.
                bIsSetInvMacro = IsSetInvMacro(sDefaultValue)
                sDefaultValue = CalculateTextMacro(sDefaultValue, m_User)
                If bIsSetInvMacro = True And sDefaultValue = "1" Then
                    chkField.Checked = True
                End If
            End If
            ' For TABLECON the default text is also the stored key.
            If m_sTableChildType = "TABLECON" And sDefaultValue <> "" Then
                m_sTableValue = sDefaultValue
            End If
            ' A field its default leaves empty takes the generated metadata.
            If sDefaultValue = "" And m_sGeneratedMetaData <> "" Then
                sDefaultValue = m_sGeneratedMetaData
            End If
            If sDefaultValue <> "" And m_ftFieldType = FieldType.Bol Then
                ' Check boxes are ticked when the value occurs in Y|J|1, e.g. Y, J or 1; N is not
                ' found (-1) and leaves the box unticked.
                Dim iPos As Integer = "Y|J|1".IndexOf(sDefaultValue)
                chkField.Checked = iPos >= 0
            End If

            txtField.Text = sDefaultValue
            ' Masked text fields: editable ones show the blank mask and record its input
            ' positions; read-only ones show the value merged into the mask.
            If (m_ftFieldType = FieldType.Text Or m_ftFieldType = FieldType.Num) AndAlso m_sInputMask.Length > 0 Then
                m_htInputMaskCharPos = New Hashtable
                If Not m_bReadonly Then

                    ' _ marks the open places; txtField_Enter later puts the caret on the first
                    ' one.
                    m_sDisplayValueMask = GetDefaultInputMaskValue(m_sInputMask, m_htInputMaskCharPos, "_")
                    txtField.Text = m_sDisplayValueMask
                Else
                    txtField.Text = AddInputMaskToValue(m_sInputMask, sDefaultValue)
                    m_sDisplayValueMask = String.Empty
                End If
            End If
        End If

        m_bDisableCharacterSearch = False

    End Sub

    ''' <summary>
    ''' Re-sizes the box when the control is resized, but only after SetLayout has set a field name.
    ''' </summary>
    Private Sub FormFieldControl_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        If Not m_sField = "" Then
            SetWidth()
        End If
    End Sub

    Private Sub txtField_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtField.TextChanged
        Dim iPos As Integer
        Dim sTempText As String
        ' Multi-value fields search only the text after the last ;, so Smith;Jo searches Jo;
        ' single-value fields search the whole text.
        iPos = txtField.Text.LastIndexOf(";")
        ' m_bDisableCharacterSearch blocks the search here only for root item types.
        ' CharacterSearch checks the flag again.
        If Not m_bDisableCharacterSearch Or m_Server.RootItemTypes.IndexOf("|" + m_sTableChildType + "|") < 0 Then
            ' For a %FOLDER_TAB% field the newly selected tab replaces the one this control added
            ' earlier to the shared list.
            If Macro = "%FOLDER_TAB%" AndAlso m_sSelectedTableValue.Length > 0 AndAlso Not SelectedTableValue = sPrevFolderTabKey Then
                m_sFolderTabKeys.Remove(sPrevFolderTabKey)
                m_sFolderTabKeys.Add(SelectedTableValue)
                sPrevFolderTabKey = SelectedTableValue
            End If
            If iPos = -1 OrElse m_bOnlyOneTableValue Then
                CharacterSearch(txtField.Text)
            Else
                sTempText = txtField.Text.Substring(iPos + 1)
                CharacterSearch(sTempText)
            End If
            m_bSelectedIndexChanged = True
        End If
    End Sub

    ''' <summary>
    ''' Starts a background search for sText; bForceSearch makes the worker load with an empty
    ''' filter and then select sText in the result.
    ''' </summary>
    Private Sub CharacterSearch(ByVal sText As String, Optional ByVal bForceSearch As Boolean = False)
        Try
            If m_bSkipDropDownExpand Then 'Actually this piece of code should be in ShowDropDown(), but since this function is called from the background thread, it has to be done here!
                m_bSkipDropDownExpand = False
                Exit Sub
            End If
            ' A text filled with search off starts no search. The worker would read the flag only
            ' once it is on again and, not finding the text in the list, drop the picked key.
            If m_bDisableCharacterSearch Then Exit Sub
            If Not (m_tCharacterSearchThread Is Nothing) Then
                ' Only a running full-list load (empty search text) is waited for, with messages
                ' pumped so the UI keeps responding; a running filtered search is left running.
                If m_sSearchText = "" Then 'Last search was complete list, wait for it to complete
                    While m_tCharacterSearchThread.IsAlive
                        Application.DoEvents()
                    End While
                End If
            End If

            ' The worker fills the shared list through its Invoke. The list's window must exist
            ' on this (the form's) thread first: Mono makes a missing one on the calling thread,
            ' where it never paints, so the list would show as an empty box.
            If Not m_DropDownBox Is Nothing AndAlso Not m_DropDownBox.IsHandleCreated Then
                Dim hList As IntPtr = m_DropDownBox.Handle
            End If
            ' The worker reads these two fields when it starts, so they are written before Start.
            m_sSearchText = sText
            m_bForceSearch = bForceSearch
            ' Each request gets its own thread; an older one still running is not stopped.
            m_tCharacterSearchThread = New Thread(AddressOf CharacterSearchThreadingFunction)
            m_tCharacterSearchThread.Start()

        Catch ex As Exception
            LogError(ex, "FormFieldControl.CharacterSearch")
        End Try
    End Sub

    ''' <summary>
    ''' Runs off the UI thread: checks the table levels, fetches rows from the server and hands the
    ''' list update and selection back to the UI thread through Invoke.
    ''' </summary>
    Private Sub CharacterSearchThreadingFunction()
        Dim sText As String
        Dim bForceSearch As Boolean
        Dim dsTableValues As DataSet
        Dim sOriginalText As String
        Try
            ' Lower levels of the same table must be filled first; otherwise no search runs.
            If TableLevelIsValid() Then
                sText = m_sSearchText
                bForceSearch = m_bForceSearch

                ' The flag is checked again because it may have changed between the request and
                ' the worker starting.
                If Not (m_bDisableCharacterSearch) AndAlso (m_sTableKey <> "") Then
                    ' A forced search fetches with an empty filter and keeps the typed text to
                    ' select afterwards.
                    If bForceSearch Then
                        sOriginalText = sText
                        sText = ""
                    End If

                    ' Small books load whole with an empty filter and are then searched locally;
                    ' large, hierarchical or strictly filtered books query the server only from
                    ' three typed characters. E.g. in a large book Sm does nothing and Smi
                    ' queries; a forced search there empties the text and so fetches nothing.
                    Dim bLoadAllRecords As Boolean = Not (m_bLargeTable Or m_bHierachicalBook Or m_bStrictFilteredTable)
                    If (bLoadAllRecords AndAlso Len(sText) = 0) _
                        Or (Not bLoadAllRecords And Len(sText) >= 3) Then

                        If sText = "" Then
                            ' The wait cursor shows only for full-list loads.
                            SetCursorFromBackgroundThread(Cursors.WaitCursor)
                        End If

                        ' The filter flag passed is large or strict-filtered; the level map and
                        ' book key narrow cascading and book-specific tables.
                        dsTableValues = m_Server.GetTable(m_sTableKey, m_sTableChildType, sText, m_bLargeTable Or m_bStrictFilteredTable, m_iTableLevel, m_htPrevTableLevels, m_sBookKey, m_bHierachicalBook)
                        If Not dsTableValues Is Nothing Then
                            m_DropDownBox.DisplayMember = "DISPLAYMEMBER"
                            m_DropDownBox.ValueMember = "VALUEMEMBER"
                            ' Both calls run on the list's UI thread: first fill and show the
                            ' list, then select the kept text.
                            m_DropDownBox.Invoke(New ShowListBox(AddressOf ShowDropDown), dsTableValues)
                            m_DropDownBox.Invoke(New FormFieldControl.SetListIndex(AddressOf SetListBoxIndex), sOriginalText, False)
                        End If
                        If sText = "" Then
                            SetCursorFromBackgroundThread(Cursors.Default)
                        End If
                    ElseIf bLoadAllRecords AndAlso Len(sText) > 0 Then
                        ' Small book already loaded: typing only moves the selection, and when
                        ' nothing matches the previous entry stays on top.
                        m_DropDownBox.Invoke(New FormFieldControl.SetListIndex(AddressOf SetListBoxIndex), sText, True)
                    End If
                End If
            End If

        Catch ex As Exception
            LogError(ex, "CharactersearchThreadingFunction")
        End Try
        Try
            Thread.CurrentThread.Abort()
        Catch
        End Try
    End Sub

    Private Sub SetCursor(ByVal crCursor As Cursor)
        Me.Cursor = crCursor
    End Sub
    ''' <summary>
    ''' Packs the cursor into an argument array for Invoke, which waits until the UI thread has set
    ''' it.
    ''' </summary>
    Private Sub SetCursorFromBackgroundThread(ByVal crCursor As Cursor)
        Dim aParams(0) As Object
        aParams(0) = crCursor
        Me.Invoke(New SetCursorDelegate(AddressOf SetCursor), aParams)
    End Sub

    ''' <summary>
    ''' Brought in from form control.
    ''' </summary>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Private Function TableLevelIsValid() As Boolean
        ' Unlevelled and level 1 fields are always valid; level n needs a value on each level from
        ' n-1 down to 1. E.g. level 3 with the map {1: A} checks level 2 with the form, since the
        ' map has no entry for it.
        Dim bRetVal As Boolean = True
        Dim iPrevLevel As Integer
        Dim bIsPresent As Boolean
        Try
            If m_iTableLevel > 1 Then
                ' Check whether entire table section is nonempty
                Dim bPrevLevelIsMissing As Boolean = False
                For iPrevLevel = m_iTableLevel - 1 To 1 Step -1
                    bIsPresent = False
                    If m_htPrevTableLevels.ContainsKey(iPrevLevel) Then
                        If CStr(m_htPrevTableLevels(iPrevLevel)).Length > 0 Then
                            bIsPresent = True
                        End If
                    End If
                    If Not bIsPresent Then
                        'Check its value from the field control itself
                        bIsPresent = Not CType(Me.Parent.Parent.Parent, FormControl).TableLevelIsPresent(m_sTableKey, iPrevLevel)
                    End If
                    If Not bIsPresent Then
                        bPrevLevelIsMissing = True
                        Exit For
                    End If
                Next
                bRetVal = Not bPrevLevelIsMissing
            End If

        Catch ex As Exception
            ' On an error the field still counts as valid.
            LogError(ex, "TableLevelIsValid")
        End Try
        Return bRetVal
    End Function

    ''' <summary>
    ''' Signature used to run SetListBoxIndex on the UI thread from the worker.
    ''' </summary>
    Public Delegate Sub SetListIndex(ByVal sSearchText As String, ByVal bKeepPrefAsTop As Boolean)
    ''' <summary>
    ''' Selects the first entry starting with sSearchText. If the list belongs to another field,
    ''' only an empty search clears its selection. If nothing matches, the picked key is dropped,
    ''' the stored keys are pruned to the current text and the list loses its selection.
    ''' </summary>
    Public Sub SetListBoxIndex(ByVal sSearchText As String, ByVal bKeepPrevAsTop As Boolean)
        Try
            Dim iSelectedIndex As Integer
            Dim iPrevIndex As Integer
            Dim bIsSelectedBlocked As Boolean = False
            If Not (m_DropDownBox.Tag Is Nothing) Then
                ' Tag is read late-bound; the owner's Field is compared with this field ignoring
                ' case.
                bIsSelectedBlocked = String.Compare(m_DropDownBox.Tag.Field, Me.Field, True) <> 0
            End If

            If bIsSelectedBlocked AndAlso sSearchText IsNot Nothing AndAlso sSearchText.Length = 0 Then

                m_DropDownBox.SelectedIndex = -1
                m_DropDownBox.TopIndex = -1

            ElseIf Not bIsSelectedBlocked Then
                If bKeepPrevAsTop Then
                    iPrevIndex = m_DropDownBox.SelectedIndex
                End If
                ' FindString matches the start of an entry without regard to case, so Jo finds
                ' Jones.
                iSelectedIndex = m_DropDownBox.FindString(sSearchText)
                If iSelectedIndex >= 0 Then
                    m_DropDownBox.SelectedIndex = iSelectedIndex
                    m_DropDownBox.TopIndex = iSelectedIndex
                    ' ITEM_DATA=ADDRESS\ has the type\key shape that InsertRelatedText splits,
                    ' here with an empty key.
                    If m_sField = "COMPANY" Then
                        CType(Me.Parent.Parent.Parent, FormControl).SetRelatedData("ITEM_DATA=ADDRESS\")
                    End If
                Else
                    If m_sField = "SURNAME" Then
                        CType(Me.Parent.Parent.Parent, FormControl).SetRelatedData("ITEM_DATA=CONTACT\")
                    End If
                    ' With no match the text is no longer the picked item, so its key leaves the
                    ' selection.
                    If m_sField = "TEXT2" OrElse m_sField = "COMPANY" OrElse IsCustomItemType(m_sTableChildType) Then
                        m_sRelItemKeys.Remove(m_sSelectedTableValue)
                        m_sSelectedTableValue = ""
                    End If
                    UpdateSelRelItemToolTip()
                    CheckTableValue(Nothing, txtField.Text.Length)
                    m_DropDownBox.SelectedItem = Nothing
                    m_DropDownBox.SelectedIndex = -1
                    ' Restores the top row that was selected before the search when keeping it was
                    ' asked for; otherwise iPrevIndex is 0.
                    m_DropDownBox.TopIndex = iPrevIndex
                End If
            End If
        Catch ex As Exception
            LogError(ex, "SetListBoxIndex.ShowDropDown")
        End Try

    End Sub

    ''' <summary>
    ''' Signature used to run ShowDropDown on the UI thread.
    ''' </summary>
    Public Delegate Function ShowListBox(ByRef ds As DataSet) As Object
    ''' <summary>
    ''' Binds the rows to the list, places it under this field, sizes it to at most 8 rows and marks
    ''' this control as its owner; an empty result hides it.
    ''' </summary>
    Public Function ShowDropDown(ByRef ds As DataSet)
        Dim iNrRows As Integer
        Dim iShowRows As Integer
        Try
            If Not (ds Is Nothing) Then
                iNrRows = ds.Tables(0).Rows.Count
                If iNrRows > 0 Then
                    m_bSelectedIndexChanged = False

                    Try
                        ' Top adds this control's bottom edge to the offsets of its parent and of
                        ' the container four levels up; if the nesting differs, the error is
                        ' logged and the old position kept.
                        m_DropDownBox.Top = Me.Top + Me.Height + Me.Parent.Top + Me.Parent.Parent.Parent.Parent.Top
                        m_DropDownBox.Left = txtField.Left + 16 + Me.Parent.Left
                    Catch ex As Exception
                        LogError(ex, "FormFieldControl.ShowDropDown")
                    End Try
                    ' E.g. 20 rows show 8 and 3 rows show 3; at DpiScale 1, eight rows are 13 × 8
                    ' + 4 = 108 pixels high.
                    iShowRows = IIf(8 > iNrRows, iNrRows, 8)
                    m_DropDownBox.DataSource = ds.Tables(0).DefaultView
                    m_DropDownBox.ItemHeight = 13 * DpiScale
                    m_DropDownBox.Height = (m_DropDownBox.ItemHeight * iShowRows) + 4
                    ' Same width as the text box.
                    m_DropDownBox.Width = txtField.Width

                    ' Tag marks the owner; SetListBoxIndex and other fields' Enter handlers
                    ' compare against it.
                    m_DropDownBox.Tag = Me
                    m_DropDownBox.TabStop = True
                    ' Tab from this field reaches the list next.
                    m_DropDownBox.TabIndex = Me.TabIndex + 1
                    m_DropDownBox.Visible = True
                    m_DropDownBox.BringToFront()
                    ' Scrolling of the parent panel is suppressed while the list is open.
                    CType(Me.Parent, MyPanel).SuppressScroll = True
                Else
                    m_DropDownBox.Visible = False
                End If
            End If
        Catch ex As Exception
            LogError(ex, "FormFieldControl.ShowDropDown")
        End Try
    End Function

    ''' <summary>
    ''' Registers this field as the form's current field, selects all text in single-value lookups,
    ''' starts a forced search and puts the caret on the first open mask place.
    ''' </summary>
    Private Sub txtField_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtField.Enter
        Dim frmControl As FormControl

        Try
            frmControl = CType(Me.Parent.Parent.Parent, FormControl)
            frmControl.CurrentFldControl = Me
            If Not (m_bReadonly) Then
                ' Selecting all text means typing replaces the single value.
                If m_bOnlyOneTableValue AndAlso m_sTableKey.Length > 0 Then
                    txtField.SelectionStart = 0
                    txtField.SelectionLength = txtField.TextLength
                End If

                ' Skipped while the form reports a list box click in progress.
                If Not frmControl.InsideListBoxClick Then
                    CharacterSearch(txtField.Text, True)
                End If
                'Start of Masks
                If m_sInputMask.Length > 0 AndAlso m_sDisplayValueMask.Length > 0 AndAlso m_sDisplayValueMask.IndexOf("_") > -1 Then
                    txtField.SelectionLength = 0
                    txtField.SelectionStart = m_sDisplayValueMask.IndexOf("_")
                End If
            End If
        Catch ex As Exception
            LogError(ex, "FormFieldControl.txtField_Enter")
        End Try
    End Sub

    Private Sub txtField_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtField.KeyUp
        ' The listbox keeps the focus (scrolling etc.) but the textbox is
        ' automatically filled with the selected value.
        'The text in the listbox is filtered on the text in the textbox
        'If you type a letter in the textbox which is not in the filtered list, the listbox
        'turns to blue (focus), so you can continue to type in the textbox (keydown).
        'The next search optimizes till it finds a similar text
        'If you type the ; key it starts all over again

        'In case of very low bandwidth there is the possibility that keeping the arrow down is too
        'fast. Then only the latest index has to be selected.

        Try
            If m_DropDownBox.Visible Then
                Select Case e.KeyCode
                    Case Keys.Right
                        If m_DropDownBox.Visible Then
                            ' Right with nothing highlighted takes the first entry.
                            If m_DropDownBox.SelectedItem Is Nothing And m_DropDownBox.Items.Count > 0 Then
                                m_DropDownBox.SelectedItem = m_DropDownBox.Items(0)
                            End If
                            ' InsertValue does nothing if the text still equals the text at entry.
                            InsertValue(m_DropDownBox.SelectedIndex)
                        End If

                    Case Keys.Escape
                        m_DropDownBox.Visible = False

                    Case Keys.Delete, Keys.Back
                        'NOTE: e.KeyValue contains the last pressed key
                        'In case of delete the cursor doesn't move yet (which seems to be a bug)
                        CheckTableValue(e.KeyCode, txtField.SelectionStart)
                    Case Else
                        ' Removes the ; that KeyDown flagged in a single-value field: the last
                        ' character is cut with search off, so the cut starts no search.
                        If Me.IsKeyCodePressed(";", e.KeyCode, e.Modifiers) Then
                            If m_bDisableKey Then
                                Dim bDisableCharacterSearch As Boolean
                                bDisableCharacterSearch = m_bDisableCharacterSearch
                                m_bDisableCharacterSearch = True
                                txtField.Text = txtField.Text.Substring(0, txtField.TextLength - 1)
                                txtField.SelectionStart = txtField.TextLength
                                m_bDisableCharacterSearch = bDisableCharacterSearch
                            End If
                        End If
                End Select

            End If
            ' The flag lasts for one key press only.
            m_bDisableKey = False

        Catch ex As Exception
            LogError(ex, "FormFieldControl.txtField_KeyUp")
        End Try
    End Sub

    Private Sub txtField_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtField.KeyDown

        ' The text in the listbox is filtered on the text in the textbox until you type an arrow.
        ' The box stops filtering and the listbox keeps the focus (scrolling etc.). The textbox may 
        ' not change in this situation. As soon as you enter some text again in the textbox the
        ' listbox takes the focus (blue) and the filtering is active again.
        ' The textbox is automatically filled with the selected value.

        ' If the text in the textbox doesn't appear in the filtered list and you enter an arrow,
        ' nothing happens.
        ' IF The text in the textbox doesn't appear in the filtered list and you enter a letter first,
        ' the listboxfocus is preserved and the top value is selected. If you press the right arrow the value is
        ' automatically put in the textbox.



        ' If you type part of the text in the textbox which appears several times in different
        ' items, you can scroll in the listbox and the different options, using the arrows.
        ' SOLUTION: If you type the ; just select the next possible value in the listbox, just as the arrows do.
        ' If you type an underscore, just select the first value of the items starting with what was left left of the 
        ' underscore. Also move the selected item to the top of the listbox.
        ' Append the left part (plus ;) of the textbox with  the selected part of the listbox.
        ' In case of very low bandwidth there is the possibility that keeping the arrow down is too
        ' fast. Then only the latest index has to be selected.

        Try
            Select Case e.KeyCode
                Case Keys.Up
                    ' The grid display is based on the scroll bar, so to restore the previous
                    ' drop down items the tag of the control is removed.
                    txtField.Tag = Nothing
                    ' Marks a move made by the user in the list.
                    m_bSelectedIndexChanged = True
                    ' Up wraps: from the first entry, or with none selected, it jumps to the last,
                    ' so with 5 entries index 0 goes to 4.
                    If m_DropDownBox.SelectedIndex > 0 Then
                        m_DropDownBox.SelectedIndex = m_DropDownBox.SelectedIndex - 1
                    Else
                        m_DropDownBox.SelectedIndex = m_DropDownBox.Items.Count - 1
                    End If

                Case Keys.Down
                    ' The grid display is based on the scroll bar, so to restore the previous
                    ' drop down items the tag of the control is removed.
                    txtField.Tag = Nothing
                    m_bSelectedIndexChanged = True
                    If m_DropDownBox.Items.Count > 0 Then
                        ' Down wraps from the last entry to the first; with none selected (-1) it
                        ' moves to 0.
                        If m_DropDownBox.SelectedIndex = m_DropDownBox.Items.Count - 1 Then
                            m_DropDownBox.SelectedIndex = 0
                        Else
                            m_DropDownBox.SelectedIndex = m_DropDownBox.SelectedIndex + 1
                        End If
                    End If

                Case Keys.Enter, Keys.Right, Keys.Tab

                    ' Enter, Right and Tab force the insert even if the text is unchanged since
                    ' the field was entered.
                    If m_DropDownBox.SelectedIndex > -1 And m_DropDownBox.Visible Then
                        InsertValue(m_DropDownBox.SelectedIndex, True)
                        If (e.KeyCode = Keys.Enter) And (txtField.Multiline) Then
                            ' KeyPress then swallows the Enter, so the multi-line box gets no new
                            ' line.
                            m_bSuppressKeyPress = True
                        End If
                    End If
                ' Handling of masks
                Case Keys.Delete
                    ' Delete goes through the mask logic, which may cancel it.
                    e.Handled = HandleMaskTextChange(sender, m_sInputMask, m_sDisplayValueMask, ConvertNull(e.KeyCode).Trim, m_htInputMaskCharPos)
                Case Else

                    If Me.IsKeyCodePressed(";", e.KeyCode, e.Modifiers) Then
                        ' Changes for IsLargeBook-Problem
                        ' If a table of the current field is set to IsLargeBook the user
                        ' should be able to enter an arbitrary value without getting the error that
                        ' he did not select a value from the list.
                        ' This is one possible solution.
                        ' Another possibility would be to write a new procedure SetDefaultValue()
                        ' for tables of books which are IsLargeBook and to handle the open of
                        ' previously entered values
                        If Not m_bOnlyOneTableValue Then
                            ' Multi-value: the highlighted entry is completed before the ; lands,
                            ' so Smi with Smith highlighted and then ; gives Smith;.
                            If Not txtField.Text.EndsWith(";") And m_DropDownBox.Visible And m_DropDownBox.Items.Count > 0 Then
                                If m_DropDownBox.SelectedIndex >= 0 Then InsertValue(m_DropDownBox.SelectedIndex)

                                txtField.SelectionStart = txtField.TextLength
                            End If
                        Else
                            ' Single-value: the ; is flagged so KeyUp removes it.
                            m_bDisableKey = True
                        End If
                    End If
            End Select
        Catch ex As Exception
            LogError(ex, "FormFieldControl.txtField_KeyDown")
        End Try
    End Sub

    ''' <summary>
    ''' Writes the highlighted list entry into the text box, records its key and pushes related data
    ''' to the form; with index -1, or text still equal to the text at entry (txtField.Tag) and no
    ''' force, nothing happens.
    ''' </summary>
    Public Sub InsertValue(ByVal iSelectedIndex As Integer, Optional ByVal bForceInput As Boolean = False)
        Dim sRelData As String = String.Empty
        Try
            If iSelectedIndex > -1 And (Not txtField.Text.Equals(txtField.Tag) Or bForceInput) Then
                ' SelectedValue is the VALUEMEMBER column, the key; the display text comes from
                ' DISPLAYMEMBER.
                m_sSelectedTableValue = CType(m_DropDownBox.SelectedValue, String)
                Dim sText As String = m_DropDownBox.GetItemText(m_DropDownBox.SelectedItem)
                Dim arrText(2) As String
                ' Extra columns may follow a non-breaking space (Chr(160)); only the first part is
                ' written.
                arrText = sText.Split(Chr(160))
                InsertTableValueText(arrText(0))
                ' After setting the value, the related item fields are retrieved and used to set the related data of the corresponding tabs.
                ' In case of TABLECON, step may contain condition to get and set the related item data
                ' In other cases where the field is family item type($author, $sender etc), we need to get all the rel info of record and set it to family item type (hence pass string.empty as 4th parameter to the function)
                If m_sTableChildType = "TABLECON" Then
                    ' USERMENU entries fetch their related data through the HANDLER type.
                    If m_sTableKey = "USERMENU" Then
                        sRelData = m_Server.GetRelItemFieldValues("HANDLER", m_sSelectedTableValue, m_sBookKey)
                        CType(Me.Parent.Parent.Parent, FormControl).SetRelatedData(sRelData)
                    End If
                    InsertTableValue(CType(m_DropDownBox.SelectedValue, String))
                ElseIf (m_sTableChildType = "ADDRESS" OrElse m_sTableChildType = "FOLDER" OrElse m_sTableChildType = "CONTACT" OrElse ((m_bMacro) AndAlso m_Server.RootItemTypes.IndexOf("|" & m_sTableChildType & "|") >= 0)) Then
                    ' Address, folder, contact and root item macro picks fetch related field
                    ' values with the current source as book.
                    sRelData = m_Server.GetRelItemFieldValues(m_sTableChildType, m_sSelectedTableValue, m_sBookKey, String.Empty, m_sTableKey)
                    CType(Me.Parent.Parent.Parent, FormControl).SetRelatedData(sRelData)
                End If
                ' Kept so that emptying the selection later blanks exactly these fields.
                If Not sRelData Is Nothing AndAlso sRelData.Length > 0 Then
                    m_sPreviousFieldData = sRelData
                End If
                ' Level fields notify the form so deeper levels of the same table refresh.
                If m_iTableLevel > 0 Then
                    CType(Me.Parent.Parent.Parent, FormControl).TableLevelSelected(m_sTableKey, m_iTableLevel, m_sSelectedTableValue, Nothing, True)
                End If
                txtField.SelectionStart = txtField.TextLength
                m_DropDownBox.Visible = False
            End If
        Catch ex As Exception
            LogError(ex, "FormFieldControl.txtField_KeyDown")
        End Try

    End Sub

    ''' <summary>
    ''' Replaces the part after the last ; with sValue in multi-value fields, keeping the earlier
    ''' values: Smith;Jo with Jones gives Smith;Jones. Single-value fields, or a ; only at the
    ''' start, are replaced whole. Search is off during the write.
    ''' </summary>
    Private Sub InsertTableValueText(ByVal sValue As String)
        Dim sText As String = ""
        Dim iPos As Integer
        m_bDisableCharacterSearch = True

        iPos = txtField.Text.LastIndexOf(";")
        If iPos > 0 Then
            If Not m_bOnlyOneTableValue Then
                sText = txtField.Text.Substring(0, iPos + 1)
            End If
        End If
        txtField.Text = sText & sValue
        m_bSelectedIndexChanged = False
        m_bDisableCharacterSearch = False
    End Sub
    ''' <summary>
    ''' Stores the key of the value just inserted: appended after ; to m_sTableValue when the text
    ''' already holds several values and the field allows them (K1 plus K2 gives K1;K2), otherwise
    ''' replacing it; Nothing changes nothing.
    ''' </summary>
    Public Sub InsertTableValue(ByVal sValue As String)
        Dim sPrevTableKey As String = ""

        If Not sValue Is Nothing Then
            If Not m_sTableValue Is Nothing Then
                ' Only text with a ; after its first character keeps the earlier keys.
                If m_sTableValue <> "" And txtField.Text.IndexOf(";") > 0 Then
                    sPrevTableKey = m_sTableValue
                End If
            End If

            If sPrevTableKey <> "" AndAlso Not m_bOnlyOneTableValue Then
                m_sTableValue = sPrevTableKey & ";" & sValue
            Else
                m_sTableValue = sValue
            End If
        End If
    End Sub

    ''' <summary>
    ''' m_sTableValue holds one key per ';'-separated display segment. Segments before and after
    ''' the one at the cursor survive, while the keys between them are blanked and empty entries
    ''' dropped.
    ''' </summary>
    Public Sub CheckTableValue(ByVal e As Keys, ByVal iCursorPos As Integer)
        Dim iNextTableValues As Integer
        Dim iPrevTableValues As Integer
        Dim sText As String
        Dim iPosPrevSep As Integer
        Dim iPosNextSep As Integer
        Dim arrPrevTableKeys() As String = Nothing
        Dim arrNextTableKeys() As String = Nothing
        Dim iPos As Integer
        Dim arrTableKeys() As String
        Try
            sText = txtField.Text

            'NOTE: Special processing is needed for the delete key, since the cursor positon doesn't
            'change. When we press the delete key, we want to look at the value after the cursor
            'position, while when pressing the backspace key the cursor is moved to the next position
            'before we look at the value
            If e = Keys.Delete Then iCursorPos = iCursorPos + 1

            ' Segments wholly left of the cursor: the text before the last ; in front of it.
            iPos = sText.Substring(0, iCursorPos).LastIndexOf(";")

            ' How many tablevalues are before the changes?
            If iPos > 0 AndAlso Not sText.Substring(0, iPos) = "" Then
                arrPrevTableKeys = sText.Substring(0, iPos).Split(";")
            End If

            ' How many tablevalues are still in the textbox after the change?
            iPos = sText.IndexOf(";", iCursorPos)
            ' Segments right of the cursor: the text after the next ; from it on.
            If iPos > -1 AndAlso Not sText.Substring(iPos + 1) = "" Then
                arrNextTableKeys = sText.Substring(iPos + 1).Split(";")
            End If

            'Compare the original tablevalues with the current ones,
            'Remove the deleted entries
            If Not m_sTableValue = "" Then
                ' With no stored keys there is nothing to prune.
                iPrevTableValues = 0
                iNextTableValues = 0
                If Not (arrPrevTableKeys Is Nothing) Then
                    iPrevTableValues = arrPrevTableKeys.Length
                End If
                If Not (arrNextTableKeys Is Nothing) Then
                    iNextTableValues = arrNextTableKeys.Length
                End If

                ' Keys between the kept prefix and suffix are blanked. E.g. text A;B;C with keys
                ' k1;k2;k3 and B erased by Backspace: text A;;C, cursor 2, one segment before and
                ' one after, so k2 is blanked and k1;k3 remains.
                arrTableKeys = m_sTableValue.Split(";")
                For i As Integer = 0 To UBound(arrTableKeys)
                    If i >= iPrevTableValues AndAlso i + iNextTableValues <= UBound(arrTableKeys) Then
                        arrTableKeys(i) = ""
                    End If
                Next
                ' Rebuilt without empty entries, joined by ;.
                m_sTableValue = ""
                For i As Integer = 0 To UBound(arrTableKeys)
                    If Not arrTableKeys(i) = "" Then
                        If m_sTableValue <> "" Then
                            m_sTableValue = m_sTableValue & ";"
                        End If
                        m_sTableValue = m_sTableValue & arrTableKeys(i)
                    End If
                Next
            End If
        Catch ex As Exception
            LogError(ex, "CheckTableValue")
        End Try

    End Sub

    ' This function implements the form macros and the related search
    Public Sub InsertRelatedText(ByVal sField As String, ByVal sValue As String)
        ' Applies one field=value pair from the form: a pair for this field fills the editor; an
        ' ITEM_DATA pair, type\key, retargets contact or linked lookups or adds the key to the
        ' selected related items.
        Dim iPos As Integer
        Dim arrValues() As String
        Dim dtmValue As Date
        Dim bInsertRelItem As Boolean = False
        Try
            ' Search stays off while values are written; it is switched back on after the Try,
            ' even when an error occurred.
            m_bDisableCharacterSearch = True
            If m_sField.Equals(sField) Then
                If (m_ftFieldType = FieldType.DateTime) Then
                    If sValue.Length > 0 Then
                        dtmValue = Timestamp2Date(sValue, True)
                        If dtmValue <> Nothing Then
                            dtpDate.Value = dtmValue
                            dtpDate.Checked = True
                            ' The time is set only when the text after the first eight characters
                            ' evaluates to non-zero.
                            If Not Val(sValue.Substring(8)) = 0 Then
                                dtpTime.Value = dtmValue
                                dtpTime.Checked = True
                            End If
                        End If
                    End If
                ElseIf m_ftFieldType = FieldType.Bol Then
                    ' Check boxes take the value through ConvertNullToBool.
                    chkField.Checked = ConvertNullToBool(sValue)
                Else
                    txtField.Text = sValue
                    ' A TABLECON macro field also stores the value as its key.
                    If String.Compare(TableChildType, "TABLECON", True) = 0 And m_bMacro Then
                        InsertTableValue(sValue)
                    End If
                    ' Level fields notify the form so deeper levels of the same table refresh.
                    If m_iTableLevel > 0 Then
                        CType(Me.Parent.Parent.Parent, FormControl).TableLevelSelected(m_sTableKey, m_iTableLevel, sValue, Nothing, True)
                    End If
                End If
            Else
                If sField = "ITEM_DATA" Then
                    ' ITEM_DATA values are type\key, e.g. ADDRESS\k gives type ADDRESS and key k.
                    arrValues = Split(sValue, "\")
                    Select Case m_sField
                        Case "SURNAME"
                            ' An address pick points a contact SURNAME field at that address's
                            ' contacts and clears its text; a contact pick selects the contact's
                            ' key.
                            If m_bIsContactTableField AndAlso String.Compare(arrValues(0), "ADDRESS", True) = 0 Then
                                txtField.Text = ""
                                m_sTableKey = arrValues(1)
                                m_sTableChildType = "CONTACT"
                            ElseIf m_bIsContactTableField AndAlso String.Compare(arrValues(0), "CONTACT", True) = 0 Then
                                If String.Compare(arrValues(0), "CONTACT", True) = 0 Then
                                    m_sSelectedTableValue = arrValues(1)
                                End If
                            End If
                        Case "COMPANY"
                            ' Only ADDRESS messages concern COMPANY.
                            If Not arrValues(0) = "ADDRESS" Then Exit Select
                            m_sSelectedTableValue = arrValues(1)
                            If m_sSelectedTableValue.Length > 0 Then
                                ' A non-empty address key makes the next CharacterSearch call
                                ' return without searching.
                                m_bSkipDropDownExpand = True
                            End If
                            ' The address key is added only when the related-item button is shown.
                            bInsertRelItem = btnSelRelItem.Visible
                        Case "TEXT2"

                            If Not arrValues(0) = "FOLDER" Then
                                Exit Select
                            End If
                            ' Folder keys are added unless the field is read-only.
                            bInsertRelItem = Not m_bReadonly

                        Case Else
                            ' A link-rel-items macro field of a root item type switches its source
                            ' to the given key and clears its text.
                            If m_bMacro AndAlso m_bIsLinkRelItemsTableField AndAlso m_Server.RootItemTypes.IndexOf("|" + m_sTableChildType + "|") >= 0 Then
                                txtField.Text = ""
                                m_sTableKey = arrValues(1)
                            End If
                    End Select
                    ' A custom item type message for a custom item type field always adds the key.
                    If IsCustomItemType(m_sTableChildType) AndAlso IsCustomItemType(arrValues(0)) Then
                        bInsertRelItem = True
                    End If
                    If bInsertRelItem Then
                        Dim iIndex As Integer
                        Dim alSelectedItemKeys As ArrayList = New ArrayList()
                        Dim arrRelItemKeys() As String
                        Dim iRelItem As Integer
                        Dim sSelectedItemKey As String = arrValues(1)
                        Dim sItemKey As String = String.Empty
                        ' Stored entries may hold keys joined by |; they are flattened so a key
                        ' already inside a pair is not added again: with C1|A1 stored, A1 is
                        ' skipped.
                        For iIndex = 0 To m_sRelItemKeys.Count - 1
                            arrRelItemKeys = Convert.ToString(m_sRelItemKeys(iIndex)).Split("|")
                            For iRelItem = 0 To arrRelItemKeys.Length - 1
                                If Len(arrRelItemKeys(iRelItem)) > 0 Then
                                    alSelectedItemKeys.Add(arrRelItemKeys(iRelItem))
                                End If
                            Next
                        Next
                        ' A new key also refreshes the tooltip and loads the item's row for its
                        ' book key.
                        If Not alSelectedItemKeys.Contains(sSelectedItemKey) And Len(sSelectedItemKey) > 0 Then
                            m_sRelItemKeys.Add(sSelectedItemKey)
                            UpdateSelRelItemToolTip()
                            UpdateSelectedItems(sSelectedItemKey)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            LogError(ex, "FormFieldControl.InsertRelatedText")
        End Try
        m_bDisableCharacterSearch = False
    End Sub

    ''' <summary>
    ''' Whether focus may leave the field: optional fields and mandatory check boxes always pass;
    ''' dates need a checked date picker; text and numbers need non-blank text after trailing spaces
    ''' and the input mask are stripped.
    ''' </summary>
    Public Function MayExit() As Boolean
        Dim sTempText As String
        If Mandatory Then
            Select Case m_ftFieldType
                Case FieldType.Bol
                    MayExit = True
                Case FieldType.DateTime
                    MayExit = dtpDate.Checked
                Case FieldType.Text, FieldType.Num
                    sTempText = txtField.Text.TrimEnd
                    If InputMask.Length > 0 Then
                        sTempText = StripInputMaskFromValue(InputMask, sTempText, True)
                    End If
                    MayExit = Not (sTempText = "")
            End Select
        Else
            MayExit = True
        End If
    End Function

    ''' <summary>
    ''' Commits the highlighted entry of an open list and hides it; called on the list's owner when
    ''' another field is entered.
    ''' </summary>
    Public Sub MyLeave()
        If m_DropDownBox.Visible Then
            ' The Tag type check makes sure a FormFieldControl showed the list.
            If m_DropDownBox.Tag.GetType.Equals(Me.GetType) AndAlso m_DropDownBox.SelectedIndex > -1 Then
                InsertValue(m_DropDownBox.SelectedIndex)
            End If
            m_DropDownBox.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' If the text changed since entering (txtField.Tag), leaving MAILADDRESS or ZIPCODE runs the
    ''' form's postal code search.
    ''' </summary>
    Private Sub FormFieldControl_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Leave
        If txtField.Tag <> txtField.Text Then
            If m_sField = "MAILADDRESS" Or m_sField = "ZIPCODE" Then
                If CType(Me.Parent.Parent.Parent, FormControl).DoPostalCodeSearch() <> "" Then
                    ' Lookup may be needed
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unless a list click is in progress, closes another field's open list, committing its
    ''' highlight through MyLeave, and selects the whole text, storing it in txtField.Tag as the
    ''' baseline for InsertValue and Leave.
    ''' </summary>
    Private Sub FormFieldControl_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Enter
        If Not CType(Me.Parent.Parent.Parent, FormControl).InsideListBoxClick Then
            If Not (m_DropDownBox.Tag Is Nothing) Then
                ' sender is this control, so only a list shown by a FormFieldControl is closed.
                If m_DropDownBox.Visible And _
                    (m_DropDownBox.Tag.GetType.Equals(sender.GetType)) Then
                    CType(m_DropDownBox.Tag, FormFieldControl).MyLeave()
                End If
            End If

            ' Numbers always, and editable text, get the select-all on entry.
            If m_ftFieldType = FieldType.Num Or (m_ftFieldType = FieldType.Text And Not m_bReadonly) Then
                txtField.SelectionStart = 0
                txtField.SelectionLength = txtField.TextLength
                txtField.Tag = txtField.Text
            End If
        End If
    End Sub

    Private Sub lblField_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblField.MouseDown
        ' The book menu is built when the label is pressed, so a right-click finds it; TEXT2
        ' fields with a default folder book get none.
        If m_sField = "COMPANY" OrElse (m_sField = "TEXT2" AndAlso m_sDefaultFolderBookKey = "") OrElse (m_bMacro AndAlso m_Server.RootItemTypes.IndexOf("|" + m_sTableChildType + "|") >= 0) Then
            If lblField.ContextMenu Is Nothing Then
                LoadMenu()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Converts the editor content to the stored type: Boolean, Date, Long, Decimal or Double, or a
    ''' String of text or keys; an empty date or number gives Nothing. Reading it may rewrite the
    ''' text of number fields.
    ''' </summary>
    Public ReadOnly Property FieldValue()
        Get
            Dim dtmDateValue As DateTime
            Dim lNumValue As Long
            Dim dcmNumValue As Decimal
            Dim sTextValue As String
            Dim sTextField As String
            Dim sNewText() As String
            Dim sText As String
            Dim sCurTableValue As String
            Dim iCount As Integer
            Select Case m_ftFieldType
                Case FieldType.Bol
                    FieldValue = chkField.Checked
                Case FieldType.DateTime
                    If dtpDate.Checked Then
                        dtmDateValue = dtpDate.Value.Date
                        If dtpTime.Checked Then
                            ' Date and time are joined through their string forms and converted
                            ' with ClientToServerDate; a date without time is returned
                            ' unconverted.
                            dtmDateValue = CDate(CStr(dtpDate.Value.Date) & " " & dtpTime.Value.ToShortTimeString)
                            dtmDateValue = ClientToServerDate(dtmDateValue)
                        End If
                        FieldValue = dtmDateValue
                    Else
                        FieldValue = Nothing : Exit Property
                    End If
                Case FieldType.Num
                    If txtField.Text.Trim <> "" Then
                        Try
                            ' Unmasked numbers are cut to NumericPart and both separators become
                            ' the user's decimal separator, e.g. 3,5 becomes 3.5 for a . culture;
                            ' the box keeps the cleaned text.
                            If InputMask.Length <= 0 OrElse DisplayValueMask.Length <= 0 Then
                                'Bug 15883: Mask special characters should be stripped from num type field
                                'Therefore this loop isn't needed anymore, and to avoid any side effects,
                                'it is done only for the text fields
                                txtField.Text = NumericPart(txtField.Text)
                                If String.Compare(m_User.Culture.NumberFormat.NumberDecimalSeparator, ".") = 0 Then
                                    txtField.Text = txtField.Text.Replace(",", ".")
                                Else
                                    txtField.Text = txtField.Text.Replace(".", ",")
                                End If
                            End If
                            ' A separator after the first character, or a trailing %, gives a
                            ' Decimal: 12.5% in a . culture is 12.5 / 100 = 0.125.
                            If txtField.Text.IndexOf(m_User.Culture.NumberFormat.NumberDecimalSeparator) > 0 _
                                OrElse txtField.Text.IndexOf(m_User.Culture.NumberFormat.NumberGroupSeparator) > 0 _
                                OrElse txtField.Text.EndsWith("%") Then
                                Dim iMultiplier As Integer = 1
                                'Strip % character
                                Dim sValueWithoutPercent As String = txtField.Text.Replace("%", String.Empty)
                                If txtField.Text.EndsWith("%") Then
                                    iMultiplier = 100
                                End If
                                FieldValue = Convert.ToDecimal(sValueWithoutPercent, m_User.Culture.NumberFormat) / iMultiplier
                                Exit Property
                            ElseIf txtField.Text.IndexOf("e") > 0 Or txtField.Text.IndexOf("E") > 0 Then
                                ' An e or E after the first character reads as a Double, e.g. 1e3
                                ' is 1000.
                                FieldValue = Convert.ToDouble(txtField.Text, m_User.Culture.NumberFormat)
                                Exit Property
                            Else
                                ' Plain digits become a Long; a failure drops to Val below.
                                lNumValue = Convert.ToInt64(txtField.Text)
                            End If

                        Catch
                            ' Val takes the leading number, e.g. 12abc gives 12; if that fails
                            ' too, 0.
                            Try
                                lNumValue = Val(txtField.Text)
                            Catch
                                lNumValue = 0
                            End Try
                        End Try

                        FieldValue = lNumValue
                    Else
                        FieldValue = Nothing : Exit Property
                    End If
                Case FieldType.Text
                    If m_sTableKey <> "" Then
                        ' Typed text wins over stored keys when both exist, differ, the text is
                        ' not empty and free text is allowed; otherwise the keys, or the text when
                        ' there are none.
                        If m_sTableValue <> "" And m_sTableValue <> txtField.Text And txtField.Text.Length > 0 And Not m_bOnlyTableValues Then
                            sTextValue = txtField.Text
                        ElseIf m_sTableValue <> "" Then
                            sTextValue = m_sTableValue
                        Else
                            sTextValue = txtField.Text
                        End If

                        m_bDisableCharacterSearch = True
                        Dim sTextValues() As String
                        ' Single-value lookups keep the value whole, ; included.
                        If m_bOnlyOneTableValue Then
                            ReDim sTextValues(0)
                            sTextValues(0) = sTextValue
                        Else
                            sTextValues = sTextValue.Split(";".ToCharArray)
                        End If
                        Dim sKey As String
                        Dim iSeq As Integer = 0
                        For Each sKey In sTextValues
                            sTextValues(iSeq) = sKey
                            iSeq = iSeq + 1
                        Next
                        m_bDisableCharacterSearch = False

                        ' Segments are rejoined with ;, skipping separators around empty ones:
                        ' k1;;k2 becomes k1;k2.
                        sTextValue = ""
                        Dim sKeys As String
                        For Each sKeys In sTextValues
                            If sTextValue <> "" And sKeys <> "" Then
                                sTextValue = sTextValue & ";"
                            End If
                            sTextValue = sTextValue & sKeys
                        Next
                        ' Categories don't use the key, but the value in case of ITEM_APPLIES_TO !!!
                        ' Directories use the key in case of ITEM_APPLIES_TO!!!
                        ' Multiple categories use | as separator according to List.dca

                        If m_sTableKey = "ITEM_APPLIES_TO" AndAlso sTextValue <> "" Then
                            ' ITEM_APPLIES_TO is stored with | around each value and the user
                            ' added when missing: A;B becomes |A|B| and then gets the upper-cased
                            ' user name and | appended, unless the user name or full name is
                            ' already listed.
                            sTextValue = sTextValue.Replace(";", "|")
                            sTextValue = "|" & sTextValue & "|"
                            sTextValue = sTextValue.Replace("||", "|")
                            If sTextValue.IndexOf("|" & m_User.UserName & "|") < 0 AndAlso sTextValue.IndexOf("|" & m_User.FullName & "|") < 0 Then
                                sTextValue = sTextValue & m_User.UserName.ToUpper & "|"
                            End If
                        End If
                    Else
                        If String.Compare(m_sField, "ZIPCODE", True) = 0 Then
                            sTextValue = ConvertNull(txtField.Text).TrimEnd

                            ' ZIPCODE is cut back to USED_LEN, since the box may accept 16
                            ' characters.
                            If sTextValue.Length > m_iUsedLen Then
                                sTextValue = sTextValue.Substring(0, m_iUsedLen)
                            End If
                        Else
                            sTextValue = txtField.Text
                        End If
                    End If
                    FieldValue = sTextValue
            End Select
        End Get
    End Property

    ReadOnly Property FldType() As FieldType
        Get
            FldType = m_ftFieldType
        End Get
    End Property

    ''' <summary>
    ''' Builds XML attributes for the selected related items: KEY with the item keys, BOOKKEYS with
    ''' their books, and FOLDERTAB or ADDRESSCONTACTLINK where present; other fields get an empty
    ''' string.
    ''' </summary>
    Public ReadOnly Property FieldAttributes() As String
        Get
            Dim sRes, sKeyAttr, sBookKeysAttr As String
            Dim iPos As Integer
            Dim sRelItem As String
            Dim sAddressContactLinks As String
            Dim iPosSeparator As Integer
            Dim sRelItemType As String
            Dim iPosRelItemContact As Integer = -1
            Dim sRelItemContact As String
            Dim sBookKey As String
            sRes = String.Empty
            sAddressContactLinks = ""
            sRelItemContact = ""
            ' Only address, contact, folder and custom item type lookups produce attributes.
            If m_sTableChildType = "ADDRESS" OrElse m_sTableChildType = "CONTACT" OrElse m_sTableChildType = "FOLDER" OrElse IsCustomItemType(m_sTableChildType) Then
                If Not m_sRelItemKeys Is Nothing Then
                    For iPos = 0 To m_sRelItemKeys.Count - 1
                        If sRelItemContact.Length > 0 Then
                            sRelItemContact &= "|"
                        End If
                        If sRes.Length > 0 Then
                            sRes &= "|"
                        End If
                        If sAddressContactLinks.Length > 0 Then
                            sAddressContactLinks &= "|"
                        End If
                        sRelItem = m_sRelItemKeys(iPos).ToString()
                        iPosSeparator = sRelItem.IndexOf("|")
                        ' An ADDRESS entry a|b puts b into KEY once and a into ADDRESSCONTACTLINK:
                        ' C1|A1 adds A1 to KEY and C1 to the links.
                        If m_sTableChildType = "ADDRESS" And iPosSeparator >= 0 Then
                            If sRelItemContact.IndexOf(sRelItem.Substring(iPosSeparator + 1)) < 0 Then
                                sRelItemContact &= sRelItem.Substring(iPosSeparator + 1)
                            End If
                            sAddressContactLinks &= sRelItem.Substring(0, iPosSeparator)
                        Else
                            ' Other entries go whole into KEY, with their book taken from the
                            ' merged item rows.
                            sRelItemContact &= sRelItem
                            sBookKey = GetBookKeyFromSelectedItemDS(sRelItem)
                            sRes = sRes & sBookKey
                        End If
                    Next
                    ' The current pick is added when KEY does not contain it yet.
                    If Not m_sSelectedTableValue Is Nothing And m_sSelectedTableValue <> "" And sRelItemContact.IndexOf(m_sSelectedTableValue) < 0 Then
                        sRelItemContact = sRelItemContact & IIf(sRelItemContact.Length > 0, "|", "") & m_sSelectedTableValue
                    End If
                Else
                    sRelItemContact = m_sSelectedTableValue
                End If

                If String.Compare(m_sTableChildType, "FOLDER", True) = 0 AndAlso String.Compare(Field, "TEXT2", True) = 0 Then
                    Dim frmCurrentForm As FormControl = Me.Parent.Parent.Parent
                    ' A TEXT2 folder field also lists the form's own folder key.
                    If Not frmCurrentForm Is Nothing AndAlso Not IsNullOrEmpty(frmCurrentForm.FolderItemKey) Then sRelItemContact = sRelItemContact & IIf(sRelItemContact.Length > 0, "|", "") & frmCurrentForm.FolderItemKey
                End If

                Dim sText As String = String.Empty
                ' Check that m_sSelectedTableValue is neither nothing nor an empty string
                If m_sSelectedTableValue <> "" And Not m_sSelectedTableValue Is Nothing Then
                    ' With a pick, FOLDERTAB takes precedence over ADDRESSCONTACTLINK; without one
                    ' only COMPANY and TEXT2 emit attributes.
                    sText = " BOOKKEYS='" & XMLEncode(sRes) & "'"
                    If Not FolderTabsAttributes.Length = 0 Then
                        sText &= " KEY='" & XMLEncode(sRelItemContact) & "' FOLDERTAB='" & XMLEncode(FolderTabsAttributes) & "'"
                    ElseIf Not sAddressContactLinks.Length = 0 Then
                        sText &= " KEY='" & XMLEncode(sRelItemContact) & "' ADDRESSCONTACTLINK='" & XMLEncode(sAddressContactLinks) & "'"
                    Else
                        sText &= " KEY='" & XMLEncode(sRelItemContact) & "'"
                    End If
                    FieldAttributes = sText
                    Exit Property
                ElseIf String.Compare(Field, "TEXT2", True) = 0 Or String.Compare(Field, "COMPANY", True) = 0 Then

                    If String.Compare(Field, "COMPANY", True) = 0 Then
                        sText = " BOOKKEYS='" & XMLEncode(sRes) & "'"
                    ElseIf String.Compare(Field, "TEXT2", True) = 0 AndAlso Not FolderTabKeysFromFolderStep Is Nothing AndAlso FolderTabKeysFromFolderStep.Length > 0 AndAlso FolderTabsAttributes.Length = 0 Then
                        ' Folder tabs from a folder step are used only when no tab was picked
                        ' here.
                        sText = " KEY='" & XMLEncode(sRelItemContact) & "' FOLDERTAB='" & XMLEncode(FolderTabKeysFromFolderStep) & "'"
                        FieldAttributes = sText
                        Exit Property
                    End If
                    ' For COMPANY, BOOKKEYS comes before KEY.
                    sText = sText & " KEY='" & XMLEncode(sRelItemContact) & "'"
                    FieldAttributes = sText
                    Exit Property
                End If
            End If
            FieldAttributes = ""
        End Get
    End Property

    ''' <summary>
    ''' Finds the item's row by ITEM_KEY and returns its IT_PARENT_KEY; quotes are doubled for the
    ''' filter, so a'b is searched as a''b. Empty when there is no row, no column or an error.
    ''' </summary>
    Private Function GetBookKeyFromSelectedItemDS(ByVal sItemKey As String) As String
        Dim oRows() As DataRow
        Dim sBookKey As String = String.Empty
        Try
            If m_dsSelectedItems.Tables.Count > 0 AndAlso Not sItemKey.TrimEnd.Length = 0 Then
                oRows = m_dsSelectedItems.Tables(0).Select("ITEM_KEY='" & Microsoft.VisualBasic.Strings.Replace(sItemKey, "'", "''") & "'")
                If Not oRows Is Nothing AndAlso oRows.Length > 0 AndAlso m_dsSelectedItems.Tables(0).Columns.Contains("IT_PARENT_KEY") Then
                    sBookKey = ConvertNull(oRows(0)("IT_PARENT_KEY")).TrimEnd
                End If
            End If
        Catch ex As Exception
            LogError(ex, "FormFieldControl.GetBookKeyFromSelectedItemDS")
        End Try
        Return sBookKey
    End Function

    ''' <summary>
    ''' Joins the shared folder tab keys with | for FOLDER fields; any other type gets an empty
    ''' string.
    ''' </summary>
    Public ReadOnly Property FolderTabsAttributes As String
        Get
            Dim sFolderTabKeys As String = ""
            Try

                If m_sTableChildType = "FOLDER" Then
                    If Not m_sFolderTabKeys Is Nothing Then
                        Dim iPos As Integer
                        For iPos = 0 To m_sFolderTabKeys.Count - 1
                            If Not sFolderTabKeys = "" Then
                                sFolderTabKeys &= "|"
                            End If
                            sFolderTabKeys &= m_sFolderTabKeys(iPos)
                        Next
                    End If
                    Return sFolderTabKeys
                End If
            Catch ex As Exception
                LogError(ex, "FormFieldControl.FolderTabsAttributes")
            End Try
            Return ""
        End Get
    End Property

    Public ReadOnly Property SelectedTableValue As String
        Get
            SelectedTableValue = m_sSelectedTableValue
        End Get
    End Property

    ''' <summary>
    ''' Handles a value chosen on a lower level of the same table: records it, drops deeper choices,
    ''' refetches this level and, when the first row has a display value, reports it to the form,
    ''' which continues the cascade; returns False then, True otherwise.
    ''' </summary>
    Public Function TableLevelSelected(ByVal sTableKey As String, ByVal iTableLevel As Integer, ByVal sTableValue As String, Optional ByVal htPrevLevels As Hashtable = Nothing, Optional ByVal bSetFldValue As Boolean = True) As Boolean
        Dim iPos As Integer
        Dim dsExecuteQuery As DataSet
        Dim sDisplayMember As String
        Dim frmControl As FormControl

        Try
            'Tablevelselected of multiline tabholder
            If sTableKey = m_sTableKey Then
                'What if Me.LevelX = sValue? (I've found it a bit annoying if the hidden fields are refilled with a new value!
                'A field may only be updated if it's function is clear ;->
                If iTableLevel < m_iTableLevel Then
                    ' A level map supplied by the form replaces this field's own map.
                    If Not (htPrevLevels Is Nothing) Then
                        m_htPrevTableLevels = htPrevLevels
                    End If
                    If bSetFldValue Then
                        txtField.Text = String.Empty
                    End If
                    ' From the chosen level up to just below this one: the chosen level gets the
                    ' value and the others are removed. E.g. this field at level 3 and level 1
                    ' chosen: map[1] = value, map[2] removed.
                    For iPos = iTableLevel To m_iTableLevel - 1
                        If m_htPrevTableLevels.ContainsKey(iPos) Then
                            If iPos = iTableLevel Then
                                m_htPrevTableLevels(iPos) = sTableValue
                            Else
                                m_htPrevTableLevels.Remove(iPos)
                            End If
                        Else
                            If iPos = iTableLevel Then
                                m_htPrevTableLevels.Add(iTableLevel, sTableValue)
                            End If
                        End If
                    Next
                    ' The refetch has no text filter, no large-book flag and no book key.
                    dsExecuteQuery = m_Server.GetTable(m_sTableKey, m_sTableChildType, "", False, m_iTableLevel, m_htPrevTableLevels, "", False)

                    If dsExecuteQuery.Tables.Count > 0 AndAlso dsExecuteQuery.Tables(0).Rows.Count > 0 Then
                        If dsExecuteQuery.Tables(0).Columns.Contains("DISPLAYMEMBER") Then
                            ' Display text comes from DISPLAYMEMBER, or from the first column when
                            ' that column is absent.
                            sDisplayMember = ConvertNull(dsExecuteQuery.Tables(0).Rows(0)("DISPLAYMEMBER")).TrimEnd
                        Else
                            sDisplayMember = ConvertNull(dsExecuteQuery.Tables(0).Rows(0)(0)).TrimEnd
                        End If
                        If sDisplayMember.Length > 0 Then
                            ' With bSetFldValue the first row is written; otherwise differing text
                            ' already in the box is reported instead.
                            If bSetFldValue Then
                                txtField.Text = sDisplayMember
                            ElseIf txtField.Text.Length > 0 AndAlso String.Compare(sDisplayMember, txtField.Text, True) <> 0 Then
                                sDisplayMember = txtField.Text
                            End If
                            frmControl = Me.Parent.Parent.Parent
                            ' Passes this field's own level, so the form continues with deeper
                            ' levels.
                            frmControl.TableLevelSelected(m_sTableKey, m_iTableLevel, sDisplayMember, m_htPrevTableLevels, True)
                            TableLevelSelected = False
                            Exit Function
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            LogError(ex, "FormFieldControl.TableLevelSelected")
        End Try
        TableLevelSelected = True
    End Function

    ''' <summary>
    ''' Scrolls the list three rows per wheel event whatever the size: a positive step count scrolls
    ''' up, stopping at the top, and otherwise down.
    ''' </summary>
    Private Sub txtField_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtField.MouseWheel
        Dim iNrSteps As Integer
        iNrSteps = e.Delta / 120
        If iNrSteps > 0 Then
            If m_DropDownBox.TopIndex > 2 Then
                m_DropDownBox.TopIndex = m_DropDownBox.TopIndex - 3
            Else
                m_DropDownBox.TopIndex = 0
            End If
        Else
            m_DropDownBox.TopIndex = m_DropDownBox.TopIndex + 3
        End If

    End Sub

    ''' <summary>
    ''' ZIPCODE runs the form's postal code search and shows the result. Other fields open the
    ''' related-item dialog on copies of the selection; on OK the new selection, item rows and
    ''' folder tabs are taken over and related data is pushed to the form, or, if nothing is
    ''' selected, the fields filled before are blanked.
    ''' </summary>
    Private Sub btnSelRelItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelRelItem.Click
        Dim oSelectRelItem As frmSelectRelItem
        Dim oRes As DialogResult
        Dim sRelData As String
        Dim sPrevFieldData As String = String.Empty
        Dim oFormControl As Object
        Dim bExecuteRelatedSearch As Boolean
        Dim sFieldValues As String
        Dim arrPrevFieldData() As String
        Dim arrFieldAndValue() As String
        Dim iField As Integer
        Dim sResult As String = String.Empty
        Try
            bExecuteRelatedSearch = True
            If m_sField = "ZIPCODE" Then
                oFormControl = Me.Parent.Parent.Parent
                ' Late-bound call; a non-empty result is shown in a message box.
                sFieldValues = CStr(oFormControl.DoPostalCodeSearch())
                If sFieldValues <> "" Then
                    MsgBox(sFieldValues, MsgBoxStyle.Information, "JOIN Now")
                End If
            Else
                If m_DropDownBox.Visible Then
                    m_DropDownBox.Visible = False
                End If

                oSelectRelItem = New frmSelectRelItem
                oSelectRelItem.Server = CType(Me.Server, clsServerConn)
                oSelectRelItem.Field = m_sField
                oSelectRelItem.FormField = Me
                oSelectRelItem.User = CType(Me.User, clsUser)
                oSelectRelItem.DefaultFolderBookKey = m_sDefaultFolderBookKey
                If m_sField = "COMPANY" Then
                    ' COMPANY may be limited to one address by a server setting.
                    oSelectRelItem.MaxOneSelection = m_Server.MaxOneAddressSelection
                End If
                ' A copy, so cancelling the dialog leaves this control's selection as it was.
                oSelectRelItem.Selection = CType(m_sRelItemKeys.Clone, ArrayList)
                ' Clone copies only the structure; the rows are merged in when something is
                ' selected.
                oSelectRelItem.SelectedItems = m_dsSelectedItems.Clone
                If m_sRelItemKeys.Count > 0 Then
                    oSelectRelItem.SelectedItems.Merge(m_dsSelectedItems, False, MissingSchemaAction.AddWithKey)
                End If
                oSelectRelItem.FolderTabSelection = CType(m_sFolderTabKeys.Clone, ArrayList)
                ' Shown modally over the parent form.
                oRes = oSelectRelItem.ShowDialog(Me.ParentForm)
                If oRes = DialogResult.OK Then
                    ' Without a default folder book the chosen book becomes the source; with one,
                    ' related data is pushed only when the default book was chosen.
                    If m_sDefaultFolderBookKey = "" Then
                        m_sTableKey = oSelectRelItem.SelectedBookKey
                        m_DropDownBox.Visible = False
                    Else
                        bExecuteRelatedSearch = oSelectRelItem.SelectedBookKey = m_sDefaultFolderBookKey
                    End If

                    ' The dialog's lists replace the stored ones, the shared folder tab list
                    ' included.
                    m_sRelItemKeys = oSelectRelItem.Selection
                    m_dsSelectedItems = oSelectRelItem.SelectedItems
                    m_sFolderTabKeys = oSelectRelItem.FolderTabSelection
                    UpdateSelRelItemToolTip()
                    If m_sRelItemKeys.Count > 0 Then
                        ' The first entry becomes the current pick.
                        m_sSelectedTableValue = m_sRelItemKeys(0).ToString

                        oFormControl = Me.Parent.Parent.Parent

                        If bExecuteRelatedSearch Then
                            'This was done to solve the issue, when a COMPANY with multiple contact was jumped
                            'from outlook the company was relatesearched twice as the first result of the SQL Query was selected
                            'The IF condition checks if the relitemkeys has | seperator. If the result has multiple keys then relatedsearch on the first contact will
                            'get executed and the field value will be populated. So for other keys relatedsearch should not be done.
                            If (String.Compare(m_sField, "COMPANY") = 0) And (Not m_sSelectedTableValue.IndexOf("|") <= 0) Then
                                ' For contact|address, the address data goes to the form first and
                                ' the contact data is fetched next; both are then kept as previous
                                ' data joined by |.
                                Dim arrValues() As String = m_sSelectedTableValue.Split("|")
                                Dim sContact As String = arrValues(0)
                                m_sSelectedTableValue = arrValues(1)
                                sRelData = m_Server.GetRelItemFieldValues(m_sTableChildType, m_sSelectedTableValue, m_sBookKey)
                                sPrevFieldData = sRelData
                                m_bDisableCharacterSearch = True
                                oFormControl.CurrentFldControl = Me

                                'Bug Fix for Ticket ID 9750 -- The text value selected by the user is also filled along with address when the field is already filled with some text and then an address is selected.
                                oFormControl.SetRelatedData(sRelData)

                                m_bDisableCharacterSearch = False
                                sRelData = m_Server.GetRelItemFieldValues("CONTACT", sContact, m_sBookKey)
                            ElseIf m_sFolderTabKeys.Count > 0 Then
                                ' With folder tabs, related data is read for the first tab.
                                sRelData = m_Server.GetRelItemFieldValues(m_sTableChildType, m_sSelectedTableValue, m_sBookKey, CStr(m_sFolderTabKeys(0)))
                            Else
                                sRelData = m_Server.GetRelItemFieldValues(m_sTableChildType, m_sSelectedTableValue, m_sBookKey, String.Empty, m_sTableKey)
                            End If
                            If sRelData.Length > 0 Then
                                If Not sPrevFieldData.Length = 0 Then
                                    m_sPreviousFieldData = sPrevFieldData & "|" & sRelData
                                    sPrevFieldData = String.Empty
                                Else
                                    m_sPreviousFieldData = sRelData
                                End If
                            End If
                        End If
                        If bExecuteRelatedSearch Then
                            ' Search is off while the form writes related data into the fields.
                            m_bDisableCharacterSearch = True
                            oFormControl.CurrentFldControl = Me
                            oFormControl.SetRelatedData(sRelData)
                            m_bDisableCharacterSearch = False
                        End If
                    Else

                        ' Each remembered field gets an empty value: NAME=x|CITY=y becomes
                        ' NAME=|CITY=, clearing those fields on the form.
                        arrPrevFieldData = Split(m_sPreviousFieldData, "|")
                        For iField = 0 To UBound(arrPrevFieldData)
                            If arrPrevFieldData(iField) <> "" Then
                                arrFieldAndValue = Split(arrPrevFieldData(iField), "=")
                                sResult = sResult & arrFieldAndValue(0) & "=|"
                            End If
                        Next
                        ' Drops the trailing |.
                        If sResult.EndsWith("|") Then sResult = sResult.Substring(0, sResult.Length - 1)
                        oFormControl = Me.Parent.Parent.Parent
                        oFormControl.SetRelatedData(sResult)
                    End If
                End If
                ' The large-book flag is taken from the dialog whatever its result.
                m_bLargeTable = oSelectRelItem.oSelectRelItem.IsLargeBook
                oSelectRelItem.Close()
            End If
        Catch ex As Exception
            LogError(ex, "btnSelRelItem_Click")
        End Try

    End Sub

    ''' <summary>
    ''' Adds keys picked elsewhere for the same lookup type, skipping keys already held and loading
    ''' their rows; the first given key becomes the current pick. Other types are ignored.
    ''' </summary>
    Public Sub SetSelRelItem(ByVal alSelItems As ArrayList, ByVal sTableChildType As String)
        If sTableChildType = m_sTableChildType Then
            If m_sRelItemKeys Is Nothing Then
                m_sRelItemKeys = alSelItems
            Else
                For iItemCount As Short = 0 To alSelItems.Count - 1
                    If Not m_sRelItemKeys.Contains(alSelItems(iItemCount)) Then
                        m_sRelItemKeys.Add(alSelItems(iItemCount))
                        UpdateSelectedItems(CType(alSelItems(iItemCount), String))
                    End If
                Next
            End If
            If alSelItems.Count > 0 Then
                m_sSelectedTableValue = alSelItems(0).ToString
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads one item's row and merges it into the selected item rows; nothing is merged when no
    ''' row comes back.
    ''' </summary>
    Private Sub UpdateSelectedItems(ByVal sItemKey As String)
        Try
            Dim dsSelectedItem As DataSet
            ' The XML filter is used only when the server supports it and the source is on its
            ' list of external books; otherwise the item is read by ITEM_KEY with quotes doubled.
            If m_Server.FilterAsXML AndAlso m_sTableKey <> String.Empty AndAlso m_Server.ExternalBookList.IndexOf(m_sTableKey) >= 0 Then
                Dim sFilterXMLString As String = "<FILTERSQL>A.IT_PARENT_KEY = '" & Microsoft.VisualBasic.Strings.Replace(m_sTableKey, "'", "''") & "'</FILTERSQL><FILTERXML FIELDNAME='ITEM_KEY' FILTERVALUE='=" & XMLEncode(ConvertNull(sItemKey)) & "'/>"
                dsSelectedItem = m_Server.GetFilteredListItems("A.*", sFilterXMLString, String.Empty, False, "A", m_sTableKey)
            Else
                dsSelectedItem = m_Server.GetListItems("A.*", "A.ITEM_KEY = '" & Microsoft.VisualBasic.Strings.Replace(sItemKey, "'", "''") & "'", "", False)
            End If
            ' additional check to avoid processing errors
            If Not dsSelectedItem Is Nothing AndAlso dsSelectedItem.Tables.Count > 0 AndAlso dsSelectedItem.Tables(0).Rows.Count > 0 Then
                ' Merge adds any missing columns together with key information from the fetched
                ' table.
                m_dsSelectedItems.Merge(dsSelectedItem, False, MissingSchemaAction.AddWithKey)
            End If
        Catch ex As Exception
            LogError(ex, "FormFieldControl.UpdateSelectedItems")
        End Try
    End Sub

    Public Property TableChildType() As String
        Get
            TableChildType = m_sTableChildType
        End Get
        Set(ByVal setValue As String)

            m_sTableChildType = setValue
        End Set
    End Property

    ' Description: This function defines a keycode and Shiftstate for a given char


    Private Sub ReturnKeycodeForChar(ByVal sChar As String, ByRef iKeyCode As Integer, ByRef iShiftState As Keys)
        Dim lRet As Integer
        Dim btCharBytes() As Byte
        Dim iAsciiNum As Integer
        Try
            ' The character's bytes in the system's default encoding are copied into an Integer as
            ' the code passed to VkKeyScanW.
            btCharBytes = System.Text.Encoding.Default.GetBytes(sChar)
            CopyMemory(iAsciiNum, btCharBytes(0), 2)
            ' VkKeyScanW returns the virtual key in the low byte and the shift state in the high
            ' byte (1 Shift, 2 Ctrl, 4 Alt), for the current keyboard layout; moved up by 16 bits
            ' these are Keys.Shift, Keys.Control and Keys.Alt.
            lRet = VkKeyScanW(iAsciiNum)
            ' E.g. lRet = &H1BA: (&H1BA And &H700) << 8 = &H10000, which is Keys.Shift.
            iShiftState = (lRet And &H700) << 8
            ' The low byte is the virtual key code, &HBA in that example.
            iKeyCode = lRet And 255
        Catch ex As Exception
            LogError(ex, "FormFieldControl.ReturnKeycodeForChar")
        End Try
    End Sub

    ' Description:Checks if the given character corresponds with the given keycode and keystate
    Private Function IsKeyCodePressed(ByVal sChar As String, ByVal iKeyCode As Integer, ByVal iShiftState As Keys) As Boolean
        Dim iKeyCodeForLocale As Integer
        Dim iLocaleshiftState As Keys
        Try
            ' An empty character never matches and the result is False.
            If sChar.Length = 0 Then Exit Function
            ReturnKeycodeForChar(sChar, iKeyCodeForLocale, iLocaleshiftState)
            ' Key and modifiers must both equal what the layout needs for the character, so the
            ' key pressed with other modifiers does not count.
            IsKeyCodePressed = iKeyCode = iKeyCodeForLocale And iShiftState = iLocaleshiftState
        Catch ex As Exception
            LogError(ex, "FormFieldControl.IsKeyCodePressed")
        End Try
    End Function

    Private Function IsFormField(ByVal sOtherFieldName As String, ByRef drMyFormField As DataRow) As Boolean
        Dim drOther As DataRow
        Dim bIsFormField As Boolean = False
        Try
            ' Looks through every row of the table this row belongs to for a FIELD name, ignoring
            ' case and trailing spaces; False on empty input or an error.
            If sOtherFieldName.Length > 0 And Not drMyFormField Is Nothing Then
                For Each drOther In drMyFormField.Table.Rows
                    If String.Compare(ConvertNull(drOther("FIELD")).TrimEnd, sOtherFieldName, True) = 0 Then
                        bIsFormField = True
                        Exit For
                    End If
                Next
            End If
        Catch ex As Exception
            LogError(ex, "FormFieldControl.IsFormField")
        End Try
        Return bIsFormField
    End Function

    ''' <summary>
    ''' Clears the one-shot flag set by KeyDown and passes each typed character to
    ''' HandleMaskTextChange, whose result decides whether the box takes it.
    ''' </summary>
    Private Sub txtField_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtField.KeyPress
        'Bug Fix for 16704 - In DR a key is pressed once but it is taken twice. Avoiding it by clearing the KeyChar
        ' Associated with the KeyPressed Event. Only the Last key is taken into consideration.
        If m_bSuppressKeyPress Then
            m_bSuppressKeyPress = False
            e.Handled = True
        End If
        'Check if the Inputmask changes
        e.Handled = HandleMaskTextChange(sender, m_sInputMask, m_sDisplayValueMask, ConvertNull(e.KeyChar), m_htInputMaskCharPos)
    End Sub

    ''' <summary>
    ''' Lets digits be typed straight through a picker: a first digit checks an unchecked picker,
    ''' and after the last digit of a date (8) or time (4) Tab moves on.
    ''' </summary>
    Private Sub DateTimePickerKeyPress(ByVal dtp As DateTimePicker, ByVal e As System.Windows.Forms.KeyPressEventArgs, ByVal iMaxDigits As Integer)
        'Bug Fix for 16706 - In DR Both date and Time controls should be handeled on keypress event
        If Char.IsDigit(e.KeyChar) AndAlso m_sDateDigits.Length < iMaxDigits Then
            ' First digit after focus: an unchecked picker is checked and the digits are followed;
            ' an already checked picker is left to its own editing.
            If m_bHandleDateDigits AndAlso m_sDateDigits.Length = 0 Then
                If Not dtp.Checked Then
                    dtp.Checked = True
                Else
                    m_bHandleDateDigits = False
                End If
            End If
            If m_bHandleDateDigits Then
                m_sDateDigits &= e.KeyChar
                ' After the first, third and fifth digit a Right arrow is sent; its KeyUp clears
                ' the flag in DateTimePickerKeyUp, so it is set again at once.
                If m_sDateDigits.Length = 1 OrElse m_sDateDigits.Length = 3 OrElse m_sDateDigits.Length = 5 Then
                    SendKeys.SendWait("{RIGHT}")
                    m_bHandleDateDigits = True
                End If
                ' The final digit moves focus on with Tab.
                If m_sDateDigits.Length = iMaxDigits Then
                    SendKeys.Send("{TAB}")
                End If
            End If
        Else
            ' A non-digit, or a digit past the limit, ends auto-advance until the picker gets
            ' focus again.
            m_bHandleDateDigits = False
        End If
    End Sub

    ''' <summary>
    ''' A Right arrow, typed or sent, stops digit handling.
    ''' </summary>
    Private Sub DateTimePickerKeyUp(ByVal dtp As DateTimePicker, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Right Then
            m_bHandleDateDigits = False
        End If
    End Sub
    '' For the date time picker controls KeyPress event was raised both when an arrow key was pressed to 
    '' to increment or decrement the current Date or Time value, therefore a workaround is used to check
    '' which control invoked the KeyPress event. The KeyUp event from the arrow keys is thrown after the 
    '' KeyDown keys, so in the KeyUp event of the arrow key a module variable is set that indicates that
    '' an arrow key was pressed and not an actual number key of the keyboard.

    '' When a date or time picker gets the focus, the module variable to handle the date digits is set to True.

    Private Sub dtpDate_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles dtpDate.KeyPress
        DateTimePickerKeyPress(dtpDate, e, 8)
    End Sub

    Private Sub dtpDate_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dtpDate.KeyUp
        DateTimePickerKeyUp(dtpDate, e)
    End Sub

    Private Sub dtpDate_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpDate.GotFocus
        DateTimePickerGotFocus(dtpDate)
    End Sub

    Private Sub dtpTime_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles dtpTime.KeyPress
        DateTimePickerKeyPress(dtpTime, e, 4)
    End Sub

    Private Sub dtpTime_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dtpTime.KeyUp
        DateTimePickerKeyUp(dtpTime, e)
    End Sub

    Private Sub dtpTime_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles dtpTime.GotFocus
        DateTimePickerGotFocus(dtpTime)
    End Sub

    ''' <summary>
    ''' Each focus starts a new digit count with auto-advance on.
    ''' </summary>
    Private Sub DateTimePickerGotFocus(ByVal dtp As DateTimePicker)
        m_sDateDigits = String.Empty
        m_bHandleDateDigits = True
    End Sub

    ''' <summary>
    ''' Picks the button tooltip from resources: the plain one with no selection, the custom item
    ''' type text for those types, otherwise ADDRESSToolTip for COMPANY or FOLDERToolTip, with
    ''' suffix 1 for a single item and %1 filled with the count.
    ''' </summary>
    Private Sub UpdateSelRelItemToolTip()
        Dim resources As System.Resources.ResourceManager
        resources = New System.Resources.ResourceManager(GetType(FormFieldControl))
        If m_sRelItemKeys.Count = 0 Then
            tltRightClick.SetToolTip(btnSelRelItem, resources.GetString("btnSelRelItem.ToolTip"))
        ElseIf IsCustomItemType(m_sTableChildType) Then
            UpdateCustomItemTypeToolTip()
        Else
            Dim sToolTip As String = IIf(String.Compare(m_sField, "COMPANY") = 0, "ADDRESSToolTip", "FOLDERToolTip")

            If m_sRelItemKeys.Count = 1 Then
                sToolTip = sToolTip + "1"
            End If
            ' ReplaceCustomNames runs on the resource text before %1 is filled, so 3 items put 3
            ' in place of %1.
            sToolTip = ReplaceCustomNames(resources.GetString(sToolTip)).Replace("%1", m_sRelItemKeys.Count.ToString)
            tltRightClick.SetToolTip(btnSelRelItem, sToolTip)
        End If
    End Sub

    ''' <summary>
    ''' Recognises _MARK macros: %AUTHOR_MARK% gives item type AUTHOR, and a three-part X_Y_MARK
    ''' gives item type X and related type Y. True only when X is a root item type and Y is one too,
    ''' or X is FOLDER or LBCATALOG, or X is a custom item type.
    ''' </summary>
    Private Function IsCustomItemTypeTableField(ByRef sItemType As String, ByRef sRelItemType As String) As Boolean
        Dim bResult As Boolean = False
        Dim sMacroValue As String = String.Empty
        Try
            sItemType = String.Empty
            sRelItemType = String.Empty
            ' Percent signs are removed, so %AUTHOR_MARK% becomes AUTHOR_MARK.
            sMacroValue = m_sDefaultValue.Replace("%", "")
            If m_bMacro AndAlso sMacroValue.Length > 0 Then
                'Check is needed for macros like Get from... Copy from... etc

                If sMacroValue.EndsWith("_MARK") Then
                    Dim aValues() As String
                    aValues = sMacroValue.Split("_")
                    If aValues.Length = 2 Then
                        sItemType = aValues(0) 'e.g. %AUTHOR_MARK%
                    ElseIf aValues.Length = 3 Then
                        sItemType = aValues(0) 'e.g. %AUTHOR_TYPE_MARK%
                        sRelItemType = aValues(1) 'TYPE can be filled only for FOLDER, LBCATALOG or Family items
                        '"SENDER_SENDERS_MARK"
                    End If
                    ' AndAlso binds tighter than OrElse, so the first test is the three-part case
                    ' with a root related type.
                    If m_Server.RootItemTypes.IndexOf("|" & sItemType & "|") >= 0 Then
                        If aValues.Length = 3 AndAlso m_Server.RootItemTypes.IndexOf("|" & sRelItemType & "|") >= 0 OrElse _
                            "|FOLDER|LBCATALOG|".IndexOf("|" & sItemType & "|") >= 0 OrElse _
                            IsCustomItemType(sItemType) Then
                            bResult = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            LogError(ex, "FormFieldControl.IsCustomItemTypeTableField")
        End Try
        Return bResult
    End Function

    ' Gets the singular or plural string of a custom item type
    Public Function GetCustomItemTypeString(ByVal sItemKey As String, ByVal bPlural As Boolean) As String
        Dim drCustomItemType As DataRow
        Dim drItemTypeTable As DataTable
        Dim sCustomItemTypeString As String = String.Empty

        Try
            ' Matches ITEM_KEY ignoring case over all custom item types and returns the PLURAL or
            ' SINGULAR column; empty for an empty key or no match.
            If Not sItemKey.Length = 0 Then
                drItemTypeTable = Server.GetCustomItemTypes
                If Not drItemTypeTable Is Nothing AndAlso drItemTypeTable.Rows.Count > 0 Then
                    For Each drCustomItemType In drItemTypeTable.Rows
                        If String.Compare(sItemKey, ConvertNull(drCustomItemType("ITEM_KEY")), True) = 0 Then
                            If bPlural Then
                                sCustomItemTypeString = ConvertNull(drCustomItemType("PLURAL"))
                            Else
                                sCustomItemTypeString = ConvertNull(drCustomItemType("SINGULAR"))
                            End If
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            ' Errors are only traced, and an empty string is returned.
            Trace.WriteLine(ex)
        End Try
        Return sCustomItemTypeString
    End Function

    ''' <summary>
    ''' Custom type tooltip: one item puts the singular type name in %1; several put the count in %1
    ''' and the plural name in %2.
    ''' </summary>
    Private Sub UpdateCustomItemTypeToolTip()
        Try
            Dim resources As System.Resources.ResourceManager
            Dim sToolTip As String = "CUSTOMITEMTYPEToolTip"
            Dim sType As String = String.Empty
            resources = New System.Resources.ResourceManager(GetType(FormFieldControl))
            If m_sRelItemKeys.Count = 1 Then
                sToolTip = sToolTip + "1"
                sType = GetCustomItemTypeString(TableChildType, False)
                sToolTip = ReplaceCustomNames(resources.GetString(sToolTip)).Replace("%1", sType)
            Else
                sType = GetCustomItemTypeString(TableChildType, True)
                sToolTip = ReplaceCustomNames(resources.GetString(sToolTip)).Replace("%1", m_sRelItemKeys.Count.ToString).Replace("%2", sType)
            End If
            tltRightClick.SetToolTip(btnSelRelItem, sToolTip)


        Catch ex As Exception
            Trace.WriteLine(ex)
        End Try
    End Sub
#End Region
End Class
