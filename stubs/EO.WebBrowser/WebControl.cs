// Plain stand-in for the embedded browser library: it renders nothing. The control hosting a
// view only paints, as plain text, the url the view would show.
using System;
using System.Drawing;
using System.Windows.Forms;
using EO.WebBrowser;

namespace EO.WinForm
{
    public class WebControl : Control
    {
        private WebView m_webView;

        public WebControl()
        {
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.OptimizedDoubleBuffer, true);
        }

        /// <summary>The view shown in this control; setting it attaches the view and repaints.</summary>
        public WebView WebView
        {
            get { return m_webView; }
            set
            {
                if (m_webView != null) m_webView.LoadCompleted -= OnViewLoadCompleted;
                m_webView = value;
                if (m_webView != null) m_webView.LoadCompleted += OnViewLoadCompleted;
                Repaint();
            }
        }

        private void OnViewLoadCompleted(object sender, LoadCompletedEventArgs e) { Repaint(); }

        private void Repaint()
        {
            if (IsDisposed) return;
            if (InvokeRequired) { if (IsHandleCreated) BeginInvoke(new MethodInvoker(Invalidate)); }
            else Invalidate();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            e.Graphics.Clear(BackColor);
            string text = m_webView == null ? "(no web view)" : (m_webView.Url ?? "(nothing loaded)");
            TextRenderer.DrawText(e.Graphics, text, Font, ClientRectangle, ForeColor,
                TextFormatFlags.Left | TextFormatFlags.Top | TextFormatFlags.WordBreak);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && m_webView != null)
            {
                m_webView.LoadCompleted -= OnViewLoadCompleted;
                m_webView = null;
            }
            base.Dispose(disposing);
        }
    }
}
