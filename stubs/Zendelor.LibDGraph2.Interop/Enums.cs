// Stand-in for the enums of the capture engine's LibDGraph2 COM interop assembly.
using System;

namespace Zendelor.LibDGraph2.Interop
{
    /// <summary>Persist format of a graph; the flags combine a base format with zipping.</summary>
    [Flags]
    public enum EPersistFormat
    {
        pfUnknown = 0,
        pfXML = 1,
        pfBinary = 2,
        pfZipped = 256,
        pfZippedBuffer = 512,
        // spellings the callers use
        ePFUnspecified = pfUnknown,
        ePFINF = pfUnknown,
        kRegistryFormat = pfUnknown,
        PF_XML = pfXML,
        pexml = pfXML,
        peText = pfXML,
        X4_XML_UTF8 = pfXML,
        encUTF8 = pfXML,
        encXMLBuffer = pfXML,
        DGRAPH_BINARY = pfBinary,
        EPF_BINARY = pfBinary,
        PERSIST_GRAPH_BINARY = pfBinary,
        ePFCraz = pfBinary,
        penetDGraph = pfZipped,
        PF_XCP = pfXML | pfZipped,
        ftZipCID = pfXML | pfZipped,
    }

    /// <summary>Data type of a node's value.</summary>
    public enum EDatatypes
    {
        dgtEmpty = 0,
        dgtInt = 1,
        dgtFloat = 2,
        dgtDouble = 3,
        dgtChar = 4,
        dgtString = 5,
        dgtBool = 6,
        dgtNodeReference = 7,
        dgtBlob = 8,
        dgtDateTime = 9,
        // spellings the callers use
        dgtUnknown = dgtEmpty,
        cfgString = dgtString,
        natString = dgtString,
        DATATYPE_STRING = dgtString,
        DATATYPE_INT = dgtInt,
        EDATATYPES_STRING = dgtString,
        EDT_STRING = dgtString,
        edtString = dgtString,
        sgVarTypeString = dgtString,
        EDT_BOOL = dgtBool,
        EDT_DBL = dgtDouble,
        EDT_LONG = dgtInt,
    }
}
