namespace MultiLang
{
  partial class SelectLanguage
  {
    private System.ComponentModel.IContainer components = null;

    protected override void Dispose(bool disposing)
    {
      if (disposing && (components != null))
        components.Dispose();
      base.Dispose(disposing);
    }

    private void InitializeComponent()
    {
      this.lstLanguages = new System.Windows.Forms.ListBox();
      this.btOK = new System.Windows.Forms.Button();
      this.btCancel = new System.Windows.Forms.Button();
      this.SuspendLayout();
      //
      // lstLanguages
      //
      this.lstLanguages.Location = new System.Drawing.Point(12, 12);
      this.lstLanguages.Name = "lstLanguages";
      this.lstLanguages.Size = new System.Drawing.Size(260, 160);
      this.lstLanguages.TabIndex = 0;
      this.lstLanguages.DoubleClick += new System.EventHandler(this.lstLanguages_DoubleClick);
      //
      // btOK
      //
      this.btOK.DialogResult = System.Windows.Forms.DialogResult.OK;
      this.btOK.Location = new System.Drawing.Point(116, 182);
      this.btOK.Name = "btOK";
      this.btOK.Size = new System.Drawing.Size(75, 23);
      this.btOK.TabIndex = 1;
      this.btOK.Text = "OK";
      //
      // btCancel
      //
      this.btCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
      this.btCancel.Location = new System.Drawing.Point(197, 182);
      this.btCancel.Name = "btCancel";
      this.btCancel.Size = new System.Drawing.Size(75, 23);
      this.btCancel.TabIndex = 2;
      this.btCancel.Text = "Cancel";
      //
      // SelectLanguage
      //
      this.AcceptButton = this.btOK;
      this.CancelButton = this.btCancel;
      this.ClientSize = new System.Drawing.Size(284, 217);
      this.Controls.Add(this.lstLanguages);
      this.Controls.Add(this.btOK);
      this.Controls.Add(this.btCancel);
      this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
      this.MaximizeBox = false;
      this.MinimizeBox = false;
      this.Name = "SelectLanguage";
      this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
      this.Text = "Select Language";
      this.ResumeLayout(false);
    }

    private System.Windows.Forms.ListBox lstLanguages;
    private System.Windows.Forms.Button btOK;
    private System.Windows.Forms.Button btCancel;
  }
}
