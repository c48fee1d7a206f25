using System;
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;

namespace Harness
{
    /// <summary>
    /// One sample installation for a test: a drive folder laid out by stubs/layout.sh, a copy of the
    /// stand-in server tree served on its own port, and an Xvfb display of its own. Windows are found
    /// by their X names (Mono names every control's window with its text).
    /// </summary>
    public sealed class Drive : IDisposable
    {
        public static readonly string Stubs = FindStubs();
        public readonly string Folder, Root, Server;
        string display;
        readonly System.Collections.Generic.List<Process> started = new System.Collections.Generic.List<Process>();

        public Drive(string svr0 = null)
        {
            Folder = Path.Combine(Path.GetTempPath(), "dts-" + Guid.NewGuid().ToString("N"));
            Root = Path.Combine(Folder, "drive");
            Server = Path.Combine(Folder, "server");
            Directory.CreateDirectory(Folder);
            Run("cp", "-r", Path.Combine(Stubs, "server"), Server);
            // the server takes a free port itself and names it, so that tests running at once never share one
            string serving = Spawn("sh", Quote("-c", "exec python3 -u -m http.server 0 --bind 127.0.0.1 2> ../server.log"), Server, true).StandardOutput.ReadLine();
            string url = "http://127.0.0.1:" + serving.Split(' ')[5] + "/";
            Run("sh", Path.Combine(Stubs, "layout.sh"), Root, svr0 ?? url, url, Server);
            display = ":" + Spawn("Xvfb", "-displayfd 1 -screen 0 1280x1024x24 -nolisten tcp", null, true).StandardOutput.ReadLine();
        }

        /// <summary>The entry that Mono opens for a Windows path from the drive folder.</summary>
        public string Entry(string win) => Path.Combine(Root, win);
        public bool Exists(string win) => File.Exists(Entry(win)) || Directory.Exists(Entry(win));
        public string Read(string win) => File.Exists(Entry(win)) ? File.ReadAllText(Entry(win)) : null;
        public void Write(string win, string text) => File.WriteAllText(Entry(win), text);
        public void WriteServer(string path, string text)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(Server, path)));
            File.WriteAllText(Path.Combine(Server, path), text);
        }
        public void DeleteServer(string path) => File.Delete(Path.Combine(Server, path));
        /// <summary>What the stand-in programs recorded; the server's request log.</summary>
        public string Records => File.Exists(Entry("stubs.log")) ? File.ReadAllText(Entry("stubs.log")) : "";
        public string ServerLog => File.Exists(Path.Combine(Folder, "server.log")) ? File.ReadAllText(Path.Combine(Folder, "server.log")) : "";

        /// <summary>Starts a program from the drive's INTGR\Bin as its callers do.</summary>
        public Process Launch(string app, string arg = "")
        {
            return Spawn("sh", Quote("-c", "exec mono \"$0\" $1 > ../" + app + ".log 2>&1", "C:\\DTS-CAD\\INTGR\\Bin\\" + app + ".exe", arg), Root);
        }

        /// <summary>The id of the visible window named exactly <paramref name="name"/>, waited for.</summary>
        public string Window(string name, int seconds = 30)
        {
            string id = null;
            Until(() => (id = Find(name)) != null, seconds);
            return id;
        }

        public bool Shows(string name) => Find(name) != null;

        string Find(string name)
        {
            // xdotool's own name search does not match names beyond ASCII, so every visible window is read
            foreach (var line in Xdo("-c", "for w in $(xdotool search --onlyvisible --name .); do echo \"$w $(xdotool getwindowname $w)\"; done").Split('\n'))
                if (line.IndexOf(' ') > 0 && line.Substring(line.IndexOf(' ') + 1) == name) return line.Substring(0, line.IndexOf(' '));
            return null;
        }

        /// <summary>Clicks the window named <paramref name="name"/>, with the modifier keys held.</summary>
        public void Click(string name, string modifiers = null, int x = 3, int y = 3)
        {
            string id = Window(name);
            if (modifiers == null)
            {
                Xdo("mousemove", "--window", id, x.ToString(), y.ToString(), "click", "1");
                return;
            }
            // Mono reads the modifier keys from the key events its focused window gets
            Xdo("windowfocus", id);
            Xdo("mousemove", "--window", id, x.ToString(), y.ToString());
            Xdo("keydown", modifiers);
            Xdo("click", "1");
            Xdo("keyup", modifiers);
        }

        /// <summary>Asks the window named <paramref name="name"/> to close, as a window manager's close button does.</summary>
        public void Close(string name)
        {
            IntPtr x = XOpenDisplay(display);
            // an XClientMessageEvent: type, serial, send_event, display, window, message_type, format, data
            var ev = new long[24];
            ev[0] = 33;
            ev[4] = long.Parse(Window(name));
            ev[5] = XInternAtom(x, "WM_PROTOCOLS", false);
            ev[6] = 32;
            ev[7] = XInternAtom(x, "WM_DELETE_WINDOW", false);
            XSendEvent(x, ev[4], false, 0, ev);
            XCloseDisplay(x);
        }

        [DllImport("libX11.so.6")] static extern IntPtr XOpenDisplay(string name);
        [DllImport("libX11.so.6")] static extern long XInternAtom(IntPtr x, string name, bool onlyIfExists);
        [DllImport("libX11.so.6")] static extern int XSendEvent(IntPtr x, long window, bool propagate, long mask, long[] ev);
        [DllImport("libX11.so.6")] static extern int XCloseDisplay(IntPtr x);

        public void Until(Func<bool> done, int seconds)
        {
            var end = DateTime.Now.AddSeconds(seconds);
            while (!done())
            {
                if (DateTime.Now > end) throw new TimeoutException("not seen within " + seconds + " s");
                Thread.Sleep(300);
            }
        }

        public string Xdo(params string[] args)
        {
            var p = Spawn(args[0] == "-c" ? "sh" : "xdotool", Quote(args), null, true);
            string o = p.StandardOutput.ReadToEnd().Trim();
            p.WaitForExit();
            return o;
        }

        static string Quote(params string[] a) => string.Join(" ", Array.ConvertAll(a, x => "'" + x.Replace("'", "'\\''") + "'"));

        void Run(params string[] args)
        {
            var p = Spawn(args[0], Quote(args).Substring(Quote(args[0]).Length));
            p.WaitForExit();
            if (p.ExitCode != 0) throw new InvalidOperationException(string.Join(" ", args) + " failed");
        }

        Process Spawn(string file, string args, string dir = null, bool output = false)
        {
            var si = new ProcessStartInfo(file, args) { UseShellExecute = false, WorkingDirectory = dir ?? Folder, RedirectStandardOutput = output };
            si.EnvironmentVariables["DISPLAY"] = display ?? "";
            si.EnvironmentVariables["LANG"] = "C.UTF-8";
            si.EnvironmentVariables["PATH"] = Path.Combine(Stubs, "bin") + ":" + Environment.GetEnvironmentVariable("PATH");
            var p = Process.Start(si);
            started.Add(p);
            return p;
        }

        public void Dispose()
        {
            foreach (var p in started)
                try { if (!p.HasExited) p.Kill(); } catch (Exception) { }
            Directory.Delete(Folder, true);
        }

        static string FindStubs()
        {
            var d = new DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory);
            while (!File.Exists(Path.Combine(d.FullName, "stubs", "layout.sh"))) d = d.Parent;
            return Path.Combine(d.FullName, "stubs");
        }
    }
}
