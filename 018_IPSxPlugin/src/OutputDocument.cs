// The document output plug-in on OutputContext (the concrete output plug-in the context's callers imply): its factory, the
// plug-in the host runs per image, and the context that names the output file and the engine's output parameters.
using System.IO;
using IDRSNET;
using IPSxCore;

namespace IPSxPlugin
{
  public class OutputDocumentFactory : PluginFactory
  {
    internal static OutputDocumentFactory Instance { get; private set; }

    public OutputDocumentFactory()
    {
      Instance = this;
      Description = new PluginDescription("Output", "OutputDocument", "", 1, 0);
    }

    public override Plugin CreateInstance(IService service) { return new OutputDocument(); }

    public override Settings CreateSettings() { return new OutputSettings(); }
  }

  /// <summary>Writes the images of each document of the stream as one PDF or multi-page TIFF file.</summary>
  internal class OutputDocument : Plugin
  {
    public override PluginFactory Factory { get { return OutputDocumentFactory.Instance; } }

    public override IPluginContext Begin(Settings settings) { return new Context((OutputSettings) settings); }

    public override void Run(IPluginContext context) { ((Context) context).AddImage(this); }

    public override void End(IPluginContext context) { ((Context) context).End(); }

    public override void Abort(IPluginContext context) { ((Context) context).Abort(); }

    public override void Free(IPluginContext context) { ((Context) context).Free(); }

    private class Context : OutputContext
    {
      private CDocumentOutputParameters _parameters;

      public Context(OutputSettings settings) : base(settings) { }

      /// <summary>The engine's parameters for the format: a PDF with the settings' bookmarks mode, or a TIFF.</summary>
      protected override void UpdateParameters(Plugin plugin)
      {
        if (this.settings.FormatId == "tif")
          _parameters = new CTiffOutputParameters();
        else
          _parameters = new CPdfOutputParameters { BookmarksMode = this.settings.BookmarksMode };
      }

      /// <summary>The document is written as &lt;temporary folder&gt;/&lt;document name&gt;.&lt;format&gt;.</summary>
      protected override void BeginDocument()
      {
        string name = this.Stream.Global.Document.Name;
        this.outputPath = Path.Combine(SystemVariables.TempDir, name + "." + this.settings.FormatId);
        this.BeginDocument(name);
      }

      protected override void EndDocument()
      {
        this.EndDocument(OutputDocumentFactory.Instance.Name, _parameters);
      }
    }
  }
}
