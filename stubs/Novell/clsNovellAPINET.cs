// Plain stand-in for the Novell NetWare client wrapper: no NetWare client runs on this machine,
// so nobody is logged in to it.
public class clsNovellAPINET
{
    /// <summary>The NetWare user logged in on this machine: none.</summary>
    public string WhoAmI()
    {
        return string.Empty;
    }
}
