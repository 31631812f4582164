// Stand-in for the workflow server's (WOM) client-side document interop (Zendelor.WOMC.Interop): a server document with its
// level, state and properties, kept as WOM/Documents/<id>.xml below the runtime's root (the file WOM's DocumentRepository lists).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml.Linq;
using Zendelor.WOM.Interop;

namespace Zendelor.WOMC.Interop
{
    public class Document
    {
        private readonly Dictionary<string, object> props = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);

        public int DocId { get; set; }
        /// <summary>EDOCLEVEL: 1 page, 2 document, 3 batch.</summary>
        public int LevelId { get; set; }
        public int ParentId { get; set; }
        public int DocState { get; set; }
        public int DocError { get; set; }
        public EDOCPROPEXPANSION PropExpMode { get; set; }

        public object get_PropertyValue(string Name) { object v; return props.TryGetValue(Name, out v) ? v : null; }
        public void set_PropertyValue(string Name, object Value) { props[Name] = Value; }
        /// <summary>Bytes of a binary value, characters of any other; 0 for none.</summary>
        public int get_PropertySize(string Name)
        {
            object v = get_PropertyValue(Name);
            return v == null ? 0 : v is byte[] ? ((byte[])v).Length : Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture).Length;
        }

        static string FileOf(int id) { return Path.Combine(WomStore.Wom("Documents"), id + ".xml"); }

        /// <summary>Reads a stored document.</summary>
        public void Load(int DocId)
        {
            string f = FileOf(DocId);
            if (!File.Exists(f)) throw new ArgumentException("Document " + DocId + " does not exist");
            var x = XElement.Load(f);
            this.DocId = DocId; LevelId = (int)x.Attribute("Level"); ParentId = (int?)x.Attribute("ParentId") ?? 0;
            DocState = (int?)x.Attribute("State") ?? 0; DocError = (int?)x.Attribute("Error") ?? 0;
            PropExpMode = (EDOCPROPEXPANSION)((int?)x.Attribute("PropExpMode") ?? 0);
            props.Clear();
            foreach (var p in x.Elements("Property")) props[(string)p.Attribute("Name")] = WomValue.FromXml(p);
        }

        /// <summary>Stores the document; one without an id gets the next free one (and its BirthDate).</summary>
        public void Commit()
        {
            if (DocId <= 0) { DocId = WomStore.NextId(WomStore.Wom("Documents"), ".xml"); if (!props.ContainsKey("BirthDate")) props["BirthDate"] = DateTime.Now; }
            var x = new XElement("Document", new XAttribute("Id", DocId), new XAttribute("Level", LevelId), new XAttribute("ParentId", ParentId),
                new XAttribute("State", DocState), new XAttribute("Error", DocError), new XAttribute("PropExpMode", (int)PropExpMode),
                props.Select(p => WomValue.ToXml("Property", p.Key, p.Value)));
            WomStore.Save(FileOf(DocId), x);
        }
    }
    [ProgId("WOMC.Document")]
    public class DocumentClass : Document { }
}
