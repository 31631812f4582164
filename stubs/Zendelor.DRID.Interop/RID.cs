// Stand-in for the capture engine's recognition-result interop (Zendelor.DRID.Interop): the RID, a document or page result that keeps its regions and sheets and saves them to XML.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Xml.Linq;

namespace Zendelor.DRID.Interop
{
    public class RID : Region, IRID
    {
        private readonly List<int> slots = new List<int>();
        private object resultType = EResultType.riPageResult;

        public RID() : base(ERegionType.riDocument) { Regions = new Regions(this); Sheets = new Sheets(); Control = new Control(this); }
        public IRegions Regions { get; private set; }
        public ISheets Sheets { get; private set; }
        public IControl Control { get; private set; }
        public int ImageWidth { get; set; }
        public int ImageHeight { get; set; }
        public int ImageOrientation { get; set; }
        public int OffsetX { get; set; }
        public int OffsetY { get; set; }
        public double ResolutionX { get; set; }
        public double ResolutionY { get; set; }
        public float Rotation { get; set; }
        public double RelativeRotation { get; set; }
        /// <summary>Kept as the caller gave it, so that it reads back as the same enum type.</summary>
        public dynamic ResultType { get { return resultType; } set { resultType = value; } }
        internal override IEnumerable<IRegion> ChildRegions { get { return ((Regions)Regions).Items; } }

        public int AllocateShadowSlot() { int s = 0; while (slots.Contains(s)) s++; slots.Add(s); ResetShadowStates(s); return s; }
        public void FreeShadowSlot(int slot) { slots.Remove(slot); FreeShadow(slot); }

        public void AssignImageAttributes(RID source)
        {
            ImageWidth = source.ImageWidth; ImageHeight = source.ImageHeight; ImageOrientation = source.ImageOrientation;
            OffsetX = source.OffsetX; OffsetY = source.OffsetY; ResolutionX = source.ResolutionX; ResolutionY = source.ResolutionY;
            Rotation = source.Rotation; RelativeRotation = source.RelativeRotation;
        }
        public void ClearResult() { foreach (Region r in ChildRegions) r.Clear(); base.Clear(); }
        public override void Clear() { Regions.Clear(); Sheets.Clear(); base.Clear(); }
        public void Invalidate() { SetStates(EState.riNone); }
        public RID Clone() { var r = new RID(); r.Load(Save()); return r; }

        public dynamic LoadFromBuffer(ref byte[] buffer, object format) { Load(XElement.Parse(Encoding.UTF8.GetString(buffer))); return format; }
        public dynamic LoadFromBuffer(byte[] buffer, object format) { return LoadFromBuffer(ref buffer, format); }
        public dynamic LoadFromFile(string fileName, object format) { Load(XElement.Load(fileName)); return format; }
        public byte[] SaveToBuffer(object format) { return Encoding.UTF8.GetBytes(Save().ToString(SaveOptions.DisableFormatting)); }
        public void SaveToFile(string fileName, object format) { Save().Save(fileName); }

        // ---- XML form: <RID> with <REGION kind=...> children; rows are <ROW>, values <VALUE>, alternatives <ALT>, sheets <SHEET>.
        private static XElement Box(IRect r) { return r.IsEmpty ? null : new XElement("BOX", new XAttribute("l", r.Left), new XAttribute("t", r.Top), new XAttribute("r", r.Right), new XAttribute("b", r.Bottom)); }
        private static void ReadBox(XElement e, IRect r) { var b = e.Element("BOX"); if (b != null) r.SetCoordinates((int)b.Attribute("l"), (int)b.Attribute("t"), (int)b.Attribute("r"), (int)b.Attribute("b")); }
        private static XElement ValueXml(string tag, IValue v) { return new XElement(tag, new XAttribute("text", v.Text ?? ""), new XAttribute("sheet", v.SheetIndex), new XAttribute("side", v.SheetSide), Box(v.BoundingBox)); }
        private static void ReadValue(XElement e, IValue v) { v.Text = (string)e.Attribute("text"); v.SheetIndex = (int)e.Attribute("sheet"); v.SheetSide = (int)e.Attribute("side"); ReadBox(e, v.BoundingBox); }

        private static XElement RegionXml(string tag, IRegion r)
        {
            var e = new XElement(tag, new XAttribute("name", r.Name ?? ""), new XAttribute("type", (int)r.RegionType), new XAttribute("state", (int)r.State),
                new XAttribute("error", (int)r.ErrorState), new XAttribute("errdesc", r.ErrorDescription ?? ""), new XAttribute("msg", r.ConstraintMessage ?? ""),
                new XAttribute("tag", r.Tag ?? ""), new XAttribute("sheet", r.SheetIndex), new XAttribute("side", r.SheetSide), Box(r.BoundingBox));
            foreach (IKeyValueStringPair p in r.Attributes) e.Add(new XElement("ATTR", new XAttribute("key", p.Key), new XAttribute("value", p.Value ?? "")));
            var f = r as IField;
            if (f != null) { e.Add(ValueXml("VALUE", f.Value)); foreach (IValue v in f.Alternatives) e.Add(ValueXml("ALT", v)); }
            var t = r as ITable;
            if (t != null)
            {
                foreach (IColumn c in t.Columns) e.Add(new XElement("COLUMN", new XAttribute("name", c.Name), new XAttribute("type", (int)c.RegionType), new XAttribute("tag", c.Tag ?? "")));
                foreach (IRow row in t.Rows) { var re = RegionXml("ROW", row); foreach (IRegion c in row.Regions) re.Add(RegionXml("REGION", c)); e.Add(re); }
            }
            var b = r as IBlock;
            if (b != null) foreach (IField c in b.Fields) e.Add(RegionXml("FIELD", c));
            return e;
        }

