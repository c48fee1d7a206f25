using System;
using System.Windows.Forms;

namespace WindowsFormsApplication5
{
    //CAD終了後の案内（ドライブ指定）
    public class Form3 : System.Windows.Forms.Form
    {
        private System.Windows.Forms.Button button1;
        string DRV = "";

        public Form3(string D)
        {
            InitializeComponent();
            DRV = D;
            this.Text = DRV + ":\\DTS-CAD";
        }

        private void InitializeComponent()
        {
            this.button1 = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // button1
            // 
            this.button1.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.button1.Location = new System.Drawing.Point(105, 12);
            this.button1.Name = "button1";
            this.button1.Size = new System.Drawing.Size(75, 23);
            this.button1.TabIndex = 0;
            this.button1.Text = "OK";
            // 
            // Form3
            // 
            this.AcceptButton = this.button1;
            this.ClientSize = new System.Drawing.Size(284, 47);
            this.Controls.Add(this.button1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "Form3";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.ResumeLayout(false);
        }
    }
}
