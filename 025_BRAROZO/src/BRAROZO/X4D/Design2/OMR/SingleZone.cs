/*
 * Holds the settings and evaluation state of one optical mark zone and serialises them to a
 * project Node. The BoundingBox setter keeps two derived rectangles in step: the box scaled into
 * the reference image by OMR_Helper.CalculateScaledRect with the current Parameters, and the box
 * relative to GroupZoneBoundingBox. The X, Y, Width and Height setters all pass through it. Copy
 * and ReadValues write fields directly, so there the derived rectangles are taken as stored, not
 * recomputed.
 */
using System;
using System.Diagnostics;
using System.Windows;

using BRAROZO.X4D.Serializer;

namespace BRAROZO.X4D.Design2.OMR
{
  public class SingleZone : ISerialisable
  {
    #region private fields
    private bool _PerformNoiseRemoval;

    private BoxBehaviour _BoundingBoxBehaviour;

    private EvaluationState _IsChecked;

    private int _ThresholdMaxPixel;

    private int _ThresholdMinPixel;

    private Int32Rect _BoundingBox;

    /// <summary>
    /// Reflects the Parameters in effect at the last BoundingBox assignment; it is not refreshed
    /// when Parameters changes later.
    /// </summary>
    private Int32Rect _BoundingBoxInReferenceImage;

    /// <summary>
    /// Offset of the box from the group zone's top-left corner, keeping the box's own width and
    /// height.
    /// </summary>
    private Int32Rect _BoundingBoxRelativeToGroupZone;

    private Int32Rect _GroupZoneBoundingBox;

    private ScalingOffsetParameters _Parameters;

    private string _CheckBoxValue;

    private string _GroupZoneName;

    private string _Name;

    private string _ReferenceImagePath;
    #endregion

    #region ctor
    public SingleZone()
    {
      PerformNoiseRemoval = true;

      BoundingBoxBehaviour = BoxBehaviour.FitToBlackPixel;

      IsChecked = EvaluationState.None;

      // With both thresholds at 0, OMR_Helper evaluates only a crop with no black pixels as
      // Checked.
      ThresholdMaxPixel = 0;

      ThresholdMinPixel = 0;

      Parameters = new ScalingOffsetParameters();

      CheckBoxValue = string.Empty;

      GroupZoneName = string.Empty;

      Name = string.Empty;

      ReferenceImagePath = string.Empty;

      // Set after Parameters because the setter scales with _Parameters. The empty box yields an
      // all-zero BoundingBoxInReferenceImage, since CalculateScaledRect rejects width 0.
      BoundingBox = new Int32Rect();

      GroupZoneBoundingBox = new Int32Rect();
    }

    /// <summary>
    /// Represents a rectangle within a page and related to a container, which realizes OMR evaluation. For instance, group zone does realize OMR evaluation.
    /// </summary>
    /// <param name="name"></param>
    /// <param name="boundingBox">The position and the size of this single Zone.</param>
    /// <param name="groupZoneName"></param>
    /// <param name="groupZoneBoundingBox"></param>
    /// <param name="parameters">Setings, which are necessary for successfully OMR evaluation</param>
    public SingleZone(string name, Int32Rect boundingBox, string groupZoneName, Int32Rect groupZoneBoundingBox, ScalingOffsetParameters parameters)
    {
      PerformNoiseRemoval = true;

      BoundingBoxBehaviour = BoxBehaviour.FitToBlackPixel;

      IsChecked = EvaluationState.None;

      ThresholdMaxPixel = 0;

      ThresholdMinPixel = 0;

      Parameters = parameters;

      CheckBoxValue = string.Empty;

      GroupZoneName = groupZoneName;

      Name = name;

      ReferenceImagePath = string.Empty;

      // Runs while _GroupZoneBoundingBox is still all zeros, so only the scaled box is computed
      // here; the next setter derives the relative box. A null parameters gives an all-zero scaled
      // box.
      BoundingBox = boundingBox;

      GroupZoneBoundingBox = groupZoneBoundingBox;
    }
    #endregion

    #region public properties
    public bool PerformNoiseRemoval
    {
      get
      {
        return _PerformNoiseRemoval;
      }

      set
      {
        _PerformNoiseRemoval = value;
      }
    }

    public BoxBehaviour BoundingBoxBehaviour
    {
      get
      {
        return _BoundingBoxBehaviour;
      }

      set
      {
        _BoundingBoxBehaviour = value;
      }
    }

