namespace JoinNow
{
  partial class frmTransparentLayer 
  {
    /// <summary>
    /// Required designer variable.
    /// </summary>
    private System.ComponentModel.IContainer components = null;
    private System.Windows.Forms.Panel pnlTransparentLayer;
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
            this.pnlTransparentLayer = new System.Windows.Forms.Panel();
            this.SuspendLayout();
            // 
            // pnlTransparentLayer
            // 
            this.pnlTransparentLayer.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.pnlTransparentLayer.AutoSize = true;
            this.pnlTransparentLayer.BackColor = System.Drawing.Color.Gray;
            this.pnlTransparentLayer.Location = new System.Drawing.Point(0, 0);
            this.pnlTransparentLayer.Name = "pnlTransparentLayer";
            this.pnlTransparentLayer.Size = new System.Drawing.Size(955, 586);
            this.pnlTransparentLayer.TabIndex = 4;
            // 
            // frmTransparentLayer
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(955, 586);
            this.Controls.Add(this.pnlTransparentLayer);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.Name = "frmTransparentLayer";
            this.Text = "frmTransparentLayer";
            this.ResumeLayout(false);
            this.PerformLayout();

    }

    #endregion
  }
}
