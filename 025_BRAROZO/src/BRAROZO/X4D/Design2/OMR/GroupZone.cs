/*
 * Holds a rectangular group of single zones on one image, together with check-rule settings, an
 * output format and serialization to a Serializer.Node tree. When the group is moved or resized
 * through BoundingBox, X, Y, Width or Height, BoundingBoxInReferenceImage is recomputed from
 * Parameters and the new rectangle is pushed to every single zone. A pure move also shifts every
 * single zone by the same offset, while a size change leaves their rectangles alone. Renaming
 * pushes the new name to every single zone. Copy and ReadValues write the fields directly and so
 * bypass all of this propagation.
 */
using System;
using System.Windows;

namespace BRAROZO.X4D.Design2.OMR
{
    /// <summary>
    /// ReadValues and WriteValues use the same key names, so a node written by one can be read back
    /// by the other into a fresh instance.
    /// </summary>
    public class GroupZone: Serializer.ISerialisable
    {
        /// <summary>
        /// Stored and serialized as an int, so each member's position is its saved value: None is
        /// 0, Correct 1, False 2. Reordering the members changes the meaning of saved data.
        /// </summary>
        public enum CheckRuleResults { None, Correct, False };
        /// <summary>
        /// Also written as an int: Exact 0, UpTo 1, AtLeast 2. This class only stores, copies and
        /// serializes the rule and never evaluates it.
        /// </summary>
        public enum CheckRules { Exact, UpTo, AtLeast };

        #region Enums
        public enum ReasonForCreation { None, AddNewSingleZone, NewGroupZone, SelectionChanged };
        /// <summary>
        /// AllSeparatedBySemicolon is an alias with the same value as ConcatenateValues (0), so
        /// both names compare equal and both are written and read back as 0.
        /// </summary>
        public enum ResultOutputFormats { ConcatenateValues, SumUpValues, AllSeparatedBySemicolon = ConcatenateValues };
        #endregion

        private GroupZone.CheckRuleResults _CheckRuleResult = GroupZone.CheckRuleResults.None;
        private GroupZone.CheckRules _CheckRule = GroupZone.CheckRules.Exact;
        private int _ImageIndex = 0;
        private int _NumberOfChecks = 0;
        private int _NumberSingleZones = 0;
        /// <summary>
        /// Assign through the BoundingBox property rather than this field, so that the reference
        /// rectangle and the single zones follow.
        /// </summary>
        private Int32Rect _BoundingBox;
        /// <summary>
        /// Derived from the group rectangle and _Parameters by OMR_Helper.CalculateScaledRect each
        /// time BoundingBox is assigned; only Copy and ReadValues set it directly.
        /// </summary>
        private Int32Rect _BoundingBoxInReferenceImage = new Int32Rect();
        private GroupZone.ResultOutputFormats _ResultOutputFormat = GroupZone.ResultOutputFormats.ConcatenateValues;
        /// <summary>
        /// ReadValues fills this existing instance rather than replacing it, so it has to be
        /// non-null before a read.
        /// </summary>
        private ScalingOffsetParameters _Parameters = null;
        /// <summary>
        /// The property setters loop over this list to push the group rectangle, offsets and name
        /// into each single zone.
        /// </summary>
        private SingleZoneList _SingleZoneList = null;
        private string _Name = "";

        #region Constructors
        /// <summary>
        /// creates a GroupZone with default values
        /// </summary>
        public GroupZone()
        {
            this.CheckRuleResult = GroupZone.CheckRuleResults.None;
            this.CheckRule = GroupZone.CheckRules.Exact;
            // ImageIndex
            this.ImageIndex = 0;
            // NumberOfChecks
            NumberOfChecks = 0;
            // NumberSingleZones
            NumberSingleZones = 0;
            // ResultOutputFormat
            this.ResultOutputFormat = GroupZone.ResultOutputFormats.ConcatenateValues;
            // Parameters and the list are assigned before BoundingBox, because its setter reads
            // _Parameters for the reference rectangle and walks _SingleZoneList.
            this.Parameters = new ScalingOffsetParameters();
            this.SingleZoneList = new SingleZoneList();
            // The field already holds "", so the Name setter sees no change and propagates
            // nothing.
            this.Name = "";

            // Goes through the setter, so BoundingBoxInReferenceImage is computed from the fresh
            // Parameters; the list is still empty, so no zone is shifted.
            this.BoundingBox = new Int32Rect();
            
        }