    public EvaluationState IsChecked
    {
      get
      {
        return _IsChecked;
      }

      set
      {
        _IsChecked = value;
      }
    }
    #endregion

    #region public properties derived from BoundingBox
    /// <summary>
    /// Height, Width, X and Y each replace one value of the box and assign the new rectangle
    /// through BoundingBox, so both derived boxes follow.
    /// </summary>
    public int Height
    {
      get
      {
        return BoundingBox.Height;
      }

      set
      {
        Int32Rect boundingBox = new Int32Rect(_BoundingBox.X, _BoundingBox.Y, _BoundingBox.Width, value);
        BoundingBox = boundingBox;
      }
    }

    public int ThresholdMaxPixel
    {
      get
      {
        return _ThresholdMaxPixel;
      }

      set
      {
        _ThresholdMaxPixel = value;
      }
    }

    public int ThresholdMinPixel
    {
      get
      {
        return _ThresholdMinPixel;
      }

      set
      {
        _ThresholdMinPixel = value;
      }
    }

    public int Width
    {
      get
      {
        return BoundingBox.Width;
      }

      set
      {
        Int32Rect boundingBox = new Int32Rect(_BoundingBox.X, _BoundingBox.Y, value, _BoundingBox.Height);
        BoundingBox = boundingBox;
      }
    }

    public int X
    {
      get
      {
        return BoundingBox.X;
      }

      set
      {
        Int32Rect boundingBox = new Int32Rect(value, _BoundingBox.Y, _BoundingBox.Width, _BoundingBox.Height);
        BoundingBox = boundingBox;
      }
    }

    public int Y
    {
      get
      {
        return BoundingBox.Y;
      }

      set
      {
        Int32Rect boundingBox = new Int32Rect(_BoundingBox.X, value, _BoundingBox.Width, _BoundingBox.Height);
        BoundingBox = boundingBox;
      }
    }
    #endregion

    #region public properties
    public Int32Rect BoundingBox
    {
      get
      {
        return _BoundingBox;
      }

      set
      {
        _BoundingBox = value;
        // Example with DpiFactor 1, ScalingFactor 2 and offset 0: box (100, 60, 21, 21) becomes
        // (50, 30, 11, 11) in the reference image.
        _BoundingBoxInReferenceImage = OMR_Helper.CalculateScaledRect((int)value.X, (int)value.Y, (int)value.Width, (int)value.Height, _Parameters);

        // An empty group box leaves the relative box unchanged. Example: box (120, 80, 20, 20) in
        // group box (100, 50, 200, 100) gives (20, 30, 20, 20).
        if (_GroupZoneBoundingBox != Int32Rect.Empty)
        {
          var tempX = value.X - _GroupZoneBoundingBox.X;
          var tempY = value.Y - _GroupZoneBoundingBox.Y;

          _BoundingBoxRelativeToGroupZone = new Int32Rect((int)tempX, (int)tempY, (int)value.Width, (int)value.Height);
        }
      }
    }

    /// <summary>
    /// Read-only; changes only through the BoundingBox setter, Copy or ReadValues.
    /// </summary>
    public Int32Rect BoundingBoxInReferenceImage
    {
      get
      {
        return _BoundingBoxInReferenceImage;
      }
    }

    public Int32Rect BoundingBoxRelativeToGroupZone
    {
      get
      {
        return _BoundingBoxRelativeToGroupZone;
      }
    }

    public Int32Rect GroupZoneBoundingBox
    {
      get
      {
        return _GroupZoneBoundingBox;
      }

      set
      {
        _GroupZoneBoundingBox = value;

        // Mirrors the computation in BoundingBox, so the relative box is right whichever rectangle
        // is assigned last; assigning Empty keeps the previous relative box.
        if (_GroupZoneBoundingBox != Int32Rect.Empty)
        {
          var tempX = _BoundingBox.X - value.X;
          var tempY = _BoundingBox.Y - value.Y;

          _BoundingBoxRelativeToGroupZone = new Int32Rect((int)tempX, (int)tempY, (int)_BoundingBox.Width, (int)_BoundingBox.Height);
        }
      }
    }

    /// <summary>
    /// Settings for the position, size and scale for OMR evaluation.
    /// </summary>
    public ScalingOffsetParameters Parameters
    {
      get
      {
        return _Parameters;
      }

      set
      {
        _Parameters = value;
      }
    }

    public string CheckBoxValue
    {
      get
      {
        return _CheckBoxValue;
      }

      set
      {
        _CheckBoxValue = value;
      }
    }

