// Stand-in for the capture engine's DCore runtime interop (Zendelor.DCore.Interop): SuperDoc trees (batch, documents, pages)
// with kinds, states, user properties, sheets, pages and images, kept as one batch file per tree below the profile's root:
// Documents/<id>.xml, a graph whose nodes carry their values as attributes (the batch below WOMDOCUMENTS, its documents below it,
// as the FS connector's batch files hold them), binary values as files in Documents/<id>.blobs/ named by the attribute.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Zendelor.DRID.Interop;

namespace Zendelor.DCore.Interop
{
    /// <summary>A named, parameterised property: x.Prop["a"] in C#, x.Prop("a") in VB.</summary>
    public sealed class PropertyIndexer<TKey, TValue>
    {
        private readonly Func<TKey, TValue> get;
        private readonly Action<TKey, TValue> set;
        public PropertyIndexer(Func<TKey, TValue> get, Action<TKey, TValue> set) { this.get = get; this.set = set; }
        public TValue this[TKey key]
        {
            get { return get(key); }
            set { if (set == null) throw new InvalidOperationException("Property is read-only"); set(key, value); }
        }
    }

    public partial class _SuperDoc : IDisposable
    {
        internal _Controller owner;
        internal readonly Dictionary<string, object> props = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        internal readonly List<SuperDoc> children = new List<SuperDoc>();
        private int fieldWeights;
        internal object classData;

        public string Id { get; set; }
        public string Name { get; set; }
        public int Level { get; set; }
        public EDocKind Kind { get; set; }
        public EDocState State { get; set; }
        public EErrorState ErrorState { get; set; }
        public string ErrorDescription { get; set; }
        public int Priority { get; set; }
        public bool Locked { get; internal set; }
        public bool Processing { get; private set; }
        public SuperDoc Parent { get; internal set; }
        public int Index { get { return Parent == null ? 0 : Parent.children.IndexOf((SuperDoc)this); } }
        /// <summary>The child documents; null for a page (level 0) without children, a leaf of the tree.</summary>
        public DocCollection Children { get { return Level == 0 && children.Count == 0 ? null : new DocCollectionClass { list = children }; } }

        /// <summary>Level 0 holds a Sheet (front and rear page), every higher level a Document.</summary>
        public dynamic ClassData
        {
            get
            {
                if (classData == null)
                {
                    if (Level == 0) classData = new SheetClass { SuperDoc = (SuperDoc)this };
                    else classData = new DocumentClass { SuperDoc = (SuperDoc)this };
                }
                return classData;
            }
        }

        public PropertyIndexer<string, object> UserProperty { get { return new PropertyIndexer<string, object>(get_UserProperty, set_UserProperty); } }
        public PropertyIndexer<string, int> UserPropertySize { get { return new PropertyIndexer<string, int>(get_UserPropertySize, null); } }
        public object get_UserProperty(string name) { object v; return props.TryGetValue(name, out v) ? v : null; }
        public void set_UserProperty(string name, object value) { props[name] = value; }
        public int get_UserPropertySize(string name)
        {
            object v = get_UserProperty(name);
            if (v == null) return 0;
            if (v is byte[]) return ((byte[])v).Length;
            return Convert.ToString(v).Length;
        }

        public SuperDoc CreateChild()
        {
            var c = new SuperDocClass { owner = owner, Id = Store.NewDocId(owner == null ? null : owner.profile).ToString(), Level = Math.Max(0, Level - 1), Parent = (SuperDoc)this };
            c.Name = c.Id;
            children.Add(c);
            return c;
        }

        public void RemoveChild(int Index) { children[Index].Parent = null; children.RemoveAt(Index); }

        public void TransferChild(int Index, SuperDoc NewParent, int NewIndex)
        {
            SuperDoc c = children[Index];
            children.RemoveAt(Index);
            c.Parent = NewParent;
            if (NewIndex < 0 || NewIndex > NewParent.children.Count) NewIndex = NewParent.children.Count;
            NewParent.children.Insert(NewIndex, c);
        }

