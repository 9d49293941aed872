/*
 * Passes a list of GroupWise items to the shared main form and shows it modally in collapsed
 * action mode. The current foreground window is its owner. If showing with that owner throws, the
 * form is shown again without an owner. Any other error is only traced.
 */
using System.Diagnostics;
using System.Collections.Generic;
using System.Windows.Forms;
using System;
using System.Security;
using System.Security.Permissions;
using System.Xml.Serialization;
using System.Runtime.InteropServices;


namespace JoinNow
{
  public class GroupwiseItemProcessor
  {
#pragma warning disable 0108
    public frmMain JoinNowForm = null;
#pragma warning restore 0108
    [DllImport("user32.dll", CharSet = CharSet.Auto)]
    static extern IntPtr GetForegroundWindow();

    // overloaded, for encapsulated objects (email plugin)
    public void SaveInDorneno(List<GroupwiseItem> lstGroupwiseItems)
    {
      try
      {
        if (JoinNowForm != null)
        {
          JoinNowForm.CurrentApplicationType = Entities.JoinNowAppType.Groupwise;
          JoinNowForm.Appmode     = Entities.JoinNowAppMode.CollapsedActionForm;
          // The items are assigned before ShowDialog, so the form holds them for the whole modal
          // run.
          JoinNowForm.GroupwiseItems = lstGroupwiseItems;
          try
          {
            // show form with Owner window handle set
            IntPtr windowHandle = GetForegroundWindow();
            JoinNowForm.ShowDialog(new WindowWrapper(windowHandle));
          }
          catch (Exception e)
          {
            Trace.WriteLine("Error : error in ShowDialog with owner window ! ");
            Trace.WriteLine(e);
            // Fallback path: without an owner the dialog may not stay on top of the calling
            // window.
            JoinNowForm.ShowDialog();
          }
        }
      }
      catch (Exception ex)
      {
        Trace.WriteLine(ex);
      }
    }


  }
}
