// Stand-in for the file attribute enum of the scripting run-time COM interop assembly (FileAttribute, as MIDL names it).
namespace Zendelor.Scripting.Interop
{
    public enum __MIDL___MIDL_itf_scrrun_0000_0001
    {
        Normal = 0,
        ReadOnly = 1,
        Hidden = 2,
        System = 4,
        Volume = 8,
        Directory = 16,
        Archive = 32,
        Alias = 1024,
        Compressed = 2048,
    }
}
