// Plain stand-in for the embedded browser library: it renders nothing and runs no engine.
// The option objects only hold the values set on them.
namespace EO.WebEngine
{
    /// <summary>Settings of the (absent) engine.</summary>
    public class EngineOptions
    {
        public int RemoteDebugPort { get; set; }
        public string CachePath { get; set; }
        public bool DisableGPU { get; set; }
        public bool DisableBuiltInPlugIns { get; set; }
        public bool DisableSpellChecker { get; set; }
        public bool DisableWMPointer { get; set; }
        public bool SkipWaitForLayerActivation { get; set; }
        public bool BypassUserGestureCheck { get; set; }
        public bool AutoScanCommonPlugins { get; set; }
    }

    /// <summary>Per-view settings, handed to <see cref="EO.WebBrowser.WebView.SetOptions"/>.</summary>
    public class BrowserOptions
    {
        public bool AllowJavaScript { get; set; }
        public bool AllowJavaScriptCloseWindow { get; set; }
        public bool AllowZooming { get; set; }
    }
}
