Option Explicit On

''' <summary>
''' The contract of an external plug-in: a type in the assembly named by HKLM
''' "Software\Dorneno\DornenoDirect\ExternalPlugin" (values Assembly and Type), made with
''' Activator.CreateInstance. In Outlook and GroupWise DornenoOdmaClass calls it before and after
''' a mail is filed, with the parameters its caller passes (e.g. the ODMA id and the mail item).
''' </summary>
Public Interface IDornenoDirectPlugin
    Sub BeforeRegistry(ByVal bParams() As Object)
    Sub AfterRegistry(ByVal bParams() As Object)
End Interface
