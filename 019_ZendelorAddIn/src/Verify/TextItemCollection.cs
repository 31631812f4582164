using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;		// for EditorBrowsableState
using System.Runtime.InteropServices;
using Zendelor.Verify.Interop;
using Zendelor.LibDGraph2.Interop;

namespace Zendelor.AddIn.Verify
{
    /// <summary>
    /// Represents the read only collection of recognized text items
    /// </summary>
	[ComVisible(false)]
	[CLSCompliant(true)]
    public class TextItemReadOnlyCollection
    {
        /// <summary>
        /// These tag names must match those in TextItemCollection, which writes the graph that this
        /// class reads.
        /// </summary>
        private const string SERIALIZE_TAG_WORD = "Word";
        private const string SERIALIZE_TAG_WORD_TEXT = "Text";
        private const string SERIALIZE_TAG_WORD_X1 = "x1";
        private const string SERIALIZE_TAG_WORD_X2 = "x2";
        private const string SERIALIZE_TAG_WORD_Y1 = "y1";
        private const string SERIALIZE_TAG_WORD_Y2 = "y2";
        private const string SERIALIZE_TAG_WORD_PAGEINDEX = "PageIndex";
        private const string SERIALIZE_TAG_WORD_LISTINDEX = "ListIndex";
        private const string SERIALIZE_TAG_WORD_ORIGINALLISTINDEX = "OriginalListIndex";
        private const string SERIALIZE_TAG_WORD_DISPLAYTEXT = "DisplayText";
        private const string SERIALIZE_TAG_ROOT_ATTRIBUTE_ALTERNATIVES_LISTSOURCE = "AlternativesListSource";
        private const string SERIALIZE_TAG_ROOT_ATTRIBUTE_IS_LIST_INCOMPLETE = "IsListIncomplete";

        #region Internal Fields
        /// <summary>
        /// The collection is read from this object once, in the constructor. Later changes to the
        /// COM object do not show up in Words.
        /// </summary>
        internal ITextItems m_InternalCOMObject;
        #endregion

        #region Private Fields
        private ReadOnlyCollection<Word> _Words;
        private bool _IsListIncomplete;
        private EAlternativesListSource _AlternativesListSource;
		#endregion
		
		#region Constructor
		/// <summary>
		/// Creates text item read only collection
		/// </summary>
		/// <param name="value">Interface return by verify job</param>
        public TextItemReadOnlyCollection(ITextItems value)
        {
            m_InternalCOMObject = value;
            _IsListIncomplete = false;
            _Words = null;

            CreateList();
        }
        #endregion
		
