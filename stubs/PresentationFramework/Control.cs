// Stands in, at run time under Mono only, for WPF's PresentationFramework: the control type plug-in factories return (no UI).

namespace System.Windows.Controls
{
    public class Control { }
}
