using System;
using System.Reflection;
using System.Runtime.Serialization;
using Xunit;
using DContextEngine;
using DContextEngine.SolutionSupport.Invoices;
using Zendelor.DRID.Interop;
using Zendelor.LibDGraph2.Interop;

/// <summary>The arithmetic checks behind the licence check: the test sets up what Context.Reset sets up after it.</summary>
public class ArithmeticTests
{
    const BindingFlags Any = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Static | BindingFlags.Instance;

    /// <summary>Connect is refused (no licence); then the mappings and options as Reset creates them.</summary>
    static Context Behind(Host h)
    {
        var cfg = new DGraphClass();
        cfg.Root.CreateDescendant("Config");   // the client's context configuration, here without rules
        h.Cid.BaseConfiguration.set_CustomNode("ConText", cfg);
        // the client's master data: the tax rates of Germany (the table and columns of the default database mapping)
        System.IO.Directory.CreateDirectory(System.IO.Path.Combine(h.Root, "Db"));
        System.IO.File.WriteAllText(System.IO.Path.Combine(h.Root, "Db", "Database.xml"),
            "<Database><Table Name=\"Stamm_MWST\"><Row><Col Name=\"LAND\">DE</Col><Col Name=\"MWST1\">19</Col><Col Name=\"MWST2\">7</Col><Col Name=\"MWST3\">0</Col></Row></Table></Database>");
        h.StartSearchFields();
        var ctx = new Context();
        Assert.Throws<ApplicationException>(() => ctx.Connect(h.Controller));
        Assembly a = typeof(Context).Assembly;
        var fm = new CFieldMapping { NetAmount1 = "NetAmount1", TaxAmount1 = "TaxAmount1", TaxRate1 = "TaxRate1", GrossAmount = "GrossAmount",
            TableOfPositionData = "Items", PosQuantity = "Quantity", PosSinglePrice = "Price", PosTotalNetAmount = "Total" };
        a.GetType("DContextEngine.ContextBase").GetField("gFieldMapping", Any).SetValue(null, fm);
        Type g = a.GetType("DContextEngine.ContextGlobals");
        g.GetField("gDatabaseMapping", Any).SetValue(null, Activator.CreateInstance(typeof(CDatabaseMapping), true));
        g.GetField("gArithmeticTolerance", Any).SetValue(null, 0.02);
        g.GetField("gEnablePUTen", Any).SetValue(null, false);
        g.GetField("gDefaultCountryCode", Any).SetValue(null, "DE");
        a.GetType("DContextEngine.RegBase").GetMethod("Reset", Any).Invoke(null, null);   // the currencies of the amount search
        return ctx;
    }

    /// <summary>The invoice check of the item table (its field order: unit, quantity, single price, discount rate, total).</summary>
    static CArithmeticInvoiceChecks LineChecks()
    {
        var finder = (InvoiceTableFinder)FormatterServices.GetUninitializedObject(typeof(InvoiceTableFinder));
        string[] order = { "DefaultQuantityUnitIndex", "DefaultQuantityIndex", "DefaultSinglePriceIndex", "DefaultDiscountRateIndex", "DefaultTotalNetAmountIndex" };
        for (int i = 0; i < order.Length; i++) typeof(InvoiceTableFinder).GetField(order[i], Any).SetValue(finder, i);
        return new CArithmeticInvoiceChecks(finder, null, "DE");
    }

    /// <summary>The footer search as FindFooter runs it: a page with two items (3 x 10,00 and 2 x 35,00) in the
    /// item table, then the footer lines; its configuration as Footer_GetConfig builds it.</summary>
    static RID Footer(params string[] footer)
    {
        string[] lines = new string[3 + footer.Length];
        lines[0] = "Pos Menge Preis Betrag"; lines[1] = "1 3 10,00 30,00"; lines[2] = "2 2 35,00 70,00";
        footer.CopyTo(lines, 3);
        var ft = new BRAROZO.X4D.CAT.FreeText.FreeText();
        ft.ReadFromBuffer(Host.FreeText(100, lines));
        var cft = (DContextEngine.Finders.CFreeText)Activator.CreateInstance(typeof(DContextEngine.Finders.CFreeText), Any, null, new object[] { ft }, null);

        RID rid = new RIDClass { Name = "Invoice" };
        rid.Sheets.Create();
        var items = (ITable)rid.Regions.Create("Items", ERegionType.riTable);
        foreach (string c in new[] { "Quantity", "Price", "Total" }) items.Columns.Create(c, ERegionType.riField);
        for (int r = 1; r <= 2; r++)
        {
            IRow row = items.Rows.Create();
            string[] w = lines[r].Split(' ');
            int x = 140, top = 100 + 40 * r;   // the words' places as Host.FreeText lays them out
            for (int c = 1; c <= 3; c++)
            {
                var f = (IField)row.Regions.get_Item(new[] { "", "Quantity", "Price", "Total" }[c]);
                f.Value.Text = w[c].Replace(',', '.');
                f.BoundingBox.Left = x; f.BoundingBox.Top = top; f.BoundingBox.Right = x + 20 * w[c].Length - 2; f.BoundingBox.Bottom = top + 30;
                f.SheetIndex = 0;
                x += 20 * w[c].Length + 20;
            }
        }
        DGraph cfg = new DGraphClass();
        cfg.Root.CreateChild("MWST", null).SetValueDouble(19);
        cfg.Root.CreateChild("MWST", null).SetValueDouble(7);
        cfg.Root.CreateChild("POSTABLENAME", null).SetValueString("Items");
        cfg.Root.CreateChild("POSVALUENAME", null).SetValueString("Total");
        cfg.Root.CreateChild("MINTOTALFOUND", null).SetValueInt(1);
        cfg.Root.CreateChild("TOLERANCE", null).SetValueDouble(0.02);
        return new DContextEngine.Finders.Footer().ProcessFreetext(null, rid, cfg, cft);
    }