        /// <summary>Moves the children from Index on into a new sibling document placed right after this one.</summary>
        public SuperDoc Split(int Index)
        {
            if (Parent == null) throw new InvalidOperationException("A top-level document can't be split");
            var n = (SuperDoc)Parent.CreateChild();
            Parent.children.Remove(n);
            Parent.children.Insert(this.Index + 1, n);
            n.Level = Level; n.Kind = Kind; n.State = State;
            while (children.Count > Index) TransferChild(Index, n, -1);
            return n;
        }

        /// <summary>Appends the children of Other and removes Other from its parent.</summary>
        public void Merge(SuperDoc Other)
        {
            while (Other.children.Count > 0) Other.TransferChild(0, (SuperDoc)this, -1);
            if (Other.Parent != null) Other.Parent.children.Remove(Other);
        }

        /// <summary>Adds to the work weight spent on this document (finders check it against their maximum).</summary>
        public void AddFieldWeight(int Weight) { fieldWeights += Weight; }
        public int GetFieldWeights() { return fieldWeights; }
        public object this[string Name] { get { return get_UserProperty(Name); } set { set_UserProperty(Name, value); } }
        public bool StartProcessing() { Processing = true; return true; }
        public void FinishProcessing() { Processing = false; }

        public string PerformAction(string ActionName, object Parameters)
        {
            throw new NotSupportedException("Action " + ActionName + " is not known to this runtime");
        }

        public void ReportStateChange(EStatisticsDocState State, bool Edited, int EditTime, int IdleTime, object CustomValue1 = null, object CustomValue2 = null, object CustomValue3 = null, object CustomValue4 = null, object CustomValue5 = null, object CustomValue6 = null)
        {
            if (owner != null) owner.Statistic("DocState", Id, (int)State + ";" + Edited + ";" + EditTime + ";" + IdleTime);
        }

        public SuperDoc Top { get { _SuperDoc d = this; while (d.Parent != null) d = d.Parent; return (SuperDoc)d; } }

        /// <summary>Writes the whole tree this document belongs to.</summary>
        public void Commit() { DocStore.Save(owner, Top); }
        public void CommitTree() { Commit(); }
        public void Dispose() { if (Locked) DocStore.Unlock(owner, Top); }

        /// <summary>The node's own members under the attribute names of the batch files; a user property of such a name gives way.</summary>
        internal XElement ToXml(DocFile f)
        {
            var a = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            foreach (var p in props) if (p.Value != null) a[p.Key] = f.Text(this, p.Key, p.Value);
            if (classData is _Sheet) ((_Sheet)classData).ToAttributes(a, f, this);
            else if (classData is _Document && ((_Document)classData).Result != null) a["Result"] = f.Rid(this, "Result", ((_Document)classData).Result);
            a["Id"] = Id ?? ""; a["Name"] = Name ?? ""; a["Level"] = Level.ToString(); a["Type"] = ((int)Kind).ToString(); a["State"] = ((int)State).ToString();
            a["Error"] = ((int)ErrorState).ToString(); a["ErrorMsg"] = ErrorDescription ?? ""; a["Priority"] = Priority.ToString();
            var e = new XElement("SuperDoc", a.Select(kv => new XAttribute(System.Xml.XmlConvert.EncodeLocalName(kv.Key), kv.Value)));
            foreach (var c in children) e.Add(c.ToXml(f));
            return Parent == null ? new XElement("ROOT", new XElement("WOMDOCUMENTS", e)) : e;
        }

