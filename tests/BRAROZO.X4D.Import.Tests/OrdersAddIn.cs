// The import add-in "Orders" that the worker test deploys (this test assembly): every folder below
// $ZENDELOR_DCORE_ROOT/Orders is an order whose TIFF files become the pages of one batch, through the add-in's Component.
extern alias addin;
using System;
using System.AddIn.Contract.Collections;
using System.IO;
using System.Linq;
using addin::Zendelor.AddIn;
using addin::Zendelor.AddIn.AddInManager;
using addin::Zendelor.AddIn.DCore;
using addin::Zendelor.AddIn.Import;

public class OrdersImportApp : ImportApplication
{
    static readonly string Orders = Path.Combine(Environment.GetEnvironmentVariable("ZENDELOR_DCORE_ROOT") ?? "", "Orders");
    protected OrdersImportApp(IRemoteArgumentArrayContract initArgs) : base(initArgs) { }
    public object FireComponentEventIntPtr(string EventName, object[] Parameters, string[] ParameterTypes)
    {
        return DataScriptDispatcher.FireComponentEventIntPtr(typeof(OrdersImportApp).Assembly, this, EventName, Parameters, ParameterTypes);
    }
    public void FreeWrapperRessources() { WrapperList.FreeWrapperList(); }
    public override EImportScriptResult OnInit() { return EImportScriptResult.eSuccess; }

    public override BatchListItem OnGetFirstBatch()
    {
        string order = Directory.GetDirectories(Orders).OrderBy(d => d).FirstOrDefault();
        return order == null ? null : new BatchListItem(Path.GetFileName(order), "Order " + Path.GetFileName(order), EState.eImpScanned);
    }

    /// <summary>One batch of the order's pages; an order without pages is an import error.</summary>
    public override EImportScriptResult OnImportBatch(string Id)
    {
        string order = Path.Combine(Orders, Id);
        string[] pages = Directory.GetFiles(order, "*.tif").OrderBy(f => f).ToArray();
        SuperDoc batch = Component.CreateBatch();
        batch.UserProperty["BatchId"] = Id;
        SuperDoc document = batch.CreateChild().CreateChild();
        foreach (string file in pages) Component.AssignBLOB(document.CreateChild(), "FScanImage", file);
        Directory.Move(order, Path.Combine(Path.GetDirectoryName(Orders), "Imported" + Id));
        if (pages.Length == 0) return EImportScriptResult.eImportError;
        Component.SendLogMessage("Order " + Id + ": " + pages.Length + " pages", ELogMsgCategory.crMsgAlways, "OnImportBatch");
        return Component.CommitBatch() ? EImportScriptResult.eSuccess : EImportScriptResult.eFailed;
    }
}
