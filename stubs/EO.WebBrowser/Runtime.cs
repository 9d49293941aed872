// Plain stand-in for the embedded browser library: it renders nothing and runs no engine.
// The runtime classes only keep the settings the callers give them.
namespace EO.Base
{
    /// <summary>Handler of <see cref="Runtime.Exception"/>.</summary>
    public delegate void ExceptionEventHandler(object sender, ExceptionEventArgs e);

    /// <summary>Carries an exception raised inside the engine.</summary>
    public class ExceptionEventArgs : System.EventArgs
    {
        internal ExceptionEventArgs(System.Exception error) { ErrorException = error; }

        public System.Exception ErrorException { get; }
    }

    /// <summary>Process-wide settings of the engine. No engine runs, so nothing raises the event.</summary>
    public static class Runtime
    {
        public static event ExceptionEventHandler Exception;

        public static bool EnableCrashReport { get; set; }

        public static bool EnableEOWP { get; set; }
    }
}

namespace EO.WebBrowser
{
    using EO.WebEngine;

    /// <summary>Browser-wide settings.</summary>
    public static class Runtime
    {
        private static string s_license;

        /// <summary>Keeps the string; checks nothing and makes no key.</summary>
        public static void AddLicense(string license) { s_license = license; }

        public static EngineOptions DefaultEngineOptions { get; } = new EngineOptions();

        /// <summary>The older name of DefaultEngineOptions.RemoteDebugPort.</summary>
        public static int RemoteDebugPort
        {
            get { return DefaultEngineOptions.RemoteDebugPort; }
            set { DefaultEngineOptions.RemoteDebugPort = value; }
        }
    }
}
