/*
 * End-to-end xUnit tests that start the launcher under Mono on a fresh Drive, operate its windows
 * by their exact X names and check the results: files on the drive, requests in the HTTP server's
 * log, and the command lines collected in Records. Each test wraps its Drive in using, so started
 * processes are killed and the folder deleted even when an assertion fails. Window and Click wait
 * up to 30 s by default and throw TimeoutException, while Shows checks only once. The launch
 * argument picks the start mode, and RunUpdate carries the maintenance path through to the
 * hand-off to ActivationApp.
 */
using System.Linq;
using Harness;
using Xunit;

// The launcher tests run one at a time, each on its own drive, server and display. Under Mono the launcher's
// multi-start check does not refuse a second copy: Mono names every other Mono process mono-sgen, so the check finds only the launcher itself.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace MainApp.Tests
{
    public class LauncherTests
    {
        /// <summary>
        /// Exact name of the main window; names are compared whole, so the suffixed titles below
        /// never match it.
        /// </summary>
        const string Title = "DTS-CAD 16";
        const string Update = Title + " - 更新";
        /// <summary>
        /// Windows-style log folder for Drive.Entry; the trailing backslash lets file names be
        /// appended directly.
        /// </summary>
        const string Log = @"C:\DTS-CAD\INTGR\Logs\";

        /// <summary>Starts the launcher; Mono maps its window only once loading is done.</summary>
        static System.Diagnostics.Process Open(Drive d, string arg = "zenrelor3851")
        {
            var p = d.Launch("MainApp", arg);
            // Window blocks for up to 30 s, so a launcher that only shows an error makes the
            // caller fail with TimeoutException.
            d.Window(Title);
            return p;
        }

        /// <summary>Test data: the server's maintenance list no longer names the sample chip.</summary>
        static void ValidChip(Drive d) => d.WriteServer("ALL/MTN/chiplist.wihk", "DTS-9999,○\n");

        /// <summary>
        /// Strips a leading or trailing byte order mark and line breaks from both ends, so files
        /// written either way compare by value; a missing file gives null.
        /// </summary>
        static string Trimmed(Drive d, string win) => d.Read(win)?.Trim('\uFEFF', '\n');

        [Fact]
        public void NoArgumentRefusesToStartAlone()
        {
            using (var d = new Drive())
            {
                // Without an argument only an error box appears; after OK the launcher must exit
                // within 20 s, having run no program and never requested ping.dat.
                var p = d.Launch("MainApp");
                d.Window("エラー");
                d.Click("OK");
                Assert.True(p.WaitForExit(20000));
                Assert.Equal("", d.Records);
                Assert.DoesNotContain("ping.dat", d.ServerLog);
            }
        }

        [Fact]
        public void Ocx3851RegistersTheViewerAndExits()
        {
            using (var d = new Drive())
            {
                // No window is expected: the launcher must exit by itself within 20 s after
                // recording a single regsvr32 call.
                Assert.True(d.Launch("MainApp", "ocx3851").WaitForExit(20000));
                // Mono splits the argument string as a shell would, so its backslashes do not reach the program
                Assert.Equal("regsvr32.exe C:DTS-CADbinActiveSPEEDViewer.ocx\n", d.Records);
            }
        }

        [Fact]
        public void NormalStartShowsTheInstallAndTurnsOffUpdatesForAnExpiredChip()
        {
            using (var d = new Drive())
            {
                Open(d);
                // A single check is enough, because Open returns only after the main window is
                // mapped.
                Assert.True(d.Shows("Rel.1.2345_UPC"));
                Assert.True(d.Shows("Σ-MASTER Ver.16 Rel.10.00_ZRS"));
                d.Window("ZenreLor 保守契約有効期限が過ぎています。");
                Assert.Equal("dChipDataOut.exe\n", d.Records);
                Assert.Contains("GET //ALL/MTN/chiplist.wihk", d.ServerLog);
                // An expired chip writes 0 to update.dat; the valid-chip cases below expect 1.
                Assert.Equal("0", Trimmed(d, @"C:\DTS-CAD\INTGR\Config\update.dat"));
                Assert.Equal("online-update:true", d.Read(Log + "ping.log"));
                // The downloaded list must not remain on the drive after the check.
                Assert.False(d.Exists(@"C:\DTS-CAD\INTGR\chiplist.wihk"));
                Assert.False(d.Shows(Update));
            }
        }

        [Fact]
        public void NormalStartRunsTheOemModuleForBlc()
        {
            using (var d = new Drive())
            {
                // sicode.dat set to BLC, together with an existing FOLEX folder, leads the launch
                // to write EOG into cryptkey.dat.
                d.Write(@"C:\DTS-CAD\INTGR\Resources\sicode.dat", "BLC");
                System.IO.Directory.CreateDirectory(d.Entry(@"C:\FOLEX"));
                Open(d);
                Assert.Equal("EOG", d.Read(@"C:\DTS-CAD\MASTER\cryptkey.dat"));
            }
        }

        [Theory]
        [InlineData("1001", true)]
        [InlineData("1000", false)]
        public void ValidMaintenanceOffersOnlyANewerUpdate(string serverVertxt, bool offered)
        {
            using (var d = new Drive())
            {
                // The two cases bracket the install's own number: 1001 from the server counts as
                // newer, while 1000 does not.
                ValidChip(d);
                d.WriteServer("16ZRS/R1/vertxt.dat", serverVertxt);
                // Launch is used instead of Open, which waits only for Title; the wait below takes
                // whichever name the case expects.
                d.Launch("MainApp", "zenrelor3851");
                d.Until(() => d.Shows(offered ? Update : Title), 30);
                // A valid chip sets update.dat to 1 whether or not an update is offered, and
                // vertxt.dat is requested in both cases.
                Assert.Equal("1", Trimmed(d, @"C:\DTS-CAD\INTGR\Config\update.dat"));
                Assert.Contains("GET //16ZRS/R1/vertxt.dat", d.ServerLog);
                // vertxt_n.dat is written only when the server's number is newer.
                Assert.Equal(offered, d.Exists(@"C:\DTS-CAD\INTGR\Update\vertxt_n.dat"));
            }
        }

        [Fact]
        public void MaintenanceErrorsAreLoggedKeepingTheNewest99Lines()
        {
            using (var d = new Drive())
            {
                System.IO.Directory.CreateDirectory(d.Entry(Log));
                // Seeds 120 lines, old 1 to old 120, with no trailing line break.
                d.Write(Log + "error.log", string.Join("\n", Enumerable.Range(1, 120).Select(i => "old " + i)));
                // Without the list on the server, the check's request fails with 404 and is
                // logged.
                d.DeleteServer("ALL/MTN/chiplist.wihk");
                Open(d);
                var lines = d.Read(Log + "error.log").Split('\n');
                // The new entry goes first, followed by the first 99 old lines: old 1 to old 99
                // stay and old 100 to old 120 are dropped, giving 100 lines with no trailing
                // break, which would add an empty element.
                Assert.Equal(100, lines.Length);
                Assert.Contains("404", lines[0]);
                Assert.Equal("old 99", lines[99]);
            }
        }

        [Fact]
        public void ProbeFallsBackToTheOtherServer()
        {
            // SVR0 answers nothing; whichever server is drawn first, the checks reach SVR1
            for (int i = 0; i < 3; i++)
                using (var d = new Drive("http://127.0.0.1:9/"))
                {
                    // Each pass uses a fresh Drive, so the draw is repeated three times; loading
                    // must finish and the list must still be fetched from the working server.
                    Open(d);
                    Assert.Contains("GET //ALL/MTN/chiplist.wihk", d.ServerLog);
                }
        }

        [Fact]
        public void Upd3851ReportsTheUpdateAndCountsMaintenanceAsValid()
        {
            using (var d = new Drive())
            {
                // upd3851 opens straight to the window named Update, without running any program
                // or requesting the chip list.
                d.Launch("MainApp", "upd3851");
                d.Window(Update);
                Assert.Equal("", d.Records);
                Assert.DoesNotContain("chiplist", d.ServerLog);
            }
        }

        [Fact]
        public void Upd3850ReportsTheFailureWithoutMaintenanceCheck()
        {
            using (var d = new Drive())
            {
                Open(d, "upd3850");
                // upd3850 still reaches the main window, then shows the failure message; neither
                // the chip list nor vertxt.dat is requested and no program runs.
                d.Window("システムの更新プロセスで不具合が発生しました。");
                Assert.Equal("", d.Records);
                Assert.DoesNotContain("chiplist", d.ServerLog);
                Assert.DoesNotContain("vertxt", d.ServerLog);
            }
        }

        [Fact]
        public void StartRunsTheCadSessionBetweenZrsInAndOut()
        {
            using (var d = new Drive())
            {
                var p = Open(d);
                // The button text contains a full-width space, and names must match exactly.
                d.Click("起　動");
                d.Window("ZETA STYLE  ×");
                // 建物def holds def.txt with n only while the session window is open; it and
                // template are gone after the session.
                Assert.Equal("n\n", System.IO.File.ReadAllText(d.Entry(@"C:\DTS-CAD\MASTER\建物def") + "/def.txt"));
                d.Click("OK");
                d.Window(Title);
                Assert.Contains("dcad.exe", d.Records);
                Assert.False(d.Exists(@"C:\DTS-CAD\MASTER\建物def"));
                Assert.False(d.Exists(@"C:\DTS-CAD\MASTER\template"));
                // Each session writes a launch log that starts with the license line; with no
                // earlier logs it goes into 0000.log.
                Assert.StartsWith("License=DTS-0001:", d.Read(Log + "0000.log"));
                // The after-session notice copies the main title, so it is reached through its OK
                // button's name.
                d.Click("OK");
                // Form3 builds this title from drive C.
                d.Window(@"C:\DTS-CAD");
                d.Click("OK");
                // After the last notice the launcher exits by itself within 20 s.
                Assert.True(p.WaitForExit(20000));
            }
        }

        [Fact]
        public void LaunchLogKeepsTenSessions()
        {
            using (var d = new Drive())
            {
                d.Write(@"C:\DTS-CAD\INTGR\Resources\sicode.dat", "STD");
                System.IO.Directory.CreateDirectory(d.Entry(Log));
                // Fills all ten slots, 0000 to 0009, with session 0 to session 9.
                for (int i = 0; i <= 9; i++) d.Write(Log + "000" + i + ".log", "session " + i);
                Open(d);
                d.Click("起　動");
                d.Window(Title);
                d.Click("OK");
                d.Window(@"C:\DTS-CAD");
                // A full set rotates: 0000 is dropped, each later log moves down one (session 1
                // into 0000, session 9 into 0008), and the new session takes 0009.
                Assert.Equal("session 1", d.Read(Log + "0000.log"));
                Assert.Equal("session 9", d.Read(Log + "0008.log"));
                Assert.StartsWith("License=DTS-0001:", d.Read(Log + "0009.log"));
            }
        }

        [Fact]
        public void UpdateAfterASessionEndsWithAMessage()
        {
            using (var d = new Drive())
            {
                ValidChip(d);
                d.WriteServer("16ZRS/R1/vertxt.dat", "1000");
                var p = Open(d);
                // At start 1000 is not newer, so nothing is offered; raising it to 1001 while the
                // launcher runs lets the after-session check find the update.
                d.WriteServer("16ZRS/R1/vertxt.dat", "1001");
                d.Click("起　動");
                d.Window("ZETA STYLE  ×");
                d.Click("OK");
                d.Window(Title);
                d.Click("OK");
                // The information notice may take up to 60 s, since the update is applied first;
                // vertxt.dat then holds 1001.
                d.Window(Title + " - 情報", 60);
                Assert.Equal("1001", d.Read(@"C:\DTS-CAD\INTGR\Update\vertxt.dat"));
                d.Click("OK");
                Assert.True(p.WaitForExit(20000));
                // This path applies the update without handing off to ActivationApp.
                Assert.DoesNotContain("ActivationApp", d.Records);
            }
        }

        [Fact]
        public void LogoWithCtrlShiftRevealsTheMasterDecrypt()
        {
            using (var d = new Drive())
            {
                Open(d);
                // The decrypt button starts hidden.
                Assert.False(d.Shows("マスター復号化"));
                // Ctrl+Shift is held while clicking point 900,40 of the main window.
                d.Click(Title, "ctrl+shift", 900, 40);
                d.Click("マスター復号化");
                // The program started by the button records into its own folder entry, not the
                // drive root that Records reads, so that file is polled directly.
                d.Until(() => System.IO.File.Exists(d.Entry(@"C:/DTS-CAD/MASTER\") + "/stubs.log"), 10);
            }
        }

        [Fact]
        public void ManualsOpenTheManualsFolder()
        {
            using (var d = new Drive())
            {
                Open(d);
                d.Click("説明書　（製品マニュアル）");
                // The record is written after the click returns, so it is polled for up to 10 s.
                d.Until(() => d.Records.Contains("xdg-open"), 10);
                // Mono hands the folder to the program it finds at its path without the drive: the shell's stand-in
                Assert.Equal("dChipDataOut.exe\nxdg-open /DTS-CAD/INTGR/Manuals\n", d.Records);
            }
        }

        [Fact]
        public void MoreShowsTheMaintenanceText()
        {
            using (var d = new Drive())
            {
                Open(d);
                d.Click(">>");
                // Form4 sets this fixed title.
                d.Window("更新情報");
            }
        }

        [Fact]
        public void LogoWithAltShiftChangesTheWebAuthenticationType()
        {
            using (var d = new Drive())
            {
                Open(d);
                // Alt+Shift on the same point opens Form1.
                d.Click(Title, "alt+shift", 900, 40);
                // Radio buttons' windows are named by their text, so this selects type 1.
                d.Click("Web認証タイプ 1 (NLC)");
                d.Click("OK");
                // The label's suffix changes from _UPC to _NLC once the type is saved.
                d.Window("Rel.1.2345_NLC");
                // Form1's OK wrote exactly this text as the third line.
                Assert.Equal("Web認証ﾀｲﾌﾟ=1", d.Read(@"C:\DTS-CAD\bin\config\syscommon.ini").Split('\n')[2]);
                // The chip data program runs again after the change, so it is recorded twice.
                Assert.Equal("dChipDataOut.exe\ndChipDataOut.exe\n", d.Records);
            }
        }

        /// <summary>Opens the update dialog with the maintenance button and waits for its end.</summary>
        static void RunUpdate(Drive d, System.Action answer = null)
        {
            var p = Open(d);
            d.Click("システムのメンテナンス");
            // answer runs while the update dialog is open, so prompts are answered before the
            // hand-off.
            answer?.Invoke();
            // Download and apply may take up to 60 s; after ActivationApp is recorded, the
            // launcher must exit within 20 s.
            d.Until(() => d.Records.Contains("ActivationApp.exe"), 60);
            Assert.True(p.WaitForExit(20000));
        }

        [Fact]
        public void MaintenanceButtonUpdatesTheInstall()
        {
            using (var d = new Drive())
            {
                RunUpdate(d);
                // Success hands off with upd3851, the argument that the Upd3851 test shows leads
                // to the update report.
                Assert.EndsWith("ActivationApp.exe upd3851\n", d.Records);
                // The file is read as Shift JIS so that its Japanese key compares as text.
                Assert.Contains("拡張スナップモードを使用する=0", System.IO.File.ReadAllText(d.Entry(@"C:\DTS-CAD\bin\config\root\sysconf.ini"), System.Text.Encoding.GetEncoding("shift_jis")));
                Assert.False(d.Exists(@"C:\DTS-CAD\bin\obsolete.dat"));
                Assert.False(d.Exists(@"C:\DTS-CAD\obsolete_dir"));
                Assert.Equal("R2", System.IO.File.ReadAllText(d.Entry(@"C:\") + "/DTS-CAD/INTGR/Update/R2.dat"));
                // the lists' last line break names no folder: the hot fix the module put on the drive stays
                Assert.True(System.IO.File.Exists(d.Entry(@"C:\") + "/DTS-CAD-VRay/20171120.dat"));
                // The downloaded archive is deleted and MainApp.mv is placed in Bin.
                Assert.False(d.Exists(@"C:\DTS-CAD\INTGR\Update\DTS-CAD.zip"));
                Assert.True(d.Exists(@"C:\DTS-CAD\INTGR\Bin\MainApp.mv"));
                // updline moves from R1, which the failure cases keep, to R2; vertxt becomes 1001
                // and version stays 16.
                Assert.Equal("R2", d.Read(@"C:\DTS-CAD\INTGR\Update\updline.dat"));
                Assert.Equal("1001", d.Read(@"C:\DTS-CAD\INTGR\Update\vertxt.dat"));
                Assert.Equal("16", d.Read(@"C:\DTS-CAD\INTGR\Update\version.dat"));
            }
        }

        [Theory]
        [InlineData("0")]
        [InlineData("1")]
        public void VersionUpAcceptedStartsTheNewVersion(string webType)
        {
            using (var d = new Drive())
            {
                // The third line has the form Form1 reads and writes, so webType acts as a saved
                // type 0 or 1.
                d.Write(@"C:\DTS-CAD\bin\config\syscommon.ini", "[SYSTEM]\nバージョン=16\nWeb認証ﾀｲﾌﾟ=" + webType + "\n");
                // Server version 17, above the local 16, brings up the version-up offer.
                d.WriteServer("16ZRS/R1/version.dat", "17");
                RunUpdate(d, () =>
                {
                    d.Window("DTS-CAD 17 を入手", 60);
                    d.Click("Yes");
                    // only UPC users see the version-up step
                    if (webType == "0") { d.Window("バージョンアップ"); d.Click("OK"); }
                });
                Assert.EndsWith("ActivationApp.exe upd3851\n", d.Records);
                // Accepting resets vertxt to 099 and updline to R1 and records version 17, yet the
                // hand-off is still upd3851.
                Assert.Equal("099", Trimmed(d, @"C:\DTS-CAD\INTGR\Update\vertxt.dat"));
                Assert.Equal("R1", Trimmed(d, @"C:\DTS-CAD\INTGR\Update\updline.dat"));
                Assert.Equal("17", d.Read(@"C:\DTS-CAD\INTGR\Update\version.dat"));
            }
        }

        [Fact]
        public void VersionUpRefusedKeepsTheVersion()
        {
            using (var d = new Drive())
            {
                d.WriteServer("16ZRS/R1/version.dat", "17");
                RunUpdate(d, () => { d.Window("DTS-CAD 17 を入手", 60); d.Click("No"); });
                // Refusing hands off with upd3859, keeps version 16 and leaves no pending
                // version_n.dat.
                Assert.EndsWith("ActivationApp.exe upd3859\n", d.Records);
                Assert.Equal("16", d.Read(@"C:\DTS-CAD\INTGR\Update\version.dat"));
                Assert.False(d.Exists(@"C:\DTS-CAD\INTGR\Update\version_n.dat"));
            }
        }

        [Theory]
        [InlineData(false)]
        [InlineData(true)]
        public void UpdateThatCannotBeAppliedReportsTheFailure(bool archived)
        {
            using (var d = new Drive())
            {
                // Both cases make the update fail: a folder sits where a file must go, or the
                // server has no archive.
                if (archived)
                    // a folder stands where the archive's file must be written
                    System.IO.Directory.CreateDirectory(d.Entry(@"C:\") + "/DTS-CAD/INTGR/Update/R2.dat");
                else
                    d.DeleteServer("16ZRS/R1/DTS-CAD.zip");
                RunUpdate(d);
                // Either way the hand-off is upd3850 and error.log is written.
                Assert.EndsWith("ActivationApp.exe upd3850\n", d.Records);
                Assert.True(d.Exists(Log + "error.log"));
                // without its archive the update touches nothing on the drive
                Assert.Equal(archived, !d.Exists(@"C:\DTS-CAD\bin\obsolete.dat"));
                // updline stays R1 in both cases.
                Assert.Equal("R1", d.Read(@"C:\DTS-CAD\INTGR\Update\updline.dat"));
            }
        }

        [Fact]
        public void ClosingTheUpdateDialogStopsTheUpdate()
        {
            using (var d = new Drive())
            {
                var p = Open(d);
                d.Click("システムのメンテナンス");
                // Waits until applying has begun, so the close arrives mid-update.
                d.Window("ダウンロードした更新ファイルの適用を準備しています。");
                // Close sends WM_DELETE_WINDOW, and Yes then confirms stopping.
                d.Close(Update);
                d.Click("Yes");
                // WaitForExit returning false after 10 s shows the launcher kept running.
                Assert.False(p.WaitForExit(10000));
                Assert.DoesNotContain("ActivationApp", d.Records);
                // Neither the hand-off nor MainApp.mv appears, and the main window stays shown.
                Assert.False(d.Exists(@"C:\DTS-CAD\INTGR\Bin\MainApp.mv"));
                Assert.True(d.Shows(Title));
            }
        }

        [Fact]
        public void SessionChecksForUpdatesInTheBackground()
        {
            using (var d = new Drive())
            {
                ValidChip(d);
                d.Write(@"C:\DTS-CAD\INTGR\Resources\sicode.dat", "STD");
                // With sicode STD the server paths use 16STD instead of 16ZRS.
                d.WriteServer("16STD/R1/vertxt.dat", "1000");
                // dcad.session in the drive root holds 330, the same number of seconds the balloon
                // wait allows below.
                d.Write("dcad.session", "330");
                Open(d);
                d.Click("起　動");
                d.Until(() => d.Records.Contains("dcad.exe"), 20);
                // The number rises only after dcad.exe is recorded, so the check that finds it
                // runs during the session.
                d.WriteServer("16STD/R1/vertxt.dat", "1001");
                // the balloon's window is named with its text, its lines joined
                d.Window("システムの更新準備が出来ました。終了時に最新のシステムへの更新が行えます。", 330);
                // When the balloon shows, vertxt_n.dat is not on the drive, unlike after the
                // startup check, which writes it for a newer number.
                Assert.False(d.Exists(@"C:\DTS-CAD\INTGR\Update\vertxt_n.dat"));
            }
        }
    }
}