        public GroupZone(string name, Int32Rect boundingBox, int imageIndex, ScalingOffsetParameters parameters)
        {
            this.CheckRuleResult = GroupZone.CheckRuleResults.None;
            this.CheckRule = GroupZone.CheckRules.Exact;
            this.ImageIndex = imageIndex;
            NumberOfChecks = 0;
            NumberSingleZones = 0;
            this.ResultOutputFormat = GroupZone.ResultOutputFormats.ConcatenateValues;
            // The reference is stored as given, so later changes made through the caller's
            // reference show here too.
            this.Parameters = parameters;
            this.SingleZoneList = new SingleZoneList();
            // The new list is still empty at this point, so the Name setter's propagation loop has
            // nothing to update.
            this.Name = name;

            // Assigned last so that the setter computes the reference rectangle with the given
            // parameters.
            this.BoundingBox = boundingBox;
        }
        #endregion

        /// <summary>
        /// get or set CheckRuleResult
        /// </summary>
        public GroupZone.CheckRuleResults CheckRuleResult
        {
            get { return _CheckRuleResult; }
            set { _CheckRuleResult = value; }
        }

        /// <summary>
        /// get or set CheckRule
        /// </summary>
        public GroupZone.CheckRules CheckRule
        {
            get { return _CheckRule; }
            set { _CheckRule = value; }
        }

        /// <summary>
        /// get/set Height, includes event raising
        /// </summary>
        public int Height
        {
            get { return BoundingBox.Height; }
            set
            {
                // Rebuilds the rectangle with only the height replaced and assigns it through
                // BoundingBox. Because the size changes, single zones get the new group rectangle
                // but are not shifted.
                Int32Rect rect = new Int32Rect(this._BoundingBox.X, this._BoundingBox.Y, this._BoundingBox.Width, value);
                BoundingBox = rect;
            }
        }

        /// <summary>
        /// get/set ImageIndex
        /// </summary>
        public int ImageIndex
        {
            get { return _ImageIndex; }
            set { _ImageIndex = value; }
        }

        /// <summary>
        /// get or set NumberOfChecks
        /// </summary>
        public int NumberOfChecks
        {
            get { return _NumberOfChecks; }
            set { _NumberOfChecks = value; }
        }

        /// <summary>
        /// get or set NumberSingleZones
        /// </summary>
        public int NumberSingleZones
        {
            get { return _NumberSingleZones; }
            set { _NumberSingleZones = value; }
        }

        /// <summary>
        /// get/set Width, includes event raising
        /// </summary>
        public int Width
        {
            get { return BoundingBox.Width; }
            set
            {
                // Only the width differs, so the BoundingBox setter treats this as a resize and
                // moves no single zone.
                Int32Rect rect = new Int32Rect(this._BoundingBox.X, this._BoundingBox.Y, value, this._BoundingBox.Height);
                BoundingBox = rect;
            }
        }

        /// <summary>
        /// get/set X, includes event raising
        /// </summary>
        public int X
        {
            get { return BoundingBox.X; }
            set
            {
                // Only X differs, so the BoundingBox setter shifts every single zone by the
                // difference; for example, X going from 10 to 25 moves each zone 15 to the right.
                Int32Rect rect = new Int32Rect(value, this._BoundingBox.Y, this._BoundingBox.Width, this._BoundingBox.Height);
                BoundingBox = rect;
            }
        }

