namespace XExportExtensionCOM.Properties
{
    /// <summary>The writers' resources. The sRGB colour profile of PDF/A output is read from the system's colour profiles (the resource file is not in the repository); null where none is installed.</summary>
    internal static class Resources
    {
        internal static byte[] sRGB_IEC61966_2_1
        {
            get
            {
                foreach (string dir in new[] { System.Environment.ExpandEnvironmentVariables(@"%WINDIR%\System32\spool\drivers\color"), "/usr/share/color/icc" })
                    if (System.IO.Directory.Exists(dir))
                        foreach (string f in System.IO.Directory.GetFiles(dir, "*", System.IO.SearchOption.AllDirectories))
                            if (System.IO.Path.GetFileName(f).StartsWith("sRGB", System.StringComparison.OrdinalIgnoreCase))
                                return System.IO.File.ReadAllBytes(f);
                return null;
            }
        }
    }
}

namespace XExportExtensionBG.Properties
{
    /// <summary>The same resources under the out-of-process server's root namespace.</summary>
    internal static class Resources
    {
        internal static byte[] sRGB_IEC61966_2_1 => XExportExtensionCOM.Properties.Resources.sRGB_IEC61966_2_1;
    }
}
