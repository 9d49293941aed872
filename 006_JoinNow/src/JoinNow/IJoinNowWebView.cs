using System;
using EO.WebBrowser;

namespace JoinNow.Serialization
{
    /// <summary>The web client as the main form talks to it.</summary>
    public interface IJoinNowWebView : IDisposable
    {
        WebView WebView { get; }
        void RegisterJSFunction(string sFunctionName, JSExtInvokeHandler JSCallbackFunction);
        void JSAsyncCall(string sCallName, string sScript);
    }
}