        /// <summary>
        /// get/set Y, includes event raising
        /// </summary>
        public int Y
        {
            get { return BoundingBox.Y; }
            set
            {
                // Only Y differs, so every single zone is shifted vertically by the same
                // difference.
                Int32Rect rect = new Int32Rect(this._BoundingBox.X, value, this._BoundingBox.Width, this._BoundingBox.Height);
                BoundingBox = rect;
            }
        }

        /// <summary>
        /// get or set BoundingBox, recalculates BoundingBoxInReferenceImage
        /// </summary>
        public Int32Rect BoundingBox
        {
            get { return _BoundingBox; }
            set
            {
                // The old values are captured before the field is overwritten, because the offset
                // and the size check compare against them.
                int oldX = _BoundingBox.X;
                int oldY = _BoundingBox.Y;
                int oldWidth = _BoundingBox.Width;
                int oldHeight = _BoundingBox.Height;

                int newX = value.X;
                int newY = value.Y;
                int newWidth = value.Width;
                int newHeight = value.Height;

                // This is the offset of the move. For example, old (10,20,100,50) and new
                // (15,18,100,50) give deltaX 5 and deltaY -2.
                int deltaX = newX - oldX;
                int deltaY = newY - oldY;

                bool sizeChanged = false;
                if ((oldWidth != newWidth) || (oldHeight != newHeight))
                {
                    sizeChanged = true;
                }

                // The field is stored first, because the single-zone update below reads
                // _BoundingBox.
                this._BoundingBox = value;
                // Recomputed on every assignment, even when the rectangle is unchanged, using
                // whatever _Parameters holds at that moment.
                _BoundingBoxInReferenceImage = OMR_Helper.CalculateScaledRect(value.X, value.Y, value.Width, value.Height, this._Parameters);

                // update single zone list
                // update groupZoneBoundingBox for every single zone:
                Update_SingleZoneList_GroupZoneBoundingBox();

                // if this groupZone is resized, there is no need to update the single zones,
                // because their positions will also be recalculated
                if (sizeChanged == false)
                {
                    // update boundingbox for every single zone (X,Y):
                    if (deltaX != 0 || deltaY != 0)
                    {
                        // With the example above, a single zone at (30,40) moves to (35,38) and
                        // keeps its size. Had the width or height also changed, this step would be
                        // skipped.
                        Update_SingleZoneList_BoundingBox(deltaX, deltaY);
                    }
                }
            }
        }

        /// <summary>
        /// get BoundingBoxInReferenceImage, changed from outside by changing BoundingBox
        /// </summary>
        public Int32Rect BoundingBoxInReferenceImage
        {
            // Changes only when BoundingBox is assigned, or when Copy or ReadValues set the field.
            get { return _BoundingBoxInReferenceImage; }
        }

        /// <summary>
        /// get or set ResultOutputFormat
        /// </summary>
        public GroupZone.ResultOutputFormats ResultOutputFormat
        {
            get { return _ResultOutputFormat; }
            set { _ResultOutputFormat = value; }
        }

        /// <summary>
        /// get or set Parameters
        /// </summary>
        public ScalingOffsetParameters Parameters
        {
            get { return _Parameters; }
            // Assigning new parameters does not recompute BoundingBoxInReferenceImage; that
            // happens only at the next BoundingBox assignment.
            set { _Parameters = value; }
        }

        /// <summary>
        /// get or set _SingleZoneList
        /// </summary>
        public SingleZoneList SingleZoneList
        {
            get { return _SingleZoneList; }
            // Replacing the list does not push the current rectangle or name into the new single
            // zones.
            set { _SingleZoneList = value; }
        }

