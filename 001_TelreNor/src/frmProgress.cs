/*
 * Shows a fixed-size dialog with a status label, a progress bar and a speed label, all laid out in
 * code. The caller drives it: FadeIn to show it, SetProgress and SetSpeed while work runs, and
 * FadeOut to close it. Each setter calls Refresh so the change paints at once, even while the
 * calling thread is busy.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace TelreNor
{
    /// <summary>The progress window of a transfer: what is being done, how far, and at what speed.</summary>
    public class frmProgress : Form
    {
        private readonly Label lblStatus = new Label();
        private readonly ProgressBar pbProgress = new ProgressBar();
        private readonly Label lblSpeed = new Label();

        public frmProgress()
        {
            Text = "JOIN File Control";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = false;
            MinimizeBox = false;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.CenterScreen;
            ClientSize = new Size(320, 84);

            lblStatus.SetBounds(12, 10, 296, 18);
            pbProgress.SetBounds(12, 32, 296, 18);
            lblSpeed.SetBounds(12, 56, 296, 18);
            Controls.AddRange(new Control[] { lblStatus, pbProgress, lblSpeed });
        }

        public void SetProgress(string sText, int iPercentage)
        {
            lblStatus.Text = sText;
            SetProgress(iPercentage);
        }

        public void SetProgress(int iPercentage)
        {
            // The bar keeps its default 0–100 range, so out-of-range values are clamped first: 130
            // shows 100, and -5 shows 0.
            pbProgress.Value = Math.Max(0, Math.Min(100, iPercentage));
            Refresh();
        }

        public void SetSpeed(decimal dKBPerSecond)
        {
            // The "0" format rounds to whole units, so 12.6 shows "13 KB/s".
            lblSpeed.Text = dKBPerSecond.ToString("0") + " KB/s";
            Refresh();
        }

        /// <summary>Shows the window, fading it in.</summary>
        public void FadeIn()
        {
            Opacity = 0;
            Show();
            for (int i = 1; i <= 5; i++)
            {
                // Opacity steps 0.2, 0.4, … 1.0, with a repaint at each step so the fade is
                // visible.
                Opacity = i / 5.0;
                Refresh();
            }
        }

        /// <summary>Fades the window out and closes it; a second call does nothing.</summary>
        public void FadeOut()
        {
            // Close disposes a form that was shown with Show, so a later call finds IsDisposed
            // true and returns.
            if (IsDisposed)
            {
                return;
            }
            for (int i = 4; i >= 0; i--)
            {
                Opacity = i / 5.0;
            }
            Close();
        }
    }
}
