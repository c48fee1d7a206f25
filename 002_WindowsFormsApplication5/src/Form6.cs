using System;
using System.Windows.Forms;

namespace WindowsFormsApplication5
{
    //バージョンアップ（UPCのみ）
    public class Form6 : System.Windows.Forms.Form
    {
        public System.Windows.Forms.TextBox textBox1;
        public System.Windows.Forms.TextBox textBox2;
        public System.Windows.Forms.TextBox textBox3;
        private System.Windows.Forms.Button button1;
        string DRV = "";

        public Form6(string D)
        {
            InitializeComponent();
            DRV = D;
        }

        private void InitializeComponent()
        {
            this.textBox1 = new System.Windows.Forms.TextBox();
            this.textBox2 = new System.Windows.Forms.TextBox();
            this.textBox3 = new System.Windows.Forms.TextBox();
            this.button1 = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // textBox1
            // 
            this.textBox1.Name = "textBox1";
            this.textBox1.Visible = false;
            // 
            // textBox2
            // 
            this.textBox2.Name = "textBox2";
            this.textBox2.Visible = false;
            // 
            // textBox3
            // 
            this.textBox3.Name = "textBox3";
            this.textBox3.Visible = false;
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
            // Form6
            // 
            this.AcceptButton = this.button1;
            this.ClientSize = new System.Drawing.Size(284, 47);
            this.Controls.Add(this.textBox1);
            this.Controls.Add(this.textBox2);
            this.Controls.Add(this.textBox3);
            this.Controls.Add(this.button1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "Form6";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "バージョンアップ";
            this.ResumeLayout(false);
        }
    }
}
