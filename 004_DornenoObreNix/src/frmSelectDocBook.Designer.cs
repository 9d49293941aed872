namespace Dorneno.ObreNix
{
partial class frmSelectDocBook
{
  /// <summary>
  /// Required designer variable.
  /// </summary>
  private System.ComponentModel.IContainer components = null;

  protected override void Dispose(bool disposing)
  {
    if (disposing && (components != null))
    {
      components.Dispose();
    }
    base.Dispose(disposing);
  }

  #region Windows Form Designer generated code

  private void InitializeComponent()
  {
    System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmSelectDocBook));
    this.tvBooks = new System.Windows.Forms.TreeView();
    this.btnOK = new System.Windows.Forms.Button();
    this.btnCancel = new System.Windows.Forms.Button();
    this.SuspendLayout();
    // 
    // tvBooks
    // 
    resources.ApplyResources(this.tvBooks, "tvBooks");
    this.tvBooks.HideSelection = false;
    this.tvBooks.Name = "tvBooks";
    this.tvBooks.BeforeExpand += new System.Windows.Forms.TreeViewCancelEventHandler(this.tvBooks_BeforeExpand);
    this.tvBooks.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.tvBooks_AfterSelect);
    // 
    // btnOK
    // 
    resources.ApplyResources(this.btnOK, "btnOK");
    this.btnOK.Enabled = false;
    this.btnOK.Name = "btnOK";
    this.btnOK.UseVisualStyleBackColor = true;
    this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
    // 
    // btnCancel
    // 
    resources.ApplyResources(this.btnCancel, "btnCancel");
    this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
    this.btnCancel.Name = "btnCancel";
    this.btnCancel.UseVisualStyleBackColor = true;
    // 
    // frmSelectDocBook
    // 
    this.AcceptButton = this.btnOK;
    resources.ApplyResources(this, "$this");
    this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
    this.CancelButton = this.btnCancel;
    this.Controls.Add(this.btnCancel);
    this.Controls.Add(this.btnOK);
    this.Controls.Add(this.tvBooks);
    this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
    this.MaximizeBox = false;
    this.MinimizeBox = false;
    this.Name = "frmSelectDocBook";
    this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
    this.Load += new System.EventHandler(this.frmSelectDocBook_Load);
    this.ResumeLayout(false);

  }

  #endregion

  private System.Windows.Forms.TreeView tvBooks;
  private System.Windows.Forms.Button btnOK;
  private System.Windows.Forms.Button btnCancel;
}
}