        internal static SuperDoc FromXml(XElement e, _Controller owner, SuperDoc parent, DocFile f)
        {
            if (parent == null) e = e.Element("WOMDOCUMENTS").Element("SuperDoc");
            var d = new SuperDocClass { owner = owner, Parent = parent };
            foreach (var x in e.Attributes())
            {
                if (x.IsNamespaceDeclaration) continue;
                string n = System.Xml.XmlConvert.DecodeName(x.Name.LocalName), v = x.Value;
                switch (n)
                {
                    case "Id": d.Id = v; break;
                    case "Name": d.Name = v; break;
                    case "Level": d.Level = int.Parse(v); break;
                    case "Type": d.Kind = (EDocKind)int.Parse(v); break;
                    case "State": d.State = (EDocState)int.Parse(v); break;
                    case "Error": d.ErrorState = (EErrorState)int.Parse(v); break;
                    case "ErrorMsg": d.ErrorDescription = v; break;
                    case "Priority": d.Priority = int.Parse(v); break;
                    default: d.props[n] = v; break;
                }
            }
            foreach (var n in d.props.Keys.ToList()) d.props[n] = f.Value(d.Level, n, (string)d.props[n]);
            object r;
            if (d.Level == 0) { _Sheet.FromProps(d); }
            else if (d.props.TryGetValue("Result", out r)) { d.props.Remove("Result"); d.classData = new DocumentClass { SuperDoc = d, Result = Value.Rid(r as byte[]) }; }
            foreach (var c in e.Elements("SuperDoc")) d.children.Add(FromXml(c, owner, d, f));
            return d;
        }

        internal _SuperDoc Find(int level, string id)
        {
            if ((level < 0 || Level == level) && Id == id) return this;
            foreach (var c in children) { var f = c.Find(level, id); if (f != null) return f; }
            return null;
        }
    }

    public partial class _DocCollection : IEnumerable
    {
        internal List<SuperDoc> list = new List<SuperDoc>();
        public int Count { get { return list.Count; } }
        public SuperDoc this[int Index] { get { return list[Index]; } }
        public IEnumerator GetEnumerator() { return list.ToList().GetEnumerator(); }
        public void Move(int Index, int NewIndex) { var d = list[Index]; list.RemoveAt(Index); list.Insert(Math.Min(NewIndex, list.Count), d); }
    }

    public partial class _Document
    {
        public SuperDoc SuperDoc { get; internal set; }
        public RID Result { get; set; }
        public string Id { get { return SuperDoc.Id; } }
        public EDocState State { get { return SuperDoc.State; } set { SuperDoc.State = value; } }
        public EErrorState ErrorState { get { return SuperDoc.ErrorState; } set { SuperDoc.ErrorState = value; } }
        public string ErrorDescription { get { return SuperDoc.ErrorDescription; } set { SuperDoc.ErrorDescription = value; } }

        public void ReportFieldEdit(object Field, int KeyCount, bool Edited, int EditTime, int IdleTime)
        {
            if (SuperDoc.owner != null) SuperDoc.owner.Statistic("FieldEdit", Id, KeyCount + ";" + Edited + ";" + EditTime + ";" + IdleTime);
        }
    }

    public partial class _Sheet
    {
        public SuperDoc SuperDoc { get; internal set; }
        private Page front, rear;
        public Page FrontPage { get { return front ?? (front = new PageClass { Sheet = (Sheet)this, SheetSide = (Zendelor.DRID.Interop.ESheetSide)0 }); } }
        public Page RearPage { get { return rear ?? (rear = new PageClass { Sheet = (Sheet)this, SheetSide = (Zendelor.DRID.Interop.ESheetSide)1 }); } }
        public string Id { get { return SuperDoc.Id; } }
        public EDocState State { get { return SuperDoc.State; } set { SuperDoc.State = value; } }
        public EErrorState ErrorState { get { return SuperDoc.ErrorState; } set { SuperDoc.ErrorState = value; } }
        public string ErrorDescription { get { return SuperDoc.ErrorDescription; } set { SuperDoc.ErrorDescription = value; } }

