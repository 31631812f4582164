/*
 * Checks how a CID's region types turn into region descriptor types: an in-memory CID gets a
 * numeric and a currency region on the document definition "Invoice", the non-public ProjectFake
 * is created over it by reflection, and the test reads the descriptor list it returns.
 */
using System.Collections.Generic;
using System.Reflection;
using BRAROZO.X4D.DCore.Extensions.SearchField2;
using Xunit;
using Zendelor.DCID.Interop;

public class ProjectFakeTests
{
    [Fact]
    public void NumericRegionIsDecimalAndCurrencyRegionIsAmount()
    {
        CID cid = new CIDClass();
        IDocumentTemplate template = cid.DocumentTemplates.Create("Invoice");
        cid.RegionTemplates.Create("Quantity", ERegionType.RR_NUMERIC);
        cid.RegionTemplates.Create("Total", ERegionType.RR_CURRENCY);
        template.Regions.Add("Quantity").IsDocumentRegion = true;
        template.Regions.Add("Total").IsDocumentRegion = true;

        // The type can't be named from the test, so it is found by its full name in the assembly
        // that holds RegionDescriptor; the binding flags also allow a non-public constructor
        // taking the CID.
        var type = typeof(RegionDescriptor).Assembly.GetType("BRAROZO.X4D.DCore.Extensions.SearchField2.ProjectFake");
        object project = System.Activator.CreateInstance(type, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public, null, new object[] { cid }, null);
        var regions = (List<RegionDescriptor>)type.GetMethod("GetAllRegions", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(project, null);

        // Find returns null for a name that isn't in the list, so a missing region fails here with
        // a NullReferenceException rather than an assertion message.
        Assert.Equal(RegionDescriptor.RegionType.Decimal, regions.Find(r => r.Name == "Quantity").Type);
        Assert.Equal(RegionDescriptor.RegionType.Amount, regions.Find(r => r.Name == "Total").Type);
    }
}
