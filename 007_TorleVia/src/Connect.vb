Option Explicit On

''' <summary>
''' The add-in as Outlook loads it: on connection it builds the toolbar with Outlook's application,
''' and on disconnection it removes it again.
''' </summary>
Public Class Connect
    Implements Extensibility.IDTExtensibility2

    Private m_AddIn As OutlookAddIn

    Public Sub OnConnection(ByVal Application As Object, ByVal ConnectMode As Extensibility.ext_ConnectMode, ByVal AddInInst As Object, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnConnection
        m_AddIn = New OutlookAddIn(Application)
        m_AddIn.Initialize()
    End Sub

    Public Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection
        m_AddIn.TearDown()
    End Sub

    Public Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate
    End Sub

    Public Sub OnStartupComplete(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete
    End Sub

    Public Sub OnBeginShutdown(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown
    End Sub

End Class
