// Stands in, at run time under Mono only, for WPF's PresentationFramework: no WPF application runs here, so Current is null and
// the plug-ins skip their progress windows.
namespace System.Windows
{
    public class Application
    {
        public static Application Current { get { return null; } }
    }
}
