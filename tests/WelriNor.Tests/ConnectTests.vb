Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports EO.WebBrowser
Imports JoinNow
Imports Microsoft.Office.Core
Imports Word = Microsoft.Office.Interop.Word
Imports Excel = Microsoft.Office.Interop.Excel
Imports PowerPoint = Microsoft.Office.Interop.PowerPoint

''' <summary>
''' The add-in as Word, Excel and PowerPoint (the stand-ins) load it and click its buttons, with the
''' JOIN Now window's page played as the page does, against the server stand-in of tests/run.
''' </summary>
Partial Public Class ConnectTests

    Private Shared ReadOnly Url As String = Environment.GetEnvironmentVariable("JOINNOW_SERVER")
    Private Shared ReadOnly Store As String = Environment.GetEnvironmentVariable("JOINNOW_STORE")
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own empty temp directory
    ''' and the doc.&lt;app&gt; files of different tests never collide.
    ''' </summary>
    Private ReadOnly m_sDir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName

    ''' <summary>
    ''' The shared constructor runs once, before the class is first used, and writes both server
    ''' settings to the registry through SaveSetting.
    ''' </summary>
    Shared Sub New()
        Interaction.SaveSetting("DornenoDirect", "Config", "ServerLocation", Url)
        Interaction.SaveSetting("DornenoDirect", "Config", "DornenoWebLocation", Url)
        ' Excel's main window is the one in front.
        Environment.SetEnvironmentVariable("FOREGROUND_WINDOW_CLASS", "XLMAIN")
    End Sub

    Private Class RibbonControl
        Implements IRibbonControl
        ''' <summary>
        ''' Tag is Nothing for plain buttons and "SingleWindow" for the buttons of a single mail's
        ''' window. GetSupertip and the Click helper pass it on.
        ''' </summary>
        Public Sub New(ByVal sId As String, Optional ByVal sTag As String = Nothing)
            Id = sId
            Tag = sTag
        End Sub
        Public ReadOnly Property Id As String Implements IRibbonControl.Id
        Public ReadOnly Property Tag As String Implements IRibbonControl.Tag
    End Class

    ''' <summary>The program with a file of that text open (none for Nothing).</summary>
    Private Function Start(ByVal sApp As String, ByVal sText As String) As Object
        ' The file's extension is the program's name, for example doc.word. With no text, no file
        ' is written and the program starts without a document.
        Dim sFile As String = Path.Combine(m_sDir, "doc." & sApp)
        If sText IsNot Nothing Then File.WriteAllText(sFile, sText)
        Select Case sApp
            Case "word"
                Dim oWord As New Word.Application With {.Version = "16.0"}
                If sText IsNot Nothing Then oWord.Documents.Open(sFile)
                Return oWord
            Case "excel"
                Dim oExcel As New Excel.Application With {.Version = "16.0"}
                If sText IsNot Nothing Then oExcel.Workbooks.Open(sFile)
                Return oExcel
            Case Else
                Dim oPowerPoint As New PowerPoint.Application With {.Version = "16.0"}
                ' The arguments after the path are ReadOnly false, Untitled false and WithWindow
                ' true.
                If sText IsNot Nothing Then oPowerPoint.Presentations.Open(sFile, MsoTriState.msoFalse, MsoTriState.msoFalse, MsoTriState.msoTrue)
                Return oPowerPoint
        End Select
    End Function

    ''' <summary>
    ''' Calls go through late binding on Object. Any program that is not Word or Excel is treated as
    ''' PowerPoint.
    ''' </summary>
    Private Shared Function Document(ByVal oApp As Object) As Object
        If TypeOf oApp Is Word.Application Then Return oApp.ActiveDocument
        If TypeOf oApp Is Excel.Application Then Return oApp.ActiveWorkbook
        Return oApp.ActivePresentation
    End Function

    ''' <summary>
    ''' Only OnConnection is called. The tests then drive the add-in directly through its ribbon
    ''' callbacks.
    ''' </summary>
    Private Shared Function Connect(ByVal oApp As Object) As Connect
        Dim oConnect As New Connect
        Dim custom As Array = New Object() {}
        oConnect.OnConnection(oApp, Extensibility.ext_ConnectMode.ext_cm_Startup, Nothing, custom)
        Return oConnect
    End Function

    ''' <summary>Clicks the button; when the JOIN Now window shows, onPage plays the page.</summary>
    Private Shared Sub Click(ByVal oConnect As Connect, ByVal sId As String, Optional ByVal onPage As Action(Of WebView) = Nothing, Optional ByVal sTag As String = Nothing)
        ' An exception on the worker thread would not reach the test thread, so it is captured
        ' here and asserted to be Nothing after the join.
        Dim oError As Exception = Nothing
        ' The handler removes itself first, so the page is played once, on the first idle of the
        ' worker's message loop once the window is showing. It expects exactly one web control on
        ' frmMain.Instance.
        Dim onIdle As EventHandler = Sub(sender, e)
                                         RemoveHandler Application.Idle, onIdle
                                         onPage(frmMain.Instance.Controls.OfType(Of EO.WinForm.WebControl)().Single().WebView)
                                     End Sub
        ' ProcessAction blocks until the window closes. It runs on its own STA thread, which
        ' Windows Forms and the web control need, while the test thread waits on Join.
        Dim oThread As New Thread(Sub()
                                      If onPage IsNot Nothing Then AddHandler Application.Idle, onIdle
                                      Try
                                          oConnect.ProcessAction(New RibbonControl(sId, sTag))
                                      Catch ex As Exception
                                          oError = ex
                                      End Try
                                      ' This second removal covers clicks whose window never
                                      ' showed and never went idle. Removing a handler that was
                                      ' never added has no effect.
                                      RemoveHandler Application.Idle, onIdle
                                  End Sub)
        oThread.SetApartmentState(ApartmentState.STA)
        oThread.Start()
        ' If the page never closes the window, the join times out after 120 s and the test fails
        ' with this message.
        Assert.True(oThread.Join(TimeSpan.FromSeconds(120)), "the JOIN Now window did not close")
        Assert.Null(oError)
    End Sub

    ''' <summary>
    ''' The returned action calls the page's save function with ItemKey set to the target folder, as
    ''' the page itself would.
    ''' </summary>
    Private Shared Function SaveIn(ByVal sFolder As String) As Action(Of WebView)
        Dim oSave As New JSObject
        oSave("ItemKey") = sFolder
        Return Sub(oPage) oPage.InvokeJSExtensionFunction(frmMain.JSSAVE, oSave)
    End Function

    Private Shared Function NewFolder() As String
        ' The key is "F" followed by 32 hex digits. The appended line pairs the key with a title,
        ' so each call makes a folder that is empty at first.
        Dim sKey As String = "F" & Guid.NewGuid().ToString("N")
        File.AppendAllText(Path.Combine(Store, "folders.txt"), sKey & " Test folder" & Environment.NewLine)
        Return sKey
    End Function

    ''' <summary>The keys of the documents stored in the folder.</summary>
    Private Shared Function Stored(ByVal sFolder As String) As String()
        Dim sItems As String = Path.Combine(Store, "items")
        ' A store that has no items directory yet holds no documents, so an empty array is
        ' returned.
        If Not Directory.Exists(sItems) Then Return New String() {}
        ' CStr of a missing element gives Nothing, so a record without PARENTKEY is skipped rather
        ' than causing an error.
        Return Directory.GetFiles(sItems, "*.xml").Select(Function(f) XElement.Load(f)).
            Where(Function(x) CStr(x.Element("PARENTKEY")) = sFolder).Select(Function(x) CStr(x.Element("ITEMKEY"))).ToArray()
    End Function

    Private Shared Function Content(ByVal sKey As String) As String
        Return File.ReadAllText(Path.Combine(Store, "items", sKey & ".bin"))
    End Function

    ''' <summary>Saves a new document of that text through the add-in; its key.</summary>
    Private Function SaveNew(ByVal oApp As Object, ByVal oConnect As Connect) As String
        ' Saving into a fresh folder lets Assert.Single check that exactly one document was stored
        ' and return its key.
        Dim sFolder As String = NewFolder()
        Click(oConnect, "btnSave", SaveIn(sFolder))
        Return Assert.Single(Stored(sFolder))
    End Function

    <Theory, InlineData("word"), InlineData("excel"), InlineData("powerpoint")>
    Public Sub RibbonNamesTheButtonsAndTheirLabels(ByVal sApp As String)
        Dim oConnect As Connect = Connect(Start(sApp, Nothing))
        ' LocalName ignores the namespace of the customUI XML. The ids are compared in document
        ' order.
        Dim asIds As String() = XElement.Parse(oConnect.GetCustomUI("ribbon")).Descendants().
            Where(Function(x) x.Name.LocalName = "button").Select(Function(x) CStr(x.Attribute("id"))).ToArray()
        Assert.Equal(New String() {"btnNew", "btnOpen", "btnSave"}, asIds)
        Assert.All(asIds, Sub(sId) Assert.NotEmpty(oConnect.GetLabel(New RibbonControl(sId))))
    End Sub

    <Theory, InlineData("word"), InlineData("excel"), InlineData("powerpoint")>
    Public Sub SaveStoresTheDocumentAndSavingAgainUpdatesIt(ByVal sApp As String)
        Dim oApp As Object = Start(sApp, "first")
        Dim oConnect As Connect = Connect(oApp)
        Dim sKey As String = SaveNew(oApp, oConnect)
        Assert.Equal("first", Content(sKey))

        ' The second click passes no page action, so the update must finish without the window
        ' being played, and it must land under the same key.
        Document(oApp).Bytes = Encoding.UTF8.GetBytes("second")
        Click(oConnect, "btnSave")
        Assert.Equal("second", Content(sKey))
    End Sub

    <Theory, InlineData("word"), InlineData("excel"), InlineData("powerpoint")>
    Public Sub CancellingTheSaveLeavesTheStoreAndTheFileAsTheyWere(ByVal sApp As String)
        Dim oApp As Object = Start(sApp, "first")
        ' Both counts include every .xml file anywhere under the store, so any record that the
        ' cancelled save added would raise the second count.
        Dim iStored As Integer = Directory.GetFiles(Store, "*.xml", SearchOption.AllDirectories).Length
        Click(Connect(oApp), "btnSave", Sub(oPage) oPage.InvokeJSExtensionFunction(frmMain.JSCANCEL))
        Assert.Equal(iStored, Directory.GetFiles(Store, "*.xml", SearchOption.AllDirectories).Length)
        ' The local file must also keep its text after the cancel.
        Assert.Equal("first", File.ReadAllText(Path.Combine(m_sDir, "doc." & sApp)))
    End Sub

    <Theory, InlineData("word"), InlineData("excel")>
    Public Sub OpenFetchesTheStoredDocumentAndTheProgramOpensIt(ByVal sApp As String)
        Dim oSaver As Object = Start(sApp, "stored text")
        ' One program stores the document first, and a second program without a document then
        ' opens it by its key.
        Dim sKey As String = SaveNew(oSaver, Connect(oSaver))

        Dim oApp As Object = Start(sApp, Nothing)
        Dim oPick As New JSObject
        oPick("FileKey") = sKey
        Click(Connect(oApp), "btnOpen", Sub(oPage) oPage.InvokeJSExtensionFunction(frmMain.JSSELECT, oPick))
        ' The opened document's file name, without its extension, is the key, for example the key
        ' "Kx" gives a file named Kx with some extension.
        Assert.Equal(sKey, Path.GetFileNameWithoutExtension(Document(oApp).FullName))
        Assert.Equal("stored text", Encoding.UTF8.GetString(Document(oApp).Bytes))
    End Sub

    <Fact>
    Public Sub PowerPointOpenHandsThePickedDocumentToPowerPoint()
        Dim oApp As Object = Start("powerpoint", Nothing)
        Dim oPick As New JSObject
        oPick("FileKey") = "K1"
        Click(Connect(oApp), "btnOpen", Sub(oPage) oPage.InvokeJSExtensionFunction(frmMain.JSSELECT, oPick))
        ' PowerPoint receives a name made of the ODMA prefix and the key, here the prefix followed
        ' by "K1". The test stores nothing under K1.
        Assert.Equal(Common.CurrentEnvironment.ODMAPrefix & "K1", oApp.ActivePresentation.FullName)
    End Sub

    <Fact>
    Public Sub PowerPointSavingAPresentationNamedLikeTheEndOfAStoredOneStoresItApart()
        Dim oApp As Object = Start("powerpoint", "first")
        Dim oConnect As Connect = Connect(oApp)
        Dim sKey As String = SaveNew(oApp, oConnect)
        ' Substring(1) drops the first character of the stored presentation's name. For a name
        ' "abc.ppt" the new file is "bc.ppt", a name that matches the end of the stored one.
        Dim sOther As String = Path.Combine(m_sDir, oApp.ActivePresentation.Name.Substring(1))
        File.WriteAllText(sOther, "second")
        oApp.Presentations.Open(sOther, MsoTriState.msoFalse, MsoTriState.msoFalse, MsoTriState.msoTrue)
        ' The second save must get a new key, and the first document's content must stay as it
        ' was.
        Assert.NotEqual(sKey, SaveNew(oApp, oConnect))
        Assert.Equal("first", Content(sKey))
    End Sub

    <Fact>
    Public Sub WordNewRunsTheMergeMacroOnTheDocumentPickedInWord()
        Dim oApp As Word.Application = Start("word", Nothing)
        Dim sTemplate As String = Path.Combine(m_sDir, "memo.dotx")
        File.WriteAllText(sTemplate, "template")
        ' The file-open dialog's Name is preset, so the New button picks this template.
        oApp.Dialogs(Word.WdWordDialog.wdDialogFileOpen).Name = sTemplate
        Click(Connect(oApp), "btnNew")
        Assert.Equal(sTemplate, oApp.ActiveDocument.FullName)
        ' The macro runs exactly once, qualified by the template's base name "memo".
        Assert.Equal(New String() {"'memo'!DornenoDirectMerge"}, oApp.MacrosRun)
    End Sub

    <Fact>
    Public Sub ExcelSavingAStoredWorkbookChecksItIn()
        Dim oApp As Excel.Application = Start("excel", "first")
        Dim sKey As String = SaveNew(oApp, Connect(oApp))
        oApp.ActiveWorkbook.Bytes = Encoding.UTF8.GetBytes("saved by the user")
        ' The workbook's own Save, without the add-in's button, checks the content in under the
        ' key it already has.
        oApp.ActiveWorkbook.Save()
        Assert.Equal("saved by the user", Content(sKey))
        ' A save that fails, here where a folder holds the file's name, does not stop the next one checking it in.
        Dim sFile As String = oApp.ActiveWorkbook.FullName
        File.Delete(sFile)
        ' A directory at the file's path makes the next Save throw.
        Directory.CreateDirectory(sFile)
        Assert.ThrowsAny(Of Exception)(Sub() oApp.ActiveWorkbook.Save())
        ' The directory is removed so the following Save can write the file again.
        Directory.Delete(sFile)
        oApp.ActiveWorkbook.Bytes = Encoding.UTF8.GetBytes("saved again")
        oApp.ActiveWorkbook.Save()
        Assert.Equal("saved again", Content(sKey))
    End Sub

    <Fact>
    Public Sub WordClosingADocumentSavesItWithoutAsking()
        Dim oApp As Word.Application = Start("word", "first")
        Connect(oApp)
        oApp.ActiveDocument.Bytes = Encoding.UTF8.GetBytes("changed")
        ' Marking the document unsaved makes Close need a save. The file on disk must hold the new
        ' text afterwards.
        oApp.ActiveDocument.Saved = False
        oApp.ActiveDocument.Close()
        Assert.Equal("changed", File.ReadAllText(Path.Combine(m_sDir, "doc.word")))
    End Sub

End Class
