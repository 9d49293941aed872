' Common contract each host add-in implements so Connect can forward ribbon callbacks and
' shutdown.
Imports Microsoft.Office.Core
Imports JoinNow

Public Interface OfficeAddin

    Function GetCustomUI(ByVal ribbonID As String) As String

    Function GetGlobal() As AddinGlobal

    Function App() As Object

    Sub ProcessAction(ByVal control As IRibbonControl)

    Sub Dispose()

End Interface
