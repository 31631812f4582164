/*
 * Lists barcode symbologies as bit flags, each member on its own bit, so several types can be held
 * in one value. The Description attributes give each member's display text. None is zero, and Any
 * is itself a single bit rather than the empty set.
 */
using System;
using Zendelor.DCat.Interop;
using Zendelor.DCID.Interop;

namespace Zendelor.XClassify.Configurator.JalnevoProject.Interface.BusinessEntities
{
    [Flags]
    public enum BarcodeTypes
    {
        // no type chosen, and a value that could not be read (reset to Any)
        None = 0,
        /// <summary>
        /// As -1 every bit is set, so masking Error with any member returns that member, and
        /// HasFlag is true for each one.
        /// </summary>
        Error = -1,
        [System.ComponentModel.Description("Any")]
        Any = 0x1,
        [System.ComponentModel.Description("Datamatrix")]
        Datamatrix = 0x2,
        [System.ComponentModel.Description("EAN 13")]
        EAN_13 = 0x4,
        [System.ComponentModel.Description("EAN 8")]
        EAN_8 = 0x8,
        [System.ComponentModel.Description("UPC-A")]
        UPC_A = 0x10,
        [System.ComponentModel.Description("UPC-E")]
        UPC_E = 0x20,
        [System.ComponentModel.Description("Interleaved 2 of 5")]
        Interleaved_2_of_5 = 0x40,
        [System.ComponentModel.Description("Code 39")]
        Code_39 = 0x80,
        [System.ComponentModel.Description("Code 93")]
        Code_93 = 0x100,
        [System.ComponentModel.Description("Code 128")]
        Code_128 = 0x200,
        [System.ComponentModel.Description("PDF 417")]
        PDF_417 = 0x400,
        [System.ComponentModel.Description("Postnet")]
        Postnet = 0x800,
        [System.ComponentModel.Description("Patchcode")]
        Patchcode = 0x1000,
        [System.ComponentModel.Description("UCC128/EAN 128")]
        UCC128_EAN_128 = 0x2000,
        [System.ComponentModel.Description("QR Code")]
        QR_Code = 0x4000,
        [System.ComponentModel.Description("MSI Plessey")]
        MSI_Plessey = 0x8000,
        /// <summary>
        /// MSI_Pharma is the highest bit (bit 16), so all types from Any to MSI_Pharma together
        /// equal 0x1FFFF.
        /// </summary>
        [System.ComponentModel.Description("MSI Pharma")]
        MSI_Pharma = 0x10000,
    }
}
