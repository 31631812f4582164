// Stand-in for the capture engine's DCore runtime interop (Zendelor.DCore.Interop): SuperDoc trees (batch, documents, pages)
// with kinds, states, user properties, sheets, pages and images, kept as one XML file per tree below the profile's root.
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
        public DocCollection Children { get { return new DocCollectionClass { list = children }; } }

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
            var c = new SuperDocClass { owner = owner, Id = Store.NewId(), Level = Math.Max(0, Level - 1), Parent = (SuperDoc)this };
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

        internal XElement ToXml()
        {
            var e = new XElement("SuperDoc",
                new XAttribute("Id", Id ?? ""), new XAttribute("Name", Name ?? ""), new XAttribute("Level", Level),
                new XAttribute("Kind", (int)Kind), new XAttribute("State", (int)State), new XAttribute("ErrorState", (int)ErrorState),
                new XAttribute("ErrorDescription", ErrorDescription ?? ""), new XAttribute("Priority", Priority));
            foreach (var p in props) e.Add(Value.ToXml("Property", p.Key, p.Value));
            if (classData is _Sheet) e.Add(((_Sheet)classData).ToXml());
            else if (classData is _Document && ((_Document)classData).Result != null) e.Add(new XElement("Result", Value.Rid(((_Document)classData).Result)));
            foreach (var c in children) e.Add(c.ToXml());
            return e;
        }

        internal static SuperDoc FromXml(XElement e, _Controller owner, SuperDoc parent)
        {
            var d = new SuperDocClass
            {
                owner = owner, Parent = parent, Id = (string)e.Attribute("Id"), Name = (string)e.Attribute("Name"),
                Level = (int)e.Attribute("Level"), Kind = (EDocKind)(int)e.Attribute("Kind"), State = (EDocState)(int)e.Attribute("State"),
                ErrorState = (EErrorState)(int)e.Attribute("ErrorState"), ErrorDescription = (string)e.Attribute("ErrorDescription"),
                Priority = (int)e.Attribute("Priority")
            };
            foreach (var p in e.Elements("Property")) d.props[(string)p.Attribute("Name")] = Value.FromXml(p);
            var s = e.Element("Sheet");
            if (s != null) d.classData = _Sheet.FromXml(s, d);
            var r = e.Element("Result");
            if (r != null) d.classData = new DocumentClass { SuperDoc = d, Result = Value.Rid(r.Value) };
            foreach (var c in e.Elements("SuperDoc")) d.children.Add(FromXml(c, owner, d));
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

        internal XElement ToXml() { return new XElement("Sheet", ((_Page)FrontPage).ToXml("Front"), ((_Page)RearPage).ToXml("Rear")); }
        internal static Sheet FromXml(XElement e, SuperDoc d)
        {
            var s = new SheetClass { SuperDoc = d };
            ((_Page)s.FrontPage).Load(e.Element("Front"));
            ((_Page)s.RearPage).Load(e.Element("Rear"));
            return s;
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

        internal XElement ToXml(string name)
        {
            var e = new XElement(name);
            foreach (var i in images) e.Add(Value.ToXml("Image", ((int)i.Key).ToString(), i.Value));
            if (Result != null) e.Add(new XElement("Result", Value.Rid(Result)));
            return e;
        }
        internal void Load(XElement e)
        {
            if (e == null) return;
            foreach (var i in e.Elements("Image")) images[(EImageTag)int.Parse((string)i.Attribute("Name"))] = Value.FromXml(i);
            if (e.Element("Result") != null) Result = Value.Rid(e.Element("Result").Value);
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
        public static RID Rid(string s) { var r = new RIDClass(); r.LoadFromBuffer(Convert.FromBase64String(s), null); return r; }
    }

    /// <summary>Document trees on disk: Documents/&lt;top id&gt;.xml, locks as Documents/&lt;top id&gt;.lock.</summary>
    internal static class DocStore
    {
        static string FileOf(_Controller c, string topId) { return Path.Combine(c.profile.DocumentDirectory, Store.SafeName(topId) + ".xml"); }

        public static void Save(_Controller c, SuperDoc top)
        {
            if (c == null) throw new InvalidOperationException("Document is not attached to a controller");
            Store.WriteAtomic(FileOf(c, top.Id), top.ToXml().ToString());
        }

        public static SuperDoc Load(_Controller c, int level, string id, bool lockIt)
        {
            foreach (string f in Directory.GetFiles(c.profile.DocumentDirectory, "*.xml"))
            {
                XElement x;
                try { x = XElement.Load(f); } catch (IOException) { continue; } catch (System.Xml.XmlException) { continue; }
                if (!x.DescendantsAndSelf("SuperDoc").Any(e => (string)e.Attribute("Id") == id)) continue;
                var top = _SuperDoc.FromXml(x, c, null);
                var found = top.Find(level, id);
                if (found == null) continue;
                if (lockIt) Lock(c, top);
                return (SuperDoc)found;
            }
            return null;
        }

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
            string lf = Path.ChangeExtension(f, ".lock");
            if (File.Exists(lf)) File.Delete(lf);
            return true;
        }
    }
}
