// Stand-in for the capture engine's fingerprint interop (Zendelor.DFingerprint.Interop): a page's layout fingerprint (its text
// lines with their boxes), collections of them, read from and written to buffers, files and folders, and the matcher that
// compares a page with reference fingerprints by the text lines they share.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

namespace Zendelor.DFingerprint.Interop
{
    public interface Fingerprint
    {
        object LoadFromFile(string sFileName);
        void SaveToFile(string sFileName);
        object ConvertToBuffer();
        void CreateFromBuffer(object vtFingerprint);
    }

    /// <summary>A page's text lines (normalised text and box). The buffer holds "FPR1", the line count, then text, left, top, right, bottom per line.</summary>
    public class FingerprintClass : Fingerprint
    {
        internal class TextLine { public string Text = ""; public int Left, Top, Right, Bottom; }
        private const int Magic = 0x31525046; // "FPR1"
        internal readonly List<TextLine> lines = new List<TextLine>();

        public int LineCount { get { return lines.Count; } }
        /// <summary>Adds a text line of the page (the engine's recogniser does this when it makes a page's fingerprint).</summary>
        public void AddTextLine(string text, int left, int top, int right, int bottom)
        {
            string t = Normalise(text);
            if (t.Length > 0) lines.Add(new TextLine { Text = t, Left = left, Top = top, Right = right, Bottom = bottom });
        }
        internal static string Normalise(string text) { return string.Join(" ", (text ?? "").Split((char[])null, StringSplitOptions.RemoveEmptyEntries)).ToUpperInvariant(); }

        /// <summary>Reads a fingerprint file; true when it was read.</summary>
        public object LoadFromFile(string sFileName)
        {
            CreateFromBuffer(File.ReadAllBytes(sFileName));
            return true;
        }
        public void SaveToFile(string sFileName) { File.WriteAllBytes(sFileName, (byte[])ConvertToBuffer()); }
        public object ConvertToBuffer()
        {
            var ms = new MemoryStream();
            using (var w = new BinaryWriter(ms, Encoding.UTF8))
            {
                w.Write(Magic); w.Write(lines.Count);
                foreach (var l in lines) { w.Write(l.Text); w.Write(l.Left); w.Write(l.Top); w.Write(l.Right); w.Write(l.Bottom); }
            }
            return ms.ToArray();
        }
        /// <summary>Takes the lines from a buffer; null (a page without fingerprint) gives an empty fingerprint.</summary>
        public void CreateFromBuffer(object vtFingerprint)
        {
            lines.Clear();
            if (vtFingerprint == null || vtFingerprint is DBNull) return;
            var bytes = vtFingerprint as byte[];
            if (bytes == null) throw new ArgumentException("A fingerprint buffer is a byte array");
            if (bytes.Length == 0) return;
            using (var r = new BinaryReader(new MemoryStream(bytes), Encoding.UTF8))
            {
                if (bytes.Length < 8 || r.ReadInt32() != Magic) throw new InvalidDataException("Not a fingerprint buffer");
                int n = r.ReadInt32();
                for (int i = 0; i < n; i++) lines.Add(new TextLine { Text = r.ReadString(), Left = r.ReadInt32(), Top = r.ReadInt32(), Right = r.ReadInt32(), Bottom = r.ReadInt32() });
            }
        }

        /// <summary>A fingerprint object, buffer or null as a FingerprintClass.</summary>
        internal static FingerprintClass Of(object fingerprint)
        {
            var fc = fingerprint as FingerprintClass;
            if (fc != null) return fc;
            fc = new FingerprintClass();
            var f = fingerprint as Fingerprint;
            fc.CreateFromBuffer(f != null ? f.ConvertToBuffer() : fingerprint);
            return fc;
        }
    }

    public interface Fingerprints : IEnumerable
    {
        Fingerprint this[int Index] { get; }
        int Count { get; }
        new IEnumerator GetEnumerator();
        void Clear();
        void Remove(int lIndex);
        Fingerprint CreateAtEnd();
        void LoadFromFolder(string sFolderName, string sFingerprintFileExtension);
        void SaveToFolder(string sFolderName, string sFingerprintFileExtension);
    }

    public class FingerprintsClass : Fingerprints
    {
        internal readonly List<Fingerprint> items = new List<Fingerprint>();
        public Fingerprint this[int Index] { get { return items[Index]; } }
        public int Count { get { return items.Count; } }
        public IEnumerator GetEnumerator() { return items.ToList().GetEnumerator(); }
        public void Clear() { items.Clear(); }
        public void Remove(int lIndex) { items.RemoveAt(lIndex); }
        public Fingerprint CreateAtEnd() { var f = new FingerprintClass(); items.Add(f); return f; }
        private static string Pattern(string ext) { return "*." + (ext ?? "").TrimStart('*', '.'); }
        /// <summary>Adds the fingerprint files of a folder, in the order of their names.</summary>
        public void LoadFromFolder(string sFolderName, string sFingerprintFileExtension)
        {
            foreach (var file in Directory.GetFiles(sFolderName, Pattern(sFingerprintFileExtension)).OrderBy(f => f, StringComparer.OrdinalIgnoreCase))
                CreateAtEnd().LoadFromFile(file);
        }
        /// <summary>Writes the fingerprints as 0.ext, 1.ext, ... (their index) into a folder.</summary>
        public void SaveToFolder(string sFolderName, string sFingerprintFileExtension)
        {
            Directory.CreateDirectory(sFolderName);
            for (int i = 0; i < items.Count; i++) items[i].SaveToFile(Path.Combine(sFolderName, i.ToString("D6") + Pattern(sFingerprintFileExtension).Substring(1)));
        }
    }

