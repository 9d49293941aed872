using System;
using System.Windows.Forms;
using JoinNow.Entities;
using System.Diagnostics;
using EO.WebBrowser;
using JoinNow.Serialization;
using System.IO;
using System.Xml.Serialization;
using EO.WebEngine;

namespace JoinNow
{
  public class JoinNowWebView : IJoinNowWebView, IDisposable
  {
    /// <summary>
    /// Delegate that is called when an adfs page are shown or left
    /// </summary>
    /// <param name="bAdfsPageShown">true when an adfs page is shown, false when an adfs page is left</param>
    public delegate void AdfsPageShownOrHidden (object sender, bool bAdfsPageShown);

    /// <summary>
    /// Event that triggers when adfs paged are shown or hid
    /// </summary>
    public event AdfsPageShownOrHidden OnAdfsPageShownOrHidden;

    /// <summary>
    /// Module variables
    /// </summary>
    private WebView m_webViewMain;
    private LocalStorage m_localStorage;
    private bool m_bNewPageIsAdfs;

    /// <summary>
    /// WebView used to make web requests
    /// </summary>
    public WebView WebView { get { return m_webViewMain; } }

    /// <summary>
    /// Indicates whether the webview was initialized with preload option
    /// </summary>
    public bool UsePreLoad         { get; private set; }

    /// <summary>
    /// local storage object.
    /// </summary>
    public LocalStorage LocalStorage { get { return m_localStorage; } }

    #region Constructors
    static JoinNowWebView()
    {
      EO.Base.Runtime.Exception += new EO.Base.ExceptionEventHandler(OnRuntimeException);
      EO.Base.Runtime.EnableCrashReport = false; // Do not upload crash reports to EO
    }

    private static void OnRuntimeException(object sender, EO.Base.ExceptionEventArgs e)
    {
      Trace.Write(e.ErrorException);
    }

    public JoinNowWebView()
    {
      InitializeWebView(false);
    }

    public JoinNowWebView (bool bPreload)
    {
      InitializeWebView(bPreload);
    }
    #endregion
    #region private methods
    private void InitializeWebView(bool bPreload) 
    {
      try
      {
        UsePreLoad = bPreload;
        // Get the EO license
        EO.WebBrowser.Runtime.AddLicense("<EO_LICENSE_KEY>");

#if DEBUG
        EO.WebBrowser.Runtime.DefaultEngineOptions.RemoteDebugPort = 1234;
#endif

        // Set cache path
        EO.WebBrowser.Runtime.DefaultEngineOptions.CachePath = Common.EOCachePathLocation;
        EO.WebBrowser.Runtime.DefaultEngineOptions.DisableGPU = (Common.LoadReg("DisableEoBrowserGPU", "0") == "1");

        // More engine defaults
        EO.WebBrowser.Runtime.DefaultEngineOptions.DisableBuiltInPlugIns = true;
        EO.WebBrowser.Runtime.DefaultEngineOptions.DisableSpellChecker = true;
        EO.WebBrowser.Runtime.DefaultEngineOptions.DisableWMPointer = true;
        EO.WebBrowser.Runtime.DefaultEngineOptions.SkipWaitForLayerActivation = true;
        EO.WebBrowser.Runtime.DefaultEngineOptions.BypassUserGestureCheck = true; //E.g. allow window.open for popup
        EO.WebBrowser.Runtime.DefaultEngineOptions.AutoScanCommonPlugins = false;
        GC.Collect(); // Force a garbage collection to release ole controls in garbage (Needs to stay after BypassUserGestureCheck option, otherwise exception)

        // Use separate web page host process when available
        if (File.Exists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "eowp.exe")))
        {
          EO.Base.Runtime.EnableEOWP = true;
        }

        // start preload of webview
        PreloadTask task = null;
        
        if (bPreload)
        {
          task = EO.WebBrowser.WebView.Preload(Common.DornenoWebFullURL);
          m_webViewMain = task.WebView;
        }
        else
        {
          m_webViewMain = new WebView();
        }

        if (m_webViewMain != null) {
          // Do not unload webview when not used for long (to avoid reinitialization lagtime)
          m_webViewMain.UnloadDelay = -1;
          
          // From the WebView object, register the events
          m_webViewMain.CertificateError += new CertificateErrorHandler(CertificateErrorHandler);
          m_webViewMain.NeedClientCertificate += new GetClientCertificateHandler(NeedClientCertificateHandler);
          m_webViewMain.NeedCredentials += new NeedCredentialsHandler(NeedCredentialsHandler);

          // Browser should open popups in new window
          m_webViewMain.BeforeNavigate += new BeforeNavigateHandler(BeforeNavigate);
          
          // Catch adfs events
          m_webViewMain.LoadCompleted += new LoadCompletedEventHandler(LoadCompleted);

          // Set webview options
          BrowserOptions options = new BrowserOptions();
          options.AllowJavaScript           = true;
          options.AllowJavaScriptCloseWindow = true;
          options.AllowZooming              = false;
          m_webViewMain.SetOptions(options);

          m_webViewMain.CustomUserAgent = Common.JoinNowUserAgent;
          
          // Make sure we have JSDialog event for Windows7
          m_webViewMain.JSDialog += new JSDialogEventHandler(WebView_JSDialog);
                    
          m_localStorage = new LocalStorage(m_webViewMain);
        }

