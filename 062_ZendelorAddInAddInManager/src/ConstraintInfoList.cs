/*
 * Holds the constraints of one exported entity in two views: a list that gives order and index
 * access, and a dictionary keyed by constraint name for lookups. Constraints are added while the
 * owner builds the entity. Seal then sorts the list by priority and name and seals every
 * constraint, after which Clear and AddConstraint throw. Index order is insertion order before
 * sealing and sorted order after. The explicit IConstraintInfoList2 members forward to the public
 * ones, so both interfaces see the same data.
 */
using System;
using System.Collections.Generic;

namespace Zendelor.AddIn.AddInManager
{
    /// <summary>
    /// List of ConstraintInfo objects.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.ComDefaultInterface(typeof(IConstraintInfoList))]
    [System.Runtime.InteropServices.Guid("E016B72B-4938-4307-B40A-1C3865C072D1")]
    public class ConstraintInfoList : IEnumerable<ConstraintInfo>, System.Collections.IEnumerable, IConstraintInfoList, IConstraintInfoList2
    {
        private List<ConstraintInfo> _Constraints;
        private Dictionary<string, ConstraintInfo> _ConstraintLookup;
        private bool _Sealed;

        public ConstraintInfoList()
        {
            _Constraints = new List<ConstraintInfo>();
            _ConstraintLookup = new Dictionary<string, ConstraintInfo>();
            _Sealed = false;
        }

        internal void Seal()
        {
            _Sealed = true;
            // Sorting happens once, here; the dictionary needs no update because it is keyed by
            // name, not by position.
            _Constraints.Sort(new Comparison<ConstraintInfo>(this.CompareConstraintInfo));

            for (int i = 0; i < _Constraints.Count; i++)
            {
                _Constraints[i].Seal();
            }
        }

        /// <summary>
        /// Orders by ascending Priority, then by culture-sensitive name comparison. For example,
        /// priority 1 named "B" sorts before priority 2 named "A", and two priority-3 constraints
        /// "A" and "B" end up in that order.
        /// </summary>
        private int CompareConstraintInfo(ConstraintInfo x, ConstraintInfo y)
        {
            if ((y == null && x != null) ||
                x.Priority > y.Priority ||
                (x.Priority == y.Priority && String.Compare(x.Name, y.Name) > 0))
            {
                return 1;
            }
            else if ((x == null && y != null) ||
                x.Priority < y.Priority ||
                (x.Priority == y.Priority && String.Compare(x.Name, y.Name) < 0))
            {
                return -1;
            }
            else
            {
                return 0;
            }
        }

        internal void Clear()
        {
            if (_Sealed)
            {
                throw new Exception("List can't be modified");
            }
            
            _Constraints.Clear();
            _ConstraintLookup.Clear();
        }

        internal void AddConstraint(ConstraintInfo cInfo)
        {
            if (_Sealed)
            {
                throw new Exception("List can't be modified");
            }

            // The indexer set replaces an earlier entry with the same name, so the lookup holds
            // the last one added while the list keeps both. A null name makes the dictionary throw
            // before the list is touched.
            _ConstraintLookup[cInfo.Name] = cInfo;
            _Constraints.Add(cInfo);
        }

        internal bool ExistsConstraint(string name)
        {
            return _ConstraintLookup.ContainsKey(name);
        }

        public ConstraintInfo this[int index]
        {
            get { return _Constraints[index]; }
        }

        public ConstraintInfo this[String index]
        {
            get
            {
                ConstraintInfo cInfo = null;
                // A missing name returns null rather than throwing.
                if (_ConstraintLookup.TryGetValue(index, out cInfo))
                {
                    return cInfo;
                }
                return null;
            }
        }

        public Int32 Count
        {
            get { return _Constraints.Count; }
        }

        public IEnumerator<ConstraintInfo> GetEnumerator()
        {
            return _Constraints.GetEnumerator();
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        public bool Exists(string ConstraintName)
        {
            return _ConstraintLookup.ContainsKey(ConstraintName);
        }

        bool IConstraintInfoList2.Exists(string ConstraintName)
        {
            return Exists(ConstraintName);
        }

        ConstraintInfo IConstraintInfoList2.this[int index]
        {
            get { return this[index]; }
        }

        ConstraintInfo IConstraintInfoList2.this[string index]
        {
            get { return this[index]; }
        }

        int IConstraintInfoList2.Count
        {
            get { return Count; }
        }
    }
}
