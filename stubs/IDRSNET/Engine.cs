// Stands in for the OCR/imaging SDK's .NET wrapper IDRSNET: the engine classes the IPSx parts name (recognition and output are the engine's and throw NotImplementedException here).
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
    public partial class CPageRecognition
    {
        public CPageRecognition(params object[] args) { }
        public virtual dynamic CreateOCRParameters(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic ResetOCRParameters(params object[] args) { throw new NotImplementedException(); }
        public virtual dynamic Dispose(params object[] args) { throw new NotImplementedException(); }
    }
    public partial class CPdfOutputParameters : CDocumentOutputParameters
    {
        public dynamic BookHeadFootFilePath { get; set; }
        public dynamic BookmarksMode { get; set; }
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
