// The settings of the document output plug-in (written from their callers in OutputContext and OutputDocument): the format,
// the recognition languages, the threads binarising the pages, the PDF bookmarks.
using System.Globalization;
using System.Xml;
using System.Xml.Linq;
using IDRSNET;
using IPSxCore;

namespace IPSxPlugin
{
  public partial class OutputSettings : Settings
  {
    /// <summary>"pdf" (the default) or "tif": the format of the output document.</summary>
    public string FormatId { get; set; } = "pdf";
    /// <summary>An external program that makes the document; when one is given the console helper is not used.</summary>
    public string External { get; set; }
    public int PrimaryLanguage { get; set; }
    public int SecondaryLanguage { get; set; }
    public int ThirdLanguage { get; set; }
    public int FourthLanguage { get; set; }
    /// <summary>The threads binarising the pages before the document is written; below 1 the console helper takes all processors but two.</summary>
    public int Threads { get; set; } = 1;
    /// <summary>The pages are written as images only, without recognition.</summary>
    public bool ImageOnly { get; set; }
    /// <summary>Bookmarks of a PDF: none, or mapped from the document's bookmark file.</summary>
    public eBookmarksMode BookmarksMode { get; set; }

    /// <summary>
    /// Writes the document's bookmark file (one bookmark with the document's name on its first page) when bookmarks are
    /// mapped; otherwise writes nothing, and the PDF gets no bookmarks.
    /// </summary>
    public void CreateBookmarkConfig(string path, string documentName)
    {
      if (BookmarksMode != eBookmarksMode.eBookmarksMapping)
        return;
      new XElement("Bookmarks", new XElement("Bookmark", new XAttribute("page", 1), documentName ?? string.Empty)).Save(path);
    }

    /// <summary>Writes the settings as attributes of the open element (the console helper's configuration).</summary>
    public void Write(XmlWriter writer)
    {
      writer.WriteAttributeString("format", FormatId);
      writer.WriteAttributeString("languages", string.Join(",", PrimaryLanguage, SecondaryLanguage, ThirdLanguage, FourthLanguage));
      writer.WriteAttributeString("threads", Threads.ToString(CultureInfo.InvariantCulture));
      writer.WriteAttributeString("imageOnly", ImageOnly ? "true" : "false");
      writer.WriteAttributeString("bookmarks", BookmarksMode.ToString());
    }
  }
}
