/*
 * Gathers images from the plugin stream into output documents and writes each one either
 * in-process through the IDRS document output engine or by handing a generated XML config to a
 * separate IPSxConsole process. AddImage initializes lazily on its first call, counts accepted
 * pages and calls the parameterless EndDocument hook when the stream reports its last image.
 * pageCount, outputPath, pages and _files are shared by these calls and reset once a document is
 * written. End closes any pending document, then Free releases the IDRS objects, and the output
 * file is deleted if closing failed.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Threading.Tasks;
using System.Xml;
using IDRSNET;
using IPSxCore;
using IPSxCore.Exceptions;
using IPSxControls;
using IdrsExtensions;
using WPFLocalizeExtension.Engine;
using System.Windows;
using System.Windows.Media;
using File = System.IO.File;
using Int32Collection = System.Windows.Media.Int32Collection;
using Settings = IPSxCore.Settings;

namespace IPSxPlugin
{
  public partial class OutputContext : IPluginContext
  {
    protected IDRSNET.CResize proc;
    protected IDRSNET.CPageRecognition reader;
    protected bool isInitialized;
    protected string outputPath;
    protected int pageCount;
    protected int totalPageCount;
    private PageCollection pages;
    /// <summary>
    /// File paths written as File elements into the console config; cleared after each document has
    /// been written.
    /// </summary>
    private readonly List<string> _files = new List<string>();
    /// <summary>
    /// Set by BeginDocument(string), and cleared when the stream starts a new document or
    /// EndDocument finishes one.
    /// </summary>
    private bool created;
    private string pluginLauncher;
    private bool isUsingPluginLauncher;
    protected OutputSettings settings;
    /// <summary>
    /// GetCounter and SetCounter try up to CounterRetry times and sleep CounterTimeout milliseconds
    /// after each failure, about two seconds in all before they throw.
    /// </summary>
    private const int CounterRetry = 10;
    private const int CounterTimeout = 200;
    
    public OutputContext(OutputSettings settings)
      : base(settings)
    {
      this.isInitialized = false;
      this.reader = null;
      this.outputPath = string.Empty;
      this.pageCount = 0;
      this.totalPageCount = 0;
      this.created = false;
      this.settings = settings;
    }

    protected virtual void UpdateParameters(Plugin plugin)
    {
    }

    protected virtual void BeginDocument()
    {
    }

    protected virtual void EndDocument()
    {
    }

    protected virtual void ReportFeatureUsage()
    {
    }

    private IDRSNET.CBinarize _binarize;
    
    private IDRSNET.CAdvancedBinarize _advancedBinarize;

    
    /// <summary>
    /// Reuses the black-and-white image already stored at path unless AlwaysBinarize is set. If
    /// loading that file throws, the error is logged and the page is binarized from bitmap instead,
    /// so a bad stored file does not stop the page.
    /// </summary>
    private void Binarize(IDRSNET.CPage page, IDRSNET.CImage bitmap, string path)
    {
      if (!SystemVariables.AlwaysBinarize && File.Exists(path))
      {
        try
        {
          page.SetBlackAndWhiteImage(new IDRSNET.CImage(Idrs.Instance, path));
        }
        catch (Exception e)
        {
          Log.TraceException(e);
          this.Binarize(page, bitmap);
        }
      }
      else
        this.Binarize(page, bitmap);
    }

    /// <summary>Binarize page bitmap</summary>
    /// <param name="page">   Page handle</param>
    /// <param name="source"> Bitmap handle</param>
    private void Binarize(IDRSNET.CPage page, IDRSNET.CImage source)
    {
      IDRSNET.CImage destination = new IDRSNET.CImage(Idrs.Instance);
      // Advanced mode reuses one lazily created CAdvancedBinarize; the contrast argument is
      // Math.Max of 40 and 10, so it is always 40.
      if (SystemVariables.BinarizationAdvanced)
      {
        if (_advancedBinarize == null)
          _advancedBinarize = new IDRSNET.CAdvancedBinarize(Idrs.Instance);
        _advancedBinarize.SetBrightness(0);
        _advancedBinarize.SetContrast(Math.Max((byte) 40, (byte) 10));
        _advancedBinarize.SetSmoothingLevel(0);
        _advancedBinarize.SetThreshold(0);
        _advancedBinarize.ThresholdBinarization(destination, source);
      }
      else
      {
        if (_binarize == null)
          _binarize = new IDRSNET.CBinarize(Idrs.Instance);
        // A threshold of -1 or below selects adaptive binarization; any other value is cast to
        // byte and used as a fixed threshold.
        if (SystemVariables.BinarizationThreshold > -1)
          _binarize.ThresholdBinarization(destination, source, (byte) SystemVariables.BinarizationSmoothing, (byte) SystemVariables.BinarizationThreshold);
        else
          _binarize.AdaptiveBinarization(destination, source, (byte) SystemVariables.BinarizationSmoothing);
      }
      page.SetBlackAndWhiteImage(destination);
    }

    /// <summary>
    /// Prefers the first 1-bit child image that is not the original and returns it at once;
    /// otherwise returns the last original 1-bit image seen, or null when there is none or when
    /// parent or its children are null.
    /// </summary>
    private static IPSxCore.Image? GetBitonal(Node? parent)
    {
      if (null == parent?.Children)
        return null;
      IPSxCore.Image img = null;
      foreach (Node node in parent.Children)
      {
        if (node.Item is IPSxCore.Image image && image.BitsPerPixel == 1)
        {
          if (!image.IsOriginal)
            return image;
          img = image;
        }
      }
      return img;
    }

    /// <summary>
    /// Returns false only when initialization did not complete. A page is counted only when it is
    /// not skipped (or ExportAll is set) and the stream's AddImage, given the Image overload of
    /// AddImage as callback, returns true.
    /// </summary>
    public bool AddImage(Plugin plugin)
    {
      if (!this.isInitialized)
      {
        this.Initialize(plugin);
        if (!this.isInitialized)
          return false;
      }
      if (this.Stream.IsNewDocument())
        this.created = false;
      // Progress is set to the stream's page index minus one, so the first page shows 0 completed.
      if (Application.Current is not null)
        IdrsProgressWindow.Instance.Set((double) (this.Stream.Global.PageIndex - 1));
      if ((SystemVariables.ExportAll || !this.Stream.IsSkipped()) && this.Stream.AddImage(new Func<IPSxCore.Image, bool>(this.AddImage), this.settings.Condition))
      {
        ++this.pageCount;
        if (this.isUsingPluginLauncher)
          this.ReportFeatureUsage();
      }
      // Closes the document only when the stream has a positive total; End covers a negative
      // total.
      if (this.Stream.IsLastImage() && this.Stream.Global.ImageTotalCount > 0)
        this.EndDocument();
      return true;
    }

    /// <summary>
    /// isInitialized is set before any work, so a failure here is not retried on the next AddImage.
    /// The console launcher is used when no External setting is given and IPSxConsole.exe sits in
    /// the application directory; in that mode no local reader is created.
    /// </summary>
    protected void Initialize(Plugin plugin)
    {
      this.isInitialized = true;
      this.pageCount = 0;
      this.pluginLauncher = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "IPSxConsole.exe");
      this.isUsingPluginLauncher = string.IsNullOrEmpty(this.settings.External) && File.Exists(this.pluginLauncher);
      if (this.isUsingPluginLauncher)
        return;
      this.reader = new IDRSNET.CPageRecognition(Idrs.Instance);
      Int32Collection languages = new Int32Collection()
      {
        this.settings.PrimaryLanguage,
        this.settings.SecondaryLanguage,
        this.settings.ThirdLanguage,
        this.settings.FourthLanguage
      };
      // The OCR parameters object returned here is disposed right after creation.
      this.reader.CreateOCRParameters(languages).Dispose();
      this.UpdateParameters(plugin);
    }

    /// <summary>
    /// Looks for IPSxConsole.exe in the application base directory, then in the install directory.
    /// The process starts hidden with standard error redirected so EndDocument can report its text,
    /// and a null result from Process.Start becomes an exception.
    /// </summary>
    protected System.Diagnostics.Process Launch(string arguments)
    {
      string idrsConsoleExeFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "IPSxConsole.exe");
      if (!File.Exists(idrsConsoleExeFile))
        idrsConsoleExeFile = Path.Combine(SystemVariables.InstallDir, "IPSxConsole.exe");
      System.Diagnostics.Process process = System.Diagnostics.Process.Start(new ProcessStartInfo(idrsConsoleExeFile)
      {
        CreateNoWindow = true,
        UseShellExecute = false,
        WindowStyle = ProcessWindowStyle.Hidden,
        RedirectStandardError = true,
        Arguments = arguments
      });
      if (process == null)
        throw new Exception("Cannot start IPSxConsole");
      return process;
    }

    /// <summary>
    /// Reads the integer progress count written by the console process; a missing file counts as 0.
    /// Read or parse failures, for example while the other process holds the file, are retried
    /// before the method throws.
    /// </summary>
    protected int GetCounter(string path)
    {
      if (!File.Exists(path))
        return 0;
      for (int index = 0; index < CounterRetry; ++index)
      {
        int result;
        try
        {
          result = int.Parse(File.ReadAllText(path), NumberStyles.Any);
        }
        catch
        {
          Thread.Sleep(CounterTimeout);
          continue;
        }
        return result;
      }
      throw new Exception("'" + path + "' is used by another process");
    }

    /// <summary>
    /// Uses the same retry scheme as GetCounter, writing the value as plain decimal text.
    /// </summary>
    protected void SetCounter(string path, int value)
    {
      for (int index = 0; index < CounterRetry; ++index)
      {
        try
        {
          File.WriteAllText(path, value.ToString());
        }
        catch
        {
          Thread.Sleep(CounterTimeout);
          continue;
        }
        return;
      }
      throw new Exception("'" + path + "' is used by another process");
    }
    
    /// <summary>
    /// Resets progress to the global page count, marks the document created and starts an empty
    /// page collection; only in-process mode prepares the output path here.
    /// </summary>
    protected void BeginDocument(string name)
    {
      if (Application.Current is not null)
      {
        IdrsProgressWindow.Instance.SetMessage(Babl.GetString("ProgressCreateImages"));
        IdrsProgressWindow.Instance.Reset((double) this.Stream.Global.PageCount);
      }
      this.created = true;
      this.pages = new PageCollection();
      if (this.isUsingPluginLauncher)
        return;
      FileIO.PrepareWrite(this.outputPath);
    }

    [MethodImpl(MethodImplOptions.NoOptimization)]
    protected void EndDocument(string pluginName, CDocumentOutputParameters outputParameters)
    {
      // Nothing is written when no page was added. pageCount is moved into totalPageCount before
      // writing, so it is already 0 if a later step throws.
      if (this.pageCount == 0)
        return;
      this.totalPageCount += this.pageCount;
      this.pageCount = 0;
      this.created = false;
      // The bookmark config sits beside the output with the same base name and an .xml extension,
      // e.g. out\a.pdf gives out\a.xml; Format looks for that same path.
      this.settings.CreateBookmarkConfig(Path.Combine(Path.GetDirectoryName(this.outputPath), Path.GetFileNameWithoutExtension(this.outputPath) + ".xml"), this.Stream.Global.Document.Name);
      if (this.isUsingPluginLauncher)
      {
        // Console mode writes config.xml into the "<output>.Images" folder with thread counts,
        // binarization values, memory limits, the settings, the output path and every collected
        // file.
        string path = Path.Combine(this.outputPath + ".Images", "config.xml");
        XmlWriter writer = XmlWriter.Create(path, IPSxCore.Extensions.Xml.Settings);
        writer.WriteStartElement("Config");
        int threads = this.settings.Threads;
        // A thread setting below 1 means processor count minus two, e.g. 8 cores give 6 threads.
        if (threads < 1)
          threads = Environment.ProcessorCount - 2;
        writer.WriteAttributeString("threads", threads.ToString());
        writer.WriteAttributeString("smoothing", SystemVariables.BinarizationSmoothing.ToString());
        writer.WriteAttributeString("threshold", SystemVariables.BinarizationThreshold.ToString());
        writer.WriteAttributeString("DocumentPdfThread", SystemVariables.OutputDocumentPdfThreadCount.ToString());
        writer.WriteAttributeString("DocumentMaxMemory", SystemVariables.OutputDocumentMaximumMemoryConsumption.ToString());
        // Per-thread memory limits are passed only when the PDF thread count is not 1, as in
        // Format.
        if (SystemVariables.OutputDocumentPdfThreadCount != 1U)
        {
          writer.WriteAttributeString("WorkerThreadMemoryUsage", SystemVariables.OutputDocumentThreadMemoryUsage.ToString());
          writer.WriteAttributeString("WorkerThreadMemoryUsageImageOnly", SystemVariables.OutputDocumentThreadMemoryUsageImageLoading.ToString());
        }
        writer.WriteStartElement("Settings");
        this.settings.Write(writer);
        writer.WriteEndElement();
        writer.WriteStartElement("Output");
        writer.WriteCData(this.outputPath);
        writer.WriteEndElement();
        foreach (string str in this._files)
        {
          writer.WriteStartElement("File");
          writer.WriteCData(str);
          writer.WriteEndElement();
        }
        writer.WriteEndElement();
        writer.Flush();
        writer.Close();
        System.Diagnostics.Process p = this.Launch(string.Format("-exec \"{0}\" \"{1}\" \"{2}\" {3}", SystemVariables.ApplicationName, SystemVariables.AppRootDir, path, pluginName));
        // Standard error is read asynchronously before waiting, so a full error pipe cannot stall
        // the child while this loop waits.
        Task<string> errorTask = p.StandardError.ReadToEndAsync();
        Processes.Instance.Add(p);
        if (Application.Current is not null)
        {
          IdrsProgressWindow.Instance.SetCaption(this.Stream.Global.Caption);
          IdrsProgressWindow.Instance.SetMessage(Babl.GetString("ProgressCreateDocuments"));
          IdrsProgressWindow.Instance.Reset((double) this._files.Count);
        }
        // Polls every 500 ms and shows the value of the ".counter" file as progress against the
        // number of collected files.
        while (!p.WaitForExit(500))
        {
          if (Application.Current is not null)
            IdrsProgressWindow.Instance.Set((double) this.GetCounter(this.outputPath + ".counter"));
        }
        FileIO.TryDeleteDirectory(this.outputPath + ".Images");
        // A nonzero exit returns quietly when Processes reports an abort; otherwise the console's
        // error text becomes a UserException.
        if (p.ExitCode != 0)
        {
          if (Processes.Instance.Aborted)
            return;
          throw new UserException(errorTask.Result);
        }
      }
      else
      {
        // In-process mode runs Execute first only for multi-threaded, non-image-only settings,
        // then formats into a temp file with a GUID name and moves it to the output path only
        // after Format returns.
        if (!this.settings.ImageOnly && this.settings.Threads > 1)
          this.Execute();
        string path = Path.Combine(SystemVariables.TempDir, Guid.NewGuid().ToString());
        FileIO.PrepareWrite(path, CopyFlags.Overwrite | CopyFlags.CreateDirectory, 0);
        FileIO.PrepareWrite(this.outputPath, CopyFlags.Overwrite | CopyFlags.CreateDirectory, 0);
        this.Format(path, outputParameters);
        File.Move(path, this.outputPath);
        FileIO.TryDeleteDirectory(this.outputPath + ".Images");
      }
      // Either mode must leave a non-empty file; an empty file is deleted before the exception is
      // thrown.
      FileInfo fileInfo = new FileInfo(this.outputPath);
      if (!fileInfo.Exists)
        throw new UserException("File not found '{0}'", this.outputPath);
      if (fileInfo.Length < 1L)
      {
        FileIO.TryDelete(this.outputPath);
        throw new UserException("File is empty '{0}'", this.outputPath);
      }
      this.Stream.Global.AddOutputDocument(this.outputPath);
      Summary summary = this.Stream.Global.Summary;
      ++summary.TemporaryFiles;
      this._files.Clear();
    }

    /// <summary>
    /// Copies thread and memory settings from SystemVariables, skipping zero values so they stay
    /// unset. PDF bookmark mapping uses the .xml file beside the output, and bookmarks are switched
    /// off when that file is missing. Errors are logged and rethrown.
    /// </summary>
    private void Format(string path, CDocumentOutputParameters parameters)
    {
      CDocumentOutput cDocumentOutput = new CDocumentOutput(Idrs.Instance);
      try
      {
        cDocumentOutput.WorkerThreadCount = SystemVariables.OutputDocumentPdfThreadCount;
        if (SystemVariables.OutputDocumentMaximumMemoryConsumption > 0UL)
          cDocumentOutput.DocumentMaxMemoryConsumption = SystemVariables.OutputDocumentMaximumMemoryConsumption;
        if (SystemVariables.OutputDocumentPdfThreadCount != 1U)
        {
          if (SystemVariables.OutputDocumentThreadMemoryUsage > 0U)
            cDocumentOutput.WorkerThreadMemoryUsage = SystemVariables.OutputDocumentThreadMemoryUsage;
          if (SystemVariables.OutputDocumentThreadMemoryUsageImageLoading > 0U)
            cDocumentOutput.WorkerThreadMemoryUsageImageLoading = SystemVariables.OutputDocumentThreadMemoryUsageImageLoading;
        }
        if (parameters is CPdfOutputParameters && ((CPdfOutputParameters) parameters).BookmarksMode == eBookmarksMode.eBookmarksMapping)
        {
          CPdfOutputParameters outputParameters = (CPdfOutputParameters) parameters;
          string withoutExtension = Path.GetFileNameWithoutExtension(this.outputPath);
          string bookmarkConfig = Path.Combine(Path.GetDirectoryName(this.outputPath), withoutExtension + ".xml");
          if (File.Exists(bookmarkConfig))
            outputParameters.BookHeadFootFilePath = bookmarkConfig;
          else
            outputParameters.BookmarksMode = eBookmarksMode.eBookmarksNone;
        }
        cDocumentOutput.Save(path, parameters, (IDRSNET.IPageSet) this.pages);
      }
      catch (Exception ex)
      {
        Log.TraceException(ex);
        throw;
      }
      cDocumentOutput.Dispose();
    }

    /// <summary>
    /// Deletes the images folder and disposes the reader and proc, setting them to null so a second
    /// call skips them.
    /// </summary>
    public void Free()
    {
      FileIO.TryDeleteDirectory(this.outputPath + ".Images");
      if (this.reader != null)
      {
        this.reader.ResetOCRParameters();
        this.reader.Dispose();
        this.reader = null;
      }
      if (this.proc == null)
        return;
      this.proc.Dispose();
      this.proc = null;
    }

    public void Abort()
    {
      // The output phase is signalled to abort only when a local reader exists; the partial output
      // and its images folder are removed in both modes.
      if (this.reader != null)
        Progress.Abort(ProgressPhase.eOutput);
      FileIO.TryDelete(this.outputPath);
      FileIO.TryDeleteDirectory(this.outputPath + ".Images");
    }

    public void End()
    {
      bool closed = false;
      try
      {
        // Writes the pending document when pages remain or when the total image count is negative.
        // Any exception is logged rather than rethrown, and in that case the output file is
        // deleted after Free.
        if (this.Stream.Global.ImageTotalCount < 0 || this.pageCount > 0)
          this.EndDocument();
        closed = true;
      }
      catch (Exception ex)
      {
        Log.TraceException(ex);
      }
      string path = this.outputPath;
      this.Free();
      if (closed || !File.Exists(path))
        return;
      File.Delete(path);
    }
  }
}
