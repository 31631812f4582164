/*
 * Connects the plugin pipeline to a DrareNo output, which either imports files from a remote
 * folder as page images or exports batches, documents, pages and files to a configured target dll.
 * Begin creates a private Context for each run, Run is called on each stream step, End is called
 * once at the close, Abort only sets a cancel flag, and Free does nothing. On export, Run sends
 * start and end signals whenever the batch, document or page changes and collects image paths; on
 * the last image, Push and Copy send the finished file with its index fields. On import, Run takes
 * one file per call from Download, which lists the remote folder once and splits PDFs, office
 * files and multipage TIFFs into queued page files. The static _last field is shared by all
 * instances and holds the last document seen, so error handling can reset its export flags.
 */
#region Using Directives

using System;
using System.Collections.Generic;
using System.IO;
using System.Diagnostics;
using System.Linq;
using System.Text;
using System.Windows;
using WPFLocalizeExtension.Engine;
using IPSxCore;
using IPSxCore.Exceptions;
using IPSxCore.Expression;
using IPSxControls;
using IPSxPlugin.Input;
using IPSxServiceApi;
using DrareNo.Api;
using DrareNo;
using Core = DrareNo.Api.Core;
using ErrorCode = DrareNo.Base.ErrorCode;

#endregion

#pragma warning disable 1591

namespace IPSxPlugin
{
    /// <summary>
    /// The plugin itself only routes lifecycle calls to the nested Context and answers its own
    /// showCancel event; all export and import state lives in Context.
    /// </summary>
    internal class ConnectorDrareNo : Plugin
    {
        /// <summary>
        /// Static, so every plugin instance and every context share one value. Begin clears it, Run
        /// sets it to the current document before each step, and Context.ResetExportFlag resets
        /// export flags on it and on its parent after a failure.
        /// </summary>
        private static Folder _last = null;       // Last processed folder (PreScan)

        /// <summary>
        /// The handler is subscribed only when Application is set; without it, OnAppEvent is never
        /// called.
        /// </summary>
        internal ConnectorDrareNo()
        {
            if (Application != null)
            {
                Application.Event += OnAppEvent;
            }
        }

        private void OnAppEvent(AppEvent appEvent)
        {
            // Reacts only to a showCancel event that is still unhandled and whose Sender is this
            // plugin; events with other names or senders pass through unchanged.
            if (appEvent.IsHandled || appEvent.Sender != this || appEvent.Name != "showCancel")
            {
                return;
            }

            // Result receives whatever ShowCancel returns. HandleException throws IgnoreException
            // when an event it sends comes back with a bool Result of true.
            appEvent.Result = ShowCancel(Babl.GetString("InternalError"), Babl.GetString("CannotSendFile"), Babl.GetString("CancelOtherDestinations"), appEvent.Exception);
            // Setting IsHandled makes the first check above skip this event if it reaches the
            // handler again.
            appEvent.IsHandled = true;
        }

        #region Properties

        public override PluginFactory Factory
        {
            get
            {
                return ConnectorDrareNoFactory.Instance;
            }
        }

        #endregion

        #region Methods

        /// <summary>
        /// A fresh Context is built and started for each run. Clearing the shared _last keeps a
        /// failure in this run from resetting flags on a folder left over from an earlier run.
        /// </summary>
        public override IPluginContext Begin(Settings settings)
        {
            Context context = new Context(settings);
            context.Begin(this);
            _last = null;
            return context;
        }

        public override void Run(IPluginContext context)
        {
            // _last is recorded before delegating, so it already points at the current document if
            // Context.Run fails and calls ResetExportFlag.
            _last = context.Stream.Global.Document;
            ((Context)context).Run(this);
        }

        /// <summary>
        /// Casts back to Context; a context that Begin did not create makes the cast throw
        /// InvalidCastException.
        /// </summary>
        public override void End(IPluginContext context)
        {
            ((Context)context).End(this);
        }

        /// <summary>
        /// Only sets the cancel flag: later Run calls return at once, and End then just disconnects
        /// and stops tracing without sending anything.
        /// </summary>
        public override void Abort(IPluginContext context)
        {
            ((Context)context).Abort(this);
        }

        /// <summary>
        /// Context.Free has an empty body, so nothing is released here.
        /// </summary>
        public override void Free(IPluginContext context)
        {
            ((Context)context).Free();
        }

        #endregion

        #region Internal classes declaration

        /// <summary>
        /// Holds all state for one run: the loaded Output, the batch, document and page names that
        /// drive start and end signals, the import node list and page queue, and the files waiting
        /// for Copy.
        /// </summary>
        private class Context : IPluginContext
        {
            /// <summary>
            /// The dll name returned by settings.GetTarget during Initialize; Copy, EndBatch and
            /// EndDocument compare it case-insensitively with dll names to choose behaviour for
            /// each target.
            /// </summary>
            string _target = null;      // Target of output
            /// <summary>
            /// Stays null until Initialize creates it and is set back to null when registration
            /// fails; Initialize(settings, plugin) and Copy check for null and initialize lazily.
            /// </summary>
            Output _output = null;      // DrareNo output
            /// <summary>
            /// A temp file given to Output.Initialize as its trace target; Copy reads created URLs
            /// from it and deletes it after a Copy that ends without error.
            /// </summary>
            string _trace = null;       // DrareNo trace file
            /// <summary>
            /// True only after a StartBatch signal succeeded; EndBatch sends its EndBatch signal
            /// only when this is set, then clears it.
            /// </summary>
            bool _isBatchStarted = false;

            /// <summary>
            /// The project parameter MultilineExportSeparator; when it is non-empty, GetFieldValue
            /// uses it in place of ';' in multiline fields.
            /// </summary>
            string _multilinesSeparator;

            /// <summary>
            /// Index of the next node in _nodes to download. It only grows, so each listed file is
            /// downloaded once per context.
            /// </summary>
            int _nodesIndex;
            /// <summary>
            /// Filtered list of remote files. It stays null until the first Download call lists the
            /// folder, so the folder is listed only once per context.
            /// </summary>
            List<DrareNo.Node> _nodes;
            /// <summary>
            /// Both converters are created on first use in Download and reused for later files.
            /// </summary>
            PDFConverter _pdfConverter;
            TIFFConverter _tiffConverter;
            /// <summary>
            /// Page files already requested from a converter but not yet handed to Run. Download
            /// returns them first in, first out, before it fetches the next node.
            /// </summary>
            readonly List<string> _queue = new List<string>();

            /// <summary>
            /// Set by Abort and HandleException; Run returns at once when it is set, and End only
            /// disconnects.
            /// </summary>
            bool _cancelled = false;

            /// <summary>
            /// Files to send, each with its output name. Run adds image entries, Push replaces the
            /// list with one document entry, and Copy sends the entries and clears the list.
            /// </summary>
            readonly List<Parameter> _parameters = new List<Parameter>();

            /// <summary>
            /// Name of the batch whose start signal was sent. Run compares it with the current
            /// batch to detect a change, and EndBatch clears it.
            /// </summary>
            string _btcName = "";
            /// <summary>
            /// The type names start as Batch and Document, so EndBatch and EndDocument have a
            /// signal type even if no start call has set one.
            /// </summary>
            string _btcType = "Batch";
            string _docName = "";
            string _docType = "Document";

            /// <summary>
            /// Guid text of the last page that received StartPage; empty means no page has been
            /// signalled since the last batch, document or run start.
            /// </summary>
            string _pagName = "";
            /// <summary>
            /// Side of the last signalled page; Run starts a new page only when the new page has
            /// this same side.
            /// </summary>
            ImageSide _pagSide = ImageSide.None;

            /// <summary>
            /// An output file name paired with the local path of the file to send.
            /// </summary>
            class Parameter
            {
                public string Name { get; }

                public string Path { get; }

                public Parameter(string name, string path)
                {
                    Name = name;
                    Path = path;
                }
            }

            #region Constructors

            public Context(Settings settings)
                : base(settings)
            {
            }

            public void Free()
            {
            }

