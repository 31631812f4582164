// Stands in for the product's missing core IPSxCore: the stream's image hand-over to an output plug-in (its condition, the
// current image, the document it begins) and the output documents and temporary files a run has made.
using System;
using System.Collections.Generic;
using IPSxCore.Expression;

namespace IPSxCore
{
    public partial class StreamContext
    {
        /// <summary>The current image begins a new document.</summary>
        public bool NewDocument { get; set; }
        public bool IsNewDocument() { return NewDocument; }

        /// <summary>Hands the current image to add when the condition holds for it with the stream's variables (no condition, or
        /// an empty one, always holds); true when add took it. A condition that does not parse is a UserException.</summary>
        public bool AddImage(Func<Image, bool> add, BooleanExpression condition)
        {
            if (condition != null && !string.IsNullOrEmpty((string)condition.Expression) && !(bool)condition.Evaluate(GetVariables(), false))
                return false;
            return add(Global.Image);
        }
    }

    public partial class StreamGlobal
    {
        /// <summary>The current image.</summary>
        public Image Image { get; set; }
        /// <summary>The current page's number in the run (1 for the first).</summary>
        public int PageIndex { get; set; }
        /// <summary>The images of the run; below 0 while the total is not known.</summary>
        public int ImageTotalCount { get; set; }
        public int PageCount { get; set; }
        public string Caption { get; set; }
        /// <summary>The documents the output plug-ins have written, in order.</summary>
        public List<string> OutputDocuments { get; } = new List<string>();

        /// <summary>Records a written output document; it becomes the current document's output path, which the destinations send.</summary>
        public void AddOutputDocument(string path)
        {
            OutputDocuments.Add(path);
            if (Document != null) Document.OutputPath = path;
        }
    }

    public partial class Summary
    {
        /// <summary>The temporary files (output documents) the run has made.</summary>
        public int TemporaryFiles { get; set; }
    }
}