        /// <summary>
        /// get or set Name
        /// </summary>
        public string Name
        {
            get { return _Name; }
            set
            {
                // Propagation runs only when the name actually changes (ordinal comparison), so
                // assigning the same name touches no single zone.
                string oldName = this._Name;
                this._Name = value;

                // update single zone list
                if (oldName != value)
                {
                    // update group zone names for every single zone:
                    Update_SingleZoneList_GroupZoneName();
                }
            }
        }

        #region Debug Support
        private void safeTrace(string source, string message)
        {
            // Every catch block in this class reports through here and then either carries on or
            // returns a fallback value.
            System.Diagnostics.Trace.WriteLine("----- BRAROZO.X4D.Design2.OMR::GroupZone: " + source + ": " + message + System.Environment.NewLine);
        }
        #endregion

        #region Methods
        public GroupZone Copy()
        {
            // The copy starts from the default constructor, so it briefly owns its own Parameters
            // and list before these are replaced below.
            GroupZone outputGroupZone = new GroupZone();

            try
            {
                // Fields are copied directly, bypassing the setters, so the rectangles are kept
                // exactly as stored and nothing is pushed into the copied single zones.
                outputGroupZone._CheckRuleResult = this._CheckRuleResult;
                outputGroupZone._CheckRule = this._CheckRule;
                outputGroupZone._ImageIndex = this._ImageIndex;
                outputGroupZone._NumberOfChecks = this._NumberOfChecks;
                outputGroupZone._NumberSingleZones = this._NumberSingleZones;
                outputGroupZone._BoundingBox = this._BoundingBox;
                outputGroupZone._BoundingBoxInReferenceImage = this._BoundingBoxInReferenceImage;
                outputGroupZone._ResultOutputFormat = this._ResultOutputFormat;
                // A null Parameters stays null in the copy; otherwise the copy gets its own
                // instance from ScalingOffsetParameters.Copy.
                outputGroupZone._Parameters = this._Parameters?.Copy();
                // A null list throws here, and the catch turns that into a null return.
                outputGroupZone._SingleZoneList = this._SingleZoneList.Copy();
                outputGroupZone._Name = this._Name;
            }
            catch (Exception exc)
            {
                safeTrace("Copy()", "exception occurs\r\n" + exc.ToString());
                // Callers get null rather than a partly filled copy, so they have to check the
                // result.
                return null;
            }
            return outputGroupZone;
        }

        /// <summary>
        /// Counts number of single zones, where EvaluationType = checked (think filled in contrast to empty boxes on a form)
        /// </summary>
        /// <returns>nunber of single zones</returns>
        public int CountSingleZonesWithEvaluationType_Checked()
        {
            int count = 0;
            try
            {
                int numberOfSingleZones = this._SingleZoneList.Count;
                for (int inx = 0; inx < numberOfSingleZones; inx++)
                {
                    // Only zones whose state is exactly Checked are counted; every other
                    // EvaluationState value is ignored.
                    if (this._SingleZoneList[inx].IsChecked == SingleZone.EvaluationState.Checked)
                    {
                        count++;
                    }
                }
            }
            catch (Exception exc)
            {
                safeTrace("CountSingleZonesWithEvaluationType_Checked()", "exception occurs\r\n" + exc.ToString());
                // A failure, such as a null list, yields 0, the same value a group with no checked
                // zones gives.
                return 0;
            }
            return count;
        }

