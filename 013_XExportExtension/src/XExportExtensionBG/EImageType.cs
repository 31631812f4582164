/*
 * Enumerates image colour types: default, binary, gray or colour, under a fixed COM GUID.
 */
namespace XExportExtensionBG
{
    using System;
    using System.Runtime.InteropServices;

    [Guid("DD4B2E69-1877-4107-991C-CAA3350044B3")]
    public enum EImageType { Default, Binary, Gray, Color };
}
