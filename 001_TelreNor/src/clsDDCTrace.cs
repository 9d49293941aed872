using System;

namespace TelreNor
{
    /// <summary>The library's trace: one line a call to the trace listeners of the process.</summary>
    public static class clsDDCTrace
    {
        public static void Trace(string sWhere, string sWhat)
        {
            System.Diagnostics.Trace.WriteLine(sWhere + ": " + sWhat, "DDC");
        }

        public static void Trace(string sWhere, string sWhat, string sDetail)
        {
            System.Diagnostics.Trace.WriteLine(sWhere + ": " + sWhat + " (" + sDetail + ")", "DDC");
        }

        public static void LogError(string sWhere, Exception ex)
        {
            System.Diagnostics.Trace.WriteLine(sWhere + ": " + ex, "DDC error");
        }
    }
}