    public interface FingerprintMatchResult
    {
        int FingerprintID { get; set; }
        int MatchedTextLineCount { get; set; }
        double MatchConfidence { get; set; }
        int InputTextLineCount { get; set; }
        int ReferenceTextLineCount { get; set; }
    }

    /// <summary>How well a page matched one reference: FingerprintID is the reference's position, MatchConfidence a percentage.</summary>
    public class FingerprintMatchResultClass : FingerprintMatchResult
    {
        public int FingerprintID { get; set; }
        public int MatchedTextLineCount { get; set; }
        public double MatchConfidence { get; set; }
        public int InputTextLineCount { get; set; }
        public int ReferenceTextLineCount { get; set; }
    }

    public interface FingerprintMatchResults : IEnumerable
    {
        FingerprintMatchResult this[int Index] { get; }
        int Count { get; }
        new IEnumerator GetEnumerator();
        void Clear();
        void Remove(int lIndex);
    }

    public class FingerprintMatchResultsClass : FingerprintMatchResults
    {
        internal readonly List<FingerprintMatchResult> items = new List<FingerprintMatchResult>();
        public FingerprintMatchResult this[int Index] { get { return items[Index]; } }
        public int Count { get { return items.Count; } }
        public IEnumerator GetEnumerator() { return items.ToList().GetEnumerator(); }
        public void Clear() { items.Clear(); }
        public void Remove(int lIndex) { items.RemoveAt(lIndex); }
    }

    public interface FingerprintMatch
    {
        void Initialise(object Controller);
        void SetFingerprintCollection(Fingerprints pIFingerprints);
        FingerprintMatchResults MatchFingerprint(Fingerprint pIFingerprint);
        int MatchInCollection(Fingerprint pIFingerprint, Fingerprints pIFingerprints);
        FingerprintMatchResults MatchInCollectionExpert(Fingerprint pIFingerprint, Fingerprints pIFingerprints);
        int MatchInArray(object vtFingerprint, object vtFingerprintArray);
        object MatchInArrayExpert(object vtFingerprint, object vtFingerprintArray);
    }

    /// <summary>Compares a page's fingerprint with references. A page line matches a reference line of the same text (each
    /// reference line used once) whose top lies within a tenth of the reference page's height; the confidence is
    /// 200 * matched / (page lines + reference lines). The plain matches give the best reference of at least MinConfidence, else -1.</summary>
    public class FingerprintMatchClass : FingerprintMatch
    {
        public const double MinConfidence = 80;
        private Fingerprints collection = new FingerprintsClass();
        public object Controller { get; private set; }

        public void Initialise(object Controller) { this.Controller = Controller; }
        public void SetFingerprintCollection(Fingerprints pIFingerprints) { collection = pIFingerprints ?? new FingerprintsClass(); }

        internal static FingerprintMatchResult Compare(FingerprintClass input, FingerprintClass reference, int id)
        {
            int height = reference.lines.Count == 0 ? 0 : reference.lines.Max(l => l.Bottom);
            int tolerance = Math.Max(height / 10, 1);
            var free = reference.lines.ToList();
            int matched = 0;
            foreach (var line in input.lines)
            {
                var hit = free.Where(r => r.Text == line.Text && Math.Abs(r.Top - line.Top) <= tolerance).OrderBy(r => Math.Abs(r.Top - line.Top)).FirstOrDefault();
                if (hit == null) continue;
                free.Remove(hit); matched++;
            }
            int total = input.lines.Count + reference.lines.Count;
            return new FingerprintMatchResultClass
            {
                FingerprintID = id, MatchedTextLineCount = matched, InputTextLineCount = input.lines.Count,
                ReferenceTextLineCount = reference.lines.Count, MatchConfidence = total == 0 ? 0 : 200.0 * matched / total,
            };
        }
        private static FingerprintMatchResultsClass Expert(object input, IEnumerable references)
        {
            var fp = FingerprintClass.Of(input);
            var results = new FingerprintMatchResultsClass();
            int id = 0;
            foreach (var r in references) results.items.Add(Compare(fp, FingerprintClass.Of(r), id++));
            return results;
        }
        private static int Best(FingerprintMatchResultsClass results)
        {
            var best = results.items.Where(r => r.MatchConfidence >= MinConfidence).OrderByDescending(r => r.MatchConfidence).FirstOrDefault();
            return best == null ? -1 : best.FingerprintID;
        }
        private static IEnumerable Array(object vtFingerprintArray)
        {
            if (vtFingerprintArray == null) return new object[0];
            var a = vtFingerprintArray as IEnumerable;
            if (a == null || vtFingerprintArray is byte[]) throw new ArgumentException("Expected an array of fingerprints");
            return a;
        }

        public FingerprintMatchResults MatchFingerprint(Fingerprint pIFingerprint) { return Expert(pIFingerprint, collection); }
        public int MatchInCollection(Fingerprint pIFingerprint, Fingerprints pIFingerprints) { return Best(Expert(pIFingerprint, (IEnumerable)pIFingerprints ?? new object[0])); }
        public FingerprintMatchResults MatchInCollectionExpert(Fingerprint pIFingerprint, Fingerprints pIFingerprints) { return Expert(pIFingerprint, (IEnumerable)pIFingerprints ?? new object[0]); }
        /// <summary>Index of the best matching fingerprint (object or buffer) of the array, -1 if none reaches MinConfidence.</summary>
        public int MatchInArray(object vtFingerprint, object vtFingerprintArray) { return Best(Expert(vtFingerprint, Array(vtFingerprintArray))); }
        /// <summary>One FingerprintMatchResult per array element, in the array's order.</summary>
        public object MatchInArrayExpert(object vtFingerprint, object vtFingerprintArray) { return Expert(vtFingerprint, Array(vtFingerprintArray)).items.Cast<object>().ToArray(); }
    }
}
