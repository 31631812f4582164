/*
 * Stores line detection results as nested lists that can be written to and read back from a
 * serializer node tree. AnchorPointCombinationList holds AnchorPointList entries, and each
 * AnchorPointList holds ConnectedLines entries. Writing goes top-down: each entry becomes a named
 * subnode, and the entry writes its own values into that subnode. Reading reverses this by
 * counting the subnodes with the same name and rebuilding one entry per subnode, in index order.
 * Every failure is only written to the trace output and never passed to the caller.
 */
using BRAROZO.X4D.Serializer;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;

namespace BRAROZO.X4D.LineDetection
{
    /// <summary>
    /// Classes AnchorPointList and AnchorPointCombinationList :
    /// 
    /// Description: used for serialization / deserialization of line detection
    ///         results.
    /// 
    /// </summary>
    public class AnchorPointList : List<ConnectedLines>, ISerialisable
    {
        #region members
        #region safeTrace
        /// <summary>
        /// Prefixes each message with this class name and the calling method, so trace lines can be
        /// told apart from those of AnchorPointCombinationList.
        /// </summary>
        private void safeTrace(String source, String message)
        {
            Trace.WriteLine("BRAROZO.X4D.LineDetection::AnchorPointList: " +
                source + ": " + message + Environment.NewLine);
        }
        #endregion

        /// <summary>
        /// Builds a new list with the same items in the same order; the items themselves are added
        /// as they are, not recreated.
        /// </summary>
        public AnchorPointList Copy()
        {
            AnchorPointList result = new AnchorPointList();
            try
            {
                // Iterates over a ToList snapshot rather than over this list directly.
                foreach (ConnectedLines item in this.ToList())
                {
                    result.Add(item);
                }
            }
            catch (Exception exc)
            {
                safeTrace("Copy()", "exception occurs\r\n" + exc.ToString());
                // On any exception the caller gets null instead of a partial copy, so callers must
                // check for null.
                return null;
            }
            return result;
        }

        #endregion

        #region ISerialisable Members

        public void ReadValues(Serializer.Node node)
        {
            try
            {
                // Clearing first makes a read replace the current contents instead of appending.
                // If a later step throws, the list keeps only the entries read before the failure.
                Clear();
                // The subnode name must match the one used in WriteValues. For example, three
                // entries written as three "ConnectedLines" subnodes give a count of 3 and are
                // read back at indices 0, 1 and 2.
                int nSubNodes = node.GetSubnodeCount("ConnectedLines");
                for (int i = 0; i < nSubNodes; i++)
                {
                    Node subNode;
                    node.TryGetSubnode("ConnectedLines", i, out subNode);
                    ConnectedLines temp = new ConnectedLines();
                    temp.ReadValues(subNode);
                    Add(temp);
                }
            }
            catch (Exception exc)
            {
                safeTrace("ReadValues(Node)", "exception occurs\r\n" + exc.ToString());
            }
        }

        /// <summary>
        /// Appends one "ConnectedLines" subnode per entry and leaves any subnodes already on the
        /// node in place.
        /// </summary>
        public void WriteValues(Serializer.Node node)
        {
            try
            {
                foreach (ConnectedLines curItem in this)
                {
                    Node curNode = node.AddSubnode("ConnectedLines");
                    curItem.WriteValues(curNode);
                }
            }
            catch(Exception exc)
            {
                safeTrace("WriteValues(Node)", "exception occurs\r\n" + exc.ToString());
            }
        }

        #endregion
    }

    /// <summary>
    /// Classes AnchorPointList and AnchorPointCombinationList :
    /// 
    /// Description: used for serialization / deserialization of line detection
    ///         results.
    /// 
    /// </summary>
    public class AnchorPointCombinationList : List<AnchorPointList>, ISerialisable
    {
        #region members

        #region safeTrace
        private void safeTrace(String source, String message)
        {
            Trace.WriteLine("BRAROZO.X4D.LineDetection::AnchorPointCombinationList: " +
                source + ": " + message + Environment.NewLine);
        }
        #endregion

        /// <summary>
        /// The inner AnchorPointList objects are shared between this list and the copy, so changing
        /// an inner list through either one is visible in both.
        /// </summary>
        public AnchorPointCombinationList Copy()
        {
            AnchorPointCombinationList result = new AnchorPointCombinationList();
            try
            {
                foreach (AnchorPointList item in this.ToList())
                {
                    result.Add(item);
                }
            }
            catch (Exception exc)
            {
                safeTrace("Copy()", "exception occurs\r\n" + exc.ToString());
                return null;
            }
            return result;
        }

        #endregion

        #region ISerialisable Members

        /// <summary>
        /// Each "AnchorPointList" subnode is read into a new AnchorPointList, whose own ReadValues
        /// then reads its "ConnectedLines" subnodes. An exception inside an inner list is traced
        /// there and does not stop this loop.
        /// </summary>
        public void ReadValues(Serializer.Node node)
        {
            try
            {
                Clear();
                int nSubNodes = node.GetSubnodeCount("AnchorPointList");
                for (int i = 0; i < nSubNodes; i++)
                {
                    Node subNode;
                    node.TryGetSubnode("AnchorPointList", i, out subNode);
                    AnchorPointList temp = new AnchorPointList();
                    temp.ReadValues(subNode);
                    Add(temp);
                }
            }
            catch (Exception exc)
            {
                safeTrace("ReadValues(Node)", "exception occurs\r\n" + exc.ToString());
            }
        }

        /// <summary>
        /// Writes two levels: one "AnchorPointList" subnode per inner list, each holding that
        /// list's "ConnectedLines" subnodes.
        /// </summary>
        public void WriteValues(Serializer.Node node)
        {
            try
            {
                foreach (AnchorPointList curItem in this)
                {
                    Node curNode = node.AddSubnode("AnchorPointList");
                    curItem.WriteValues(curNode);
                }
            }
            catch (Exception exc)
            {
                safeTrace("WriteValues(Node)", "exception occurs\r\n" + exc.ToString());
            }
        }

        #endregion
    }
}
