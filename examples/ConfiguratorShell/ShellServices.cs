// The shell's services that the views depend on: trace, message box, status, image and document info.
using System;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Windows.Forms;
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews.BusinessEntities;
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews.Services;
using Zendelor.XClassify.Configurator.Infrastructure.Interface.BusinessEntities;
using Zendelor.XClassify.Configurator.Infrastructure.Interface.Services;
using System.Collections.Generic;

namespace ConfiguratorShell
{
    /// <summary>
    /// Trace lines go to standard error, each written as event type, prefix, source and message.
    /// </summary>
    public class ShellTraceService : ITraceService
    {
        private readonly string _prefix;
        public ShellTraceService(string prefix = "") { _prefix = prefix; }
        /// <summary>
        /// Read once, when the type is initialised, and shared by every instance including
        /// children; only the exact value "1" turns verbose output on.
        /// </summary>
        public static bool Verbose = Environment.GetEnvironmentVariable("SHELL_TRACE") == "1";
        /// <summary>
        /// The child's prefix is built from the switch name and title alone, not from this
        /// instance's prefix; it is joined to the source with no separator, so prefix "A:B" and
        /// source "X" print as "A:BX".
        /// </summary>
        public ITraceService CreateChild(string switchName, string title) => new ShellTraceService(switchName + ":" + title);
        public void trace(string source) => trace(source, TraceEventType.Verbose, "");
        public void trace(string source, string message) => trace(source, TraceEventType.Verbose, message);
        /// <summary>
        /// string.Format throws a FormatException when the format refers to more arguments than
        /// were given.
        /// </summary>
        public void trace(string source, string format, params object[] args) => trace(source, TraceEventType.Verbose, string.Format(format, args));
        public void trace(string source, TraceEventType eventType, string message)
        {
            // TraceEventType values grow with verbosity (Critical 1, Error 2, Warning 4,
            // Information 8, Verbose 16), so critical, error and warning lines always print, while
            // information and verbose lines print only with SHELL_TRACE=1; the shorter overloads
            // use Verbose.
            if (Verbose || eventType <= TraceEventType.Warning) Console.Error.WriteLine(eventType + " " + _prefix + source + " " + message);
        }
        public void trace(string source, TraceEventType eventType, string format, params object[] args) => trace(source, eventType, string.Format(format, args));
    }

