// Stand-in for the capture engine's recognised-text interop (Zendelor.DRecoResult.Interop): pages of recognition results
// (words with boxes, grouped into lines), kept in memory and read from and written to a binary buffer in the text
// engine's page format (stubs/TextEngine), the one the CAT library's free text (.dft) uses.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using Zendelor.LibDGraph2.Interop;

namespace Zendelor.DRecoResult.Interop
{
    public enum EOptimizeMethod { optNone = 0, ctOptimizeBest = 1, csOptimizeConText = 2 }
    public enum EWordProcessMethod { ctProcessDefault = 0, csWordProcessFirst = 1, wpmReplaceChars = 2 }
    public enum EReadPageMode { rpmFreeText = 0, csLoadProcessed = 1 }

    public interface IBox
    {
        int GetLeft(); int GetTop(); int GetRight(); int GetBottom(); int GetWidth(); int GetHeight();
        void Init(int left, int top, int right, int bottom);
    }
    /// <summary>Callers write new Box(); the compiler makes a BoxClass for it.</summary>
    [ComImport, Guid("6A3C2D10-5B7E-4C61-9D52-0F3E8A1B7C01"), CoClass(typeof(BoxClass))]
    public interface Box : IBox { }

    /// <summary>A word's or line's rectangle in pixels.</summary>
    public class BoxClass : Box
    {
        private int left, top, right, bottom;
        public BoxClass() { }
        public BoxClass(int left, int top, int right, int bottom) { Init(left, top, right, bottom); }
        public int GetLeft() { return left; }
        public int GetTop() { return top; }
        public int GetRight() { return right; }
        public int GetBottom() { return bottom; }
        public int GetWidth() { return right - left; }
        public int GetHeight() { return bottom - top; }
        public void Init(int left, int top, int right, int bottom) { this.left = left; this.top = top; this.right = right; this.bottom = bottom; }
    }

    /// <summary>A recognised text with its place (page, line) and box.</summary>
    public interface ITxtBox
    {
        Box Box { get; }
        string String { get; }
        string InternalFormat { get; }
        int Page { get; }
        int Line { get; }
        double Probability { get; }
    }

    public interface IPages
    {
        void Clear();
        int GetPageCount();
        int GetPageWidth(int page);
        int GetPageHeight(int page);
        int GetPageResolutionX(int page);
        int GetPageResolutionY(int page);
        float GetPageRotation(int page);
        int GetRecoCount(int page);
        string GetRecoName(int page, int reco);
        int GetRecoIndex(int page, string name);
        object[] GetRecoDispNames(int page, int reco);
        int GetLineCount(int page, int reco);
        object[] GetLine(int page, int reco, int line);
        Box GetLineBox(int page, int reco, int line);
        object[] GetLinesInRange(int page, int reco, int top, int bottom);
        Box GetWordBox(int page, int reco, int word);
        string GetWordText(int page, int reco, int word, int alternative);
        object[] GetWordsInBox(int page, int reco, int left, int top, int right, int bottom);
        object[] GetTouchingWords(int page, int reco, int left, int top, int right, int bottom);
        int OptimizeReco(int page, int reco, string name, EOptimizeMethod method);
        string ProcessWord(int page, int reco, int word, EWordProcessMethod method);
        int RecoUsrTagCount(int page, int reco);
        string RecoUsrTagName(int page, int reco, int index);
        string RecoUsrTagValue(int page, int reco, string name);
        void SetRejectChar(int rejectChar);
        string GetCatVersion();
        void ReadBinaryBuffer(ref byte[] buffer);
        void AppendBinaryBuffer(ref byte[] buffer);
        byte[] WriteBinaryBuffer();
        void ReadBinaryFile(string fileName);
        void ReadPageBuffer(ref byte[] buffer, EReadPageMode mode = EReadPageMode.rpmFreeText);
        void ReadPageFile(string fileName, EReadPageMode mode = EReadPageMode.rpmFreeText);
        Finder GetFinderObj(int page, int reco);
        Finder GetRecoTextFinderObj(int reco);
        Finder GetTextFinderByDispName(string dispName);
    }
    /// <summary>Callers write new Pages(); the compiler makes a PagesClass for it.</summary>
    [ComImport, Guid("6A3C2D10-5B7E-4C61-9D52-0F3E8A1B7C02"), CoClass(typeof(PagesClass))]
    public interface Pages : IPages { }