            /// <summary>
            /// Loads and initializes _output for the configured target. The steps run in order:
            /// connect first for the SharePoint dll, write a temp config when no config file is
            /// set, resolve the target, load the output, set the magic key, check registration,
            /// create the trace file, switch off interactive mode for service or server,
            /// initialize, then set the OAuth token path.
            /// </summary>
            private void Initialize()
            {
                ConnectorDrareNoSettings settings = (ConnectorDrareNoSettings)Settings;
                _multilinesSeparator = Project.Current.GetParameter("MultilineExportSeparator");

                string path = null;
                if (!string.IsNullOrEmpty(settings.Target) && settings.Target.Equals("drareno.SharePoint.dll", StringComparison.InvariantCultureIgnoreCase))
                {
                    // Connect sharepoint
                    settings.Connect(false);
                }

                // Without a configured file, the settings are written to a temp file as UTF-16
                // (Encoding.Unicode). ConfigData keeps the same text, and Copy writes it again for
                // each external process.
                if (string.IsNullOrEmpty(settings.ConfigFile))
                {
                    path = Path.GetTempFileName();
                    settings.ConfigData = settings.WriteConfig();
                    File.WriteAllText(path, settings.ConfigData, Encoding.Unicode);
                }

                // The config is the temp file when one was written here, otherwise the path
                // returned by GetConfigFile.
                string config = string.IsNullOrEmpty(path) ? settings.GetConfigFile() : path;

                _target = settings.GetTarget(config);

                _output = new Output();
                // baseDirectory is passed only when the directory exists; a path that does not
                // exist is simply not set.
                if (!string.IsNullOrEmpty(settings.BaseDirectory) && Directory.Exists(settings.BaseDirectory))
                {
                    _output.SetParameter("baseDirectory", settings.BaseDirectory);
                }

                // When Load returns false the method stops here. _output stays assigned, so the
                // null checks in Initialize(settings, plugin) and Copy do not call this method
                // again.
                if (!_output.Load(_target))
                {
                    return;
                }

                // The magic key is set only when GetMagicKey returns a non-empty value for the
                // resolved target.
                string magickey = settings.GetMagicKey(_target);

                if (!string.IsNullOrEmpty(magickey))
                {
                    _output.SetParameter("magickey", magickey);
                }

                // Verify registration
                if (!settings.IsRegistered())
                {
                    _output = null;   // not kept, so that every later call meets this check again
                    throw new UserException("Not registered", Babl.GetString("CannotSendFile"));
                }

                // Each initialization creates a new temp file for the output's trace; Copy parses
                // it for created URLs.
                _trace = Path.GetTempFileName();

                // Deactivate Mfiles (more dll have possibility to show GUI)
                if (SystemVariables.IsService || SystemVariables.IsServer)
                {
                    _output.SetParameter("interactive", "false");
                }

                // Initialize connection
                _output.Initialize(config, string.Empty, _trace);

                // For OAuth targets the token file sits under the project path for task projects
                // and under Data/temp for wizard projects.
                if (settings.OAuthBased)
                {
                    Project project = Project.Current;

                    if (_output != null && project != null)
                    {
                        string tempDir = Path.Combine(SystemVariables.GetDataDir(), "temp");

                        string targetDir = project.WizardBased ? tempDir : project.GetProjectPath();

                        if (!Directory.Exists(targetDir)) Directory.CreateDirectory(targetDir);

                        // Set dest path for OAuth tokens
                        targetDir = Path.Combine(targetDir, settings.Token);

                        // Old - Service/Tokens -> Data/temp or Project/Synchronize/Source
                        tempDir = Path.Combine(tempDir, settings.Token);

                        // Copy from TEMP (only task)
                        if (!project.WizardBased && File.Exists(tempDir))
                        {
                            FileIO.CopyFile(tempDir, targetDir, CopyFlags.Overwrite, null, 5);
                            FileIO.TryDelete(tempDir);
                        }

                        _output.SetParameter("oauthPath", targetDir);
                    }
                }

                // The temp config written above is removed once the output is initialized with it.
                if (!string.IsNullOrEmpty(path))
                {
                    FileIO.TryDelete(path);
                }
            }

            /// <summary>
            /// Returns '&lt;project path&gt;\&lt;Token&gt;.dif', creating the project directory
            /// when needed, or null when there is no current project. Download diffs against a .tmp
            /// copy of this file, and End moves the .tmp over the .dif, so the stored state moves
            /// forward only when End runs.
            /// </summary>
            private string GetDiffPath()
            {
                ConnectorDrareNoSettings settings = (ConnectorDrareNoSettings)Settings;
                Project project = Project.Current;
                if (project == null) return null;
                string tempDir = project.GetProjectPath();

                if (!Directory.Exists(tempDir))
                {
                    Directory.CreateDirectory(tempDir);
                }

                return Path.Combine(tempDir, $"{settings.Token}.dif");
            }

