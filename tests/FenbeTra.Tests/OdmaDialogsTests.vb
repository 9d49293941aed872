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

    Private ReadOnly m_oOdma As DornenoOdmaClass

    Public Sub New()
        Assert.NotNull(DialogSteps.Store) ' the settings before the first environment is read
        m_oOdma = New DornenoOdmaClass
        If DornenoOdmaClass.User Is Nothing Then
            Dim oSteps As DialogSteps = New DialogSteps().Upon("frmLogin", Sub(oForm)
                                                                              DialogSteps.Find(oForm, "cmbUserName").Text = "anna"
                                                                              DialogSteps.Find(oForm, "txtPassWord").Text = "welcome1"
                                                                              DialogSteps.Click(oForm, "btnLogin")
                                                                          End Sub)
            m_oOdma.DoLogin(0)
            Assert.True(oSteps.Done)
        End If
    End Sub

    Private Shared ReadOnly Property Environment() As clsEnvironment
        Get
            Return mdlGlobal.CurrentEnvironment
        End Get
    End Property

    Private Shared Function Grid(ByVal oForm As Control) As Object
        Return DialogSteps.Find(oForm, "dgrRelItems")
    End Function

    ' ---- attributes ----

    <Fact>
    Public Sub EditAttributesShowsTheStoredValuesAndOkStoresSubjectAndVisibility()
        DialogSteps.StoreFile("T9ATTR", "REPORTS", "Budget.docx", "Budget 2027", False)
        Dim asShown As New List(Of String)
        Dim oSteps As DialogSteps = New DialogSteps().Upon("frmFileAttributes", Sub(oForm)
                                                                                   For Each sName As String In New String() {"txtSubject", "txtAuthor", "txtBlobDate", "txtItem"}
                                                                                       asShown.Add(DialogSteps.Find(oForm, sName).Text)
                                                                                   Next
                                                                                   asShown.Add(CStr(DialogSteps.Find(oForm, "lblDornenoWebLink").Tag))
                                                                                   DialogSteps.Find(oForm, "txtSubject").Text = "Budget 2027, final"
                                                                                   CType(DialogSteps.Find(oForm, "chkHideDocument"), CheckBox).Checked = True
                                                                                   DialogSteps.Click(oForm, "btnOk")
                                                                               End Sub)
        m_oOdma.EditAttributes(mdlGlobal.Dorneno2Odma("T9ATTR", "", ".docx", Nothing), 0)
        Assert.True(oSteps.Done)
        Assert.Equal(New String() {"Budget 2027", "piet", "2026-11-02", "REPORTS", DialogSteps.ServerUrl & "/item.aspx?i=T9ATTR"}, asShown.ToArray())
        Assert.Equal("Budget 2027, final", CStr(DialogSteps.StoredFile("T9ATTR").Element("SUBJECT")))
        Assert.Equal("1", Environment.ServerObject.GetItemVisible("T9ATTR"))
    End Sub

    <Fact>
    Public Sub AttributesOfAReadOnlyDocumentChangeNothing()
        DialogSteps.StoreFile("T9READ", "REPORTS", "Minutes.docx", "Minutes", True)
        Dim bReadOnly As Boolean
        Dim oSteps As DialogSteps = New DialogSteps().Upon("frmFileAttributes", Sub(oForm)
                                                                                   bReadOnly = CType(DialogSteps.Find(oForm, "txtSubject"), TextBox).ReadOnly
                                                                                   DialogSteps.Find(oForm, "txtSubject").Text = "Changed"
                                                                                   CType(DialogSteps.Find(oForm, "chkHideDocument"), CheckBox).Checked = True
                                                                                   DialogSteps.Click(oForm, "btnOk")
                                                                               End Sub)
        m_oOdma.ShowAttributes(mdlGlobal.Dorneno2Odma("T9READ", "", ".docx", Nothing), 0)
        Assert.True(oSteps.Done)
        Assert.True(bReadOnly)
        Assert.Equal("Minutes", CStr(DialogSteps.StoredFile("T9READ").Element("SUBJECT")))
        Assert.Equal("0", Environment.ServerObject.GetItemVisible("T9READ"))
    End Sub

    ' ---- PDF link ----

    <Fact>
    Public Sub SelectingAPdfRenditionShowsTheLinkToItsWebPage()
        Dim sRecords As String = Path.Combine(DialogSteps.Store, "records")
        Directory.CreateDirectory(sRecords)
        File.WriteAllText(Path.Combine(sRecords, "T9PDFDOC.xml"), "<ITEM><ITEM_KEY>T9PDFDOC</ITEM_KEY><IT_PARENT_KEY>MAILS</IT_PARENT_KEY>" &
                          "<ITEMTYPE_KEY>DOCUMENT</ITEMTYPE_KEY><SUBJECT1>Signed contract</SUBJECT1></ITEM>")
        DialogSteps.StoreFile("T9PDF", "T9PDFDOC", "contract.pdf", "Signed contract", True)
        Dim sUrl As String = Nothing
        Dim oNext As Action(Of Form) = Sub(oForm) DialogSteps.Click(oForm, "btnNext")
        Dim oSteps As DialogSteps = New DialogSteps().Upon("frmSelectFile", oNext).Upon("frmSelectFile", Sub(oForm)
                                                                                                         Dim tvBooks As TreeView = CType(DialogSteps.Find(oForm, "tvBooks"), TreeView)
                                                                                                         For Each oNode As TreeNode In tvBooks.Nodes
                                                                                                             If CStr(oNode.Tag) = "MAILS" Then tvBooks.SelectedNode = oNode
                                                                                                         Next
                                                                                                         oNext(oForm)
                                                                                                     End Sub) _
            .Upon("frmSelectFile", Sub(oForm)
                                       DialogSteps.Tick(Grid(oForm), "T9PDFDOC")
                                       oNext(oForm)
                                   End Sub) _
            .Upon("LinkMessageBox", Sub(oForm)
                                        sUrl = CType(oForm, LinkMessageBox).WebURL
                                        DialogSteps.Click(oForm, "btn_ok")
                                    End Sub)
        Dim iReturn As Integer
        Dim sId As String = m_oOdma.SelectDoc(iReturn, 0, 0)
        Assert.True(oSteps.Done)
        Assert.Equal(DialogSteps.ServerUrl & "/item.aspx?i=T9PDF", sUrl)
        Assert.Equal(2, iReturn)
        Assert.Equal("T9PDF", mdlGlobal.Odma2Dorneno(sId))
    End Sub

    ' ---- related items and the sub-level search ----

    ''' <summary>The related-item pick as a form field's button opens it; ACT works on it, then OK.</summary>
    Private Function PickRelatedItems(ByVal sField As String, ByVal oAct As Action(Of Form), Optional ByVal bMaxOne As Boolean = False) As frmSelectRelItem
        Dim oPick As New frmSelectRelItem With {.Server = Environment.ServerObject, .User = Environment.User, .Field = sField, .MaxOneSelection = bMaxOne}
        Dim oSteps As DialogSteps = New DialogSteps().Upon("frmSelectRelItem", Sub(oForm)
                                                                                  oAct(oForm)
                                                                                  DialogSteps.Click(oForm, "btnOK")
                                                                              End Sub)
        Assert.Equal(DialogResult.OK, oPick.ShowDialog())
        Assert.True(oSteps.Done)
        Return oPick
    End Function

    <Fact>
    Public Sub RelatedItemPickListsTheFilteredRowsAndReturnsTheTickedOne()
        Dim asListed As New List(Of String)
        Dim sLinked As String = Nothing
        Dim oPick As frmSelectRelItem = PickRelatedItems("COMPANY", Sub(oForm)
                                                                        asListed.AddRange(DialogSteps.Rows(Grid(oForm)))
                                                                        DialogSteps.Filter(Grid(oForm), "COMPANY", "bak")
                                                                        asListed.Add("|")
                                                                        asListed.AddRange(DialogSteps.Rows(Grid(oForm)))
                                                                        DialogSteps.Tick(Grid(oForm), "ADR2")
                                                                        sLinked = DialogSteps.Find(oForm, "lblSelected").Text
                                                                    End Sub)
        Assert.Equal(New String() {"ADR1", "ADR2", "|", "ADR2"}, asListed.ToArray())
        Assert.Equal("RELATIONS", oPick.SelectedBookKey)
        Assert.Equal(New Object() {"ADR2"}, oPick.Selection.ToArray())
        Assert.StartsWith("1 ", sLinked)
    End Sub

    <Fact>
    Public Sub ALargeBookListsNothingUntilAFilterOfThreeCharactersAndAnEmptyResultIsNoError()
        Dim asListed As New List(Of String)
        Dim oSteps As New DialogSteps
        oSteps.Answer(DialogResult.OK)
        Dim oPick As frmSelectRelItem = PickRelatedItems("TEXT2", Sub(oForm)
                                                                      asListed.Add(DialogSteps.Rows(Grid(oForm)).Count.ToString())
                                                                      DialogSteps.Filter(Grid(oForm), "SUBJECT1", "ha")
                                                                      Application.DoEvents()
                                                                      asListed.Add(DialogSteps.Rows(Grid(oForm)).Count.ToString())
                                                                      DialogSteps.Filter(Grid(oForm), "SUBJECT1", "zzz")
                                                                      asListed.Add(DialogSteps.Rows(Grid(oForm)).Count.ToString())
                                                                      DialogSteps.Filter(Grid(oForm), "SUBJECT1", "harb")
                                                                      asListed.AddRange(DialogSteps.Rows(Grid(oForm)))
                                                                  End Sub)
        Assert.Equal(New String() {"0", "0", "0", "FLD1"}, asListed.ToArray())
        Assert.Equal(New String() {mdlGlobal.LoadString("FilterTooShort")}, oSteps.Messages.ToArray())
        Assert.Equal("PROJECTS", oPick.SelectedBookKey)
    End Sub

    <Fact>
    Public Sub WithOneSelectionTickingASecondRowReplacesTheFirst()
        Dim oPick As frmSelectRelItem = PickRelatedItems("COMPANY", Sub(oForm)
                                                                        DialogSteps.Tick(Grid(oForm), "ADR1")
                                                                        DialogSteps.Tick(Grid(oForm), "ADR2")
                                                                    End Sub, True)
        Assert.Equal(New Object() {"ADR2"}, oPick.Selection.ToArray())
    End Sub

    <Fact>
    Public Sub SubLevelSearchReturnsThePathOfTheSubBookPicked()
        Dim asListed As New List(Of String)
        Dim oSearch As New frmSelectRelItem With {.MaxOneSelection = True, .Server = Environment.ServerObject}
        oSearch.Text = mdlGlobal.LoadString("SELECT_SUB_LEVEL")
        oSearch.HierarchicalRootBookToSearch = "ORG"
        Dim oSteps As DialogSteps = New DialogSteps().Upon("frmSelectRelItem", Sub(oForm)
                                                                                  asListed.AddRange(DialogSteps.Rows(Grid(oForm)))
                                                                                  DialogSteps.Filter(Grid(oForm), "BOOKNAME", "north")
                                                                                  asListed.Add("|")
                                                                                  asListed.AddRange(DialogSteps.Rows(Grid(oForm)))
                                                                                  DialogSteps.Tick(Grid(oForm), "ORG_SALES_NORTH")
                                                                                  DialogSteps.Click(oForm, "btnOK")
                                                                              End Sub)
        Assert.Equal(DialogResult.OK, oSearch.ShowDialog())
        Assert.True(oSteps.Done)
        Assert.Equal(New String() {"ORG_SALES", "ORG_SALES_NORTH", "ORG_SUPPORT", "|", "ORG_SALES_NORTH"}, asListed.ToArray())
        Assert.Equal("ORG|ORG_SALES|ORG_SALES_NORTH", oSearch.SelectedHierarchicalBookPath)
    End Sub
End Class
