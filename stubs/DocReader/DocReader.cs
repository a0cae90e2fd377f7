// Stand-in for DocReader, the maker's PowerPoint text extractor (used by the editor for ppt/pptx/pps/ppsx),
// which can't be had here. It reads the text of PowerPoint 2007+ files (pptx/ppsx: a zip of XML parts).
// The old binary format (ppt/pps) and password-protected files, which are stored as OLE compound files,
// are not read.
using System;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text;
using System.Xml.Linq;

public static class DocReader
{
    static readonly byte[] Ole = { 0xD0, 0xCF, 0x11, 0xE0, 0xA1, 0xB1, 0x1A, 0xE1 };

    /// <summary>Writes the text of the slides of src to dst (UTF-16), one paragraph a line, slides
    /// separated by an empty line. Returns "ok", "NEEDS_PASSWORD"/"BAD_PASSWORD" for an encrypted
    /// pptx, or an error text.</summary>
    public static string toTextfile(string src, string dst, string password)
    {
        src = System.Net.WebUtility.HtmlDecode(src);
        byte[] head = new byte[8];
        using (var f = File.OpenRead(src)) f.Read(head, 0, 8);
        if (head.SequenceEqual(Ole))
        {
            string ext = Path.GetExtension(src).ToLowerInvariant();
            if (ext == ".pptx" || ext == ".ppsx") return string.IsNullOrEmpty(password) ? "NEEDS_PASSWORD" : "BAD_PASSWORD";
            return "UNSUPPORTED_FORMAT";
        }
        XNamespace a = "http://schemas.openxmlformats.org/drawingml/2006/main";
        var sb = new StringBuilder();
        using (var zip = ZipFile.OpenRead(src))
        {
            var slides = zip.Entries.Where(e => e.FullName.StartsWith("ppt/slides/slide") && e.FullName.EndsWith(".xml"))
                .OrderBy(e => int.Parse(new string(e.Name.Where(char.IsDigit).ToArray())));
            foreach (var slide in slides)
            {
                using (var s = slide.Open())
                    foreach (var p in XDocument.Load(s).Descendants(a + "p"))
                        sb.Append(string.Concat(p.Descendants(a + "t").Select(t => t.Value))).Append("\r\n");
                sb.Append("\r\n");
            }
        }
        File.WriteAllText(dst, sb.ToString(), Encoding.Unicode);
        return "ok";
    }
}