    public class PagesClass : Pages
    {
        internal class Word { public string Text = ""; public int Line; public int L, T, R, B; }
        internal class Reco { public string Name = ""; public List<string> DispNames = new List<string>(); public List<KeyValuePair<string, string>> Tags = new List<KeyValuePair<string, string>>(); public List<Word> Words = new List<Word>(); }
        internal class Page { public int Width, Height, ResX, ResY; public float Rotation; public List<Reco> Recos = new List<Reco>(); }

        internal readonly List<Page> pages = new List<Page>();
        private char rejectChar = '~';

        // ---- filling (the engine's recogniser does this; kept small)
        /// <summary>Adds a page and returns its index.</summary>
        public int AddPage(int width, int height, int resolutionX, int resolutionY) { pages.Add(new Page { Width = width, Height = height, ResX = resolutionX, ResY = resolutionY }); return pages.Count - 1; }
        /// <summary>Adds a recognition result to a page and returns its index.</summary>
        public int AddReco(int page, string name) { pages[page].Recos.Add(new Reco { Name = name, DispNames = { name } }); return pages[page].Recos.Count - 1; }
        /// <summary>Adds a word on a line and returns its index.</summary>
        public int AddWord(int page, int reco, string text, int line, int left, int top, int right, int bottom)
        {
            var r = pages[page].Recos[reco];
            r.Words.Add(new Word { Text = text, Line = line, L = left, T = top, R = right, B = bottom });
            return r.Words.Count - 1;
        }
        public void SetRecoUsrTag(int page, int reco, string name, string value)
        {
            var tags = pages[page].Recos[reco].Tags; int i = tags.FindIndex(t => t.Key == name);
            if (i >= 0) tags[i] = new KeyValuePair<string, string>(name, value); else tags.Add(new KeyValuePair<string, string>(name, value));
        }

        internal Reco R(int page, int reco) { return pages[page].Recos[reco]; }
        private static Box BoxOf(IEnumerable<Word> words)
        {
            var w = words.ToList();
            return w.Count == 0 ? new BoxClass() : new BoxClass(w.Min(x => x.L), w.Min(x => x.T), w.Max(x => x.R), w.Max(x => x.B));
        }
        private IEnumerable<int> LineWords(Reco r, int line) { return Enumerable.Range(0, r.Words.Count).Where(i => r.Words[i].Line == line); }

