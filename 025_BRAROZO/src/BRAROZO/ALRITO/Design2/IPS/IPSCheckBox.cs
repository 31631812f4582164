/*
 * Wraps one OMR single zone inside a group zone that expects exactly one check, and presents the
 * pair as a single checkbox with a name, position, size, grey thresholds, noise removal and
 * bounding-box behaviour. Most setters store the value in a private field and, only when it
 * differs from the stored one, push it into the single zone, and for name and bounding box into
 * the group zone as well. The private fields are therefore the reference for change detection and
 * have to match the zone values. The parameterized constructor assigns them last, the default
 * constructor relies on their type defaults equalling the zone defaults it writes, and Copy
 * rebuilds them on a copied group zone. Evaluation results are read back from the single zone's
 * IsChecked.
 */
using BRAROZO.X4D.Design2.OMR;
using BRAROZO.X4D.Imaging;
using System;
using System.Diagnostics;
using System.Windows;


namespace BRAROZO.ALRITO.Design2.IPS
{
    /// <summary>
    /// This class is used to define the property of an IPSCheckBox.
    /// </summary>
    public class IPSCheckBox
    {
        /// <summary>
        /// Container handed to OMR evaluation; its SingleZoneList holds _SingleZone as the only
        /// entry, under the Exact check rule with one expected check.
        /// </summary>
        private GroupZone _GroupZone;
        /// <summary>
        /// Pushes to the single zone only on change, so the cached flag and the zone agree as long
        /// as the zone is changed through this property.
        /// </summary>
        public bool PerformNoiseRemoval
        {
            get { return _PerformNoiseRemoval; }
            set
            {
                if (_PerformNoiseRemoval != value)
                {
                    _PerformNoiseRemoval = value;
                    _SingleZone.PerformNoiseRemoval = value;
                }
            }
        }

        /// <summary>
        /// Translates the checkbox enum member by member to SingleZone.BoxBehaviour; a cast value
        /// matching neither member is cached but leaves the zone's behaviour unchanged.
        /// </summary>
        public BoundingBoxBehaviours BoundingBoxBehaviour
        {
            get { return _BoundingBoxBehaviour; }
            set
            {
                if (_BoundingBoxBehaviour != value)
                {
                    _BoundingBoxBehaviour = value;
                    if (value == BoundingBoxBehaviours.FitToBlackPixel)
                    {
                        _SingleZone.BoundingBoxBehaviour = SingleZone.BoxBehaviour.FitToBlackPixel;
                    }
                    else if (value == BoundingBoxBehaviours.OriginalSize)
                    {
                        _SingleZone.BoundingBoxBehaviour = SingleZone.BoxBehaviour.OriginalSize;
                    }
                }
            }
        }

        /// <summary>
        /// Computed on each read from the single zone, so it reports the last result written there,
        /// for example by IPSCheckBoxDesign.EvaluateCheckbox; a zone state not listed below falls
        /// through to None.
        /// </summary>
        public EvaluationStates EvaluationState
        {
            get
            {
                EvaluationStates eState = EvaluationStates.None;
                if (_SingleZone.IsChecked == SingleZone.EvaluationState.Canceled)
                {
                    eState = EvaluationStates.Canceled;
                }
                else if (_SingleZone.IsChecked == SingleZone.EvaluationState.Checked)
                {
                    eState = EvaluationStates.Checked;
                }
                else if (_SingleZone.IsChecked == SingleZone.EvaluationState.Denied)
                {
                    eState = EvaluationStates.Denied;
                }
                else if (_SingleZone.IsChecked == SingleZone.EvaluationState.None)
                {
                    eState = EvaluationStates.None;
                }
                else if (_SingleZone.IsChecked == SingleZone.EvaluationState.NotChecked)
                {
                    eState = EvaluationStates.NotChecked;
                }
                return eState;
            }
        }
        /// <summary>
        /// Replaces one component of the cached box and routes through BoundingBox so both zones
        /// follow; e.g. a box (10, 20, 30, 40) given Height = 60 becomes (10, 20, 30, 60).
        /// </summary>
        public int Height
        {
            get { return BoundingBox.Height; }
            set 
            {
                Int32Rect newBoundingBox = new Int32Rect(_BoundingBox.X, _BoundingBox.Y, _BoundingBox.Width, value);
                BoundingBox = newBoundingBox;
            }
        }

