// Stands in for the OCR/imaging SDK's .NET wrapper IDRSNET: the engine classes the IPSx parts name (the recogniser's languages and the document output are in DocumentOutput.cs; text recognition is the engine's and not here).
using System;
using System.Collections.Generic;

namespace IDRSNET
{
    public partial class CAdvancedBinarize
    {
    }
    public partial class CBinarize
    {
    }
    public partial class CDocumentOutputParameters
    {
    }
    public partial class CIhqcParameters
    {
    }
    public partial class CPage
    {
    }
    public partial class CPdfOutputParameters : CDocumentOutputParameters
    {
    }
    public partial class CResize
    {
        public virtual dynamic Dispose(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class IPageSet
    {
    }
    public enum eBookmarksMode { eBookmarksNone, eBookmarksMapping }
}