        public void Clear() { pages.Clear(); }
        public int GetPageCount() { return pages.Count; }
        public int GetPageWidth(int page) { return pages[page].Width; }
        public int GetPageHeight(int page) { return pages[page].Height; }
        public int GetPageResolutionX(int page) { return pages[page].ResX; }
        public int GetPageResolutionY(int page) { return pages[page].ResY; }
        public float GetPageRotation(int page) { return pages[page].Rotation; }
        public int GetRecoCount(int page) { return pages[page].Recos.Count; }
        public string GetRecoName(int page, int reco) { return R(page, reco).Name; }
        public int GetRecoIndex(int page, string name) { return pages[page].Recos.FindIndex(r => string.Equals(r.Name, name, StringComparison.OrdinalIgnoreCase)); }
        public object[] GetRecoDispNames(int page, int reco) { return R(page, reco).DispNames.Cast<object>().ToArray(); }
        public int GetLineCount(int page, int reco) { var w = R(page, reco).Words; return w.Count == 0 ? 0 : w.Max(x => x.Line) + 1; }
        public object[] GetLine(int page, int reco, int line) { return LineWords(R(page, reco), line).Cast<object>().ToArray(); }
        public Box GetLineBox(int page, int reco, int line) { var r = R(page, reco); return BoxOf(LineWords(r, line).Select(i => r.Words[i])); }
        /// <summary>Lines that overlap the band from top to bottom.</summary>
        public object[] GetLinesInRange(int page, int reco, int top, int bottom)
        {
            var r = R(page, reco);
            return Enumerable.Range(0, GetLineCount(page, reco)).Where(l => { var b = GetLineBox(page, reco, l); return b.GetBottom() >= top && b.GetTop() <= bottom && b.GetWidth() > 0; }).Cast<object>().ToArray();
        }
        public Box GetWordBox(int page, int reco, int word) { var w = R(page, reco).Words[word]; return new BoxClass(w.L, w.T, w.R, w.B); }
        public string GetWordText(int page, int reco, int word, int alternative) { return R(page, reco).Words[word].Text; }
        /// <summary>Words whose box lies inside the given rectangle.</summary>
        public object[] GetWordsInBox(int page, int reco, int left, int top, int right, int bottom)
        {
            var w = R(page, reco).Words;
            return Enumerable.Range(0, w.Count).Where(i => w[i].L >= left && w[i].T >= top && w[i].R <= right && w[i].B <= bottom).Cast<object>().ToArray();
        }
        /// <summary>Words whose box meets the rectangle (left, top)-(right, bottom); one point given twice asks for the words under it.</summary>
        public object[] GetTouchingWords(int page, int reco, int left, int top, int right, int bottom)
        {
            var w = R(page, reco).Words;
            return Enumerable.Range(0, w.Count).Where(i => w[i].L <= Math.Max(left, right) && w[i].R >= Math.Min(left, right) && w[i].T <= Math.Max(top, bottom) && w[i].B >= Math.Min(top, bottom)).Cast<object>().ToArray();
        }
        /// <summary>Makes (or replaces) a result named name from reco (-1: the first one) and returns its index.</summary>
        public int OptimizeReco(int page, int reco, string name, EOptimizeMethod method)
        {
            var p = pages[page];
            if (p.Recos.Count == 0) return -1;
            var src = p.Recos[reco < 0 ? 0 : reco];
            var copy = new Reco { Name = name, DispNames = { name }, Words = src.Words.Select(w => new Word { Text = w.Text, Line = w.Line, L = w.L, T = w.T, R = w.R, B = w.B }).ToList() };
            int i = GetRecoIndex(page, name);
            if (i >= 0) p.Recos[i] = copy; else { p.Recos.Add(copy); i = p.Recos.Count - 1; }
            return i;
        }
        /// <summary>The word's text; wpmReplaceChars puts the reject character for unreadable characters.</summary>
        public string ProcessWord(int page, int reco, int word, EWordProcessMethod method)
        {
            string t = R(page, reco).Words[word].Text;
            return method == EWordProcessMethod.wpmReplaceChars ? new string(t.Select(c => char.IsControl(c) ? rejectChar : c).ToArray()) : t;
        }
        public int RecoUsrTagCount(int page, int reco) { return R(page, reco).Tags.Count; }
        public string RecoUsrTagName(int page, int reco, int index) { return R(page, reco).Tags[index].Key; }
        public string RecoUsrTagValue(int page, int reco, string name) { return R(page, reco).Tags.Where(t => t.Key == name).Select(t => t.Value).FirstOrDefault() ?? ""; }
        public void SetRejectChar(int rejectChar) { this.rejectChar = (char)rejectChar; }
        public string GetCatVersion() { return "1.0"; }

        public Finder GetFinderObj(int page, int reco) { return new Finder(this, page, reco); }
        public Finder GetRecoTextFinderObj(int reco) { return new Finder(this, 0, reco); }
        public Finder GetTextFinderByDispName(string dispName)
        {
            for (int p = 0; p < pages.Count; p++)
                for (int r = 0; r < pages[p].Recos.Count; r++)
                    if (pages[p].Recos[r].DispNames.Contains(dispName)) return new Finder(this, p, r);
            return null;
        }