        /// <summary>
        /// Upper grey-value threshold handed to the single zone; no ordering against
        /// ThresholdMinPixel is enforced here.
        /// </summary>
        public int ThresholdMaxPixel
        {
            get
            {
                return _ThresholdMaxPixel;
            }
            set
            {
                if(_ThresholdMaxPixel != value)
                {
                    _ThresholdMaxPixel = value;
                    _SingleZone.ThresholdMaxPixel = value;
                }
            }
        }

        /// <summary>
        /// Lower grey-value threshold, handled the same way as ThresholdMaxPixel.
        /// </summary>
        public int ThresholdMinPixel
        {
            get
            {
                return _ThresholdMinPixel;
            }
            set
            {
                if (_ThresholdMinPixel != value)
                {
                    _ThresholdMinPixel = value;
                    _SingleZone.ThresholdMinPixel = value;
                }
            }
        }

        /// <summary>
        /// Same scheme as Height; e.g. (10, 20, 30, 40) given Width = 50 becomes (10, 20, 50, 40).
        /// </summary>
        public int Width
        {
            get { return BoundingBox.Width; }
            set 
            { 
                Int32Rect newBoundingBox = new Int32Rect(_BoundingBox.X, _BoundingBox.Y, value, _BoundingBox.Height);
                BoundingBox = newBoundingBox;
            }
        }

        /// <summary>
        /// Moves the box horizontally and keeps its size; e.g. (10, 20, 30, 40) given X = 5 becomes
        /// (5, 20, 30, 40).
        /// </summary>
        public int X
        {
            get { return BoundingBox.X; }
            set
            {
                Int32Rect newBoundingBox = new Int32Rect(value, _BoundingBox.Y, _BoundingBox.Width, _BoundingBox.Height);
                BoundingBox = newBoundingBox;
            }
        }

        /// <summary>
        /// Moves the box vertically and keeps its size.
        /// </summary>
        public int Y
        {
            get { return BoundingBox.Y; }
            set
            {
                Int32Rect newBoundingBox = new Int32Rect(_BoundingBox.X, value, _BoundingBox.Width, _BoundingBox.Height);
                BoundingBox = newBoundingBox;
            }
        }

        /// <summary>
        /// Constructor to create a new object of class IPSCheckBox with default definitions.
        /// </summary>
        public IPSCheckBox()
        {
            // Singlezone
            bool doNoiseSuppression = false;
            // Defaults are no noise removal, both thresholds 0, a zero-sized Int32Rect and
            // OriginalSize; the cached fields other than _Name stay at their type defaults, which
            // equal these values, so later setters compare against the right state.
            int minGrey = 0;
            int maxGrey = 0;
            Int32Rect boundingBox = new Int32Rect();
            SingleZone.BoxBehaviour boxBehaviour = SingleZone.BoxBehaviour.OriginalSize;
            string checkBoxName = OMR.Constants.SingleZoneConstants.DEFAULT_NAME_SINGLE_ZONE;

            // The single zone and the group zone receive the same rectangle and name, because the
            // setters later update both together.
            _SingleZone = new SingleZone();
            _SingleZone.BoundingBox = boundingBox;
            _SingleZone.BoundingBoxBehaviour = boxBehaviour;
            _SingleZone.GroupZoneBoundingBox = boundingBox;
            _SingleZone.GroupZoneName = checkBoxName;
            _SingleZone.Name = checkBoxName;
            _SingleZone.PerformNoiseRemoval = doNoiseSuppression;
            _SingleZone.ReferenceImagePath = "";
            _SingleZone.ThresholdMaxPixel = maxGrey;
            _SingleZone.ThresholdMinPixel = minGrey;

            // SingleZone container
            _GroupZone = new GroupZone();
            // One zone with one required check under the Exact rule makes the group represent a
            // single tick box.
            _GroupZone.Name = checkBoxName;
            _GroupZone.BoundingBox = boundingBox;
            _GroupZone.CheckRule = GroupZone.CheckRules.Exact;
            _GroupZone.NumberOfChecks = 1;
            _GroupZone.NumberSingleZones = 1;
            // This first list entry is what Copy and IPSCheckBoxDesign read back as the checkbox's
            // single zone.
            _GroupZone.SingleZoneList.Add(_SingleZone);
            _Name = checkBoxName;
        }

