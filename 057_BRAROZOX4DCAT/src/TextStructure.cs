using BRAROZO.X4D.CAT.Internal;
using System;
using System.Collections.Generic;

namespace BRAROZO.X4D.CAT
{
    /// <summary>
    /// Structural information for text, for example paragraphs, lines, etc.
    /// </summary>
    public class TextStructure
    {
        #region internal parts 

        private string _sType;
        private string _sItemType;

        /// <summary>
        /// The type can be set only once; a second call throws, even if it passes the same value.
        /// Null or empty input is ignored and leaves the type unset.
        /// </summary>
        internal void SetType(string value)
        {
            if (_sType != null)
            {
                string sMsg = "try to override the TextStructure type, currently " + _sType;
                sMsg = Msg.ExTxt(sMsg);
                throw new ApplicationException(sMsg);
            }

            if ((value == null) || (value == string.Empty)) return;

            _sType = value;
        }

        #endregion

        public TextStructure()
        {
            TextItems = new List<CAT.TextItems>();
        }

        /// <summary>
        /// The structure type, if existing.
        /// </summary>
        public string Type { get { return (_sType); } }

        /// <summary>
        /// Child item type, must not be set NULL or ""
        /// </summary>
        public string ItemType
        {
            get { return (_sItemType); }
            // An empty string is stored as null, so "" and null compare equal in TextStructureSet
            // lookups.
            set { _sItemType = ((value == "") ? null : value); }
        }

        public List<TextItems> TextItems { get; set; }
    }
}
