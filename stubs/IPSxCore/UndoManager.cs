// Stands in for the product core IPSxCore: the designer's undo records (the change made last is the current one).
using System.Collections.Generic;

namespace IPSxCore
{
    public static partial class UndoManager
    {
        private static readonly List<object> _changes = new List<object>();

        public static void Add(object change)
        {
            _changes.Add(change);
            CurrentChange = change;
        }

        /// <summary>Records a change of the nodes (e.g. "Move"): one node change per node, taken before the change is made.</summary>
        public static void AddChange(IEnumerable<Node> nodes, string name)
        {
            var changes = new ChangeCollection();
            foreach (var node in nodes)
                changes.Add(new NodePropertyChange { Node = node, Name = name });
            Add(changes);
        }

        /// <summary>Drops the last record (a change that did not happen, e.g. a cancelled drop).</summary>
        public static void CancelLast()
        {
            if (_changes.Count > 0) _changes.RemoveAt(_changes.Count - 1);
            CurrentChange = _changes.Count > 0 ? _changes[_changes.Count - 1] : null;
        }
    }

    public partial class NodePropertyChange
    {
        public Node Node { get; set; }
        public string Name { get; set; }
    }
}
