Imports Microsoft.Office.Core
Imports OL = Microsoft.Office.Interop.Outlook

''' <summary>
''' Plays Outlook for the tests: an Outlook application that loads the add-in through its entry
''' point, and a watcher that acts on the windows a click opens while the click's dialog runs.
''' </summary>
Friend Class Outlook

    Public ReadOnly Application As New OL.Application()
    Private ReadOnly m_AddIn As New TorleVia.Connect()
    Private m_aCustom As Array = New Object() {}

    ''' <summary>Points the client's environment at the server stand-in that tests/run started.</summary>
    Shared Sub New()
        Dim sUrl As String = Environment.GetEnvironmentVariable("JOINNOW_SERVER")
        SaveSetting("DornenoDirect", "Config", "ServerLocation", sUrl)
        SaveSetting("DornenoDirect", "Config", "DornenoWebLocation", sUrl)
    End Sub

    ''' <summary>Loads the add-in as Outlook does when it starts; nobody has logged on to the server yet.</summary>
    Public Sub New()
        FenbeTra.mdlGlobal.CurrentEnvironment.User = Nothing
        m_AddIn.OnConnection(Application, Extensibility.ext_ConnectMode.ext_cm_Startup, Nothing, m_aCustom)
        m_AddIn.OnStartupComplete(m_aCustom)
    End Sub

    Public Sub Disconnect()
        m_AddIn.OnBeginShutdown(m_aCustom)
        m_AddIn.OnDisconnection(Extensibility.ext_DisconnectMode.ext_dm_HostShutdown, m_aCustom)
    End Sub

    Public Function NewMail(ByVal sSubject As String, ByVal sTo As String) As OL.MailItem
        Dim oMail As OL.MailItem = Application.CreateItem(OL.OlItemType.olMailItem)
        oMail.Subject = sSubject
        oMail.Recipients.Add(sTo)
        oMail.Body = "Text of " & sSubject
        Return oMail
    End Function

    Public Function Captions(ByVal oBar As CommandBar) As String()
        Return oBar.Controls.Cast(Of CommandBarControl).Select(Function(c) c.Caption).ToArray()
    End Function

    ''' <summary>
    ''' Clicks the button and, while its dialogs run, plays the user: each step acts on the window
    ''' opened last once it is of the step's type (one step a tick of 300 ms). A window still open
    ''' 30 s after the click is closed. Returns the type names of the windows seen, in order of opening.
    ''' </summary>
    Public Shared Function Click(ByVal oButton As CommandBarControl, ParamArray aSteps() As (Form As String, Act As Action(Of Form))) As List(Of String)
        Dim lstSeen As New List(Of String)
        Dim lstKnown As New List(Of Form)
        Dim qSteps As New Queue(Of (Form As String, Act As Action(Of Form)))(aSteps)
        Dim oTimer As New Timer With {.Interval = 300}
        Dim nTicks As Integer = 0
        AddHandler oTimer.Tick, Sub()
                                    nTicks += 1
                                    Dim aOpen As Form() = System.Windows.Forms.Application.OpenForms.Cast(Of Form).Where(Function(f) f.Visible).ToArray()
                                    For Each oForm As Form In aOpen.Except(lstKnown).ToArray()
                                        lstKnown.Add(oForm)
                                        lstSeen.Add(oForm.GetType().Name)
                                    Next
                                    If qSteps.Count > 0 AndAlso aOpen.Length > 0 AndAlso aOpen.Last().GetType().Name = qSteps.Peek().Form Then
                                        qSteps.Dequeue().Act(aOpen.Last())
                                    ElseIf nTicks > 100 AndAlso aOpen.Length > 0 Then
                                        aOpen.Last().Close()
                                    End If
                                End Sub
        oTimer.Start()
        Try
            DirectCast(oButton, CommandBarButton).Execute()
        Finally
            oTimer.Stop()
        End Try
        Return lstSeen
    End Function

    ''' <summary>
    ''' Presses the form's button of that name, as a user's click does, once the watcher's tick
    ''' has ended (a click may open a dialog of its own).
    ''' </summary>
    Public Shared Sub Press(ByVal oForm As Form, ByVal sButton As String)
        Dim oButton As Button = DirectCast(oForm.Controls.Find(sButton, True).Single(), Button)
        oForm.BeginInvoke(New Action(AddressOf oButton.PerformClick))
    End Sub

    ''' <summary>Logs on as a user of the server stand-in's seed, as the user types it.</summary>
    Public Shared Sub LogOn(ByVal oForm As Form)
        oForm.Controls.Find("cmbUserName", True).Single().Text = "anna"
        oForm.Controls.Find("txtPassWord", True).Single().Text = "welcome1"
        Press(oForm, "btnLogin")
    End Sub

    ''' <summary>Picks a top book of the wizard's book tree by its name.</summary>
    Public Shared Function PickBook(ByVal sBook As String) As Action(Of Form)
        Return Sub(oForm)
                   Dim tvBooks As TreeView = oForm.Controls.Find("tvBooks", True).Single()
                   tvBooks.SelectedNode = tvBooks.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = sBook)
               End Sub
    End Function

    ''' <summary>Picks the document of the book with that subject in the open wizard's document list.</summary>
    Public Shared Function PickDocument(ByVal sBook As String, ByVal sSubject As String) As Action(Of Form)
        Return Sub(oForm)
                   Dim sItems As String = IO.Path.Combine(Environment.GetEnvironmentVariable("JOINNOW_STORE"), "items")
                   Dim sKey As String = IO.Directory.GetFiles(sItems, "*.xml").Select(Function(f) XElement.Load(f)) _
                       .Single(Function(d) d.Element("PARENTKEY").Value = sBook AndAlso d.Element("SUBJECT").Value = sSubject).Element("ITEMKEY").Value
                   Dim oList As FenbeTra.SelectRelItemControl = oForm.Controls.Find("oSelectRelItem", True).Single()
                   oList.Selection.Add(sKey)
                   oList.UpdateSelectedItems(sKey, True)
               End Sub
    End Function

    ''' <summary>Picks the file of the open wizard's file picker, as the user ticks its row in Outlook.</summary>
    Public Shared Sub PickFile(ByVal oForm As Form)
        Dim oRows As New List(Of FenbeTra.RowPicker)
        Dim oFind As Action(Of Control) = Sub(oParent)
                                               oRows.AddRange(oParent.Controls.OfType(Of FenbeTra.RowPicker)())
                                               For Each oChild As Control In oParent.Controls
                                                   oFind(oChild)
                                               Next
                                           End Sub
        oFind(oForm)
        oRows.Single().Selected = True
        DirectCast(oRows.Single().Controls.Find("chkFile", False).Single(), CheckBox).Checked = True
    End Sub

    ''' <summary>The file stored with each new document of the book that has this subject.</summary>
    Public Shared Function FiledText(ByVal sBook As String, ByVal sSubject As String) As String()
        Dim sItems As String = IO.Path.Combine(Environment.GetEnvironmentVariable("JOINNOW_STORE"), "items")
        Dim aItems As XElement() = IO.Directory.GetFiles(sItems, "*.xml").Select(Function(f) XElement.Load(f)).ToArray()
        Return aItems.Where(Function(d) d.Element("PARENTKEY").Value = sBook AndAlso d.Element("SUBJECT").Value = sSubject) _
                     .SelectMany(Function(d) aItems.Where(Function(b) b.Element("PARENTKEY").Value = d.Element("ITEMKEY").Value)) _
                     .Select(Function(b) IO.File.ReadAllText(IO.Path.Combine(sItems, b.Element("ITEMKEY").Value & ".bin"))).ToArray()
    End Function

End Class
