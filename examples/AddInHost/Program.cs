using System;
using System.IO;
using Microsoft.VisualBasic;
using Microsoft.Win32;
using Zendelor.AddIn;
using Zendelor.AddIn.AddInManager;
using Zendelor.DCID.Interop;
using Zendelor.DCore.Interop;
using Zendelor.DRID.Interop;
using Zendelor.LibDGraph2.Interop;
using Zendelor.Scripting.Interop;

/// <summary>
/// The engine controller's part: a runtime root with a client CID whose add-in repository names the data-script
/// add-in "Invoice" (deployed as AddIns/DataScript/Invoice/X4DInvoiceAddIn.dll), the add-in manager created by its
/// ProgId, connected and loaded for the validation role; then a field validation per field of the command line, the
/// document's OnComplete and the global page handler's OnPageExtracted where the add-in has them, and one constraint of
/// the document, on a SuperDoc and the RID built from those fields.
/// </summary>
class Program
{
    static int Main(string[] args)
    {
        if (args.Length < 3)
        {
            Console.Error.WriteLine("usage: AddInHost <document> <constraint> <field>=<value>...");
            return 2;
        }
        string root = Path.Combine(Path.GetTempPath(), "addinhost-" + Guid.NewGuid().ToString("N"));
        Environment.SetEnvironmentVariable("MONO_REGISTRY_PATH", Path.Combine(root, "registry"));
        using (RegistryKey cp = Registry.LocalMachine.CreateSubKey(@"Software\Zendelor\Jalnevo\DCore\Profiles\Server\AddInHost\ConnectorProfile"))
            cp.SetValue("Root", root);
        Directory.CreateDirectory(Path.Combine(root, "Config", "UserTables"));
        File.WriteAllText(Path.Combine(root, "Config", "UserTables", "VSTADebugging.xml"), "<Table />");   // the debug hosts' table
        var ctr = new ControllerClass();
        ctr.Attach(@"Server\AddInHost");
        ctr.Connect();

        // the client's CID: the invoice documents and the add-in repository
        CID cid = new CIDClass();
        cid.DocumentTemplates.Create("Invoice");
        cid.Documents.Create("InvoiceWithPositions", "Invoice");
        cid.Documents.Create("InvoiceWithoutPositions", "Invoice");
        string addInDir = Path.Combine(root, "AddIns");
        string deployed = Path.Combine(addInDir, "DataScript", "Invoice", "X4DInvoiceAddIn.dll");
        Directory.CreateDirectory(Path.GetDirectoryName(deployed));
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "X4DInvoiceAddIn.dll"), deployed);
        var repository = new DGraphClass();
        new AddInEntry(EAddInType.DataScript, "Invoice").SaveToCustomNode(repository.Root.CreateChild("AddIns"));
        cid.BaseConfiguration.set_CustomNode("VSTA", repository);
        ctr.Config.CID = cid;

        var manager = (AddInManager)Interaction.CreateObject("Zendelor.AddIn.AddInManager");
        ((StorageManager)manager.StorageManager).AddInDirectory = addInDir;
        int rc = 0;
        try
        {
            manager.Connect(ctr);
            manager.LoadAddInsForComponentRole(EAddInType.DataScript, "Validation", 1);
            foreach (Zendelor.AddIn.AddInManager.IDocumentInfo doc in manager.GetDocumentInfos())
                Console.WriteLine("document " + doc.Name + ": " + doc.Constraints.Count + " constraints");

            SuperDoc superDoc = new SuperDocClass { Id = "D" + Environment.TickCount, Level = 0 };
            RID rid = new RIDClass { Name = args[0] };
            Dictionary fields = new DictionaryClass();
            for (int i = 2; i < args.Length; i++)
            {
                int eq = args[i].IndexOf('=');
                string name = args[i].Substring(0, eq);
                var field = (IField)rid.Regions.Create(name, Zendelor.DRID.Interop.ERegionType.riField);
                field.Value.Text = args[i].Substring(eq + 1);
                object key = name, item = field;
                fields.Add(ref key, ref item);
            }
            for (int i = 2; i < args.Length; i++)
            {
                string name = args[i].Substring(0, args[i].IndexOf('='));
                if (!manager.ExistsDataEvent(EDataHandlerType.Field, "OnValidate", name)) continue;
                object[] parameters = { rid, rid.Regions[name] };
                Console.WriteLine("OnValidate " + name + ": " + Fire(() => manager.FireDataEvent(EDataHandlerType.Field, "OnValidate", name, ref parameters, false, null)));
            }
            if (manager.ExistsDataEvent(EDataHandlerType.Document, "OnComplete", args[0]))   // the document's handler, else its template's
            {
                object[] parameters = { superDoc, rid };
                Console.WriteLine("OnComplete " + args[0] + ": " + Fire(() => manager.FireDataEvent(EDataHandlerType.Document, "OnComplete", args[0], ref parameters, false, null)));
            }
            if (manager.ExistsDataEvent(EDataHandlerType.Page, "OnPageExtracted", ""))   // the global page handler, on a page of its own
            {
                object[] parameters = { ((Sheet)new SuperDocClass { Id = superDoc.Id + "_1", Level = 0 }.ClassData).FrontPage, 1, 1 };
                Console.WriteLine("OnPageExtracted: " + Fire(() => manager.FireDataEvent(EDataHandlerType.Page, "OnPageExtracted", "", ref parameters, false, null)));
            }
            object[] constraintParameters = { rid, fields };
            Console.WriteLine("constraint " + args[1] + ": " + Fire(() => manager.FireConstraint(args[0], args[1], null, ref constraintParameters)));
            foreach (Zendelor.DRID.Interop.IRegion r in rid.Regions)
                Console.WriteLine(r.Name + " = \"" + ((IField)r).Value.Text + "\" " + r.State + (string.IsNullOrEmpty(r.ErrorDescription) ? "" : " (" + r.ErrorDescription + ")"));
        }
        catch (Exception e)
        {
            Console.WriteLine("refused: " + FirstLine(e));
            rc = 1;
        }
        manager.CleanUp();
        ctr.Disconnect();
        try { Directory.Delete(root, true); } catch (IOException) { }
        return rc;
    }

    static string Fire(Func<object> call)
    {
        try { return Convert.ToString(call()); }
        catch (Exception e) { return "refused: " + FirstLine(e); }
    }

    /// <summary>The innermost message: the add-in manager wraps what the add-in throws into text.</summary>
    static string FirstLine(Exception e)
    {
        while (e.InnerException != null) e = e.InnerException;
        string text = e.Message;
        int at = text.LastIndexOf("Exception: ", StringComparison.Ordinal);
        if (at >= 0) text = text.Substring(at + "Exception: ".Length);
        int nl = text.IndexOf('\n');
        return (nl >= 0 ? text.Substring(0, nl) : text).Trim();
    }
}