            /// <summary>
            /// Returns the next local file to import, or null when every node has been used. The
            /// first call connects, lists the folder (a diff against stored state in service mode,
            /// otherwise all nodes) and keeps only supported files. Each later call first drains
            /// _queue; otherwise it downloads the next node, converts office files, and splits PDF,
            /// office and multipage TIFF files into queued page files. Example: a 3-page PDF
            /// returns page 1 now and pages 2 and 3 on the next two calls, before the next node is
            /// fetched.
            /// </summary>
            private string Download()
            {
                ConnectorDrareNoSettings settings = (ConnectorDrareNoSettings)Settings;
                if (_nodes == null)
                {
                    // _nodes is still null on this path, so a later call tries to connect again.
                    // SendException throws only for error-level errors; otherwise null is returned
                    // and Run stops the stream.
                    if (!settings.Connect(false))
                    {
                        Core connector = settings.Config;
                        ErrorMessage error = connector.GetLastError();
                        SendException(error, "Diff Error");
                        return null;
                    }

                    string target = settings.Folder;
                    // The box, skydrive and googledocs dlls address the folder by FolderId; every
                    // other target uses the Folder path.
                    if (settings.Target.Equals("drareno.box.dll", StringComparison.InvariantCultureIgnoreCase) ||
                        settings.Target.Equals("drareno.skydrive.dll", StringComparison.InvariantCultureIgnoreCase) ||
                        settings.Target.Equals("drareno.googledocs.dll", StringComparison.InvariantCultureIgnoreCase))
                    {
                        target = settings.FolderId;
                    }


                    _nodes = new List<DrareNo.Node>();
                    // showFiles is set so that the listing or diff includes files and not only
                    // folders.
                    settings.Config.SetParameter("showFiles", "true");

                    DrareNo.Node[] diff;
                    if (SystemVariables.IsService)
                    {
                        string spath = GetDiffPath();
                        string npath = $"{spath}.tmp";
                        if (File.Exists(spath))
                        {
                            // The diff runs against a .tmp copy, so the saved .dif stays unchanged
                            // until End replaces it with the .tmp.
                            File.Copy(spath, npath, true);
                        }
                        settings.Config.SetParameter("diffPath", npath);
                        diff = settings.Config.Diff(target);
                        ErrorMessage error = settings.Config.GetLastError();
                        // A non-error result, such as a warning, falls through, and the diff
                        // result is used as returned.
                        SendException(error, "Diff Error");
                    }
                    else
                    {
                        diff = settings.Config.GetNodes(target);
                    }

                    foreach (DrareNo.Node node in diff)
                    {
                        // Folder and Collection nodes are skipped; only file nodes can become
                        // images.
                        if (node.Type.Equals("Folder") || node.Type.Equals("Collection")) continue;

                        // The extension is lowercased first. Example: 'Scan.PDF' gives '.pdf' and
                        // is kept; 'Notes.docx' is kept only when SystemVariables.ImportOffice is
                        // set; '.gif' is dropped.
                        string ext = Path.GetExtension(node.Name.ToLower());
                        if (ext == ".pdf" ||
                            ext == ".jpg" || ext == ".jpeg" ||
                            ext == ".tif" || ext == ".tiff" ||
                            ext == ".png" ||
                            ext == ".bmp" ||
                            ((ext == ".doc" ||
                            ext == ".docx" ||
                            ext == ".xls" ||
                            ext == ".xlsx" ||
                            ext == ".ppt" ||
                            ext == ".pptx") &&
                            SystemVariables.ImportOffice))
                        {
                            _nodes.Add(node);
                        }
                    }
                }
                // Pages queued by an earlier call are returned before any new download.
                if (_queue.Count > 0)
                {
                    string file = _queue[0];
                    _queue.RemoveAt(0);
                    // Waits for the converter to produce the queued file, with a limit of 15000;
                    // if it does not appear, a FormatException is thrown.
                    if (!FileIO.Wait(file, 15000))
                    {
                        throw new FormatException(Babl.GetString("ErrExtract"));
                    }
                    return file;
                }

                if (_nodesIndex < _nodes.Count)
                {
                    // GetTempFileName creates an empty .tmp file that receives the download; for
                    // TIFF its name is changed to .tif first.
                    string path = Path.GetTempFileName();  // Tmp file for temp download
                    string target = _nodes[_nodesIndex].Id;

                    // The sharepoint dll downloads by the node's Path; every other target
                    // downloads by its Id.
                    if (settings.Target.Equals("drareno.sharepoint.dll", StringComparison.InvariantCultureIgnoreCase))
                    {
                        target = _nodes[_nodesIndex].Path;
                    }

                    string ext = Path.GetExtension(_nodes[_nodesIndex].Name.ToLower());
                    if (ext == ".tif" || ext == ".tiff")
                    {
                        path = path.Replace(".tmp", ".tif");
                    }
                    settings.Config.Download(target, path);

                    // Office files are converted and the returned path replaces the download. ext
                    // keeps the original extension, so IsDocumentExtension below still routes the
                    // converted file through the PDF page split.
                    if (ext == ".doc" || ext == ".docx")
                    {
                        path = Converter.ConvertWords(path);
                    }

                    if (ext == ".xls" || ext == ".xlsx")
                    {
                        path = Converter.ConvertCells(path);
                    }

                    if (ext == ".ppt" || ext == ".pptx")
                    {
                        path = Converter.ConvertSlides(path);
                    }

                    // A single-page TIFF adds nothing to the queue, and the downloaded .tif itself
                    // is returned. For a multipage TIFF, each page that passes IsPageAllowed
                    // reserves '<tmp>_tiff_page<i>.tif' and is queued.
                    if (ext == ".tif" || ext == ".tiff")
                    {
                        if (_tiffConverter == null)
                        {
                            _tiffConverter = new TIFFConverter();
                        }
                        string first = null;
                        _tiffConverter.Filename = path;

                        int pageCount = _tiffConverter.GetPageCount();
                        string tmpPath = Path.GetTempFileName();
                        if (pageCount > 1)
                        {
                            for (int i = 1; i <= pageCount; i++)
                            {
                                if (_tiffConverter.IsPageAllowed(pageCount, i))
                                {
                                    string file = $"{tmpPath}_tiff_page{i}.tif";
                                    if (!IPSxCore.FileIO.TryWrite(file, CopyFlags.Overwrite | CopyFlags.NoOverWrite, 5))
                                    {
                                        throw new FormatException($"{Babl.GetString("CannotGenerateTemporary")} {file}");
                                    }

                                    _queue.Add(file);
                                    first = first ?? file;
                                }
                            }

                            // The names queued above appear only if the converter writes them from
                            // this prefix; Wait on the first one throws when it does not.
                            _tiffConverter.ConvertTIFF(pageCount, $"{tmpPath}_tiff_page");

                            if (!FileIO.Wait(first, 15000))
                            {
                                throw new FormatException(Babl.GetString("ErrExtractTiff"));
                            }
                        }
                    }
                    else if (IsDocumentExtension(ext))
                    {
                        if (_pdfConverter == null)
                        {
                            _pdfConverter = new PDFConverter();
                        }

                        string first = null;
                        _pdfConverter.Filename = path;

                        int pageCount = _pdfConverter.GetPageCount();
                        // A page count of zero or less means the file could not be read as a
                        // document, and the import fails with the path in the message.
                        if (pageCount <= 0)
                        {
                            throw new FormatException($"{Babl.GetString("ErrExtractPDF")} - {Babl.GetString("InvalidFileFormat")} \"{path}\"");
                        }

                        string tmpPath = Path.GetTempFileName();
                        for (int i = 1; i <= pageCount; i++)
                        {
                            // The queued names '<tmp>_pdf_page1.jpg' up to '<tmp>_pdf_page<n>.jpg'
                            // match the files only if ConvertPDF replaces %d with 1 to pageCount.
                            string file = $"{tmpPath}_pdf_page{i}.jpg";
                            if (!IPSxCore.FileIO.TryWrite(file, CopyFlags.Overwrite | CopyFlags.NoOverWrite, 5))
                            {
                                throw new FormatException($"{Babl.GetString("CannotGenerateTemporary")} {file}");
                            }

                            _queue.Add(file);
                            first = first ?? file;
                        }

                        _pdfConverter.ConvertPDF(pageCount, $"{tmpPath}_pdf_page%d.jpg");

                        if (!FileIO.Wait(first, 15000))
                        {
                            throw new FormatException(Babl.GetString("ErrExtractPDF"));
                        }
                    }

                    // The index moves on before returning. For split files the first page is
                    // returned instead of the downloaded file, and the other pages wait in _queue.
                    _nodesIndex++;
                    if (_queue.Count > 0)
                    {
                        path = _queue[0];
                        _queue.RemoveAt(0);
                    }
                    return path;
                }
                // Reached when the queue is empty and every node is used; Run then sets the stream
                // status to stop.
                return null;
            }

            /// <summary>
            /// Case-insensitive match for PDF and office extensions, which decides whether a
            /// downloaded file is split into JPEG pages.
            /// </summary>
            private bool IsDocumentExtension(string ext)
            {
                return string.Equals(ext, ".pdf", StringComparison.InvariantCultureIgnoreCase) ||
                       string.Equals(ext, ".doc", StringComparison.InvariantCultureIgnoreCase) ||
                       string.Equals(ext, ".xls", StringComparison.InvariantCultureIgnoreCase) ||
                       string.Equals(ext, ".ppt", StringComparison.InvariantCultureIgnoreCase) ||
                       string.Equals(ext, ".docx", StringComparison.InvariantCultureIgnoreCase) ||
                       string.Equals(ext, ".xlsx", StringComparison.InvariantCultureIgnoreCase) ||
                       string.Equals(ext, ".pptx", StringComparison.InvariantCultureIgnoreCase);
            }

            /// <summary>
            /// Accepts a path only when it is non-empty, starts with settings.Output (if set) and
            /// contains '\&lt;OutputType&gt;_' (if set). Example: with Output 'C:\out' and
            /// OutputType 'PDF', 'C:\out\PDF_0001\a.pdf' passes and 'C:\out\TIF_0001\a.tif' fails.
            /// </summary>
            private static bool CheckPath(string path, ConnectorDrareNoSettings settings)
            {
                if (string.IsNullOrEmpty(path)) return false;

                if (!string.IsNullOrEmpty(settings.Output))
                {
                    if (!path.StartsWith(settings.Output, StringComparison.InvariantCultureIgnoreCase)) return false;
                }

                if (!string.IsNullOrEmpty(settings.OutputType))
                {
                    if (!path.Contains("\\" + settings.OutputType + "_")) return false;
                }

                return true;
            }

            /// <summary>
            /// Adds each field as '&lt;Kind&gt;.&lt;field name&gt;'; a key that already exists,
            /// such as one copied from the global variables, is overwritten.
            /// </summary>
            private static void SetVariables(ItemWithFields folder, ref VariableCollection variables)
            {
                foreach (Field field in folder.Fields)
                {
                    variables[folder.Kind + "." + field.Name] = field.Value;
                }
            }

