// Stands in, at run time under Mono only, for WPF's PresentationCore: the list of integers the output context (018) hands the OCR languages in.
using System.Collections;
using System.Collections.Generic;

namespace System.Windows.Media
{
    public sealed class Int32Collection : IEnumerable<int>
    {
        private readonly List<int> _items = new List<int>();
        public void Add(int value) { _items.Add(value); }
        public int Count { get { return _items.Count; } }
        public IEnumerator<int> GetEnumerator() { return _items.GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return _items.GetEnumerator(); }
    }
}