        // ---- buffers: the engine's one page format (the text engine's, as the CAT library's free text reads and writes it)
        /// <summary>The pages as the text engine's model: a word's characters share its box evenly, words of a line are parted by blanks.</summary>
        public byte[] WriteBinaryBuffer()
        {
            var m = new TextEngine.PagesModel();
            foreach (var p in pages)
            {
                var pm = new TextEngine.PageM { W = p.Width, H = p.Height, ResX = p.ResX, ResY = p.ResY, Rot = p.Rotation };
                m.Pages.Add(pm);
                foreach (var r in p.Recos)
                {
                    TextEngine.RecoPage rp = pm.Reco(m.AddReco(r.Name), true);
                    rp.DispNames.AddRange(r.DispNames);
                    for (int l = 0, n = r.Words.Count == 0 ? 0 : r.Words.Max(x => x.Line) + 1; l < n; l++)
                    {
                        var line = new TextEngine.RawLine { Beg = rp.Chars.Count };
                        foreach (var w in r.Words.Where(x => x.Line == l))
                        {
                            if (rp.Chars.Count > line.Beg) rp.Chars.Add(new TextEngine.Chr { V = " " });
                            for (int k = 0; k < w.Text.Length; k++)
                                rp.Chars.Add(new TextEngine.Chr { V = w.Text[k].ToString(), Box = new[] { w.L + (w.R - w.L) * k / w.Text.Length, w.T, w.L + (w.R - w.L) * (k + 1) / w.Text.Length, w.B } });
                        }
                        line.End = rp.Chars.Count;
                        Box lb = GetLineBox(pages.IndexOf(p), p.Recos.IndexOf(r), l);
                        line.Box = new[] { lb.GetLeft(), lb.GetTop(), lb.GetRight(), lb.GetBottom() };
                        rp.Lines.Add(line);
                    }
                }
            }
            var ms = new MemoryStream();
            m.Save(ms);
            return ms.ToArray();
        }
        public void ReadBinaryBuffer(ref byte[] buffer) { pages.Clear(); AppendBinaryBuffer(ref buffer); }
        /// <summary>Adds the pages held in buffer after the present ones; the words of a recognition are its runs of non-blank characters.</summary>
        public void AppendBinaryBuffer(ref byte[] buffer)
        {
            var m = new TextEngine.PagesModel();
            try { m.Read(new MemoryStream(buffer)); }
            catch (Exception x) { throw new InvalidDataException("Not a recognition result buffer", x); }
            foreach (var pm in m.Pages)
            {
                var p = new Page { Width = pm.W, Height = pm.H, ResX = pm.ResX, ResY = pm.ResY, Rotation = (float)pm.Rot };
                for (int i = 0; i < pm.Recos.Count; i++)
                {
                    TextEngine.RecoPage rp = pm.Recos[i];
                    if (rp == null) continue;
                    var r = new Reco { Name = m.Recos[i] };
                    r.DispNames.AddRange(rp.DispNames);
                    foreach (int[] sg in rp.Segs)
                    {
                        var cs = rp.Chars.Skip(sg[0]).Take(sg[1] - sg[0]).ToList();
                        r.Words.Add(new Word { Text = string.Concat(cs.Select(c => c.V)), Line = sg[2], L = cs.Min(c => c.Box[0]), T = cs.Min(c => c.Box[1]), R = cs.Max(c => c.Box[2]), B = cs.Max(c => c.Box[3]) });
                    }
                    p.Recos.Add(r);
                }
                pages.Add(p);
            }
        }
        public void ReadBinaryFile(string fileName) { byte[] b = File.ReadAllBytes(fileName); ReadBinaryBuffer(ref b); }
        /// <summary>Reads a single page's buffer (as written by WriteBinaryBuffer) and adds it.</summary>
        public void ReadPageBuffer(ref byte[] buffer, EReadPageMode mode = EReadPageMode.rpmFreeText) { AppendBinaryBuffer(ref buffer); }
        public void ReadPageFile(string fileName, EReadPageMode mode = EReadPageMode.rpmFreeText) { byte[] b = File.ReadAllBytes(fileName); ReadPageBuffer(ref b, mode); }
    }

    /// <summary>Searches the words of one recognition result of a page.</summary>
    public class Finder
    {
        private readonly PagesClass pages; private readonly int page, reco;
        internal Finder(PagesClass pages, int page, int reco) { this.pages = pages; this.page = page; this.reco = reco; }
        private readonly Func<string, bool> accept = t => true;
        private Finder(PagesClass pages, int page, int reco, Func<string, bool> accept) : this(pages, page, reco) { this.accept = accept; }
        /// <summary>The words (ITxtBox) whose box lies inside the given rectangle.</summary>
        public object[] GetWordsInBox(int left, int top, int right, int bottom) { return Words().Where(w => w.Box.GetLeft() >= left && w.Box.GetTop() >= top && w.Box.GetRight() <= right && w.Box.GetBottom() <= bottom).Cast<object>().ToArray(); }
        public object[] GetWordsInBox(Box box) { return GetWordsInBox(box.GetLeft(), box.GetTop(), box.GetRight(), box.GetBottom()); }

