namespace JoinNow
{
partial class frmWaitForUploads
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
    this.components = new System.ComponentModel.Container();
    System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmWaitForUploads));
    this.progressBar1 = new System.Windows.Forms.ProgressBar();
    this.btnAbort = new System.Windows.Forms.Button();
    this.tmrCheck = new System.Windows.Forms.Timer(this.components);
    this.lblMessage = new System.Windows.Forms.Label();
    this.SuspendLayout();
    // 
    // progressBar1
    // 
    resources.ApplyResources(this.progressBar1, "progressBar1");
    this.progressBar1.Name = "progressBar1";
    this.progressBar1.Style = System.Windows.Forms.ProgressBarStyle.Marquee;
    // 
    // btnAbort
    // 
    resources.ApplyResources(this.btnAbort, "btnAbort");
    this.btnAbort.Name = "btnAbort";
    this.btnAbort.UseVisualStyleBackColor = true;
    this.btnAbort.Click += new System.EventHandler(this.btnAbort_Click);
    //
    // tmrCheck
    //
    this.tmrCheck.Enabled = true;
    this.tmrCheck.Tick += new System.EventHandler(this.tmrCheck_Tick);
    //
    // lblMessage
    // 
    resources.ApplyResources(this.lblMessage, "lblMessage");
    this.lblMessage.Name = "lblMessage";
    // 
    // frmWaitForUploads
    // 
    resources.ApplyResources(this, "$this");
    this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
    this.ControlBox = false;
    this.Controls.Add(this.lblMessage);
    this.Controls.Add(this.btnAbort);
    this.Controls.Add(this.progressBar1);
    this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
    this.MaximizeBox = false;
    this.MinimizeBox = false;
    this.Name = "frmWaitForUploads";
    this.Opacity = 0D;
    this.ResumeLayout(false);

  }

  #endregion

  private System.Windows.Forms.ProgressBar progressBar1;
  private System.Windows.Forms.Button btnAbort;
  private System.Windows.Forms.Timer tmrCheck;
  private System.Windows.Forms.Label lblMessage;

}
}