        private static void ReadRegion(XElement e, Region r)
        {
            r.Name = (string)e.Attribute("name"); r.State = (EState)(int)e.Attribute("state"); r.ErrorState = (EError)(int)e.Attribute("error");
            r.ErrorDescription = (string)e.Attribute("errdesc"); r.ConstraintMessage = (string)e.Attribute("msg"); r.Tag = (string)e.Attribute("tag");
            r.SheetIndex = (int)e.Attribute("sheet"); r.SheetSide = (int)e.Attribute("side"); ReadBox(e, r.BoundingBox);
            foreach (var a in e.Elements("ATTR")) r.set_Attribute((string)a.Attribute("key"), (string)a.Attribute("value"));
            var f = r as Field;
            if (f != null) { ReadValue(e.Element("VALUE"), f.Value); foreach (var a in e.Elements("ALT")) ReadValue(a, f.Alternatives.Create()); }
            var t = r as Table;
            if (t != null)
            {
                foreach (var c in e.Elements("COLUMN")) t.Columns.Create((string)c.Attribute("name"), (int)c.Attribute("type")).Tag = (string)c.Attribute("tag");
                foreach (var re in e.Elements("ROW"))
                {
                    var row = (Row)t.Rows.Create();
                    ReadRegion(re, row);
                    foreach (var ce in re.Elements("REGION"))
                    {
                        string name = (string)ce.Attribute("name");
                        var cell = row.Regions.get_ItemExists(name) ? row.Regions[name] : row.Regions.Create(name, (int)ce.Attribute("type"));
                        ReadRegion(ce, (Region)cell);
                    }
                }
            }
            var b = r as Block;
            if (b != null) foreach (var fe in e.Elements("FIELD")) ReadRegion(fe, (Region)b.Fields.Create());
        }

        internal XElement Save()
        {
            var e = RegionXml("RID", this);
            e.Add(new XAttribute("resulttype", Convert.ToInt32(resultType)), new XAttribute("width", ImageWidth), new XAttribute("height", ImageHeight),
                new XAttribute("orientation", ImageOrientation), new XAttribute("offx", OffsetX), new XAttribute("offy", OffsetY),
                new XAttribute("resx", ResolutionX), new XAttribute("resy", ResolutionY), new XAttribute("rot", Rotation), new XAttribute("relrot", RelativeRotation));
            foreach (IRegion r in Regions) e.Add(RegionXml("REGION", r));
            foreach (ISheet s in Sheets)
            {
                var se = new XElement("SHEET", new XAttribute("id", s.Id ?? ""), new XAttribute("state", s.State));
                if (s.Front != null) se.Add(new XElement("FRONT", s.Front.Save()));
                if (s.Back != null) se.Add(new XElement("BACK", s.Back.Save()));
                e.Add(se);
            }
            return e;
        }

        internal void Load(XElement e)
        {
            Clear();
            ReadRegion(e, this);
            resultType = (EResultType)(int)e.Attribute("resulttype");
            ImageWidth = (int)e.Attribute("width"); ImageHeight = (int)e.Attribute("height"); ImageOrientation = (int)e.Attribute("orientation");
            OffsetX = (int)e.Attribute("offx"); OffsetY = (int)e.Attribute("offy"); ResolutionX = (double)e.Attribute("resx"); ResolutionY = (double)e.Attribute("resy");
            Rotation = (float)e.Attribute("rot"); RelativeRotation = (double)e.Attribute("relrot");
            foreach (var re in e.Elements("REGION")) ReadRegion(re, (Region)Regions.Create((string)re.Attribute("name"), (int)re.Attribute("type")));
            foreach (var se in e.Elements("SHEET"))
            {
                var s = Sheets.Create(); s.Id = (string)se.Attribute("id"); s.State = (int)se.Attribute("state");
                var fr = se.Element("FRONT"); if (fr != null) { s.Front = new RID(); s.Front.Load(fr.Elements().First()); }
                var bk = se.Element("BACK"); if (bk != null) { s.Back = new RID(); s.Back.Load(bk.Elements().First()); }
            }
        }
    }

    /// <summary>The creatable class of a RID.</summary>
    public class RIDClass : RID { }

    /// <summary>A float rectangle with public fields.</summary>
    public struct RIFloat { public float Left; public float Top; public float Right; public float Bottom; }
}