        private IEnumerable<TxtBox> Words()
        {
            if (page >= pages.pages.Count || reco >= pages.pages[page].Recos.Count) yield break;
            foreach (var w in pages.R(page, reco).Words) if (accept(w.Text)) yield return new TxtBox(w.Text, page, w.Line, new BoxClass(w.L, w.T, w.R, w.B));
        }
        /// <summary>A finder over the words that read as dates in the given order of D, M and Y with the given separator.</summary>
        public Finder CreateDateFinder(string format, string separator)
        {
            string[] fmts = { format.Replace("DD", "dd").Replace("YYYY", "yyyy").Replace("YY", "yy"), string.Join(separator, "dd", "MM", "yyyy") };
            return new Finder(pages, page, reco, t => { DateTime d; return DateTime.TryParseExact(t.Replace(separator, ""), fmts[0], null, System.Globalization.DateTimeStyles.None, out d) || DateTime.TryParseExact(t, fmts[1], null, System.Globalization.DateTimeStyles.None, out d); });
        }
        /// <summary>A finder over the words that read as decimal numbers with the given decimal and thousands separators.</summary>
        public Finder CreateDecimalFinder(string decimalSeparator, string thousandsSeparator)
        {
            return new Finder(pages, page, reco, t =>
            {
                string n = string.IsNullOrEmpty(thousandsSeparator) ? t : t.Replace(thousandsSeparator, "");
                if (!string.IsNullOrEmpty(decimalSeparator)) n = n.Replace(decimalSeparator, ".");
                decimal d; return n.Length > 0 && decimal.TryParse(n, System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, out d);
            });
        }
        /// <summary>Dates among the words, alone or with their neighbours on the line (up to three words, as in "12 March 2020").
        /// cfg: children Separator (allowed separators, default ". / -"), DateOrdering (the order of D, M and Y, default DMY),
        /// AllowLeadingYears (also Y-M-D), Months/Month_NN (month names). Each hit is an ITxtBox whose InternalFormat is yyyy-MM-dd.</summary>
        public object[] SearchDates(DGraph cfg)
        {
            var seps = new List<string>(); string order = "DMY"; bool leadingYears = false;
            var months = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase);
            if (cfg != null)
            {
                foreach (DNode n in cfg.GetChildrenOfType("Separator")) if (!string.IsNullOrEmpty(n.GetValueString())) seps.Add(n.GetValueString());
                foreach (DNode n in cfg.GetChildrenOfType("DateOrdering")) if (!string.IsNullOrEmpty(n.GetValueString())) order = n.GetValueString().ToUpperInvariant();
                foreach (DNode n in cfg.GetChildrenOfType("AllowLeadingYears")) leadingYears = n.GetValueBool();
                foreach (DNode list in cfg.GetChildrenOfType("Months"))
                    foreach (DNode m in list.Children)
                    {
                        int no;
                        if (m.Type != null && m.Type.StartsWith("Month_") && int.TryParse(m.Type.Substring(6), out no) && !string.IsNullOrEmpty(m.GetValueString())) months[m.GetValueString().Trim().TrimEnd('.')] = no;
                    }
            }
            if (seps.Count == 0) seps.AddRange(new[] { ".", "/", "-" });
            var orders = new List<string> { new string(order.Where(c => c == 'D' || c == 'M' || c == 'Y').ToArray()) };
            if (orders[0].Length != 3) orders[0] = "DMY";
            if (leadingYears && !orders.Contains("YMD")) orders.Add("YMD");
            for (int m = 1; m <= 12; m++)
            {
                string name = System.Globalization.CultureInfo.InvariantCulture.DateTimeFormat.GetMonthName(m);
                if (!months.ContainsKey(name)) months[name] = m;
                if (!months.ContainsKey(name.Substring(0, 3))) months[name.Substring(0, 3)] = m;
            }

