// Stand-in for the Office object model (no host program): what a COM add-in is handed by its host.
// Extensibility (IDTExtensibility2) and the ribbon interfaces of Microsoft.Office.Core, and the
// language settings of an Office program.
namespace Extensibility
{
    public enum ext_ConnectMode
    {
        ext_cm_AfterStartup = 0,
        ext_cm_Startup = 1,
    }

    public enum ext_DisconnectMode
    {
        ext_dm_HostShutdown = 0,
        ext_dm_UserClosed = 1,
    }

    /// <summary>The calls an Office program makes on a COM add-in it loads.</summary>
    public interface IDTExtensibility2
    {
        void OnConnection(object Application, ext_ConnectMode ConnectMode, object AddInInst, ref System.Array custom);
        void OnDisconnection(ext_DisconnectMode RemoveMode, ref System.Array custom);
        void OnAddInsUpdate(ref System.Array custom);
        void OnStartupComplete(ref System.Array custom);
        void OnBeginShutdown(ref System.Array custom);
    }
}

namespace Microsoft.Office.Core
{
    /// <summary>Asked by the Office program for the ribbon XML of the add-in.</summary>
    public interface IRibbonExtensibility
    {
        string GetCustomUI(string RibbonID);
    }

    /// <summary>The ribbon control whose callback the Office program calls.</summary>
    public interface IRibbonControl
    {
        string Id { get; }
        string Tag { get; }
    }

    public enum MsoAppLanguageID
    {
        msoLanguageIDUI = 2,
    }

    /// <summary>The languages of the Office program; this stand-in is an English (1033) Office.</summary>
    public class LanguageSettings
    {
        public int LanguageID(MsoAppLanguageID Id)
        {
            return 1033;
        }
    }
}
