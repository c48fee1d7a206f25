/*
 * Acts as a launcher for the CAD program: it finds the install drive, reads license, version and
 * product data from local files, contacts one of two configured update servers, and offers updates
 * before and after the CAD program runs. It only keeps running when its last command-line argument
 * is one of a fixed set of tokens; every other path ends in Environment.Exit. The Load handler
 * fills the shared string fields (DRV, CDO, MTN, UPDPATH, MV, vname, SICODE, UPDLINE), and every
 * later handler and the background worker read them, so Load must finish first. The Start button
 * runs the CAD executable and waits for it, while the worker polls for a newer version until NTF
 * becomes "1". Errors go to a capped error.log through MethodErrorLOGSave.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

namespace WindowsFormsApplication5
{
    public partial class Form0_Main : Form
    {
        //変数宣言
        public string DRV = "";
        /// <summary>
        /// Product name read whole from productname.dat in Load; it forms the first half of the
        /// window title and tray text.
        /// </summary>
        public string prdname = "";
        /// <summary>
        /// Version text read whole from version.dat; besides the title, it is joined with SICODE to
        /// form the middle segment of every update URL.
        /// </summary>
        public string vname = "";
        /// <summary>
        /// Contents of revision.dat; label1 shows it with a dot inserted after its first character.
        /// </summary>
        string REV = "";
        /// <summary>
        /// Local version number from vertxt.dat, parsed with int.Parse and compared against MV2,
        /// the server copy, to decide whether an update exists.
        /// </summary>
        string MV = "";
        string MV2 = "";
        /// <summary>
        /// Text of eog.txt, shown in RichTextBox1 and handed to Form4 by button5.
        /// </summary>
        string EOGTXT = "";
        /// <summary>
        /// License chip ID taken from the second line of ChipData.ini, or "不明" when that file is
        /// absent; it is written to logs, sent in the ping-log URL and matched against the
        /// downloaded chip list.
        /// </summary>
        string CDO = "";
        /// <summary>
        /// Start and end times of the CAD run, each built from two Now calls formatted as
        /// "yyyy/MM/dd-" and "HH.mm.ss", then written by MethodLOGSave.
        /// </summary>
        string DT = "";
        string DT2 = "";
        /// <summary>
        /// Third line of syscommon.ini; SCLX holds the suffix derived from it ("UPC" or "NLC"), or
        /// stays empty when that file is missing.
        /// </summary>
        string SCL = "";
        public string SCLX = "";
        /// <summary>
        /// Base URL for every download, set in Load to SVR0 or SVR1 at random and switched to the
        /// other one if the first ping fails.
        /// </summary>
        string UPDPATH = "";
        /// <summary>
        /// Both server URLs come from appSettings when the form is constructed; the ping-log page
        /// is always requested from SVR0, whichever server UPDPATH holds.
        /// </summary>
        string SVR0 = System.Configuration.ConfigurationManager.AppSettings["SVR0"];
        string SVR1 = System.Configuration.ConfigurationManager.AppSettings["SVR1"];
        /// <summary>
        /// Contents of updline.dat, used as the last folder segment of the version URL.
        /// </summary>
        string UPDLINE = "";
        /// <summary>
        /// Product code from sicode.dat; it forms part of the update URL and selects the extra
        /// ExtendedApp calls for "BLC", "SSC" and "ZRS".
        /// </summary>
        string SICODE = "";
        /// <summary>
        /// Set to "1" once the CAD process exits; the worker loop reads it only after each
        /// 15-minute sleep, and the click handler ends the process shortly after setting it.
        /// </summary>
        string NTF = "";
        /// <summary>
        /// Maintenance state: "0" when the chip list marks this ID, "1" when the check passed or
        /// the token is upd3851, "2" when no chip data exists, "" when unchecked. Only "1" allows
        /// the automatic update checks.
        /// </summary>
        public string MTN = "";

        //コンストラクタ
        public Form0_Main()
        {
            // The designer sets Opacity to 0, so the form stays invisible until Load reaches its
            // end and raises it.
            InitializeComponent();

            // SecurityProtocolをTls11とTls12のみに限定
            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls11 | System.Net.SecurityProtocolType.Tls12;
        }

        //フォームロード処理
        private void Form0_Main_Load(object sender, EventArgs e)
        {
            // Any exception in Load that is not caught below shows its message, hides the tray
            // icon and ends the process, so a missing line in an ini file stops startup.
            try
            {
                //ドライブ検索

                string CA = "E:\\DTS-CAD";
                // Drives are tried in the order E, D, C and the first one holding the install
                // folder wins; if none does, DRV stays empty and every later path starts with a
                // bare colon.
                string CB = "D:\\DTS-CAD";
                string CC = "C:\\DTS-CAD";

                if (System.IO.Directory.Exists(CA) == true)
                {
                    DRV = "E";
                }
                else if (System.IO.Directory.Exists(CB) == true)
                {
                    DRV = "D";
                }
                else if (System.IO.Directory.Exists(CC) == true)
                {
                    DRV = "C";
                }

                //ショートカット作成
                string STR_TGT0 = "";
                // Element 0 of GetCommandLineArgs is the executable path and the loop keeps only
                // the last element, so with no extra arguments STR_TGT0 is the path and falls into
                // the final else.
                string[] EAs = System.Environment.GetCommandLineArgs();
                foreach (string Ef in EAs)
                    STR_TGT0 = Ef;

                // MethodSC ends with Environment.Exit, so the "sc3851" token only creates
                // shortcuts and nothing below runs.
                if (STR_TGT0 == "sc3851")
                {
                    //指定したALLアプリケーションのパスでＣドライブにデスクトップのショートカットを作る
                    MethodSC();
                }
                //ActiveSPEEDViewer.ocxの登録処理
                else if (STR_TGT0 == "ocx3851")
                {
                    try
                    {
                        // regsvr32 is started without waiting, and the process exits at once
                        // whether or not registration succeeds.
                        System.Diagnostics.Process.Start("regsvr32.exe", DRV + ":\\DTS-CAD\\bin\\ActiveSPEEDViewer.ocx");
                        Environment.Exit(0);
                    }
                    catch (Exception expf)
                    {
                        MessageBox.Show(expf.Message, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        notifyIcon1.Visible = false;
                        Environment.Exit(0);
                    }
                }
                else if (STR_TGT0 == "zenrelor3851" || STR_TGT0 == "upd3851" || STR_TGT0 == "upd3850" || STR_TGT0 == "upd3859")
                {
                    // These four tokens are the only ones that continue into normal startup; they
                    // make the tray icon visible so balloon tips can be shown.
                    notifyIcon1.Visible = true;
                }
                else
                {
                    // Any other last argument, including none, ends the process here.
                    MessageBox.Show("本システムは単独での起動は出来ません。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    notifyIcon1.Visible = false;
                    Environment.Exit(0);
                }

                //多重起動チェック
                if (STR_TGT0 != "upd3851" && STR_TGT0 != "upd3850" && STR_TGT0 != "upd3859")
                {
                    // The update tokens skip this check; otherwise the count includes this
                    // process, so a value above 1 means another copy with the same process name is
                    // already running.
                    if (System.Diagnostics.Process.GetProcessesByName(System.Diagnostics.Process.GetCurrentProcess().ProcessName).Length > 1)
                    {
                        MessageBox.Show("本システムは多重起動出来ません。", "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        notifyIcon1.Visible = false;
                        Environment.Exit(0);
                    }
                }

                //DATファイルの初期化

                string F0_FPATH = "";

                // ChipData.ini is produced by dChipDataOut.exe and read below for the chip ID.
                F0_FPATH = DRV + ":\\DTS-CAD\\bin\\config\\ChipData.ini";

                //試行ファイル削除（ファイルがある場合）
                if (System.IO.File.Exists(F0_FPATH) == true)
                {
                    // Only the "zenrelor3851" token deletes the old file, so the tool below writes
                    // a fresh one and stale data is not read; other tokens reuse whatever file is
                    // there.
                    if (STR_TGT0 == "zenrelor3851")
                        System.IO.File.Delete(F0_FPATH);
                }

                //チップ抜き取りツール起動処理
                if (System.IO.File.Exists(DRV + ":\\DTS-CAD\\bin\\dChipDataOut.exe") == true)
                {
                    if (STR_TGT0 == "zenrelor3851")
                    {
                        // WaitForExit makes sure the tool has finished writing ChipData.ini before
                        // the existence check below reads it.
                        System.Diagnostics.Process proc = System.Diagnostics.Process.Start(DRV + ":\\DTS-CAD\\bin\\dChipDataOut.exe");
                        proc.WaitForExit();
                    }
                }

                //試行ファイルデータ読込処理
                if (System.IO.File.Exists(F0_FPATH) == true)
                {
                    //試行ファイル読込
                    System.IO.StreamReader F0_SR = new System.IO.StreamReader(F0_FPATH, System.Text.Encoding.Default);
                    string F0_ST0 = string.Empty;
                    while (F0_SR.Peek() >= 0)
                    {
                        // Lines are re-joined with Environment.NewLine and the RichTextBox splits
                        // them again through its Lines property.
                        string F0_ST1 = F0_SR.ReadLine();
                        F0_ST0 = F0_ST0 + F0_ST1 + System.Environment.NewLine;
                    }
                    // The second line is expected to read "チップID=" followed by the ID, and
                    // removing the prefix leaves the ID; a file with fewer than two lines makes
                    // Lines[1] throw into the outer handler.
                    F0_SR.Close();

                    //読み込んだファイルの内容をTextBoxに入れ改行区切りで配列にする
                    RichTextBox2.Text = F0_ST0;

                    //読み込んだデータを使ってライセンスデータを取得
                    CDO = RichTextBox2.Lines[1].Replace("チップID=", "");
                }
                else
                {
                    // Without chip data the ID is "不明" and MTN "2", which keeps the maintenance
                    // check from reporting a valid contract and keeps the update checks off.
                    CDO = "不明";
                    MTN = "2";
                }

                //syscommon.iniからWeb認証タイプ取得
                string commonini = DRV + ":\\DTS-CAD\\bin\\config\\syscommon.ini";
                if (System.IO.File.Exists(commonini) == true)
                {
                    // The same line-joining pattern as ChipData.ini; Lines[2] needs at least three
                    // lines or the outer handler ends startup.
                    System.IO.StreamReader sr = new System.IO.StreamReader(commonini, System.Text.Encoding.Default);
                    string s0 = string.Empty;
                    while (sr.Peek() >= 0)
                    {
                        string s1 = sr.ReadLine();
                        s0 = s0 + s1 + System.Environment.NewLine;
                    }
                    sr.Close();
                    RichTextBox2.Text = s0;
                    SCL = RichTextBox2.Lines[2];
                    // "Web認証ﾀｲﾌﾟ=1" gives "NLC"; "=0" and every other value give "UPC".
                    if (SCL == "Web認証ﾀｲﾌﾟ=0")
                        SCLX = "UPC";
                    else if (SCL == "Web認証ﾀｲﾌﾟ=1")
                        SCLX = "NLC";
                    else
                        SCLX = "UPC";
                }

                //ProductNameリソース取得
                string URL = DRV + ":\\DTS-CAD\\INTGR\\Resources\\productname.dat";
                if (System.IO.File.Exists(URL) == true)
                {
                    System.IO.StreamReader SR = new System.IO.StreamReader(URL, System.Text.Encoding.Default);
                    // ReadToEnd keeps any trailing newline in the file, and it then appears inside
                    // the title.
                    prdname = SR.ReadToEnd();
                    SR.Close();
                }

                //Versionリソース取得
                string URL2 = DRV + ":\\DTS-CAD\\INTGR\\Update\\version.dat";
                if (System.IO.File.Exists(URL2) == true)
                {
                    System.IO.StreamReader SR2 = new System.IO.StreamReader(URL2, System.Text.Encoding.Default);
                    vname = SR2.ReadToEnd();
                    SR2.Close();
                }

                // With prdname "A" and vname "10" the title becomes "A 10"; the tray tooltip
                // copies it and the balloon title appends " 通知".
                this.Text = prdname + " " + vname;
                notifyIcon1.Text = this.Text;
                notifyIcon1.BalloonTipTitle = this.Text + " 通知";

                // Each update token shows its own balloon: upd3851 reports success, upd3850 a
                // failure, upd3859 success with the version-up declined.
                if (STR_TGT0 == "upd3851")
                {
                    notifyIcon1.BalloonTipText = "システムの更新プロセスが正常に完了しました。";
                    notifyIcon1.ShowBalloonTip(3000);
                }
                else if (STR_TGT0 == "upd3850")
                {
                    notifyIcon1.BalloonTipText = "システムの更新プロセスで不具合が発生しました。";
                    notifyIcon1.ShowBalloonTip(3000);
                }
                else if (STR_TGT0 == "upd3859")
                {
                    notifyIcon1.BalloonTipText = "システムの更新プロセスが正常に完了しました。" + Environment.NewLine + "バージョンアップは拒否されました。";
                    notifyIcon1.ShowBalloonTip(3000);
                }

                //ProductCodeリソース取得
                string URL1 = DRV + ":\\DTS-CAD\\INTGR\\Resources\\sicode.dat";
                if (System.IO.File.Exists(URL1) == true)
                {
                    System.IO.StreamReader SR1 = new System.IO.StreamReader(URL1, System.Text.Encoding.Default);
                    // SICODE keeps any trailing newline too, which would then sit inside the URLs
                    // and the OEM comparisons below.
                    SICODE = SR1.ReadToEnd();
                    SR1.Close();
                }

                //revision.datリソース取得
                string REVX = DRV + ":\\DTS-CAD\\bin\\revision.dat";
                if (System.IO.File.Exists(REVX) == true)
                {
                    System.IO.StreamReader SR = new System.IO.StreamReader(REVX, System.Text.Encoding.Default);
                    REV = SR.ReadToEnd();
                    SR.Close();
                    // With REV "1234" and SCLX "UPC" the label reads "Rel.1.234_UPC"; an empty REV
                    // makes Insert(1, ".") throw into the outer handler.
                    label1.Text = "Rel." + REV.Insert(1, ".") + "_" + SCLX;
                }

                //Version Text Fileリソース取得
                string URL8 = DRV + ":\\DTS-CAD\\INTGR\\Update\\vertxt.dat";
                if (System.IO.File.Exists(URL8) == true)
                {
                    System.IO.StreamReader SR8 = new System.IO.StreamReader(URL8, System.Text.Encoding.Default);
                    MV = SR8.ReadToEnd();
                    SR8.Close();
                }
                // The length guard lets Insert(MV.Length - 2) work: MV "10305" becomes "103.05",
                // giving "Rel.103.05_" plus SICODE after the vname part.
                if (MV != null && MV.Length >= 2)
                {
                    label2.Text = "Σ-MASTER Ver." + vname + " Rel." + MV.Insert(MV.Length - 2, ".") + "_" + SICODE;
                }

                //updateline.datからラインを取得する
                string URL1X = DRV + ":\\DTS-CAD\\INTGR\\Update\\updline.dat";
                if (System.IO.File.Exists(URL1X) == true)
                {
                    System.IO.StreamReader SR1X = new System.IO.StreamReader(URL1X, System.Text.Encoding.Default);
                    // UPDLINE stays empty when updline.dat is missing, which leaves an empty
                    // segment in the version URL.
                    UPDLINE = SR1X.ReadToEnd();
                    SR1X.Close();
                }

                Random rs = new Random();
                // Next(2) returns 0 or 1, so each server is picked with about equal chance and
                // both branches cover every outcome.
                int num = rs.Next(2);
                if (num == 0)
                {
                    UPDPATH = SVR0;
                }
                else if (num == 1)
                {
                    UPDPATH = SVR1;
                }

                // Downloading ping.dat with a 3000 ms timeout tests whether UPDPATH answers; the
                // file itself is deleted right away, and any failure falls into the retry below.
                try
                {
                    //PingLogの記録
                    Microsoft.VisualBasic.Devices.Network NetworkComputer1 = new Microsoft.VisualBasic.Devices.Network();
                    NetworkComputer1.DownloadFile(UPDPATH + "/ALL/ping.dat", DRV + ":\\DTS-CAD\\INTGR\\ping.dat", "", "", false, 3000, true, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing);
                    if (System.IO.File.Exists(DRV + ":\\DTS-CAD\\INTGR\\ping.dat") == true)
                        System.IO.File.Delete(DRV + ":\\DTS-CAD\\INTGR\\ping.dat");
                    string PINGFILE1 = DRV + ":\\DTS-CAD\\INTGR\\Logs\\";
                    // File.Exists is false for a directory path, so CreateDirectory is called
                    // every time; it leaves an existing folder untouched.
                    if (System.IO.File.Exists(PINGFILE1) == false)
                        System.IO.Directory.CreateDirectory(PINGFILE1);
                    string PINGFILE2 = DRV + ":\\DTS-CAD\\INTGR\\Logs\\ping.log";
                    // ping.log acts as a once-only marker: while it exists nothing is reported,
                    // and when it is absent and the ID is known it is written and the hidden
                    // browser requests the PINGLOG page with the chip ID and machine name.
                    if (System.IO.File.Exists(PINGFILE2) == true)
                    {

                    }
                    else
                    {
                        // With no usable ID nothing is written, so a later run with chip data can
                        // still send the report.
                        if (CDO == "" || CDO == "不明")
                        {

                        }
                        else
                        {
                            System.IO.File.WriteAllText(PINGFILE2, "online-update:true");
                            webBrowser1.Navigate(SVR0 + "/ALL/PINGLOG/index.php?id=" + CDO + "&pc=" + System.Environment.MachineName);
                        }
                    }
                }
                catch (Exception)
                {
                    // The retry switches UPDPATH to the other server, and that choice stays in
                    // effect for every later download in this session.
                    try
                    {
                        //PingLogの記録
                        UPDPATH = (UPDPATH == SVR0) ? SVR1 : SVR0;
                        Microsoft.VisualBasic.Devices.Network NetworkComputer1 = new Microsoft.VisualBasic.Devices.Network();
                        NetworkComputer1.DownloadFile(UPDPATH + "/ALL/ping.dat", DRV + ":\\DTS-CAD\\INTGR\\ping.dat", "", "", false, 3000, true, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing);
                        if (System.IO.File.Exists(DRV + ":\\DTS-CAD\\INTGR\\ping.dat") == true)
                            System.IO.File.Delete(DRV + ":\\DTS-CAD\\INTGR\\ping.dat");
                        string PINGFILE1 = DRV + ":\\DTS-CAD\\INTGR\\Logs\\";
                        if (System.IO.File.Exists(PINGFILE1) == false)
                            System.IO.Directory.CreateDirectory(PINGFILE1);
                        string PINGFILE2 = DRV + ":\\DTS-CAD\\INTGR\\Logs\\ping.log";
                        if (System.IO.File.Exists(PINGFILE2) == true)
                        {
                        }
                        else
                        {
                            if (CDO == "" || CDO == "不明")
                            {

                            }
                            else
                            {
                                System.IO.File.WriteAllText(PINGFILE2, "online-update:true");
                                webBrowser1.Navigate(SVR0 + "/ALL/PINGLOG/index.php?id=" + CDO + "&pc=" + System.Environment.MachineName);
                            }
                        }
                    }
                    catch (Exception)
                    {
                        // When both servers fail, ping.log is deleted so the report is sent again
                        // on the next run that reaches a server.
                        string PINGFILE2 = DRV + ":\\DTS-CAD\\INTGR\\Logs\\ping.log";
                        if (System.IO.File.Exists(PINGFILE2) == true)
                        {
                            System.IO.File.Delete(PINGFILE2);
                        }
                    }
                }

                // The chip-list check runs only for "zenrelor3851" with a network present;
                // "upd3851" sets MTN to "1" directly, and other tokens leave MTN unchanged.
                try
                {
                    //保守契約が有効期限内かチェック
                    if (System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable() == true && STR_TGT0 == "zenrelor3851")
                    {
                        string chiplist = DRV + ":\\DTS-CAD\\INTGR\\chiplist.wihk";
                        Microsoft.VisualBasic.Devices.Network NetworkComputer = new Microsoft.VisualBasic.Devices.Network();
                        // The chip list gets a 60-second timeout, longer than the 3000 ms ping and
                        // 5000 ms version downloads.
                        NetworkComputer.DownloadFile(UPDPATH + "/ALL/MTN/chiplist.wihk", chiplist, "", "", false, 60000, true, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing);

                        //ファイルがある時だけ開く
                        if (System.IO.File.Exists(chiplist) == true)
                        {
                            // Each comma-separated record becomes a grid row; column 0 holds a
                            // chip ID and column 1 a mark.
                            Microsoft.VisualBasic.FileIO.TextFieldParser MyReader = new Microsoft.VisualBasic.FileIO.TextFieldParser(chiplist, Encoding.Default);
                            MyReader.TextFieldType = Microsoft.VisualBasic.FileIO.FieldType.Delimited;
                            MyReader.SetDelimiters(",");

                            // Clearing first keeps rows from an earlier run (pictureBox1 repeats
                            // this check) from mixing with the new list.
                            DataGridView1.Rows.Clear();

                            while (MyReader.EndOfData == false)
                            {
                                string[] row = MyReader.ReadFields();
                                DataGridView1.Rows.Add(row);
                            }
                            MyReader.Dispose();

                            // AllowUserToAddRows is false, so RowCount counts data rows only. A
                            // row whose ID equals CDO and whose mark is "○" writes "0" to
                            // update.dat and sets MTN "0", which turns off update offers on later
                            // runs too.
                            for (int i = 0; i <= DataGridView1.RowCount - 1; i++)
                            {
                                if ((string)DataGridView1[0, i].Value == CDO && (string)DataGridView1[1, i].Value == "○")
                                {
                                    notifyIcon1.BalloonTipText = "ZenreLor 保守契約有効期限が過ぎています。";
                                    notifyIcon1.ShowBalloonTip(3000);
                                    System.IO.StreamWriter F1X = new System.IO.StreamWriter(DRV + ":\\DTS-CAD\\INTGR\\Config\\update.dat", false, System.Text.Encoding.Default);
                                    F1X.Write("0");
                                    F1X.Close();
                                    MTN = "0";
                                }
                            }

                            // A matching row ("0") or missing chip data ("2") blocks this, so MTN
                            // "" here means no match was found and the contract counts as valid.
                            if (MTN != "0" && MTN != "2")
                            {
                                MTN = "1";
                                notifyIcon1.BalloonTipText = "ZenreLor 保守契約は有効です。";
                                notifyIcon1.ShowBalloonTip(3000);
                            }
                        }
                    }
                    else if (System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable() == true && STR_TGT0 == "upd3851")
                    {
                        MTN = "1";
                    }
                }
                catch (Exception exp)
                {
                    // Download or parse errors are only logged; startup goes on with MTN as it
                    // was.
                    MethodErrorLOGSave(exp.StackTrace + " - " + exp.Message);
                }



                // The downloaded chip list is removed after each check, found or not.
                if (System.IO.File.Exists(DRV + ":\\DTS-CAD\\INTGR\\chiplist.wihk") == true)
                {
                    System.IO.File.Delete(DRV + ":\\DTS-CAD\\INTGR\\chiplist.wihk");
                }

                //アップデート案内表示
                string URL3 = DRV + ":\\DTS-CAD\\INTGR\\Config\\update.dat";
                // Offers require MTN "1" and update.dat holding exactly "1"; ReadToEnd keeps
                // whitespace, so "1" with a trailing newline does not match.
                if (System.IO.File.Exists(URL3) == true && MTN == "1")
                {
                    System.IO.StreamReader SR3 = new System.IO.StreamReader(URL3, System.Text.Encoding.Default);
                    string S1X = SR3.ReadToEnd();
                    SR3.Close();

                    if (S1X == "1" && System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable() == true)
                    {
                        try
                        {
                            Microsoft.VisualBasic.Devices.Network NetworkComputer = new Microsoft.VisualBasic.Devices.Network();
                            // With vname "10", SICODE "ABC" and UPDLINE "L1" the URL is UPDPATH +
                            // "/10ABC/L1/vertxt.dat"; a failed download is ignored and only an
                            // existing vertxt_n.dat is compared.
                            NetworkComputer.DownloadFile(UPDPATH + "/" + vname + SICODE + "/" + UPDLINE + "/vertxt.dat", DRV + ":\\DTS-CAD\\INTGR\\Update\\vertxt_n.dat", "", "", false, 5000, true, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing);
                        }
                        catch (Exception)
                        {

                        }
                        string URL4 = DRV + ":\\DTS-CAD\\INTGR\\Update\\vertxt_n.dat";
                        if (System.IO.File.Exists(URL4) == true)
                        {

                            System.IO.StreamReader SR4 = new System.IO.StreamReader(URL4, System.Text.Encoding.Default);
                            MV2 = SR4.ReadToEnd();
                            SR4.Close();

                            // Both versions are compared as integers, e.g. 10305 < 10400 opens the
                            // update dialog; a non-numeric file makes int.Parse throw into the
                            // outer handler.
                            int v1 = int.Parse(MV);
                            int v2 = int.Parse(MV2);
                            if (v1 < v2)
                            {
                                // Form0_Sub2 receives the version, product and server levels of
                                // the update URL; textBox4 is left unset here, unlike the call
                                // after the CAD run.
                                Form0_Sub2 Form0_Sub2x = new Form0_Sub2(this);
                                Form0_Sub2x.Owner = this;
                                Form0_Sub2x.textBox1.Text = UPDPATH + "/" + vname + SICODE + "/" + UPDLINE + "/";
                                Form0_Sub2x.textBox2.Text = UPDPATH + "/" + vname + SICODE + "/";
                                Form0_Sub2x.textBox3.Text = UPDPATH + "/";
                                Form0_Sub2x.ShowDialog();
                                Form0_Sub2x.Dispose();
                            }
                            else
                            {
                                // When the server version is not newer the downloaded file is
                                // removed; when it is newer the file is left for the update
                                // dialog.
                                System.IO.File.Delete(DRV + ":\\DTS-CAD\\INTGR\\Update\\vertxt_n.dat");
                            }
                        }
                    }
                }

                //リソースから画像ファイルを表示
                string URL2X = DRV + ":\\DTS-CAD\\INTGR\\Resources\\logo.png";
                // The image is copied into a new Bitmap so the stream can be closed without
                // leaving the displayed image tied to the file.
                if (System.IO.File.Exists(URL2X) == true)
                {
                    //画像ファイルを開く
                    System.IO.FileStream fs = System.IO.File.OpenRead(URL2X);
                    //画像を読み込む
                    Image imgBase = Image.FromStream(fs);
                    //PictureBoxのImageにセットする（ファイルを閉じた後も使えるよう複製する）
                    pictureBox1.Image = new Bitmap(imgBase);
                    imgBase.Dispose();
                    //開いたファイルを閉じる
                    fs.Close();
                }

                //メンテナンス情報テキスト表示
                string URL5 = DRV + ":\\DTS-CAD\\MASTER\\eog.txt";
                if (System.IO.File.Exists(URL5) == true)
                {
                    System.IO.StreamReader SR5 = new System.IO.StreamReader(URL5, System.Text.Encoding.Default);
                    EOGTXT = SR5.ReadToEnd();
                    SR5.Close();
                    // eog.txt fills the read-only box; when it is absent EOGTXT stays empty and
                    // Form4 gets an empty string.
                    RichTextBox1.Text = EOGTXT;
                }

                //特定人OEMシステム向けイベント起動
                if (SICODE == "BLC" || SICODE == "SSC")
                {
                    // For "BLC" and "SSC" the extra program runs with the product code and must
                    // exit before the form appears.
                    System.Diagnostics.Process proc = System.Diagnostics.Process.Start(DRV + ":\\DTS-CAD\\INTGR\\Bin\\ExtendedApp.exe", SICODE);
                    proc.WaitForExit();
                }

                //フォーム透明度を100に設定
                this.Opacity = 100;

            }
            catch (Exception exp)
            {
                // The catch hides the tray icon before exiting so it does not linger in the
                // notification area.
                MessageBox.Show(exp.Message, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error);
                notifyIcon1.Visible = false;
                Environment.Exit(0);
            }
        }

        //起動ボタン押下処理
        private void button1_Click(object sender, EventArgs e)
        {
            try
            {
                // The form is hidden while the CAD program runs; the tray icon stays as the only
                // visible sign.
                this.Hide();

                //特定人OEMシステム向けイベント起動
                if (SICODE == "ZRS")
                {
                    // "ZRS" wraps the CAD run with "ZRSIN" before and "ZRSOUT" after, each
                    // awaited.
                    System.Diagnostics.Process procIn = System.Diagnostics.Process.Start(DRV + ":\\DTS-CAD\\INTGR\\Bin\\ExtendedApp.exe", "ZRSIN");
                    procIn.WaitForExit();
                }

                //時間を記録（起動時）
                string dt = System.DateTime.Now.ToString("yyyy/MM/dd-");
                // Date and time parts come from two Now calls and are joined into one stamp for
                // MethodLOGSave.
                string dt0 = System.DateTime.Now.ToString("HH.mm.ss");
                DT = dt + dt0;

                //システム起動
                notifyIcon1.Visible = false;
                // Toggling Visible off and on re-adds the icon before the balloon shows which
                // license ID is in use.
                notifyIcon1.Visible = true;
                notifyIcon1.BalloonTipText = "ライセンス ID=" + CDO + " を使用して起動しました。";
                notifyIcon1.ShowBalloonTip(3000);
                // The worker starts before the CAD program so it can poll while this thread is
                // blocked below.
                backgroundWorker1.RunWorkerAsync();

                // WaitForExit blocks the UI thread for the whole CAD session; everything after
                // runs only once dcad.exe ends.
                System.Diagnostics.Process procx = System.Diagnostics.Process.Start(DRV + ":\\DTS-CAD\\bin\\dcad.exe");
                procx.WaitForExit();

                //システム終了
                NTF = "1";

                //時間を記録（終了時）
                string dt1 = System.DateTime.Now.ToString("yyyy/MM/dd-");
                // DT2 marks the end of the session; together with DT it goes into the usage log.
                string dt01 = System.DateTime.Now.ToString("HH.mm.ss");
                DT2 = dt1 + dt01;

                //特定人OEMシステム向けイベント起動
                if (SICODE == "ZRS")
                {
                    System.Diagnostics.Process proc = System.Diagnostics.Process.Start(DRV + ":\\DTS-CAD\\INTGR\\Bin\\ExtendedApp.exe", "ZRSOUT");
                    proc.WaitForExit();
                }

                //起動ログ記録処理起動
                MethodLOGSave();

                // Without a network the follow-up dialogs are skipped and the process exits after
                // the log is written.
                if (System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable() == true)
                {
                    try
                    {
                        //PingLogの記録
                        Microsoft.VisualBasic.Devices.Network NetworkComputer1 = new Microsoft.VisualBasic.Devices.Network();
                        // The ping download serves as a reachability test; a failure jumps to the
                        // catch, which logs and exits without showing Form2 or Form3.
                        NetworkComputer1.DownloadFile(UPDPATH + "/ALL/ping.dat", DRV + ":\\DTS-CAD\\INTGR\\ping.dat", "", "", false, 3000, true, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing);
                        System.IO.File.Delete(DRV + ":\\DTS-CAD\\INTGR\\ping.dat");

                        Form2 Form2x = new Form2(this);
                        Form2x.Owner = this;
                        Form2x.ShowDialog();
                        Form2x.Dispose();

                        //アップデート案内表示
                        string URL3 = DRV + ":\\DTS-CAD\\INTGR\\Config\\update.dat";
                        // The same update check as in Load, repeated after the session with the
                        // stored MTN.
                        if (System.IO.File.Exists(URL3) == true && MTN == "1")
                        {
                            System.IO.StreamReader SR3 = new System.IO.StreamReader(URL3, System.Text.Encoding.Default);
                            string S1X = SR3.ReadToEnd();
                            SR3.Close();

                            if (S1X == "1" && System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable() == true)
                            {
                                try
                                {
                                    Microsoft.VisualBasic.Devices.Network NetworkComputer = new Microsoft.VisualBasic.Devices.Network();
                                    NetworkComputer.DownloadFile(UPDPATH + "/" + vname + SICODE + "/" + UPDLINE + "/vertxt.dat", DRV + ":\\DTS-CAD\\INTGR\\Update\\vertxt_n.dat", "", "", false, 5000, true, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing);
                                }
                                catch (Exception)
                                {

                                }
                                string URL4 = DRV + ":\\DTS-CAD\\INTGR\\Update\\vertxt_n.dat";
                                if (System.IO.File.Exists(URL4) == true)
                                {

                                    System.IO.StreamReader SR4 = new System.IO.StreamReader(URL4, System.Text.Encoding.Default);
                                    MV2 = SR4.ReadToEnd();
                                    SR4.Close();

                                    int v1 = int.Parse(MV);
                                    int v2 = int.Parse(MV2);
                                    if (v1 < v2)
                                    {
                                        Form0_Sub2 Form0_Sub2x = new Form0_Sub2(this);
                                        Form0_Sub2x.Owner = this;
                                        Form0_Sub2x.textBox1.Text = UPDPATH + "/" + vname + SICODE + "/" + UPDLINE + "/";
                                        Form0_Sub2x.textBox2.Text = UPDPATH + "/" + vname + SICODE + "/";
                                        Form0_Sub2x.textBox3.Text = UPDPATH + "/";
                                        // textBox4 "1" is set only on this post-session path,
                                        // which distinguishes it from the calls in Load and
                                        // button3.
                                        Form0_Sub2x.textBox4.Text = "1";
                                        Form0_Sub2x.ShowDialog();
                                        Form0_Sub2x.Dispose();
                                    }
                                    else
                                    {
                                        System.IO.File.Delete(DRV + ":\\DTS-CAD\\INTGR\\Update\\vertxt_n.dat");
                                    }
                                }
                            }
                        }

                        // Form3 is the last dialog; after it closes, the process exits below.
                        Form3 Form3x = new Form3(DRV);
                        Form3x.Owner = this;
                        Form3x.ShowDialog();
                        Form3x.Dispose();
                    }
                    catch (Exception exp)
                    {
                        // After logging, the one-second pause precedes hiding the icon and
                        // exiting.
                        MethodErrorLOGSave(exp.StackTrace + " - " + exp.Message);
                        System.Threading.Thread.Sleep(1000);
                        notifyIcon1.Visible = false;
                        Environment.Exit(0);
                    }
                }

                // Normal end of a session: Environment.Exit ends the process, including the
                // background worker wherever it is sleeping.
                System.Threading.Thread.Sleep(1000);
                notifyIcon1.Visible = false;
                Environment.Exit(0);
            }
            catch (Exception exp)
            {
                // Errors outside the network block are logged and shown before the process exits.
                MethodErrorLOGSave(exp.StackTrace + " - " + exp.Message);
                MessageBox.Show(exp.Message, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error);
                Environment.Exit(0);
            }
        }

        //データベース暗号解除処理
        private void button2_Click(object sender, EventArgs e)
        {
            try
            {
                // MasterCryptL.exe is started in its own folder and not awaited; button2 is hidden
                // until a Ctrl+Shift click on the logo.
                System.Diagnostics.Process proc = new System.Diagnostics.Process();
                proc.StartInfo.FileName = DRV + ":\\DTS-CAD\\MASTER\\MasterCryptL.exe";
                proc.StartInfo.WorkingDirectory = DRV + ":\\DTS-CAD\\MASTER\\";
                proc.Start();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        //システムアップデートボタン押下処理
        private void button3_Click(object sender, EventArgs e)
        {
            // Opens the update dialog with the same URLs as the automatic checks, without looking
            // at MTN or update.dat.
            Form0_Sub2 Form0_Sub2x = new Form0_Sub2(this);
            Form0_Sub2x.Owner = this;
            Form0_Sub2x.textBox1.Text = UPDPATH + "/" + vname + SICODE + "/" + UPDLINE + "/";
            Form0_Sub2x.textBox2.Text = UPDPATH + "/" + vname + SICODE + "/";
            Form0_Sub2x.textBox3.Text = UPDPATH + "/";
            Form0_Sub2x.ShowDialog();
            Form0_Sub2x.Dispose();
        }

        //説明書ボタン押下処理
        private void button4_Click(object sender, EventArgs e)
        {
            try
            {
                // Starting a folder path opens it through the shell; a missing folder shows the
                // error box.
                System.Diagnostics.Process.Start(DRV + ":\\DTS-CAD\\INTGR\\Manuals");
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        //更新情報ボタン押下処理
        private void button5_Click(object sender, EventArgs e)
        {
            // Form4 gets the maintenance text read at startup, not a fresh copy of eog.txt.
            Form4 Form4x = new Form4(EOGTXT);
            Form4x.Owner = this;
            Form4x.ShowDialog();
            Form4x.Dispose();
        }

        //ロゴ押下処理
        private void pictureBox1_Click(object sender, EventArgs e)
        {
            // Ctrl+Shift with a click reveals button2, which then stays visible until the form
            // closes.
            if ((Control.ModifierKeys & Keys.Control) == Keys.Control && (Control.ModifierKeys & Keys.Shift) == Keys.Shift)
            {
                button2.Visible = true;
            }

            // Alt+Shift opens Form1 and then reloads settings, chip data and maintenance state,
            // since Form1 may have changed the files read here.
            if ((Control.ModifierKeys & Keys.Alt) == Keys.Alt && (Control.ModifierKeys & Keys.Shift) == Keys.Shift)
            {
                Form1 Form1x = new Form1(DRV);
                Form1x.Owner = this;
                Form1x.ShowDialog();
                Form1x.Dispose();

                //syscommon.iniからWeb認証タイプ取得
                string commonini = DRV + ":\\DTS-CAD\\bin\\config\\syscommon.ini";
                if (System.IO.File.Exists(commonini) == true)
                {
                    System.IO.StreamReader sr = new System.IO.StreamReader(commonini, System.Text.Encoding.Default);
                    string s0 = string.Empty;
                    while (sr.Peek() >= 0)
                    {
                        string s1 = sr.ReadLine();
                        s0 = s0 + s1 + System.Environment.NewLine;
                    }
                    sr.Close();
                    RichTextBox2.Text = s0;
                    SCL = RichTextBox2.Lines[2];
                    // Unlike Load, a value other than "=0" or "=1" leaves SCLX as it was instead
                    // of resetting it to "UPC".
                    if (SCL == "Web認証ﾀｲﾌﾟ=0")
                        SCLX = "UPC";
                    else if (SCL == "Web認証ﾀｲﾌﾟ=1")
                        SCLX = "NLC";
                }

                label1.Text = "Rel." + REV.Insert(1, ".") + "_" + SCLX;

                // MTN is cleared so the check below can set "1" again; a missing chip file sets
                // "2" instead.
                MTN = "";

                string F0_FPATH = DRV + ":\\DTS-CAD\\bin\\config\\ChipData.ini";

                //試行ファイル削除（ファイルがある場合）
                if (System.IO.File.Exists(F0_FPATH) == true)
                {
                    // Here the chip file is always deleted and regenerated, whatever token started
                    // the program.
                    System.IO.File.Delete(F0_FPATH);
                }

                //チップ抜き取りツール起動処理
                if (System.IO.File.Exists(DRV + ":\\DTS-CAD\\bin\\dChipDataOut.exe") == true)
                {
                    System.Diagnostics.Process proc = System.Diagnostics.Process.Start(DRV + ":\\DTS-CAD\\bin\\dChipDataOut.exe");
                    proc.WaitForExit();
                }

                //試行ファイルデータ読込処理
                if (System.IO.File.Exists(F0_FPATH) == true)
                {
                    //試行ファイル読込
                    System.IO.StreamReader F0_SR = new System.IO.StreamReader(F0_FPATH, System.Text.Encoding.Default);
                    string F0_ST0 = string.Empty;
                    while (F0_SR.Peek() >= 0)
                    {
                        string F0_ST1 = F0_SR.ReadLine();
                        F0_ST0 = F0_ST0 + F0_ST1 + System.Environment.NewLine;
                    }
                    F0_SR.Close();

                    //読み込んだファイルの内容をTextBoxに入れ改行区切りで配列にする
                    RichTextBox2.Text = F0_ST0;

                    //読み込んだデータを使ってライセンスデータを取得
                    CDO = RichTextBox2.Lines[1].Replace("チップID=", "");
                }
                else
                {
                    CDO = "不明";
                    MTN = "2";
                }

                // This check needs only a network, not the "zenrelor3851" token, and its errors
                // are ignored without logging.
                try
                {
                    //保守契約が有効期限内かチェック
                    if (System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable() == true)
                    {
                        string chiplist = DRV + ":\\DTS-CAD\\INTGR\\chiplist.wihk";
                        Microsoft.VisualBasic.Devices.Network NetworkComputer = new Microsoft.VisualBasic.Devices.Network();
                        NetworkComputer.DownloadFile(UPDPATH + "/ALL/MTN/chiplist.wihk", chiplist, "", "", false, 60000, true, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing);

                        //ファイルがある時だけ開く
                        if (System.IO.File.Exists(chiplist) == true)
                        {
                            Microsoft.VisualBasic.FileIO.TextFieldParser MyReader = new Microsoft.VisualBasic.FileIO.TextFieldParser(chiplist, Encoding.Default);
                            MyReader.TextFieldType = Microsoft.VisualBasic.FileIO.FieldType.Delimited;
                            MyReader.SetDelimiters(",");

                            DataGridView1.Rows.Clear();

                            while (MyReader.EndOfData == false)
                            {
                                string[] row = MyReader.ReadFields();
                                DataGridView1.Rows.Add(row);
                            }
                            MyReader.Dispose();

                            for (int i = 0; i <= DataGridView1.RowCount - 1; i++)
                            {
                                if ((string)DataGridView1[0, i].Value == CDO && (string)DataGridView1[1, i].Value == "○")
                                {
                                    notifyIcon1.BalloonTipText = "ZenreLor 保守契約有効期限が過ぎています。";
                                    notifyIcon1.ShowBalloonTip(3000);
                                    System.IO.StreamWriter F1X = new System.IO.StreamWriter(DRV + ":\\DTS-CAD\\INTGR\\Config\\update.dat", false, System.Text.Encoding.Default);
                                    F1X.Write("0");
                                    F1X.Close();
                                    MTN = "0";
                                }
                            }

                            if (MTN != "0" && MTN != "2")
                            {
                                MTN = "1";
                                notifyIcon1.BalloonTipText = "ZenreLor 保守契約は有効です。";
                                notifyIcon1.ShowBalloonTip(3000);
                            }
                        }
                    }
                }
                catch (Exception)
                {

                }
            }
        }

        //指定したALLアプリケーションのパスでＣドライブにデスクトップのショートカットを作る処理
        private void MethodSC()
        {
            // Creates desktop shortcuts for up to two executables if they exist, then ends the
            // process in every case, including errors.
            try
            {
                if (System.IO.File.Exists(DRV + ":\\DTS-CAD\\INTGR\\Bin\\ActivationApp.exe") == true)
                {
                    var tgt = DRV + ":\\DTS-CAD\\INTGR\\Bin\\ActivationApp.exe";

                    try
                    {
                        string lnk = System.IO.Path.Combine(
                            Environment.GetFolderPath(Environment.SpecialFolder.CommonDesktopDirectory),
                            "Walk in home.lnk");

                        // The COM class with this CLSID is created late-bound; its CreateShortcut
                        // returns an object whose TargetPath and IconLocation are set before Save
                        // writes the .lnk file.
                        Type shellType = Type.GetTypeFromCLSID(new Guid("72C24DD5-D70A-438B-8A42-98424B88AFB8"));
                        var shellObj = Activator.CreateInstance(shellType);

                        var shortcut = shellObj.GetType().InvokeMember("CreateShortcut", System.Reflection.BindingFlags.InvokeMethod, null, shellObj, new object[] { lnk });
                        shortcut.GetType().InvokeMember("TargetPath", System.Reflection.BindingFlags.SetProperty, null, shortcut, new object[] { tgt });
                        // The ",0" suffix selects the first icon inside the target executable.
                        shortcut.GetType().InvokeMember("IconLocation", System.Reflection.BindingFlags.SetProperty, null, shortcut, new object[] { tgt + ",0" });

                        shortcut.GetType().InvokeMember("Save", System.Reflection.BindingFlags.InvokeMethod, null, shortcut, null);

                        // Both COM objects are released at once rather than waiting for garbage
                        // collection.
                        System.Runtime.InteropServices.Marshal.FinalReleaseComObject(shortcut);
                        System.Runtime.InteropServices.Marshal.FinalReleaseComObject(shellObj);
                    }
                    catch (Exception)
                    {
                        // If writing to the all-users desktop fails, the same shortcut goes to the
                        // current user's desktop; an error here reaches the outer catch and exits.
                        string lnk = System.IO.Path.Combine(
                            Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory),
                            "Walk in home.lnk");

                        Type shellType = Type.GetTypeFromCLSID(new Guid("72C24DD5-D70A-438B-8A42-98424B88AFB8"));
                        var shellObj = Activator.CreateInstance(shellType);

                        var shortcut = shellObj.GetType().InvokeMember("CreateShortcut", System.Reflection.BindingFlags.InvokeMethod, null, shellObj, new object[] { lnk });
                        shortcut.GetType().InvokeMember("TargetPath", System.Reflection.BindingFlags.SetProperty, null, shortcut, new object[] { tgt });
                        shortcut.GetType().InvokeMember("IconLocation", System.Reflection.BindingFlags.SetProperty, null, shortcut, new object[] { tgt + ",0" });

                        shortcut.GetType().InvokeMember("Save", System.Reflection.BindingFlags.InvokeMethod, null, shortcut, null);

                        System.Runtime.InteropServices.Marshal.FinalReleaseComObject(shortcut);
                        System.Runtime.InteropServices.Marshal.FinalReleaseComObject(shellObj);
                    }
                }

                // The second shortcut follows the same all-users then current-user pattern with
                // its own name and target.
                if (System.IO.File.Exists(DRV + ":\\DTS-CAD\\INTGR\\Tools\\Remote\\eog_RemoteSystem.exe") == true)
                {
                    var tgt = DRV + ":\\DTS-CAD\\INTGR\\Tools\\Remote\\eog_RemoteSystem.exe";

                    try
                    {
                        string lnk = System.IO.Path.Combine(
                            Environment.GetFolderPath(Environment.SpecialFolder.CommonDesktopDirectory),
                            "ZenreLor Remote System.lnk");

                        Type shellType = Type.GetTypeFromCLSID(new Guid("72C24DD5-D70A-438B-8A42-98424B88AFB8"));
                        var shellObj = Activator.CreateInstance(shellType);

                        var shortcut = shellObj.GetType().InvokeMember("CreateShortcut", System.Reflection.BindingFlags.InvokeMethod, null, shellObj, new object[] { lnk });
                        shortcut.GetType().InvokeMember("TargetPath", System.Reflection.BindingFlags.SetProperty, null, shortcut, new object[] { tgt });
                        shortcut.GetType().InvokeMember("IconLocation", System.Reflection.BindingFlags.SetProperty, null, shortcut, new object[] { tgt + ",0" });

                        shortcut.GetType().InvokeMember("Save", System.Reflection.BindingFlags.InvokeMethod, null, shortcut, null);

                        System.Runtime.InteropServices.Marshal.FinalReleaseComObject(shortcut);
                        System.Runtime.InteropServices.Marshal.FinalReleaseComObject(shellObj);
                    }
                    catch (Exception)
                    {
                        string lnk = System.IO.Path.Combine(
                            Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory),
                            "ZenreLor Remote System.lnk");

                        Type shellType = Type.GetTypeFromCLSID(new Guid("72C24DD5-D70A-438B-8A42-98424B88AFB8"));
                        var shellObj = Activator.CreateInstance(shellType);

                        var shortcut = shellObj.GetType().InvokeMember("CreateShortcut", System.Reflection.BindingFlags.InvokeMethod, null, shellObj, new object[] { lnk });
                        shortcut.GetType().InvokeMember("TargetPath", System.Reflection.BindingFlags.SetProperty, null, shortcut, new object[] { tgt });
                        shortcut.GetType().InvokeMember("IconLocation", System.Reflection.BindingFlags.SetProperty, null, shortcut, new object[] { tgt + ",0" });

                        shortcut.GetType().InvokeMember("Save", System.Reflection.BindingFlags.InvokeMethod, null, shortcut, null);

                        System.Runtime.InteropServices.Marshal.FinalReleaseComObject(shortcut);
                        System.Runtime.InteropServices.Marshal.FinalReleaseComObject(shellObj);
                    }
                }

                // Exit is reached after both attempts, so a run with the shortcut token never
                // shows the form.
                Environment.Exit(0);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error);
                Environment.Exit(0);
            }
        }

        //起動ログ記録処理
        private void MethodLOGSave()
        {
            // Writes one line about the finished session into numbered files 0000.log to 0009.log;
            // any failure logs, shows a message and exits.
            try
            {
                //フォルダの存在チェック

                string URL = DRV + ":\\DTS-CAD\\INTGR\\Logs\\";
                if (System.IO.File.Exists(URL) == false)
                {
                    System.IO.Directory.CreateDirectory(URL);
                }

                //Hostname
                string strHostName = System.Net.Dns.GetHostName();

                //IPAddress
                string strHostAdd = "";
                // The loop keeps only the last address GetHostAddresses returns, which may be IPv4
                // or IPv6.
                System.Net.IPAddress[] addresslist = System.Net.Dns.GetHostAddresses(strHostName);

                foreach (System.Net.IPAddress address in addresslist)
                {
                    strHostAdd = address.ToString();
                }

                //1行目に記入する項目
                string STR2 = "License=" + CDO + ":UserName=" + System.Windows.Forms.SystemInformation.UserName + ":ComputerName=" + System.Windows.Forms.SystemInformation.ComputerName + ":HostName=" + System.Net.Dns.GetHostName() + ":HostIPAdress=" + strHostAdd + ":最終開始時間=" + DT + ":最終終了時間=" + DT2;

                // Without ChipData.ini nothing is written, so runs lacking chip data leave no
                // usage log.
                string F0_FPATH = DRV + ":\\DTS-CAD\\bin\\config\\ChipData.ini";

                //チップデータがある場合のみ記録
                if (System.IO.File.Exists(F0_FPATH) == true)
                {
                    //ログファイルの退避
                    if (System.IO.File.Exists(DRV + ":\\DTS-CAD\\INTGR\\Logs\\0009.log") == true)
                    {
                        // When 0009 exists, each file is copied one number down (0001 over 0000
                        // and so on) and 0009 is rewritten, keeping the newest ten sessions; each
                        // of 0001 to 0009 must exist or Copy throws.
                        System.IO.File.Copy(DRV + ":\\DTS-CAD\\INTGR\\Logs\\0001.log", DRV + ":\\DTS-CAD\\INTGR\\Logs\\0000.log", true);
                        System.IO.File.Copy(DRV + ":\\DTS-CAD\\INTGR\\Logs\\0002.log", DRV + ":\\DTS-CAD\\INTGR\\Logs\\0001.log", true);
                        System.IO.File.Copy(DRV + ":\\DTS-CAD\\INTGR\\Logs\\0003.log", DRV + ":\\DTS-CAD\\INTGR\\Logs\\0002.log", true);
                        System.IO.File.Copy(DRV + ":\\DTS-CAD\\INTGR\\Logs\\0004.log", DRV + ":\\DTS-CAD\\INTGR\\Logs\\0003.log", true);
                        System.IO.File.Copy(DRV + ":\\DTS-CAD\\INTGR\\Logs\\0005.log", DRV + ":\\DTS-CAD\\INTGR\\Logs\\0004.log", true);
                        System.IO.File.Copy(DRV + ":\\DTS-CAD\\INTGR\\Logs\\0006.log", DRV + ":\\DTS-CAD\\INTGR\\Logs\\0005.log", true);
                        System.IO.File.Copy(DRV + ":\\DTS-CAD\\INTGR\\Logs\\0007.log", DRV + ":\\DTS-CAD\\INTGR\\Logs\\0006.log", true);
                        System.IO.File.Copy(DRV + ":\\DTS-CAD\\INTGR\\Logs\\0008.log", DRV + ":\\DTS-CAD\\INTGR\\Logs\\0007.log", true);
                        System.IO.File.Copy(DRV + ":\\DTS-CAD\\INTGR\\Logs\\0009.log", DRV + ":\\DTS-CAD\\INTGR\\Logs\\0008.log", true);
                        System.IO.StreamWriter F1X = new System.IO.StreamWriter(DRV + ":\\DTS-CAD\\INTGR\\Logs\\0009.log", false, System.Text.Encoding.Default);
                        F1X.Write(STR2);
                        F1X.Close();
                    }
                    else if (System.IO.File.Exists(DRV + ":\\DTS-CAD\\INTGR\\Logs\\0008.log") == true)
                    {
                        // The else-chain finds the highest existing number and writes the next
                        // one: if 0000 to 0004 exist, the line goes to 0005.log.
                        System.IO.StreamWriter F1X = new System.IO.StreamWriter(DRV + ":\\DTS-CAD\\INTGR\\Logs\\0009.log", false, System.Text.Encoding.Default);
                        F1X.Write(STR2);
                        F1X.Close();
                    }
                    else if (System.IO.File.Exists(DRV + ":\\DTS-CAD\\INTGR\\Logs\\0007.log") == true)
                    {
                        System.IO.StreamWriter F1X = new System.IO.StreamWriter(DRV + ":\\DTS-CAD\\INTGR\\Logs\\0008.log", false, System.Text.Encoding.Default);
                        F1X.Write(STR2);
                        F1X.Close();
                    }
                    else if (System.IO.File.Exists(DRV + ":\\DTS-CAD\\INTGR\\Logs\\0006.log") == true)
                    {
                        System.IO.StreamWriter F1X = new System.IO.StreamWriter(DRV + ":\\DTS-CAD\\INTGR\\Logs\\0007.log", false, System.Text.Encoding.Default);
                        F1X.Write(STR2);
                        F1X.Close();
                    }
                    else if (System.IO.File.Exists(DRV + ":\\DTS-CAD\\INTGR\\Logs\\0005.log") == true)
                    {
                        System.IO.StreamWriter F1X = new System.IO.StreamWriter(DRV + ":\\DTS-CAD\\INTGR\\Logs\\0006.log", false, System.Text.Encoding.Default);
                        F1X.Write(STR2);
                        F1X.Close();
                    }
                    else if (System.IO.File.Exists(DRV + ":\\DTS-CAD\\INTGR\\Logs\\0004.log") == true)
                    {
                        System.IO.StreamWriter F1X = new System.IO.StreamWriter(DRV + ":\\DTS-CAD\\INTGR\\Logs\\0005.log", false, System.Text.Encoding.Default);
                        F1X.Write(STR2);
                        F1X.Close();
                    }
                    else if (System.IO.File.Exists(DRV + ":\\DTS-CAD\\INTGR\\Logs\\0003.log") == true)
                    {
                        System.IO.StreamWriter F1X = new System.IO.StreamWriter(DRV + ":\\DTS-CAD\\INTGR\\Logs\\0004.log", false, System.Text.Encoding.Default);
                        F1X.Write(STR2);
                        F1X.Close();
                    }
                    else if (System.IO.File.Exists(DRV + ":\\DTS-CAD\\INTGR\\Logs\\0002.log") == true)
                    {
                        System.IO.StreamWriter F1X = new System.IO.StreamWriter(DRV + ":\\DTS-CAD\\INTGR\\Logs\\0003.log", false, System.Text.Encoding.Default);
                        F1X.Write(STR2);
                        F1X.Close();
                    }
                    else if (System.IO.File.Exists(DRV + ":\\DTS-CAD\\INTGR\\Logs\\0001.log") == true)
                    {
                        System.IO.StreamWriter F1X = new System.IO.StreamWriter(DRV + ":\\DTS-CAD\\INTGR\\Logs\\0002.log", false, System.Text.Encoding.Default);
                        F1X.Write(STR2);
                        F1X.Close();
                    }
                    else if (System.IO.File.Exists(DRV + ":\\DTS-CAD\\INTGR\\Logs\\0000.log") == true)
                    {
                        System.IO.StreamWriter F1X = new System.IO.StreamWriter(DRV + ":\\DTS-CAD\\INTGR\\Logs\\0001.log", false, System.Text.Encoding.Default);
                        F1X.Write(STR2);
                        F1X.Close();
                    }
                    else
                    {
                        // With no log yet, numbering starts at 0000.
                        System.IO.StreamWriter F1X = new System.IO.StreamWriter(DRV + ":\\DTS-CAD\\INTGR\\Logs\\0000.log", false, System.Text.Encoding.Default);
                        F1X.Write(STR2);
                        F1X.Close();
                    }
                }
            }
            catch (Exception exp)
            {
                // Logging problems end the process after the error is recorded.
                MethodErrorLOGSave(exp.StackTrace + " - " + exp.Message);
                MessageBox.Show(exp.Message, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error);
                Environment.Exit(0);
            }
        }

        //エラーログ記録処理
        public void MethodErrorLOGSave(String e)
        {
            // Prepends the newest entry to error.log and keeps a bounded number of older lines;
            // all failures are swallowed so callers never see an exception from logging.
            try
            {
                //フォルダの存在チェック

                string URL = DRV + ":\\DTS-CAD\\INTGR\\Logs\\";
                if (System.IO.File.Exists(URL) == false)
                {
                    System.IO.Directory.CreateDirectory(URL);
                }

                //追記するエラーログ内容を記録する処理
                string SR1 = "";

                //ファイル作成まで行う処理
                string filepath = DRV + ":\\DTS-CAD\\INTGR\\Logs\\error.log";

                if (System.IO.File.Exists(filepath) == true)
                {
                    //特定行の読み飛ばし
                    //1行ごとのストリームリーダー操作が便利

                    System.IO.StreamReader SR0 = new System.IO.StreamReader(filepath);

                    // At most 99 existing lines are read, each prefixed by a newline, so the file
                    // holds up to 100 entries; with 120 lines stored, the last 21 are dropped.
                    for (int i = 1; i <= 99; i++)
                    {
                        if (SR0.Peek() >= 0)
                        {
                            SR1 = SR1 + System.Environment.NewLine + SR0.ReadLine();
                        }
                    }
                    SR0.Close();
                }
                // Newlines and "   場所" are stripped so a multi-line stack trace fits on one line,
                // after a "[yyyy/MM/dd HH:mm:ss] " stamp.
                SR1 = System.DateTime.Now.ToString("[yyyy/MM/dd HH:mm:ss] ") + e.Replace(System.Environment.NewLine, "").Replace("   場所", "") + SR1;
                // WriteAllText replaces the file, putting the new entry first and the kept lines
                // after it.
                System.IO.File.WriteAllText(filepath, SR1);
            }
            catch (Exception)
            {

            }
        }

        //BackGroundWorkerによるアップデートチェック機能
        private void backgroundWorker1_DoWork(object sender, DoWorkEventArgs e)
        {
            //BackGroundWorkerによるアップデートチェック機能
            System.Threading.Thread.Sleep(300000);
            // The first check comes 300000 ms (5 minutes) after start; NTF is tested only once per
            // cycle.
            while (NTF != "1")
            {
                string URL3 = DRV + ":\\DTS-CAD\\INTGR\\Config\\update.dat";
                // Polling uses the same gates as Load: MTN "1", update.dat exactly "1" and a
                // network.
                if (System.IO.File.Exists(URL3) == true && MTN == "1")
                {
                    System.IO.StreamReader SR3 = new System.IO.StreamReader(URL3, System.Text.Encoding.Default);
                    string S1X = SR3.ReadToEnd();
                    SR3.Close();

                    if (S1X == "1" && System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable() == true)
                    {
                        try
                        {
                            Microsoft.VisualBasic.Devices.Network NetworkComputer = new Microsoft.VisualBasic.Devices.Network();
                            // Same version URL as in Load; download errors are ignored and only an
                            // existing file is compared.
                            NetworkComputer.DownloadFile(UPDPATH + "/" + vname + SICODE + "/" + UPDLINE + "/vertxt.dat", DRV + ":\\DTS-CAD\\INTGR\\Update\\vertxt_n.dat", "", "", false, 5000, true, Microsoft.VisualBasic.FileIO.UICancelOption.DoNothing);
                        }
                        catch (Exception)
                        {

                        }
                        string URL4 = DRV + ":\\DTS-CAD\\INTGR\\Update\\vertxt_n.dat";
                        if (System.IO.File.Exists(URL4) == true)
                        {

                            System.IO.StreamReader SR4 = new System.IO.StreamReader(URL4, System.Text.Encoding.Default);
                            MV2 = SR4.ReadToEnd();
                            SR4.Close();

                            // A newer server version shows a balloon saying the update can be
                            // applied at exit; the file is deleted either way, so the next cycle
                            // downloads it again, and a parse error ends the worker.
                            int v1 = int.Parse(MV);
                            int v2 = int.Parse(MV2);
                            if (v1 < v2)
                            {
                                notifyIcon1.BalloonTipText = "システムの更新準備が出来ました。" + Environment.NewLine + "終了時に最新のシステムへの更新が行えます。";
                                notifyIcon1.ShowBalloonTip(3000);
                                System.IO.File.Delete(DRV + ":\\DTS-CAD\\INTGR\\Update\\vertxt_n.dat");
                            }
                            else
                            {
                                System.IO.File.Delete(DRV + ":\\DTS-CAD\\INTGR\\Update\\vertxt_n.dat");
                            }
                        }
                    }
                }
                // Later checks repeat every 900000 ms (15 minutes) until NTF is "1" or the process
                // exits.
                System.Threading.Thread.Sleep(900000);
            }
        }

        //BackGroundWorkerによるアップデートチェック機能（完了時）
        private void backgroundWorker1_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
        }
    }
}
