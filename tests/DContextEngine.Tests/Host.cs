using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using Microsoft.Win32;
using BRAROZO.X4D.CAT.FreeTextBuilder;
using Zendelor.DCID.Interop;
using Zendelor.DCore.Interop;
using Zendelor.DRID.Interop;

/// <summary>What the capture engine does around the context engine: a store and profile of its own, the client's CID,
/// and documents whose pages carry their free text in the user property FFreeText.</summary>
sealed class Host : IDisposable
{
    public readonly string Root = Path.Combine(Path.GetTempPath(), "ctx-tests-" + Guid.NewGuid().ToString("N"));
    public readonly ControllerClass Controller = new ControllerClass();
    public readonly CID Cid = new CIDClass();
    static int profiles;

    static Host()
    {
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(Path.GetTempPath(), "ctx-tests-reg-" + Guid.NewGuid().ToString("N")));
    }

    public Host()
    {
        string profile = "Ctx" + System.Threading.Interlocked.Increment(ref profiles);
        // the document model: pages (level 0) carry their free text in FFreeText
        Directory.CreateDirectory(Path.Combine(Root, "Config"));
        File.WriteAllText(Path.Combine(Root, "Config", "Config.xml"), "<Config><DocLevels Count=\"2\"><Level Index=\"0\"><Property Name=\"FFreeText\" VarType=\"8209\"/></Level><Level Index=\"1\"/></DocLevels></Config>");
        using (RegistryKey cp = Registry.LocalMachine.CreateSubKey(@"Software\Zendelor\Jalnevo\DCore\Profiles\Server\" + profile + @"\ConnectorProfile"))
            cp.SetValue("Root", Root);
        Controller.Attach(@"Server\" + profile, null);
        Controller.Connect();
        Cid.BaseConfiguration.GlobalParameter.RejectChar = "@";
        Cid.DocumentTemplates.Create("Invoice");
        Cid.Documents.Create("Invoice", "Invoice");
        Controller.Config.CID = Cid;
    }

    /// <summary>A document field searched by a regular expression of the search-field engine (SF2).</summary>
    public void RegexField(string name, string pattern)
    {
        var sf2 = new Zendelor.LibDGraph2.Interop.DGraphClass();
        sf2.Root.CreateDescendant("SEARCHTYPE").SetValueInt(1);
        sf2.Root.CreateDescendant("CONFIG/RxRegExp").SetValueString(pattern);
        IRegionTemplate rt = Cid.RegionTemplates.Create(name, Zendelor.DCID.Interop.ERegionType.sgRegionFreeText);
        rt.set_CustomNode("SF2", sf2);
        Cid.DocumentTemplates.get_Item("Invoice").Regions.Add(name).IsDocumentRegion = true;
    }

    /// <summary>Connects the search-field engine (033) as the runtime does, which offers itself as AE::SearchField2.</summary>
    public void StartSearchFields()
    {
        Controller.Config.CID = Cid;
        if (Controller.get_ExtendedProperty("CATDB2Mode") == null) Controller.set_ExtendedProperty("CATDB2Mode", true);
        var extender = (IExtender)Microsoft.VisualBasic.Interaction.CreateObject("DCore.Extensions.SearchField2");
        extender.SetDCore(Controller);
        extender.OnConnect();
        extender.InitializeNewCID();
        extender.OnClientEntered();
    }

    public void Dispose()
    {
        Controller.Disconnect();
        try { Directory.Delete(Root, true); } catch (IOException) { }
    }

    /// <summary>The free text of one page holding the lines (one word after another, 40 px a line, starting at top).</summary>
    public static byte[] FreeText(int top, params string[] lines)
    {
        var reco = new RecoResult { RecoName = "text" };
        var page = new BRAROZO.X4D.CAT.FreeTextBuilder.Page { ResolutionX = 300, ResolutionY = 300, Width = 2480, Height = 3508, RawLines = new List<Rectangle>() };
        for (int l = 0; l < lines.Length; l++)
        {
            int x = 100;
            foreach (string word in lines[l].Split(' '))
            {
                var fs = new FuzzyString { RawLineIndex = l };
                foreach (char c in word) { fs.Add(new FuzzyChar { Value = c.ToString(), BoundingBox = new Rectangle(x, top + 40 * l, 18, 30) }); x += 20; }
                reco.Add(fs);
                x += 20;
            }
            page.RawLines.Add(new Rectangle(100, top + 40 * l, x - 120, 30));
        }
        page.Add(reco);
        return new AbstractFreeText { page }.WriteToBuffer();
    }

    /// <summary>An invoice document (level 1) whose pages (level 0) carry the free texts.</summary>
    public static SuperDoc Document(params byte[][] pages)
    {
        SuperDoc doc = new SuperDocClass { Id = Guid.NewGuid().ToString("N"), Level = 1 };
        foreach (byte[] ft in pages)
        {
            SuperDoc page = doc.CreateChild();
            page.Level = 0;
            page.set_UserProperty("FFreeText", ft);
        }
        return doc;
    }
}
