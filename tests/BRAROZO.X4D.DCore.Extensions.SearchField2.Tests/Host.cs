using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Runtime.Remoting.Messaging;
using System.Runtime.Remoting.Proxies;
using System.Xml.Linq;
using Microsoft.VisualBasic;
using Microsoft.Win32;
using BRAROZO.X4D.CAT.FreeTextBuilder;
using TalneNo.X4D.SearchFieldConfig.Settings;
using Zendelor.DCID.Interop;
using Zendelor.DCore.Interop;
using Zendelor.DRID.Interop;
using Zendelor.LibDGraph2.Interop;
using Zendelor.Verify.Interop;
using ERegionType = Zendelor.DCID.Interop.ERegionType;

/// <summary>What the capture engine does around the extender: a store and profile of its own, the client's CID with SF2
/// search configurations on a document definition "Invoice", master data, documents with free text, and the extender's calls.</summary>
sealed class Host : IDisposable
{
    public readonly string Root = Path.Combine(Path.GetTempPath(), "sf2-tests-" + Guid.NewGuid().ToString("N"));
    public readonly ControllerClass Controller = new ControllerClass();
    public readonly CID Cid = new CIDClass();
    readonly IDocumentTemplate template;
    public readonly List<string> Fields = new List<string>();
    static int profiles;

    static Host()
    {
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Path.GetTempPath(), "sf2-tests-reg-" + Guid.NewGuid().ToString("N")));
    }

    public Host(object component = null)
    {
        string profile = "Test" + System.Threading.Interlocked.Increment(ref profiles);
        using (RegistryKey cp = Registry.LocalMachine.CreateSubKey(@"Software\Zendelor\Jalnevo\DCore\Profiles\Server\" + profile + @"\ConnectorProfile"))
            cp.SetValue("Root", Root);
        Controller.Attach(@"Server\" + profile, component);
        Controller.Connect();
        Cid.BaseConfiguration.GlobalParameter.RejectChar = "@";
        template = Cid.DocumentTemplates.Create("Invoice");
        Cid.Documents.Create("Invoice", "Invoice");
    }

    public void Dispose()
    {
        Controller.Disconnect();
        try { Directory.Delete(Root, true); } catch (IOException) { }
    }

    /// <summary>A field of the document definition; sf2 is its search configuration (null: none).</summary>
    public void Field(string name, DGraph sf2 = null)
    {
        IRegionTemplate rt = Cid.RegionTemplates.Create(name, ERegionType.sgRegionFreeText);
        if (sf2 != null) rt.set_CustomNode("SF2", sf2);
        template.Regions.Add(name).IsDocumentRegion = true;
        Fields.Add(name);
    }

    public static DGraph Regex(string pattern)
    {
        DGraph g = new DGraphClass();
        g.Root.CreateDescendant("SEARCHTYPE").SetValueInt(1);
        g.Root.CreateDescendant("CONFIG/RxRegExp").SetValueString(pattern);
        return g;
    }

    /// <summary>A column match (searchType 2) or table match (3) on a table, with output fields (target field, column).</summary>
    public static DGraph Lookup(int searchType, string table, string column, FieldSettings settings, params string[] targets)
    {
        DGraph g = new DGraphClass();
        g.Root.CreateDescendant("SEARCHTYPE").SetValueInt(searchType);
        string p = searchType == 2 ? "Cm" : "Tb";
        g.Root.CreateDescendant("CONFIG/" + p + "Table").SetValueString(table);
        if (searchType == 2) g.Root.CreateDescendant("CONFIG/CmColumn").SetValueString(column);
        g.Root.CreateDescendant("CONFIG/" + p + "ResultColumn").SetValueString(column);
        settings = settings ?? new FieldSettings();
        for (int i = 0; i + 1 < targets.Length; i += 2)
            settings.PostProcessingSettings.OutputFields.Add(new OutputField { FieldName = targets[i], ColumnName = targets[i + 1] });
        settings.SaveToDNode(g.Root);
        return g;
    }

    /// <summary>Master data as the runtime keeps it: Db/Database.xml (the CAT database) and its compiled dump Db/x4d_db.</summary>
    public void MasterData(string table, string[] columns, params string[][] rows)
    {
        string db = Path.Combine(Root, "Db");
        var t = new XElement("Table", new XAttribute("Name", table),
            rows.Select(r => new XElement("Row", columns.Select((c, i) => new XElement("Col", new XAttribute("Name", c), r[i])))));
        Directory.CreateDirectory(Path.Combine(db, "x4d_db"));
        new XElement("Database", t).Save(Path.Combine(db, "Database.xml"));
        new XElement("Database", t).Save(Path.Combine(db, "x4d_db", table + ".xml"));
    }

    /// <summary>Stores the CID and creates, connects and initialises the extender as the engine does.</summary>
    public IExtender Start()
    {
        Controller.Config.CID = Cid;
        if (Controller.get_ExtendedProperty("CATDB2Mode") == null) Controller.set_ExtendedProperty("CATDB2Mode", true);   // the runtime's master data is a compiled dump
        var extender = (IExtender)Interaction.CreateObject("DCore.Extensions.SearchField2");
        extender.SetDCore(Controller);
        extender.OnConnect();
        extender.InitializeNewCID();
        extender.OnClientEntered();
        return extender;
    }

    /// <summary>A one-page document whose free text holds the lines (one word after another, 40 px a line).</summary>
    public static SuperDoc Document(params string[] lines)
    {
        var reco = new RecoResult { RecoName = "text" };
        var page = new BRAROZO.X4D.CAT.FreeTextBuilder.Page { ResolutionX = 300, ResolutionY = 300, Width = 2480, Height = 3508, RawLines = new List<Rectangle>() };
        for (int l = 0; l < lines.Length; l++)
        {
            int x = 100;
            foreach (string word in lines[l].Split(' '))
            {
                var fs = new FuzzyString { RawLineIndex = l };
                foreach (char c in word) { fs.Add(new FuzzyChar { Value = c.ToString(), BoundingBox = new Rectangle(x, 100 + 40 * l, 18, 30) }); x += 20; }
                reco.Add(fs);
                x += 20;
            }
            page.RawLines.Add(new Rectangle(100, 100 + 40 * l, x - 120, 30));
        }
        page.Add(reco);
        SuperDoc doc = new SuperDocClass { Id = Guid.NewGuid().ToString("N"), Level = 0 };
        doc.set_UserProperty("FFreeText", new AbstractFreeText { page }.WriteToBuffer());
        return doc;
    }

    /// <summary>The document result of "Invoice" with an empty field per region.</summary>
    public RID Result()
    {
        RID rid = new RIDClass { Name = "Invoice" };
        foreach (string f in Fields) rid.Regions.Create(f, Zendelor.DRID.Interop.ERegionType.riField);
        return rid;
    }

    public static string Text(RID rid, string field) { return ((IField)rid.Regions[field]).Value.Text; }

    /// <summary>The verifier as the extender sees it: only its current document is asked for.</summary>
    public sealed class Verifier : RealProxy
    {
        readonly Zendelor.DCore.Interop.Document document = new DocumentClass();
        public Verifier() : base(typeof(IVerifyCore)) { }
        public RID Result { set { document.Result = value; } }
        public override IMessage Invoke(IMessage msg)
        {
            var call = (IMethodCallMessage)msg;
            return new ReturnMessage(call.MethodName == "get_CurrentDocument" ? document : null, null, 0, call.LogicalCallContext, call);
        }
    }
}