        /// <summary>Images and results of the two pages as the attributes Sheet.Front|Rear.Image.&lt;tag&gt; and Sheet.Front|Rear.Result.</summary>
        internal void ToAttributes(Dictionary<string, string> a, DocFile f, _SuperDoc d) { ((_Page)FrontPage).ToAttributes(a, f, d, "Sheet.Front."); ((_Page)RearPage).ToAttributes(a, f, d, "Sheet.Rear."); }
        internal static void FromProps(SuperDoc d)
        {
            foreach (var n in d.props.Keys.Where(k => k.StartsWith("Sheet.", StringComparison.Ordinal)).ToList())
            {
                var s = (_Sheet)d.ClassData;
                _Page page = (_Page)(n.StartsWith("Sheet.Front.", StringComparison.Ordinal) ? s.FrontPage : s.RearPage);
                string rest = n.Substring(n.IndexOf('.', 6) + 1);
                if (rest == "Result") page.Result = Value.Rid(d.props[n] as byte[]);
                else if (rest.StartsWith("Image.", StringComparison.Ordinal)) page.set_Image((EImageTag)int.Parse(rest.Substring(6)), d.props[n]);
                else continue;
                d.props.Remove(n);
            }
        }
    }

    public partial class _Page
    {
        private readonly Dictionary<EImageTag, object> images = new Dictionary<EImageTag, object>();
        public Sheet Sheet { get; internal set; }
        public Zendelor.DRID.Interop.ESheetSide SheetSide { get; internal set; }
        public RID Result { get; set; }
        public string Id { get { return Sheet.Id + ((int)SheetSide == 0 ? "_F" : "_R"); } }
        public object this[EImageTag Tag] { get { return get_Image(Tag); } set { set_Image(Tag, value); } }
        public object get_Image(EImageTag Tag) { object v; return images.TryGetValue(Tag, out v) ? v : null; }
        public void set_Image(EImageTag Tag, object Image) { if (Image == null) images.Remove(Tag); else images[Tag] = Image; }
        /// <summary>The file type of an image, read from its first bytes ("TIF", "JPG", "PNG", "PDF", "BMP"; "" for none).</summary>
        public string get_ImageType(EImageTag Tag)
        {
            var b = get_Image(Tag) as byte[];
            if (b == null || b.Length < 4) return "";
            if ((b[0] == 0x49 && b[1] == 0x49) || (b[0] == 0x4D && b[1] == 0x4D)) return "TIF";
            if (b[0] == 0xFF && b[1] == 0xD8) return "JPG";
            if (b[0] == 0x89 && b[1] == 0x50) return "PNG";
            if (b[0] == 0x25 && b[1] == 0x50) return "PDF";
            if (b[0] == 0x42 && b[1] == 0x4D) return "BMP";
            return "";
        }

        internal void ToAttributes(Dictionary<string, string> a, DocFile f, _SuperDoc d, string prefix)
        {
            foreach (var i in images) if (i.Value != null) a[prefix + "Image." + (int)i.Key] = f.Text(d, prefix + "Image." + (int)i.Key, i.Value);
            if (Result != null) a[prefix + "Result"] = f.Rid(d, prefix + "Result", Result);
        }
    }

    /// <summary>Typed values of properties and images in the document files.</summary>
    internal static class Value
    {
        public static XElement ToXml(string tag, string name, object v)
        {
            string type = v == null ? "null" : v is byte[] ? "bytes" : v is DateTime ? "date" : v is bool ? "bool" : v is int ? "int"
                : v is double || v is float ? "double" : v is decimal ? "decimal" : "string";
            string text = v == null ? "" : v is byte[] ? Convert.ToBase64String((byte[])v) : v is DateTime ? ((DateTime)v).ToString("o")
                : Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture);
            return new XElement(tag, new XAttribute("Name", name), new XAttribute("Type", type), text);
        }

        public static object FromXml(XElement e)
        {
            string t = (string)e.Attribute("Type"), s = e.Value;
            var inv = System.Globalization.CultureInfo.InvariantCulture;
            switch (t)
            {
                case "null": return null;
                case "bytes": return Convert.FromBase64String(s);
                case "date": return DateTime.Parse(s, inv, System.Globalization.DateTimeStyles.RoundtripKind);
                case "bool": return bool.Parse(s);
                case "int": return int.Parse(s, inv);
                case "double": return double.Parse(s, inv);
                case "decimal": return decimal.Parse(s, inv);
                default: return s;
            }
        }