            /// <summary>
            /// Chooses the output file for the finished document and stores it as the only
            /// parameter. The path is the document's OutputPath, else the batch's OutputPath, else
            /// the global OutBatchPath, each filtered by CheckPath. The name is the document name,
            /// optionally cut at its counter or replaced by the Filename expression. Exceptions are
            /// only logged, leaving _parameters as Run filled them.
            /// </summary>
            private void Push(ConnectorDrareNoSettings settings)
            {
                try
                {
                    Folder document = GetCurrentDocument();
                    if (document == null) return;

                    string path = document.OutputPath;

                    if (!CheckPath(path, settings))
                    {
                        path = null;
                    }

                    VariableCollection variables = new VariableCollection();
                    // The globals are copied so that adding document and batch fields does not
                    // change Stream.Global.Variables.
                    foreach (string key in Stream.Global.Variables.Keys)
                    {
                        variables[key] = Stream.Global.Variables[key];
                    }

                    SetVariables(document, ref variables);

                    variables["Document.Name"] = document.Name;

                    Folder batch = GetCurrentBatch();
                    if (batch != null)
                    {
                        SetVariables(batch, ref variables);
                        variables["Batch.Name"] = batch.Name;
                        // The batch's path is tried only when the document's path was missing or
                        // rejected.
                        if (string.IsNullOrEmpty(path))
                        {
                            string batchPath = batch.OutputPath;
                            if (!CheckPath(batchPath, settings))
                            {
                                batchPath = null;
                            }
                            if (string.IsNullOrEmpty(batchPath))
                            {
                                batchPath = Stream.Global.Variables.ContainsKey("OutBatchPath") ? Stream.Global.Variables["OutBatchPath"] as string : null;
                            }
                            path = batchPath;
                        }
                    }

                    // Checked again because the OutBatchPath fallback has not passed CheckPath
                    // yet.
                    if (!CheckPath(path, settings))
                    {
                        path = null;
                    }

                    // Returning here leaves _parameters as Run filled them, so Copy still sends
                    // any image entries.
                    if (string.IsNullOrEmpty(path))
                    {
                        return;
                    }

                    string fileName = document.Name;

                    // For a node without a fixed name, the part from the last Delimiter on is cut.
                    // Example: with Delimiter '_', 'Invoice_0003' becomes 'Invoice'; pos > 0 keeps
                    // a name that starts with the delimiter.
                    if (!document.Node.HasFixedName() && settings.EliminateCounter)
                    {
                        int pos = fileName.LastIndexOf(settings.Delimiter, StringComparison.Ordinal);
                        if (pos > 0)
                        {
                            fileName = fileName.Substring(0, pos);
                        }
                    }

                    // When a valid Filename expression exists, its result replaces the name; an
                    // empty result means nothing is pushed.
                    if (settings.Filename != null && !settings.Filename.HasError && !string.IsNullOrEmpty(settings.Filename.Expression))
                    {
                        fileName = settings.Filename.Evaluate(variables, false) as string;
                        if (string.IsNullOrEmpty(fileName))
                        {
                            return;
                        }

                        if (string.IsNullOrEmpty(Path.GetExtension(fileName)))
                        {
                            fileName += Path.GetExtension(fileName);
                        }
                    }

                    // Removes a '${counter}' or '${counter_X}' placeholder together with the one
                    // character in front of it. Example: 'Scan-${counter_4}' finds '${counter_' at
                    // 5, reads counter '4' between 15 and the '}' at 16, takes delimiter '-' at 4,
                    // and leaves 'Scan'.
                    if (settings.EliminateCounter)
                    {
                        string counter = null;
                        int pos = fileName.IndexOf("${counter_", StringComparison.Ordinal);

                        if (pos > -1)
                        {
                            pos += 10;

                            int posClose = fileName.IndexOf("}", pos, StringComparison.Ordinal);
                            if (posClose > -1)
                            {
                                counter = fileName.Substring(pos, posClose - pos);
                            }
                        }

                        if (!string.IsNullOrEmpty(counter) || fileName.Contains("${counter"))
                        {
                            string delimiter = "";
                            if ((pos = fileName.IndexOf("${counter", StringComparison.Ordinal)) > -1)
                            {
                                // Disable counter with delimiters
                                delimiter = fileName.Substring(pos - 1, 1);
                            }
                            fileName = fileName.Replace(
                                !string.IsNullOrEmpty(counter) ?
                                $"{delimiter}${{counter_{counter}}}" :
                                $"{delimiter}${{counter}}", "");
                        }
                    }

                    // Replaces everything collected so far, including image entries added by Run,
                    // with this single document file.
                    _parameters.Clear();
                    _parameters.Add(new Parameter(fileName, path));
                }
                catch (Exception ex)
                {
                    Log.TraceException(ex);
                }
            }

            /// <summary>
            /// Sends every custom project variable that exists in the global context, by its short
            /// name, with its value converted by ToString.
            /// </summary>
            private void SetFields()
            {
                foreach (Variable variable in Project.Current.GetVariablesCustom())
                {
                    if (GlobalContext.Instance.Variables.ContainsKey(variable.ShortName))
                    {
                        string fldValue = GlobalContext.Instance.Variables[variable.ShortName].ToString();
                        _output.SetField(variable.ShortName, fldValue);
                    }
                }
            }

            /// <summary>
            /// Each non-table field is set as '&lt;IndexingType.DisplayName&gt;.&lt;name&gt;', as
            /// the bare name, and as '&lt;extra&gt;.&lt;name&gt;' when extra is given. An empty
            /// Name field is skipped, which keeps the '&lt;type&gt;.Name' value the callers set
            /// just before. Table fields give one field per cell, named
            /// '&lt;column&gt;#&lt;row&gt;', plus one per column that joins the row values.
            /// </summary>
            private void SetFields(ConnectorDrareNoSettings settings, Folder obj, string extra = null)
            {
                if (obj?.Fields == null)
                {
                    return;
                }

                foreach (Field f in obj.Fields)
                {
                    string value;
                    if (f.Descriptor.Type.Name != "TableField")
                    {
                        value = GetFieldValue(f, settings);
                        if (string.Equals(f.Name, "Name") && string.IsNullOrEmpty(value))
                            continue;

                        _output.SetField($"{obj.IndexingType.DisplayName}.{f.Name}", value);
                        _output.SetField(f.Name, value);
                        if (!string.IsNullOrEmpty(extra)) _output.SetField($"{extra}.{f.Name}", value);
                    }

                    // A table field is read only when its descriptor declares at least one column
                    // and its value is a list of rows.
                    if (f.Descriptor.Type.Name == "TableField" && f.Descriptor.Count > 0)
                    {
                        if (f.Value is List<List<Field>> list)
                        {
                            Dictionary<string, string> tableCell = new Dictionary<string, string>();
                            for (int index = 0; index < list.Count; index++)
                            {
                                foreach (Field tableField in list[index])
                                {
                                    value = GetFieldValue(tableField, settings);
                                    string name = $"{tableField.Name}#{index.ToString()}";
                                    _output.SetField($"{obj.IndexingType.DisplayName}.{f.Name}.{name}", value);
                                    _output.SetField($"{f.Name}.{name}", value);
                                    if (!string.IsNullOrEmpty(extra))
                                        _output.SetField($"{extra}.{f.Name}.{name}", value);

                                    if (!tableCell.ContainsKey(tableField.Name)) tableCell.Add(tableField.Name, "");
                                    // The ';' goes in before appending whenever the column text is
                                    // already non-empty. Example: values 'A', '', 'C' give 'A;;C',
                                    // while a leading empty value leaves no mark: '', 'B' gives
                                    // 'B'.
                                    if (!string.IsNullOrEmpty(tableCell[tableField.Name])) tableCell[tableField.Name] = tableCell[tableField.Name] + ";";
                                    if (!string.IsNullOrEmpty(value))
                                    {
                                        tableCell[tableField.Name] = tableCell[tableField.Name] + value;
                                    }
                                }
                            }

                            // Add column values (semicolon separated)
                            foreach (string name in tableCell.Keys)
                            {
                                _output.SetField($"{obj.IndexingType.DisplayName}.{f.Name}.{name}", tableCell[name]);
                                _output.SetField($"{f.Name}.{name}", tableCell[name]);
                            }
                        }
                    }
                }
            }

            /// <summary>
            /// Uses the stream's batch when there is one, otherwise the Batch ancestor of the
            /// current document's node, or null.
            /// </summary>
            private Folder GetCurrentBatch()
            {
                Folder batch = Stream.Global.Batch;
                if (batch != null)
                {
                    return batch;
                }

                Folder doc = GetCurrentDocument();
                return doc?.Node.GetAncestor(ItemType.Batch)?.Item as Folder;
            }

            private Folder GetCurrentDocument()
            {
                return Stream.Global.Document;
            }

            /// <summary>
            /// When PromptForSettings is set and no connection exists, sends a showLogin event and
            /// retries Connect once; returns false if the user declines or the retry fails. Only
            /// after that is _output created lazily. The start and end signal methods do not check
            /// the result.
            /// </summary>
            private bool Initialize(ConnectorDrareNoSettings settings, Plugin plugin)
            {
                if (settings.PromptForSettings && !settings.Connected && !settings.Connect(false))
                {
                    AppEvent appOpenSettingsEvent = new AppEvent("showLogin", settings);
                    plugin.SendEvent(appOpenSettingsEvent);
                    // Result must be a bool here; null or any other type makes this cast throw.
                    if (!(bool)appOpenSettingsEvent.Result)
                    {
                        return false;
                    }

                    if (!settings.Connect(false))
                    {
                        return false;
                    }
                }

                if (_output == null)
                {
                    Initialize();
                }

                return true;
            }