        /// <summary>
        /// Constructor to create a new object of the class IPSCheckBox with the given definition.
        /// </summary>
        /// <param name="checkboxName">
        /// The name of the corresponding IPSCheckBox.
        /// </param>
        /// <param name="checkboxBoundingBox">
        /// The bounding box of the corresponding IPSCheckBox.
        /// </param>
        /// <param name="boundingBoxBehaviour">
        /// The bounding box behaviour of the corresponding IPSCheckBox.
        /// </param>
        /// <param name="performNoiseRemoval">
        /// The flag to indicated if the corresponding IPSCheckBox performs noise removal.
        /// </param>
        /// <param name="thresholdMinPixel">
        /// The min greyscale value of the corresponding IPSCheckBox to check if the checkbox is checked.
        /// </param>
        /// <param name="thresholdMaxPixel">
        /// The max greyscale value of the corresponding IPSCheckBox to check if the checkbox is checked.
        /// </param>
        public IPSCheckBox(
            string checkboxName,
            Int32Rect checkboxBoundingBox,
            BoundingBoxBehaviours boundingBoxBehaviour,
            bool performNoiseRemoval,
            int thresholdMinPixel,
            int thresholdMaxPixel)
        {
            // Singlezone
            _SingleZone = new SingleZone();
            _SingleZone.BoundingBox = checkboxBoundingBox;
            // Same layout as the default constructor but with the caller's values; a behaviour
            // value matching neither member leaves the zone's behaviour as the SingleZone
            // constructor set it.
            if (boundingBoxBehaviour == BoundingBoxBehaviours.FitToBlackPixel)
            {
                _SingleZone.BoundingBoxBehaviour = SingleZone.BoxBehaviour.FitToBlackPixel;
            }
            else if (boundingBoxBehaviour == BoundingBoxBehaviours.OriginalSize)
            {
                _SingleZone.BoundingBoxBehaviour =SingleZone.BoxBehaviour.OriginalSize;
            }
            _SingleZone.GroupZoneBoundingBox = checkboxBoundingBox;
            _SingleZone.GroupZoneName = checkboxName;
            _SingleZone.Name = checkboxName;
            _SingleZone.PerformNoiseRemoval = performNoiseRemoval;
            _SingleZone.ReferenceImagePath = "";
            _SingleZone.ThresholdMaxPixel = thresholdMaxPixel;
            _SingleZone.ThresholdMinPixel = thresholdMinPixel;
            // SingleZone container
            _GroupZone = new GroupZone();
            _GroupZone.Name = checkboxName;
            _GroupZone.BoundingBox = checkboxBoundingBox;
            _GroupZone.CheckRule = GroupZone.CheckRules.Exact;
            _GroupZone.NumberOfChecks = 1;
            _GroupZone.NumberSingleZones = 1;
            _GroupZone.SingleZoneList.Add(_SingleZone);
            _Name = checkboxName;
            // The cached fields are assigned last and mirror what was written into the zones, so
            // the first later setter call compares against real values.
            _BoundingBox = checkboxBoundingBox;
            _BoundingBoxBehaviour = boundingBoxBehaviour;
            _PerformNoiseRemoval = performNoiseRemoval;
            _ThresholdMinPixel = thresholdMinPixel;
            _ThresholdMaxPixel = thresholdMaxPixel;
        }

        #region Helper
        /// <summary>
        /// Writes to System.Diagnostics.Trace with a fixed class prefix; Copy and the two getters
        /// call it when they catch an exception.
        /// </summary>
        private void safeTrace(string source, string message)
        {
            Trace.WriteLine("----- "
                + "BRAROZO.ALRITO.Design2.IPSCheckBoxDesign" + "::"
                + "IPSCheckBox" + ": "
                + source + ": "
                + message + Environment.NewLine);
        }
        #endregion Helper

