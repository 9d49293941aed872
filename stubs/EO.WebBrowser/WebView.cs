// Plain stand-in for the embedded browser library: it renders nothing, loads nothing and runs
// no JavaScript. The view records what it is asked to do, so callers and tests can see it.
using System;
using System.Collections.Generic;
using EO.WebEngine;

namespace EO.WebBrowser
{
    public class WebView : IDisposable
    {
        private readonly object m_lock = new object();
        private readonly Dictionary<string, JSExtInvokeHandler> m_functions = new Dictionary<string, JSExtInvokeHandler>();
        private readonly List<string> m_queuedScripts = new List<string>();
        private BrowserOptions m_options;

        public event CertificateErrorHandler CertificateError;
        public event GetClientCertificateHandler NeedClientCertificate;
        public event NeedCredentialsHandler NeedCredentials;
        public event BeforeNavigateHandler BeforeNavigate;
        public event LoadCompletedEventHandler LoadCompleted;
        public event JSDialogEventHandler JSDialog;

        public WebView() { }

        /// <summary>Returns a task whose view has already "loaded" the url.</summary>
        public static PreloadTask Preload(string url)
        {
            WebView view = new WebView();
            view.LoadUrl(url);
            return new PreloadTask(view);
        }

        public int UnloadDelay { get; set; }

        public string CustomUserAgent { get; set; }

        /// <summary>The url last passed to LoadUrl.</summary>
        public string Url { get; private set; }

        /// <summary>Records the url, then raises BeforeNavigate and LoadCompleted with it. Fetches nothing.</summary>
        public void LoadUrl(string url)
        {
            Url = url;
            BeforeNavigate?.Invoke(this, new BeforeNavigateEventArgs(url));
            LoadCompleted?.Invoke(this, new LoadCompletedEventArgs(url));
        }

        public void SetOptions(BrowserOptions options) { m_options = options; }

        /// <summary>Keeps the handler under the name; a later registration under the same name replaces it.</summary>
        public void RegisterJSExtensionFunction(string name, JSExtInvokeHandler handler)
        {
            if (name == null) throw new ArgumentNullException(nameof(name));
            if (handler == null) throw new ArgumentNullException(nameof(handler));
            lock (m_lock) { m_functions[name] = handler; }
        }

        /// <summary>
        /// Calls the handler registered under the name as the page's JavaScript would, and returns the
        /// ReturnValue it set. This is how an example or a test plays the page's part.
        /// </summary>
        public object InvokeJSExtensionFunction(string name, params object[] args)
        {
            JSExtInvokeHandler handler;
            lock (m_lock)
            {
                if (name == null || !m_functions.TryGetValue(name, out handler))
                    throw new InvalidOperationException("No JavaScript extension function is registered under the name '" + name + "'.");
            }
            JSExtInvokeArgs e = new JSExtInvokeArgs(name, args ?? new object[0]);
            handler(this, e);
            return e.ReturnValue;
        }

        /// <summary>Keeps the script in QueuedScripts. Runs nothing.</summary>
        public void QueueScriptCall(string script)
        {
            lock (m_lock) { m_queuedScripts.Add(script); }
        }

        /// <summary>Keeps the call's script in QueuedScripts, then calls its done handler. Runs nothing.</summary>
        public void QueueScriptCall(ScriptCall call)
        {
            if (call == null) throw new ArgumentNullException(nameof(call));
            QueueScriptCall(call.Script);
            call.Done?.Invoke(this, new ScriptCallDoneEventArgs());
        }

        /// <summary>The scripts queued so far, oldest first (a snapshot).</summary>
        public IReadOnlyList<string> QueuedScripts
        {
            get { lock (m_lock) { return m_queuedScripts.ToArray(); } }
        }

        /// <summary>Evaluates nothing: always returns null.</summary>
        public object EvalScript(string script, bool flag) { return null; }

        /// <summary>Forgets the registered functions.</summary>
        public void Dispose()
        {
            lock (m_lock) { m_functions.Clear(); }
        }
    }

    /// <summary>Result of WebView.Preload: the view is ready at once.</summary>
    public class PreloadTask
    {
        internal PreloadTask(WebView view) { WebView = view; }

        public WebView WebView { get; }

        /// <summary>Returns at once: nothing is loading.</summary>
        public void WaitOne() { }
    }
}