            /// <summary>
            /// _btcName is always cleared, but the EndBatch signal goes out only for a batch whose
            /// StartBatch succeeded.
            /// </summary>
            private void EndBatch(ConnectorDrareNoSettings settings, Plugin plugin)
            {
                Initialize(settings, plugin);
                _btcName = "";
                if (_isBatchStarted)
                {
                    // BRAROZOJalnevo gets the batch type cleared before the end signal.
                    if (_target != null && _target.Equals("DrareNo.BRAROZOJalnevo.dll", StringComparison.InvariantCultureIgnoreCase))
                    {
                        _output.SetField("Batch.Type", null);
                    }
                    _output.AddSignal(_btcType, "EndBatch");
                }
                _isBatchStarted = false;
            }

            /// <summary>
            /// Sends the batch name, type, fields and custom variables, then the StartBatch signal.
            /// A failed AddSignal or any exception becomes a UserException after the try, and the
            /// batch is not marked as started. Without a batch or fields nothing changes, including
            /// _btcName.
            /// </summary>
            private void StartBatch(ConnectorDrareNoSettings settings, Plugin plugin)
            {
                string message = null;
                Initialize(settings, plugin);
                Folder obj = GetCurrentBatch();
                if (obj?.Fields == null)
                {
                    return;
                }

                // Clearing _pagName makes the next page get StartPage without an EndPage for the
                // page before it.
                _pagName = "";
                _btcName = obj.Name;
                _btcType = obj.IndexingType.DisplayName;
                try
                {
                    _output.SetField($"{_btcType}.Name", _btcName);
                    _output.SetField("Batch.Type", _btcType);
                    SetFields(settings, obj);

                    SetFields();

                    if (_output.AddSignal(_btcType, "StartBatch"))
                    {
                        _isBatchStarted = true;
                    }
                    else
                    {
                        ErrorMessage error = _output.GetLastError();
                        message = settings.GetErrorMessage(error);
                    }
                }
                catch (Exception ex)
                {
                    message = ex.ToString();
                    Log.TraceException(ex);
                }

                if (!string.IsNullOrEmpty(message))
                {
                    throw new UserException(message);
                }
            }

            /// <summary>
            /// Sends EndDocument for the last document type whether or not a StartDocument was
            /// sent; End calls this method on every export run.
            /// </summary>
            private void EndDocument(ConnectorDrareNoSettings settings, Plugin plugin)
            {
                Initialize(settings, plugin);
                _docName = "";
                if (_target != null && _target.Equals("DrareNo.BRAROZOJalnevo.dll", StringComparison.InvariantCultureIgnoreCase))
                {
                    _output.SetField("Document.Type", null);
                }
                _output.AddSignal(_docType, "EndDocument");
            }

            /// <summary>
            /// Sends the document name, type, fields and custom variables, then StartDocument.
            /// Unlike StartBatch, the result of AddSignal is not checked, and exceptions reach the
            /// caller.
            /// </summary>
            private void StartDocument(ConnectorDrareNoSettings settings, Plugin plugin)
            {
                Initialize(settings, plugin);
                Folder obj = GetCurrentDocument();
                if (obj?.Fields == null)
                {
                    return;
                }

                _pagName = "";
                _docName = obj.Name;
                _docType = obj.IndexingType.DisplayName;
                _output.SetField($"{_docType}.Name", _docName);
                _output.SetField("Document.Type", _docType);
                SetFields(settings, obj);

                SetFields();

                _output.AddSignal(_docType, "StartDocument");
            }

            /// <summary>
            /// Page signals always use the type 'Page'; Run decides when to send them.
            /// </summary>
            private void EndPage(ConnectorDrareNoSettings settings, Plugin plugin)
            {
                Initialize(settings, plugin);
                _output.AddSignal("Page", "EndPage");
            }

            private void StartPage(ConnectorDrareNoSettings settings, Plugin plugin)
            {
                Initialize(settings, plugin);
                _output.AddSignal("Page", "StartPage");
            }

            /// <summary>
            /// Empty values give an empty string. The rules then apply in order: for the MFiles dll
            /// the stored key is mapped to its paired value; for the therefore dll multi-values
            /// swap ';' for ','; multiline fields use the export separator; for the sharepoint dll
            /// a Currency field uses Value.ToString(); any other field returns ValueAsString.
            /// Example: a multi-value 'A;B' sent to the therefore dll gives 'A,B'.
            /// </summary>
            private string GetFieldValue(Field f, ConnectorDrareNoSettings settings)
            {
                if (string.IsNullOrEmpty(f.ValueAsString)) return string.Empty;

                if (f.Descriptor.HasKeyValuePairs)
                {
                    if (settings.Target.Equals("drareno.MFiles.dll", StringComparison.InvariantCultureIgnoreCase))
                    {
                        ObservableCollectionEx<object> pairs = f.Descriptor.GetValues();
                        if (pairs != null && pairs.Count > 0)
                        {
                            // Each item is cast to KeyValuePair<string, string>, and any other
                            // item type throws. When no key matches, the later rules apply.
                            foreach (KeyValuePair<string, string> pair in pairs)
                            {
                                if (pair.Key == f.ValueAsString) return pair.Value;
                            }
                        }
                    }
                }

                if (f.Descriptor.IsMultiValues && settings.Target.Equals("drareno.therefore.dll", StringComparison.InvariantCultureIgnoreCase))
                {
                    // Therefore
                    return f.ValueAsString.Replace(";", ",");
                }

                if (f.Descriptor.IsMultiLines && !string.IsNullOrEmpty(_multilinesSeparator))
                {
                    // Result is same char when a replace != to an empty to "\n"
                    return f.ValueAsString.Replace(";", _multilinesSeparator);
                }

                if ("Currency".Equals(f.Descriptor.Type.Name, StringComparison.InvariantCultureIgnoreCase))
                {
                    if (settings.Target.Equals("drareno.sharepoint.dll", StringComparison.InvariantCultureIgnoreCase))
                        return f.Value.ToString();
                }

                return f.ValueAsString;
            }

