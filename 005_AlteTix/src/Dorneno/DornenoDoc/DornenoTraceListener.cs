/*
 * Writes trace output to daily text files. Every Write and WriteLine overload first records the
 * stack frame three levels above itself, if none is pending. Each then funnels through
 * Write(object, category) or Write(string, category) into WriteLog. WriteLog drops repeats and
 * filtered threads, builds a tab-separated line with timestamp, category, calling method and
 * indented message, and appends it in code page 1252 with a few retries. The pending frame is the
 * state shared across the overloads, and WriteLog clears it after use. Static helpers register a
 * listener once per process from registry settings, or write one line straight to a file outside
 * any listener.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Text;
using System.Diagnostics;
using System.IO;
using System.Threading;
using Microsoft.Win32;

namespace Dorneno.DornenoDoc
{
  /// <summary>
  /// File trace listener that appends to "DORNENO-&lt;service&gt;-yyyyMMdd.txt" in the configured
  /// folder, one file per day.
  /// </summary>
  public class DornenoTraceListener : TraceListener
  {
    #region publics
    /// <summary>
    /// Raised from Write(object, category) for any OutOfMemoryException passed in, even when
    /// LogExceptions is false.
    /// </summary>
    public delegate void OutOfMemoryExceptionCaugth(Exception ex);
    public event OutOfMemoryExceptionCaugth OnOutOfMemoryExceptionCaught;

    /// <summary>
    /// Set by the constructor to "DORNENO-" plus the service name; WriteLog appends "-" and the
    /// yyyyMMdd date plus ".txt".
    /// </summary>
    public string TraceFileBaseName = "";
    public string TraceFilePath = "";
    public bool LogExceptions = true;
    public bool LogExceptionStackTrace = true;
    public bool WriteConsoleOut = false;

    public DornenoTraceListener(string sServiceName, string sPath)
    {
      TraceFileBaseName = "DORNENO-" + sServiceName;
      TraceFilePath = sPath;

      // A folder that cannot be created is ignored here; later writes to it fail through their
      // retries and are dropped.
      if (!Directory.Exists(sPath))
      {
        try
        {
          Directory.CreateDirectory(sPath);
        }
        catch { }
      }
    }

    private static readonly object s_oAddLock = new object();
    private static bool s_bAdded;

    /// <summary>
    /// Adds one listener to Trace.Listeners, once per process (not when one of this class is
    /// there already). It writes to the folder of the client's "TraceFilePath" setting (HKCU
    /// "Software\VB and VBA Program Settings\DornenoDirect", else HKLM
    /// "Software\Dorneno\DornenoDirect"), or to the temp folder when none is set; the service
    /// name is the process name, so each host program keeps its own daily file.
    /// </summary>
    public static void AddTraceListener()
    {
      lock (s_oAddLock)
      {
        if (s_bAdded)
          return;
        // The flag is set before the scan of existing listeners, so after the first call every
        // later call returns at once, even if this one found a listener already registered.
        s_bAdded = true;

        foreach (TraceListener oListener in Trace.Listeners)
        {
          if (oListener is DornenoTraceListener)
            return;
        }

        string sPath = GetTraceFilePath();
        if (string.IsNullOrEmpty(sPath))
          sPath = Path.GetTempPath();
        Trace.Listeners.Add(new DornenoTraceListener(Process.GetCurrentProcess().ProcessName, sPath));
      }
    }

    private static string GetTraceFilePath()
    {
      try
      {
        // The HKCU key wins whenever it exists, even without a TraceFilePath value. HKLM is read
        // only when the HKCU key is absent, and a missing value gives an empty string.
        using (RegistryKey oKey = Registry.CurrentUser.OpenSubKey("Software\\VB and VBA Program Settings\\DornenoDirect", false)
                                  ?? Registry.LocalMachine.OpenSubKey("Software\\Dorneno\\DornenoDirect", false))
        {
          if (oKey != null)
            return Convert.ToString(oKey.GetValue("TraceFilePath", string.Empty));
        }
      }
      catch (Exception ex)
      {
        System.Diagnostics.Trace.Write(ex);
      }
      return string.Empty;
    }

    /// <summary>
    /// Appends one line without category or caller columns, using the listener's file name pattern.
    /// StreamWriter writes UTF-8 rather than code page 1252, and a failure goes to Trace.Write,
    /// reaching every registered listener.
    /// </summary>
    internal static void WriteToTraceListenerFile(string sServiceName, string sPath, string sMessage)
    {
      if (!Directory.Exists(sPath))
      {
        try
        {
          Directory.CreateDirectory(sPath);
        }
        catch { }
      }

      string sFilePath = Path.Combine(sPath, "DORNENO-" + sServiceName + "-" + DateTime.Now.ToString("yyyyMMdd") + ".txt");
      string sText = DateTime.Now.ToString("yyyyMMddHHmmss") + "\t\t" + sMessage;

      try
      {
        using (StreamWriter sw = new StreamWriter(sFilePath, true))
        {
          sw.WriteLine(sText);
          sw.Close();
        }
      }
      catch (Exception exc)
      {
        System.Diagnostics.Trace.Write(exc);
      }
    }
    #endregion

    #region TraceListener Members

    /// <summary>
    /// Fail, Flush and Close do nothing: assertion failures are not logged here, and each write
    /// already opens and closes the file itself.
    /// </summary>
    public override void Fail(string message)
    {
    }

    public override void Fail(string message, string detailMessage)
    {
    }

    public override void Flush()
    {
    }

    public override void Write(object o)
    {
      // StackFrame(3) skips this method and the two frames above it. The null check keeps the
      // frame taken by the first overload entered, so nested overload calls do not overwrite it.
      if (m_StackFrame == null)
        m_StackFrame = new StackFrame(TRACE_DEPTH, true);

      Write(o, "");
    }

    public override void Write(object o, string category)
    {
      if (m_StackFrame == null)
        m_StackFrame = new StackFrame(TRACE_DEPTH, true);

      if (o is Exception)
      {
        // With LogExceptionStackTrace, message and stack trace are joined by CRLF, which WriteLog
        // indents as continuation lines.
        if (LogExceptions)
        {
          Exception ex = (Exception)o;
          if (LogExceptionStackTrace)
            Write(ex.Message + "\r\n" + ex.StackTrace, category);
          else
            Write(ex.Message, category);
        }
        if (o is OutOfMemoryException && OnOutOfMemoryExceptionCaught != null)
          OnOutOfMemoryExceptionCaught((Exception)o);
      }
      else
        Write(Convert.ToString(o), category);
    }

    public override void Write(string message)
    {
      if (m_StackFrame == null)
        m_StackFrame = new StackFrame(TRACE_DEPTH, true);

      WriteLog(message, "");
    }

    public override void Write(string message, string category)
    {
      if (m_StackFrame == null)
        m_StackFrame = new StackFrame(TRACE_DEPTH, true);

      WriteLog(message, category);
    }

    private string m_sLastMessage = "";
    /// <summary>
    /// A message identical to the previous one written by this listener instance is dropped.
    /// A dropped message leaves m_StackFrame set, so the next log line
    /// reports the wrong caller.
    /// </summary>
    private void WriteLog(string message, string category)
    {
      // The comparison is against the last message this instance actually wrote, so alternating
      // messages all pass; only back-to-back duplicates are dropped.
      if (String.Compare(m_sLastMessage, message) != 0)
      {
        // Once IsolateThread has been called, only threads whose hash code is in the static list
        // are written; an exception from the lookup is ignored and the line is written.
        if (m_iIsolatedThreads != null)
        {
          try
          {
            if (m_iIsolatedThreads.IndexOf(Thread.CurrentThread.GetHashCode()) < 0)
              return;
          }
          catch { }
        }
        
        // Remembered only after the thread filter, so text skipped on another thread does not
        // block the same text from an isolated thread.
        m_sLastMessage = message;
        string fileName = TraceFileBaseName + "-" + DateTime.Now.ToString("yyyyMMdd") + ".txt";
        StringWriter sw = new StringWriter();

        DateTime now = DateTime.Now;
        // Each line is: timestamp, tab, category (empty when none), tab, Namespace.Type.Method of
        // the recorded frame, two tabs, message.
        string sOutputLine = now.ToString("yyyyMMddHHmmss") + "\t" + category + "\t";
        sw.Write(sOutputLine);
        if (WriteConsoleOut)
          Console.Write(sOutputLine);

        #region get where from

        try
        {
          sOutputLine = m_StackFrame.GetMethod().DeclaringType.Namespace + "." + m_StackFrame.GetMethod().DeclaringType.Name + "." + m_StackFrame.GetMethod().Name + "\t\t";
        }
        catch
        {
          // Three tabs keep the column count when the frame, its method or its type is missing.
          sOutputLine = "\t\t\t";
        }

        sw.Write(sOutputLine);
        if (WriteConsoleOut)
          Console.Write(sOutputLine);

        #endregion get where from

        // Cleared so the next public call records a fresh frame.
        m_StackFrame = null;
        // Continuation lines get two tabs, and each indent level adds one tab in front and one per
        // continuation. With IndentLevel 1, "a\r\nb" becomes "\ta\r\n\t\t\tb".
        message = message.Replace("\r\n", "\r\n\t\t");

        for (int i = 0; i < this.IndentLevel; i++)
        {
          message = "\t" + message;
          message = message.Replace("\r\n", "\r\n\t");
        }

        sw.Write(message + "\r\n");
        if (WriteConsoleOut)
          Console.Write(message + "\r\n");

        // The line is encoded once, so every retry below writes the same bytes.
        byte[] bytes = System.Text.Encoding.GetEncoding(1252).GetBytes(sw.ToString());
        int retryCounter = 0;
        while (true)
        {
          try
          {
            // FileShare.Write lets other writers append to the same daily file at once. Up to six
            // attempts are made with 10 ms pauses, after which the line is dropped silently.
            using (Stream fs = new FileStream(Path.Combine(this.TraceFilePath, fileName), FileMode.Append, FileAccess.Write, FileShare.Write))
            {
              fs.Write(bytes, 0, bytes.Length);
              fs.Close();
            }
            break;
          }
          catch { }
          retryCounter++;
          if (retryCounter > 5)
            break;
          System.Threading.Thread.Sleep(10);
        } // while

        sw.Close();
      }
    }

    private StackFrame m_StackFrame;
    private const int TRACE_DEPTH = 3;

    public override void WriteLine(object o)
    {
      if (m_StackFrame == null)
        m_StackFrame = new StackFrame(TRACE_DEPTH, true);
      Write(o);
    }

    public override void WriteLine(object o, string category)
    {
      if (m_StackFrame == null)
        m_StackFrame = new StackFrame(TRACE_DEPTH, true);
      Write(o, category);
    }

    public override void Close()
    {
    }

    public override void WriteLine(string message)
    {
      if (m_StackFrame == null)
        m_StackFrame = new StackFrame(TRACE_DEPTH, true);
      Write(message);
    }

    public override void WriteLine(string message, string category)
    {
      if (m_StackFrame == null)
        m_StackFrame = new StackFrame(TRACE_DEPTH, true);
      Write(message, category);
    }

    public override string Name
    {
      get
      {
        return base.Name;
      }
      set
      {
        base.Name = value;
      }
    }

    #endregion

    #region isolated threads
    /// <summary>
    /// Static, so IsolateThread on any instance affects every instance; null means no filtering.
    /// </summary>
    private static ArrayList m_iIsolatedThreads = null;
    public void IsolateThread(int iThreadHashCode)
    {
      if (m_iIsolatedThreads == null)
        m_iIsolatedThreads = new ArrayList();
      m_iIsolatedThreads.Add(iThreadHashCode);
    }

    /// <summary>
    /// Removes one occurrence of the hash code. The list stays non-null even when emptied, so with
    /// no entries left no thread is written.
    /// </summary>
    public void ExcludeThread(int iThreadHashCode)
    {
      if (m_iIsolatedThreads != null)
        m_iIsolatedThreads.Remove(iThreadHashCode);
    }
    #endregion

  }
}
