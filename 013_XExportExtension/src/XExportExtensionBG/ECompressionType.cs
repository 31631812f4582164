/*
 * Enumerates the selectable output compression types under a fixed COM GUID.
 */
namespace XExportExtensionBG
{
    using System;
    using System.Runtime.InteropServices;

    [Guid("C73B83A6-314E-4854-BCD2-4B3368D64C14")]
    public enum ECompressionType { DEFAULT, G3, G4, LZW, ZIP, JPEG, NONE };
}
