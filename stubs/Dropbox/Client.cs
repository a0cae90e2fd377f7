// Stand-in for the Dropbox online service: an account is a local folder (the account's Folder),
// and paths inside it are the account's paths. Only what nt.Tools.FTP calls.
using System.Collections.Generic;
using System.IO;

namespace Dropbox
{
    public class Entry
    {
        public string Name;
        public bool IsFolder;
        public long Size;
    }

    public static class Client
    {
        static string Local(string root, string path)
        {
            return Path.Combine(root, path.Replace('\\', '/').Trim('/'));
        }

        public static List<Entry> List(string root, string path)
        {
            var l = new List<Entry>();
            var di = new DirectoryInfo(Local(root, path));
            foreach (var d in di.GetDirectories()) l.Add(new Entry { Name = d.Name, IsFolder = true });
            foreach (var f in di.GetFiles()) l.Add(new Entry { Name = f.Name, Size = f.Length });
            return l;
        }

        public static void Upload(string root, string localFile, string path) { File.Copy(localFile, Local(root, path), true); }

        public static void Download(string root, string path, string localFile) { File.Copy(Local(root, path), localFile, true); }

        public static void Copy(string root, string from, string to)
        {
            string src = Local(root, from), dst = Local(root, to);
            if (File.Exists(src)) { File.Copy(src, dst, true); return; }
            Directory.CreateDirectory(dst);
            foreach (var f in Directory.GetFiles(src)) File.Copy(f, Path.Combine(dst, Path.GetFileName(f)), true);
            foreach (var d in Directory.GetDirectories(src)) Copy(root, Path.Combine(from, Path.GetFileName(d)), Path.Combine(to, Path.GetFileName(d)));
        }

        public static void Delete(string root, string path)
        {
            string p = Local(root, path);
            if (Directory.Exists(p)) Directory.Delete(p, true); else File.Delete(p);
        }

        public static void Rename(string root, string path, string newName)
        {
            string p = Local(root, path), t = Path.Combine(Path.GetDirectoryName(p), newName);
            if (Directory.Exists(p)) Directory.Move(p, t); else File.Move(p, t);
        }

        public static void MakeDir(string root, string path) { Directory.CreateDirectory(Local(root, path)); }

        /// <summary>A link to share the item: here the local file's URI.</summary>
        public static string GetLink(string root, string path) { return new System.Uri(Path.GetFullPath(Local(root, path))).AbsoluteUri; }
    }
}
