namespace JoinNow
{
    /// <summary>The client's trace file, as the host add-ins start it: Dorneno's trace listener.</summary>
    public static class DornenoTraceListener
    {
        public static void AddTraceListener()
        {
            Dorneno.DornenoDoc.DornenoTraceListener.AddTraceListener();
        }
    }
}