        #region Private Methods
        /// <summary>
        /// Copies the COM object's content through a byte buffer into a DGraph, then reads the root
        /// attributes and every Word node into a fixed list.
        /// </summary>
        private void CreateList()
        {
            
            List<Word> StaticList = new List<Word>();

            try
            {
                // create a DGraph from the COM object
                DGraph DGraph = new DGraphClass();
                byte[] Buffer;
                Buffer = m_InternalCOMObject.SaveToBuffer();

                DGraph.LoadFromBuffer(ref Buffer);

                DNodeCollection AllWords = DGraph.GetDescendants(SERIALIZE_TAG_WORD);

                DNode Word;

                string attributeIsListIncomplete = DGraph.Root.get_Attribute(SERIALIZE_TAG_ROOT_ATTRIBUTE_IS_LIST_INCOMPLETE);
                // Only the exact string "1" counts as incomplete. A missing attribute, "0" or any
                // other value gives false. This matches the "1"/"0" that SaveToCOMObject writes.
                if (attributeIsListIncomplete == "1")
                {
                    _IsListIncomplete = true;
                }
                else
                {
                    _IsListIncomplete = false;
                }

                string attributeListSource = DGraph.Root.get_Attribute(SERIALIZE_TAG_ROOT_ATTRIBUTE_ALTERNATIVES_LISTSOURCE);
                // An empty attribute leaves the field at its current value, which on a new
                // instance is the enum's zero value. A non-numeric value makes Convert.ToInt32
                // throw, which ends the load; the words read up to that point are still kept.
                if (attributeListSource.Length > 0)
                {
                    // The integer is cast as it stands, so a number with no named enum member
                    // still ends up in the field.
                    _AlternativesListSource = (EAlternativesListSource)Convert.ToInt32(attributeListSource);
                }

                DIterator Iterator = AllWords.Iterator;
                // The loop ends only when CurrentNode returns null, so Iterator.Next() must run on
                // every pass or the loop never ends.
                while ((Word = Iterator.CurrentNode) != null)
                {
                    Word NewWord = new Word();

                    // text
                    DNode TextNode = Word.GetDescendant(SERIALIZE_TAG_WORD_TEXT);
                    // A Text node of any other data type is ignored, and the word keeps the empty
                    // string set by its constructor.
                    if (TextNode != null && TextNode.DataTypeEnum == EDatatypes.DATATYPE_STRING)
                    {
                        NewWord._Text = TextNode.GetValueString();
                    }

                    // display text
                    DNode DisplayTextNode = Word.GetDescendant(SERIALIZE_TAG_WORD_DISPLAYTEXT);
                    if (DisplayTextNode != null && DisplayTextNode.DataTypeEnum == EDatatypes.DATATYPE_STRING)
                    {
                        NewWord._DisplayText = DisplayTextNode.GetValueString();
                    }

                    // list index
                    DNode ListIndexNode = Word.GetDescendant(SERIALIZE_TAG_WORD_LISTINDEX);
                    // A missing or non-integer index leaves -1 from the Word constructor. Readers
                    // can use -1 to tell an absent value from a stored index 0.
                    if (ListIndexNode != null && ListIndexNode.DataTypeEnum == EDatatypes.DATATYPE_INT)
                    {
                        NewWord._ListIndex = ListIndexNode.GetValueInt();
                    }

                    // original list index
                    DNode OriginalListIndexNode = Word.GetDescendant(SERIALIZE_TAG_WORD_ORIGINALLISTINDEX);
                    if (OriginalListIndexNode != null && OriginalListIndexNode.DataTypeEnum == EDatatypes.DATATYPE_INT)
                    {
                        NewWord._OriginalListIndex = OriginalListIndexNode.GetValueInt();
                    }

                    // page index
                    DNode PageIndexNode = Word.GetDescendant(SERIALIZE_TAG_WORD_PAGEINDEX);
                    if (PageIndexNode != null && PageIndexNode.DataTypeEnum == EDatatypes.DATATYPE_INT)
                    {
                        NewWord._PageIndex = PageIndexNode.GetValueInt();
                    }

                    // bounding box
                    DNode x1Node = Word.GetDescendant(SERIALIZE_TAG_WORD_X1),
                            x2Node = Word.GetDescendant(SERIALIZE_TAG_WORD_X2),
                            y1Node = Word.GetDescendant(SERIALIZE_TAG_WORD_Y1),
                            y2Node = Word.GetDescendant(SERIALIZE_TAG_WORD_Y2);

                    int x1 = 0, x2 = 0, y1 = 0, y2 = 0;
                    // All four coordinates must be present, or the box becomes 0,0,0,0, not the -1
                    // box of the parameterless constructor. For example, if only x1, x2 and y1
                    // exist, the box is 0,0,0,0. The data type is not checked here, unlike the
                    // other fields.
                    if (x1Node != null && x2Node != null && y1Node != null && y2Node != null)
                    {
                        x1 = x1Node.GetValueInt();
                        x2 = x2Node.GetValueInt();
                        y1 = y1Node.GetValueInt();
                        y2 = y2Node.GetValueInt();
                    }
                    // The BoundingBox constructor takes its arguments in the order x1, x2, y1, y2,
                    // not x1, y1, x2, y2.
                    NewWord._BoundingBox = new BoundingBox(x1, x2, y1, y2);
                    StaticList.Add(NewWord);

                    Iterator.Next();
                }

                // Whether or not loading throws, Words is set to a list, so it is never null after
                // construction. Any failure leaves only the words read before it.
                _Words = new ReadOnlyCollection<Word>(StaticList);
            }
            catch (Exception)
            {
                _Words = new ReadOnlyCollection<Word>(StaticList);
            }

            _Words = new ReadOnlyCollection<Word>(StaticList);
        }
        #endregion
		