            var words = Words().ToList();
            var found = new List<object>();
            for (int i = 0; i < words.Count; i++)
                for (int n = 3; n >= 1; n--)
                {
                    if (i + n > words.Count || words[i + n - 1].Line != words[i].Line) continue;
                    var group = words.Skip(i).Take(n).ToList();
                    string text = string.Join(" ", group.Select(w => w.String));
                    DateTime date;
                    if (!ReadDate(text, seps, orders, months, out date)) continue;
                    var b = new BoxClass(group.Min(w => w.Box.GetLeft()), group.Min(w => w.Box.GetTop()), group.Max(w => w.Box.GetRight()), group.Max(w => w.Box.GetBottom()));
                    found.Add(new TxtBox(text, page, words[i].Line, b, date.ToString("yyyy-MM-dd")));
                    i += n - 1;
                    break;
                }
            return found.ToArray();
        }

        private static bool ReadDate(string text, List<string> seps, List<string> orders, Dictionary<string, int> months, out DateTime date)
        {
            date = DateTime.MinValue;
            string t = text.Trim().TrimEnd('.', ',', ';');
            string[] parts = null;
            foreach (var sep in seps.Concat(new[] { " " }))
            {
                var p = t.Split(new[] { sep }, StringSplitOptions.RemoveEmptyEntries).Select(x => x.Trim().TrimEnd('.', ',')).Where(x => x.Length > 0).ToArray();
                if (p.Length == 3) { parts = p; break; }
            }
            if (parts == null) return false;
            foreach (var order in orders)
            {
                int d = 0, m = 0, y = -1; bool ok = true;
                for (int k = 0; k < 3 && ok; k++)
                {
                    string part = parts[k]; int v;
                    bool num = part.All(char.IsDigit) && int.TryParse(part, out v);
                    switch (order[k])
                    {
                        case 'D': ok = num && part.Length <= 2 && int.TryParse(part, out d); break;
                        case 'M': ok = (num && part.Length <= 2 && int.TryParse(part, out m)) || months.TryGetValue(part, out m); break;
                        case 'Y': ok = num && (part.Length == 2 || part.Length == 4) && int.TryParse(part, out y); if (ok && part.Length == 2) y += y < 30 ? 2000 : 1900; break;
                    }
                }
                if (ok && y >= 1 && m >= 1 && m <= 12 && d >= 1 && d <= DateTime.DaysInMonth(y, m)) { date = new DateTime(y, m, d); return true; }
            }
            return false;
        }

        /// <summary>Words that begin with text (case-insensitive), at most max of them.</summary>
        public Zendelor.Verify.Interop.Match GetCompletions(string text, int max)
        {
            return new Zendelor.Verify.Interop.Match(Words().Where(w => w.String.StartsWith(text ?? "", StringComparison.OrdinalIgnoreCase)).Take(max).Cast<object>().ToArray());
        }
        /// <summary>The word whose box centre is nearest to (x, y).</summary>
        public ITxtBox GetNearestWord(int x, int y)
        {
            return Words().OrderBy(w => { double cx = (w.Box.GetLeft() + w.Box.GetRight()) / 2.0 - x, cy = (w.Box.GetTop() + w.Box.GetBottom()) / 2.0 - y; return cx * cx + cy * cy; }).FirstOrDefault();
        }
    }


    internal class TxtBox : ITxtBox
    {
        internal TxtBox(string text, int page, int line, Box box, string internalFormat = null) { String = text; InternalFormat = internalFormat ?? text; Page = page; Line = line; Box = box; }
        public Box Box { get; private set; }
        public string String { get; private set; }
        public string InternalFormat { get; private set; }
        public int Page { get; private set; }
        public int Line { get; private set; }
        public double Probability { get { return 1.0; } }
    }

    // Named only by using-aliases in 050_DContextEngine/src/Finders/Item.cs (Line, Items, _Strings.IEnumerator); no member is used.
    public interface ILine { }
    public interface Line : ILine { }
    public interface Items { }
    public class _Strings { public interface IEnumerator { } }
}

namespace Zendelor.Verify.Interop
{
    /// <summary>The result of a completion search (Finder.GetCompletions): the matching words (ITxtBox). It is the verifier's
    /// type, which is why it lies in the verifier's namespace: readers of recognised text also import System.Text.RegularExpressions.</summary>
    public class Match
    {
        internal Match(object[] completions) { Completions = completions; }
        public object Completions { get; private set; }
    }
}