    public string GroupZoneName
    {
      get
      {
        return _GroupZoneName;
      }

      set
      {
        _GroupZoneName = value;
      }
    }

    public string Name
    {
      get
      {
        return _Name;
      }

      set
      {
        _Name = value;
      }
    }

    public string ReferenceImagePath
    {
      get
      {
        return _ReferenceImagePath;
      }

      set
      {
        _ReferenceImagePath = value;
      }
    }
    #endregion

    #region private functions
    private void safeTrace(string source, string message)
    {
      Trace.WriteLine("----- BRAROZO.X4D.Design2.OMR::SingleZone: " + source + ": " + message + Environment.NewLine);
    }
    #endregion

    #region public functions

    /// <summary>
    /// Provides a deep copy of that single zone.
    /// </summary>
    /// <returns>A deep copy of that single zone</returns>
    public SingleZone Copy()
    {
      // Copies fields directly rather than through setters, so the derived rectangles are carried
      // over as stored.
      SingleZone result = new SingleZone();

      try
      {
        if (this == null)
          return null;

        result._PerformNoiseRemoval = _PerformNoiseRemoval;
        result._BoundingBoxBehaviour = _BoundingBoxBehaviour;
        result._IsChecked = _IsChecked;
        result._ThresholdMaxPixel = _ThresholdMaxPixel;
        result._ThresholdMinPixel = _ThresholdMinPixel;
        result._BoundingBox = _BoundingBox;
        result._BoundingBoxInReferenceImage = _BoundingBoxInReferenceImage;
        result._BoundingBoxRelativeToGroupZone = _BoundingBoxRelativeToGroupZone;
        result._GroupZoneBoundingBox = _GroupZoneBoundingBox;
        // Parameters gets its own copy, so the copy's scaling settings can change independently; a
        // null Parameters stays null. The strings are shared, which has no effect because .NET
        // strings are immutable.
        result._Parameters = _Parameters?.Copy();
        result._CheckBoxValue = _CheckBoxValue;
        result._GroupZoneName = _GroupZoneName;
        result._Name = _Name;
        result._ReferenceImagePath = _ReferenceImagePath;

        return result;
      }
      catch (Exception ex)
      {
        safeTrace("Copy()", "exception occurs\r\n" + ex.ToString());
        return null;
      }
    }


