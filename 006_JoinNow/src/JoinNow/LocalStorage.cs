/*
 * Reads, writes and removes page local-storage entries by running script functions named in the
 * loaded page, through the given WebView. Writes are queued, while reads and removals wait for a
 * script result.
 */
using EO.WebBrowser;
using JoinNow;
using System;

namespace JoinNow
{
  public class LocalStorage : IDisposable
  {
    private WebView m_webView;

    public LocalStorage(WebView webView)
    {
      m_webView = webView;
    }

    public void SetValue(string sKey, string sValue)
    {
      try
      {
        if (m_webView != null)
        {
          m_webView.QueueScriptCall("SetDataInLocalStorage(" + JSEncodeQuoted(sKey) + "," + JSEncodeQuoted(sValue) + ");");
        }
      }
      catch (Exception ex)
      {
        System.Diagnostics.Trace.WriteLine(ex);
      }
    }

    public string GetValue(string sKey)
    {
      string sValue = string.Empty;
      try
      {
        if (!string.IsNullOrEmpty(sKey))
        {
          if (m_webView != null)
          {
            // A non-string result becomes null through the "as" cast, not the empty default.
            sValue = (m_webView.EvalScript("GetDataFromLocalStorage(" + JSEncodeQuoted(sKey) + ")", true) as string);
          }
        }
      }
      catch (Exception ex)
      {
        System.Diagnostics.Trace.WriteLine(ex);
      }

      return sValue;
    }

    public bool RemoveValue(string sKey)
    {
      bool bResult = false;
      try
      {
        if (!string.IsNullOrEmpty(sKey))
        {
          if (m_webView != null)
          {
            // If the script returns anything but a bool, the cast throws, and the catch leaves
            // false.
            bResult = (bool)m_webView.EvalScript("RemoveDataFromLocalStorage(" + JSEncodeQuoted(sKey) + ")", true);
          }
        }
      }
      catch (Exception ex)
      {
        System.Diagnostics.Trace.WriteLine(ex);
      }

      return bResult;
    }

    private string JSEncode(string sValue)
    {
      if (!string.IsNullOrEmpty(sValue))
      {
        // Backslashes are doubled first, so the escapes added afterwards are not doubled again.
        return sValue.Replace("\\", "\\\\")
                     .Replace("\'", "\\\'")
                     .Replace("\r", "\\r")
                     .Replace("\n", "\\n");
      }

      return string.Empty;
    }


    private string JSEncodeQuoted (string s)
    {
      // For example, it's becomes 'it\'s' and empty becomes '', but null becomes bare null.
      return s == null ? "null" : "\'" + JSEncode(s) + "\'";
    }

    public void Dispose()
    {
      // Only drops the reference; the WebView's owner disposes it.
      m_webView = null;
    }
  }
}
