namespace JoinNow
{
partial class frmMain
{
  /// <summary>
  /// Required designer variable.
  /// </summary>
  private System.ComponentModel.IContainer components = null;
  /// <summary>
  /// Clean up any resources being used.
  /// </summary>
  /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
  protected override void Dispose(bool disposing)
  {
    if (disposing && (components != null))
    {
      components.Dispose();
    }
    base.Dispose(disposing);
  }

  #region Windows Form Designer generated code

  /// <summary>
  /// Required method for Designer support - do not modify
  /// the contents of this method with the code editor.
  /// </summary>
  private void InitializeComponent()
  {
    this.webControl = new EO.WinForm.WebControl();
    this.SuspendLayout();
    // 
    // webControl
    // 
    this.webControl.Dock = System.Windows.Forms.DockStyle.Fill;
    this.webControl.Name = "webControl";
    // 
    // frmMain
    // 
    this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
    this.ClientSize = new System.Drawing.Size(984, 661);
    this.Controls.Add(this.webControl);
    this.Name = "frmMain";
    this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
    this.Text = "JOIN Now";
    this.Load += new System.EventHandler(this.frmMain_Load);
    this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.frmMain_FormClosed);
    this.ResumeLayout(false);

  }

  #endregion

  private EO.WinForm.WebControl webControl;

}
}