        /// <summary>
        /// Represents the list of words
        /// </summary>
        public ReadOnlyCollection<Word> Words
        {
            get
            {
                return this._Words;
            }
        }

        /// <summary>
        /// Returns whether the list of words is incomplete (i.e. more entries beyond limit 
        /// found, see VerifyParameters.TextItemsMaxAlternatives)
        /// </summary>
        public bool IsListIncomplete
        {
            get
            {
                return this._IsListIncomplete;
            }
        }

        /// <summary>
        /// Returns from which source the list of words was created (plain OCR text or from alternatives cluster)
        /// </summary>
        public EAlternativesListSource AlternativesListSource
        {
            get
            {
                return this._AlternativesListSource;
            }
        }

        /// <summary>
        /// Represents a recognized text item
        /// </summary>
        [ComVisible(false)]
        [CLSCompliant(true)]
        public class Word
        {
            internal string _Text;
            internal string _DisplayText;
            internal int _PageIndex;
            internal int _ListIndex;
            internal int _OriginalListIndex;
            internal BoundingBox _BoundingBox;

            /// <summary>
            /// The text string of the word recognized
            /// </summary>
            public string Text
            {
                get
                {
                    return this._Text;
                }
            }

            /// <summary>
            /// The text string of the word with whitespace replaced
            /// </summary>
            public string DisplayText
            {
                get
                {
                    return this._DisplayText;
                }
            }

            /// <summary>
            /// The page index of the word recognized (0 for job TYPE_IMAGE, 0-N for job TYPE_DOCUMENT)
            /// </summary>
            public int PageIndex
            {
                get
                {
                    return this._PageIndex;
                }
            }

            /// <summary>
            /// The list index of the word recognized
            /// </summary>
            public int ListIndex
            {
                get
                {
                    return this._ListIndex;
                }
            }

            /// <summary>
            /// The original list index of the word recognized
            /// </summary>
            public int OriginalListIndex
            {
                get
                {
                    return this._OriginalListIndex;
                }
            }

            /// <summary>
            /// The bounding box of the word recognized
            /// </summary>
            public BoundingBox BoundingBox
            {
                get
                {
                    return this._BoundingBox;
                }
            }

            /// <summary>
            /// Create a empty text item object
            /// </summary>
            public Word()
            {
                _Text = string.Empty;
                _DisplayText = string.Empty;
                _BoundingBox = new BoundingBox();
                // -1 marks an index that was not found in the graph.
                _PageIndex = -1;
                _ListIndex = -1;
                _OriginalListIndex = -1;
            }

            /// <summary>
            /// Create a text item object
            /// </summary>
            /// <param name="Text">The text string of the word recognized</param>
            /// <param name="DisplayText">The text string of the word with whitespace replaced</param>
            /// <param name="BoundingBox">The bounding box of the word recognized</param>
            /// <param name="PageIndex">The page index of the word recognized (0 for job TYPE_IMAGE, 0-N for job TYPE_DOCUMENT)</param>
            /// <param name="ListIndex">The list index of the word recognized</param>
            /// <param name="OriginalListIndex">The original list index of the word recognized</param>
            public Word(string Text, string DisplayText, BoundingBox BoundingBox, int PageIndex, int ListIndex, int OriginalListIndex)
            {
                this._Text = Text;
                this._DisplayText = DisplayText;
                this._BoundingBox = BoundingBox;
                this._PageIndex = PageIndex;
                this._ListIndex = ListIndex;
                this._OriginalListIndex = OriginalListIndex;
            }
        }
    }

