/*
 * A Form2 notice titled バージョンアップ that adds three hidden public text boxes after the base layout,
 * for callers to set or read, and keeps the drive letter.
 */
using System;
using System.Windows.Forms;

namespace WindowsFormsApplication5
{
    //バージョンアップ（UPCのみ）
    public class Form6 : Form2
    {
        public System.Windows.Forms.TextBox textBox1;
        public System.Windows.Forms.TextBox textBox2;
        public System.Windows.Forms.TextBox textBox3;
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
            // Form6
            // 
            this.Controls.Add(this.textBox1);
            this.Controls.Add(this.textBox2);
            this.Controls.Add(this.textBox3);
            this.Text = "バージョンアップ";
            this.ResumeLayout(false);
        }
    }
}
