using System;
using System.Windows.Forms;

namespace JoinNow
{
  public partial class frmWaitForUploads : Form
  {
    // Loaded strings
    string m_sMessageFormat = null;
    /// <summary>
    /// Counts timer ticks while uploads remain. It only matters up to 10, when the form becomes
    /// visible.
    /// </summary>
    int m_iTicks = 0;

    #region Constructors

    /// <summary>
    /// The culture must be set before InitializeComponent, or localized resources would load in the
    /// wrong language.
    /// </summary>
    public frmWaitForUploads()
    {
      // Set correct thread culture
      System.Threading.Thread.CurrentThread.CurrentUICulture = Common.CurrentEnvironment.User.Culture;
      System.Threading.Thread.CurrentThread.CurrentCulture = System.Threading.Thread.CurrentThread.CurrentUICulture;

      InitializeComponent();

      // Keep message format for later use
      m_sMessageFormat = lblMessage.Text;

      // Now format message
      FormatMessage();
    }

    #endregion


    #region Private methods

    private void FormatMessage()
    {
      // The format string comes from the localized label text, with {0} taking the number of
      // uploads still running.
      lblMessage.Text = string.Format(m_sMessageFormat, Common.UploadsInProgress);
    }

    private void btnAbort_Click(object sender, EventArgs e)
    {
      Close();
    }

    /// <summary>
    /// The timer interval is not set, so the default of 100 ms applies. Ten ticks are therefore
    /// about one second.
    /// </summary>
    private void tmrCheck_Tick(object sender, EventArgs e)
    {
      // Are there any uploads left?
      if (Common.UploadsInProgress == 0)
        Close();
      else
      {
        // Refresh message
        FormatMessage();
        m_iTicks++;
        // Short notice (100 msec each timer): Do not show form at once!
        if (m_iTicks == 10)  // 1 sec
        {
          // The form starts at Opacity 0. It becomes visible only if uploads are still running
          // after about a second, so short waits never flash a dialog.
          this.Opacity = 1;
        }
      }
    }
    #endregion
  }
}