    /// <summary>
    /// This function reads all the values, that corr. to the project, the page and the name of the GroupZone, which this single zone belong to, from the project file. 
    /// Used for initalising the single zone with the correct informations.
    /// </summary>
    /// <param name="node">A node of the project file from which the information are read</param>
    public void ReadValues(Node node)
    {
      // Each value is read by key, with a default when the key is missing. These defaults match
      // the default constructor, except PerformNoiseRemoval, which becomes false here.
      try
      {
        if (!node.TryGetValue("PerformNoiseRemoval", out _PerformNoiseRemoval))
          _PerformNoiseRemoval = false;

        int boundingBoxBehaviourHelp;
        // Enums are stored as int values, so the member order of BoxBehaviour and EvaluationState
        // decides what saved values mean.
        if (!node.TryGetValue("BoundingBoxBehaviour", out boundingBoxBehaviourHelp))
          _BoundingBoxBehaviour = BoxBehaviour.FitToBlackPixel;
        else
          _BoundingBoxBehaviour = (BoxBehaviour)boundingBoxBehaviourHelp;

        int isCheckedHelp;
        if (!node.TryGetValue("IsChecked", out isCheckedHelp))
          _IsChecked = EvaluationState.None;
        else
          _IsChecked = (EvaluationState)isCheckedHelp;

        if (!node.TryGetValue("ThresholdMaxPixel", out _ThresholdMaxPixel))
          _ThresholdMaxPixel = 0;

        if (!node.TryGetValue("ThresholdMinPixel", out _ThresholdMinPixel))
          _ThresholdMinPixel = 0;

        // The four boxes are read straight into the fields, so the scaled and relative boxes come
        // from the file and are not recomputed from BoundingBox and Parameters.
        int x, y, width, height;
        if (!node.TryGetValue("BoundingBox", out x, out y, out width, out height))
          _BoundingBox = new Int32Rect(0, 0, 0, 0);
        else
          _BoundingBox = new Int32Rect(x, y, width, height);

        if (!node.TryGetValue("BoundingBoxInReferenceImage", out x, out y, out width, out height))
          _BoundingBoxInReferenceImage = new Int32Rect(0, 0, 0, 0);
        else
          _BoundingBoxInReferenceImage = new Int32Rect(x, y, width, height);

        if (!node.TryGetValue("BoundingBoxRelativeToGroupZone", out x, out y, out width, out height))
          _BoundingBoxRelativeToGroupZone = new Int32Rect(0, 0, 0, 0);
        else
          _BoundingBoxRelativeToGroupZone = new Int32Rect(x, y, width, height);

        if (!node.TryGetValue("GroupZoneBoundingBox", out x, out y, out width, out height))
          _GroupZoneBoundingBox = new Int32Rect(0, 0, 0, 0);
        else
          _GroupZoneBoundingBox = new Int32Rect(x, y, width, height);

        Node parametersNode;
        node.TryGetSubnode("Parameters", out parametersNode);
        // Fills the existing _Parameters object in place instead of creating one, so it must
        // already be set.
        _Parameters.ReadValues(parametersNode);

        if (!node.TryGetValue("CheckBoxValue", out _CheckBoxValue))
          _CheckBoxValue = "";

        if (!node.TryGetValue("GroupZoneName", out _GroupZoneName))
          _GroupZoneName = "";

        if (!node.TryGetValue("Name", out _Name))
          _Name = "";

        if (!node.TryGetValue("ReferenceImagePath", out _ReferenceImagePath))
          _ReferenceImagePath = "";
      }
      catch (Exception ex)
      {
        safeTrace("ReadValues(Node)", "exception occurs\r\n" + ex.ToString());
      }
    }
    /// <summary>
    /// This function writes all the values, that corr. to the project, the page and the name of the GroupZone, which this single zone belongs to, into the project file. 
    /// </summary>
    /// <param name="node">A node of the project file into which the information are written</param>
    public void WriteValues(Node node)
    {
      // Writes the keys ReadValues reads: enums as ints, each rectangle as four values, and
      // Parameters as a subnode.
      try
      {
        node.AddValue("PerformNoiseRemoval", _PerformNoiseRemoval);

        int boundingBoxBehaviourHelp = (int)_BoundingBoxBehaviour;
        node.AddValue("BoundingBoxBehaviour", boundingBoxBehaviourHelp);

        int isCheckedHelp = (int)_IsChecked;
        node.AddValue("IsChecked", isCheckedHelp);

        node.AddValue("ThresholdMaxPixel", _ThresholdMaxPixel);
        node.AddValue("ThresholdMinPixel", _ThresholdMinPixel);

        node.AddValue("BoundingBox", _BoundingBox.X, _BoundingBox.Y, _BoundingBox.Width, _BoundingBox.Height);
        node.AddValue("BoundingBoxInReferenceImage", _BoundingBoxInReferenceImage.X, _BoundingBoxInReferenceImage.Y, _BoundingBoxInReferenceImage.Width, _BoundingBoxInReferenceImage.Height);
        node.AddValue("BoundingBoxRelativeToGroupZone", _BoundingBoxRelativeToGroupZone.X, _BoundingBoxRelativeToGroupZone.Y, _BoundingBoxRelativeToGroupZone.Width, _BoundingBoxRelativeToGroupZone.Height);
        node.AddValue("GroupZoneBoundingBox", _GroupZoneBoundingBox.X, _GroupZoneBoundingBox.Y, _GroupZoneBoundingBox.Width, _GroupZoneBoundingBox.Height);

        Node parametersNode = node.AddSubnode("Parameters");
        _Parameters.WriteValues(parametersNode);

        node.AddValue("CheckBoxValue", _CheckBoxValue);
        node.AddValue("GroupZoneName", _GroupZoneName);
        node.AddValue("Name", _Name);
        node.AddValue("ReferenceImagePath", _ReferenceImagePath);
      }
      catch (Exception ex)
      {
        safeTrace("WriteValues(Node)", "exception occurs\r\n" + ex.ToString());
      }
    }
    #endregion

    #region public enums
    /// <summary>
    /// FitToBlackPixel makes OMR_Helper shrink the crop to its black pixels and, when a reference
    /// image exists, layer it with that image; OriginalSize keeps the crop as drawn.
    /// </summary>
    public enum BoxBehaviour
    {
      OriginalSize,
      FitToBlackPixel,
    }

    /// <summary>
    /// OMR_Helper sets Denied in place of Checked when the group's CheckRule fails, and Canceled
    /// when a zone has more black pixels than ThresholdMaxPixel.
    /// </summary>
    public enum EvaluationState
    {
      None,
      Checked,
      NotChecked,
      Denied,
      Canceled,
    }
    #endregion
  }
}
