// Stands in for the native C++ imaging engine (CIImage, CIImageGrey, CECCharBuffer, CITiffIO, ...)
// that the mixed-mode imaging assembly was linked against. Each native object is a small block
// (vtable slot, reference count at offset 4, key) whose data lives in ImagingEngine.Store.
using System;
using System.Runtime.InteropServices;
using ImagingEngine;

public struct CECObject { public int m_Vtbl; public int m_RefCount; public int m_Key; public int m_Pad; }

public struct CECPoint { public int x; public int y; }

public unsafe struct CIImage
{
    public int m_Vtbl; public int m_RefCount; public int m_Key; public int m_Pad;
    public int GetImageWidth() { return Store.Raster(m_Key).Width; }
    public int GetImageHeight() { return Store.Raster(m_Key).Height; }
    public void SetImagePoint(CECPoint* p) { Store.Raster(m_Key).SetOrigin(p); }
    public CECPoint* GetImagePoints() { return Store.Raster(m_Key).Origin; }
    public void SetImageOrigin(float xRes, float yRes) { Raster r = Store.Raster(m_Key); r.XRes = xRes; r.YRes = yRes; }
}

public unsafe struct CIImageGrey
{
    public int m_Vtbl; public int m_RefCount; public int m_Key; public int m_Pad;
    public int GetGreyWidth() { return Store.Raster(m_Key).Width; }
    public int GetGreyHeight() { return Store.Raster(m_Key).Height; }
    public void SetGreyPoint(CECPoint* p) { Store.Raster(m_Key).SetOrigin(p); }
}

public struct CIImageColour { public int m_Vtbl; public int m_RefCount; public int m_Key; public int m_Pad; }
public struct CIImageVec { public int m_Vtbl; public int m_RefCount; public int m_Key; public int m_Pad; }
public struct CIImageGreyVec { public int m_Vtbl; public int m_RefCount; public int m_Key; public int m_Pad; }
public struct CECCharBuffer { public int m_Vtbl; public int m_RefCount; public int m_Key; public int m_Pad; }
public struct CITiffWrapper { public int m_Key; }

/// <summary>
/// Holds only the first eleven fields of the Windows BITMAPV4HEADER, which take 40 bytes and have
/// the BITMAPINFOHEADER layout; the Windows struct goes on with colour masks, colour space,
/// endpoints and gamma to 108 bytes, so sizeof here is not its size.
/// </summary>
public struct BITMAPV4HEADER
{
    public uint bV4Size; public int bV4Width; public int bV4Height; public ushort bV4Planes; public ushort bV4BitCount;
    public uint bV4V4Compression; public uint bV4SizeImage; public int bV4XPelsPerMeter; public int bV4YPelsPerMeter;
    public uint bV4ClrUsed; public uint bV4ClrImportant;
}

public static class CITiffIO
{
    public enum ETiffType { TiffUnknown = 0, TiffBinary = 1, TiffGrey = 2, TiffColor = 3 }
    public enum ETiffCompression { None = 1, CCITTRle = 2, CCITTFax3 = 3, CCITTFax4 = 4, LZW = 5, Jpeg = 7, ZLib = 8, PackBits = 32773 }
}

public static class CIJPegIO
{
    public enum EJPegType { JpegUnknown = 0, JpegGreyscale = 1, JpegColor = 2 }
}
