/*
 * Holds a list of recognized words, each with text, a bounding box and page and list indexes, plus
 * two list-level flags, for remoting and COM callers. SaveToBuffer writes one "Word" child per
 * entry into a graph, with the flags as root attributes. LoadFromBuffer reads such a buffer back
 * and replaces the current words. A long remoting lease keeps the object reachable through idle
 * periods.
 */
using Zendelor.DRID.Interop;
using Zendelor.LibDGraph2.Interop;
using Zendelor.Verify.Interop;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Runtime.Remoting.Lifetime;
using System.Security.Permissions;

namespace BRAROZO.X4D.WebVerify.Core.InterfaceImpl
{
    //---------------------------------------------------------------------------
    [ComVisible(true)]
    public class TextItemsImpl : System.MarshalByRefObject, ITextItems
    {
        /// <summary>
        /// Lease settings can only be changed while the lease is Initial, so they are set once: 300
        /// minutes of initial life, 10 minutes to wait for a sponsor, and each call raises the
        /// remaining time to at least 60 seconds.
        /// </summary>
        [SecurityPermission(SecurityAction.Demand, Flags = SecurityPermissionFlag.Infrastructure)]
        public override Object InitializeLifetimeService()
        {
            ILease oLease = (ILease)base.InitializeLifetimeService();
            if (oLease.CurrentState == LeaseState.Initial)
            {
                oLease.InitialLeaseTime = TimeSpan.FromMinutes(Convert.ToDouble(300));
                oLease.SponsorshipTimeout = TimeSpan.FromMinutes(Convert.ToDouble(10));
                oLease.RenewOnCallTime = TimeSpan.FromSeconds(Convert.ToDouble(60));
            }
            return oLease;
        }

        private List<WordImpl> _words = new List<WordImpl>();
        
        /// <summary>
        /// Stores the given word by reference, so later edits to that word show up in the list.
        /// </summary>
        internal void AddWord(WordImpl word)
        {
            _words.Add(word);
        }

