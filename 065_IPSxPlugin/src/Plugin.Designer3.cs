// The plug-in settings members that the wizard of the project designer (026) calls, written from its calls (members hold values; methods no job here runs throw).
using System;

namespace IPSxPlugin
{
    public partial class InputFileSettings
    {
        /// <summary>Whether the input asks the user for its files (a browse), which a capture run as a service cannot.</summary>
        public bool IsInteractive { get; set; }
        /// <summary>How the input splits a PDF into page images (its resolution).</summary>
        public PDFConverter PDFConverter { get; set; } = new PDFConverter();
    }
    public partial class OperationStackSettings
    {
        public dynamic AddLineRemoval(params object[] args) { throw new NotImplementedException(); }
        public dynamic AddRotation(params object[] args) { throw new NotImplementedException(); }
    }
}
namespace IPSxPlugin
{
    /// <summary>The elements of an operation stack, in their order.</summary>
    public partial class OperationStack
    {
        public System.Collections.Generic.List<StackElement> Elements { get; } = new System.Collections.Generic.List<StackElement>();
        public dynamic Add(params object[] args) { throw new NotImplementedException(); }
    }
}
namespace IPSxPlugin
{
    public partial class ExtractDataFactory
    {
        public static dynamic MyCreateSettings(params object[] args) { throw new NotImplementedException(); }
    }
}
