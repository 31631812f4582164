using BRAROZO.X4D.CAT.Internal;
using System;
using System.Collections.Generic;

namespace BRAROZO.X4D.CAT
{
    public class Replacements
    {
        public Replacements()
        {
            SimpleReplacements = new List<Replacement>();
            ReplacementClasses = new List<String>();
        }

        internal Replacements Clone()
        {
            Replacements oReplacements = new Replacements();

            oReplacements.AddStandard = this.AddStandard;

            oReplacements.SimpleReplacements = new List<Replacement>();
            foreach (Replacement o in SimpleReplacements)
            {
                oReplacements.SimpleReplacements.Add(o.Clone());
            }

            oReplacements.ReplacementClasses = new List<string>();
            foreach (String o in ReplacementClasses)
            {
                oReplacements.ReplacementClasses.Add(o);
            }

            oReplacements.UserString = this.UserString;
            oReplacements.UserString2 = this.UserString2;

            return oReplacements;
        }

        /// <summary>
        /// Writes this set as one "Replacements" node after the current node and returns the whole
        /// document as a string; the cursor is left where it was on entry.
        /// </summary>
        internal string WriteToXML(Data oData)
        {
            if (!oData.IsNode())
                oData.SetToRoot();

            // do nothing if empty
            if (Empty)
                return (oData.ToString());

            // create replacements structure
            oData.SetToNewSucc("Replacements");

            // set add standard
            if (AddStandard)
                oData.CreateChildStr("AddStandard", Boolean.TrueString);

            // process single char replacements
            if (this.SimpleReplacements != null)
            {
                foreach (Replacement o in this.SimpleReplacements)
                {
                    // Entries with a null slot, a zero character or no replacement text are
                    // skipped, so they are lost on a save and load round trip.
                    if ((o != null) && ((int)o.Char != 0) && !String.IsNullOrEmpty(o.Replacements))
                    {
                        oData.SetToNewSucc("Replacement");

                        // A blank is stored as the marker "<Blank>" and mapped back to a space
                        // when loading.
                        if (o.Char.Value == ' ')
                            oData.SetAttVal("Char", "<Blank>");
                        else
                            oData.SetAttVal("Char", (string)o.Char);

                        oData.SetValStr(o.Replacements);

                        // Returns to the "Replacements" node, so the next entry is created after
                        // this one.
                        oData.SetToPred();
                    }
                }

                // process replacement classes
                foreach (String o in this.ReplacementClasses)
                {
                    // Classes shorter than two characters are dropped, matching the rule in
                    // GetList.
                    if ((o != null) && (o.Length >= 2))
                    {
                        oData.CreateChildStr("Class", o);
                    }
                }
            }

            // store user string if any
            if (!String.IsNullOrEmpty(UserString))
                oData.CreateChildStr("UserString", UserString);

            // store user string 2 if any
            if (!String.IsNullOrEmpty(UserString2))
                oData.CreateChildStr("UserString2", UserString2);

            // Leaves the "Replacements" node.
            oData.SetToPred();

            return (oData.ToString());
        }

        internal string WriteToXML()
        {
            using (Data oData = new Data())
            {
                return (WriteToXML(oData));
            }
        }

        /// <summary>
        /// Clears this set first, so a null, non-node or missing "Replacements" input leaves an
        /// empty set rather than old values.
        /// </summary>
        internal void LoadFromXML(Data oData)
        {
            Clear();

            if (oData == null)
                return;

            if (!oData.IsNode())
                return;

            if (!oData.SetToSucc("Replacements"))
                return;

            // read add standard
            AddStandard = Data.ReadChildBool(oData, "AddStandard", false);

            // multiple replacements
            int[] aiReplacements = oData.GetNamedSuccArr("Replacement");
            if (aiReplacements != null)
            {
                for (int iI = 0; iI < aiReplacements.Length; iI += 1)
                {
                    oData.SetToNode(aiReplacements[iI]);

                    string sChar = oData.GetAttVal("Char");
                    // An empty "Char" attribute would throw here; WriteToXML never writes one.
                    Char cChar = ((sChar == "<Blank>") ? ' ' : sChar[0]);

                    AddReplacement(cChar, oData.GetValStr());

                    oData.SetToPred();
                }
            }

            // replacement classes
            aiReplacements = oData.GetNamedSuccArr("Class");
            if (aiReplacements != null)
            {
                for (int iI = 0; iI < aiReplacements.Length; iI += 1)
                {
                    oData.SetToNode(aiReplacements[iI]);

                    // Classes are loaded as stored, without the length check used when writing.
                    ReplacementClasses.Add(oData.GetValStr());

                    oData.SetToPred();
                }
            }

            // store ALL user str
            UserString = oData.GetChildValStr("UserString", null);

            // store ALL user str 2
            UserString2 = oData.GetChildValStr("UserString2", null);

            // Steps back from the "Replacements" node to the node the caller passed in.
            oData.SetToPred();
        }