        //---------------------------------------------------------------------------
        public void AddWord(string Text, int x1, int y1, int x2, int y2, int PageIndex)
        {
            // x1, y1, x2 and y2 become Left, Top, Right and Bottom; ListIndex and
            // OriginalListIndex stay 0, and DisplayText stays null.
            WordImpl newWord = new WordImpl();
            newWord.Text = Text;
            newWord.BoundingBox = new RIDRectImpl(x1, y1, x2, y2);
            newWord.PageIndex = PageIndex;
            _words.Add(newWord);
        }
        //---------------------------------------------------------------------------
        public EAlternativesListSource AlternativesListSource { get; internal set; }
        //---------------------------------------------------------------------------
        public void ClearWords()
        {
            // Only IsListIncomplete is reset here; AlternativesListSource keeps its value.
            IsListIncomplete = false;
            _words.Clear();
        }
        //---------------------------------------------------------------------------
        public bool IsListIncomplete { get; internal set; }
        //---------------------------------------------------------------------------
        public void RemoveWord(int Index)
        {
            // An index past the end is ignored, but a negative one makes RemoveAt throw
            // ArgumentOutOfRangeException.
            if(Index < _words.Count)
                _words.RemoveAt(Index);
        }
        //---------------------------------------------------------------------------
        public Object Tag { get; set; }
        //---------------------------------------------------------------------------
        public Object Words
        {
            get
            {
                // Each read returns a new array, so changing it does not change the list, though
                // the WordImpl objects in it are shared.
                return _words.ToArray();
            }
        }
        //---------------------------------------------------------------------------
        private const String SERIALIZE_TAG_WORD = "Word";
        private const String SERIALIZE_TAG_WORD_TEXT = "Text";
        private const String SERIALIZE_TAG_WORD_X1 = "x1";
        private const String SERIALIZE_TAG_WORD_X2 = "x2";
        private const String SERIALIZE_TAG_WORD_Y1= "y1";
        private const String SERIALIZE_TAG_WORD_Y2 = "y2";
        private const String SERIALIZE_TAG_WORD_PAGEINDEX = "PageIndex";
        private const String SERIALIZE_TAG_WORD_LISTINDEX = "ListIndex";
        private const String SERIALIZE_TAG_WORD_ORIGINALLISTINDEX = "OriginalListIndex";
        private const String SERIALIZE_TAG_WORD_DISPLAYTEXT = "DisplayText";
        private const String SERIALIZE_TAG_ROOT_ATTRIBUTE_ALTERNATIVES_LISTSOURCE = "AlternativesListSource";
        private const String SERIALIZE_TAG_ROOT_ATTRIBUTE_IS_LIST_INCOMPLETE = "IsListIncomplete";
        //---------------------------------------------------------------------------
        public void LoadFromBuffer(ref byte[] pVal)
        {
            // Clearing first makes the buffer replace the list rather than extend it; ClearWords
            // leaves AlternativesListSource alone, so a buffer without that attribute keeps the
            // earlier value.
            ClearWords();
            DGraph dguteGraph = new DGraph();
            dguteGraph.LoadFromBuffer(ref pVal);
            String attributeValue;
            
            // Only the exact text "1" sets the flag; ClearWords has already set it to false.
            if (dguteGraph.Root.get_Attribute(SERIALIZE_TAG_ROOT_ATTRIBUTE_IS_LIST_INCOMPLETE) == "1")
                IsListIncomplete = true;

            attributeValue = dguteGraph.Root.get_Attribute(SERIALIZE_TAG_ROOT_ATTRIBUTE_ALTERNATIVES_LISTSOURCE);
            // A present but non-numeric attribute makes Int32.Parse throw FormatException.
            if (!String.IsNullOrEmpty(attributeValue))
                AlternativesListSource = (EAlternativesListSource)Int32.Parse(attributeValue);

            IDNodeCollection nodes = dguteGraph.GetDescendants(SERIALIZE_TAG_WORD);
            foreach (DNode nodeWord in nodes)
            {
                WordImpl newWord = new WordImpl();

                DNode text = nodeWord.GetDescendant(SERIALIZE_TAG_WORD_TEXT);
                // Text is read only when the node holds a string; otherwise the word's Text stays
                // null.
                if(text != null && text.DataTypeEnum == EDatatypes.natString)
                {
                    newWord.Text = text.GetValueString();
                }
                DNode displayText = nodeWord.GetDescendant(SERIALIZE_TAG_WORD_DISPLAYTEXT);
                if (displayText != null && displayText.DataTypeEnum == EDatatypes.natString)
                {
                    newWord.DisplayText = displayText.GetValueString();
                }
                DNode listIndex = nodeWord.GetDescendant(SERIALIZE_TAG_WORD_LISTINDEX);
                if (listIndex != null)
                {
                    // The index nodes are read without a data type check, unlike the text nodes.
                    newWord.ListIndex = listIndex.GetValueInt();
                }
                IDNode originalListIndex = nodeWord.GetDescendant(SERIALIZE_TAG_WORD_ORIGINALLISTINDEX);
                if (originalListIndex != null)
                {
                    newWord.OriginalListIndex = originalListIndex.GetValueInt();
                }
                IDNode pageIndex = nodeWord.GetDescendant(SERIALIZE_TAG_WORD_PAGEINDEX);
                if (pageIndex != null)
                {
                    newWord.PageIndex = pageIndex.GetValueInt();
                }

                IDNode x1 = nodeWord.GetDescendant(SERIALIZE_TAG_WORD_X1);
                IDNode x2 = nodeWord.GetDescendant(SERIALIZE_TAG_WORD_X2);
                IDNode y1 = nodeWord.GetDescendant(SERIALIZE_TAG_WORD_Y1);
                IDNode y2 = nodeWord.GetDescendant(SERIALIZE_TAG_WORD_Y2);
                int left = 0;
                int top = 0;
                int right = 0;
                int bottom = 0;
                // If any of the four coordinate nodes is missing, the box is all zeros.
                if (x1 != null && x2 != null && y1 != null && y2 != null)
                {
                    left = x1.GetValueInt();
                    top = y2.GetValueInt();
                    right = x2.GetValueInt();
                    bottom = y1.GetValueInt();
                }
                // The constructor takes left, top, right, bottom, so the swapped locals cancel
                // out: x1=10, y1=20, x2=50, y2=30 gives Left 10, Top 20, Right 50, Bottom 30,
                // matching what SaveToBuffer wrote.
                newWord.BoundingBox = new RIDRectImpl(left, bottom, right, top);
                _words.Add(newWord);
            }
        }
        //---------------------------------------------------------------------------
        public byte[] SaveToBuffer()
        {
            DGraph dguteGraph = new DGraph();

            // The flags are written in the forms LoadFromBuffer reads back: "1" or "0", and the
            // enum's integer value.
            dguteGraph.Root.set_Attribute(SERIALIZE_TAG_ROOT_ATTRIBUTE_IS_LIST_INCOMPLETE, IsListIncomplete ? "1" : "0");
            dguteGraph.Root.set_Attribute(SERIALIZE_TAG_ROOT_ATTRIBUTE_ALTERNATIVES_LISTSOURCE, ((Int32)AlternativesListSource).ToString());

            for (int i = 0; i < _words.Count; i++) { 
                WordImpl myWord = _words[i];

                // Words are written in list order, one child per word, and every field is written
                // for every word.
                DNode pWordSelectElement = dguteGraph.CreateChild(SERIALIZE_TAG_WORD, Missing.Value);
                pWordSelectElement.CreateChild(SERIALIZE_TAG_WORD_TEXT, Missing.Value).SetValueString(myWord.Text);
                // Left and Top go to x1 and y1, and Right and Bottom to x2 and y2.
                pWordSelectElement.CreateChild(SERIALIZE_TAG_WORD_X1, Missing.Value).SetValueInt(myWord.BoundingBox.Left);
                pWordSelectElement.CreateChild(SERIALIZE_TAG_WORD_Y1, Missing.Value).SetValueInt(myWord.BoundingBox.Top);
                pWordSelectElement.CreateChild(SERIALIZE_TAG_WORD_X2, Missing.Value).SetValueInt(myWord.BoundingBox.Right);
                pWordSelectElement.CreateChild(SERIALIZE_TAG_WORD_Y2, Missing.Value).SetValueInt(myWord.BoundingBox.Bottom);
                pWordSelectElement.CreateChild(SERIALIZE_TAG_WORD_PAGEINDEX, Missing.Value).SetValueInt(myWord.PageIndex);
                pWordSelectElement.CreateChild(SERIALIZE_TAG_WORD_LISTINDEX, Missing.Value).SetValueInt(myWord.ListIndex);
                pWordSelectElement.CreateChild(SERIALIZE_TAG_WORD_ORIGINALLISTINDEX, Missing.Value).SetValueInt(myWord.OriginalListIndex);
                pWordSelectElement.CreateChild(SERIALIZE_TAG_WORD_DISPLAYTEXT, Missing.Value).SetValueString(myWord.DisplayText);
            }
            return dguteGraph.SaveToBinaryBuffer();
        }
    }
}
