/*
 * Dialog that shows and saves the web authentication type kept on the third line of syscommon.ini
 * under the given drive. Loading picks a radio button from that line, OK rewrites only that line
 * and closes, and Cancel closes without writing.
 */
using System;
using System.Text;
using System.Windows.Forms;

namespace WindowsFormsApplication5
{
    //Web認証タイプ設定（syscommon.iniの3行目）
    public class Form1 : System.Windows.Forms.Form
    {
        private System.Windows.Forms.RadioButton radioButton1;
        private System.Windows.Forms.RadioButton radioButton2;
        private System.Windows.Forms.Button button1;
        private System.Windows.Forms.Button button2;
        string DRV = "";
        string commonini = "";

        public Form1(string D)
        {
            InitializeComponent();
            DRV = D;
            // D is a bare drive letter: "C" yields a path starting with C:\.
            commonini = DRV + ":\\DTS-CAD\\bin\\config\\syscommon.ini";
        }

        private void Form1_Load(object sender, EventArgs e)
        {
            if (System.IO.File.Exists(commonini) == true)
            {
                string[] lines = System.IO.File.ReadAllLines(commonini, Encoding.Default);
                // Any other text leaves the designer default radioButton1 checked; the file must
                // have at least three lines.
                radioButton2.Checked = (lines[2] == "Web認証ﾀｲﾌﾟ=1");
            }
        }

        //OKボタン押下処理
        private void button1_Click(object sender, EventArgs e)
        {
            if (System.IO.File.Exists(commonini) == true)
            {
                string[] lines = System.IO.File.ReadAllLines(commonini, Encoding.Default);
                lines[2] = radioButton2.Checked ? "Web認証ﾀｲﾌﾟ=1" : "Web認証ﾀｲﾌﾟ=0";
                System.IO.File.WriteAllLines(commonini, lines, Encoding.Default);
            }
            this.Close();
        }

        private void InitializeComponent()
        {
            this.radioButton1 = new System.Windows.Forms.RadioButton();
            this.radioButton2 = new System.Windows.Forms.RadioButton();
            this.button1 = new System.Windows.Forms.Button();
            this.button2 = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // radioButton1
            // 
            this.radioButton1.Checked = true;
            this.radioButton1.Location = new System.Drawing.Point(12, 12);
            this.radioButton1.Name = "radioButton1";
            this.radioButton1.Size = new System.Drawing.Size(200, 20);
            this.radioButton1.TabIndex = 0;
            this.radioButton1.Text = "Web認証タイプ 0 (UPC)";
            // 
            // radioButton2
            // 
            this.radioButton2.Location = new System.Drawing.Point(12, 38);
            this.radioButton2.Name = "radioButton2";
            this.radioButton2.Size = new System.Drawing.Size(200, 20);
            this.radioButton2.TabIndex = 1;
            this.radioButton2.Text = "Web認証タイプ 1 (NLC)";
            // 
            // button1
            // 
            this.button1.Location = new System.Drawing.Point(56, 70);
            this.button1.Name = "button1";
            this.button1.Size = new System.Drawing.Size(75, 23);
            this.button1.TabIndex = 2;
            this.button1.Text = "OK";
            this.button1.Click += new System.EventHandler(this.button1_Click);
            // 
            // button2
            // 
            this.button2.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.button2.Location = new System.Drawing.Point(137, 70);
            this.button2.Name = "button2";
            this.button2.Size = new System.Drawing.Size(75, 23);
            this.button2.TabIndex = 3;
            this.button2.Text = "キャンセル";
            // 
            // Form1
            // 
            this.AcceptButton = this.button1;
            this.CancelButton = this.button2;
            this.ClientSize = new System.Drawing.Size(224, 105);
            this.Controls.Add(this.radioButton1);
            this.Controls.Add(this.radioButton2);
            this.Controls.Add(this.button1);
            this.Controls.Add(this.button2);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "Form1";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Web認証タイプ";
            this.Load += new System.EventHandler(this.Form1_Load);
            this.ResumeLayout(false);
        }
    }
}
