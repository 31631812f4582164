using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using BRAROZO.X4D.CAT.Internal;

namespace BRAROZO.X4D.CAT
{
    /// <summary>
    /// Text structural information for text
    /// </summary>
    public class TextStructureSet
    {
        #region private members

        List<TextStructure>    _oList;
        Dictionary<string,int> _oDict;

        /// <summary>
        /// The type is the dictionary key, so a null type is rejected; a duplicate type throws from
        /// Dictionary.Add before the list is changed.
        /// </summary>
        private void _Add(TextStructure oTextStructure)
        {
            if (oTextStructure == null)
            {
                string sMsg = "cannot add empty structures to TextStructureSet";
                sMsg = Msg.ExTxt(sMsg);
                throw new ApplicationException(sMsg);
            }
            if (oTextStructure.Type == null)
            {
                string sMsg = "cannot add text structures with empty type to TextStructureSet";
                sMsg = Msg.ExTxt(sMsg);
                throw new ApplicationException(sMsg);
            }
            _oDict.Add (oTextStructure.Type, _oList.Count);
            _oList.Add (oTextStructure);
        }

        /// <summary>
        /// Collects the target-type indices reachable from item iNth of structure sType. An unknown
        /// sType throws KeyNotFoundException. An empty target means structures with no item type.
        /// </summary>
        private int[] GetEntries (string sType, int iNth, string sTarget)
        {
            int iIndex = _oDict[sType];
            TextStructure oStruct = _oList[iIndex];

            if ((iNth < 0) ||   (iNth >= oStruct.TextItems.Count)) return (new int[0]);

            if (sTarget == string.Empty) sTarget = null;

            List<int> oResult = new List<int>();

            // find maximal index (for array allocation)
            int iMaxIndex = -1;
            foreach (TextStructure oTemp in _oList)
            {
                if (oTemp.ItemType != sTarget) continue;
                foreach (TextItems oItems in oTemp.TextItems)
                {
                    foreach (int iTemp in oItems.Indices)
                    {
                        if (iTemp > iMaxIndex) iMaxIndex = iTemp;
                    }
                }
            }
            // Sized from the largest index found in any target-type structure, so each occurrence
            // is reported once; larger indices are skipped later.
            bool[] ai3Found = new bool[iMaxIndex + 1];
            
            // find entries
            List<int> oStructMap = new List<int>();
            {
                // Running totals of item counts: counts 3 and 2 give 0, 3, 5, and the last value
                // is the size of the visited array.
                int iTemp = 0;
                oStructMap.Add(iTemp);
                foreach (TextStructure o in _oList)
                {
                    iTemp += o.TextItems.Count;
                    oStructMap.Add(iTemp);
                }
            }
            bool[] ai3Visited = new bool [oStructMap[oStructMap.Count - 1]];
            // Marks the start item so cycles back to it stop the recursion.
            ai3Visited [oStructMap[iIndex] + iNth] = true;

            AddStructEntries (oStruct, iNth, sTarget, ai3Visited, ai3Found, oStructMap, oResult);

            return (oResult.ToArray());
        }

        /// <summary>
        /// Depth-first walk: at a target-type structure the item's indices are emitted in order of
        /// first sight; otherwise each index is taken as an item number and followed.
        /// </summary>
        private void AddStructEntries (TextStructure oStruct, int iNth, string sTarget,
                                       bool[] oVisited, bool[] oFound,
                                       List<int> oMap, List<int> oDst)
        {
            if ((iNth < 0) ||
                (iNth >= oStruct.TextItems.Count)) return;

            TextItems oItems = oStruct.TextItems[iNth];

            if (oStruct.ItemType == sTarget)
            {
                for (int iI = 0; iI < oItems.Indices.Count; iI += 1)
                {
                    int iOccIndex = oItems.Indices[iI];
                    if (iOccIndex<0) continue;
                    if (iOccIndex>=oFound.Length) continue;

                    if (!oFound [iOccIndex])
                    {
                        oFound [iOccIndex] = true;
                        oDst.Add (iOccIndex);
                    }
                }
                return;
            }

            // The walk continues in the same structure, so the indices in a non-target structure
            // refer to its own items.
            int iIndex = _oDict [oStruct.Type];
            TextStructure oTempStruct = _oList [iIndex];

            for (int iI = 0; iI < oItems.Indices.Count; iI += 1)
            {
                iNth = oItems.Indices [iI];
                int index = oMap[iIndex] + iNth;
                if (iNth < 0) continue;
                if (iNth >= oTempStruct.TextItems.Count) continue;

                int iTempIndex = index;
                if (iTempIndex<0) continue;
                if (iTempIndex>=oVisited.Length) continue;

                if (!oVisited [iTempIndex])
                {
                    oVisited [iTempIndex] = true;
                    AddStructEntries (oTempStruct, iNth, sTarget,
                                      oVisited, oFound, oMap, oDst);
                }
            }
        }

        #endregion

        /// <summary>
        /// Create text structure set
        /// </summary>
        public TextStructureSet()
        {
            _oList = new List<TextStructure>();
            _oDict = new Dictionary<string, int>();
        }

        /// <summary>
        /// List of all structures
        /// </summary>
        public ReadOnlyCollection<TextStructure> TextStructures
        {
            get { return (new ReadOnlyCollection<TextStructure>(_oList)); }
        }

		/// <summary>
		/// Get a structure specified by type, or set it (adding it if not yet present)
		/// </summary>
		/// <param name="sType">Type of the structure.</param>
		public TextStructure this[string sType]
		{
			get { return(_oList[_oDict[sType]]); }
			set {
			   // An existing type is replaced in place, keeping its position; the new value's type
			   // is not checked against the key.
			   if (_oDict.ContainsKey (sType)) {
			       _oList[_oDict[sType]] = value;
			       return;
			   }
			   Add (value);
			}
		}

		/// <summary>
		/// Add a new structure
		/// </summary>
		public void Add(TextStructure oTextStructure)
		{
			_Add (oTextStructure);
		}

        /// <summary>
        /// Removes a structure region from TextStructureSet based upon type
        /// </summary>
        public void RemoveStructure(string sType)
        {
			if (!_oDict.ContainsKey (sType)) return;

			// Removing from the list shifts the later structures down, so their stored positions
			// are lowered by one to stay in step.
			int iIndex = _oDict[sType];
			_oList.RemoveAt (iIndex);
			_oDict.Remove (sType);

			// Iterates over a copy of the keys, because changing a dictionary value while
			// enumerating its keys throws.
			foreach (string sKey in new List<string>(_oDict.Keys))
			{
				if (_oDict[sKey] > iIndex) _oDict[sKey] -= 1;
			}
		}

        /// <summary>
        /// Removes all text structure regions from TextStructureSet
        /// </summary>
        public void RemoveAllStructures()
        {
            _oDict = new Dictionary<string, int>();
            _oList = new List<TextStructure>();
		}

		/// <summary>
		/// Returns all text item indices of the specified structure portion. A text structure is specified by its type 
		/// and an index into the structure.
		/// </summary>
		/// <param name="sType">Type of the structure the specified portions belong to.</param>
		/// <param name="iNth">Index that specifies the portion of the structure.</param>
		/// <param name="sTargetType">Type of the structure that the desired entries belong to. I. e., to get all entry indices of a line use "Line" as sTargetType.</param>
		public int[] GetEntryIndices(string sType, int iNth, string sTargetType)
		{
			return (GetEntries(sType, iNth, sTargetType));
		}
	}
}