        internal void LoadFromXML(string sXML)
        {
            using (Data oData = new Data(sXML))
            {
                LoadFromXML(oData);
            }
        }

        /// <summary>
        /// The user strings are not reset here, so Empty can still be false after Clear.
        /// </summary>
        private void _Clear()
        {
            SimpleReplacements.Clear();
            ReplacementClasses.Clear();
            AddStandard = false;
        }

        private bool _Empty()
        {
            if (AddStandard)                                  return (false);
            if ((SimpleReplacements  != null) &&
                (SimpleReplacements.Count  > 0))              return (false);
            if ((ReplacementClasses != null) &&
                (ReplacementClasses.Count  > 0))              return (false);
            if (!String.IsNullOrEmpty(UserString))            return (false);
            if (!String.IsNullOrEmpty(UserString2))           return (false);

            return (true);
        }

        /// <summary>
        /// Builds one string per rule: a simple rule becomes its character followed by its
        /// replacements, e.g. 'a' with "ao" gives "aao". A rule whose replacement equals its own
        /// character is left out.
        /// </summary>
        internal List<string> GetList()
        {
            List<String> oList = new List<string>();

            if (SimpleReplacements != null)
            {
                foreach (Replacement o in this.SimpleReplacements)
                {
                    // character and replacements needed, replacements must differ from the character
                    if (((int)o.Char != 0) && !String.IsNullOrEmpty(o.Replacements) && (o.Replacements != (string)o.Char))
                    {
                        oList.Add((string)o.Char + o.Replacements);
                    }
                }
            }

            if (ReplacementClasses != null)
            {
                foreach (String o in ReplacementClasses)
                {
                    // at least 2 characters needed, allowed to have character classes with same characters
                    if ((o != null) && (o.Length >= 2))
                    {
                        oList.Add(o);

                        // Every rotation of the class is added as well, so each member leads once:
                        // "abc" gives "abc", "bca", "cab".
                        int[] aiClass = Aux.StringToIntArr(o);

                        for (int iI = 1; iI < aiClass.Length; iI += 1)
                        {
                            // generate leader string
                            string sString = "";

                            // Takes the tail from position iI on, then appends the head before it.
                            for (int iIdx = iI; iIdx < aiClass.Length; iIdx += 1)
                                sString += Aux.IntToString(aiClass[iIdx]);

                            for (int iIdx = 0; iIdx < iI; iIdx += 1)
                                sString += Aux.IntToString(aiClass[iIdx]);

                            oList.Add(sString);
                        }
                    }
                }
            }

            // return result
            return (oList);
        }

        #region public properties

        public List<Replacement> SimpleReplacements { get; set; }

        public void AddReplacement(Char oChar, String sReplacements)
        {
            SimpleReplacements.Add(new Replacement(oChar, sReplacements));
        }

        public List<String> ReplacementClasses { get; set; }

        public Boolean AddStandard { get; set; }

        /// <summary>
        /// Clears simple replacements, replacement classes and add standard
        /// </summary>
        public void Clear()
        {
            _Clear();
        }

        /// <summary>
        /// Operates on fields that reflect dictionary addition parameters. 
        /// Can be null or empty (checks too)
        /// </summary>
        public bool Empty
        {
            get { return (_Empty()); }
        }

        /// <summary>
        /// Make a full copy of Replacements input. Safe operation with protection against null!!!
        /// </summary>
        public static Replacements Copy(Replacements o)
        {
            if (o != null)
                return (o.Clone());
            else
                return (null);
        }

        /// <summary>
        /// If set to a String the string is read and returned in QueryDictionary struct
        /// Can be used to test which alternatives are proposed without building a trie!!!
        /// </summary>
        public String UserString { get; set; }


        /// <summary>
        /// If set to a String the string is read and returned in the second QueryDictionary string (after \n)
        /// Can be used to test which alternatives are proposed without building a trie!!!
        /// </summary>
        public String UserString2 { get; set; }

        #endregion
    }
}
