/*
 * Runs a self-update as a small progress window. Loading the form starts an asynchronous download
 * of the update archive. When it finishes, a BackgroundWorker runs five stages in order: it
 * deletes files and directories named in downloaded lists, unpacks the archive onto the drive
 * root, and runs a second pair of deletions. It also replaces and runs a helper executable before
 * and after these stages. Each stage's progress goes back to the UI thread through Invoke.
 * Failures in any stage are recorded in the shared ERR string, and the completion handler reads it
 * to choose between finishing the update, offering a newer version, or reporting an error; every
 * non-cancelled outcome ends the process.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Text;
using System.Windows.Forms;
using ICSharpCode.SharpZipLib.Zip;
using Microsoft.VisualBasic.Devices;
using Microsoft.VisualBasic.FileIO;

namespace WindowsFormsApplication5
{

    public class Form0_Sub2 : System.Windows.Forms.Form
    {
        /// <summary>
        /// Parent form passed to the constructor; supplies the tray icon, the error logger and the
        /// vname, prdname and SCLX values read when the worker completes.
        /// </summary>
        private Form0_Main f0m;
        /// <summary>
        /// Created in the Load handler on first use, so it is non-null by the time the user can
        /// close the form and FormClosing reads IsBusy.
        /// </summary>
        private WebClient downloadClient = null;
        internal System.Windows.Forms.Label Label4;
        internal System.Windows.Forms.Label Label2;
        internal System.Windows.Forms.Label Label1;
        internal System.Windows.Forms.ProgressBar ProgressBar1;
        /// <summary>
        /// Hidden text boxes filled in by the caller before the form is shown. textBox1 is the base
        /// URL for the archive and the list and .dat files, and textBox3 is the base URL for the
        /// executables.
        /// </summary>
        public System.Windows.Forms.TextBox textBox1;
        public System.Windows.Forms.TextBox textBox2;
        public System.Windows.Forms.TextBox textBox3;
        private System.ComponentModel.BackgroundWorker backgroundWorker1;
        private System.Windows.Forms.RichTextBox richTextBox1;
        private System.Windows.Forms.RichTextBox richTextBox2;
        private System.Windows.Forms.RichTextBox richTextBox3;
        private System.Windows.Forms.RichTextBox richTextBox4;
        /// <summary>
        /// Hidden flag: "1" makes the completion handler show message boxes; any other value makes
        /// it start ActivationApp.exe with an argument instead.
        /// </summary>
        public System.Windows.Forms.TextBox textBox4;
        /// <summary>
        /// Drive letter copied from the parent. Every path is built as DRV + ":\..." so, for DRV
        /// "D", the archive goes to D:\...\Update\DTS-CAD.zip.
        /// </summary>
        string DRV = "";
        /// <summary>
        /// Empty means no failure so far. Any stage that fails sets "1", and RunWorkerCompleted
        /// only finishes a normal update while it is still empty.
        /// </summary>
        string ERR = "";
        /// <summary>
        /// Raw text of the downloaded version file, later parsed with int.Parse and shown in the
        /// upgrade prompt.
        /// </summary>
        string vname2 = "";
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// The parent must be a Form0_Main, because the drive letter and all later tray and log
        /// calls go through it.
        /// </summary>
        public Form0_Sub2(Form0_Main f)
        {
            // Controls must exist before anything else touches them, so designer setup runs first.
            InitializeComponent();

            //ダウンロード時の失敗対策
            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls11 | System.Net.SecurityProtocolType.Tls12; 

            //親フォーム
            f0m = f;

            // BootApp より参照する
            DRV = f.DRV;
        }

        /// <summary>
        /// Owner must be set before the form is shown, since the title is built from Owner.Text.
        /// The archive URL is textBox1.Text with "DTS-CAD.zip" appended, so textBox1 has to end
        /// with a separator.
        /// </summary>
        private void Form0_Sub2_Load(object sender, EventArgs e)
        {
            // バージョンアップ

            this.Text = Owner.Text + " - 更新";

            // タスクトレイ登録
            f0m.notifyIcon1.Visible = false;
            // The icon is hidden and shown again so it is present in the tray before the balloon
            // is raised for 3000 ms.
            f0m.notifyIcon1.Visible = true;
            f0m.notifyIcon1.BalloonTipText = "システムの更新プロセスを開始しました。";
            f0m.notifyIcon1.ShowBalloonTip(3000);

            //ダウンロードファイルの場所
            string dlsePath = DRV + @":\DTS-CAD\INTGR\Update\DTS-CAD.zip";
            //ダウンロードするファイルのURL
            Uri _download_Uri = new Uri(textBox1.Text + "DTS-CAD.zip");

            // The handlers are attached only when the client is first created, so a second Load on
            // the same instance cannot attach them twice.
            if (downloadClient == null)
            {
                downloadClient = new WebClient();
                downloadClient.DownloadProgressChanged +=
                    new DownloadProgressChangedEventHandler(downloadClient_DownloadProgressChanged);
                downloadClient.DownloadFileCompleted +=
                    new AsyncCompletedEventHandler(downloadClient_DownloadFileCompleted);
            }

            //非同期ダウンロードを開始する
            downloadClient.DownloadFileAsync(_download_Uri, dlsePath);

        }

        /// <summary>
        /// Raised on the UI thread by WebClient, so labels are set directly here. The "#,0" format
        /// groups thousands, e.g. 1234567 received shows "1,234,567 Bytes".
        /// </summary>
        private void downloadClient_DownloadProgressChanged(object sender, DownloadProgressChangedEventArgs e)
        {
            // DownloadFileCompletedイベントの前に発生する
            ProgressBar1.Value = e.ProgressPercentage;
            this.Label1.Text = "更新ファイルをダウンロードしています。";
            this.Label2.Text = e.BytesReceived.ToString("#,0") + " Bytes  /  " + e.TotalBytesToReceive.ToString("#,0") + " Bytes";
            this.Label4.Text = e.ProgressPercentage + " %";
        }

        /// <summary>
        /// A cancelled download matches neither branch, so nothing happens and the closing form is
        /// left to end. An error jumps straight to the completion logic with ERR set, skipping the
        /// worker entirely.
        /// </summary>
        private void downloadClient_DownloadFileCompleted(object sender, System.ComponentModel.AsyncCompletedEventArgs e)
        {
            //非同期ダウンロードが完了した時に呼び出される
            if (!e.Cancelled && e.Error != null)
            {
                //ダウンロードに失敗した場合は更新せずにエラーとして終える
                ERR = "1";
                f0m.MethodErrorLOGSave(e.Error.StackTrace + " - " + e.Error.Message);
                // Called directly with Cancelled false. Because ERR is now "1", it takes the
                // failure branch: it either starts ActivationApp with the error argument or shows
                // the error box, then exits the process.
                backgroundWorker1_RunWorkerCompleted(sender, new RunWorkerCompletedEventArgs(null, null, false));
            }
            else if (!e.Cancelled)
            {
                // Setting the bar through a larger maximum first makes it draw full immediately
                // rather than animating up. It ends with Maximum 100 and Value 100.
                ProgressBar1.Maximum = 200;
                ProgressBar1.Value = 200;
                ProgressBar1.Maximum = 100;
                ProgressBar1.Value = 100;
                ProgressBar1.Refresh();

                // タスクトレイ登録
                f0m.notifyIcon1.Visible = false;
                f0m.notifyIcon1.Visible = true;
                f0m.notifyIcon1.BalloonTipText = "更新ファイルのダウンロードが正常に完了しました。";
                f0m.notifyIcon1.ShowBalloonTip(3000);

                //ダウンロードが完了した場合
                this.Label1.Text = "ダウンロードした更新ファイルの適用を準備しています。";
                // Labels are repainted before the sleep, which blocks the UI thread, so the
                // "preparing" message is visible for that second.
                this.Label4.Text = "100 %";
                this.Label1.Refresh();
                this.Label4.Refresh();
                System.Threading.Thread.Sleep(1000);

                //バックグラウンドで通信処理を実行する
                backgroundWorker1.RunWorkerAsync();
            }
        }

        /// <summary>
        /// Runs on a worker thread. All label and bar updates go through Invoke, and the
        /// cancellation checks between stages let FormClosing stop it. Any exception escaping the
        /// stages sets ERR and logs, so the completion handler sees a failed run rather than a
        /// crash. When no network is reported, nothing is done and ERR stays empty.
        /// </summary>
        private void backgroundWorker1_DoWork(object sender, System.ComponentModel.DoWorkEventArgs e)
        {
            // The outer catch covers every stage. Once one throws, no later stage runs, including
            // the final MainApp download.
            try
            {
                //インターネットへの接続があるかを確認する
                if (System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable())
                {
                    //ダウンロードファイルの場所
                    Microsoft.VisualBasic.Devices.Network _neModuleDL = new Microsoft.VisualBasic.Devices.Network();
                    // VB Network.DownloadFile arguments: no credentials, no UI, 60000 ms timeout,
                    // overwrite on. It throws on failure, which reaches the outer catch. The
                    // download goes to a .mv name first, so the existing .exe is only overwritten
                    // after a complete download.
                    _neModuleDL.DownloadFile(textBox3.Text + "ALL/ExtendedApp.exe", DRV + @":\DTS-CAD\INTGR\Bin\ExtendedApp.mv", "", "", false, 60000, true, UICancelOption.DoNothing);
                    System.Threading.Thread.Sleep(1000);
                    File.Copy(DRV + @":\DTS-CAD\INTGR\Bin\ExtendedApp.mv", DRV + @":\DTS-CAD\INTGR\Bin\ExtendedApp.exe", true);
                    File.Delete(DRV + @":\DTS-CAD\INTGR\Bin\ExtendedApp.mv");

                    //拡張データモジュールを起動する
                    System.Diagnostics.Process p = System.Diagnostics.Process.Start(DRV + @":\DTS-CAD\INTGR\Bin\ExtendedApp.exe", "eoglanz3850");
                    // Blocks the worker until the helper exits, so the deletion stages never
                    // overlap it.
                    p.WaitForExit();

                    // 不要なシステム構成ファイルの削除

                    //中断された場合は各処理の前で止める
                    if (backgroundWorker1.CancellationPending) { e.Cancel = true; return; }

                    this.Invoke((MethodInvoker)delegate {
                        this.Label1.Text = "不要なシステム構成ファイルを削除しています。";
                        this.Label2.Text = "1 Process  /  5 Process";
                    });

                    // Fake progress: 0–20 % for stage 1, then 21–40, 41–60 and 61–80, and 81–100
                    // for the last stage, each step 10 ms apart. Invoke blocks until the delegate
                    // runs, so the captured i is the current loop value.
                    for (int i = 0; i <= 20; i++)
                    {
                        this.Invoke((MethodInvoker)delegate {
                            ProgressBar1.Value = i;
                            ProgressBar1.Refresh();
                            this.Label4.Text = i + " %";
                        });
                        System.Threading.Thread.Sleep(10);
                    }

                    //ダウンロードファイルの場所
                    Microsoft.VisualBasic.Devices.Network _neModuleDL1 = new Microsoft.VisualBasic.Devices.Network();
                    // The list file is optional: if the download left no file, the Exists check
                    // below skips the whole deletion step.
                    _neModuleDL1.DownloadFile(textBox1.Text + "DLT_before_filelist.dat", DRV + @":\DTS-CAD\INTGR\Update\DLT_before_filelist.dat", "", "", false, 60000, true, UICancelOption.DoNothing);
                    string sPath1 = DRV + @":\DTS-CAD\INTGR\Update\DLT_before_filelist.dat";
                    if (System.IO.File.Exists(sPath1))
                    {
                        System.IO.StreamReader sr1 = new System.IO.StreamReader(sPath1,
                            System.Text.Encoding.Default);
                        string stCSVData1 = string.Empty;
                        // Rebuilds the text line by line with a newline after each, so the result
                        // always ends in a newline.
                        while (sr1.Peek() >= 0)
                        {
                            string stBuffer1;
                            stBuffer1 = sr1.ReadLine();
                            stCSVData1 = stCSVData1 + stBuffer1 + System.Environment.NewLine;
                        }
                        sr1.Close();

                        //表示
                        this.Invoke((MethodInvoker)delegate {
                            // The list is parsed through a hidden RichTextBox; its Lines array is
                            // what drives the deletions.
                            richTextBox1.Text = stCSVData1;
                        });
                        //処理回数
                        int NC1 = richTextBox1.Lines.Length;
                        for (int i1 = 0; i1 <= NC1 - 1; i1++)
                        {
                            try
                            {
                                // Any entry that cannot be deleted, including a blank one or a
                                // missing file, is skipped by the empty catch without touching
                                // ERR.
                                System.IO.File.Delete(DRV + @":\" + richTextBox1.Lines[i1]);
                            }
                            catch (Exception exd1)
                            {
                                //無視
                            }
                        }
                    }

                    if (backgroundWorker1.CancellationPending) { e.Cancel = true; return; }
                    this.Invoke((MethodInvoker)delegate {
                        this.Label1.Text = "不要なシステム構成ディレクトリを削除しています。";
                        this.Label2.Text = "2 Process  /  5 Process";
                    });

                    for (int i = 21; i <= 40; i++)
                    {
                        this.Invoke((MethodInvoker)delegate {
                            ProgressBar1.Value = i;
                            ProgressBar1.Refresh();
                            this.Label4.Text = i + " %";
                        });
                        System.Threading.Thread.Sleep(10);
                    }

                    //ダウンロードファイルの場所
                    Microsoft.VisualBasic.Devices.Network _neModuleDL3 = new Microsoft.VisualBasic.Devices.Network();
                    // Same pattern as the file list, but entries are directories deleted
                    // recursively.
                    _neModuleDL3.DownloadFile(textBox1.Text + "DLT_before_dirlist.dat", DRV + @":\DTS-CAD\INTGR\Update\DLT_before_dirlist.dat", "", "", false, 60000, true, UICancelOption.DoNothing);
                    string sPath3 = DRV + @":\DTS-CAD\INTGR\Update\DLT_before_dirlist.dat";
                    if (System.IO.File.Exists(sPath3))
                    {
                        System.IO.StreamReader sr3 = new System.IO.StreamReader(sPath3,
                            System.Text.Encoding.Default);
                        string stCSVData3 = string.Empty;
                        while (sr3.Peek() >= 0)
                        {
                            string stBuffer3;
                            stBuffer3 = sr3.ReadLine();
                            stCSVData3 = stCSVData3 + stBuffer3 + System.Environment.NewLine;
                        }
                        sr3.Close();

                        //表示
                        this.Invoke((MethodInvoker)delegate {
                            richTextBox3.Text = stCSVData3;
                        });
                        //処理回数
                        int NC3 = richTextBox3.Lines.Length;
                        for (int i3 = 0; i3 <= NC3 - 1; i3++)
                        {
                            //空行（最終行の改行の後など）はドライブ直下を指すため飛ばす
                            if (richTextBox3.Lines[i3].Trim() == "") continue;
                            try
                            {
                                DirectoryInfo dir3 = new System.IO.DirectoryInfo(DRV + @":\" + richTextBox3.Lines[i3]);
                                // Read-only flags are cleared first because a recursive delete
                                // fails on read-only contents.
                                RemoveReadonlyAttribute(dir3);
                                dir3.Delete(true);
                            }
                            catch (Exception exd3)
                            {
                                //無視
                            }
                        }
                    }

                    if (backgroundWorker1.CancellationPending) { e.Cancel = true; return; }
                    this.Invoke((MethodInvoker)delegate {
                        this.Label1.Text = "更新差分圧縮ファイルを展開しています。";
                        this.Label2.Text = "3 Process  /  5 Process";
                    });

                    for (int i = 41; i <= 50; i++)
                    {
                        this.Invoke((MethodInvoker)delegate {
                            ProgressBar1.Value = i;
                            ProgressBar1.Refresh();
                            this.Label4.Text = i + " %";
                        });
                        System.Threading.Thread.Sleep(10);
                    }

                    // Stage 3 has its own catch: a failure here sets ERR but still lets stages 4
                    // and 5 and the final helper run.
                    try
                    {
                        string strZIPFile = DRV + @":\DTS-CAD\INTGR\Update\DTS-CAD.zip";
                        // Entries are unpacked relative to the drive root, so the archive's own
                        // folder structure decides where files land.
                        string strUnZipDir = DRV + @":\";

                        FileStream fs = new FileStream(strZIPFile, System.IO.FileMode.Open, System.IO.FileAccess.Read);
                        ZipInputStream zis = new ZipInputStream(fs);

                        ZipEntry entry;
                        //読み出しに失敗した場合も圧縮ファイルを閉じる
                        using (zis)
                        while ((entry = zis.GetNextEntry()) != null)
                        {
                            string dirPath;
                            // For a file entry "dir/sub/a.dll" with DRV "D", GetDirectoryName
                            // gives "dir\sub", dirPath becomes "D:\dir\sub" and the file is
                            // written to "D:\dir\sub\a.dll". Missing folders are created first.
                            if (!entry.IsDirectory)
                            {
                                //構成ファイルの展開（ファイルの場合のみ）
                                try
                                {
                                    // A single bad entry sets ERR and logs, but the loop goes on
                                    // to the next entry, so the rest of the archive is still
                                    // unpacked.
                                    string fileName = Path.GetFileName(entry.Name);
                                    dirPath = System.IO.Path.Combine(strUnZipDir,
                                        Path.GetDirectoryName(entry.Name));
                                    Directory.CreateDirectory(dirPath);

                                    //ストリームを読み出すサイズ
                                    int readSize = 2048;

                                    string destPath = System.IO.Path.Combine(dirPath, fileName);
                                    FileStream streamWriter = new System.IO.FileStream(
                                        destPath, FileMode.Create, FileAccess.Write);

                                    byte[] data = new byte[readSize];
                                    //書き込みに失敗した場合もファイルを閉じる
                                    using (streamWriter)
                                    while (true)
                                    {
                                        // Read returns 0 at the end of the current entry. A
                                        // 5000-byte entry is copied as 2048, 2048 and 904 bytes,
                                        // then the 0 ends the loop.
                                        int size = zis.Read(data, 0, data.Length);
                                        if (size > 0)
                                        {
                                            streamWriter.Write(data, 0, size);
                                        }
                                        else
                                        {
                                            break;
                                        }
                                    }
                                    streamWriter.Close();
                                }
                                catch (Exception exc)
                                {
                                    //展開できないファイルがあれば更新の失敗とする
                                    ERR = "1";
                                    f0m.MethodErrorLOGSave(exc.StackTrace + " - " + exc.Message);
                                }
                            }
                            else
                            {
                                //構成ファイルの展開（ディレクトリの場合のみ）
                                try
                                {
                                    // Directory entries only create their folder; failures here
                                    // are ignored and do not set ERR.
                                    dirPath = System.IO.Path.Combine(strUnZipDir,
                                        Path.GetDirectoryName(entry.Name));
                                    if (!File.Exists(dirPath))
                                    {
                                        Directory.CreateDirectory(dirPath);
                                    }
                                }
                                catch (Exception exc)
                                {
                                    //無視
                                }
                            }
                        }
                        zis.Close();
                        fs.Close();
                    }
                    catch (Exception exc)
                    {
                        //バグ対応
                        ERR = "1";
                        f0m.MethodErrorLOGSave(exc.StackTrace + " - " + exc.Message);
                    }

                    // Stage 3's counter label is written again before the 51–60 % run that closes
                    // the extraction stage.
                    this.Invoke((MethodInvoker)delegate {
                        this.Label2.Text = "3 Process  /  5 Process";
                    });

                    for (int i = 51; i <= 60; i++)
                    {
                        this.Invoke((MethodInvoker)delegate {
                            ProgressBar1.Value = i;
                            ProgressBar1.Refresh();
                            this.Label4.Text = i + " %";
                        });
                        System.Threading.Thread.Sleep(10);
                    }

                    if (backgroundWorker1.CancellationPending) { e.Cancel = true; return; }
                    this.Invoke((MethodInvoker)delegate {
                        this.Label1.Text = "不要なシステム構成ファイルを削除しています。";
                        this.Label2.Text = "4 Process  /  5 Process";
                    });

                    for (int i = 61; i <= 80; i++)
                    {
                        this.Invoke((MethodInvoker)delegate {
                            ProgressBar1.Value = i;
                            ProgressBar1.Refresh();
                            this.Label4.Text = i + " %";
                        });
                        System.Threading.Thread.Sleep(10);
                    }

                    //ダウンロードファイルの場所
                    Microsoft.VisualBasic.Devices.Network _neModuleDL2 = new Microsoft.VisualBasic.Devices.Network();
                    // Stage 4 repeats stage 1 with a list applied after extraction, so it can
                    // remove files the archive has just replaced.
                    _neModuleDL2.DownloadFile(textBox1.Text + "DLT_after_filelist.dat", DRV + @":\DTS-CAD\INTGR\Update\DLT_after_filelist.dat", "", "", false, 60000, true, UICancelOption.DoNothing);
                    string sPath2 = DRV + @":\DTS-CAD\INTGR\Update\DLT_after_filelist.dat";
                    if (System.IO.File.Exists(sPath2))
                    {
                        System.IO.StreamReader sr2 = new System.IO.StreamReader(sPath2,
                            System.Text.Encoding.Default);
                        string stCSVData2 = string.Empty;
                        while (sr2.Peek() >= 0)
                        {
                            string stBuffer2;
                            stBuffer2 = sr2.ReadLine();
                            stCSVData2 = stCSVData2 + stBuffer2 + System.Environment.NewLine;
                        }
                        sr2.Close();

                        //表示
                        this.Invoke((MethodInvoker)delegate {
                            richTextBox2.Text = stCSVData2;
                        });
                        //処理回数
                        int NC2 = richTextBox2.Lines.Length;
                        for (int i2 = 0; i2 <= NC2 - 1; i2++)
                        {
                            try
                            {
                                System.IO.File.Delete(DRV + @":\" + richTextBox2.Lines[i2]);
                            }
                            catch (Exception exd2)
                            {
                                //無視
                            }
                        }
                    }

                    if (backgroundWorker1.CancellationPending) { e.Cancel = true; return; }
                    this.Invoke((MethodInvoker)delegate {
                        this.Label1.Text = "不要なシステム構成ディレクトリを削除しています。";
                        this.Label2.Text = "5 Process  /  5 Process";
                    });

                    for (int i = 81; i <= 100; i++)
                    {
                        this.Invoke((MethodInvoker)delegate {
                            ProgressBar1.Value = i;
                            ProgressBar1.Refresh();
                            this.Label4.Text = i + " %";
                        });
                        System.Threading.Thread.Sleep(10);
                    }

                    //ダウンロードファイルの場所
                    Microsoft.VisualBasic.Devices.Network _neModuleDL4 = new Microsoft.VisualBasic.Devices.Network();
                    // Stage 5 repeats stage 2 with the post-extraction directory list.
                    _neModuleDL4.DownloadFile(textBox1.Text + "DLT_after_dirlist.dat", DRV + @":\DTS-CAD\INTGR\Update\DLT_after_dirlist.dat", "", "", false, 60000, true, UICancelOption.DoNothing);
                    string sPath4 = DRV + @":\DTS-CAD\INTGR\Update\DLT_after_dirlist.dat";
                    if (System.IO.File.Exists(sPath4))
                    {
                        System.IO.StreamReader sr4 = new System.IO.StreamReader(sPath4,
                            System.Text.Encoding.Default);
                        string stCSVData4 = string.Empty;
                        while (sr4.Peek() >= 0)
                        {
                            string stBuffer4;
                            stBuffer4 = sr4.ReadLine();
                            stCSVData4 = stCSVData4 + stBuffer4 + System.Environment.NewLine;
                        }
                        sr4.Close();

                        //表示
                        this.Invoke((MethodInvoker)delegate {
                            richTextBox4.Text = stCSVData4;
                        });
                        //処理回数
                        int NC4 = richTextBox4.Lines.Length;
                        for (int i4 = 0; i4 <= NC4 - 1; i4++)
                        {
                            //空行（最終行の改行の後など）はドライブ直下を指すため飛ばす
                            if (richTextBox4.Lines[i4].Trim() == "") continue;
                            try
                            {
                                DirectoryInfo dir4 = new System.IO.DirectoryInfo(DRV + @":\" + richTextBox4.Lines[i4]);
                                RemoveReadonlyAttribute(dir4);
                                dir4.Delete(true);
                            }
                            catch (Exception exd4)
                            {
                                //無視
                            }
                        }
                    }

                    // Runs only if nothing above threw. The completed text is set before the
                    // helper's second run, and MainApp is downloaded last to a .mv name without
                    // replacing any .exe here.
                    System.Threading.Thread.Sleep(1000);

                    if (backgroundWorker1.CancellationPending) { e.Cancel = true; return; }
                    this.Invoke((MethodInvoker)delegate {
                        this.Label1.Text = "システムの更新プロセスが完了しました。";
                        this.Label2.Text = "Completed";
                        this.Label4.Text = "Completed";
                    });

                    //拡張データモジュールを起動する
                    System.Diagnostics.Process p2 = System.Diagnostics.Process.Start(DRV + @":\DTS-CAD\INTGR\Bin\ExtendedApp.exe", "eoglanz3851");
                    p2.WaitForExit();

                    //ダウンロードファイルの場所
                    Microsoft.VisualBasic.Devices.Network _neModuleDL5 = new Microsoft.VisualBasic.Devices.Network();
                    // This file is the one the cancelled path in RunWorkerCompleted deletes.
                    _neModuleDL5.DownloadFile(textBox3.Text + "ALL/MainApp.exe", DRV + @":\DTS-CAD\INTGR\Bin\MainApp.mv", "", "", false, 60000, true, UICancelOption.DoNothing);
                }
            }
            catch (Exception excX)
            {
                ERR = "1";
                f0m.MethodErrorLOGSave(excX.StackTrace + " - " + excX.Message);
            }
        }

        /// <summary>
        /// Runs on the UI thread after the worker, and is also called directly on a download error.
        /// Cancelled runs only remove the staged MainApp.mv. Every other path, including the catch,
        /// ends with Environment.Exit(0), so nothing after this handler runs. The network check
        /// here is separate from the worker's, so losing the connection at this point is treated as
        /// a failure.
        /// </summary>
        private void backgroundWorker1_RunWorkerCompleted(object sender, System.ComponentModel.RunWorkerCompletedEventArgs e)
        {
            try
            {
                //バックグラウンドで処理する処理が完了した時に呼ばれる
                if (e.Cancelled)
                {
                    //キャンセルされたとき
                    String pathB = DRV + @":\DTS-CAD\INTGR\Bin\MainApp.mv";

                    if (File.Exists(pathB))
                    {
                        File.Delete(pathB);
                    }
                }
                else
                {
                    // Proceeds only when the network is available and no stage set ERR. Otherwise
                    // it falls to the failure branch below.
                    if (System.Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable() && ERR == "")
                    {
                        //簡易アクティベートのライセンス情報を復元する
                        Microsoft.VisualBasic.Devices.Network _neModuleDL0 = new Microsoft.VisualBasic.Devices.Network();
                        // The downloaded file goes to a _n name, then replaces updline.dat and the
                        // temporary copy is removed. A failed download throws into the outer
                        // catch.
                        _neModuleDL0.DownloadFile(textBox1.Text + "updline.dat", DRV + @":\DTS-CAD\INTGR\Update\updline_n.dat", "", "", false, 60000, true, UICancelOption.DoNothing);

                        File.Copy(DRV + @":\DTS-CAD\INTGR\Update\updline_n.dat", DRV + @":\DTS-CAD\INTGR\Update\updline.dat", true);
                        File.Delete(DRV + @":\DTS-CAD\INTGR\Update\updline_n.dat");

                        //リビジョンダウン防止
                        Microsoft.VisualBasic.Devices.Network _neModuleDL4 = new Microsoft.VisualBasic.Devices.Network();
                        // The fetched version file is compared against the parent's current
                        // version. Both are parsed as integers, which ignores surrounding
                        // whitespace, so "106\r\n" parses as 106. Text that is not a number throws
                        // into the fatal catch.
                        _neModuleDL4.DownloadFile(textBox1.Text + "version.dat", DRV + @":\DTS-CAD\INTGR\Update\version_n.dat", "", "", false, 60000, true, UICancelOption.DoNothing);
                        String sPath4 = DRV + @":\DTS-CAD\INTGR\Update\version_n.dat";
                        if (System.IO.File.Exists(sPath4))
                        {
                            //バージョン番号を確認する
                            System.IO.StreamReader _VER = new System.IO.StreamReader(sPath4, Encoding.Default);
                            vname2 = _VER.ReadToEnd();
                            _VER.Close();

                            int ver1 = int.Parse(f0m.vname);
                            int ver2 = int.Parse(vname2);
                            // For vname "105" and a downloaded "106", 105 < 106 and the user is
                            // asked. An equal or lower number takes the else branch and only
                            // refreshes vertxt.dat.
                            if (ver1 < ver2)
                            {
                                this.Hide();
                                // Default button is No (Button2), so pressing Enter declines the
                                // upgrade.
                                DialogResult result = MessageBox.Show(f0m.prdname + " " + vname2 + " へのバージョンアップが可能です。" + Environment.NewLine +
                                                                      "「はい」をクリックすると、" + f0m.prdname + " " + vname2 + " へのバージョンアップが始まります。" + Environment.NewLine +
                                                                      "この処理を一度実行すると元に戻すことは出来ません。" + Environment.NewLine +
                                                                      "本当にこの処理を実行しますか？", f0m.prdname + " " + vname2 + " を入手", MessageBoxButtons.YesNo, MessageBoxIcon.Warning,
                                                                      MessageBoxDefaultButton.Button2); //アップ可能な場合

                                if (result == DialogResult.Yes)
                                {
                                    // Form6 is only shown when the parent's SCLX is "UPC". The
                                    // status and version files below are rewritten either way once
                                    // Yes is chosen.
                                    if (f0m.SCLX == "UPC")
                                    {
                                        //UP専門のみ実行可能
                                        Form6 f6 = new Form6(DRV);
                                        f6.Owner = Owner;
                                        f6.textBox1.Text = textBox1.Text;
                                        f6.textBox2.Text = textBox2.Text;
                                        f6.textBox3.Text = textBox3.Text;
                                        f6.ShowDialog();
                                        f6.Dispose();
                                    }
                                    //完了リストを初期化する
                                    StreamWriter sw = new StreamWriter((DRV + @":\DTS-CAD\INTGR\Update\vertxt.dat"), false, Encoding.Default);
                                    sw.Write("099");
                                    sw.Close();
                                    //トレースデータを初期化する
                                    StreamWriter sw2 = new StreamWriter((DRV + @":\DTS-CAD\INTGR\Update\updline.dat"), false, Encoding.Default);
                                    sw2.Write("R1");
                                    sw2.Close();

                                    //リビジョンダウン防止ファイルを更新する
                                    File.Copy(DRV + @":\DTS-CAD\INTGR\Update\version_n.dat", DRV + @":\DTS-CAD\INTGR\Update\version.dat", true);
                                    File.Delete(DRV + @":\DTS-CAD\INTGR\Update\version_n.dat");
                                }
                                else if (result == DialogResult.No)
                                {
                                    // Declining discards the fetched version file and any staged
                                    // vertxt_n.dat, then exits here without reaching the common
                                    // finish below.
                                    File.Delete(DRV + @":\DTS-CAD\INTGR\Update\version_n.dat");

                                    //拒否関数に入れるためのおまじない
                                    string pathB1 = DRV + @":\DTS-CAD\INTGR\Update\vertxt_n.dat";
                                    if (System.IO.File.Exists(pathB1))
                                    {
                                        File.Delete(pathB1);
                                    }

                                    //アクティベートアプリに拒否を送ります
                                    if (textBox4.Text != "1")
                                    {
                                        System.Diagnostics.Process.Start(DRV + @":\DTS-CAD\INTGR\Bin\ActivationApp.exe", "upd3859");
                                    }
                                    else
                                    {
                                        MessageBox.Show("システムの更新プロセスが正常に終了しました。" + Environment.NewLine +
                                                        "バージョンアップは拒否されました。",
                                            Owner.Text + " - 情報", MessageBoxButtons.OK, MessageBoxIcon.Information);
                                    }
                                    f0m.notifyIcon1.Visible = false;
                                    System.Environment.Exit(0);
                                }
                            }
                            else
                            {
                                // No newer version: the temporary version file is dropped and
                                // vertxt.dat is replaced from the server copy by the same _n
                                // download, copy and delete pattern.
                                File.Delete(DRV + @":\DTS-CAD\INTGR\Update\version_n.dat");

                                //キャプション情報はここで更新する
                                Microsoft.VisualBasic.Devices.Network _neModuleDL5 = new Microsoft.VisualBasic.Devices.Network();
                                _neModuleDL5.DownloadFile(textBox1.Text + "vertxt.dat", DRV + @":\DTS-CAD\INTGR\Update\vertxt_n.dat", "", "", false, 60000, true, UICancelOption.DoNothing);

                                File.Copy(DRV + @":\DTS-CAD\INTGR\Update\vertxt_n.dat", DRV + @":\DTS-CAD\INTGR\Update\vertxt.dat", true);
                                File.Delete(DRV + @":\DTS-CAD\INTGR\Update\vertxt_n.dat");
                            }
                        }

                        // Common success finish for both the Yes path and the no-newer-version
                        // path: start ActivationApp with the success argument or show the info
                        // box, then end the process.
                        if (textBox4.Text != "1")
                        {
                            System.Diagnostics.Process.Start(DRV + @":\DTS-CAD\INTGR\Bin\ActivationApp.exe", "upd3851");
                        }
                        else
                        {
                            this.Hide();
                            MessageBox.Show("システムの更新プロセスが正常に終了しました。", Owner.Text + " - 情報", MessageBoxButtons.OK, MessageBoxIcon.Information);
                        }
                        f0m.notifyIcon1.Visible = false;
                        System.Environment.Exit(0);
                    }
                    else
                    {
                        // Failure branch, reached when ERR is set or no network is reported. It
                        // uses the same argument as the fatal catch below.
                        if (textBox4.Text != "1")
                        {
                            System.Diagnostics.Process.Start(DRV + @":\DTS-CAD\INTGR\Bin\ActivationApp.exe", "upd3850");
                        }
                        else
                        {
                            this.Hide();
                            MessageBox.Show("システムの更新プロセスで不具合が発生しました。", Owner.Text + " - エラー", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        }
                        f0m.notifyIcon1.Visible = false;
                        System.Environment.Exit(0);
                    }
                }
            }
            catch (Exception excZ)
            {
                //エラー発生時（致命的なエラー）
                if (textBox4.Text != "1")
                {
                    System.Diagnostics.Process.Start(DRV + @":\DTS-CAD\INTGR\Bin\ActivationApp.exe", "upd3850");
                }
                else
                {
                    this.Hide();
                    MessageBox.Show("システムの更新プロセスで不具合が発生しました。", Owner.Text + " - エラー", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
                f0m.notifyIcon1.Visible = false;
                System.Environment.Exit(0);
            }
        }

        /// <summary>
        /// Works recursively. Any read-only flag on the directory, its files and every subdirectory
        /// is replaced with Normal, which also clears other attributes on those items. GetFiles and
        /// GetDirectories throw if the directory is missing, so callers wrap this in a try.
        /// </summary>
        public static void RemoveReadonlyAttribute(System.IO.DirectoryInfo dirInfo)
        {
            //ディレクトリの属性を削除
            if ((dirInfo.Attributes & System.IO.FileAttributes.ReadOnly) ==
                System.IO.FileAttributes.ReadOnly)
                dirInfo.Attributes = System.IO.FileAttributes.Normal;

            //ディレクトリ内のファイルの属性を削除
            foreach (System.IO.FileInfo fi in dirInfo.GetFiles())
                if ((fi.Attributes & System.IO.FileAttributes.ReadOnly) ==
                    System.IO.FileAttributes.ReadOnly)
                    fi.Attributes = System.IO.FileAttributes.Normal;

            //再帰を使用して、サブディレクトリ内もすべて処理
            foreach (System.IO.DirectoryInfo di in dirInfo.GetDirectories())
                RemoveReadonlyAttribute(di);
        }

        /// <summary>
        /// Only closes started by the user get the prompt. Closes caused by Environment.Exit or the
        /// system pass through unchanged. Yes asks any running worker or download to stop and lets
        /// the close continue; No keeps the form open.
        /// </summary>
        private void Form0_Sub2_FormClosing(object sender, System.Windows.Forms.FormClosingEventArgs e)
        {
            if (e.CloseReason == System.Windows.Forms.CloseReason.UserClosing)
            {
                //答えを表示するMessageBoxを表示する
                DialogResult result = MessageBox.Show("この処理を中断するとダウンロードした更新ファイルは初期化されます。" + Environment.NewLine +
                                                      "本当にこの処理を中断しますか？", "確認", MessageBoxButtons.YesNo,
                                                      MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2);

                if (result == System.Windows.Forms.DialogResult.Yes)
                {
                    if (backgroundWorker1.IsBusy)
                    {
                        this.backgroundWorker1.CancelAsync();
                    }
                    if (downloadClient.IsBusy)
                    {
                        this.downloadClient.CancelAsync();
                    }
                    e.Cancel = false;
                }
                else if (result == System.Windows.Forms.DialogResult.No)
                {
                    //×ボタンで閉じた時に行われる処理
                    //Cancel（×ボタンで終了する動作をキャンセル）
                    e.Cancel = true;
                }
            }
        }

        /// <summary>
        /// Designer pattern: components owned by the container are disposed with the form.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Designer-generated layout. It creates the hidden text and rich text boxes used as data
        /// carriers, enables cancellation on the worker and wires its DoWork and RunWorkerCompleted
        /// handlers, and hooks Load and FormClosing.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Form0_Sub2));
            this.Label4 = new System.Windows.Forms.Label();
            this.Label2 = new System.Windows.Forms.Label();
            this.Label1 = new System.Windows.Forms.Label();
            this.ProgressBar1 = new System.Windows.Forms.ProgressBar();
            this.textBox1 = new System.Windows.Forms.TextBox();
            this.textBox2 = new System.Windows.Forms.TextBox();
            this.textBox3 = new System.Windows.Forms.TextBox();
            this.backgroundWorker1 = new System.ComponentModel.BackgroundWorker();
            this.richTextBox1 = new System.Windows.Forms.RichTextBox();
            this.richTextBox2 = new System.Windows.Forms.RichTextBox();
            this.richTextBox3 = new System.Windows.Forms.RichTextBox();
            this.richTextBox4 = new System.Windows.Forms.RichTextBox();
            this.textBox4 = new System.Windows.Forms.TextBox();
            this.SuspendLayout();
            // 
            // Label4
            // 
            this.Label4.BackColor = System.Drawing.Color.Transparent;
            this.Label4.Font = new System.Drawing.Font("MS UI Gothic", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.Label4.Location = new System.Drawing.Point(675, 57);
            this.Label4.Name = "Label4";
            this.Label4.Size = new System.Drawing.Size(297, 23);
            this.Label4.TabIndex = 9;
            this.Label4.Text = "0 %";
            this.Label4.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // Label2
            // 
            this.Label2.BackColor = System.Drawing.Color.Transparent;
            this.Label2.Font = new System.Drawing.Font("MS UI Gothic", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.Label2.Location = new System.Drawing.Point(672, 37);
            this.Label2.Name = "Label2";
            this.Label2.Size = new System.Drawing.Size(300, 27);
            this.Label2.TabIndex = 8;
            this.Label2.Text = "0 bytes";
            this.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // Label1
            // 
            this.Label1.AutoSize = true;
            this.Label1.BackColor = System.Drawing.Color.Transparent;
            this.Label1.Font = new System.Drawing.Font("MS UI Gothic", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.Label1.Location = new System.Drawing.Point(12, 37);
            this.Label1.Name = "Label1";
            this.Label1.Size = new System.Drawing.Size(250, 15);
            this.Label1.TabIndex = 7;
            this.Label1.Text = "システムの更新プロセスを準備しています。";
            // 
            // ProgressBar1
            // 
            this.ProgressBar1.Location = new System.Drawing.Point(12, 12);
            this.ProgressBar1.MarqueeAnimationSpeed = 1;
            this.ProgressBar1.Name = "ProgressBar1";
            this.ProgressBar1.Size = new System.Drawing.Size(960, 15);
            this.ProgressBar1.Style = System.Windows.Forms.ProgressBarStyle.Continuous;
            this.ProgressBar1.TabIndex = 6;
            // 
            // textBox1
            // 
            this.textBox1.Location = new System.Drawing.Point(296, 37);
            this.textBox1.Name = "textBox1";
            this.textBox1.Size = new System.Drawing.Size(44, 19);
            this.textBox1.TabIndex = 10;
            this.textBox1.Visible = false;
            // 
            // textBox2
            // 
            this.textBox2.Location = new System.Drawing.Point(346, 37);
            this.textBox2.Name = "textBox2";
            this.textBox2.Size = new System.Drawing.Size(44, 19);
            this.textBox2.TabIndex = 10;
            this.textBox2.Visible = false;
            // 
            // textBox3
            // 
            this.textBox3.Location = new System.Drawing.Point(396, 37);
            this.textBox3.Name = "textBox3";
            this.textBox3.Size = new System.Drawing.Size(44, 19);
            this.textBox3.TabIndex = 10;
            this.textBox3.Visible = false;
            // 
            // backgroundWorker1
            // 
            this.backgroundWorker1.WorkerSupportsCancellation = true;
            this.backgroundWorker1.DoWork += new System.ComponentModel.DoWorkEventHandler(this.backgroundWorker1_DoWork);
            this.backgroundWorker1.RunWorkerCompleted += new System.ComponentModel.RunWorkerCompletedEventHandler(this.backgroundWorker1_RunWorkerCompleted);
            // 
            // richTextBox1
            // 
            this.richTextBox1.Location = new System.Drawing.Point(495, 37);
            this.richTextBox1.Name = "richTextBox1";
            this.richTextBox1.Size = new System.Drawing.Size(34, 21);
            this.richTextBox1.TabIndex = 11;
            this.richTextBox1.Text = "";
            this.richTextBox1.Visible = false;
            // 
            // richTextBox2
            // 
            this.richTextBox2.Location = new System.Drawing.Point(535, 37);
            this.richTextBox2.Name = "richTextBox2";
            this.richTextBox2.Size = new System.Drawing.Size(34, 21);
            this.richTextBox2.TabIndex = 11;
            this.richTextBox2.Text = "";
            this.richTextBox2.Visible = false;
            // 
            // richTextBox3
            // 
            this.richTextBox3.Location = new System.Drawing.Point(575, 37);
            this.richTextBox3.Name = "richTextBox3";
            this.richTextBox3.Size = new System.Drawing.Size(34, 21);
            this.richTextBox3.TabIndex = 11;
            this.richTextBox3.Text = "";
            this.richTextBox3.Visible = false;
            // 
            // richTextBox4
            // 
            this.richTextBox4.Location = new System.Drawing.Point(615, 37);
            this.richTextBox4.Name = "richTextBox4";
            this.richTextBox4.Size = new System.Drawing.Size(34, 21);
            this.richTextBox4.TabIndex = 11;
            this.richTextBox4.Text = "";
            this.richTextBox4.Visible = false;
            // 
            // textBox4
            // 
            this.textBox4.Location = new System.Drawing.Point(396, 62);
            this.textBox4.Name = "textBox4";
            this.textBox4.Size = new System.Drawing.Size(44, 19);
            this.textBox4.TabIndex = 10;
            this.textBox4.Visible = false;
            // 
            // Form0_Sub2
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackgroundImage = global::WindowsFormsApplication5.Properties.Resources.bg_0001;
            this.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch;
            this.ClientSize = new System.Drawing.Size(984, 81);
            this.Controls.Add(this.richTextBox4);
            this.Controls.Add(this.richTextBox3);
            this.Controls.Add(this.richTextBox2);
            this.Controls.Add(this.richTextBox1);
            this.Controls.Add(this.textBox4);
            this.Controls.Add(this.textBox3);
            this.Controls.Add(this.textBox2);
            this.Controls.Add(this.textBox1);
            this.Controls.Add(this.Label4);
            this.Controls.Add(this.Label2);
            this.Controls.Add(this.Label1);
            this.Controls.Add(this.ProgressBar1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MaximumSize = new System.Drawing.Size(1000, 120);
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(1000, 120);
            this.Name = "Form0_Sub2";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "更新";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.Form0_Sub2_FormClosing);
            this.Load += new System.EventHandler(this.Form0_Sub2_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
