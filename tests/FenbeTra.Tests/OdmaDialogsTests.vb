Imports System.IO
Imports System.Windows.Forms
Imports FenbeTra
Imports FenbeTra.DornenoOdmaNamespace

''' <summary>
''' The ODMA dialogs as their callers open them (attributes, PDF link, related items, sub-level
''' search, e-mail picks, postcode lookup, filter and list controls), against the server stand-in,
''' worked as a user would.
''' </summary>
Public Class OdmaDialogsTests

    ''' <summary>
    ''' xUnit builds a new instance of this class for each test, so each test gets its own ODMA
    ''' object, while the login is held in the shared DornenoOdmaClass.User.
    ''' </summary>
    Private ReadOnly m_oOdma As DornenoOdmaClass

    ''' <summary>
    ''' The login runs once per process: later instances find the shared User already set and skip
    ''' the dialog.
    ''' </summary>
    Public Sub New()
        Assert.NotNull(OdmaUser.Store) ' the settings before the first environment is read
        m_oOdma = New DornenoOdmaClass
        If DornenoOdmaClass.User Is Nothing Then
            ' The login steps are registered before DoLogin, so they are ready when its dialog
            ' opens; Done then shows that the login dialog was worked through.
            Dim oSteps As OdmaUser = New OdmaUser().LogsIn("anna", "welcome1")
            m_oOdma.DoLogin(0)
            Assert.True(oSteps.Done)
        End If
    End Sub

    ''' <summary>
    ''' The current environment is read on each access, so a test that replaces its ServerObject, as
    ''' the postcode test does, leaves that connection in place for later tests.
    ''' </summary>
    Private Shared ReadOnly Property Environment() As clsEnvironment
        Get
            Return mdlGlobal.CurrentEnvironment
        End Get
    End Property

    ''' <summary>
    ''' Every related-item dialog used here keeps its rows in a control named dgrRelItems;
    ''' RelItemGrid lists, filters and ticks through the object returned.
    ''' </summary>
    Private Shared Function Grid(ByVal oForm As Control) As Object
        Return OdmaUser.Find(oForm, "dgrRelItems")
    End Function

    ' ---- attributes ----

    <Fact>
    Public Sub EditAttributesShowsTheStoredValuesAndOkStoresSubjectAndVisibility()
        ' The last argument False stores the file as not read-only, so the attributes form opens
        ' editable.
        OdmaUser.StoreFile("T9ATTR", "REPORTS", "Budget.docx", "Budget 2027", False)
        Dim asShown As New List(Of String)
        ' The handler reads the four boxes and the web-link tag in that order, so asShown lines up
        ' with the expected array below. Only then does it edit the subject, tick hide and confirm
        ' with OK.
        Dim oSteps As OdmaUser = New OdmaUser().Upon("frmFileAttributes", Sub(oForm)
                                                                                   For Each sName As String In New String() {"txtSubject", "txtAuthor", "txtBlobDate", "txtItem"}
                                                                                       asShown.Add(OdmaUser.Find(oForm, sName).Text)
                                                                                   Next
                                                                                   asShown.Add(CStr(OdmaUser.Find(oForm, "lblDornenoWebLink").Tag))
                                                                                   OdmaUser.Find(oForm, "txtSubject").Text = "Budget 2027, final"
                                                                                   CType(OdmaUser.Find(oForm, "chkHideDocument"), CheckBox).Checked = True
                                                                                   OdmaUser.Click(oForm, "btnOk")
                                                                               End Sub)
        ' The form is opened from the ODMA id that Dorneno2Odma builds for the stored key.
        m_oOdma.EditAttributes(mdlGlobal.Dorneno2Odma("T9ATTR", "", ".docx", Nothing), 0)
        Assert.True(oSteps.Done)
        ' The link tag is the server URL plus item.aspx with the item key as its i parameter.
        Assert.Equal(New String() {"Budget 2027", "piet", "2026-11-02", "REPORTS", OdmaUser.ServerUrl & "/item.aspx?i=T9ATTR"}, asShown.ToArray())
        Assert.Equal("Budget 2027, final", CStr(OdmaUser.StoredFile("T9ATTR").Element("SUBJECT")))
        ' Ticking the hide box shows up as 1 in the server's GetItemVisible for the item; the
        ' read-only case below stays at 0.
        Assert.Equal("1", Environment.ServerObject.GetItemVisible("T9ATTR"))
    End Sub

    <Fact>
    Public Sub AttributesOfAReadOnlyDocumentChangeNothing()
        ' The last argument True makes this file read-only, and the same user steps must then
        ' leave subject and visibility as they were.
        OdmaUser.StoreFile("T9READ", "REPORTS", "Minutes.docx", "Minutes", True)
        Dim bReadOnly As Boolean
        Dim oSteps As OdmaUser = New OdmaUser().Upon("frmFileAttributes", Sub(oForm)
                                                                                   ' ReadOnly is read before the edit, so it reflects
                                                                                   ' the state the form set when it opened.
                                                                                   bReadOnly = CType(OdmaUser.Find(oForm, "txtSubject"), TextBox).ReadOnly
                                                                                   OdmaUser.Find(oForm, "txtSubject").Text = "Changed"
                                                                                   CType(OdmaUser.Find(oForm, "chkHideDocument"), CheckBox).Checked = True
                                                                                   OdmaUser.Click(oForm, "btnOk")
                                                                               End Sub)
        ' This path uses ShowAttributes rather than EditAttributes. OK is still clicked, and the
        ' asserts below show that nothing was written.
        m_oOdma.ShowAttributes(mdlGlobal.Dorneno2Odma("T9READ", "", ".docx", Nothing), 0)
        Assert.True(oSteps.Done)
        Assert.True(bReadOnly)
        Assert.Equal("Minutes", CStr(OdmaUser.StoredFile("T9READ").Element("SUBJECT")))
        ' Visibility stays 0 even though the hide box was ticked.
        Assert.Equal("0", Environment.ServerObject.GetItemVisible("T9READ"))
    End Sub

    ' ---- PDF link ----

    <Fact>
    Public Sub SelectingAPdfRenditionShowsTheLinkToItsWebPage()
        ' Two item records go straight into the store's records folder: a document under MAILS,
        ' and a BLOB whose parent is that document. This makes the PDF a rendition of the
        ' document.
        Dim sRecords As String = Path.Combine(OdmaUser.Store, "records")
        Directory.CreateDirectory(sRecords)
        File.WriteAllText(Path.Combine(sRecords, "T9PDFDOC.xml"), "<ITEM><ITEM_KEY>T9PDFDOC</ITEM_KEY><IT_PARENT_KEY>MAILS</IT_PARENT_KEY>" &
                          "<ITEMTYPE_KEY>DOCUMENT</ITEMTYPE_KEY><SUBJECT1>Signed contract</SUBJECT1></ITEM>")
        File.WriteAllText(Path.Combine(sRecords, "T9PDF.xml"), "<ITEM><ITEM_KEY>T9PDF</ITEM_KEY><IT_PARENT_KEY>T9PDFDOC</IT_PARENT_KEY>" &
                          "<ITEMTYPE_KEY>BLOB</ITEMTYPE_KEY><SUBJECT2>contract</SUBJECT2></ITEM>")
        ' The PDF file itself is read-only and stored under the BLOB record's key.
        OdmaUser.StoreFile("T9PDF", "T9PDFDOC", "contract.pdf", "Signed contract", True)
        Dim sUrl As String = Nothing
        Dim sTitle As String = Nothing
        ' The wizard shows frmSelectFile three times in a row. The Upon calls are chained in that
        ' order: Next on the first page, then choosing MAILS among the root nodes by Tag, then
        ' ticking the document.
        Dim oNext As Action(Of Form) = Sub(oForm) OdmaUser.Click(oForm, "btnNext")
        Dim oSteps As OdmaUser = New OdmaUser().Upon("frmSelectFile", oNext).Upon("frmSelectFile", Sub(oForm)
                                                                                                         Dim tvBooks As TreeView = CType(OdmaUser.Find(oForm, "tvBooks"), TreeView)
                                                                                                         For Each oNode As TreeNode In tvBooks.Nodes
                                                                                                             If CStr(oNode.Tag) = "MAILS" Then tvBooks.SelectedNode = oNode
                                                                                                         Next
                                                                                                         oNext(oForm)
                                                                                                     End Sub) _
            .Upon("frmSelectFile", Sub(oForm)
                                       ' The title is read on the third page, where the documents
                                       ' of the chosen book are listed.
                                       sTitle = OdmaUser.Find(oForm, "lblTitle").Text
                                       ' Ticking the document row, not the PDF, still leads to the
                                       ' PDF: both the link box and the returned id carry T9PDF.
                                       RelItemGrid.Tick(Grid(oForm), "T9PDFDOC")
                                       oNext(oForm)
                                   End Sub) _
            .Upon("LinkMessageBox", Sub(oForm)
                                        sUrl = CType(oForm, LinkMessageBox).WebURL
                                        OdmaUser.Click(oForm, "btn_ok")
                                    End Sub)
        Dim iReturn As Integer
        ' SelectDoc returns the ODMA id of the chosen file and sets iReturn through its ByRef
        ' first argument.
        Dim sId As String = m_oOdma.SelectDoc(iReturn, 0, 0)
        Assert.True(oSteps.Done)
        Assert.Equal("Choose the document", sTitle)
        Assert.Equal(OdmaUser.ServerUrl & "/item.aspx?i=T9PDF", sUrl)
        Assert.Equal(2, iReturn)
        Assert.Equal("T9PDF", mdlGlobal.Odma2Dorneno(sId))
    End Sub

    ' ---- related items and the sub-level search ----

    ''' <summary>The related-item pick as a form field's button opens it; ACT works on it, then OK.</summary>
    Private Function PickRelatedItems(ByVal sField As String, ByVal oAct As Action(Of Form), Optional ByVal bMaxOne As Boolean = False) As frmSelectRelItem
        ' The dialog is built the way a form field's button builds it, with server, user and field
        ' name. MaxOneSelection decides whether a second tick replaces the first.
        Dim oPick As New frmSelectRelItem With {.Server = Environment.ServerObject, .User = Environment.User, .Field = sField, .MaxOneSelection = bMaxOne}
        ' oAct works on the open dialog and OK always follows, so every caller's reads happen
        ' while the dialog is still showing.
        Dim oSteps As OdmaUser = New OdmaUser().Upon("frmSelectRelItem", Sub(oForm)
                                                                                  oAct(oForm)
                                                                                  OdmaUser.Click(oForm, "btnOK")
                                                                              End Sub)
        ' ShowDialog blocks until the handler's OK click, then returns OK.
        Assert.Equal(DialogResult.OK, oPick.ShowDialog())
        Assert.True(oSteps.Done)
        ' The closed dialog is returned so callers can check Selection and SelectedBookKey.
        Return oPick
    End Function

    <Fact>
    Public Sub RelatedItemPickListsTheFilteredRowsAndReturnsTheTickedOne()
        Dim asListed As New List(Of String)
        Dim sLinked As String = Nothing
        ' The COMPANY field opens on RELATIONS. Rows are collected unfiltered, then under a date
        ' filter, then under a company filter, with | between the three lists.
        Dim oPick As frmSelectRelItem = PickRelatedItems("COMPANY", Sub(oForm)
                                                                        asListed.AddRange(RelItemGrid.Rows(Grid(oForm)))
                                                                        ' The date filter keeps only ADR1. An empty text
                                                                        ' clears that filter again before the company filter
                                                                        ' is set, otherwise both would apply.
                                                                        RelItemGrid.Filter(Grid(oForm), "DATE2", "<1-1-2020")
                                                                        asListed.Add("|")
                                                                        asListed.AddRange(RelItemGrid.Rows(Grid(oForm)))
                                                                        RelItemGrid.Filter(Grid(oForm), "DATE2", "")
                                                                        RelItemGrid.Filter(Grid(oForm), "COMPANY", "bak")
                                                                        asListed.Add("|")
                                                                        asListed.AddRange(RelItemGrid.Rows(Grid(oForm)))
                                                                        RelItemGrid.Tick(Grid(oForm), "ADR2")
                                                                        sLinked = OdmaUser.Find(oForm, "lblSelected").Text
                                                                    End Sub)
        Assert.Equal(New String() {"ADR1", "ADR2", "|", "ADR1", "|", "ADR2"}, asListed.ToArray())
        Assert.Equal("RELATIONS", oPick.SelectedBookKey)
        ' Selection holds the key of the ticked row, and SelectedBookKey the book it came from.
        Assert.Equal(New Object() {"ADR2"}, oPick.Selection.ToArray())
        ' The label starts with the count of linked items, 1 here.
        Assert.StartsWith("1 ", sLinked)
    End Sub

    <Fact>
    Public Sub ALargeBookListsNothingUntilAFilterOfThreeCharactersAndAnEmptyResultIsNoError()
        Dim asListed As New List(Of String)
        Dim oSteps As New OdmaUser
        ' An OK answer is queued for the message box a short filter raises, and the text shown is
        ' recorded in Messages.
        oSteps.Answer(DialogResult.OK)
        Dim oPick As frmSelectRelItem = PickRelatedItems("TEXT2", Sub(oForm)
                                                                      ' The book behind TEXT2 is large enough that the
                                                                      ' grid opens empty.
                                                                      asListed.Add(RelItemGrid.Rows(Grid(oForm)).Count.ToString())
                                                                      ' Two characters are too few. The grid stays empty,
                                                                      ' and FilterTooShort is shown exactly once, as the
                                                                      ' Messages assert below checks.
                                                                      RelItemGrid.Filter(Grid(oForm), "SUBJECT1", "ha")
                                                                      ' DoEvents lets the pending filter work and its
                                                                      ' message box run before the rows are counted.
                                                                      Application.DoEvents()
                                                                      asListed.Add(RelItemGrid.Rows(Grid(oForm)).Count.ToString())
                                                                      ' Three characters that match nothing give zero rows
                                                                      ' and no second message.
                                                                      RelItemGrid.Filter(Grid(oForm), "SUBJECT1", "zzz")
                                                                      asListed.Add(RelItemGrid.Rows(Grid(oForm)).Count.ToString())
                                                                      RelItemGrid.Filter(Grid(oForm), "SUBJECT1", "harb")
                                                                      asListed.AddRange(RelItemGrid.Rows(Grid(oForm)))
                                                                  End Sub)
        Assert.Equal(New String() {"0", "0", "0", "FLD1"}, asListed.ToArray())
        Assert.Equal(New String() {mdlGlobal.LoadString("FilterTooShort")}, oSteps.Messages.ToArray())
        ' TEXT2 looks its items up in PROJECTS, where the four-character filter finds FLD1.
        Assert.Equal("PROJECTS", oPick.SelectedBookKey)
    End Sub

    <Fact>
    Public Sub AddressesAndContactsListTheContactsOfTheCompanyFilteredFromThreeCharacters()
        Dim asListed As New List(Of String)
        Dim oSteps As New OdmaUser
        ' One OK answer again, this time for the address lookup's message.
        oSteps.Answer(DialogResult.OK)
        Dim oPick As frmSelectRelItem = PickRelatedItems("COMPANY", Sub(oForm)
                                                                        Dim chkAddressContact As CheckBox = CType(OdmaUser.Find(oForm, "chkAddressContact"), CheckBox)
                                                                        ' With addresses and contacts on, the grid lists
                                                                        ' contacts of the matching companies instead of the
                                                                        ' companies.
                                                                        chkAddressContact.Checked = True
                                                                        ' Two characters are too few here as well, but in
                                                                        ' this mode the message is ADDRESSLOOKUPERROR with
                                                                        ' %1 replaced by the field caption.
                                                                        RelItemGrid.Filter(Grid(oForm), "COMPANY", "ac")
                                                                        Application.DoEvents()
                                                                        asListed.Add(RelItemGrid.Rows(Grid(oForm)).Count.ToString())
                                                                        RelItemGrid.Filter(Grid(oForm), "COMPANY", "acm")
                                                                        asListed.AddRange(RelItemGrid.Rows(Grid(oForm)))
                                                                        RelItemGrid.Tick(Grid(oForm), "CON2")
                                                                        chkAddressContact.Checked = False ' the choice is kept for the next pick
                                                                    End Sub)
        ' Three characters list both contacts of the matching company.
        Assert.Equal(New String() {"0", "CON1", "CON2"}, asListed.ToArray())
        Assert.Equal(New String() {mdlGlobal.LoadString("ADDRESSLOOKUPERROR").Replace("%1", "Company")}, oSteps.Messages.ToArray())
        ' A contact pick comes back as the contact key and its company's key joined by |.
        Assert.Equal(New Object() {"CON2|ADR1"}, oPick.Selection.ToArray())
    End Sub

    <Fact>
    Public Sub WithOneSelectionTickingASecondRowReplacesTheFirst()
        Dim oPick As frmSelectRelItem = PickRelatedItems("COMPANY", Sub(oForm)
                                                                        ' With MaxOneSelection set, the tick on ADR2 clears
                                                                        ' ADR1, so one key remains.
                                                                        RelItemGrid.Tick(Grid(oForm), "ADR1")
                                                                        RelItemGrid.Tick(Grid(oForm), "ADR2")
                                                                    End Sub, True)
        Assert.Equal(New Object() {"ADR2"}, oPick.Selection.ToArray())
    End Sub

    <Fact>
    Public Sub UntickingARowTakesItOutOfTheLinkedItems()
        Dim asRows As New List(Of String)
        Dim oPick As frmSelectRelItem = PickRelatedItems("COMPANY", Sub(oForm)
                                                                        RelItemGrid.Tick(Grid(oForm), "ADR1")
                                                                        RelItemGrid.Tick(Grid(oForm), "ADR2")
                                                                        ' A second tick on ADR1 unticks it; both Selection
                                                                        ' and the control's SelectedItems table must drop
                                                                        ' it.
                                                                        RelItemGrid.Tick(Grid(oForm), "ADR1")
                                                                        ' The keys are trimmed before comparing, so any
                                                                        ' padding in the ITEM_KEY column does not matter.
                                                                        For Each oRow As DataRow In CType(OdmaUser.Find(oForm, "oSelectRelItem"), SelectRelItemControl).SelectedItems.Tables(0).Rows
                                                                            asRows.Add(CStr(oRow("ITEM_KEY")).Trim())
                                                                        Next
                                                                    End Sub)
        Assert.Equal(New Object() {"ADR2"}, oPick.Selection.ToArray())
        Assert.Equal(New String() {"ADR2"}, asRows.ToArray())
    End Sub

    <Fact>
    Public Sub SubLevelSearchReturnsThePathOfTheSubBookPicked()
        Dim asListed As New List(Of String)
        ' No field or user is set; the root book to search makes the grid list the books below ORG
        ' at every depth, as ORG_SALES_NORTH under ORG_SALES shows.
        Dim oSearch As New frmSelectRelItem With {.MaxOneSelection = True, .Server = Environment.ServerObject}
        oSearch.Text = mdlGlobal.LoadString("SELECT_SUB_LEVEL")
        oSearch.HierarchicalRootBookToSearch = "ORG"
        Dim oSteps As OdmaUser = New OdmaUser().Upon("frmSelectRelItem", Sub(oForm)
                                                                                  asListed.AddRange(RelItemGrid.Rows(Grid(oForm)))
                                                                                  ' Filtering the book names on north keeps only the
                                                                                  ' nested book.
                                                                                  RelItemGrid.Filter(Grid(oForm), "BOOKNAME", "north")
                                                                                  asListed.Add("|")
                                                                                  asListed.AddRange(RelItemGrid.Rows(Grid(oForm)))
                                                                                  RelItemGrid.Tick(Grid(oForm), "ORG_SALES_NORTH")
                                                                                  OdmaUser.Click(oForm, "btnOK")
                                                                              End Sub)
        Assert.Equal(DialogResult.OK, oSearch.ShowDialog())
        Assert.True(oSteps.Done)
        Assert.Equal(New String() {"ORG_SALES", "ORG_SALES_NORTH", "ORG_SUPPORT", "|", "ORG_SALES_NORTH"}, asListed.ToArray())
        ' The result is the path from the root down to the book picked, each level joined by |.
        Assert.Equal("ORG|ORG_SALES|ORG_SALES_NORTH", oSearch.SelectedHierarchicalBookPath)
    End Sub

    ' ---- the save wizard's metadata form: e-mail picks and the postcode lookup ----

    ''' <summary>Save as into the Mails book up to its form (the steps go on from there).</summary>
    Private Sub SaveAsUpToTheForm(ByVal oSteps As OdmaUser)
        ' Save as shows frmSaveFile three times: Next twice, then MAILS is chosen among the root
        ' nodes and Next again. Each caller chains the steps for the metadata form that opens
        ' after that.
        Dim oNext As Action(Of Form) = Sub(oForm) OdmaUser.Click(oForm, "btnNext")
        oSteps.Upon("frmSaveFile", oNext).Upon("frmSaveFile", oNext).Upon("frmSaveFile", Sub(oForm)
                                                                                            Dim tvBooks As TreeView = CType(OdmaUser.Find(oForm, "tvBooks"), TreeView)
                                                                                            For Each oNode As TreeNode In tvBooks.Nodes
                                                                                                If CStr(oNode.Tag) = "MAILS" Then tvBooks.SelectedNode = oNode
                                                                                            Next
                                                                                            oNext(oForm)
                                                                                        End Sub)
    End Sub

    ''' <summary>
    ''' Each form field is a control named FormField plus the field name, and its text sits in an
    ''' inner txtField box.
    ''' </summary>
    Private Shared Function Field(ByVal oForm As Form, ByVal sField As String) As Control
        Return OdmaUser.Find(OdmaUser.Find(oForm, "FormField" & sField), "txtField")
    End Function

    <Fact>
    Public Sub SavingAMailOfTwoContactsOffersThemAndTheChosenOneFillsTheForm()
        Dim asOffered As New List(Of String)
        Dim asFilled As New List(Of String)
        Dim sHeading As String = Nothing
        Dim oSteps As New OdmaUser
        SaveAsUpToTheForm(oSteps)
        oSteps.Upon("frmMultiSelect", Sub(oForm)
                                          sHeading = OdmaUser.Find(oForm, "lblHeading").Text
                                          Dim oList As CheckedListBox = CType(OdmaUser.Find(oForm, "chklstItems"), CheckedListBox)
                                          For i As Integer = 0 To oList.Items.Count - 1
                                              ' Each item's Key is read through reflection on its
                                              ' own type, and the item whose key is CON2 gets
                                              ' checked.
                                              asOffered.Add(CStr(oList.Items(i).GetType().GetProperty("Key").GetValue(oList.Items(i))))
                                              If asOffered(i) = "CON2" Then oList.SetItemChecked(i, True)
                                          Next
                                          OdmaUser.Click(oForm, "cmdOk")
                                      End Sub) _
              .Upon("frmSaveFile", Sub(oForm)
                                       For Each sField As String In New String() {"COMPANY", "SURNAME", "MAILCITY"}
                                           asFilled.Add(Field(oForm, sField).Text)
                                       Next
                                       OdmaUser.Click(oForm, "btnCancel")
                                   End Sub)
        Dim oMail As New Xml.XmlDocument
        oMail.LoadXml("<OutlookItem Type='Mail'><SUBJECT1>Offer</SUBJECT1><EMAIL1>Acme Sales &lt;info@acme.example&gt;</EMAIL1><FOLDERNAME>INBOX</FOLDERNAME></OutlookItem>")
        m_oOdma.ActiveInOutlook = True
        m_oOdma.AutoGeneratedData = oMail
        Dim iReturn As Integer
        m_oOdma.SaveAs(iReturn, "", ".msg", 0)
        Assert.True(oSteps.Done)
        ' The heading names the mail's sender as written in EMAIL1, with its angle brackets
        ' unescaped.
        Assert.StartsWith("More than one of the contacts belongs to Acme Sales <info@acme.example>.", sHeading)
        Assert.Equal(New String() {"CON1", "CON2"}, asOffered.ToArray())
        ' The chosen contact fills company, surname and city on the metadata form, which the steps
        ' then cancel.
        Assert.Equal(New String() {"Acme Trading", "de Wit", "Utrecht"}, asFilled.ToArray())
        Assert.Equal(2, iReturn)
    End Sub

    <Fact>
    Public Sub ACompanyPickedAfterTwoFiltersKeepsItsKeyAndThePostcodeButtonFillsStreetAndCity()
        ' The postcode option is turned on through the settings file. It is only picked up once a
        ' new server connection is made.
        File.AppendAllText(Path.Combine(OdmaUser.Store, "settings.txt"), "PostCodeEnabled=1" & ControlChars.Lf)
        ' The new connection stays in the shared environment, so tests that run afterwards see the
        ' postcode option too.
        Environment.ServerObject = New clsServerConn(Environment.ServerObject.ServerConn) ' asks the options anew
        Dim asFilled As New List(Of String)
        Dim oSteps As New OdmaUser
        SaveAsUpToTheForm(oSteps)
        oSteps.Upon("frmSaveFile", Sub(oForm)
                                       OdmaUser.Click(OdmaUser.Find(oForm, "FormFieldCOMPANY"), "btnSelRelItem")
                                       For i As Integer = 1 To 10 ' time for a search the field may have started
                                           Application.DoEvents()
                                           Threading.Thread.Sleep(50)
                                       Next
                                       ' FieldAttributes holds the book and key of the row ticked
                                       ' after the second filter. This shows the key follows the
                                       ' last filter's rows, not the first's.
                                       asFilled.Add(CType(OdmaUser.Find(oForm, "FormFieldCOMPANY"), FormFieldControl).FieldAttributes)
                                       ' Postcode and house number are typed first. The ZIPCODE
                                       ' button then sets MAILADDRESS to street plus number and
                                       ' fills MAILCITY.
                                       Field(oForm, "ZIPCODE").Text = "3511 AB"
                                       Field(oForm, "MAILADDRESS").Text = "24"
                                       OdmaUser.Click(OdmaUser.Find(oForm, "FormFieldZIPCODE"), "btnSelRelItem")
                                       asFilled.Add(Field(oForm, "MAILADDRESS").Text)
                                       asFilled.Add(Field(oForm, "MAILCITY").Text)
                                       OdmaUser.Click(oForm, "btnCancel")
                                   End Sub) _
              .Upon("frmSelectRelItem", Sub(oForm)
                                            RelItemGrid.Filter(Grid(oForm), "COMPANY", "bak")
                                            RelItemGrid.Filter(Grid(oForm), "COMPANY", "acme")
                                            RelItemGrid.Tick(Grid(oForm), "ADR1")
                                            OdmaUser.Click(oForm, "btnOK")
                                        End Sub)
        Dim iReturn As Integer
        m_oOdma.SaveAs(iReturn, "", ".txt", 0)
        Assert.True(oSteps.Done)
        Assert.Equal(New String() {" BOOKKEYS='RELATIONS' KEY='ADR1'", "Oudegracht 24", "Utrecht"}, asFilled.ToArray())
    End Sub

    <Fact>
    Public Sub TypingInTheCompanyBoxListsTheMatchingCompanyAndThePickKeepsItsKey()
        Dim asSeen As New List(Of String)
        Dim oSteps As New OdmaUser
        SaveAsUpToTheForm(oSteps)
        oSteps.Upon("frmSaveFile", Sub(oForm)
                                       Field(oForm, "SUBJECT1").Text = "Order"
                                       Dim lstCombo As ListBox = CType(OdmaUser.Find(oForm, "lstFormCombo"), ListBox)
                                       Dim txtCompany As Control = Field(oForm, "COMPANY")
                                       txtCompany.Focus() ' entering the box fills its list
                                       ' The helper appends the typed text, then waits up to 100
                                       ' rounds of 50 ms, about five seconds, until the list is
                                       ' visible with the expected entry highlighted.
                                       Dim Search = Sub(sTyped As String, sFound As String)
                                                        txtCompany.Text &= sTyped
                                                        For i As Integer = 1 To 100
                                                            If lstCombo.Visible AndAlso lstCombo.GetItemText(lstCombo.SelectedItem) = sFound Then Exit For
                                                            Application.DoEvents()
                                                            Threading.Thread.Sleep(50)
                                                        Next
                                                    End Sub
                                       Search("acm", "Acme Trading")
                                       asSeen.Add(String.Join("|", lstCombo.Items.Cast(Of Object)().Select(Function(o) lstCombo.GetItemText(o))))
                                       asSeen.Add(lstCombo.GetItemText(lstCombo.SelectedItem))
                                       ' A ';' (the key Mono gives for it) takes the highlighted company and starts a second one.
                                       OdmaUser.Raise(txtCompany, "OnKeyDown", New KeyEventArgs(Keys.OemSemicolon))
                                       ' The semicolon goes into the text between the raised
                                       ' KeyDown and KeyUp, in the order real typing produces.
                                       txtCompany.Text &= ";"
                                       OdmaUser.Raise(txtCompany, "OnKeyUp", New KeyEventArgs(Keys.OemSemicolon))
                                       asSeen.Add(txtCompany.Text)
                                       ' A company typed rather than picked from a book leaves
                                       ' BOOKKEYS empty but still carries the key.
                                       asSeen.Add(CType(OdmaUser.Find(oForm, "FormFieldCOMPANY"), FormFieldControl).FieldAttributes)
                                       Search("bak", "Bakker Bouw")
                                       ' Clicking the list takes the highlighted second company.
                                       ' Afterwards the box holds only that name, and the stored
                                       ' key becomes ADR2.
                                       OdmaUser.Raise(lstCombo, "OnClick", EventArgs.Empty)
                                       asSeen.Add(txtCompany.Text)
                                       ' On this last page the Next button finishes, so SaveAs
                                       ' stores the item.
                                       OdmaUser.Click(oForm, "btnNext") ' Finish
                                   End Sub)
        Dim iReturn As Integer
        Dim sId As String = m_oOdma.SaveAs(iReturn, "", ".txt", 0)
        Assert.True(oSteps.Done)
        Assert.Equal(New String() {"Acme Trading|Bakker Bouw", "Acme Trading", "Acme Trading;", " BOOKKEYS='' KEY='ADR1'", "Bakker Bouw"}, asSeen.ToArray())
        ' The saved item's parent record holds the COMPANY element, and its KEY attribute is ADR2,
        ' from the company clicked last.
        Dim xCompany As Xml.Linq.XElement = OdmaUser.Record(CStr(OdmaUser.Record(mdlGlobal.Odma2Dorneno(sId)).Element("IT_PARENT_KEY"))).Element("COMPANY")
        Assert.Equal("ADR2", CStr(xCompany.Attribute("KEY")))
        ' The list the client cached, in its temporary folder (the working folder when none is set).
        Dim sTempPath As String = JoinNow.Common.ActiveEnvironment.DornenoConfig(JoinNow.RegSettingKey.TempPath)
        ' The cached RELATIONS address list this test caused is deleted, so later tests don't find
        ' it.
        For Each sCached As String In Directory.GetFiles(If(sTempPath = "", ".", sTempPath), "DD_*_RELATIONS_ADDRESS.xml")
            File.Delete(sCached)
        Next
    End Sub

    <Fact>
    Public Sub PostcodeSearchTextNeedsFourDigitsTwoLettersAndANumberOnTheRightSide()
        ' The postcode search needs only a form with a server.
        Dim oForm As New FormControl With {.Server = Environment.ServerObject}
        ' Letters before digits, or a postcode without a house number, give wrongpostalcode. A
        ' well-formed text with an unknown number gives postalcodenotfound instead.
        Assert.Equal(mdlGlobal.LoadString("wrongpostalcode"), oForm.DoPostalCodeSearch("AB3511"))
        Assert.Equal(mdlGlobal.LoadString("wrongpostalcode"), oForm.DoPostalCodeSearch("3511AB"))
        Assert.Equal(mdlGlobal.LoadString("postalcodenotfound"), oForm.DoPostalCodeSearch("3511AB25"))
        ' A match comes back as field=value pairs, each ended by |, with the postcode spaced and
        ' the street joined to the number.
        Assert.Equal("ZIPCODE=3511 AB|MAILADDRESS=Oudegracht 40|MAILCITY=Utrecht|", oForm.DoPostalCodeSearch("3511AB40"))
    End Sub

    <Fact>
    Public Sub BackspaceInAMiddleValueDropsOnlyItsKey()
        ' Each pass sets the text and inserts the key ADR plus the count of its parts, so the
        ' three values get ADR1, ADR2 and ADR3 in order.
        Dim oField As New FormFieldControl With {.Server = Environment.ServerObject}
        Dim txtField As Control = OdmaUser.Find(oField, "txtField")
        For Each sValue As String In {"Acme", "Acme;Bakker", "Acme;Bakker;Claes"}
            txtField.Text = sValue
            oField.InsertTableValue("ADR" & sValue.Split(";"c).Length)
        Next
        ' Backspace with the cursor at the end of the middle value drops only that value's key,
        ' leaving the first and third.
        oField.CheckTableValue(Keys.Back, "Acme;Bakker".Length)
        ' m_sTableValue is private, so it is read through reflection.
        Assert.Equal("ADR1;ADR3", GetType(FormFieldControl).GetField("m_sTableValue", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(oField))
    End Sub

    ' ---- the e-mail pick's selection ----

    Private Shared Function RelatedNodes(ByVal sXml As String, ByVal sType As String) As Xml.XmlNodeList
        ' The XML is parsed and every element with the tag given is returned, at any depth.
        Dim oDoc As New Xml.XmlDocument
        oDoc.LoadXml(sXml)
        Return oDoc.GetElementsByTagName(sType)
    End Function

    <Fact>
    Public Sub EmailPickChecksASingleItemAndGivesTheAddressesOfTheContactsChecked()
        Dim oSingle As New frmMultiSelect
        ' A single address returns False from SetList and is already checked; SelectedItems with
        ' an empty type gives its key.
        Assert.False(oSingle.SetList(RelatedNodes("<R><ADDRESS ADDRESSKEY='A1' ADDRESSVAL='Acme' /></R>", "ADDRESS"), "ADDRESS"))
        Assert.Equal(New Object() {"A1"}, oSingle.SelectedItems("").ToArray())

        Dim oPick As New frmMultiSelect
        ' Contacts under two addresses return True; C1 appears under both but is listed once.
        Assert.True(oPick.SetList(RelatedNodes("<R><ADDRESS ADDRESSKEY='A1'><CONTACT CONTACTKEY='C1' CONTACTVAL='Jansen' /><CONTACT CONTACTKEY='C2' CONTACTVAL='de Wit' /></ADDRESS>" &
                                               "<ADDRESS ADDRESSKEY='A2'><CONTACT CONTACTKEY='C3' CONTACTVAL='Bakker' /><CONTACT CONTACTKEY='C1' CONTACTVAL='Jansen' /></ADDRESS></R>", "CONTACT"), "CONTACT"))
        Dim oList As CheckedListBox = CType(OdmaUser.Find(oPick, "chklstItems"), CheckedListBox)
        Assert.Equal(3, oList.Items.Count) ' C1 only once
        ' Checking the third item picks C3. Asking SelectedItems for ADDRESS gives A2, the address
        ' it sits under.
        oList.SetItemChecked(2, True)
        Assert.Equal(New Object() {"C3"}, oPick.SelectedItems("").ToArray())
        Assert.Equal(New Object() {"A2"}, oPick.SelectedItems("ADDRESS").ToArray())
    End Sub

    ' ---- filter and list controls ----

    ''' <summary>A form as the controls expect their parent: it has the Environment and the User.</summary>
    Public Class ControlsForm
        Inherits Form
        ''' <summary>
        ''' The controls look for Environment and User on their parent form; both read the current
        ''' environment anew on each call.
        ''' </summary>
        Public ReadOnly Property Environment() As clsEnvironment
            Get
                Return mdlGlobal.CurrentEnvironment
            End Get
        End Property
        Public ReadOnly Property User() As clsUser
            Get
                Return mdlGlobal.CurrentEnvironment.User
            End Get
        End Property
        Public ReadOnly Filter As New FilterControl With {.Dock = DockStyle.Top, .Height = 150}
        Public ReadOnly List As New FenbeTra.ListControl With {.Dock = DockStyle.Fill}
        ' Shows the fields of the book and all its items.
        Public Sub New(ByVal sBookKey As String)
            ' The list is added before the filter. WinForms docks the last control added first, so
            ' the filter takes its top strip and the list fills what is left.
            Controls.Add(List)
            Controls.Add(Filter)
            Show()
            ' Setting BookKey gives the filter its fields and item profile, and the list takes
            ' that profile before its data arrives.
            Filter.BookKey = sBookKey
            List.ItemProfile = Filter.ItemProfile
            ' Every item of the book is listed at first.
            List.DataSource = Items("IT_PARENT_KEY = '" & sBookKey & "'")
        End Sub
        Public Function Items(ByVal sCondition As String) As System.Data.DataSet
            ' The columns are ITEM_KEY plus the fields the filter offers, so the list gets every
            ' column it shows.
            Return Environment.ServerObject.GetListItems("ITEM_KEY, " & Filter.GetFields(""), sCondition, "", False)
        End Function
    End Class

    Private Shared Function FilterField(ByVal oForm As ControlsForm, ByVal sField As String, ByVal sText As String) As FilterFieldControl
        ' The helper finds the filter row of the field, ticks it and types the text. It returns
        ' Nothing if the book has no such field.
        For Each oField As FilterFieldControl In OdmaUser.Find(oForm.Filter, "pnlControls").Controls
            If oField.FieldName = sField Then
                CType(OdmaUser.Find(oField, "chkFilter"), CheckBox).Checked = True
                OdmaUser.Find(oField, "txtFilter").Text = sText
                Return oField
            End If
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub FilterControlBuildsTheConditionOfTheValuesTypedAndListControlShowsTheItemsAndTheOnePicked()
        Dim oForm As New ControlsForm("RELATIONS")
        FilterField(oForm, "COMPANY", "acme")
        FilterField(oForm, "NUM2", ">=10")
        ' Ticked rows are joined with AND: text as an upper-cased LIKE, numbers with their
        ' operator kept.
        Dim sFilter As String = oForm.Filter.GetFilter("")
        Assert.Equal("COMPANY LIKE '%ACME%' AND NUM2 >=10", sFilter)
        Dim asPicked As New List(Of String)
        AddHandler oForm.List.SelectedItemChanged, Sub(sKey) asPicked.Add(sKey)
        ' The list is reloaded with the filter's condition appended to the book condition, which
        ' leaves one row.
        oForm.List.DataSource = oForm.Items("IT_PARENT_KEY = 'RELATIONS' AND " & sFilter)
        ' SelectSingleRow raises SelectedItemChanged with the key of that row.
        oForm.List.SelectSingleRow()
        Assert.Equal(New String() {"ADR1"}, asPicked.ToArray())
        oForm.Close()
    End Sub

    <Fact>
    Public Sub FilterControlMarksAnInvalidNumberWithItsValueAndField()
        Dim oForm As New ControlsForm("RELATIONS")
        Dim oField As FilterFieldControl = FilterField(oForm, "NUM2", "many")
        ' An invalid number gives INVALID, the text typed, then | and the caption of the row's
        ' check box, which names the field.
        Assert.Equal("INVALID many|" & OdmaUser.Find(oField, "chkFilter").Text, oForm.Filter.GetFilter(""))
        oForm.Close()
    End Sub
End Class
