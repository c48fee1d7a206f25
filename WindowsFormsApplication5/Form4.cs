/*
 * Read-only text window that fills its client area with the given text; URL detection is off, so
 * links stay plain text.
 */
using System;
using System.Windows.Forms;

namespace WindowsFormsApplication5
{
    //更新情報（メンテナンス情報テキスト）表示
    public class Form4 : System.Windows.Forms.Form
    {
        private System.Windows.Forms.RichTextBox richTextBox1;

        public Form4(string EOGTXT)
        {
            InitializeComponent();
            richTextBox1.Text = EOGTXT;
        }

        private void InitializeComponent()
        {
            this.richTextBox1 = new System.Windows.Forms.RichTextBox();
            this.SuspendLayout();
            // 
            // richTextBox1
            // 
            this.richTextBox1.DetectUrls = false;
            this.richTextBox1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.richTextBox1.Name = "richTextBox1";
            this.richTextBox1.ReadOnly = true;
            this.richTextBox1.TabIndex = 0;
            this.richTextBox1.Text = "";
            // 
            // Form4
            // 
            this.ClientSize = new System.Drawing.Size(612, 400);
            this.Controls.Add(this.richTextBox1);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "Form4";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "更新情報";
            this.ResumeLayout(false);
        }
    }
}
