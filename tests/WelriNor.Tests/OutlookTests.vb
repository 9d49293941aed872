Imports System.IO
Imports System.Threading
Imports System.Xml.Linq
Imports EO.WebBrowser
Imports JoinNow
Imports Outlook = Microsoft.Office.Interop.Outlook

''' <summary>
''' The add-in as Outlook (the stand-in) loads it and clicks its buttons: Save files mails, Attach
''' adds stored documents to the mail being written.
''' </summary>
Partial Public Class ConnectTests

    ''' <summary>A received mail from a@example.org to b@example.org; each attachment's text is its name.</summary>
    Private Function Mail(ByVal oApp As Outlook.Application, ByVal sSubject As String, ParamArray asAttachments As String()) As Outlook.MailItem
        ' Every attachment file is written into the test directory with its own name as its text,
        ' then added by value under that name.
        Dim oMail As Outlook.MailItem = oApp.CreateItem(Outlook.OlItemType.olMailItem)
        oMail.Subject = sSubject
        oMail.SenderName = "Anna"
        oMail.SenderEmailAddress = "a@example.org"
        oMail.Recipients.Add("b@example.org")
        For Each sName As String In asAttachments
            File.WriteAllText(Path.Combine(m_sDir, sName), sName)
            oMail.Attachments.Add(Path.Combine(m_sDir, sName), Outlook.OlAttachmentType.olByValue, 1, sName)
        Next
        Return oMail
    End Function

    ''' <summary>
    ''' The action sends the target folder, plus flags for whether to file the attachments and
    ''' whether to delete the mails afterwards.
    ''' </summary>
    Private Shared Function SaveMails(ByVal sFolder As String, ByVal bAttachments As Boolean, ByVal bDelete As Boolean) As Action(Of WebView)
        Dim oSave As New JSObject
        oSave("ItemKey") = sFolder
        oSave("SaveAttachments") = bAttachments
        oSave("DeleteEmail") = bDelete
        Return Sub(oPage) oPage.InvokeJSExtensionFunction(frmMain.JSSAVE, oSave)
    End Function

    Private Shared Function Deleted(ByVal oApp As Outlook.Application, ByVal sSubject As String) As Boolean
        ' The result is true when Deleted Items holds an item with this subject.
        Return oApp.Session.GetDefaultFolder(Outlook.OlDefaultFolders.olFolderDeletedItems).Items.Find("[Subject]=" & sSubject) IsNot Nothing
    End Function

    ''' <summary>The texts of the folder's documents once that many have their content (the filing runs on).</summary>
    Private Shared Function StoredTexts(ByVal sFolder As String, ByVal iCount As Integer) As String()
        Dim asFiles As String() = {}
        ' The loop polls up to 600 times at 100 ms, about 60 s, until at least iCount .bin files
        ' exist. On timeout it returns what it found, and the count assertions of the caller then
        ' fail.
        For i As Integer = 1 To 600
            asFiles = Stored(sFolder).Select(Function(k) Path.Combine(Store, "items", k & ".bin")).Where(AddressOf File.Exists).ToArray()
            If asFiles.Length >= iCount Then Exit For
            Thread.Sleep(100)
        Next
        ' A further second lets contents still being written settle. Sorting makes the assertions
        ' independent of the order of filing.
        Thread.Sleep(1000)
        Return asFiles.Select(AddressOf File.ReadAllText).OrderBy(Function(s) s).ToArray()
    End Function

    <Fact>
    Public Sub OutlookSaveFilesTheSelectedMailsWithTheirAttachmentsAndDeletesThem()
        Dim oApp As New Outlook.Application
        Dim sName As String = Guid.NewGuid().ToString("N")
        ' Figures carries two attachments and Lunch carries none, so 4 documents are expected: the
        ' 2 mails and the 2 attachments.
        oApp.ActiveExplorer().AddToSelection(Mail(oApp, "Figures", sName & ".csv", sName & ".txt"))
        oApp.ActiveExplorer().AddToSelection(Mail(oApp, "Lunch"))
        Dim sFolder As String = NewFolder()
        Click(Connect(oApp), "btnSave", SaveMails(sFolder, True, True))

        Dim asTexts As String() = StoredTexts(sFolder, 4)
        ' Each attachment's text is its GUID-prefixed name, which sets it apart from the mail
        ' texts. Sorting puts .csv before .txt.
        Assert.Equal(New String() {sName & ".csv", sName & ".txt"}, asTexts.Where(Function(s) s.StartsWith(sName)))
        ' A mail's text begins with its From and To headers separated by CRLF. The assertions
        ' below rely on the sorted order putting Figures first.
        Dim asMails As String() = asTexts.Where(Function(s) s.StartsWith("From: Anna <a@example.org>" & vbCrLf & "To: b@example.org" & vbCrLf)).ToArray()
        Assert.Equal(2, asMails.Length)
        Assert.Contains("Subject: Figures" & vbCrLf, asMails(0))
        Assert.Contains("Subject: Lunch" & vbCrLf, asMails(1))
        Assert.Equal(4, asTexts.Length)
        ' With DeleteEmail set to true, both mails end up in Deleted Items.
        Assert.True(Deleted(oApp, "Figures") AndAlso Deleted(oApp, "Lunch"))
    End Sub

    <Fact>
    Public Sub OutlookAttachAddsThePickedStoredDocumentsToTheOpenMailUnderTheirNames()
        ' Each Word document is saved with a 3-character text, "one" or "two", which gives the
        ' attachment sizes asserted below.
        Dim asKeys As String() = {"one", "two"}.Select(Function(s)
                                                          Dim oWord As Object = Start("word", s)
                                                          Return SaveNew(oWord, Connect(oWord))
                                                      End Function).ToArray()
        Dim sName As String = Guid.NewGuid().ToString("N")
        ' The index i numbers the attachment names 0 and 1, in the order of the keys.
        Dim aoPicked As Object() = asKeys.Select(Function(k, i)
                                                     Dim oBlob As New JSObject
                                                     oBlob("FileKey") = k
                                                     oBlob("FileName") = sName & i & ".txt"
                                                     oBlob("Extension") = ".txt"
                                                     Return oBlob
                                                 End Function).ToArray()
        Dim oApp As New Outlook.Application
        Dim oMail As Outlook.MailItem = oApp.CreateItem(Outlook.OlItemType.olMailItem)
        oMail.Display()

        ' The page selects both documents in one call. The compose button carries the SingleWindow
        ' tag.
        Click(Connect(oApp), "btnAttach", Sub(oPage) oPage.InvokeJSExtensionFunction(frmMain.JSSELECT, aoPicked), "SingleWindow")
        ' Attachments are indexed from 1. Names keep the order of the picks, and each size of 3 is
        ' the length of "one" or "two".
        Assert.Equal(New String() {sName & "0.txt", sName & "1.txt"}, Enumerable.Range(1, oMail.Attachments.Count).Select(Function(i) oMail.Attachments(i).FileName))
        Assert.Equal(New Integer() {3, 3}, Enumerable.Range(1, oMail.Attachments.Count).Select(Function(i) oMail.Attachments(i).Size))
    End Sub

    ''' <summary>
    ''' With nothing selected no window opens; in a mail's own window Save files that mail alone,
    ''' without the attachments and the deletion the user did not choose.
    ''' </summary>
    <Fact>
    Public Sub OutlookSaveFilesNothingWithoutASelectionAndInAMailWindowOnlyThatMail()
        Dim oApp As New Outlook.Application
        Dim bShown As Boolean = False
        ' With nothing selected, the window never shows and the page action never runs. Click
        ' still returns, because the worker removes the idle handler itself.
        Click(Connect(oApp), "btnSave", Sub(oPage) bShown = True)
        Assert.False(bShown)

        oApp.ActiveExplorer().AddToSelection(Mail(oApp, "Selected"))
        Dim oOpen As Outlook.MailItem = Mail(oApp, "Open", Guid.NewGuid().ToString("N") & ".txt")
        oOpen.Display()
        Dim sFolder As String = NewFolder()
        ' With the SingleWindow tag, only the displayed mail is filed and the selected one is left
        ' out. Both flags are false, so its attachment is not filed and it is not deleted.
        Click(Connect(oApp), "btnSave", SaveMails(sFolder, False, False), "SingleWindow")

        Dim sMail As String = Assert.Single(StoredTexts(sFolder, 1))
        Assert.Contains("Subject: Open" & vbCrLf, sMail)
        Assert.False(Deleted(oApp, "Open"))
    End Sub

    <Fact>
    Public Sub OutlookRibbonGivesEachWindowItsButtonAndTip()
        Dim oConnect As Connect = Connect(New Outlook.Application)
        ' A missing tag attribute gives Nothing, which concatenates as empty, so an untagged
        ' button reads "btnSave/".
        Dim Buttons = Function(sRibbonId As String) XElement.Parse(oConnect.GetCustomUI(sRibbonId)).Descendants().
            Where(Function(x) x.Name.LocalName = "button").Select(Function(x) CStr(x.Attribute("id")) & "/" & CStr(x.Attribute("tag"))).ToArray()
        Assert.Equal(New String() {"btnSave/"}, Buttons("Microsoft.Outlook.Explorer"))
        Assert.Equal(New String() {"btnAttach/SingleWindow"}, Buttons("Microsoft.Outlook.Mail.Compose"))
        Assert.Equal(New String() {"btnSave/SingleWindow"}, Buttons("Microsoft.Outlook.Mail.Read"))
        ' A window with no button gets an empty string in place of ribbon XML.
        Assert.Equal("", oConnect.GetCustomUI("Microsoft.Outlook.Contact"))
        Assert.Contains("selected mails", oConnect.GetSupertip(New RibbonControl("btnSave")))
        ' The tip depends on the tag, so the same button describes the selection in the explorer
        ' and the single mail in its own window.
        Assert.Contains("this mail", oConnect.GetSupertip(New RibbonControl("btnSave", "SingleWindow")))
    End Sub

End Class