        #region IIPSElement Interface
        /// <summary>
        /// Creates a new instance of IPSCheckBox with the same value as the current instance.
        /// </summary>
        public IPSCheckBox Copy()
        {
            // Starts from a default instance, then swaps in a copy of the group zone and takes its
            // first entry as the single zone, keeping the same link as the constructors.
            IPSCheckBox checkBox = new IPSCheckBox();
            try
            {
                checkBox._GroupZone = _GroupZone.Copy();
                checkBox._SingleZone = checkBox._GroupZone.SingleZoneList[0];

                // These setters compare against the default instance's cached fields, so they
                // refresh the cache and push into the copied zones only the values that differ
                // from the defaults; e.g. a threshold of 0 is not pushed again.
                checkBox.PerformNoiseRemoval = this.PerformNoiseRemoval;
                checkBox.BoundingBoxBehaviour = this.BoundingBoxBehaviour;
                checkBox.ThresholdMaxPixel = this.ThresholdMaxPixel;
                checkBox.ThresholdMinPixel = this.ThresholdMinPixel;
                checkBox.BoundingBox = this.BoundingBox;
                checkBox.Name = this.Name;
                // ReferenceImagePath has no cache, so it is always written.
                checkBox.ReferenceImagePath = this.ReferenceImagePath;
            }
            catch (Exception ex)
            {
                // Any failure, including a null or empty SingleZoneList, is traced and yields null
                // rather than a partly built copy.
                safeTrace("Copy()", "exception occurs\r\n" + ex.ToString());
                return null;
            }
            return checkBox;
        }

        /// <summary>
        /// Gets the group zone of the corresponding IPSCheckBox.
        /// </summary>
        /// <returns>
        /// The group zone of the corresponding IPSCheckBox object.
        /// </returns>
        public GroupZone GetGroupZone()
        {
            // Returns the container that the setters keep in line; IPSCheckBoxDesign reads its
            // first single zone and writes evaluation results onto it.
            try
            {
                return _GroupZone;
            }
            catch (Exception ex)
            {
                safeTrace("GetGroupZone()", "exception occurs\r\n" + ex.ToString());
                return null;
            }
        }

        /// <summary>
        /// Gets the single zone of the corresponding IPSCheckBox.
        /// </summary>
        /// <returns>
        /// The single zone of the corresponding IPSCheckBox object.
        /// </returns>
        public SingleZone GetSingleZone()
        {
            // Returns the zone that the property setters write to and EvaluationState reads from.
            try
            {
                return _SingleZone;
            }
            catch (Exception ex)
            {
                safeTrace("GetSingleZone()", "exception occurs\r\n" + ex.ToString());
                return null;
            }
        }

        /// <summary>
        /// Gets or sets the bounding box of the corresponding IPSCheckBox.
        /// </summary>
        public Int32Rect BoundingBox
        {
            get { return _BoundingBox; }
            set
            {
                // Int32Rect compares by value, so assigning an equal rectangle skips the update;
                // otherwise both zones receive the new rectangle.
                if (_BoundingBox != value)
                {
                    _BoundingBox = value;
                    _GroupZone.BoundingBox = value;
                    _SingleZone.BoundingBox = value;
                }
            }
        }

        /// <summary>
        /// Gets or sets the name of the corresponding IPSCheckBox.
        /// </summary>
        public string Name
        {
            get { return _Name; }
            set
            {
                // Strings compare by value; the group zone name and the single zone name are set
                // together here.
                if (_Name != value)
                {
                    _Name = value;
                    _GroupZone.Name = value;
                    _SingleZone.Name = value;
                }
            }
        }
        /// <summary>
        /// No cached copy, so the value read reflects whatever path was last written into the
        /// single zone, including one set by IPSCheckBoxDesign.CreateReferenceImage.
        /// </summary>
        public string ReferenceImagePath
        {
            get { return _SingleZone.ReferenceImagePath; }
            set
            {
                _SingleZone.ReferenceImagePath = value;
            }
        }
        #endregion IIPSElement Interface
        #region Definitions
        /// <summary>
        /// Mirrors SingleZone.BoxBehaviour; the setter and the constructor translate between them
        /// member by member.
        /// </summary>
        public enum BoundingBoxBehaviours
        {
            OriginalSize,
            FitToBlackPixel
        }

        /// <summary>
        /// Mirrors SingleZone.EvaluationState; the same five names are mapped in EvaluationState
        /// and in IPSCheckBoxDesign.EvaluateCheckbox.
        /// </summary>
        public enum EvaluationStates
        {
            None,
            Checked,
            NotChecked,
            Denied,
            Canceled
        }
        #endregion Definitions
        /// <summary>
        /// Cached copies of the zone settings; the setters use them to decide whether anything
        /// changed.
        /// </summary>
        private BoundingBoxBehaviours _BoundingBoxBehaviour;
        private int _ThresholdMaxPixel;
        private int _ThresholdMinPixel;
        private Int32Rect _BoundingBox;
        private string _Name;
        private SingleZone _SingleZone;
        private bool _PerformNoiseRemoval;
    }
}
