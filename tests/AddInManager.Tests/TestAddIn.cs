// The data-script add-in the tests load: an entry class as the data-script template makes it, one field handler and
// one document handler with a constraint and a global page handler.
extern alias addin;
using System.AddIn.Contract.Collections;
using addin::Zendelor.AddIn;
using addin::Zendelor.AddIn.AddInManager;
using addin::Zendelor.AddIn.DCore;
using addin::Zendelor.AddIn.DRID;

/// <summary>
/// Each method hands this assembly and this instance to DataScriptDispatcher, or frees the wrapper
/// list; none of them does work of its own.
/// </summary>
public class TestScriptApp : DataScriptApplication
{
    protected TestScriptApp(IRemoteArgumentArrayContract initArgs) : base(initArgs) { }
    public void InitializeAddIn(EAddInStartMode StartMode) { DataScriptDispatcher.InitializeAddIn(typeof(TestScriptApp).Assembly, this, StartMode); }
    public void UpdateHost() { DataScriptDispatcher.UpdateHost(typeof(TestScriptApp).Assembly, this); }
    public void FreeWrapperRessources() { WrapperList.FreeWrapperList(); }
}

[X4DHandler(EDataHandlerType.Field, "Amount")]
public class AmountFieldHandler : FieldHandler
{
    /// <summary>
    /// True only when the field text parses as a decimal in the invariant culture: "12.50" and
    /// "1,234.50" pass, "twelve" and an empty text fail.
    /// </summary>
    public override bool OnValidate(RID Result, Region Region)
    {
        string text = ((Field)Region).Value.Text;
        return decimal.TryParse(text, System.Globalization.NumberStyles.Number, System.Globalization.CultureInfo.InvariantCulture, out _);
    }
}

[X4DHandler(EDataHandlerType.Document, "Invoice")]
public class InvoiceDocumentHandler : DocumentHandler
{
    [X4DConstraintHandler("GrossIsNetPlusVat", EConstraintType.ValidatingConstraint, 10)]
    [X4DUseField("Net")]
    [X4DUseField("Vat")]
    [X4DUseField("Gross")]
    public EValidatingConstraintReturnValue CheckGross(RID Result, FieldDictionary Fields)
    {
        decimal net = Amount(Fields, "Net"), vat = Amount(Fields, "Vat"), gross = Amount(Fields, "Gross");
        // The three X4DUseField attributes above name exactly the fields read here, and the
        // comparison is exact: 100.00 + 19.00 against 119.00 passes, against 120.00 fails.
        return net + vat == gross ? EValidatingConstraintReturnValue.ValidationOK : EValidatingConstraintReturnValue.ValidationFailed;
    }

    static decimal Amount(FieldDictionary fields, string name)
    {
        // decimal.Parse throws on an empty or non-numeric text, so every named field must hold a
        // number.
        return decimal.Parse(((Field)fields[name]).Value.Text, System.Globalization.CultureInfo.InvariantCulture);
    }

    /// <summary>Completes the gross amount from the net and VAT amounts of the result.</summary>
    public override bool OnComplete(SuperDoc SuperDoc, RID Result)
    {
        System.Func<string, decimal> amount = name => decimal.Parse(Result.Regions[name].ToField().Value.Text, System.Globalization.CultureInfo.InvariantCulture);
        Result.Regions["Gross"].ToField().Value.Text = (amount("Net") + amount("Vat")).ToString(System.Globalization.CultureInfo.InvariantCulture);
        // The result depends only on whether SuperDoc.Id is set; Net and Vat must parse, or the
        // method throws before it gets here.
        return SuperDoc.Id != null;
    }
}

[X4DHandler(EDataHandlerType.Page, "")]
public class GlobalPageHandler : PageHandler
{
    /// <summary>
    /// lCommand is not looked at; only the page Id "P1_F" combined with step 2 gives true.
    /// </summary>
    public override bool OnPageExtracted(Page oPage, int lCommand, int lStep) { return oPage.Id == "P1_F" && lStep == 2; }
}

/// <summary>The import add-in the tests load: the entry class as the import template makes it, with one event.</summary>
public class TestImportApp : ImportApplication
{
    protected TestImportApp(IRemoteArgumentArrayContract initArgs) : base(initArgs) { }
    public object FireComponentEventIntPtr(string EventName, object[] Parameters, string[] ParameterTypes)
    {
        return DataScriptDispatcher.FireComponentEventIntPtr(typeof(TestImportApp).Assembly, this, EventName, Parameters, ParameterTypes);
    }
    public void FreeWrapperRessources() { WrapperList.FreeWrapperList(); }
    /// <summary>
    /// The state passed here is the third value the import test expects as "1".
    /// </summary>
    public override addin::Zendelor.AddIn.Import.BatchListItem OnGetFirstBatch()
    {
        return new addin::Zendelor.AddIn.Import.BatchListItem("B0815", "Orders of the day", addin::Zendelor.AddIn.Import.EState.eImpScanned);
    }
}
