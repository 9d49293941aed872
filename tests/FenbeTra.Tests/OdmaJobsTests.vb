Imports System.IO
Imports System.Windows.Forms
Imports FenbeTra
Imports FenbeTra.DornenoOdmaNamespace

''' <summary>
''' The ODMA jobs as a host program calls them (log in, save as, open, save, close, new document
''' id, document info), against the server stand-in, with the dialogs driven as a user would.
''' </summary>
Public Class OdmaJobsTests
    Implements IDisposable

    ''' <summary>
    ''' Each xUnit test runs on a new instance, so each test gets its own ODMA object. The logged-in
    ''' user, though, is Shared on DornenoOdmaClass and carries over from one test to the next.
    ''' </summary>
    Private ReadOnly m_oOdma As DornenoOdmaClass
    ''' <summary>
    ''' This is a field rather than a constant so that a test can change the book before calling
    ''' SaveNewDocument.
    ''' </summary>
    Private m_sBookKey As String = "REPORTS" ' the book SaveNewDocument saves into

    Public Sub New()
        ' Reading a Shared member of OdmaUser first runs its Shared constructor, which writes the
        ' server settings. The assertion stops the test when the store variable is unset, before
        ' DornenoOdmaClass is built.
        Assert.NotNull(OdmaUser.Store) ' the settings before the first environment is read
        m_oOdma = New DornenoOdmaClass
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Runs after each test. Timers still holding unplayed steps would otherwise act on the
        ' dialogs of the next test.
        OdmaUser.StopAll()
    End Sub

    Private Sub LogIn()
        ' Since the user is Shared, only the first test to call this shows the login dialog. Tests
        ' that log in as someone else set it back to Nothing when they finish.
        If DornenoOdmaClass.User IsNot Nothing Then Return
        ' The steps must be queued before DoLogin, because the timer answers the dialog while that
        ' call is running.
        Dim oUser As OdmaUser = New OdmaUser().LogsIn("anna", "welcome1")
        m_oOdma.DoLogin(0)
        ' Done means every queued step was played, so the login form really showed and was filled.
        Assert.True(oUser.Done)
    End Sub

    ''' <summary>Save as in the wizard, then the host writes the file and saves and closes it; gives the ODMA id.</summary>
    Private Function SaveNewDocument(ByVal sContent As String, ByVal ParamArray asFieldValues() As String) As String
        LogIn()
        Dim iReturn As Integer
        ' asFieldValues alternates field name and value, for example "SUBJECT1", "Pick me".
        Dim oUser As OdmaUser = New OdmaUser().SavesNewDocument(m_sBookKey, asFieldValues)
        Dim sId As String = m_oOdma.SaveAs(iReturn, "", ".txt", 0)
        Assert.Equal(0, iReturn)
        Assert.True(oUser.Done)
        ' This follows a host's order: OpenDoc gives the local path, the host writes the content
        ' there, then saves and closes under the same id.
        File.WriteAllText(m_oOdma.OpenDoc(iReturn, 0, sId, 0), sContent)
        m_oOdma.SaveDoc(iReturn, sId)
        m_oOdma.CloseDoc(sId, 0, 0, "", 0)
        Return sId
    End Function

    Private Shared Function Stored(ByVal sFile As String) As String
        ' sFile is relative to the store, for example items\KEY.bin.
        Return File.ReadAllText(Path.Combine(OdmaUser.Store, sFile))
    End Function

    Private Shared Function LockedBy(ByVal sItemKey As String) As String
        Return CStr(Xml.Linq.XElement.Load(Path.Combine(OdmaUser.Store, "items", sItemKey & ".xml")).Element("LOCKEDBY"))
    End Function

    Private Shared Function CheckedOutBy(ByVal sItemKey As String) As String
        ' Check-out is kept on the document, not on its file, so the file record's IT_PARENT_KEY
        ' leads to the record whose CHECKEDOUTBY is read. If(..., "") turns a missing element into
        ' "".
        Dim sDocument As String = CStr(OdmaUser.Record(sItemKey).Element("IT_PARENT_KEY"))
        Return If(CStr(OdmaUser.Record(sDocument).Element("CHECKEDOUTBY")), "")
    End Function

    <Fact>
    Public Sub LogInRefusesAWrongPasswordAndTakesTheRightOne()
        DornenoOdmaClass.User = Nothing
        ' The queue plays in order: a wrong password, then OK on the error box, then the right
        ' password on the second login dialog.
        Dim oUser As OdmaUser = New OdmaUser().LogsIn("anna", "wrong").Answer(DialogResult.OK).LogsIn("anna", "welcome1")
        m_oOdma.DoLogin(0)
        ' Exactly one message box was seen, and it carried the text of that resource string.
        Assert.Equal(New String() {mdlGlobal.LoadString("wrongusernameorpassword")}, oUser.Messages.ToArray())
        Assert.Equal("anna", DornenoOdmaClass.User.UserName)
    End Sub

    <Fact>
    Public Sub SingleLogonTakesTheUserMonoGivesWhenTheServerKnowsHim()
        DornenoOdmaClass.User = Nothing
        Dim sSettings As String = Path.Combine(OdmaUser.Store, "settings.txt")
        ' This gives the current Windows account a password on the server, so single logon can
        ' find it.
        File.AppendAllText(Path.Combine(OdmaUser.Store, "users.txt"), System.Environment.UserName & " secret" & vbLf)
        File.AppendAllText(sSettings, "UseSingleLogon=1" & vbLf)
        Try
            ' The cancel step is only a fallback. Done staying False proves that no login dialog
            ' appeared.
            Dim oUser As OdmaUser = New OdmaUser().Cancels("frmLogin") ' the dialog only when single logon fails
            m_oOdma.DoLogin(0)
            Assert.False(oUser.Done)
            Assert.Equal(System.Environment.UserName, DornenoOdmaClass.User.UserName)
        Finally
            ' Appending the opposite setting undoes single logon for the tests that follow.
            File.AppendAllText(sSettings, "UseSingleLogon=0" & vbLf)
            DornenoOdmaClass.User = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub SaveAsRegistersTheFileWithTheTypedFields()
        ' This test saves into a different book than the default.
        m_sBookKey = "LETTERS"
        Dim sId As String = SaveNewDocument("quarterly figures", "SUBJECT1", "Figures Q3", "TEXT3", "Sales", "DATE1", "2026-12-15")
        Dim sBlobKey As String = mdlGlobal.Odma2Dorneno(sId)
        ' Two lookups: the file record's IT_PARENT_KEY gives the document record, and the
        ' document's own IT_PARENT_KEY is the book.
        Dim xDocument As Xml.Linq.XElement = OdmaUser.Record(CStr(OdmaUser.Record(sBlobKey).Element("IT_PARENT_KEY")))
        Assert.Equal("LETTERS", CStr(xDocument.Element("IT_PARENT_KEY")))
        Assert.Equal("Figures Q3", CStr(xDocument.Element("SUBJECT1")))
        Assert.Equal("Sales", CStr(xDocument.Element("TEXT3")))
        ' The date picker sets only a date, so the stored time part is midnight.
        Assert.Equal("2026-12-15 00:00:00", CStr(xDocument.Element("DATE1"))) ' the date the client's CONVERT(datetime, ...) names
        Assert.Equal("quarterly figures", Stored(Path.Combine("items", sBlobKey & ".bin")))
    End Sub

    <Fact>
    Public Sub SaveAsAddsAFileToAnExistingDocument()
        Dim sFirst As String = mdlGlobal.Odma2Dorneno(SaveNewDocument("main text", "SUBJECT1", "With annex"))
        Dim sDocument As String = CStr(OdmaUser.Record(sFirst).Element("IT_PARENT_KEY"))
        Dim iReturn As Integer
        ' This time the wizard takes the existing-item branch and picks the document found from
        ' the first save.
        Dim oUser As OdmaUser = New OdmaUser().SavesFileOfDocument("REPORTS", sDocument)
        Dim sId As String = m_oOdma.SaveAs(iReturn, "", ".txt", 0)
        Assert.Equal(0, iReturn)
        Assert.True(oUser.Done)
        Dim sKey As String = mdlGlobal.Odma2Dorneno(sId)
        ' The added file gets a key of its own but the same parent document.
        Assert.NotEqual(sFirst, sKey)
        Assert.Equal(sDocument, CStr(OdmaUser.Record(sKey).Element("IT_PARENT_KEY")))
    End Sub

    <Fact>
    Public Sub SaveAsInWordMergesTheNewDocumentWithTheChosenTemplate()
        Directory.CreateDirectory(Path.Combine(OdmaUser.Store, "templates"))
        ' The field names sit between the « and » marks (ChrW(171), ChrW(187)). Merging replaces
        ' them with the typed values, which gives the expected "Memo Budget for Sales".
        File.WriteAllText(Path.Combine(OdmaUser.Store, "templates", "Memo.dot"), "Memo " & ChrW(171) & "SUBJECT1" & ChrW(187) & " for " & ChrW(171) & "TEXT4" & ChrW(187))
        System.Environment.SetEnvironmentVariable("windir", Path.GetDirectoryName(Me.GetType().Assembly.Location))
        ' OpusApp is the class of Word's main window, so the client takes the host to be Word.
        System.Environment.SetEnvironmentVariable("FOREGROUND_WINDOW_CLASS", "OpusApp")
        Try
            LogIn()
            mdlGlobal.CurrentEnvironment.MergeDoc = "1"
            Dim iReturn As Integer
            Dim oUser As OdmaUser = New OdmaUser().SavesNewDocument("REPORTS", "SUBJECT1", "Budget", "TEXT4", "Sales").MergesWith("MEMO.DOT")
            ' The merged file may be stored after SaveAs returns, so the loop below checks up to
            ' 50 times, 200 ms apart, which is about 10 seconds.
            Dim sBin As String = Path.Combine("items", mdlGlobal.Odma2Dorneno(m_oOdma.SaveAs(iReturn, "", ".doc", 0)) & ".bin")
            Assert.True(oUser.Done)
            For i As Integer = 1 To 50
                If File.Exists(Path.Combine(OdmaUser.Store, sBin)) Then Exit For
                Threading.Thread.Sleep(200)
            Next
            Assert.Equal("Memo Budget for Sales", Stored(sBin))
        Finally
            ' Cleared so that later saves are not taken as coming from Word.
            System.Environment.SetEnvironmentVariable("FOREGROUND_WINDOW_CLASS", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub AMandatoryFieldLeftEmptyStopsTheWizard()
        LogIn()
        Dim iReturn As Integer
        ' SUBJECT1 is left out, so the wizard complains. The message box is answered with OK and
        ' the wizard is then cancelled.
        Dim oUser As OdmaUser = New OdmaUser().SavesNewDocument("REPORTS", "TEXT4", "Sales").Answer(DialogResult.OK).Cancels("frmSaveFile")
        m_oOdma.SaveAs(iReturn, "", ".txt", 0)
        ' A cancelled SaveAs leaves 2 in iReturn.
        Assert.Equal(2, iReturn)
        Assert.StartsWith(mdlGlobal.LoadString("mandatoryfault"), Assert.Single(oUser.Messages))
        ' The message names the missing field by its label, not by its field name.
        Assert.Contains("Title", oUser.Messages(0))
    End Sub

    <Fact>
    Public Sub OpenGivesTheBytesLocksAndChecksOutAndCloseChecksInAndUnlocks()
        Dim sId As String = SaveNewDocument("first", "SUBJECT1", "Open me")
        Dim sKey As String = mdlGlobal.Odma2Dorneno(sId)
        Dim iReturn As Integer
        ' The first Yes answers the check-out question on open, the second the check-in question
        ' on close.
        Dim oUser As OdmaUser = New OdmaUser().Answer(DialogResult.Yes).Answer(DialogResult.Yes) ' check out, check in

        Dim sPath As String = m_oOdma.OpenDoc(iReturn, 0, sId, 0)
        Assert.Equal(0, iReturn)
        Assert.Equal("first", File.ReadAllText(sPath))
        Assert.Equal("anna", LockedBy(sKey))
        Assert.Equal("anna", CheckedOutBy(sKey))
        m_oOdma.SetExpectedOdmaVersion(200) ' an ODMA 2 host is refused a second open
        m_oOdma.OpenDoc(iReturn, 0, sId, 0)
        ' The second open of a document this host already holds returns 24.
        Assert.Equal(24, iReturn)

        File.WriteAllText(sPath, "second")
        m_oOdma.SaveDoc(iReturn, sId)
        m_oOdma.CloseDoc(sId, 0, 0, "", 0)
        Assert.Equal("second", Stored(Path.Combine("items", sKey & ".bin")))
        ' The content from before the save is kept as version 1 under versions.
        Assert.Equal("first", Stored(Path.Combine("versions", sKey & ".1.bin")))
        Assert.Equal("", LockedBy(sKey))
        Assert.Equal("", CheckedOutBy(sKey))
        ' Only these two questions are asked, and in this order.
        Assert.Equal(New String() {mdlGlobal.LoadString("checkoutMRU"), mdlGlobal.LoadString("AskCheckIn")}, oUser.Messages.ToArray())
    End Sub

    <Fact>
    Public Sub AnotherUsersOpenOfALockedDocumentIsToldItIsLocked()
        Dim sId As String = SaveNewDocument("locked", "SUBJECT1", "Locked by anna")
        Dim iReturn As Integer
        ' Call is needed because a New expression alone is not a statement. The constructor
        ' registers the object, so its step still plays even though no variable holds it.
        Call New OdmaUser().Answer(DialogResult.No) ' no check-out
        m_oOdma.OpenDoc(iReturn, 0, sId, 0)
        Assert.Equal(0, iReturn)
        ' Logging out clears the Shared user, so that DoLogin shows the dialog for the second
        ' user.
        DornenoOdmaClass.User = Nothing
        Try
            Dim oUser As OdmaUser = New OdmaUser().LogsIn("piet", "welcome2").Answer(DialogResult.Cancel)
            m_oOdma.DoLogin(0)
            ' A document locked by someone else opens to an empty path with return code 1. The
            ' message names the machine holding the lock.
            Assert.Equal("", m_oOdma.OpenDoc(iReturn, 0, sId, 0))
            Assert.Equal(1, iReturn)
            Assert.Contains(System.Environment.MachineName, Assert.Single(oUser.Messages))
        Finally
            DornenoOdmaClass.User = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub SelectDocPicksTheDocumentInTheOpenWizard()
        Dim sId As String = SaveNewDocument("picked", "SUBJECT1", "Pick me")
        Dim sKey As String = mdlGlobal.Odma2Dorneno(sId)
        Dim iReturn As Integer
        ' The open wizard lists documents, so the parent key of the stored file is picked.
        ' SelectDoc then returns the id of the file.
        Dim oUser As OdmaUser = New OdmaUser().OpensDocument("REPORTS", CStr(OdmaUser.Record(sKey).Element("IT_PARENT_KEY")))
        Dim sPicked As String = m_oOdma.SelectDoc(iReturn, 0, 0)
        Assert.Equal(0, iReturn)
        Assert.Equal(sKey, mdlGlobal.Odma2Dorneno(sPicked))
        Assert.Equal("picked", File.ReadAllText(m_oOdma.OpenDoc(iReturn, 0, sPicked, 0))) ' picked just now: no check-out question
        m_oOdma.CloseDoc(sPicked, 0, 0, "", 0)
        Assert.Empty(oUser.Messages)
    End Sub

    <Fact>
    Public Sub CheckInFollowsTheEnvironmentsChoice()
        Dim sId As String = SaveNewDocument("text", "SUBJECT1", "Check-in choices")
        Dim sKey As String = mdlGlobal.Odma2Dorneno(sId)
        Dim iReturn As Integer
        ' The check-in choice is read per environment, from the program settings under the
        ' environment key.
        Dim sEnvironment As String = CurrentEnvironment.EnvironmentKey
        Try
            For Each sChoice As String In New String() {"2", "1"} ' never, then without asking
                Interaction.SaveSetting(sEnvironment, "Config", "CheckInByDefault", sChoice)
                Dim oUser As OdmaUser = New OdmaUser().Answer(DialogResult.Yes) ' check out
                m_oOdma.OpenDoc(iReturn, 0, sId, 0)
                m_oOdma.CloseDoc(sId, 0, 0, "", 0)
                ' With "2" the file stays checked out after close. With "1" it is checked in
                ' without a question.
                Assert.Equal(If(sChoice = "2", "anna", ""), CheckedOutBy(sKey))
                ' With "2" the only message box is the check-out question.
                If sChoice = "2" Then Assert.Equal(1, oUser.Messages.Count)
            Next
        Finally
            ' Setting "0" restores the default for the other tests.
            Interaction.SaveSetting(sEnvironment, "Config", "CheckInByDefault", "0")
        End Try
    End Sub

    <Fact>
    Public Sub GetDocInfoGivesTheStoredAuthorAndName()
        Dim sId As String = SaveNewDocument("x", "SUBJECT1", "Minutes of May")
        Dim iReturn As Integer
        ' Property 1 gives the author. OdmaUser's Shared constructor sets DornenoButtons to 0 so
        ' that it does.
        Assert.Equal("anna", m_oOdma.GetDocInfo(iReturn, sId, 1))
        Assert.Equal(0, iReturn)
        Assert.Equal("Minutes of May", m_oOdma.GetDocInfo(iReturn, sId, OdmaProperties.DocumentName))
        m_oOdma.GetDocInfo(iReturn, sId, 3)
        ' Property 3 is not answered, and return code 14 says so.
        Assert.Equal(14, iReturn)
    End Sub

    <Fact>
    Public Sub NewDocGivesAnIdOfANewKeyWithTheFormat()
        ' Starting at -1 shows that NewDoc itself writes 0.
        Dim iReturn As Integer = -1
        Dim sId As String = m_oOdma.NewDoc(iReturn, 0, ".docx", "")
        Assert.Equal(0, iReturn)
        ' The id is the ODMA prefix, 32 hex digits of a new key, and then the requested extension.
        Assert.Matches("^::ODMA\\DECOSDOC.*\\[0-9A-F]{32}\.docx$", sId)
        ' Each call makes a new key, so two calls never give the same one.
        Assert.NotEqual(mdlGlobal.Odma2Dorneno(sId), mdlGlobal.Odma2Dorneno(m_oOdma.NewDoc(iReturn, 0, ".docx", "")))
    End Sub

    <Fact>
    Public Sub BlobKeyIsTheIdPartBeforeTheName()
        ' The key is the part between the prefix and the "$" that starts the file name.
        Assert.Equal("ABC123", m_oOdma.GetBlobKeyFromDocId(DornenoOdmaClass.ODMAPREFIX & "ABC123$Letter.doc"))
        ' Without a "$" there is no name part, and the result is Nothing.
        Assert.Null(m_oOdma.GetBlobKeyFromDocId(DornenoOdmaClass.ODMAPREFIX & "ABC123.doc")) ' no name part
    End Sub

End Class
