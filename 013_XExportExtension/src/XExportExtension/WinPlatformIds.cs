/*
 * Numeric platform and Windows encoding IDs as used in TrueType cmap tables.
 */
namespace XExportExtension
{
    enum PlatformId
    {
        Apple = 0x0000,
        Mac = 0x0001,
        Iso = 0x0002,
        Win = 0x0003
    }

    enum WinEncodingId
    {
        Symbol = 0x0000,
        Unicode = 0x0001
    }
}
