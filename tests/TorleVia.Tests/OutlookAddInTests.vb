Imports Microsoft.Office.Core

''' <summary>The toolbar add-in's jobs, with the add-in loaded through its entry point as Outlook loads it.</summary>
Public Class OutlookAddInTests

    <Fact>
    Public Sub StartPutsSaveOnTheExplorerAndSendAndAttachOnAnOpenedMail()
        Dim oOutlook As New Outlook()
        Dim oExplorerBars As CommandBars = oOutlook.Application.ActiveExplorer().CommandBars
        Assert.Equal({"Save with JOIN Now"}, oOutlook.Captions(oExplorerBars("Dorneno")))

        oOutlook.NewMail("Offer", "client@example.org").Display()
        Assert.Equal({"Send & Save", "Attach"}, oOutlook.Captions(oOutlook.Application.ActiveInspector().CommandBars("Standard")))

        oOutlook.Disconnect()
        Assert.Throws(Of ArgumentException)(Function() oExplorerBars("Dorneno"))
    End Sub

    <Fact>
    Public Sub SaveWithNoMailSelectedOpensNoWindow()
        Dim oOutlook As New Outlook()
        Dim oButton As CommandBarControl = oOutlook.Application.ActiveExplorer().CommandBars("Dorneno").Controls("Save with JOIN Now")

        Dim lstSeen As List(Of String) = Outlook.Click(oButton, Sub(f) f.Close())

        Assert.Empty(lstSeen)
    End Sub

End Class