    /// <summary>
    /// Represents the collection of recognized text items
    /// </summary>
    [ComVisible(false)]
    [CLSCompliant(true)]
    public class TextItemCollection
	{
		#region XML Tags for serialize / deserialize
        /// <summary>
        /// These tag names are shared by SaveToCOMObject and CreateList. Renaming one on only one
        /// side would break the round trip.
        /// </summary>
        private const string SERIALIZE_TAG_WORD = "Word";
        private const string SERIALIZE_TAG_WORD_TEXT = "Text";
        private const string SERIALIZE_TAG_WORD_X1 = "x1";
        private const string SERIALIZE_TAG_WORD_X2 = "x2";
        private const string SERIALIZE_TAG_WORD_Y1 = "y1";
        private const string SERIALIZE_TAG_WORD_Y2 = "y2";
        private const string SERIALIZE_TAG_WORD_PAGEINDEX = "PageIndex";
        private const string SERIALIZE_TAG_WORD_LISTINDEX = "ListIndex";
        private const string SERIALIZE_TAG_WORD_ORIGINALLISTINDEX = "OriginalListIndex";
        private const string SERIALIZE_TAG_WORD_DISPLAYTEXT = "DisplayText";
        private const string SERIALIZE_TAG_ROOT_ATTRIBUTE_ALTERNATIVES_LISTSOURCE = "AlternativesListSource";
        private const string SERIALIZE_TAG_ROOT_ATTRIBUTE_IS_LIST_INCOMPLETE = "IsListIncomplete";
        #endregion

        #region Internal Fields
        /// <summary>
        /// SaveToCOMObject writes back into this same object, replacing its content.
        /// </summary>
        internal ITextItems m_InternalCOMObject;
        #endregion

        #region Private Fields
        private List<Word> _Words;
        private bool _IsListIncomplete;
        private EAlternativesListSource _AlternativesListSource;
		#endregion
		
		#region Constructor
		/// <summary>
		/// Create a text item collection
		/// </summary>
		/// <param name="value">Interface return by verify job</param>
        public TextItemCollection(ITextItems value)
        {
            m_InternalCOMObject = value;
            this.IsListIncomplete = false;
            // Words must exist before CreateList runs, because CreateList appends to it. Any words
            // already in the COM graph are added to this empty list.
            this.Words = new List<Word>();

            CreateList();
        }
        #endregion

        #region Methods
		/// <summary>
		/// Edits to Words and the flags reach the COM object only when this method is called. Any
		/// exception is passed on to the caller. If it happens before LoadFromBuffer, the COM object keeps its
		/// old content; a null Words list or a word with a null BoundingBox is one case that
		/// throws.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void SaveToCOMObject()
        {
            try
            {
                DGraph DGraph = new DGraphClass();

                // Written as "1"/"0" because CreateList treats only "1" as true.
                DGraph.Root.set_Attribute(SERIALIZE_TAG_ROOT_ATTRIBUTE_IS_LIST_INCOMPLETE, this.IsListIncomplete ? "1" : "0");
                // The enum is stored as its integer text, and CreateList parses it back with
                // Convert.ToInt32.
                DGraph.Root.set_Attribute(SERIALIZE_TAG_ROOT_ATTRIBUTE_ALTERNATIVES_LISTSOURCE, Convert.ToString((int)this.AlternativesListSource));

                DNode NodeWord;
                // Word nodes are written in list order, and CreateList reads them back in the
                // order of the graph.
                foreach(Word y in this.Words)
                {

                    // Every field is written for every word, including the -1 defaults, so a
                    // reload gives back the same values.
                    NodeWord = DGraph.CreateChild(SERIALIZE_TAG_WORD, false);

                    // text
                    NodeWord.CreateDescendant(SERIALIZE_TAG_WORD_TEXT).SetValueString(y.Text);

                    // bounding box
                    NodeWord.CreateDescendant(SERIALIZE_TAG_WORD_X1).SetValueInt(y.BoundingBox.X1);
                    NodeWord.CreateDescendant(SERIALIZE_TAG_WORD_Y1).SetValueInt(y.BoundingBox.Y1);
                    NodeWord.CreateDescendant(SERIALIZE_TAG_WORD_X2).SetValueInt(y.BoundingBox.X2);
                    NodeWord.CreateDescendant(SERIALIZE_TAG_WORD_Y2).SetValueInt(y.BoundingBox.Y2);

                    // page index
                    NodeWord.CreateDescendant(SERIALIZE_TAG_WORD_PAGEINDEX).SetValueInt(y.PageIndex);

                    // list index
                    NodeWord.CreateDescendant(SERIALIZE_TAG_WORD_LISTINDEX).SetValueInt(y.ListIndex);

                    // original list index
                    NodeWord.CreateDescendant(SERIALIZE_TAG_WORD_ORIGINALLISTINDEX).SetValueInt(y.OriginalListIndex);

                    // display text
                    NodeWord.CreateDescendant(SERIALIZE_TAG_WORD_DISPLAYTEXT).SetValueString(y.DisplayText);
                }

                // Saved in binary graph format and loaded into the COM object, which replaces the
                // list held there.
                byte[] buff = DGraph.SaveToBuffer(EPersistFormat.PERSIST_GRAPH_BINARY);
                m_InternalCOMObject.LoadFromBuffer(ref buff);
            }
            catch (Exception)
            {
                throw;
            }
        
        }

