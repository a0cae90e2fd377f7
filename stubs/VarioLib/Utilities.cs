// Stand-in for the device library VarioLib (the note-taker's own hardware library, which can't be had here).
// This file: the device's folders.
using System;
using System.IO;

namespace VarioLib
{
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
