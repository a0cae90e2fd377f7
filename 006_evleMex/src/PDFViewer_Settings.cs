/*
 * Holds one viewer option; Save passes this object to WriteUserData as PDFViewer.xml.
 */
namespace evleMex
{
  public class PDFViewer_Settings
  {
    public bool ShowFormatting = true;

    public void Save()
    {
      nt.FormReader.WriteUserData((object) this, "PDFViewer.xml", "");
    }
  }
}
