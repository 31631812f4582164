// Stands in for the product's public API IPSx.Api: the members its callers use.
using System.Globalization;

namespace IPSx.Api
{
    public interface IEventListener { }

    public partial interface IPSxField
    {
        string Name { get; }
        object Value { get; set; }
    }

    public sealed partial class IPSxGlobal
    {
        public static IPSxGlobal Instance { get; } = new IPSxGlobal();
        public CultureInfo ParsingCulture { get; set; } = CultureInfo.CurrentCulture;
        public CultureInfo InterfaceCulture { get; set; } = CultureInfo.CurrentUICulture;
    }
}

namespace IPSx.Api
{
    public sealed partial class IPSxGlobalCultures { }
}
