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

    ''' <summary>Loads the add-in as Outlook does when it starts.</summary>
    Public Sub New()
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
    ''' Clicks the button; while its dialogs run, each window that opens is passed to the handler
    ''' (once) and its type name is returned in order of opening.
    ''' </summary>
    Public Shared Function Click(ByVal oButton As CommandBarControl, ByVal oHandler As Action(Of Form)) As List(Of String)
        Dim lstSeen As New List(Of String)
        Dim lstHandled As New List(Of Form)
        Dim oTimer As New Timer With {.Interval = 300}
        AddHandler oTimer.Tick, Sub()
                                    For Each oForm As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form).ToArray()
                                        If oForm.Visible AndAlso Not lstHandled.Contains(oForm) Then
                                            lstHandled.Add(oForm)
                                            lstSeen.Add(oForm.GetType().Name)
                                            oHandler(oForm)
                                        End If
                                    Next
                                End Sub
        oTimer.Start()
        Try
            DirectCast(oButton, CommandBarButton).Execute()
        Finally
            oTimer.Stop()
        End Try
        Return lstSeen
    End Function

    ''' <summary>Presses the form's button of that name, as a user's click does.</summary>
    Public Shared Sub Press(ByVal oForm As Form, ByVal sButton As String)
        DirectCast(oForm.Controls.Find(sButton, True).Single(), Button).PerformClick()
    End Sub

End Class
