using System.Collections.Generic;

namespace BRAROZO.X4D.WebVerify.Core.Data
{
    /// <summary>
    /// This class contains only the information necessary for dialog display of fields.
    /// </summary>
    public class VerifyGroup : List<VerifyField>
    {
        /// <summary>
        /// read-only group index, will not change over time.
        /// </summary>
        public int Index
        {
            get
            {
                return _index;
            }
        }

        private int _index;

        /// <summary>
        /// create a field group
        /// </summary>
        /// <param name="index"></param>
        public VerifyGroup (int index)
        {
            // The index is fixed here and has no setter, so it stays the same while fields are
            // added to or removed from the group.
            _index = index;
        }

    }
}
