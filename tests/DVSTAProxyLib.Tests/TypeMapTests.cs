using Microsoft.VisualStudio.Tools.Applications;
using Microsoft.VisualStudio.Tools.Applications.ProxyServices.Helper;
using Xunit;

// The add-in side's type map: a name the host sends resolves to the type the proxy is built as.
public class TypeMapTests
{
    [Fact]
    public void ObjectFactoryNameMapsToItsProxyType()
    {
        var map = CDVSTAHostItemsInitializer.AddTypesToMap(new TypeInfrastructureManager());

        Assert.Equal(typeof(Zendelor.AddIn.ObjectFactory), map.CanonicalNameToTypeMap["DVSTAHostItems, Zendelor.AddIn.ObjectFactory"]);
    }
}
