// Stand-in for the Office object model (no host program): Microsoft.Office.Interop.Excel.
// Nothing of the spreadsheet program is called; the type makes the namespace exist.
namespace Microsoft.Office.Interop.Excel
{
    [System.Runtime.InteropServices.ProgId("Excel.Application")]
    public class Application
    {
    }
}
