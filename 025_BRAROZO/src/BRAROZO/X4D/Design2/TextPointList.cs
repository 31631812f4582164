/*
 * Models located pieces of text, and lists of them, in a form that can be serialized. xFuzzyString
 * pairs a bounding rectangle with a string, and TransformFuzzyString builds one from a
 * CAT.FreeTextBuilder.FuzzyString by joining its elements' values. TextPointList is an ordered
 * list of these, stored as one "TextPoint" subnode per entry. TextPointCombinationList is a list
 * of such lists, stored as "TextPointList" subnodes that each hold their own "TextPoint" subnodes.
 * Reading clears a list and rebuilds it in subnode index order, so a write followed by a read
 * restores the same order.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Linq;

using BRAROZO.X4D.Serializer;
using BRAROZO.X4D.CAT;

namespace BRAROZO.X4D.Design2
{
    /// <summary>
    /// One text item: a rectangle that locates it and the text found there.
    /// </summary>
    public class xFuzzyString : ISerialisable
    {

        private Rectangle _BoundingBox;
        private string _Text;

        /// <summary>
        /// A Unicode private-use code point held in a public static field, so a change made to it
        /// is seen by every user of the class.
        /// </summary>
        public static char RejectSymbol = '\uE000';

        public xFuzzyString()
        {
            BoundingBox = new Rectangle();
            Text = string.Empty;
        }

        public Rectangle BoundingBox
        {
            set { _BoundingBox = value; }
            get { return _BoundingBox; }
        }

        public string Text 
        {
            set { _Text = value; }
            get { return _Text; }
        }

        #region BRAROZO.X4D.Design2.xFuzzyString Methods
        private void safeTrace(string source, string message)
        {
            Trace.WriteLine("----- BRAROZO.X4D.Design2::xFuzzyString: " + source + ": " + message + Environment.NewLine);
        }
        #endregion

        #region BRAROZO.X4D.Design2.xFuzzyString Interface
        /// <summary>
        /// Rectangle is a struct and a string cannot be edited in place, so the copy shares nothing
        /// that a later edit to this object could alter.
        /// </summary>
        public xFuzzyString Copy()
        {
            xFuzzyString copied = new xFuzzyString();
            try
            {
                if (this == null)
                    return null;
                copied.BoundingBox = this.BoundingBox;
                copied.Text = this.Text;
            }
            catch (Exception ex)
            {
                safeTrace("Copy()", "exception occurs\r\n" + ex.ToString());
                return null;
            }
            return copied;
        }

        /// <summary>
        /// Uses no state of this instance: it creates a new object, takes over the bounding box and
        /// appends each element's Value in index order, so elements with values "A", "b", "1" give
        /// the text "Ab1". It returns null for a null argument or after tracing an exception.
        /// </summary>
        public xFuzzyString TransformFuzzyString(CAT.FreeTextBuilder.FuzzyString fuzzyString)
        {
            string text = string.Empty;
            xFuzzyString xFuzzyString = new xFuzzyString();
            try
            {
                if (fuzzyString == null)
                    return null;
                xFuzzyString.BoundingBox = fuzzyString.BoundingBox;
                for (int ii = 0; ii < fuzzyString.Count; ii++)
                    text += fuzzyString[ii].Value;
                xFuzzyString.Text = text;
            }
            catch (Exception ex)
            {
                safeTrace("TransformFuzzyString(FuzzyString)", "exception occurs\r\n" + ex.ToString());
                return null;
            }
            return xFuzzyString;
        }

        public void ReadValues(Node node)
        {
            try
            {
                int x, y, w, h;
                // The bounding box is stored as one key with four integers; if the node reports it
                // missing, an empty rectangle at the origin is used.
                if (!node.TryGetValue("BoundingBox", out x, out y, out w, out h))
                    _BoundingBox = new Rectangle(0, 0, 0, 0);
                else
                    _BoundingBox = new Rectangle(x, y, w, h);

                // A missing Text key yields an empty string, matching the constructor's default.
                if (!node.TryGetValue("Text", out _Text))
                    _Text = "";
            }
            catch (Exception ex)
            {
                safeTrace("ReadValues(Node)", "exception occurs\r\n" + ex.ToString());
            }
        }

        public void WriteValues(Node node)
        {
            try
            {
                // The order X, Y, Width, Height here must match the order of the out arguments in
                // ReadValues.
                node.AddValue("BoundingBox", _BoundingBox.X, _BoundingBox.Y, _BoundingBox.Width, _BoundingBox.Height);
                node.AddValue("Text", _Text);
            }
            catch (Exception ex)
            {
                safeTrace("WriteValues(Node)", "exception occurs\r\n" + ex.ToString());
            }
            return;
        }
        #endregion
    }

    public class TextPointList : List<xFuzzyString>, ISerialisable
    {

        #region BRAROZO.X4D.Design2.TextPointList Methods
        private void safeTrace(string source, string message)
        {
            Trace.WriteLine("----- BRAROZO.X4D.Design2::TextPointList: " + source + ": " + message + Environment.NewLine);
        }
        #endregion

        #region BRAROZO.X4D.Design2.TextPointList Interface
        /// <summary>
        /// The new list holds the same xFuzzyString objects, so editing an element through the copy
        /// also changes it here; only adding or removing entries is independent.
        /// </summary>
        public TextPointList Copy()
        {
            TextPointList copied = new TextPointList();
            try
            {
                foreach (xFuzzyString fString in this.ToList())
                    copied.Add(fString);
            }
            catch (Exception ex)
            {
                safeTrace("Copy()", "exception occurs\r\n" + ex.ToString());
                return null;
            }
            return copied;
        }

        public void ReadValues(Node node)
        {
            int numChilds;
            Node child;
            try
            {
                // Clearing first makes a read replace the contents rather than append to them.
                Clear();
                numChilds = node.GetSubnodeCount("TextPoint");
                for (int ii = 0; ii < numChilds; ii++)
                {
                    // Subnodes are fetched by index, so entries come back in the order WriteValues
                    // added them; an exception stops the loop and leaves the entries read so far.
                    node.TryGetSubnode("TextPoint", ii, out child);
                    xFuzzyString fString = new xFuzzyString();
                    fString.ReadValues(child);
                    Add(fString);
                }
            }
            catch (Exception ex)
            {
                safeTrace("ReadValues(Node)", "exception occurs\r\n" + ex.ToString());
            }
        }

        public void WriteValues(Node node)
        {
            try
            {
                Node child;
                foreach (xFuzzyString fstring in this)
                {
                    // Each entry gets its own subnode named "TextPoint", the name ReadValues
                    // counts and fetches; an empty list adds no subnodes.
                    child = node.AddSubnode("TextPoint");
                    fstring.WriteValues(child);
                }
            }
            catch (Exception ex)
            {
                safeTrace("WriteValues(Node)", "exception occurs\r\n" + ex.ToString());
            }
            return;
        }
        #endregion
    }

    public class TextPointCombinationList : List<TextPointList>, ISerialisable
    {

        #region BRAROZO.X4D.Design2.TextPointCombinationList Methods
        private void safeTrace(string source, string message)
        {
            Trace.WriteLine("----- BRAROZO.X4D.Design2::TextPointCombinationList: " + source + ": " + message + Environment.NewLine);
        }
        #endregion

        #region BRAROZO.X4D.Design2.TextPointCombinationList Interface
        /// <summary>
        /// The inner TextPointList objects are shared with the copy, so their elements can be
        /// changed through either list.
        /// </summary>
        public TextPointCombinationList Copy()
        {
            TextPointCombinationList copied = new TextPointCombinationList();
            try
            {
                foreach (TextPointList tpList in this.ToList())
                    copied.Add(tpList);
            }
            catch (Exception ex)
            {
                safeTrace("Copy()", "exception occurs\r\n" + ex.ToString());
                return null;
            }
            return copied;
        }

        public void ReadValues(Node node)
        {
            int numChilds;
            Node child;
            try
            {
                // Clears first, then rebuilds each inner list from its "TextPointList" subnode,
                // and each inner list in turn clears itself and fills from its own "TextPoint"
                // subnodes.
                Clear();
                numChilds = node.GetSubnodeCount("TextPointList");
                for (int ii = 0; ii < numChilds; ii++)
                {
                    node.TryGetSubnode("TextPointList", ii, out child);
                    TextPointList tpList = new TextPointList();
                    tpList.ReadValues(child);
                    Add(tpList);
                }
            }
            catch (Exception ex)
            {
                safeTrace("ReadValues(Node)", "exception occurs\r\n" + ex.ToString());
            }
        }

        public void WriteValues(Node node)
        {
            try
            {
                Node child;
                foreach (TextPointList tpList in this)
                {
                    // Each inner list gets one "TextPointList" subnode and writes its "TextPoint"
                    // children beneath it, giving a two-level tree.
                    child = node.AddSubnode("TextPointList");
                    tpList.WriteValues(child);
                }
            }
            catch (Exception ex)
            {
                safeTrace("WriteValues(Node)", "exception occurs\r\n" + ex.ToString());
            }
            return;
        }
        #endregion
    }
}