        public static string Rid(RID r) { return Convert.ToBase64String(r.SaveToBuffer(null)); }
        public static RID Rid(string s) { return Rid(Convert.FromBase64String(s)); }
        public static RID Rid(byte[] b) { var r = new RIDClass(); if (b != null) r.LoadFromBuffer(b, null); return r; }
    }

    /// <summary>
    /// One batch file while it is written or read: binary values go to files in its blob folder, written only when their
    /// content is new (an array already stored there is known by reference, a result by its hash), so a commit costs what changed;
    /// value types the document model does not give are kept in the batch's PropertyTypes node.
    /// </summary>
    internal sealed class DocFile
    {
        static readonly Dictionary<string, object> stored = new Dictionary<string, object>();
        readonly string dir, folder;
        readonly Func<int, string, int> modelType;
        readonly Dictionary<string, string> types = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        readonly HashSet<string> used = new HashSet<string>(StringComparer.Ordinal);

        public DocFile(string file, Func<int, string, int> modelType, XElement typesNode = null)
        {
            dir = Path.GetDirectoryName(file);
            folder = Path.GetFileNameWithoutExtension(file) + ".blobs";
            this.modelType = modelType;
            if (typesNode != null) foreach (var t in typesNode.Elements("Property")) types[(string)t.Attribute("Level") + "|" + (string)t.Attribute("Name")] = (string)t.Attribute("Type");
        }

        public XElement TypesNode()
        {
            return new XElement("PropertyTypes", types.Select(t => new XElement("Property", new XAttribute("Level", t.Key.Substring(0, t.Key.IndexOf('|'))),
                new XAttribute("Name", t.Key.Substring(t.Key.IndexOf('|') + 1)), new XAttribute("Type", t.Value))));
        }

        /// <summary>The attribute text of a value: a blob file name (relative to the batch file's folder) for binary values.</summary>
        public string Text(_SuperDoc d, string name, object v)
        {
            var b = v as byte[];
            if (b != null) return Blob(d, name, b, null);
            string t = v is DateTime ? "date" : v is bool ? "bool" : v is int || v is short || v is long ? "int" : v is double || v is float ? "double" : v is decimal ? "decimal" : null;
            if (t != null) types[d.Level + "|" + name] = t; else types.Remove(d.Level + "|" + name);
            if (v is DateTime) return ((DateTime)v).ToString("o");
            if (v is bool) return (bool)v ? "1" : "0";
            return Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture);
        }

        public string Rid(_SuperDoc d, string name, RID r)
        {
            byte[] b = r.SaveToBuffer(null);
            using (var sha = System.Security.Cryptography.SHA1.Create()) return Blob(d, name, b, Convert.ToBase64String(sha.ComputeHash(b)));
        }

        string Blob(_SuperDoc d, string name, byte[] b, string hash)
        {
            string file = Store.SafeName((Path.IsPathRooted(d.Id) ? Path.GetFileNameWithoutExtension(d.Id) : d.Id) + "." + name);
            string rel = folder + "/" + file, full = Path.Combine(dir, folder, file);
            used.Add(full);
            object known;
            lock (stored) stored.TryGetValue(full, out known);
            bool same = hash != null ? hash.Equals(known) : known is WeakReference && ReferenceEquals(((WeakReference)known).Target, b);
            if (!same || !File.Exists(full))
            {
                Store.Dir(Path.GetDirectoryName(full));
                File.WriteAllBytes(full, b);
                lock (stored) stored[full] = hash ?? (object)new WeakReference(b);
            }
            return rel;
        }

        /// <summary>A stored attribute text as the value: a blob file's bytes, else of the type kept or declared (string otherwise).</summary>
        public object Value(int level, string name, string text)
        {
            string full = Path.Combine(dir, text ?? "");
            if (text != null && text.StartsWith(folder + "/", StringComparison.Ordinal) && File.Exists(full))
            {
                byte[] b = File.ReadAllBytes(full);
                lock (stored) stored[full] = new WeakReference(b);
                return b;
            }
            string t;
            if (!types.TryGetValue(level + "|" + name, out t))
                switch (modelType(level, name)) { case 2: case 3: t = "int"; break; case 4: case 5: t = "double"; break; case 6: case 14: t = "decimal"; break; case 7: t = "date"; break; case 11: t = "bool"; break; }
            var inv = System.Globalization.CultureInfo.InvariantCulture;
            try
            {
                switch (t)
                {
                    case "int": return int.Parse(text, inv);
                    case "double": return double.Parse(text, inv);
                    case "decimal": return decimal.Parse(text, inv);
                    case "date": return DateTime.Parse(text, inv, System.Globalization.DateTimeStyles.RoundtripKind);
                    case "bool": return text != "0" && !string.Equals(text, "false", StringComparison.OrdinalIgnoreCase) && text != "";
                }
            }
            catch (FormatException) { }
            return text;
        }

        /// <summary>Removes the blob files of values no longer in the batch.</summary>
        public void Sweep()
        {
            string bd = Path.Combine(dir, folder);
            if (Directory.Exists(bd)) foreach (string f in Directory.GetFiles(bd)) if (!used.Contains(f)) { File.Delete(f); lock (stored) stored.Remove(f); }
        }
    }

    /// <summary>Document trees on disk: Documents/&lt;top id&gt;.xml (with the FS connector the top id is that path), locks as Documents/&lt;top id&gt;.lock.</summary>
    internal static class DocStore
    {
        static string FileOf(_Controller c, string topId) { return Path.IsPathRooted(topId) ? topId : Path.Combine(c.profile.DocumentDirectory, Store.SafeName(topId) + ".xml"); }

        /// <summary>The VB variant type the document model gives a property (0 when it gives none); the runtime's own sheet and result data are binary.</summary>
        static Func<int, string, int> Model(_Controller c)
        {
            var types = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase);
            var cfg = Path.Combine(c.profile.ConfigDirectory, "Config.xml");
            var dl = File.Exists(cfg) ? XElement.Load(cfg).Element("DocLevels") : null;
            if (dl != null)
                foreach (var l in dl.Elements("Level")) foreach (var p in l.Elements("Property"))
                        types[(string)l.Attribute("Index") + "|" + (string)p.Attribute("Name")] = p.Attribute("VarType") == null ? 8 : (int)p.Attribute("VarType");
            return (level, name) => { int t; return types.TryGetValue(level + "|" + name, out t) ? t : 0; };
        }

        public static void Save(_Controller c, SuperDoc top)
        {
            if (c == null) throw new InvalidOperationException("Document is not attached to a controller");
            string file = FileOf(c, top.Id);
            var f = new DocFile(file, Model(c));
            var x = top.ToXml(f);
            x.AddFirst(f.TypesNode());
            Store.WriteAtomic(file, x.ToString(SaveOptions.DisableFormatting));
            f.Sweep();
            Known(c, file, top);
        }

        static IEnumerable<string> Files(_Controller c, string id)
        {
            if (Path.IsPathRooted(id)) return File.Exists(id) ? new[] { id } : new string[0];
            string own = FileOf(c, id);
            return (File.Exists(own) ? new[] { own } : new string[0]).Concat(Directory.GetFiles(c.profile.DocumentDirectory, "*.xml").Where(f => f != own));
        }

        public static SuperDoc Read(_Controller c, string file)
        {
            var x = XElement.Load(file);
            return _SuperDoc.FromXml(x, c, null, new DocFile(file, Model(c), x.Element("PropertyTypes")));
        }

        public static IEnumerable<SuperDoc> All(_Controller c)
        {
            foreach (string f in Directory.GetFiles(c.profile.DocumentDirectory, "*.xml")) yield return Read(c, f);
        }

        public static SuperDoc Load(_Controller c, int level, string id, bool lockIt)
        {
            foreach (string f in Files(c, id))
            {
                var top = Live(c, f, () =>
                {
                    XElement x;
                    try { x = XElement.Load(f); } catch (IOException) { return null; } catch (System.Xml.XmlException) { return null; }
                    if (!x.DescendantsAndSelf("SuperDoc").Any(e => (string)e.Attribute("Id") == id)) return null;
                    return _SuperDoc.FromXml(x, c, null, new DocFile(f, Model(c), x.Element("PropertyTypes")));
                });
                var found = top == null ? null : top.Find(level, id);
                if (found == null) continue;
                if (lockIt) Lock(c, top);
                return (SuperDoc)found;
            }
            return null;
        }

        /// <summary>
        /// The connection's objects are views of the stored trees: reading a tree whose object is alive gives that object, refreshed
        /// in place when another writer (another connection, or a batch file rewritten as a graph) changed the file since.
        /// </summary>
        static SuperDoc Live(_Controller c, string file, Func<SuperDoc> read)
        {
            object[] e;
            lock (c.live) c.live.TryGetValue(file, out e);
            var old = e == null ? null : ((WeakReference)e[0]).Target as SuperDoc;
            if (old != null && Stamp(file).Equals(e[1])) return old;
            var fresh = read();
            if (fresh == null) return null;
            if (old != null && old.Id == fresh.Id)
            {
                old.Name = fresh.Name; old.Level = fresh.Level; old.Kind = fresh.Kind; old.State = fresh.State; old.ErrorState = fresh.ErrorState;
                old.ErrorDescription = fresh.ErrorDescription; old.Priority = fresh.Priority; old.classData = fresh.classData;
                if (old.classData is _Sheet) ((_Sheet)old.classData).SuperDoc = old; else if (old.classData is _Document) ((_Document)old.classData).SuperDoc = old;
                old.props.Clear(); foreach (var p in fresh.props) old.props[p.Key] = p.Value;
                old.children.Clear(); foreach (var ch in fresh.children) { ch.Parent = old; old.children.Add(ch); }
                fresh = old;
            }
            Known(c, file, fresh);
            return fresh;
        }

        static string Stamp(string file) { var i = new FileInfo(file); return i.Exists ? i.LastWriteTimeUtc.Ticks + "/" + i.Length : ""; }
        static void Known(_Controller c, string file, SuperDoc top) { lock (c.live) c.live[file] = new object[] { new WeakReference(top), Stamp(file) }; }

        public static void Lock(_Controller c, SuperDoc top)
        {
            string lf = Path.ChangeExtension(FileOf(c, top.Id), ".lock");
            try
            {
                using (var fs = new FileStream(lf, FileMode.CreateNew)) { var b = System.Text.Encoding.ASCII.GetBytes(c.ConnectionHandle.ToString()); fs.Write(b, 0, b.Length); }
            }
            catch (IOException)
            {
                if (File.ReadAllText(lf) != c.ConnectionHandle.ToString()) throw new InvalidOperationException("Document " + top.Id + " is locked by another connection");
            }
            top.Locked = true;
        }

        public static void Unlock(_Controller c, SuperDoc top)
        {
            if (c == null) return;
            string lf = Path.ChangeExtension(FileOf(c, top.Id), ".lock");
            if (File.Exists(lf)) File.Delete(lf);
            top.Locked = false;
        }

        public static bool Remove(_Controller c, string topId)
        {
            string f = FileOf(c, topId);
            if (!File.Exists(f)) return false;
            File.Delete(f);
            string lf = Path.ChangeExtension(f, ".lock"), bd = Path.ChangeExtension(f, null) + ".blobs";
            if (File.Exists(lf)) File.Delete(lf);
            if (Directory.Exists(bd)) Directory.Delete(bd, true);
            return true;
        }

        /// <summary>A new top-level id: with the FS connector the path of the batch file, else its number.</summary>
        public static string NewTopId(_Controller c)
        {
            int n = Store.NewDocId(c.profile);
            return c.profile.ConnectorType == "FS" ? Path.Combine(c.profile.DocumentDirectory, n + ".xml") : n.ToString();
        }
    }
}
