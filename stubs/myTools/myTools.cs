// Stand-in for the device's myTools (called by 003_pelbeVioSystem): RestartNT restarts the note-taker
// program, RestartOS reboots the device, StartUpdate starts the device update (two reboots). Off the
// device none of the three can touch the system, so each restarts the running program in place: the
// process runs Notetaker.exe afresh from the program folder, as the device starts it after a reboot, on
// the files the update or reset left behind. The old program ends there, writing nothing more; the new
// one keeps its standard input and output and the display.
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;

public static class myTools
{
    /// <summary>The last request: "RestartNT", "RestartOS" or "StartUpdate".</summary>
    public static string LastRequest { get; private set; }

    public static void RestartNT() { Restart("RestartNT"); }

    public static void RestartOS() { Restart("RestartOS"); }

    public static void StartUpdate() { Restart("StartUpdate"); }

    [DllImport("libc")]
    static extern int execv(string path, string[] argv);

    [DllImport("libc")]
    static extern int fcntl(int fd, int cmd, int arg);

    static void Restart(string request)
    {
        LastRequest = request;
        Trace.WriteLine("myTools." + request);
        // Only a running forms program can be restarted; anywhere else the request stays recorded.
        if (!Application.MessageLoop) return;
        // The runtime's command line (mono, its options, the program, its arguments), the program by
        // its full path, started from the program folder as the README does (after an update, the new one).
        string[] cmd = Encoding.UTF8.GetString(File.ReadAllBytes("/proc/self/cmdline")).TrimEnd('\0').Split('\0');
        string exe = Assembly.GetEntryAssembly().Location;
        cmd[cmd.Length - System.Environment.GetCommandLineArgs().Length] = exe;
        Directory.SetCurrentDirectory(Path.GetDirectoryName(exe));
        // Only standard input, output and error pass on: the old files and display connection close.
        foreach (string fd in Directory.GetFileSystemEntries("/proc/self/fd"))
        {
            int n = int.Parse(Path.GetFileName(fd));
            if (n > 2) fcntl(n, 2 /* F_SETFD */, 1 /* FD_CLOEXEC */);
        }
        execv("/proc/self/exe", cmd.Concat(new string[] { null }).ToArray());
        Trace.WriteLine("myTools." + request + ": the program could not be started again");
    }
}
