/*
 * A Form2 notice titled with the given drive letter followed by the fixed install folder.
 */
using System;
using System.Windows.Forms;

namespace WindowsFormsApplication5
{
    //CAD終了後の案内（ドライブ指定）
    public class Form3 : Form2
    {
        string DRV = "";

        public Form3(string D)
        {
            DRV = D;
            this.Text = DRV + ":\\DTS-CAD";
        }
    }
}
