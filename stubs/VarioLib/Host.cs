// Stand-in for the device library VarioLib (the note-taker's own hardware library, which can't be had here).
// This file: what the stand-ins share - the settings read from the environment and the one output line.
using System;
using System.IO;
using System.Text;

namespace VarioLib
{
    internal static class Host
    {
        static readonly TextWriter output = TextWriter.Synchronized(new StreamWriter(Console.OpenStandardOutput(), new UTF8Encoding(false)) { AutoFlush = true });

        /// <summary>Writes one line to standard output, UTF-8 whatever the locale, from any thread.</summary>
        internal static void Line(string text)
        {
            output.WriteLine(text);
        }

        internal static string Setting(string name, string fallback)
        {
            string v = Environment.GetEnvironmentVariable(name);
            return string.IsNullOrEmpty(v) ? fallback : v;
        }

        internal static long Now()
        {
            return Environment.TickCount & int.MaxValue;
        }
    }

    /// <summary>Folders: NT_DEVICE_DIR (default: the program's own folder) and its User folder, in the device's
    /// backslash form ("\home\me\nt"); with MONO_IOMAP=all mono maps the backslashes to slashes.</summary>
    public class Utilities
    {
        static readonly string dir = Init();

        static string Init()
        {
            string d = Path.GetFullPath(Host.Setting("NT_DEVICE_DIR", AppDomain.CurrentDomain.BaseDirectory)).TrimEnd('/', '\\');
            Directory.CreateDirectory(Path.Combine(d, "User"));
            return d.Replace('/', '\\');
        }

        public static string VarioUltraDirectory { get { return dir; } }

        public static string UserDirectory { get { return dir + "\\User"; } }
    }
}
