using Xunit;

// 032's DContext wrappers (019's files): scripts reach the context engine's helpers through the object factory.
public class DContextTests
{
    [Fact]
    public void ScriptsCheckVATIdsThroughTheObjectFactory()
    {
        var vat = new Zendelor.AddIn.ObjectFactory(null).CreateVATIdFinder();
        string id = "DE 136695976";
        Assert.True(vat.Check(ref id));
        id = "DE136695977";   // wrong check digit
        Assert.False(vat.Check(ref id));
    }
}