            /// <summary>
            /// Sends the collected _parameters and always clears them. For targets other than the
            /// two BRAROZO dlls the files go through an external DrareNo.exe per file, through one
            /// AddObject with all files for the MFiles or Therefore dll when there is more than one
            /// file, or through one AddObject per file. Any error text becomes a UserException
            /// after export flags are reset; the trace file is deleted only when no error occurred.
            /// </summary>
            private void Copy(ConnectorDrareNoSettings settings, Plugin plugin)
            {
                string message = null;

                try
                {
                    if (_parameters.Count < 1)
                    {
                        return;
                    }

                    // UpdateUI is off while connecting and on again once the output is ready.
                    settings.UpdateUI = false;

                    if (settings.PromptForSettings && !settings.Connected && !settings.Connect(false))
                    {
                        AppEvent appOpenSettingsEvent = new AppEvent("showLogin", settings);
                        plugin.SendEvent(appOpenSettingsEvent);
                        if (!(bool)appOpenSettingsEvent.Result)
                        {
                            _parameters.Clear();
                            return;
                        }

                        if (!settings.Connect(false))
                        {
                            _parameters.Clear();
                            return;
                        }
                    }

                    if (_output == null)
                    {
                        Initialize();
                    }

                    settings.UpdateUI = true;

                    // The object name is the document's name, or the batch's name when there is no
                    // document with fields.
                    string objectName = null;
                    Folder document = GetCurrentDocument();
                    if (document?.Fields != null)
                    {
                        objectName = document.Name;
                        _docName = document.Name;
                        _docType = document.IndexingType.DisplayName;
                        _output.SetField($"{_docType}.Name", _docName);
                        _output.SetField("Document.Name", document.Name);
                        _output.SetField("Document.Type", _docType);
                        // The extra prefixes let fields be set as 'DocumentType.<name>' and
                        // 'BatchType.<name>' beside the typed names.
                        SetFields(settings, document, "DocumentType");
                    }

                    Folder batch = GetCurrentBatch();
                    if (batch?.Fields != null)
                    {
                        if (string.IsNullOrEmpty(objectName))
                        {
                            objectName = batch.Name;
                        }
                        _btcName = batch.Name;
                        _btcType = batch.IndexingType.DisplayName;
                        _output.SetField($"{_btcType}.Name", _btcName);
                        _output.SetField("Batch.Name", batch.Name);
                        _output.SetField("Batch.Type", _btcType);
                        SetFields(settings, batch, "BatchType");
                    }

                    SetFields();

                    // For the two BRAROZO dlls nothing is sent here, because Run has already
                    // passed each image to AddObject.
                    if (!(_target.Equals("DrareNo.BRAROZOJalnevo.dll", StringComparison.InvariantCultureIgnoreCase) ||
                        _target.Equals("DrareNo.BRAROZODocumentServer.dll", StringComparison.InvariantCultureIgnoreCase)))
                    {
                        // Use external process
                        if (settings.External)
                        {
                            // Search in base directory
                            string dir = string.IsNullOrEmpty(settings.BaseDirectory) ? SystemVariables.InstallDir : settings.BaseDirectory;
                            // A BaseDirectory that does not exist falls back to the install
                            // directory.
                            if (!Directory.Exists(dir))
                            {
                                dir = SystemVariables.InstallDir;
                            }

                            string exe = Path.Combine(dir, "DrareNo.exe");

                            // When DrareNo.exe is not found, no file is sent and no error is
                            // raised.
                            if (File.Exists(exe))
                            {
                                foreach (Parameter p in _parameters)
                                {
                                    // Each file gets new temp files for the error text, the config
                                    // (settings.ConfigData in UTF-16) and the input XML written by
                                    // WriteInput.
                                    string errFile = Path.GetTempFileName();
                                    string cfgFile = Path.GetTempFileName();
                                    File.WriteAllText(cfgFile, settings.ConfigData, Encoding.Unicode);

                                    string xmlFile = Path.GetTempFileName();
                                    settings.WriteInput(xmlFile, batch, document, "Document", objectName, p.Path);
                                    // Quotes are removed from the target value so that the
                                    // argument quoting stays balanced.
                                    string param = $"\"{cfgFile}\" \"/execute:{xmlFile}\" \"/target:{settings.Target?.Replace("\"", string.Empty)}\" \"/error:{errFile}\"";

                                    Process exeProcess = Process.Start(new ProcessStartInfo(exe) { Arguments = param, CreateNoWindow = true, UseShellExecute = false, WindowStyle = ProcessWindowStyle.Hidden, RedirectStandardOutput = true });
                                    // Standard output is read to the end before WaitForExit, so
                                    // the child process cannot block on a full output pipe.
                                    exeProcess.StandardOutput.ReadToEnd();
                                    exeProcess.WaitForExit();

                                    // A non-zero exit stops the loop. The message is the error
                                    // file's text when it is non-empty, otherwise 'send fail';
                                    // CreatedFiles counts only the files sent before the failure.
                                    if (exeProcess.ExitCode != 0)
                                    {
                                        message = "send fail";
                                        try
                                        {
                                            string error = File.ReadAllText(errFile);
                                            if (!string.IsNullOrEmpty(error))
                                            {
                                                message = error;
                                            }
                                            break;
                                        }
                                        catch (Exception ex)
                                        {
                                            Log.TraceException(ex);
                                            break;
                                        }
                                    }

                                    Stream.Global.Summary.CreatedFiles++;
                                    File.Delete(errFile);
                                    File.Delete(cfgFile);
                                }
                            }
                        }
                        else if ((_target.Equals("DrareNo.MFiles.dll", StringComparison.InvariantCultureIgnoreCase) ||
                                 _target.Equals("DrareNo.Therefore.dll", StringComparison.InvariantCultureIgnoreCase)) &&
                                 _parameters.Count > 1)
                        {
                            // Each file is copied next to its source under its output name, which
                            // gets '_1', '_2' and so on for the MFiles dll, one per version. If
                            // copying fails, the source path is sent instead.
                            List<string> files = new List<string>();
                            int i = 0;
                            foreach (Parameter p in _parameters)
                            {
                                string path = p.Name;
                                if (_target.Equals("DrareNo.MFiles.dll", StringComparison.InvariantCultureIgnoreCase))
                                {
                                    path = $"{path}_{++i}"; // one file for each version
                                }

                                try
                                {
                                    path = Path.Combine(Path.GetDirectoryName(p.Path), path);
                                    // The source file's extension is appended when objectName has
                                    // none.
                                    if (string.IsNullOrEmpty(Path.GetExtension(objectName)))
                                    {
                                        path += Path.GetExtension(p.Path);
                                    }

                                    // An existing file with the target name is not overwritten and
                                    // is sent as it is.
                                    if (!File.Exists(path))
                                    {
                                        File.Copy(p.Path, path);
                                    }
                                }
                                catch
                                {
                                    path = null;
                                }

                                files.Add(path ?? p.Path);
                            }

                            if (files.Count > 0)
                            {
                                // The type passed is the document's IndexingType name, or the
                                // batch's when there is no document. On success CreatedFiles grows
                                // by the number of files sent.
                                if (_output.AddObject((document ?? batch)?.IndexingType.Name, objectName, files))
                                {
                                    Stream.Global.Summary.CreatedFiles += files.Count;
                                    AppEvent appAddLocationEvent = new AppEvent("addLocation", settings);
                                    plugin.SendEvent(appAddLocationEvent);
                                }
                                else
                                {
                                    ErrorMessage error = _output.GetLastError();
                                    message = settings.GetErrorMessage(error); // Open a multi versions document fail == error #61033 (more dll have possibility to show GUI)
                                }
                            }
                        }
                        else
                        {
                            // Send all files
                            foreach (Parameter p in _parameters)
                            {
                                string name = p.Name;
                                // The progress label adds the source extension when the source
                                // path has one.
                                Progress.SetPageIndex(Path.HasExtension(p.Path) ? $"{name}{Path.GetExtension(p.Path)}" : name, 0);
                                Progress.Notify(ProgressPhase.Created);

                                objectName = name;
                                // A name with invalid file name characters throws here; the outer
                                // catch turns it into the error message, so no later file is sent.
                                if (Path.GetInvalidFileNameChars().Any(c => objectName.Contains($"{c}")))
                                {
                                    throw new UserException(string.Format(Babl.GetString("InvalidFilename0"), objectName));
                                }

                                string tmpName = null;
                                try
                                {
                                    // File.Copy does not overwrite, so an existing target name or
                                    // any other copy failure makes the source path be sent
                                    // instead.
                                    tmpName = Path.Combine(Path.GetDirectoryName(p.Path), objectName);
                                    if (string.IsNullOrEmpty(Path.GetExtension(objectName)))
                                    {
                                        tmpName += Path.GetExtension(p.Path);
                                    }
                                    File.Copy(p.Path, tmpName);
                                }
                                catch
                                {
                                    tmpName = null;
                                }

                                // The format id is set again before each AddObject.
                                _output.SetParameter("option.formatId", settings.FormatId);

                                if (_output.AddObject((document ?? batch)?.IndexingType.Name, objectName, tmpName ?? p.Path))
                                {
                                    Stream.Global.Summary.CreatedFiles++;
                                    AppEvent appAddLocationEvent = new AppEvent("addLocation", settings);
                                    plugin.SendEvent(appAddLocationEvent);

                                    // For every connector but CMIS, FileNet and TorroVan the trace
                                    // file is read after each sent file to collect the URLs of the
                                    // created objects.
                                    if (!_target.Equals("drareno.cmis.dll", StringComparison.InvariantCultureIgnoreCase) &&
                                        !_target.Equals("drareno.filenet.dll", StringComparison.InvariantCultureIgnoreCase) &&
                                        !_target.Equals("drareno.torrovan.dll", StringComparison.InvariantCultureIgnoreCase))
                                    {
                                        // The whole trace file is read from the start after each
                                        // sent file. For each line, the text after the second '#'
                                        // is taken, spaces become %20, and only well-formed
                                        // absolute URIs are added to the summary.
                                        if (!string.IsNullOrEmpty(_trace))
                                        {
                                            StreamReader sr = null;
                                            try
                                            {
                                                sr = new StreamReader(_trace);
                                                while (sr.Peek() != -1)
                                                {
                                                    string info = sr.ReadLine();
                                                    if (info != null)
                                                    {
                                                        // Trace line: <date>\t<source>\t<id>\tDebug\t#<guid>#<url>#
                                                        int pos = info.IndexOf("#", StringComparison.Ordinal);
                                                        if (pos > -1)
                                                        {
                                                            pos = info.IndexOf("#", ++pos, StringComparison.Ordinal);
                                                            if (pos > -1)
                                                            {
                                                                string url = info.Substring(++pos);
                                                                url = url.Replace(" ", "%20");
                                                                if (Uri.IsWellFormedUriString(url, UriKind.Absolute))
                                                                {
                                                                    Stream.Global.Summary.AddCreatedUrl(url);
                                                                }
                                                            }
                                                        }
                                                    }
                                                }
                                            }
                                            catch
                                            {
                                                // Ignore format exceptions
                                            }

                                            // A read error ends the loop silently, and the reader
                                            // is closed afterwards if it was opened.
                                            sr?.Close();
                                        }
                                    }
                                }
                                else
                                {
                                    // The first failed AddObject stops the loop, and the output's
                                    // last error becomes the message.
                                    ErrorMessage error = _output.GetLastError();
                                    message = settings.GetErrorMessage(error);
                                    break;
                                }
                            }
                        }
                    }
                }
                catch (Exception ex)
                {
                    // Any exception in the whole send, including the UserException for invalid
                    // names, becomes the message text.
                    message = ex.ToString();
                    Log.TraceException(ex);
                }

