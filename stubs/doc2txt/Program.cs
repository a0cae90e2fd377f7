// Stand-in for doc2txt.exe, the outside converter the editor runs for Word files, which can't be had here.
// Command line: <doc2txt><open>source</open><save>target</save></doc2txt> (paths XML-escaped).
// It reads the text of Word 2007+ files (docx: a zip of XML parts) and writes it as UTF-16 text, one
// paragraph a line. Exit codes as the editor reads them: 0 ok, 1 invalid command line, 3 failed to open
// (e.g. the old binary .doc format or an encrypted file), 4 failed to save.
using System;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text;
using System.Xml.Linq;

static class Program
{
    static int Main(string[] args)
    {
        string src, dst;
        try
        {
            var cmd = XElement.Parse(string.Join(" ", args));
            src = (string)cmd.Element("open");
            dst = (string)cmd.Element("save");
            if (src == null || dst == null) return 1;
        }
        catch (Exception) { return 1; }

        XNamespace w = "http://schemas.openxmlformats.org/wordprocessingml/2006/main";
        var sb = new StringBuilder();
        try
        {
            using (var zip = ZipFile.OpenRead(src))
            using (var s = zip.GetEntry("word/document.xml").Open())
                foreach (var p in XDocument.Load(s).Descendants(w + "p"))
                {
                    foreach (var e in p.Descendants())
                        if (e.Name == w + "t") sb.Append(e.Value);
                        else if (e.Name == w + "tab") sb.Append('\t');
                        else if (e.Name == w + "br") sb.Append(e.Attribute(w + "type")?.Value == "page" ? "\f" : "\r\n");
                    sb.Append("\r\n");
                }
        }
        catch (Exception) { return 3; }
        try { File.WriteAllText(dst, sb.ToString(), Encoding.Unicode); }
        catch (Exception) { return 4; }
        return 0;
    }
}