        public string CreateNameForNewSingleZone()
        {
            // to generate a new single zone name within this group zone
            bool nameIsUnique = true;
            // The suffix counter only grows, so each pass of the loop tries a name not tried
            // before.
            int number = 1;
            string newName;
            try
            {
                // The bare base name is tried first; suffixes starting at _1 are used only once it
                // is found taken.
                newName = "newCheckBox";
                // perhaps there is alreay a single zone named this way, so check through all single zones:
                do
                {
                    nameIsUnique = true;
                    string singleZoneName;

                    // check all single zones of this group zone
                    foreach (SingleZone sz in _SingleZoneList)
                    {
                        singleZoneName = sz.Name;
                        // The comparison is ordinal and case-sensitive, so "NewCheckBox" does not
                        // clash with "newCheckBox".
                        if (newName == singleZoneName)
                        {
                            nameIsUnique = false;
                            break;
                        }


                    }

                    // if not unique, generate a new name:
                    if (nameIsUnique == false)
                    {
                        // For example, with newCheckBox and newCheckBox_1 present, the loop tries
                        // newCheckBox, then newCheckBox_1, and returns newCheckBox_2.
                        newName = "newCheckBox_" + number.ToString();
                        number++;
                    }
                }
                while (nameIsUnique == false);
            }
            catch (Exception exc)
            {
                safeTrace("CreateNameForNewSingleZone()", "exception occurs\r\n" + exc.ToString());
                // Returns null on failure, such as a null single-zone list, so callers have to
                // check before using the name.
                return null;
            }

            return newName;


        }

        /// <summary>
        /// Runs the same search as the parameterless overload, but starts from a name given by the
        /// caller.
        /// </summary>
        public string CreateNameForNewSingleZone(string oldName)
        {
            // to generate a new single zone name within this group zone
            bool nameIsUnique = true;
            int number = 1;
            string newName;

            try
            {
                // if no name is given, generate new one:
                if (oldName == null || oldName == String.Empty)
                {
                    // Null or empty input falls back to the same base name the parameterless
                    // overload uses.
                    oldName = "newCheckBox";
                }

                // If the given name is not used yet, it is returned unchanged.
                newName = oldName;

                // perhaps there is already a single zone named this way, so check through all single zones:
                do
                {
                    nameIsUnique = true;
                    
                    string singleZoneName;

                    SingleZoneList singleZoneList = this._SingleZoneList;

                    // check all single zones of this group zone
                    foreach (SingleZone sz in singleZoneList)
                    {
                        singleZoneName = sz.Name;
                        if (newName == singleZoneName)
                        {
                            nameIsUnique = false;
                            break;
                        }


                    }

                    // if not unique, generate a new name:
                    if (nameIsUnique == false)
                    {
                        // The suffix is always added to the base name, not to the last candidate:
                        // with Q1 and Q1_1 taken, the result is Q1_2, not Q1_1_1.
                        newName = oldName + "_" + number.ToString();
                        number++;
                    }
                }
                while (nameIsUnique == false);
            }
            catch (Exception exc)
            {
                safeTrace("CreateNameForNewSingleZone(string)", "exception occurs\r\n" + exc.ToString());
                return null;
            }
            return newName;


        }

