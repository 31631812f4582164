// Does the capture engine's part for the search-field extender (DCore.Extensions.SearchField2): creates it by ProgId on the
// DCore runtime stand-in, gives the client's CID one document definition "Invoice" whose fields carry SF2 search
// configurations, connects it, fires OnComplete for a one-page document whose free text is made from a text file, and
// prints the fields the searches wrote into the document result (RID).
// Usage: SearchFieldHost.exe <document.txt> <field>=<regular expression>... [<field>=@<table>.<column>[><target field>:<column>] --db <table>.csv]
//   a regular expression search per field; "@table.column" a column match against master data, which the runtime holds
//   compiled from the CSV file (first line the column names, ';' between values); ">target:column" writes a column of
//   the matched row into another field.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using Microsoft.VisualBasic;
using System.Xml.Linq;
using Microsoft.Win32;
using BRAROZO.X4D.CAT.FreeTextBuilder;
using TalneNo.X4D.SearchFieldConfig.Settings;
using Zendelor.DCID.Interop;
using Zendelor.DCore.Interop;
using Zendelor.DRID.Interop;
using Zendelor.LibDGraph2.Interop;
using ERegionType = Zendelor.DCID.Interop.ERegionType;
using Page = BRAROZO.X4D.CAT.FreeTextBuilder.Page;

class Program
{
    static int Main(string[] args)
    {
        if (args.Length < 2)
        {
            Console.Error.WriteLine("usage: SearchFieldHost <document.txt> <field>=<regex>|<field>=@<table>.<column>[><target>:<column>]... [--db <table>.csv]");
            return 2;
        }
        var searches = new List<string>();
        string csv = null;
        for (int i = 1; i < args.Length; i++)
        {
            if (args[i] == "--db" && i + 1 < args.Length) csv = Path.GetFullPath(args[++i]);
            else searches.Add(args[i]);
        }

        // the runtime's store and profile: a folder of its own, the profile in Mono's file registry below it
        string root = Path.Combine(Path.GetTempPath(), "sf2host-" + Guid.NewGuid().ToString("N"));
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(root, "registry"));
        using (RegistryKey cp = Registry.LocalMachine.CreateSubKey(@"Software\Zendelor\Jalnevo\DCore\Profiles\Server\SearchFieldHost\ConnectorProfile"))
            cp.SetValue("Root", root);
        var ctr = new ControllerClass();
        ctr.Attach(@"Server\SearchFieldHost");
        ctr.Connect();

        // the master data: the runtime's CAT database is Db/Database.xml, its compiled dump Db/x4d_db/<table>.xml
        string db = Path.Combine(root, "Db", "x4d_db");
        Directory.CreateDirectory(db);
        var tables = new XElement("Database");
        if (csv != null)
        {
            string[] rows = File.ReadAllLines(csv).Where(r => r.Trim().Length > 0).ToArray();
            string[] columns = rows[0].Split(';');
            string[] bad = rows.Skip(1).Where(r => r.Split(';').Length > columns.Length).ToArray();
            foreach (string r in bad) Console.WriteLine("row skipped, more fields than the header: " + r);
            tables.Add(new XElement("Table", new XAttribute("Name", Path.GetFileNameWithoutExtension(csv)),
                rows.Skip(1).Where(r => !bad.Contains(r)).Select(r => new XElement("Row", r.Split(';').Select((v, i) => new XElement("Col", new XAttribute("Name", columns[i]), v))))));
            new XElement("Database", tables.Elements()).Save(Path.Combine(db, Path.GetFileNameWithoutExtension(csv) + ".xml"));
        }
        tables.Save(Path.Combine(root, "Db", "Database.xml"));

        // the CID: one document definition "Invoice" with a field per search
        CID cid = new CIDClass();
        cid.BaseConfiguration.GlobalParameter.RejectChar = "@";
        IDocumentTemplate template = cid.DocumentTemplates.Create("Invoice");
        var fields = new List<string>();
        foreach (string s in searches)
        {
            int eq = s.IndexOf('=');
            if (eq <= 0) { Console.Error.WriteLine("not a search: " + s); return 2; }
            string name = s.Substring(0, eq), spec = s.Substring(eq + 1);
            DGraph sf2 = new DGraphClass();
            if (spec.StartsWith("@"))
            {
                string[] target = spec.Substring(1).Split('>');
                string[] tc = target[0].Split('.');
                sf2.Root.CreateDescendant("SEARCHTYPE").SetValueInt(2);               // column match
                sf2.Root.CreateDescendant("CONFIG/CmTable").SetValueString(tc[0]);
                sf2.Root.CreateDescendant("CONFIG/CmColumn").SetValueString(tc[1]);
                sf2.Root.CreateDescendant("CONFIG/CmResultColumn").SetValueString(tc[1]);
                var settings = new FieldSettings();
                foreach (string t in target.Skip(1))
                {
                    string[] fc = t.Split(':');
                    settings.PostProcessingSettings.OutputFields.Add(new OutputField { FieldName = fc[0], ColumnName = fc[1] });
                    AddField(cid, template, fields, fc[0], null);
                }
                settings.SaveToDNode(sf2.Root);
            }
            else
            {
                sf2.Root.CreateDescendant("SEARCHTYPE").SetValueInt(1);               // regular expression
                sf2.Root.CreateDescendant("CONFIG/RxRegExp").SetValueString(spec);
            }
            AddField(cid, template, fields, name, sf2);
        }
        cid.Documents.Create("Invoice", "Invoice");
        ctr.Config.CID = cid;
        ctr.set_ExtendedProperty("CATDB2Mode", true);   // the runtime's master data is a compiled dump (Cat-DB-2)

