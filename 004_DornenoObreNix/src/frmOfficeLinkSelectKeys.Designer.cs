namespace Dorneno.ObreNix
{
partial class frmOfficeLinkSelectKeys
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
    System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmOfficeLinkSelectKeys));
    this.lblBook = new System.Windows.Forms.Label();
    this.cmbBooks = new System.Windows.Forms.ComboBox();
    this.lblAddress = new System.Windows.Forms.Label();
    this.txtAddress = new System.Windows.Forms.TextBox();
    this.btnAddress = new System.Windows.Forms.Button();
    this.lblContact = new System.Windows.Forms.Label();
    this.txtContact = new System.Windows.Forms.TextBox();
    this.btnContact = new System.Windows.Forms.Button();
    this.lblFolder = new System.Windows.Forms.Label();
    this.txtFolder = new System.Windows.Forms.TextBox();
    this.btnFolder = new System.Windows.Forms.Button();
    this.lblFolderTab = new System.Windows.Forms.Label();
    this.txtFolderTab = new System.Windows.Forms.TextBox();
    this.btnOK = new System.Windows.Forms.Button();
    this.btnCancel = new System.Windows.Forms.Button();
    this.SuspendLayout();
    // 
    // lblBook
    // 
    resources.ApplyResources(this.lblBook, "lblBook");
    this.lblBook.Name = "lblBook";
    // 
    // cmbBooks
    // 
    resources.ApplyResources(this.cmbBooks, "cmbBooks");
    this.cmbBooks.Name = "cmbBooks";
    this.cmbBooks.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
    // 
    // lblAddress
    // 
    resources.ApplyResources(this.lblAddress, "lblAddress");
    this.lblAddress.Name = "lblAddress";
    // 
    // txtAddress
    // 
    resources.ApplyResources(this.txtAddress, "txtAddress");
    this.txtAddress.Name = "txtAddress";
    // 
    // btnAddress
    // 
    resources.ApplyResources(this.btnAddress, "btnAddress");
    this.btnAddress.Name = "btnAddress";
    this.btnAddress.UseVisualStyleBackColor = true;
    this.btnAddress.Click += new System.EventHandler(this.btnAddress_Click);
    // 
    // lblContact
    // 
    resources.ApplyResources(this.lblContact, "lblContact");
    this.lblContact.Name = "lblContact";
    // 
    // txtContact
    // 
    resources.ApplyResources(this.txtContact, "txtContact");
    this.txtContact.Name = "txtContact";
    // 
    // btnContact
    // 
    resources.ApplyResources(this.btnContact, "btnContact");
    this.btnContact.Name = "btnContact";
    this.btnContact.UseVisualStyleBackColor = true;
    this.btnContact.Click += new System.EventHandler(this.btnContact_Click);
    // 
    // lblFolder
    // 
    resources.ApplyResources(this.lblFolder, "lblFolder");
    this.lblFolder.Name = "lblFolder";
    // 
    // txtFolder
    // 
    resources.ApplyResources(this.txtFolder, "txtFolder");
    this.txtFolder.Name = "txtFolder";
    // 
    // btnFolder
    // 
    resources.ApplyResources(this.btnFolder, "btnFolder");
    this.btnFolder.Name = "btnFolder";
    this.btnFolder.UseVisualStyleBackColor = true;
    this.btnFolder.Click += new System.EventHandler(this.btnFolder_Click);
    // 
    // lblFolderTab
    // 
    resources.ApplyResources(this.lblFolderTab, "lblFolderTab");
    this.lblFolderTab.Name = "lblFolderTab";
    // 
    // txtFolderTab
    // 
    resources.ApplyResources(this.txtFolderTab, "txtFolderTab");
    this.txtFolderTab.Name = "txtFolderTab";
    // 
    // btnOK
    // 
    resources.ApplyResources(this.btnOK, "btnOK");
    this.btnOK.Name = "btnOK";
    this.btnOK.UseVisualStyleBackColor = true;
    this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
    // 
    // btnCancel
    // 
    resources.ApplyResources(this.btnCancel, "btnCancel");
    this.btnCancel.Name = "btnCancel";
    this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
    this.btnCancel.UseVisualStyleBackColor = true;
    // 
    // frmOfficeLinkSelectKeys
    // 
    this.AcceptButton = this.btnOK;
    resources.ApplyResources(this, "$this");
    this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
    this.CancelButton = this.btnCancel;
    this.Controls.Add(this.btnCancel);
    this.Controls.Add(this.btnOK);
    this.Controls.Add(this.txtFolderTab);
    this.Controls.Add(this.lblFolderTab);
    this.Controls.Add(this.btnFolder);
    this.Controls.Add(this.txtFolder);
    this.Controls.Add(this.lblFolder);
    this.Controls.Add(this.btnContact);
    this.Controls.Add(this.txtContact);
    this.Controls.Add(this.lblContact);
    this.Controls.Add(this.btnAddress);
    this.Controls.Add(this.txtAddress);
    this.Controls.Add(this.lblAddress);
    this.Controls.Add(this.cmbBooks);
    this.Controls.Add(this.lblBook);
    this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
    this.MaximizeBox = false;
    this.MinimizeBox = false;
    this.Name = "frmOfficeLinkSelectKeys";
    this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
    this.Load += new System.EventHandler(this.frmOfficeLinkSelectKeys_Load);
    this.ResumeLayout(false);
    this.PerformLayout();

  }

  #endregion

  private System.Windows.Forms.Label lblBook;
  private System.Windows.Forms.ComboBox cmbBooks;
  private System.Windows.Forms.Label lblAddress;
  private System.Windows.Forms.TextBox txtAddress;
  private System.Windows.Forms.Button btnAddress;
  private System.Windows.Forms.Label lblContact;
  private System.Windows.Forms.TextBox txtContact;
  private System.Windows.Forms.Button btnContact;
  private System.Windows.Forms.Label lblFolder;
  private System.Windows.Forms.TextBox txtFolder;
  private System.Windows.Forms.Button btnFolder;
  private System.Windows.Forms.Label lblFolderTab;
  private System.Windows.Forms.TextBox txtFolderTab;
  private System.Windows.Forms.Button btnOK;
  private System.Windows.Forms.Button btnCancel;
}
}
