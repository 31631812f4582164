// Stand-in for the capture engine's DCore runtime interop (Zendelor.DCore.Interop): type names as the callers use them.
namespace Zendelor.DCore.Interop
{
    public partial class _Controller { }
    public class Controller : _Controller { }
    public class ControllerClass : Controller { }
    public partial class _Config { }
    public class Config : _Config { }
    public class ConfigClass : Config { }
    public partial class _SuperDoc { }
    public class SuperDoc : _SuperDoc { }
    public class SuperDocClass : SuperDoc { }
    public partial class _Document { }
    public class Document : _Document { }
    public class DocumentClass : Document { }
    public partial class _DocCollection { }
    public class DocCollection : _DocCollection { }
    public class DocCollectionClass : DocCollection { }
    public partial class _Job { }
    public class Job : _Job { }
    public class JobClass : Job { }
    public partial class _Page { }
    public class Page : _Page { }
    public class PageClass : Page { }
    public partial class _Sheet { }
    public class Sheet : _Sheet { }
    public class SheetClass : Sheet { }
    public partial class _Validator { }
    public class Validator : _Validator { }
    public class ValidatorClass : Validator { }
    public partial class _DocHandler { }
    public class DocHandler : _DocHandler { }
    public class DocHandlerClass : DocHandler { }
    public partial class _Utilities { }
    public class Utilities : _Utilities { }
    public class UtilitiesClass : Utilities { }
    public partial class Connector { }
    public partial class ScriptManager { }
    public interface _ICoreEvents2
    {
        ECoreEvents GetEventMask();
        void OnCompCfgChanged();
        void OnConnect();
        void OnDisconnect();
    }
    public interface ICoreEvents2 : _ICoreEvents2 { }
}
