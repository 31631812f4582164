/*
 * Exposes a table line's items indexed by search-field slot, resolving each slot through the
 * owner's FieldCandIndex to an item.
 */
using System;

namespace DContextEngine.Finders
{
    public class CFieldCand
    {
        private TableItems m_Owner;

        internal CFieldCand (TableItems Owner)
        {
            m_Owner = Owner;
        }
        
        public IRecoItem this[int Index] 
        {
            get
            { 
                if (Index < 0) return null;
                if (m_Owner == null) return null;
                if (m_Owner.FieldCandIndex == null) return null;
                if (Index > m_Owner.FieldCandIndex.Ubound) return null;
                int vIdx = m_Owner.FieldCandIndex[Index];
                // Negative, out-of-range or unassigned slots yield null instead of throwing.
                if (vIdx < 0) return null;
                if (vIdx >= m_Owner.Count) return null;
                return m_Owner[vIdx];
            }
        }
    }
}