        /// <summary>
        /// Same reading rules as in TextItemReadOnlyCollection. Exceptions are swallowed, so Words
        /// holds whatever was added before a failure.
        /// </summary>
        private void CreateList()
        {
            try
            {
                // create a DGraph from the COM object
                DGraph DGraph = new DGraphClass();
                byte[] Buffer;
                Buffer = m_InternalCOMObject.SaveToBuffer();

                DGraph.LoadFromBuffer(ref Buffer);

                DGraph.GetDescendants(SERIALIZE_TAG_WORD);

                DNodeCollection AllWords = DGraph.GetDescendants(SERIALIZE_TAG_WORD);
                
                DNode Word;

                string attributeIsListIncomplete = DGraph.Root.get_Attribute(SERIALIZE_TAG_ROOT_ATTRIBUTE_IS_LIST_INCOMPLETE);
                // Only the exact string "1" counts as incomplete. Anything else, including a
                // missing attribute, gives false.
                if (attributeIsListIncomplete == "1")
                {
                    IsListIncomplete = true;
                }
                else
                {
                    IsListIncomplete = false;
                }

                string attributeListSource = DGraph.Root.get_Attribute(SERIALIZE_TAG_ROOT_ATTRIBUTE_ALTERNATIVES_LISTSOURCE);
                // An empty attribute keeps the current value of AlternativesListSource.
                if (attributeListSource.Length > 0)
                {
                    AlternativesListSource = (EAlternativesListSource)Convert.ToInt32 (attributeListSource);
                }

                DIterator Iterator = AllWords.Iterator;
                // Next() at the end of the body advances the iterator. Without it the loop would
                // not end.
                while ((Word = Iterator.CurrentNode) != null)
                {
                    Word NewWord = new Word();

                    // text
                    DNode TextNode = Word.GetDescendant(SERIALIZE_TAG_WORD_TEXT);
                    if (TextNode != null && TextNode.DataTypeEnum == EDatatypes.DATATYPE_STRING)
                    {
                        NewWord.Text = TextNode.GetValueString();
                    }

                    // display text
                    DNode DisplayTextNode = Word.GetDescendant(SERIALIZE_TAG_WORD_DISPLAYTEXT);
                    if (DisplayTextNode != null && DisplayTextNode.DataTypeEnum == EDatatypes.DATATYPE_STRING)
                    {
                        NewWord.DisplayText = DisplayTextNode.GetValueString();
                    }

                    // list index
                    DNode ListIndexNode = Word.GetDescendant(SERIALIZE_TAG_WORD_LISTINDEX);
                    if (ListIndexNode != null && ListIndexNode.DataTypeEnum == EDatatypes.DATATYPE_INT)
                    {
                        NewWord.ListIndex = ListIndexNode.GetValueInt();
                    }

                    // original list index
                    DNode OriginalListIndexNode = Word.GetDescendant(SERIALIZE_TAG_WORD_ORIGINALLISTINDEX);
                    if (OriginalListIndexNode != null && OriginalListIndexNode.DataTypeEnum == EDatatypes.DATATYPE_INT)
                    {
                        NewWord.OriginalListIndex = OriginalListIndexNode.GetValueInt();
                    }

                    // page index
                    DNode PageIndexNode = Word.GetDescendant(SERIALIZE_TAG_WORD_PAGEINDEX);
                    if (PageIndexNode != null && PageIndexNode.DataTypeEnum == EDatatypes.DATATYPE_INT)
                    {
                        NewWord.PageIndex = PageIndexNode.GetValueInt();
                    }

                    // bounding box
                    DNode x1Node = Word.GetDescendant(SERIALIZE_TAG_WORD_X1),
                            x2Node = Word.GetDescendant(SERIALIZE_TAG_WORD_X2),
                            y1Node = Word.GetDescendant(SERIALIZE_TAG_WORD_Y1),
                            y2Node = Word.GetDescendant(SERIALIZE_TAG_WORD_Y2);

                    int x1 = 0, x2 = 0, y1 = 0, y2 = 0;
                    // If any of the four coordinates is missing, the box is 0,0,0,0, not -1 on
                    // each side.
                    if (x1Node != null && x2Node != null && y1Node != null && y2Node != null)
                    {
                        x1 = x1Node.GetValueInt();
                        x2 = x2Node.GetValueInt();
                        y1 = y1Node.GetValueInt();
                        y2 = y2Node.GetValueInt();
                    }
                    // The constructor order is x1, x2, y1, y2.
                    NewWord.BoundingBox = new BoundingBox(x1, x2, y1, y2);
                    Words.Add(NewWord);

                    Iterator.Next();
                }
            }
            catch (Exception)
            {
            }
        }
        #endregion
        #region Public Properties
        /// <summary>
        /// Returns the list of words
        /// </summary>
        public List<Word> Words
        {
            get
            {
                return this._Words;
            }
            // Any list can be assigned, including null. SaveToCOMObject iterates whatever is set
            // here.
            set
            {
                this._Words = value;
            }
        }