    /// <summary>Messages go to the console (the shell runs unattended); every question is answered OK.</summary>
    public class ShellMessageBoxService : IMessageBoxService
    {
        /// <summary>
        /// Records the text of every message that passes through the two-argument Show, exception
        /// texts included; Show(IMessageBoxInfo) records nothing.
        /// </summary>
        public readonly List<string> Messages = new List<string>();
        public DialogResult Show(string text) => Show(text, "");
        /// <summary>
        /// A caller that waits for Yes or No receives OK and so matches neither.
        /// </summary>
        public DialogResult Show(string text, string caption) { Messages.Add(text); Console.WriteLine("[" + caption + "] " + text); return DialogResult.OK; }
        public DialogResult Show(string text, string caption, MessageBoxButtons buttons) => Show(text, caption);
        public DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon) => Show(text, caption);
        public DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton) => Show(text, caption);
        public DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon, MessageBoxDefaultButton defaultButton, MessageBoxOptions options) => Show(text, caption);
        public DialogResult Show(IMessageBoxInfo info) => DialogResult.OK;
        public DialogResult ShowException(Exception ex) => ShowException(ex, "Error");
        /// <summary>
        /// ex.ToString() includes the stack trace and any inner exceptions.
        /// </summary>
        public DialogResult ShowException(Exception ex, string caption) => Show(ex.ToString(), caption);
        public DialogResult ShowException(Exception ex, string caption, MessageBoxButtons buttons) => ShowException(ex, caption);
        /// <summary>
        /// The cursor is only remembered here, nothing on screen changes.
        /// </summary>
        public void SetCursor(Cursor cursor) => CurrentCursor = cursor;
        public Cursor CurrentCursor { get; private set; } = Cursors.Default;
        /// <summary>
        /// Returns null; a using statement over a null value is allowed, so callers that wrap work
        /// in using still run.
        /// </summary>
        public DisposableCursor SetWaitCursor() => null;
        public DisposableCursor SetWaitCursor(string message) => null;
        public string InputBox(string prompt, string title) => "";
        /// <summary>
        /// The prompt is ignored and the default comes back unchanged; the overload without a
        /// default returns an empty string.
        /// </summary>
        public string InputBox(string prompt, string title, string defaultResponse) => defaultResponse;
        public string InputBox(string prompt, string title, string defaultResponse, int x, int y) => defaultResponse;
        public IMessageBoxInfo CreateMessageBoxInfo(MessageBoxButtons buttons, MessageBoxIcon icon) => null;
    }

    public class ShellStatusReportService : IStatusReportService
    {
        /// <summary>
        /// Holds only the latest status message; SetShellTitle overwrites it as well.
        /// </summary>
        public string LastMessage;
        public void SetStatusMessage(string message) => LastMessage = message;
        public void SetStatusMessage(string source, string message) => LastMessage = source + ": " + message;
        public void SetStatusMessage(string source, string format, params object[] args) => SetStatusMessage(source, string.Format(format, args));
        /// <summary>
        /// Progress updates are discarded.
        /// </summary>
        public void SetProgressValue(string progressBarName, string tooltipText, int value) { }
        public void SetShellTitle(string title) => LastMessage = title;
    }

    /// <summary>Pages of multi-page TIFF files, read through System.Drawing.</summary>
    public class ShellImageInfoService : IImageInfoService
    {
        /// <summary>
        /// Opens the file, selects the zero-based page and runs f on it; the image is disposed once
        /// f returns, so f must copy anything it keeps, as ExtractPage and GetPageData do.
        /// </summary>
        static T WithPage<T>(string path, int page, Func<Image, T> f)
        {
            using (var img = Image.FromFile(path))
            {
                img.SelectActiveFrame(FrameDimension.Page, page);
                return f(img);
            }
        }
        public int GetPageCount(string filePath) { using (var img = Image.FromFile(filePath)) return img.GetFrameCount(FrameDimension.Page); }
        public int GetPageWidth(string filePath, int pageIndex) => WithPage(filePath, pageIndex, i => i.Width);
        public int GetPageHeight(string filePath, int pageIndex) => WithPage(filePath, pageIndex, i => i.Height);
        public long ExtractPage(string filePath, int pageIndex, string dstFilePath)
        {
            // new Bitmap(i) copies only the active frame, so the saved TIFF holds that single
            // page; the returned 0 only fits Func.
            WithPage(filePath, pageIndex, i => { using (var b = new Bitmap(i)) b.Save(dstFilePath, ImageFormat.Tiff); return 0; });
            // Returns the size in bytes of the file just written.
            return new FileInfo(dstFilePath).Length;
        }
        public byte[] GetPageData(string filePath, int pageIndex)
            => WithPage(filePath, pageIndex, i => { using (var ms = new MemoryStream()) using (var b = new Bitmap(i)) { b.Save(ms, ImageFormat.Tiff); return ms.ToArray(); } });
        /// <summary>
        /// Validates by opening the file and counting its pages; an unreadable file throws, and the
        /// count is discarded.
        /// </summary>
        public void CheckImage(string filePath) => GetPageCount(filePath);
    }

    /// <summary>A document's free text is the .dft file beside its image; the shell keeps no XToken lists.</summary>
    public class ShellDocumentInfoService : IDocumentInfoService
    {
        public bool FreeTextAvailable(IViewableDocument doc) => File.Exists(GetDFTFilePath(doc));
        /// <summary>
        /// ChangeExtension replaces the image's extension, so "scan.tif" gives "scan.dft" in the
        /// same folder.
        /// </summary>
        public string GetDFTFilePath(IViewableDocument doc) => Path.ChangeExtension(doc.AbsoluteImagePath, ".dft");
        public bool TokenListAvailable(IViewableDocument doc, int tokenTypeId) => false;
        /// <summary>
        /// Returns a new empty list on each call, matching TokenListAvailable, which is always
        /// false.
        /// </summary>
        public List<TokenHitInfo> GetTokenList(IViewableDocument document, int tokenTypeId) => new List<TokenHitInfo>();
    }

    public class ViewableDocument : IViewableDocument
    {
        /// <summary>
        /// The name is the file name without its extension; Key is the path exactly as given, so
        /// two spellings of one file give two keys.
        /// </summary>
        public ViewableDocument(string imagePath) { AbsoluteImagePath = imagePath; Name = Path.GetFileNameWithoutExtension(imagePath); }
        public string Name { get; set; }
        public string AbsoluteImagePath { get; }
        public string Key => AbsoluteImagePath;
    }
}
