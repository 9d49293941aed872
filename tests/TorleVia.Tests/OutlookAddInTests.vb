Imports Microsoft.Office.Core
Imports OL = Microsoft.Office.Interop.Outlook

''' <summary>The toolbar add-in's jobs, with the add-in loaded through its entry point as Outlook loads it.</summary>
Public Class OutlookAddInTests

    ''' <summary>
    ''' Loading the add-in adds one button to a bar of the explorer and two to the Standard bar of
    ''' an opened mail. Unloading it removes that explorer bar again, so looking the bar up by its
    ''' name afterwards throws ArgumentException.
    ''' </summary>
    <Fact>
    Public Sub StartPutsSaveOnTheExplorerAndSendAndAttachOnAnOpenedMail()
        ' The constructor clears the current user and then calls OnConnection and
        ' OnStartupComplete in that order, so the bars exist before the first assertion reads
        ' them.
        Dim oOutlook As New Outlook()
        Dim oExplorerBars As CommandBars = oOutlook.Application.ActiveExplorer().CommandBars
        Assert.Equal({"Save with JOIN Now"}, oOutlook.Captions(oExplorerBars("Dorneno")))

        ' Display opens an inspector on the new mail, and that inspector becomes ActiveInspector.
        ' Assert.Equal on the arrays checks the order of the captions as well as the captions
        ' themselves.
        oOutlook.NewMail("Offer", "client@example.org").Display()
        Assert.Equal({"Send & Save", "Attach"}, oOutlook.Captions(oOutlook.Application.ActiveInspector().CommandBars("Standard")))

        ' Disconnect calls OnBeginShutdown before OnDisconnection, which is the order a host
        ' shutdown uses.
        oOutlook.Disconnect()
        ' The collection fetched before Disconnect is reused here. The lambda delays the lookup by
        ' name, so Assert.Throws sees the exception when it is raised.
        Assert.Throws(Of ArgumentException)(Function() oExplorerBars("Dorneno"))
    End Sub

    <Fact>
    Public Sub AttachAttachesTheStoredDocumentPickedInTheOpenWizardUnderItsName()
        Dim oOutlook As New Outlook()
        Dim oExplorer As OL.Explorer = oOutlook.Application.ActiveExplorer()
        ' The GUID makes the subject unique, so the Single calls in PickDocument and FiledText
        ' find exactly one stored item even when the store already holds items from earlier runs.
        Dim sSubject As String = "Offer " & Guid.NewGuid().ToString("N")
        Dim oFiled As OL.MailItem = oOutlook.NewMail(sSubject, "client@example.org")
        ' Moving the mail into the explorer's folder and then selecting it makes it the selection
        ' that Save files.
        oFiled.Move(oExplorer.CurrentFolder)
        oExplorer.AddToSelection(oFiled)
        ' Each step waits until the last visible window to open has the step's type name, and the
        ' steps run in this order. Because the constructor cleared the user, the first Next opens
        ' frmLogin before the wizard can go on. This click files the mail that the Attach wizard
        ' picks below.
        Outlook.Click(oExplorer.CommandBars("Dorneno").Controls("Save with JOIN Now"),
            ("frmSaveFile", Sub(f) Outlook.Press(f, "btnNext")),
            ("frmLogin", AddressOf Outlook.LogOn),
            ("frmSaveFile", Sub(f) Outlook.Press(f, "btnNext")),
            ("frmSaveFile", Outlook.PickBook("Reports")),
            ("frmSaveFile", Sub(f) Outlook.Press(f, "btnNext")),
            ("frmSaveFile", Sub(f) Outlook.Press(f, "btnNext")))
        ' A second mail is displayed so that ActiveInspector becomes this compose window, whose
        ' Standard bar carries Attach.
        Dim oMail As OL.MailItem = oOutlook.NewMail("Offer", "client@example.org")
        oMail.Display()
        ' The dialogs take their Outlook branches, as in Outlook's own process.
        Dim oInOutlook As Reflection.FieldInfo = GetType(FenbeTra.mdlFormsGlobal).GetField("m_iActiveInOutlook", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        ' The private shared field is set by reflection to 1 only for the duration of the Attach
        ' click, and it is set to -1 once the click returns.
        oInOutlook.SetValue(Nothing, 1)

        ' PickBook matches the tree node's text "Reports", but PickDocument matches the stored
        ' PARENTKEY "REPORTS", so the two spellings differ. No frmLogin step is queued here,
        ' because the assertion below expects only the wizard to open.
        Dim lstSeen As List(Of String) = Outlook.Click(oOutlook.Application.ActiveInspector().CommandBars("Standard").Controls("Attach"),
            ("frmSelectFile", Sub(f) Outlook.Press(f, "btnNext")),
            ("frmSelectFile", Outlook.PickBook("Reports")),
            ("frmSelectFile", Sub(f) Outlook.Press(f, "btnNext")),
            ("frmSelectFile", Outlook.PickDocument("REPORTS", sSubject)),
            ("frmSelectFile", Sub(f) Outlook.Press(f, "btnNext")),
            ("frmSelectFile", AddressOf Outlook.PickFile),
            ("frmSelectFile", Sub(f) Outlook.Press(f, "btnNext")))
        oInOutlook.SetValue(Nothing, -1)

        ' The seen list records each window once, when it first appears. Seven steps acting on the
        ' same frmSelectFile therefore add only one entry.
        Assert.Equal({"frmSelectFile"}, lstSeen)
        ' Outlook's Attachments collection is indexed from 1. The attachment's display name is the
        ' filed mail's subject followed by ".MSG".
        Assert.Equal(sSubject & ".MSG", oMail.Attachments(1).DisplayName)
    End Sub

    <Fact>
    Public Sub AnOpenedSentMailGetsNoButtons()
        Dim oOutlook As New Outlook()
        Dim oMail As OL.MailItem = oOutlook.NewMail("Minutes", "team@example.org")
        ' The mail is sent before it is displayed, so the inspector opens on a mail that has
        ' already been sent.
        oMail.Send()

        oMail.Display()

        Assert.Empty(oOutlook.Captions(oOutlook.Application.ActiveInspector().CommandBars("Standard")))
    End Sub

    <Fact>
    Public Sub SaveFilesTheSelectedMailAsANewDocumentInThePickedBook()
        Dim oOutlook As New Outlook()
        Dim oExplorer As OL.Explorer = oOutlook.Application.ActiveExplorer()
        Dim sSubject As String = "Invoice " & Guid.NewGuid().ToString("N")
        Dim oMail As OL.MailItem = oOutlook.NewMail(sSubject, "accounts@example.org")
        ' The sender is set so the "From:" header of the filed text can be checked below.
        oMail.SenderName = "Supplier"
        oMail.SenderEmailAddress = "billing@supplier.example"
        oMail.Move(oExplorer.CurrentFolder)
        oExplorer.AddToSelection(oMail)

        ' The steps run in this order: Next, logon (the constructor left no user), Next, pick the
        ' book, then Next twice to finish.
        Dim lstSeen As List(Of String) = Outlook.Click(oExplorer.CommandBars("Dorneno").Controls("Save with JOIN Now"),
            ("frmSaveFile", Sub(f) Outlook.Press(f, "btnNext")),
            ("frmLogin", AddressOf Outlook.LogOn),
            ("frmSaveFile", Sub(f) Outlook.Press(f, "btnNext")),
            ("frmSaveFile", Outlook.PickBook("Reports")),
            ("frmSaveFile", Sub(f) Outlook.Press(f, "btnNext")),
            ("frmSaveFile", Sub(f) Outlook.Press(f, "btnNext")))

        ' The seen list is in order of first opening. The wizard opens first and logon second, and
        ' later pages reuse the same frmSaveFile.
        Assert.Equal({"frmSaveFile", "frmLogin"}, lstSeen)
        ' FiledText first finds the document item under REPORTS with this subject, then the items
        ' whose PARENTKEY is that document's ITEMKEY, and reads each item's .bin file. Single
        ' requires exactly one stored file.
        Dim sFiled As String = Assert.Single(Outlook.FiledText("REPORTS", sSubject))
        Assert.Contains("Subject: " & sSubject, sFiled)
        Assert.Contains("From: Supplier <billing@supplier.example>", sFiled)
        Assert.Contains("To: accounts@example.org", sFiled)
    End Sub

    <Fact>
    Public Sub SaveWithNoMailSelectedOpensNoWindow()
        Dim oOutlook As New Outlook()
        Dim oButton As CommandBarControl = oOutlook.Application.ActiveExplorer().CommandBars("Dorneno").Controls("Save with JOIN Now")

        ' No steps are queued. If a window did open, the watcher would close it only after 100
        ' ticks, so the empty seen list shows that no form became visible.
        Dim lstSeen As List(Of String) = Outlook.Click(oButton)

        Assert.Empty(lstSeen)
    End Sub

    <Fact>
    Public Sub SendAndSaveSendsTheOpenMailAndFilesTheSentCopy()
        Dim oOutlook As New Outlook()
        Dim sSubject As String = "Contract " & Guid.NewGuid().ToString("N")
        Dim oMail As OL.MailItem = oOutlook.NewMail(sSubject, "lawyer@example.org")
        ' The mail is displayed so that ActiveInspector holds the Standard bar with Send & Save.
        oMail.Display()

        Outlook.Click(oOutlook.Application.ActiveInspector().CommandBars("Standard").Controls("Send & Save"),
            ("frmSaveFile", Sub(f) Outlook.Press(f, "btnNext")),
            ("frmLogin", AddressOf Outlook.LogOn),
            ("frmSaveFile", Sub(f) Outlook.Press(f, "btnNext")),
            ("frmSaveFile", Outlook.PickBook("Reports")),
            ("frmSaveFile", Sub(f) Outlook.Press(f, "btnNext")),
            ("frmSaveFile", Sub(f) Outlook.Press(f, "btnNext")))

        Assert.True(oMail.Sent)
        ' The sent mail is the last item in the default Sent Mail folder, and it is the same
        ' object the test holds.
        Assert.Same(oMail, oOutlook.Application.Session.GetDefaultFolder(OL.OlDefaultFolders.olFolderSentMail).Items.GetLast())
        Assert.Contains("To: lawyer@example.org", Assert.Single(Outlook.FiledText("REPORTS", sSubject)))
    End Sub

End Class
