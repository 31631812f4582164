// Stands in for the product's missing core IPSxCore: the capture stream a plug-in works on (its current batch, document and
// page, variables, the export summary) and the export flags of the captured tree.
using System.Collections.Generic;

namespace IPSxCore
{
    public partial class StreamContext
    {
        /// <summary>The current image is to be skipped by the plug-ins.</summary>
        public bool Skipped { get; set; }
        public bool IsSkipped() { return Skipped; }
        /// <summary>The current image is the stream's last.</summary>
        public bool LastImage { get; set; }
        public bool IsLastImage() { return LastImage; }
        /// <summary>The documents of the batch being exported (the current batch, else the current document's): its document nodes not deleted.</summary>
        public int DocumentCount { get { var batch = Global.Batch?.Node ?? Global.Document?.Node?.GetAncestor(ItemType.Batch); return batch == null ? 0 : batch.Children.FindAll(n => Equals((object)n.Type, ItemType.Document) && !n.IsDeleted).Count; } }
    }

    public partial class StreamGlobal
    {
        public Dictionary<string, object> Variables { get; } = new Dictionary<string, object>();
        public Folder Batch { get; set; }
        public Folder Document { get; set; }
        /// <summary>The document whose images the stream hands on: the current one (this stream hands a document's images while it is current).</summary>
        public Folder PendingDocument { get { return Document; } }
        public Summary Summary { get; } = new Summary();
        /// <summary>Clears the export flags of the current batch and document, so they are exported again on a later run.</summary>
        public void ResetExport()
        {
            if (Batch != null && Batch.Node != null) Batch.Node.ResetExportFlag(false);
            if (Document != null && Document.Node != null) Document.Node.ResetExportFlag(true);
        }
    }

    public partial class Summary
    {
        /// <summary>How many output destinations the run still has.</summary>
        public int DestinationsCount { get; set; }
    }

    public partial class Node
    {
        /// <summary>The node has been exported.</summary>
        public bool Exported { get; set; }
        public void ResetExportFlag(bool recursive)
        {
            Exported = false;
            if (recursive) foreach (var child in Children) child.ResetExportFlag(true);
        }
    }

    public partial class UserException : System.Exception
    {
        public UserException(string message) : base(message) { }
        public UserException(string message, System.Exception inner) : base(message, inner) { }
        /// <summary>A message for the user with the caption of its box.</summary>
        public UserException(string message, string caption) : base(message) { Caption = caption; }
        public string Caption { get; private set; }
        /// <summary>A message for the user with the caption of its box and a further text (where to look for the cause).</summary>
        public UserException(string message, string caption, string more) : this(message, caption) { More = more; }
        public string More { get; private set; }
    }
}