        #region ISerialisable Members
        /// <summary>
        /// Writes fields directly, so no setter propagates to the single zones, and the reference
        /// rectangle is taken as stored rather than recomputed.
        /// </summary>
        public void ReadValues(BRAROZO.X4D.Serializer.Node node)
        {
            try
            {
                int inputInt;

                // Groupsone.CheckRuleResult
                if (node.TryGetValue("CheckRuleResult", out inputInt) == false)
                {
                    // A missing key resets the field to the default the default constructor uses,
                    // so a sparse node still gives a usable zone.
                    this._CheckRuleResult = GroupZone.CheckRuleResults.None;
                }
                else
                {
                    // The stored int is cast back to the enum, mirroring the (int) cast in
                    // WriteValues.
                    this._CheckRuleResult = (GroupZone.CheckRuleResults)inputInt;
                }

                // Groupsone.CheckRule
                if (node.TryGetValue("CheckRule", out inputInt) == false)
                {
                    this._CheckRule = GroupZone.CheckRules.Exact;
                }
                else
                {
                    this._CheckRule = (GroupZone.CheckRules)inputInt;
                }

                // Groupsone.ImageIndex
                if (node.TryGetValue("ImageIndex", out this._ImageIndex) == false)
                {
                    this._ImageIndex = 0;
                }

                // Groupsone.NumberOfChecks
                if (node.TryGetValue("NumberOfChecks", out this._NumberOfChecks) == false)
                {
                    this._NumberOfChecks = 0;
                }

                // Groupsone.NumberSingleZones
                if (node.TryGetValue("NumberSingleZones", out this._NumberSingleZones) == false)
                {
                    this._NumberSingleZones = 0;
                }

                // Groupsone.BoundingBox
                int x, y, width, height;
                // A rectangle is stored as four ints under one key; a missing key gives an empty
                // rectangle at the origin.
                if (node.TryGetValue("BoundingBox", out x, out y, out width, out height) == false)
                {
                    this._BoundingBox = new Int32Rect(0, 0, 0, 0);
                }
                else
                {
                    this._BoundingBox = new Int32Rect(x, y, width, height);

                }

                // Groupsone.BoundingBoxInReferenceImage
                if (node.TryGetValue("BoundingBoxInReferenceImage", out x, out y, out width, out height) == false)
                {
                    this._BoundingBoxInReferenceImage = new Int32Rect(0, 0, 0, 0);
                }
                else
                {
                    this._BoundingBoxInReferenceImage = new Int32Rect(x, y, width, height);

                }

                // Groupsone.ResultOutputFormat
                if (node.TryGetValue("ResultOutputFormat", out inputInt) == false)
                {
                    this._ResultOutputFormat = GroupZone.ResultOutputFormats.ConcatenateValues;
                }
                else
                {
                    this._ResultOutputFormat = (GroupZone.ResultOutputFormats)inputInt;
                }

                // Groupsone.Parameters:
                BRAROZO.X4D.Serializer.Node paramsNode;
                // The return value is ignored, and the subnode is handed to the existing
                // Parameters object, which reads into itself; the default constructor guarantees
                // it exists.
                node.TryGetSubnode("Parameters", out paramsNode);
                this._Parameters.ReadValues(paramsNode);

                // GroupZone.SingleZoneList:
                BRAROZO.X4D.Serializer.Node singleZoneListNode;
                // The same applies to the single-zone list: it is filled in place from the
                // subnode.
                node.TryGetSubnode("SingleZoneList", out singleZoneListNode);
                // The single zones are read as stored; their group rectangle and group name are
                // not synchronized with this zone here.
                this._SingleZoneList.ReadValues(singleZoneListNode);

                // Groupsone.Name
                if (node.TryGetValue("Name", out this._Name) == false)
                {
                    this._Name = "";
                }


            }
            catch (Exception exc)
            {
                // An exception ends the read at that point. Fields read so far keep their new
                // values, the rest keep what they held before, and the caller is not told.
                safeTrace("ReadValues(Node)", "exception occurs\r\n" + exc.ToString());
            }
        }

        /// <summary>
        /// Enums are written as int values, rectangles as four ints, and Parameters and the single
        /// zones as their own subnodes.
        /// </summary>
        public void WriteValues(BRAROZO.X4D.Serializer.Node node)
        {
            try
            {
                int outputInt;
                 
                // Groupsone.CheckRuleResult
                outputInt = (int) this._CheckRuleResult;
                node.AddValue("CheckRuleResult", outputInt);

                // Groupsone.CheckRule
                outputInt = (int) this._CheckRule;
                node.AddValue("CheckRule", outputInt);

                // Groupsone.ImageIndex
                node.AddValue("ImageIndex", this._ImageIndex);

                // Groupsone.NumberOfChecks
                node.AddValue("NumberOfChecks", this._NumberOfChecks);

                // Groupsone.NumberSingleZones
                node.AddValue("NumberSingleZones", this._NumberSingleZones);

                // Groupsone.BoundingBox
                node.AddValue("BoundingBox", this._BoundingBox.X, this._BoundingBox.Y, this._BoundingBox.Width, this._BoundingBox.Height);

                // Groupsone.BoundingBoxInReferenceImage
                node.AddValue("BoundingBoxInReferenceImage", this._BoundingBoxInReferenceImage.X, this._BoundingBoxInReferenceImage.Y, this._BoundingBoxInReferenceImage.Width, this._BoundingBoxInReferenceImage.Height);

                // Groupsone.ResultOutputFormat
                outputInt = (int)this._ResultOutputFormat;
                node.AddValue("ResultOutputFormat", outputInt);

                // Groupsone.Parameters
                Serializer.Node subnode = node.AddSubnode("Parameters");
                // Parameters has to be non-null here; otherwise the exception is traced and Name
                // is never written.
                this._Parameters.WriteValues(subnode);

                // Groupsone.SingleZoneList
                Serializer.Node subnode1 = node.AddSubnode("SingleZoneList");
                this._SingleZoneList.WriteValues(subnode1);

                // Groupsone.Name
                node.AddValue("Name", this._Name);

                
            }
            catch (Exception exc)
            {
                // A failure leaves node with whatever keys were added before it.
                safeTrace("WriteValues(Node)", "exception occurs\r\n" + exc.ToString());
            }
        }
        #endregion
        #endregion

