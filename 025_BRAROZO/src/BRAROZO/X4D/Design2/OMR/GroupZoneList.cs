/*
 * Keeps an ordered list of GroupZone objects with lookup by name and a deep copy built from
 * GroupZone.Copy. It serializes as one "GroupZone" subnode per item, in list order. ReadValues
 * clears the list first and then reads each subnode into a new GroupZone, so writing and then
 * reading keeps both order and count.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Linq;

using BRAROZO.X4D.Serializer;

namespace BRAROZO.X4D.Design2.OMR
{
    public class GroupZoneList : System.Collections.Generic.List<GroupZone>, ISerialisable
    {
        #region Debug Support
        private void safeTrace(string source, string message)
        {
            System.Diagnostics.Trace.WriteLine("----- BRAROZO.X4D.Design2.OMR::GroupZoneList: " + source + ": " + message + System.Environment.NewLine);
        }
        #endregion

        #region Methodes which should not to be called directly down here
        #region Getter for groupZone items, not for external use
        /// <summary>
        /// A linear scan that returns the first zone whose name matches exactly. With duplicate
        /// names, later zones are never found, and a null or unknown name yields null.
        /// </summary>
        private GroupZone GetItemByName(string groupZoneName)
        {
            GroupZone gz = null;
            try
            {
                if (groupZoneName == null)
                {
                    return null;
                }

                for (int inx = 0; inx < this.Count; inx++)
                {
                    if (this[inx].Name == groupZoneName)
                    {
                        gz = this[inx];
                        break;
                    }
                }
            }
            catch (Exception exc)
            {
                safeTrace("GetItemByName(string)", "exception occurs\r\n" + exc.ToString());
                return null;
            }
            return gz;
        }
        #endregion
        #endregion

        /// <summary>
        /// Unlike the inherited int indexer, which throws for a bad index, this one returns null
        /// for an unknown name.
        /// </summary>
        public GroupZone this[string groupZoneName]
        {
            get { return this.GetItemByName(groupZoneName); }
        }

        #region Methods
        public GroupZoneList Copy()
        {
            GroupZone outItem;
            GroupZoneList outputGroupZoneList = new GroupZoneList();
            try
            {
                // Iterates over a snapshot and copies each element with GroupZone.Copy. A zone
                // whose Copy fails yields null, and that null is still added.
                foreach (GroupZone gz in this.ToList())
                {
                    outItem = gz.Copy();
                    outputGroupZoneList.Add(outItem);
                }
            }
            catch (Exception exc)
            {
                safeTrace("Copy()", "exception occurs\r\n" + exc.ToString());
                return null;
            }
            return outputGroupZoneList;
        }

        #region ISerialisable Members
        public void ReadValues(Serializer.Node node)
        {
            try
            {
                GroupZone newGroupZone;
                // Clearing first means the list holds only the node's content; an exception midway
                // leaves only the zones read so far.
                this.Clear();

                int count = node.GetSubnodeCount("GroupZone");

                Serializer.Node subnode = new Serializer.Node();
                for (int inx = 0; inx < count; inx++)
                {
                    // Subnodes are fetched by position, so the list order matches the write order.
                    // The return value is not checked.
                    node.TryGetSubnode("GroupZone", inx, out subnode);
                    // Each zone starts from the default constructor, so its Parameters and list
                    // exist before ReadValues fills them.
                    newGroupZone = new GroupZone();
                    newGroupZone.ReadValues(subnode);
                    this.Add(newGroupZone);
                    
                }
            }
            catch (Exception exc)
            {
                safeTrace("ReadValues(Node)", "exception occurs\r\n" + exc.ToString());
            }
        }

        public void WriteValues(Serializer.Node node)
        {
            try
            {
                Serializer.Node subnode;
                foreach (GroupZone gz in this)
                {
                    // Every zone gets a subnode with the same name; on reading they are addressed
                    // by index.
                    subnode = node.AddSubnode("GroupZone");
                    gz.WriteValues(subnode);
                }
                }
            
            catch (Exception exc)
            {
                safeTrace("WriteValues(Node)", "exception occurs\r\n" + exc.ToString());
            }
        }
        #endregion
        #endregion
    }
}
