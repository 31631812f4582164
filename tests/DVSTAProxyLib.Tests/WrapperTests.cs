/*
 * Checks the script-facing wrappers over the engine's COM interop types. Each test wraps a new
 * interop object and builds a small model through the wrapper. It then reads the model back by
 * name, by index and by enumeration.
 */
using System.Collections.Generic;
using Xunit;
using Zendelor.AddIn.DRID;
using Zendelor.AddIn.LibDGraph2;

// The script-facing wrapper object model over the engine interop.
public class WrapperTests
{
    [Fact]
    public void RidWrapperCreatesRegionsAndMapsTheirStateEnums()
    {
        // The wrapper takes the interop object it forwards to.
        var rid = new RID(new Zendelor.DRID.Interop.RIDClass());
        Region field = rid.Regions.Create("Total", ERegionType.riField);
        rid.Regions.Create("Date", ERegionType.riField);

        Assert.Equal(ERegionType.riField, field.RegionType);
        Assert.Equal(EState.riNone, field.State);

        var names = new List<string>();
        // Enumeration yields regions in creation order.
        foreach (Region r in rid.Regions) names.Add(r.Name);
        Assert.Equal(new[] { "Total", "Date" }, names);
        Assert.Null(rid.Regions["Missing"]); // an unknown name gives null
    }

    [Fact]
    public void DGraphWrapperBuildsAndReadsATree()
    {
        // Builds a graph with one "AddIns" node holding two "AddIn" children, each with a string
        // value.
        var dg = new DGraph(new Zendelor.LibDGraph2.Interop.DGraphClass());
        DNode addIns = dg.CreateChild("AddIns");
        addIns.CreateChild("AddIn").SetValueString("Invoice");
        addIns.CreateChild("AddIn").SetValueString("Order");

        Assert.Equal("Invoice", dg.GetDescendant("AddIns").Children[0].GetValueString());
        var values = new List<string>();
        // `GetDescendants` returns every child with the given name, in creation order.
        foreach (DNode n in dg.GetDescendant("AddIns").GetDescendants("AddIn")) values.Add(n.GetValueString());
        Assert.Equal(new[] { "Invoice", "Order" }, values);
    }
}

public class ConfigurationWrapperTests
{
    [Fact]
    public void CidWrapperKeepsDocumentTemplatesByName()
    {
        var cid = new Zendelor.AddIn.DCID.CID(new Zendelor.DCID.Interop.CIDClass());
        cid.DocumentTemplates.Create("Invoice");
        cid.DocumentTemplates.Create("Order");

        // `ItemExists` is an indexed property, so it is read with brackets.
        Assert.True(cid.DocumentTemplates.ItemExists["Order"]);
        Assert.Null(cid.DocumentTemplates["Missing"]);
        var names = new List<string>();
        foreach (Zendelor.AddIn.DCID.DocumentTemplate t in cid.DocumentTemplates) names.Add(t.Name);
        Assert.Equal(new[] { "Invoice", "Order" }, names);

        // Removal is by name; afterwards the name no longer exists.
        cid.DocumentTemplates.Remove("Invoice");
        Assert.False(cid.DocumentTemplates.ItemExists["Invoice"]);
    }
}
