/*
 * Enumerates which image to export: DEFAULT plus parallel F- and R-prefixed sets of four kinds
 * each.
 */
namespace XExportExtensionBG
{
    using System;
    using System.Runtime.InteropServices;

    [Guid("886F4519-5F56-411d-8906-8623F001CF6A")]
    public enum EImageToUse { DEFAULT, FScanImage, FJpegImage, FExtImage, FProcImage, RScanImage, RJpegImage, RExtImage, RProcImage };
}