        // the document: one page whose free text holds the lines of the text file
        var page = new Page { ResolutionX = 300, ResolutionY = 300, Width = 2480, Height = 3508, RawLines = new List<Rectangle>() };
        var reco = new RecoResult { RecoName = "text" };
        string[] lines = File.ReadAllLines(args[0]);
        for (int l = 0; l < lines.Length; l++)
        {
            int x = 100;
            foreach (string word in lines[l].Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries))
            {
                var fs = new FuzzyString { RawLineIndex = l };
                foreach (char c in word)
                {
                    fs.Add(new FuzzyChar { Value = c.ToString(), BoundingBox = new Rectangle(x, 100 + 40 * l, 18, 30) });
                    x += 20;
                }
                reco.Add(fs);
                x += 20;
            }
            page.RawLines.Add(new Rectangle(100, 100 + 40 * l, x - 120, 30));
        }
        page.Add(reco);
        var text = new AbstractFreeText { page };
        SuperDoc doc = new SuperDocClass { Id = "D" + Environment.TickCount, Level = 0 };
        doc.set_UserProperty("FFreeText", text.WriteToBuffer());
        RID rid = new RIDClass { Name = "Invoice" };
        foreach (string f in fields) rid.Regions.Create(f, Zendelor.DRID.Interop.ERegionType.riField);

        // the engine's calls: create by ProgId, connect, load the CID, enter the client, fire OnComplete
        var extender = (IExtender)Interaction.CreateObject("DCore.Extensions.SearchField2");
        extender.SetDCore(ctr);
        extender.OnConnect();
        extender.InitializeNewCID();
        extender.OnClientEntered();
        object result = null;
        object parameters = new object[] { doc, rid };
        bool hit = extender.OnFireDataScript(0, "OnComplete", EDataEventType.EventTypeDocument, null, ref result, ref parameters);
        Console.WriteLine("OnComplete: " + (hit ? "fields found" : "nothing found"));
        foreach (string f in fields)
        {
            var field = (IField)rid.Regions[f];
            string line = f + " = \"" + field.Value.Text + "\"";
            if (!string.IsNullOrEmpty(field.Value.Text)) line += " at " + field.Value.BoundingBox.Left + "," + field.Value.BoundingBox.Top;
            var alts = field.Alternatives.Cast<IValue>().Select(a => a.Text).ToList();
            if (alts.Count > 0) line += "  alternatives: " + string.Join(" | ", alts);
            Console.WriteLine(line);
        }
        extender.OnClientLeaved();
        extender.OnDisconnect();

        // what the extender reported to the runtime's log beyond its debug lines (misconfigured searches, failures)
        foreach (string log in Directory.GetFiles(Path.Combine(root, "Log")))
            foreach (string[] l in File.ReadAllLines(log).Select(l => l.Split('\t')).Where(l => l.Length > 5 && IsProblem(l[2])))
                Console.WriteLine("log: " + l[4] + ": " + l[5]);
        ctr.Disconnect();
        try { Directory.Delete(root, true); } catch (IOException) { }
        return 0;
    }

    static bool IsProblem(string category)
    {
        ELogMsgCategory c;
        return Enum.TryParse(category, out c) && (c == ELogMsgCategory.crMsgWarning || c == ELogMsgCategory.crMsgError);
    }

    static void AddField(CID cid, IDocumentTemplate template, List<string> fields, string name, DGraph sf2)
    {
        if (fields.Contains(name)) return;
        IRegionTemplate rt = cid.RegionTemplates.Create(name, ERegionType.sgRegionFreeText);
        if (sf2 != null) rt.set_CustomNode("SF2", sf2);
        template.Regions.Add(name).IsDocumentRegion = true;
        fields.Add(name);
    }
}