        if (task != null)
        {
          task.WaitOne();
        }
      }
      catch (Exception ex)
      {
        Trace.WriteLine(ex);
      }
    }

    

    private void LoadCompleted(object sender, LoadCompletedEventArgs e)
    {
      try
      {
        Uri uri = new Uri(e.Url);
        bool bNewPageIsAdfs = uri.GetLeftPart(UriPartial.Path).EndsWith("adfs/ls/");
        if (m_bNewPageIsAdfs != bNewPageIsAdfs)
        {
          m_bNewPageIsAdfs = bNewPageIsAdfs;

          if (OnAdfsPageShownOrHidden != null)
          {
            OnAdfsPageShownOrHidden(this, m_bNewPageIsAdfs);
          }
        }

      }
      catch (Exception ex)
      {
        Trace.WriteLine(ex);
      }
    }

    private void BeforeNavigate(object sender, BeforeNavigateEventArgs e)
    {
      try
      {
        Uri newUrl = new Uri(e.NewUrl);
        // adfs page detected?
        if (newUrl.GetLeftPart(UriPartial.Path).EndsWith("adfs/ls/"))
        {
          m_webViewMain.CustomUserAgent = null;

        }
        else
        {
          if (m_webViewMain.CustomUserAgent == null)
          {
            m_webViewMain.CustomUserAgent = Common.JoinNowUserAgent;
          }
        }
      }
      catch (Exception ex)
      {
        Trace.WriteLine(ex);
      }
    }

    private void NeedCredentialsHandler (object sender, NeedCredentialsEventArgs e)
    {
      
    }

    private void NeedClientCertificateHandler (object sender, NeedClientCertificateEventArgs e)
    {
      try
      {
        Trace.WriteLine("Client certificate requested for " + e.Host + ". \r\nContinuing without client certificate.");
        e.ContinueWithoutCertificate();
        
      }
      catch (Exception ex) { 
        Trace.Write (ex);
      }
    }

    private void CertificateErrorHandler(object sender, CertificateErrorEventArgs e)
    {
      try
      {
        Trace.WriteLine(string.Format("Certificate error, URL: {0} [{1}, {2}]", e.Url, e.ResourceType, e.ErrorCode), "ERROR");
        e.Cancel();
      }
      catch (Exception ex)
      {
        Trace.Write(ex);
      }
    }

    #endregion

    #region Popup dialogs in .Net thread

    private void WebView_JSDialog(object sender, JSDialogEventArgs e)
    {
      switch (e.DialogType)
      {
        case (JSDialogType.Alert):
          // You can popup a message box for alert and return OK.
          MessageBox.Show(e.MessageText, "Join Now", MessageBoxButtons.OK);
          e.OK();
          break;
        case (JSDialogType.Confirm):
          // You can popup a message box for confirm and return OK or Cancel according user's selection.
          if (MessageBox.Show(e.MessageText, "Join Now", MessageBoxButtons.OKCancel) == DialogResult.OK)
            e.OK();
          else
            e.Cancel();
          break;
      }
    }

    #endregion
    #region public methods and functions
    /// <summary>
    /// Register a javascript extension function, so html/javascript code can call function of this file exerciser
    /// </summary>
    /// <param name="sFunctionName"></param>
    /// <param name="JSCallbackFunction"></param>
    public void RegisterJSFunction(string sFunctionName, JSExtInvokeHandler JSCallbackFunction)
    {
      if (!string.IsNullOrEmpty(sFunctionName) && (JSCallbackFunction != null))
      {
        m_webViewMain.RegisterJSExtensionFunction(sFunctionName, JSCallbackFunction);
      }
    }

    /// <summary>
    /// Call a JS Handler
    /// </summary>
    /// <param name="sScript"></param>
    /// <returns></returns>
    public void JSAsyncCall(string sCallName, string sScript)
    {
      try
      {
        if (!string.IsNullOrEmpty(sCallName) && !string.IsNullOrEmpty(sScript))
        {
          ScriptCall call = new ScriptCall(sCallName, sScript, new ScriptCallDoneHandler(ScriptCallDone));
          m_webViewMain.QueueScriptCall(call);
        }
      }
      catch (Exception ex)
      {
        Trace.WriteLine(ex);
      }
    }

    private void ScriptCallDone(object o, ScriptCallDoneEventArgs e)
    {
      
    }

    public void Dispose()
    {
      try
      {
        if (m_localStorage != null)
        {
          m_localStorage.Dispose();
          m_localStorage = null;
        }

        if (m_webViewMain != null)
        {
          m_webViewMain.Dispose();
          m_webViewMain = null;
        }
      }
      catch (Exception ex)
      {
        Trace.WriteLine(ex);
      }
    }
    #endregion
  }
}
