// Stand-in for the device's myTools (called by 003_pelbeVioSystem): RestartNT restarts the note-taker
// program, RestartOS reboots the device, StartUpdate starts the device update (two reboots). Off the
// device none of the three can touch the system, so each restarts the running program, which then
// starts on the files the update or reset left behind.
using System.Diagnostics;
using System.Windows.Forms;

public static class myTools
{
    /// <summary>The last request: "RestartNT", "RestartOS" or "StartUpdate".</summary>
    public static string LastRequest { get; private set; }

    public static void RestartNT() { Restart("RestartNT"); }

    public static void RestartOS() { Restart("RestartOS"); }

    public static void StartUpdate() { Restart("StartUpdate"); }

    static void Restart(string request)
    {
        LastRequest = request;
        Trace.WriteLine("myTools." + request);
        // Only a running forms program can be restarted; anywhere else the request stays recorded.
        if (Application.MessageLoop) Application.Restart();
    }
}