        #region Methods should be called internally down here
        /// <summary>
        /// changes BoundingBox of all singleZones in order to preserve their inner structure after
        /// some changes (move, resize) are applied to the groupzone.
        /// It does not change the groupzone itself
        /// </summary>
        /// <param name="deltaX">offset in x</param>
        /// <param name="deltaY">offset in y</param>
        private void Update_SingleZoneList_BoundingBox(int deltaX, int deltaY)
        {
            try
            {
                // if there are no single zones, return:
                if (_SingleZoneList == null)
                {
                    return;
                }

                // calculate new position for each single zone in a group zone, preserving their distances to each other 
                Int32Rect newBoundingBox;
                Int32Rect singleZoneBB;
                foreach (SingleZone sz in _SingleZoneList)
                {
                    singleZoneBB = sz.BoundingBox;
                    newBoundingBox = new Int32Rect(singleZoneBB.X + deltaX,
                                                      singleZoneBB.Y + deltaY,
                                                      singleZoneBB.Width,
                                                      singleZoneBB.Height);
                    sz.BoundingBox = newBoundingBox;
                }
            }
            catch (Exception exc)
            {
                safeTrace("Update_SingleZoneList_BoundingBox(int, int)", "exception occurs\r\n" + exc.ToString());
            }
        }


        /// <summary>
        /// update GroupZoneBoundingBox for every single zone
        /// </summary>
        private void Update_SingleZoneList_GroupZoneBoundingBox()
        {
            try
            {
                // if there are no single zones, return:
                if (_SingleZoneList == null)
                {
                    return;
                }

                // change GroupZoneBoundingBox for every single zone in a group zone:
                foreach (SingleZone sz in _SingleZoneList)
                {
                    // Every single zone receives the raw group rectangle, not
                    // BoundingBoxInReferenceImage.
                    sz.GroupZoneBoundingBox = _BoundingBox;
                }
            }
            catch (Exception exc)
            {
                safeTrace("Update_SingleZoneList_GroupZoneBoundingBox()", "exception occurs\r\n" + exc.ToString());
            }
        }

        /// <summary>
        /// update GroupZoneName accross all single zones
        /// </summary>
        private void Update_SingleZoneList_GroupZoneName()
        {
            try
            {
                // if there are no single zones, return:
                if (_SingleZoneList == null)
                {
                    return;
                }

                // propagate GroupZoneName for every single zone in a group zone:
                foreach (SingleZone sz in _SingleZoneList)
                {
                    // Called from the Name setter after the field is updated, so each zone gets
                    // the new name.
                    sz.GroupZoneName = _Name;
                }
            }
            catch (Exception exc)
            {
                safeTrace("Update_SingleZoneList_GroupZoneName()", "exception occurs\r\n" + exc.ToString());
            }
        }
        #endregion
    }
}
