/*
 * A notice with only an OK button; the protected constructor builds the layout that Form3 and
 * Form6 reuse, and the public one copies the main form's title.
 */
using System;
using System.Windows.Forms;

namespace WindowsFormsApplication5
{
    //CAD終了後の案内
    public class Form2 : System.Windows.Forms.Form
    {
        private Form0_Main f0m;
        private System.Windows.Forms.Button button1;

        //OKボタンだけの案内画面（Form3, Form6 も使う）
        protected Form2()
        {
            InitializeComponent();
        }

        public Form2(Form0_Main f) : this()
        {
            //親フォーム
            f0m = f;
            this.Text = f0m.Text;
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
            // Form2
            // 
            this.AcceptButton = this.button1;
            this.ClientSize = new System.Drawing.Size(284, 47);
            this.Controls.Add(this.button1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "Form2";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.ResumeLayout(false);
        }
    }
}
