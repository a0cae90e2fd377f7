/*
 * Holds the default user-facing message texts as public fields with initial values, so each one
 * can be reassigned on any instance; none of the fields is read or formatted here.
 */
namespace evleMex
{
  public class PDFViewer_Strings
  {
    public string FailedToStart = "Failed to start PDFConvert.exe";

    public string ProblemStarting = "Problem starting PDFConvert.exe";

    public string CopyProtectedMsg = "This file is copy protected";

    public string SaveSucceededMsg = "saved";

    public string SaveFailedMsg = "save failed";

    /// <summary>
    /// _TEXT_ is a literal marker left in the string, and no code in this class replaces it.
    /// </summary>
    public string FoundMsg = "found _TEXT_";

    public string NotFoundMsg = "_TEXT_ not found";

    /// <summary>
    /// This marker is spelled _X_ with single underscores, unlike __X__ in PageNumberMsg, so the
    /// two spellings are not interchangeable.
    /// </summary>
    public string InvalidPageMsg = "Invalid page, this document has _X_ pages";
    public string FailedToOpenURIMsg = "Failed to open _X_";

    public string OutOfMemory = "Error: Out of memory";

    public string WriteError = "Error: Failed to write to file";

    public string LoadError = "Error: Could not load this file";

    public string UnsupportedContent = "Error: This file contains unsupported content";

    public string BadPassword = "Error: Password is incorrect";

    public string UnknownResult = "Unknown result";

    public string OnShowMsg = "__FILE__ open";

    public string CursorPositionMsg = "Page __PAGE__, line __LINE__, column __COL__";

    public string NoFindTextMsg = "type some text to find";

    public string AtTopOfDocMsg = "beginning of PDF";

    public string AtEndOfDocMsg = "end of PDF";

    public string MainWndFocusMsg = "PDF Viewer";

    public string PageNumberMsg = "Page __X__";

    public string HasBookmarksMsg = "This file has bookmarks";

    /// <summary>
    /// One comma-separated string naming three orderings, rather than an array.
    /// </summary>
    public string ReadingOrder = "default,newspaper,top-down";

    public string SearchingMsg = "searching for _TEXT_, please wait...";

    public string PWRequiredMsg = "A password is required";
  }
}