        /// <summary>
        /// Whether the list of words is incomplete (i.e. more entries beyond limit 
        /// found, see VerifyParameters.TextItemsMaxAlternatives)
        /// </summary>
        public bool IsListIncomplete
        {
            get
            {
                return this._IsListIncomplete;
            }
            set
            {
                this._IsListIncomplete = value;
            }
        }

        /// <summary>
        /// From which source the list of words was created (plain OCR text or from alternatives cluster)
        /// </summary>
        public EAlternativesListSource AlternativesListSource
        {
            get
            {
                return this._AlternativesListSource;
            }
            set
            {
                this._AlternativesListSource = value;
            }
        }
        #endregion
        #region Public Classes

        /// <summary>
        /// Represents a recognized text item
        /// </summary>
        [ComVisible(false)]
        [CLSCompliant(true)]
        public class Word
        {
            private string _Text;
            private string _DisplayText;
            private int _PageIndex;
            private int _ListIndex;
            private int _OriginalListIndex;
            private BoundingBox _BoundingBox;

            /// <summary>
            /// The text string of the word recognized
            /// </summary>
            public string Text
            {
                get
                {
                    return this._Text;
                }
                set
                {
                    this._Text = value;
                }
            }

            /// <summary>
            /// The text string of the word with whitespace replaced
            /// </summary>
            public string DisplayText
            {
                get
                {
                    return this._DisplayText;
                }
                set
                {
                    this._DisplayText = value;
                }
            }

            /// <summary>
            /// The page index of the word recognized (0 for job TYPE_IMAGE, 0-N for job TYPE_DOCUMENT)
            /// </summary>
            public int PageIndex
            {
                get
                {
                    return this._PageIndex;
                }
                set
                {
                    this._PageIndex = value;
                }
            }

