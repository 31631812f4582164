// The missing part of the plug-in assembly IPSxPlugin: its input namespace, which 065 imports (the input plug-ins are not in the repository).
namespace IPSxPlugin.Input
{
    internal static class InputPlugins { }
}