    static string Text(RID rid, string field)
    {
        var f = (IField)rid.Regions.get_Item(field);
        return f == null ? null : f.Value.Text;
    }

    static IField TaxFields(RID rid, string vat)
    {
        rid.Regions.Create("TaxRate1", ERegionType.riField);
        var tax = (IField)rid.Regions.Create("TaxAmount1", ERegionType.riField);
        tax.Value.Text = vat;
        return tax;
    }

    static bool SetFooterTaxRate(Context ctx, RID rid, IField tax, string rate, double net, double vat)
    {
        return (bool)typeof(Context).GetMethod("SetFooterTaxRate", Any).Invoke(ctx, new object[] { rid, "TaxRate1", tax, rate, net, vat });
    }

    [Fact]
    public void AConsistentInvoiceIsAccepted()
    {
        using (var h = new Host())
        {
            Context ctx = Behind(h);
            var checks = LineChecks();
            // items 3 x 10.00 = 30.00 and 2 x 35.00 = 70.00 give the net 100.00
            Assert.True(checks.BuildInCheck(new object[] { "ST", 3.0, 10.0, 0.0, 30.0 }, false));
            Assert.True(checks.BuildInCheck(new object[] { "ST", 2.0, 35.0, 0.0, 70.0 }, false));
            // net 100.00 + VAT 19.00 = gross 119.00, and the items sum to the net: the value of goods
            RID res = Footer("Nettobetrag 100,00 EUR", "MwSt 19% 19,00 EUR", "Gesamtbetrag 119,00 EUR");
            Assert.Equal(new[] { "119.00", "100.00", "19.00", "100.00" }, new[] { Text(res, "TOTAL"), Text(res, "NETTO1"), Text(res, "MWST1"), Text(res, "WARENWERT") });
            Assert.Equal(300, ((IField)res.Regions.get_Item("TOTAL")).BoundingBox.Top);   // read from the gross line
            // 19 % of the net is the VAT: the footer's tax rate is set
            RID rid = new RIDClass { Name = "Invoice" };
            IField tax = TaxFields(rid, "19.00");
            Assert.True(SetFooterTaxRate(ctx, rid, tax, "19", 100.0, 19.0));
            Assert.Equal("19.00", Text(rid, "TaxRate1"));
        }
    }

    [Fact]
    public void AnInconsistentInvoiceIsFlagged()
    {
        using (var h = new Host())
        {
            Context ctx = Behind(h);
            var checks = LineChecks();
            Assert.False(checks.BuildInCheck(new object[] { "ST", 3.0, 10.0, 0.0, 25.0 }, false));      // 3 x 10.00 is no 25.00
            Assert.False(checks.BuildInCheck(new object[] { "ST", 19.0, 10.0, 0.0, 1.9 }, false));      // fits as 19 x 10.00 / 100, but 19 is a VAT rate
            RID res = Footer("Nettobetrag 100,00 EUR", "MwSt 19% 19,00 EUR", "Gesamtbetrag 120,00 EUR");  // 100.00 + 19.00 is no 120.00
            // the printed gross is not taken: the total is net + VAT, with no place on the page
            Assert.Equal(new[] { "119.00", "100.00", "19.00" }, new[] { Text(res, "TOTAL"), Text(res, "NETTO1"), Text(res, "MWST1") });
            Assert.Equal(0, ((IField)res.Regions.get_Item("TOTAL")).BoundingBox.Bottom);
            RID rid = new RIDClass { Name = "Invoice" };
            IField tax = TaxFields(rid, "21.00");
            Assert.False(SetFooterTaxRate(ctx, rid, tax, "19", 100.0, 21.0));                         // 19 % of 100.00 is no 21.00
            Assert.Equal("", Text(rid, "TaxRate1"));                                                   // the rate stays empty
        }
    }

    [Fact]
    public void TaxRateToleranceHoldsUnderAGermanCulture()
    {
        var culture = System.Threading.Thread.CurrentThread.CurrentCulture;
        using (var h = new Host())
            try
            {
                Context ctx = Behind(h);
                System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("de-DE");
                RID rid = new RIDClass { Name = "Invoice" };
                Assert.False(SetFooterTaxRate(ctx, rid, TaxFields(rid, "19.40"), "19", 100.0, 19.4));   // 0.40 off is beyond the tolerance 0.02
            }
            finally { System.Threading.Thread.CurrentThread.CurrentCulture = culture; }
    }

    [Fact]
    public void ASingleValueIsStrictlyLessOrGreaterThanNoEqualElement()
    {
        var items = new double[] { 4.0, 5.0, 6.0 };
        Assert.Equal(new[] { false, false, true }, DContextEngine.Finders.RuleHelpers.Less(5.0, items));      // 5 < {4,5,6}
        Assert.Equal(new[] { true, false, false }, DContextEngine.Finders.RuleHelpers.Greater(5.0, items));   // 5 > {4,5,6}
    }

    [Fact]
    public void ASingleValueIsLessOrGreaterEqualToAnEqualElement()
    {
        var items = new double[] { 4.0, 5.0, 6.0 };
        Assert.Equal(new[] { false, true, true }, DContextEngine.Finders.RuleHelpers.LessEqual(5.0, items));      // 5 <= {4,5,6}
        Assert.Equal(new[] { true, true, false }, DContextEngine.Finders.RuleHelpers.GreaterEqual(5.0, items));   // 5 >= {4,5,6}
    }
}