            /// <summary>
            /// The list index of the word recognized
            /// </summary>
            public int ListIndex
            {
                get
                {
                    return this._ListIndex;
                }
                set
                {
                    this._ListIndex = value;
                }
            }

            /// <summary>
            /// The original list index of the word recognized
            /// </summary>
            public int OriginalListIndex
            {
                get
                {
                    return this._OriginalListIndex;
                }
                set
                {
                    this._OriginalListIndex = value;
                }
            }

            /// <summary>
            /// The bounding box of the word recognized
            /// </summary>
            public BoundingBox BoundingBox
            {
                get
                {
                    return this._BoundingBox;
                }
                set
                {
                    this._BoundingBox = value;
                }
            }

            /// <summary>
            /// Create a empty text item object
            /// </summary>
            public Word()
            {
                // Empty strings and -1 indexes are the values a word keeps when the graph lacks a
                // field.
                this.Text =  string.Empty;
                this.DisplayText =  string.Empty;
                this.BoundingBox =  new BoundingBox();
                this.PageIndex =  -1;
                this.ListIndex =  -1;
                this.OriginalListIndex =  -1;
            }

            /// <summary>
            /// Create a text item object
            /// </summary>
            /// <param name="Text">The text string of the word recognized</param>
            /// <param name="DisplayText">The text string of the word with whitespace replaced</param>
            /// <param name="BoundingBox">The bounding box of the word recognized</param>
            /// <param name="PageIndex">The page index of the word recognized (0 for job TYPE_IMAGE, 0-N for job TYPE_DOCUMENT)</param>
            /// <param name="ListIndex">The list index of the word recognized</param>
            /// <param name="OriginalListIndex">The original list index of the word recognized</param>
            public Word(string Text, string DisplayText, BoundingBox BoundingBox, int PageIndex, int ListIndex, int OriginalListIndex)
            {
                this.Text = Text;
                this.DisplayText = DisplayText;
                this.BoundingBox = BoundingBox;
                this.PageIndex = PageIndex;
                this.ListIndex = ListIndex;
                this.OriginalListIndex = OriginalListIndex;
            }
        }

        #endregion
    }

    /// <summary>
    /// Represents a bounding box
    /// </summary>
	[ComVisible(false)]
	[CLSCompliant(true)]
	public class BoundingBox
    {
        private int _x1;
        private int _x2;
        private int _y1;
        private int _y2;

        /// <summary>
        /// X component of top left coordinate
        /// </summary>
        public int X1
        {
            get
            {
                return this._x1;
            }
            set
            {
                this._x1 = value;
            }
        }
        /// <summary>
        /// X component of lower right coordinate
        /// </summary>
        public int X2
        {
            get
            {
                return this._x2;
            }
            set
            {
                this._x2 = value;
            }
        }
        /// <summary>
        /// Y component of top left coordinate
        /// </summary>
        public int Y1
        {
            get
            {
                return this._y1;
            }
            set
            {
                this._y1 = value;
            }
        }
        /// <summary>
        /// Y component of lower right coordinate
        /// </summary>
        public int Y2
        {
            get
            {
                return this._y2;
            }
            set
            {
                this._y2 = value;
            }
        }

        /// <summary>
        /// Create a empty bounding box object
        /// </summary>
        public BoundingBox()
        {
            // -1 on every side marks an empty box. It differs from the 0,0,0,0 box the loaders
            // build when a coordinate is missing.
            this.X1 = this.X2 = this.Y1 = this.Y2 = -1;
        }

        /// <summary>
        /// Create a bounding box object from its coordinates
        /// </summary>
        public BoundingBox(int X1, int X2, int Y1, int Y2)
        {
            // Arguments come as x1, x2, y1, y2, horizontal pair first. Callers passing x1, y1, x2,
            // y2 would swap X2 and Y1.
            this.X1 = X1;
            this.X2 = X2;
            this.Y1 = Y1;
            this.Y2 = Y2;
        }
    }
}
