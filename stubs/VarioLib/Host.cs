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
}
