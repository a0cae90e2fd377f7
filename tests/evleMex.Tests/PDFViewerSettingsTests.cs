/*
 * Checks that saving a PDFViewer_Settings with ShowFormatting false writes PDFViewer.xml into the
 * user folder, holding that one element.
 */
using System.IO;
using Xunit;

namespace evleMex.Tests
{
    public class PDFViewerSettingsTests
    {
        [Fact]
        public void SaveWritesTheSettingsToPDFViewerXmlInTheUserFolder()
        {
            string file = nt.Strings.Pathes.User + "\\PDFViewer.xml";
            // Deleting the file first means the match below can only pass on a file that this Save
            // wrote.
            File.Delete(file);

            new PDFViewer_Settings { ShowFormatting = false }.Save();

            Assert.Matches(@"<PDFViewer_Settings>\s*<ShowFormatting>false</ShowFormatting>\s*</PDFViewer_Settings>", File.ReadAllText(file));
        }
    }
}