                // Cleared on every path that passes the try, error or not, so a failed file is not
                // sent again by a later Copy.
                _parameters.Clear();

                if (!string.IsNullOrEmpty(message))
                {
                    // Manage errors :(
                    string destinationMessage = Babl.GetString("DestinationDiagnostic");
                    string more;
                    // The box, sharepoint and googledocs dlls get an extra diagnostic line; every
                    // other target gets none.
                    if (_target.Equals("drareno.box.dll", StringComparison.InvariantCultureIgnoreCase))
                    {
                        more = string.Format(destinationMessage, Babl.GetString("BoxDestination"));
                    }
                    else if (_target.Equals("drareno.sharepoint.dll", StringComparison.InvariantCultureIgnoreCase))
                    {
                        more = string.Format(destinationMessage, Babl.GetString("SharePointDestination"));
                    }
                    else if (_target.Equals("drareno.googledocs.dll", StringComparison.InvariantCultureIgnoreCase))
                    {
                        more = string.Format(destinationMessage, Babl.GetString("GoogleDriveDestination"));
                    }
                    else
                    {
                        more = null;
                    }
                    // Export flags of the current batch, the current document and _last are reset
                    // before the error is thrown.
                    ResetExportFlag();
                    throw new UserException(message, Babl.GetString("CannotSendFile"), more);
                }

                // Only reached when no error occurred.
                if (_trace != null)
                {
                    FileIO.TryDelete(_trace);
                }
            }

            /// <summary>
            /// Maps log level Normal to 1, High to 2 and any other level to 3 for the DrareNo trace
            /// log under TempDir\Logs, and resets the page, document and batch names and the cancel
            /// flag for a new run.
            /// </summary>
            public void Begin(Plugin plugin)
            {
                int level = Log.LogLevel == IPSxCore.LogLevel.Normal ? 1 : Log.LogLevel == IPSxCore.LogLevel.High ? 2 : 3;
                Logger.StartTracing(SystemVariables.ApplicationName, SourceLevels.All, Path.Combine(SystemVariables.TempDir, "Logs"), "DrareNo.log", "export", level);
                _btcName = "";
                _docName = "";
                _pagName = "";
                _pagSide = ImageSide.None;
                _cancelled = false;
            }

