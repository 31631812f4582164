/*
 * Works out a file's image format and bit depth lazily and caches both in nullable fields.
 * FileFormat first checks for TIFF and, if so, asks the native TIFF reader for its type; otherwise
 * it takes the JPEG format. BitsPerPixel maps the resulting format to a depth. The native TIFF
 * wrapper held in m_Tiff is closed and freed by Reset, which both Dispose paths reach.
 */
using System;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

namespace BRAROZO.X4D.Imaging
{
    public partial class ImageFormatDetector : IDisposable
    {
        public unsafe ImageFormatDetector(string filePath)
        {
            // Only stores the path. No format is determined until FileFormat or BitsPerPixel is
            // read.
            this.m_FilePath = filePath;
            this.m_Tiff = null;
        }
        //
        // Destructor/finalizer:
        //
        private void __dtor()
        {
            this.Reset();
        }
        ~ImageFormatDetector()
        {
            this.Dispose(false);
        }
        //
        // Properties:
        //
        public string FilePath
        {
            get
            {
                return this.m_FilePath;
            }
        }
        public int BitsPerPixel
        {
            get
            {
                // Computed once from FileFormat and then cached. For example, TiffBinary gives 1,
                // the grey formats give 8, TiffAny and JpegAny give 24, and any other format gives
                // 0.
                if (!this.m_BitsPerPixel.HasValue)
                {
                    int value;
                    switch (this.FileFormat)
                    {
                        case FileFormat.TiffBinary:
                            value = 1;
                            break;
                        case FileFormat.TiffGrey:
                            value = 8;
                            break;
                        case FileFormat.TiffAny:
                            value = 24;
                            break;
                        case FileFormat.JpegGrey:
                            value = 8;
                            break;
                        case FileFormat.JpegAny:
                            value = 24;
                            break;
                        default:
                            value = 0;
                            break;
                    }
                    this.m_BitsPerPixel = new int?(value);
                }
                return this.m_BitsPerPixel.Value;
            }
        }
        public bool IsJpeg
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get
            {
                return this.JpegFormat != FileFormat.Any;
            }
        }
        public unsafe FileFormat FileFormat
        {
            get
            {
                if (!this.m_FileFormat.HasValue)
                {
                    FileFormat value;
                    // Storing a value before the inner checks means the BitsPerPixel read below
                    // finds a cached format and cannot recurse back into this getter.
                    this.m_FileFormat = new FileFormat?(FileFormat.Any);
                    if (this.IsTiff)
                    {
                        this.m_FileFormat = new FileFormat?(FileFormat.TiffAny);
                        // Colour TIFFs map to TiffAny, and any native type not listed maps to
                        // Unknown.
                        switch (Module1.GetTiffType(this.ObtainTiff()))
                        {
                            case CITiffIO.ETiffType.TiffBinary:
                                value = FileFormat.TiffBinary;
                                break;
                            case CITiffIO.ETiffType.TiffGrey:
                                value = FileFormat.TiffGrey;
                                break;
                            case CITiffIO.ETiffType.TiffColor:
                                value = FileFormat.TiffAny;
                                break;
                            default:
                                value = FileFormat.Unknown;
                                break;
                        }
                        this.m_FileFormat = new FileFormat?(value);
                        // This BitsPerPixel read sees TiffAny already cached and so derives 24. It
                        // yields 8 only if m_BitsPerPixel already held 8.
                        if (this.m_FileFormat.Value == FileFormat.TiffAny && this.BitsPerPixel == 8)
                        {
                            this.m_FileFormat = new FileFormat?(FileFormat.TiffGrey);
                        }
                        // Records that this file is not a JPEG.
                        this.m_JpegFormat = new FileFormat?(FileFormat.Any);
                        int? bitsPerPixel;
                        // Binary and grey TIFFs overwrite the cached depth with 1 or 8. Other TIFF
                        // results return early and leave the depth to be derived on demand.
                        switch (this.m_FileFormat.Value)
                        {
                            case FileFormat.TiffBinary:
                                bitsPerPixel = new int?(1);
                                break;
                            case FileFormat.TiffGrey:
                                bitsPerPixel = new int?(8);
                                break;
                            default:
                                return this.m_FileFormat.Value;
                        }
                        this.m_BitsPerPixel = bitsPerPixel;
                    }
                    else
                    {
                        // Non-TIFF files take the JPEG format as their file format; IsJpeg treats
                        // Any as not JPEG.
                        this.m_FileFormat = new FileFormat?(this.JpegFormat);
                    }
                }
                return this.m_FileFormat.Value;
            }
        }
        //
        // Methods:
        //
        private unsafe void Reset()
        {
            CITiffWrapper* tiff = this.m_Tiff;
            if (tiff != null)
            {
                // The wrapper is closed before its 4-byte block is freed. m_Tiff is nulled
                // afterwards, so a second Reset does nothing.
                Module1.CloseTiffFile(tiff);
                Module1.delete(tiff, 4u);
            }
            this.m_Tiff = null;
        }
        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (disposing)
            {
                this.__dtor();
                return;
            }
            this.Reset();
        }
        //
        // IDispose implementation:
        // 
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        // Data members:
        protected bool? m_IsTiff;
        protected FileFormat? m_JpegFormat;
        protected FileFormat? m_FileFormat;
        protected int? m_BitsPerPixel;
        protected string m_FilePath;
        protected unsafe CITiffWrapper* m_Tiff;
    }
}
