/*
 * Bundles the inputs, output, insertion point, flags and page limit of one scan operation. All
 * setters are private, so the values set by the chosen constructor stay fixed.
 */
using System.Collections.Generic;
using IPSxCore;
using System.Linq;

namespace IPSxServiceApi
{
    /// <summary>
    /// Every constructor also copies the UseJalnevoServer setting into the global SystemVariables,
    /// so creating a context has that side effect.
    /// </summary>
    public class ExecutionContext
    {
        /// <summary>
        /// Only Operation and Inputs are set here; Flow, Input, Output, InsertPoint and the flags
        /// keep their defaults, and MaxPages stays 0.
        /// </summary>
        public ExecutionContext(ScanOperation operation, IEnumerable<Node> inputs)
        {
            this.Operation = operation;
            this.Inputs = inputs;

            SystemVariables.UseJalnevoServer = ManagedProjectServiceSettings.Settings.UseJalnevoServer;
        }

        public ExecutionContext(ScanOperation operation, IEnumerable<Node> inputs, Node output)
        {
            this.Operation = operation;
            this.Inputs = inputs;
            this.Output = output;

            SystemVariables.UseJalnevoServer = ManagedProjectServiceSettings.Settings.UseJalnevoServer;
        }

        /// <summary>
        /// When a document node is given as the insertion point, its parent is used instead, so
        /// insertion happens in the containing node. Inputs becomes a one-element list around
        /// input, even when input is null.
        /// </summary>
        public ExecutionContext(DataFlow flow, Node input, Node output, Node insertPoint, bool isRescanning, bool isFreeing, bool isAttaching, ScanOperation operation, uint maxPages = uint.MaxValue)
        {
            this.Flow = flow;
            this.Input = input;
            this.Inputs = new List<Node> { this.Input };
            this.Output = output;
            this.InsertPoint = insertPoint;
            if (insertPoint != null && insertPoint.Type == ItemType.Document)
                this.InsertPoint = insertPoint.Parent;
            this.IsRescanning = isRescanning;
            this.IsFreeing = isFreeing;
            this.IsAttaching = isAttaching;
            this.Operation = operation;
            this.MaxPages = maxPages;

            SystemVariables.UseJalnevoServer = ManagedProjectServiceSettings.Settings.UseJalnevoServer;
        }

        /// <summary>
        /// Input becomes the first element of inputs, or null when inputs is null or empty. This
        /// overload does not set IsAttaching, so it stays false. InsertPoint gets the same
        /// document-to-parent adjustment.
        /// </summary>
        public ExecutionContext(DataFlow flow, IEnumerable<Node> inputs, Node output, Node insertPoint, bool isRescanning, bool isFreeing, ScanOperation operation, uint maxPages = uint.MaxValue)
        {
            this.Input = null;
            this.Flow = flow;
            if(inputs != null && inputs.Count() > 0)
                this.Input = inputs.First();
            this.Inputs = inputs;
            this.Output = output;
            this.InsertPoint = insertPoint;
            if (insertPoint != null && insertPoint.Type == ItemType.Document)
                this.InsertPoint = insertPoint.Parent;
            this.IsRescanning = isRescanning;
            this.IsFreeing = isFreeing;
            this.Operation = operation;
            this.MaxPages = maxPages;

            SystemVariables.UseJalnevoServer = ManagedProjectServiceSettings.Settings.UseJalnevoServer;
        }

        public DataFlow Flow { get; private set; }
        public Node Input { get; private set; }
        public IEnumerable<Node> Inputs { get; private set; }
        public Node Output { get; private set; }
        public Node InsertPoint { get; private set; }
        public bool IsRescanning { get; private set; }
        public bool IsFreeing { get; private set; }
        public bool IsAttaching { get; private set; }
        public ScanOperation Operation { get; private set; }
        /// <summary>
        /// Both flow-based constructors default this to uint.MaxValue, the largest value it can
        /// hold; the other two constructors leave it 0.
        /// </summary>
        public uint MaxPages { get; private set; }
    }
}