            /// <summary>
            /// Called for each stream step. In import mode it gives one downloaded file to the
            /// stream or stops the stream. In export mode it sends end and start signals when the
            /// batch, document or page changes, sends images directly for the BRAROZO dlls, and
            /// queues the OutImagePath file. On the last image, Push and Copy run.
            /// </summary>
            public void Run(Plugin plugin)
            {
                if (_cancelled)
                {
                    return;
                }

                ConnectorDrareNoSettings settings = (ConnectorDrareNoSettings)Settings;

                // A skipped stream step does nothing itself, but the last image still triggers
                // Push and Copy below.
                if (!Stream.IsSkipped())
                {
                    try
                    {
                        if (settings.Input) // Active import
                        {
                            string path = Download();
                            if (string.IsNullOrEmpty(path))
                            {
                                // No file left means the import is finished, so the stream is
                                // stopped.
                                Stream.Status = StreamContext.StatusStop;
                                return;
                            }

                            // Do not use local replace/local variables (see Source.DrareNo)
                            Stream.SetImage(path, false);
                            return;
                        }

                        // A copy of the global variables, extended below with batch and document
                        // fields for the Filename expression.
                        VariableCollection variables = new VariableCollection();
                        foreach (string key in Stream.Global.Variables.Keys)
                        {
                            variables[key] = Stream.Global.Variables[key];
                        }

                        Folder batch = GetCurrentBatch();
                        // A batch whose name differs from _btcName ends the previous batch, if
                        // there was one, and starts the new one.
                        if (batch != null && batch.Name != _btcName)
                        {
                            if (!string.IsNullOrEmpty(_btcName))
                            {
                                EndBatch(settings, plugin);
                            }

                            StartBatch(settings, plugin);

                            foreach (Field field in batch.Fields)
                            {
                                variables[$"{batch.Kind}.{field.Name}"] = field.Value;
                            }

                            variables["Batch.Name"] = batch.Name;
                        }

                        Folder middle = GetCurrentDocument();
                        // A page counts as built in when there is no current page or every child
                        // node of the page is deleted; built-in pages never raise page signals,
                        // and they can suppress document signals for BRAROZOJalnevo.
                        bool pageBuildIn = Stream.Global.Page == null || Stream.Global.Page.Node.Children.All(node => node.IsDeleted);
                        string target = settings.GetTarget(null); // it's necessary to get the configured dll

                        // For BRAROZOJalnevo with a built-in page, document signals are skipped so the
                        // attached image keeps its document.
                        if (middle != null && middle.Name != _docName)
                        {
                            // Attached image mode (Attachment DLL) has start documents reset in next plugins
                            // This problem is fixed checking if doc/pag raised in same attachment
                            if (!pageBuildIn ||
                                !target.Equals("DrareNo.BRAROZOJalnevo.dll", StringComparison.InvariantCultureIgnoreCase))
                            {
                                if (!string.IsNullOrEmpty(_docName))
                                {
                                    EndDocument(settings, plugin);
                                }

                                StartDocument(settings, plugin);

                                foreach (Field field in middle.Fields)
                                {
                                    variables[$"{middle.Kind}.{field.Name}"] = field.Value;
                                }

                                variables["Document.Name"] = middle.Name;
                            }
                        }

                        bool pageAttached = false;
                        if (Stream.Global.Page != null)
                        {
                            if (Stream.Global.Page.Guid.ToString() != _pagName)
                            {
                                // A new page is signalled only when it is the first page or has
                                // the same Side as the last signalled page. Example: after a front
                                // page, the back of the same sheet gets no signals; the next front
                                // page gets EndPage and StartPage.
                                bool preSide = string.IsNullOrEmpty(_pagName) || Stream.Global.Page.Node.Side == _pagSide;

                                if (!pageBuildIn && preSide)
                                {
                                    if (!string.IsNullOrEmpty(_pagName))
                                    {
                                        EndPage(settings, plugin);
                                    }

                                    StartPage(settings, plugin);
                                    _pagName = Stream.Global.Page.Guid.ToString();
                                    _pagSide = Stream.Global.Page.Node.Side;
                                }

                                // Only BRAROZOJalnevo uses attached images, and only for a page seen
                                // for the first time; for any other target this flag is always
                                // false.
                                pageAttached = target.Equals("DrareNo.BRAROZOJalnevo.dll", StringComparison.InvariantCultureIgnoreCase) &&
                                              Stream.Global.Page.IsAttached;
                            }
                        }

                        // BRAROZOJalnevo and BRAROZODocumentServer receive every image directly through
                        // AddObject here, and Copy skips the file transfer for both of them.
                        bool alter = target.Equals("DrareNo.BRAROZOJalnevo.dll", StringComparison.InvariantCultureIgnoreCase) ||
                                         target.Equals("DrareNo.BRAROZODocumentServer.dll", StringComparison.InvariantCultureIgnoreCase); // Always attached mode(!)

                        if (!string.IsNullOrEmpty(target) && alter)
                        {
                            Image image = Stream.Global.Image;
                            if (image != null && !image.Node.IsDeleted)
                            {
                                // The first letter is 'F' for a front image and 'R' for a back
                                // image, and the second is C, B or G for true color, bitonal or
                                // grayscale. Example: a grayscale back image gets 'RG'; any other
                                // image keeps 'FX'.
                                string mode = "FX"; // For ICR
                                string path = image.PathOnDisk;

                                if (image.Node.IsTrueColor)
                                {
                                    mode = image.Node.IsFront ? "FC" : "RC";
                                }
                                else if (image.Node.IsBitonal)
                                {
                                    mode = image.Node.IsFront ? "FB" : "RB";
                                }
                                else if (image.Node.IsGrayscale)
                                {
                                    mode = image.Node.IsFront ? "FG" : "RG";
                                }

                                // The image path is sent as 'AttachedImage' or 'Image' depending
                                // on pageAttached.
                                if (!_output.AddObject(mode, pageAttached ? "AttachedImage" : "Image", path))
                                {
                                    if (target.Equals("drareno.irisxtract.dll", StringComparison.InvariantCultureIgnoreCase))
                                    {
                                        ErrorMessage error = _output.GetLastError();
                                        // Only these two messages from the last error are mapped
                                        // to an invalid path message; every other failure on
                                        // BRAROZOJalnevo is reported as an existing file.
                                        if (error.Message.StartsWith("System.IO.DirectoryNotFoundException") ||
                                            error.Message.StartsWith("System.ArgumentException: Illegal characters in path"))
                                        {
                                            throw new UserException(Babl.GetString("InvalidPath"));
                                        }

                                        throw new UserException(Babl.GetString("FileExists"));
                                    }
                                    // For other targets a failure throws only when the last error
                                    // is error-level.
                                    SendException(_output.GetLastError(), "AddObject Error");
                                }
                            }
                        }

                        // EliminateCounter is true only while fewer than two documents exist and
                        // the single-document option is set; Push and the renaming below read it.
                        settings.EliminateCounter = Stream.DocumentCount < 2 && settings.EliminateCounterForSingleDocument;

                        // Filename
                        if (Stream.Global.Variables.ContainsKey("OutImagePath"))
                        {
                            string path = Stream.Global.Variables["OutImagePath"] as string;
                            if (!CheckPath(path, settings))
                            {
                                path = null;
                            }

                            if (!string.IsNullOrEmpty(path))
                            {
                                // The default name is the image file name without its extension,
                                // unless the Filename expression gives one; an empty expression
                                // result skips the image.
                                string fileName = Path.GetFileNameWithoutExtension(path);
                                if (settings.Filename != null && !settings.Filename.HasError && !string.IsNullOrEmpty(settings.Filename.Expression))
                                {
                                    fileName = settings.Filename.Evaluate(variables, false) as string;
                                    if (string.IsNullOrEmpty(fileName))
                                    {
                                        return;
                                    }
                                }

                                // ImageMode uses the current document; otherwise the pending
                                // document is used.
                                middle = settings.ImageMode ? Stream.Global.Document : Stream.Global.PendingDocument;
                                // Force name when is component and no custom output name defined
                                if (middle != null && !middle.Node.HasFixedName() && settings.EliminateCounter)
                                {
                                    string docName = middle.Name;
                                    // Example: with Delimiter '_', document 'Invoice_0002' and
                                    // file name 'Scan_0005', the document part 'Invoice' replaces
                                    // the file's part before its last '_', giving 'Invoice_0005'.
                                    int pos = docName.LastIndexOf(settings.Delimiter, StringComparison.Ordinal);
                                    if (pos > 0)
                                    {
                                        docName = docName.Substring(0, pos);

                                        pos = fileName.LastIndexOf(settings.Delimiter, StringComparison.Ordinal);
                                        if (pos > 0)
                                        {
                                            fileName = $"{docName}{fileName.Substring(pos)}";
                                        }
                                    }
                                }

                                // Push later replaces these image entries with the document file
                                // whenever it finds a valid output path.
                                _parameters.Add(new Parameter(fileName, path));
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        // Tracing stops and the export is reset before HandleException decides
                        // whether to rethrow.
                        Logger.StopTracing(SystemVariables.ApplicationName);
                        Stream.Global.ResetExport();
                        HandleException(plugin, ex);
                    }
                }

                // Push and Copy run only on the last image and only when the run is not cancelled.
                if (!Stream.IsLastImage() || _cancelled)
                {
                    return;
                }

                Push(settings);
                Copy(settings, plugin);
            }

            /// <summary>
            /// In import mode, service runs move the .tmp diff over the .dif, so the next run diffs
            /// from this point. In export mode it runs a final Push and Copy, closes the document
            /// and batch, disconnects, and releases the output for the ODBC dll. Cancelled runs
            /// only disconnect and stop tracing.
            /// </summary>
            public void End(Plugin plugin)
            {
                ConnectorDrareNoSettings settings = (ConnectorDrareNoSettings)Settings;

                if (_cancelled)
                {
                    settings.Disconnect();
                    Logger.StopTracing(SystemVariables.ApplicationName);
                    return;
                }

                try
                {
                    if (settings.Input) // Active import
                    {
                        if (SystemVariables.IsService)
                        {
                            string spath = GetDiffPath(); // Always *.dif
                            string npath = $"{spath}.tmp";
                            if (!File.Exists(npath))
                            {
                                // No .tmp means no diff ran in this context, so the stored .dif is
                                // kept as it is.
                                return;
                            }
                            if (File.Exists(spath))
                            {
                                // The old .dif is deleted first because File.Move fails when the
                                // destination file already exists.
                                File.Delete(spath);
                            }
                            File.Move(npath, spath);
                        }
                        return;
                    }

                    Push(settings);
                    Copy(settings, plugin);
                    EndDocument(settings, plugin);
                    EndBatch(settings, plugin);
                    settings.Disconnect();

                    if (settings.GetTarget(null).Equals("DrareNo.ODBC.dll", StringComparison.InvariantCultureIgnoreCase))
                    {
                        _output.Release();
                    }
                }
                catch (Exception ex)
                {
                    Stream.Global.ResetExport();
                    HandleException(plugin, ex);
                }
                finally
                {
                    // Remove trace :(
                    Logger.StopTracing(SystemVariables.ApplicationName);
                }
            }

            public void Abort(Plugin plugin)
            {
                _cancelled = true;
            }

            /// <summary>
            /// Throws a UserException '&lt;message&gt; (&lt;code&gt;)' only for an error that is
            /// not Ok and is error-level; the error's own message wins over the fallback text.
            /// Example: code 5 with an empty message and fallback 'Diff Error' gives 'Diff Error
            /// (5)'.
            /// </summary>
            private void SendException(ErrorMessage err, string message)
            {
                if (err.Code == ErrorCode.Ok || err.Level != ErrorLevel.Error)
                {
                    return;
                }

                string errorMessage = message;
                if (!string.IsNullOrEmpty(err.Message))
                {
                    errorMessage = err.Message;
                }
                throw new UserException($"{errorMessage} ({(int)err.Code})");
            }

            /// <summary>
            /// Logs the exception, cancels this context and lowers DestinationsCount. While other
            /// destinations remain, a showCancel event asks the user; a true Result throws
            /// IgnoreException, otherwise the error is dropped and the other destinations go on.
            /// Example: with a count of 3 the first failure leaves 2 and asks; with 1 it drops to
            /// 0, resets export flags and rethrows.
            /// </summary>
            private void HandleException(Plugin plugin, Exception ex)
            {
                Log.TraceException(ex);
                _cancelled = true;

                Stream.Global.Summary.DestinationsCount--;
                if (Stream.Global.Summary.DestinationsCount > 0)
                {
                    // An IgnoreException is shown to the user as a user-cancelled UserException
                    // rather than as itself.
                    AppEvent appShowCancelEvent = new AppEvent("showCancel", this) { Exception = ex is IgnoreException ? new UserException(Babl.GetString("UserCancelled")) : ex };
                    plugin.SendEvent(appShowCancelEvent);
                    if ((appShowCancelEvent.Result is bool) && (bool)appShowCancelEvent.Result)
                    {
                        throw new IgnoreException(Babl.GetString("UserCancelled"));
                    }

                    return;
                }
                ResetExportFlag();
                throw ex;
            }

            private void ResetExportFlag()
            {
                // The batch and the parent of _last are reset without their children; the current
                // document and _last are reset recursively.
                ResetExportFlag(GetCurrentBatch(), false);
                ResetExportFlag(GetCurrentDocument());
                if (_last != null)
                {
                    if (_last.Parent != null)
                    {
                        ResetExportFlag(_last.Parent, false);
                    }
                    ResetExportFlag(_last);
                }
            }

            /// <summary>
            /// A null item or node is ignored, so callers can pass the result of GetCurrentBatch or
            /// GetCurrentDocument directly.
            /// </summary>
            private static void ResetExportFlag(Item item, bool recursive = true)
            {
                if (item == null)
                {
                    return;
                }

                ResetExportFlag(item.Node, recursive);
            }

            private static void ResetExportFlag(IPSxCore.Node node, bool recursive = true)
            {
                node?.ResetExportFlag(recursive);
            }

            #endregion
        }

        #endregion
    }
}
