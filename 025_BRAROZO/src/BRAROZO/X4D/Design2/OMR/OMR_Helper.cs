/*
 * Evaluates optical mark zones on a scanned page and prepares the reference images they are
 * compared against. A zone is cropped from the full page by its BoundingBox, optionally cleaned of
 * noise and shrunk to its black pixels, possibly layered with a resized reference image, and then
 * classified by counting black pixels against its min and max thresholds. Group evaluation
 * classifies every single zone of a copied group, counts the Checked ones and tests that count
 * against the CheckRule. Result values are built only from a group that passes the rule. Public
 * methods catch their own exceptions, trace them and return null, false or nothing.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows;

using Zendelor.DCID.Interop;

using BRAROZO.X4D.Design2.CID_Helper;
using BRAROZO.X4D.Design2.Utilities;
using BRAROZO.X4D.Imaging;

namespace BRAROZO.X4D.Design2.OMR
{
  public class OMR_Helper
  {
    #region private functions
    private static void safeTraceStatic(string source, string message)
    {
      Trace.WriteLine("----- BRAROZO.X4D.Design2.OMR::OMR_Helper: " + source + ": " + message + Environment.NewLine);
    }
    #endregion

    #region public functions
    /// <summary>
    /// Calculates a rectangle represented by an (x, y) - Coordinate relative to the 'IMG_LIST_Current' (= the complete image) , a width and a height for a rectangle located in a reference image.
    /// </summary>
    /// <param name="x">- x value of the (x, y) - Coordinate relative to the 'IMG_LIST_Current' (= the complete image)</param>
    /// <param name="y">- y value of the (x, y) - Coordinate relative to the 'IMG_LIST_Current' (= the complete image)</param>
    /// <param name="width">- x-Length of the rectangle</param>
    /// <param name="height">- y-Length of the rectangle</param>
    /// <param name="parameters">- the parameters needed for the calulation</param>
    /// <returns>an X4DRectangle</returns>
    public static Int32Rect CalculateScaledRect(int x, int y, int width, int height, ScalingOffsetParameters parameters)
    {
      // Maps a rectangle from page-image pixels into reference-image pixels: the offset is added
      // first, then the value is divided by the DPI factor and the scaling factor. Example: x =
      // 100, Offset_x = 20, DpiFactor_x = 2, ScalingFactor_x = 1.5 gives (100 + 20) / 2 / 1.5 =
      // 40; width 31 gives 31 / 1.5 / 2 = 10.33, rounded up to 11.
      try
      {
        // Negative positions, zero or negative sizes and null parameters yield default(Int32Rect),
        // whose four values are 0, so it equals Int32Rect.Empty.
        if (x < 0 || y < 0 || width <= 0 || height <= 0 || parameters == null)
          return default(Int32Rect);

        double dpiFactorX = parameters.DpiFactor_x;
        double dpiFactorY = parameters.DpiFactor_y;

        double scalingFactorX = parameters.ScalingFactor_x;
        double scalingFactorY = parameters.ScalingFactor_y;

        int offsetX = parameters.Offset_x;
        int offsetY = parameters.Offset_y;

        // The position is truncated by the int cast, while width and height use Math.Ceiling, so a
        // partial pixel of size is kept.
        return new Int32Rect(
          x: (int)((x + offsetX) / dpiFactorX / scalingFactorX),
          y: (int)((y + offsetY) / dpiFactorY / scalingFactorY),
          width: (int)Math.Ceiling(width / scalingFactorX / dpiFactorX),
          height: (int)Math.Ceiling(height / scalingFactorY / dpiFactorY));
      }
      catch (Exception ex)
      {
        safeTraceStatic("CalculateScaledRect(int, int, int, int, ScalingOffsetParameters)", "exception occurs\r\n" + ex.ToString());
        return default(Int32Rect);
      }
    }

    /// <summary>
    /// Fetches the image corr. the SingleZone rectangle, performs noiseRemoval and ShrinkToBoundaries if required and layers this image with the reference image.
    /// </summary>
    /// <param name="singleZone"></param>
    /// <param name="imageComplete"></param>
    /// <param name="parameters"></param>
    /// <returns></returns>
    public static Image GetImageAfterLayering(SingleZone singleZone, Image imageComplete, ScalingOffsetParameters parameters)
    {
      // When ReferenceImagePath names no existing file, this new, unfilled Image is what gets
      // returned; null comes only from a failed step or an exception.
      Image layerdImage = new Image();
      Image referenceImage = new Image();
      Image imageRect4Layering = new Image();

      try
      {
        if (File.Exists(singleZone.ReferenceImagePath))
        {
          referenceImage.ReadFromFile(singleZone.ReferenceImagePath);

          bool noiseReduction = singleZone.PerformNoiseRemoval;
          // Only FitToBlackPixel zones are trimmed to their black pixels before layering.
          bool shrinkToBack = singleZone.BoundingBoxBehaviour == SingleZone.BoxBehaviour.FitToBlackPixel;

          // Croping the rectangle from the image and performing noise correction and ShrinkToBoundaries.
          imageRect4Layering = GetImageRect(singleZone.BoundingBox, imageComplete, noiseReduction, shrinkToBack);
          if (imageRect4Layering == null)
            return null;

          // Resizing the reference Image
          referenceImage = ImageProcessing.ResizeReferenceImage(referenceImage, parameters);
          if (referenceImage == null)
            return null;

          // Layering both images
          layerdImage = ImageProcessing.LayerImagesMain(referenceImage, imageRect4Layering);
          if (layerdImage == null)
            return null;
        }

        return layerdImage;
      }
      catch (Exception ex)
      {
        safeTraceStatic("GetImageAfterLayering(SingleZone, Image, ScalingOffsetParameters)", "exception occurs\r\n" + ex.ToString());
        return null;
      }
    }
    /// <summary>
    /// Crops rect from imageComplete, then optionally removes noise and then shrinks to the
    /// black-pixel boundary, in that order; any step returning null makes the method return null.
    /// </summary>
    public static Image GetImageRect(Int32Rect rect, Image imageComplete, bool performNoiseRemoval, bool shrinkToBlackPixelBounds)
    {
      Image imageRect = new Image();

      try
      {
        // A zero rectangle, such as the default(Int32Rect) from CalculateScaledRect or a never-set
        // BoundingBox, gives no crop.
        if (rect == Int32Rect.Empty)
          return null;

        imageRect = (Image)imageComplete.CopyRect(rect);

        if (performNoiseRemoval)
        {
          // Noise removal also receives the whole page; its result replaces imageRect, so the
          // shrink step works on the cleaned crop.
          if ((imageRect = ImageProcessing.ImageNoiseRemoval(imageRect, imageComplete)) == null)
            return null;
        }

        if (shrinkToBlackPixelBounds)
        {
          if ((imageRect = ImageProcessing.ImageShrinkToBlackPixelBoundary(imageRect)) == null)
            return null;
        }

        return imageRect;
      }
      catch (Exception ex)
      {
        safeTraceStatic("GetImageRect(Int32Rect, Image, bool, bool)", "exception occurs\r\n" + ex.ToString());
        return null;
      }
    }
    /// <summary>
    ///  Verifies the OMR.CheckRule and updates the state of the single zone if it does not match the defined OMR.CheckRule.
    /// </summary>
    /// <param name="groupZone"></param>
    /// <param name="imageComplete"></param>
    /// <returns></returns>
    public static GroupZone OMR_GroupZone_Evaluation(GroupZone groupZone, Image imageComplete)
    {
      // With no preloaded reference image, ProcessSingleZone reads each zone's own
      // ReferenceImagePath file where one exists.
      try
      {
        Image reference = null;
        return OMR_GroupZone_Evaluation(groupZone, imageComplete, reference);
      }
      catch (Exception ex)
      {
        safeTraceStatic("OMR_GroupZone_Evaluation(GroupZone, Image)", "exception occurs\r\n" + ex.ToString());
        return null;
      }
    }

    /// <summary>
    /// Classifies every single zone of a copy of groupZone and counts those ending in Checked;
    /// ValidateGroupZone then applies the CheckRule to that count on the copy. The scaling
    /// parameters come from the group, not from each single zone.
    /// </summary>
    public static GroupZone OMR_GroupZone_Evaluation(GroupZone groupZone, Image imageComplete, Image referenceImage)
    {
      try
      {
        GroupZone groupZoneEvaluated = groupZone.Copy(); // changes shouldn't flow back into the sent groupZone (not protected by reference)
        int nSingleZonesMarked = 0;
        ScalingOffsetParameters parameters = groupZone.Parameters;

        for (int i = 0; i < groupZoneEvaluated.SingleZoneList.Count; i++)
        {
          SingleZone singleZone = groupZoneEvaluated.SingleZoneList[i];
          singleZone = ProcessSingleZone(singleZone, imageComplete, referenceImage, parameters);
          // One failing zone discards the whole evaluation rather than returning a partly
          // evaluated group.
          if (singleZone == null)
            return null;

          if (singleZone.IsChecked == SingleZone.EvaluationState.Checked)
            nSingleZonesMarked++;
        }

        ValidateGroupZone(ref groupZoneEvaluated, nSingleZonesMarked);
        return groupZoneEvaluated;
      }
      catch (Exception ex)
      {
        safeTraceStatic("OMR_GroupZone_Evaluation(GroupZone, Image, Image)", "exception occurs\r\n" + ex.ToString());
        return null;
      }
    }

    /// <summary>
    /// Builds the result text only if OMR_GroupZone_Validation accepts the group. A rejected group,
    /// or an output format other than the two handled here, gives an empty string; a null group
    /// gives null.
    /// </summary>
    public static string OMR_GroupZone_GetResultValue(GroupZone groupZone)
    {
      int result = 0; // sum of values
      SingleZone wxd_Rectangle;

      string resultValues = ""; // values of the checked checkboxes in one string

      try
      {
        if (groupZone == null)
          return null;

        if (OMR_GroupZone_Validation(groupZone))
        {
          if (groupZone.ResultOutputFormat == GroupZone.ResultOutputFormats.AllSeparatedBySemicolon)
          {
            // Example: CheckBoxValue "A" (Checked), "B" (NotChecked), "C" (Checked) gives "A;C";
            // zones in any state other than Checked add nothing.
            for (int i = 0; i < groupZone.SingleZoneList.Count; i++)
            {
              wxd_Rectangle = groupZone.SingleZoneList[i];
              if (wxd_Rectangle.IsChecked == SingleZone.EvaluationState.Checked)
                resultValues += wxd_Rectangle.CheckBoxValue + ";"; // flattening

            }

            if (resultValues.Length > 0)
              resultValues = resultValues.Remove(resultValues.Length - 1); // remove last ';'

          }
          else if (groupZone.ResultOutputFormat == GroupZone.ResultOutputFormats.SumUpValues)
          {
            // The inner try turns a non-numeric CheckBoxValue into an error text instead of
            // letting the outer handler return null.
            try
            {
              for (int i = 0; i < groupZone.SingleZoneList.Count; i++)
              {
                wxd_Rectangle = groupZone.SingleZoneList[i];

                // Example: checked values "2" and "5" give "7"; Convert.ToInt32 maps a null string
                // to 0, while text such as "x" throws.
                if (wxd_Rectangle.IsChecked == SingleZone.EvaluationState.Checked)
                  result = result + (Convert.ToInt32(wxd_Rectangle.CheckBoxValue)); // sum up values

              }

              resultValues = result.ToString();
            }
            catch (Exception)
            {
              resultValues = "Error when Summing Up the Result Values";
            }
          }
        }

        return resultValues;
      }
      catch (Exception ex)
      {
        safeTraceStatic("OMR_GroupZone_GetResultValue(GroupZone)", "exception occurs\r\n" + ex.ToString());
        return null;

      }
    }

    /// <summary>
    /// Tests the group's Checked count against NumberOfChecks. Example with NumberOfChecks = 2 and
    /// 3 zones marked: Exact fails, UpTo fails, AtLeast passes. A rule outside the three cases
    /// passes, and an exception counts as failure.
    /// </summary>
    public static bool OMR_GroupZone_Validation(GroupZone groupZone)
    {
      try
      {
        int nSingleZonesMarked = groupZone.CountSingleZonesWithEvaluationType_Checked();
        bool checkRuleMatches = true;

        switch (groupZone.CheckRule)
        {
          case GroupZone.CheckRules.Exact:
            if (nSingleZonesMarked != groupZone.NumberOfChecks)
              checkRuleMatches = false;
            break;
          case GroupZone.CheckRules.UpTo:
            if (nSingleZonesMarked > groupZone.NumberOfChecks)
              checkRuleMatches = false;
            break;
          case GroupZone.CheckRules.AtLeast:
            if (nSingleZonesMarked < groupZone.NumberOfChecks)
              checkRuleMatches = false;
            break;
          default:
            break;
        }

        return checkRuleMatches;
      }
      catch (Exception ex)
      {
        safeTraceStatic("OMR_GroupZone_Validation(GroupZone)", "exception occurs\r\n" + ex.ToString());
        return false;
      }
    }

    /// <summary>
    /// For each group zone on the page whose ImageIndex equals imageIndexPageType, saves every
    /// single zone's crop as a reference TIFF, stores the path in the zone, and writes the group
    /// back into the CID region of the same name. Other groups are left untouched.
    /// </summary>
    public static void SafeImageRectForSingleZones(CID cid, string pageName, Image imageComplete, string projectRootFolder, int imageIndexPageType)
    {
      try
      {
        GroupZone wxd_GroupZone;
        GroupZoneList groupZoneList = CID_Helper.CID_Helper.GetGroupZoneListFromPageRegions(cid, pageName);
        if (groupZoneList == null)
          return;


        for (int i = 0; i < groupZoneList.Count; i++)
        {
          wxd_GroupZone = groupZoneList[i];

          SingleZoneList singleZoneList = wxd_GroupZone.SingleZoneList;
          int imageIndex = wxd_GroupZone.ImageIndex;

          if (imageIndex == imageIndexPageType)
          {
            IRegion region = cid.Pages[pageName].Regions[wxd_GroupZone.Name];

            // safe ImageRect
            for (var j = 0; j < singleZoneList.Count; j++)
            {
              SingleZone wxd_SingleZone = singleZoneList[j];
              wxd_SingleZone.ReferenceImagePath = SafeImageRect(wxd_SingleZone, imageComplete, projectRootFolder, pageName, imageIndex);
              // A failed save throws, which ends the whole loop: groups already written back stay
              // updated, and later groups are skipped.
              if (wxd_SingleZone.ReferenceImagePath == null)
                throw new Exception("Function SafeImageRect returned null in function SafeImageRectForSingleZones");
            }

            CID_Helper.CID_Helper.UpdateGroupZoneInCustomNode(region, wxd_GroupZone);
          }
        }
      }
      catch (Exception ex)
      {
        safeTraceStatic("SafeImageRectForSingleZones(CID, string, Image, string, int)", "exception occurs\r\n" + ex.ToString());
      }
    }
    #endregion

    #region private functions
    /// <summary>
    /// Zones set to FitToBlackPixel that have a reference image (passed in or on disk) are cropped,
    /// shrunk, layered with the resized reference and counted on the layered image. All others are
    /// counted on the plain crop. Count n sets IsChecked: min &lt;= n &lt;= max is Checked, n &lt;
    /// min is NotChecked, n &gt; max is Canceled. For example, with min 50 and max 400, counts 30,
    /// 200 and 500 give those three states.
    /// </summary>
    private static SingleZone ProcessSingleZone(SingleZone singleZone, Image imageComplete, Image referenceImage, ScalingOffsetParameters parameters)
    {
      Image layerdImage = new Image();
      Image imageRect = new Image();
      ImageBin pixelBin_LayerdImage = new ImageBin();
      ImageBin pixelBin_ImageRect = new ImageBin();

      try
      {
        int imageBlackPixel;

        if (singleZone.BoundingBoxBehaviour == SingleZone.BoxBehaviour.FitToBlackPixel && (referenceImage != null || File.Exists(singleZone.ReferenceImagePath)))
        {
          // A caller-supplied image overrides every zone's own ReferenceImagePath; the file is
          // read only when none was passed.
          if (referenceImage == null)
          {
            referenceImage = new Image();
            referenceImage.ReadFromFile(singleZone.ReferenceImagePath);
          }

          int maxBlackPixel = singleZone.ThresholdMaxPixel;
          int minBlackPixel = singleZone.ThresholdMinPixel;
          bool noiseReduction = singleZone.PerformNoiseRemoval;
          bool shrinkToBack = singleZone.BoundingBoxBehaviour == SingleZone.BoxBehaviour.FitToBlackPixel;

          // Croping the rectangle from the image and performing noise correction and ShrinkToBoundaries.
          imageRect = GetImageRect(singleZone.BoundingBox, imageComplete, noiseReduction, shrinkToBack);
          if (imageRect == null)
            return null;

          // Resizing the reference Image
          referenceImage = ImageProcessing.ResizeReferenceImage(referenceImage, parameters);
          // The resized image goes only into the local parameter, so the caller's variable still
          // holds the image it passed for the next zone.
          if (referenceImage == null)
            return null;

          // Layering both images
          layerdImage = ImageProcessing.LayerImagesMain(referenceImage, imageRect);
          if (layerdImage == null)
            return null;

          // Identify isCheckedState
          ImageBin layerdBin = layerdImage.CreateSharedImageBin();
          imageBlackPixel = layerdBin.BlackPixelCount;

          // With the constructor defaults of 0 and 0, only a layered image without black pixels is
          // Checked, and any black pixel makes the zone Canceled.
          if ((minBlackPixel <= imageBlackPixel) && (imageBlackPixel <= maxBlackPixel))
          {
            singleZone.IsChecked = SingleZone.EvaluationState.Checked;
          }
          else if (imageBlackPixel < minBlackPixel)
          {
            singleZone.IsChecked = SingleZone.EvaluationState.NotChecked;
          }
          else if (maxBlackPixel < imageBlackPixel)
          {
            singleZone.IsChecked = SingleZone.EvaluationState.Canceled;
          }
        }
        else
        {
          // Taken for OriginalSize zones and for FitToBlackPixel zones lacking any reference
          // image; these are never shrunk here.
          int maxBlackPixel = singleZone.ThresholdMaxPixel;
          int minBlackPixel = singleZone.ThresholdMinPixel;
          bool noiseReduction = singleZone.PerformNoiseRemoval;
          bool shrinkToBack = false;

          // Croping the rectangle from the image and performing noise correction and ShrinkToBoundaries.
          imageRect = GetImageRect(singleZone.BoundingBox, imageComplete, noiseReduction, shrinkToBack);
          if (imageRect == null)
            return null;

          // Identify isCheckedState
          pixelBin_ImageRect = imageRect.CreateSharedImageBin();

          imageBlackPixel = pixelBin_ImageRect.BlackPixelCount;

          // The three branches cover every count, so IsChecked is always overwritten, even when
          // the minimum exceeds the maximum.
          if ((minBlackPixel <= imageBlackPixel) && (imageBlackPixel <= maxBlackPixel))
          {
            singleZone.IsChecked = SingleZone.EvaluationState.Checked;
          }
          else if (imageBlackPixel < minBlackPixel)
          {
            singleZone.IsChecked = SingleZone.EvaluationState.NotChecked;
          }
          else if (maxBlackPixel < imageBlackPixel)
          {
            singleZone.IsChecked = SingleZone.EvaluationState.Canceled;
          }
        }
        return singleZone;
      }
      catch (Exception ex)
      {
        safeTraceStatic("ProcessSingleZone(SingleZone, Image, Image, ScalingOffsetParameters)", "exception occurs\r\n" + ex.ToString());
        return null;
      }
    }
    /// <summary>
    /// Crops the rectangle from the 'imageComplete' that is store in the parameter 'singlezone.BoundingBox', from that rectangle it performs a noiseRemoval and shrinkToBoundaries corr. to the settings made for OMR. This image will be saved in a subdir of the project folder as 'referenceImage'.
    /// </summary>
    private static string SafeImageRect(SingleZone singleZone, Image imageComplete, string projectRootFolder, string pageName, int imageIndex)
    {
      // Crops the zone as evaluation does and writes it below projectRootFolder in Images,
      // ReferenceImages, the page name, ImageIndex_ plus the index, and the group zone name, as
      // the zone name with .tif. It creates missing folders and returns that path. A null crop
      // makes the write throw, so null is returned.
      Image imageRect = new Image();
      string dirPath = null;

      try
      {
        // Crop Rect from bounding Box
        bool noiseReduction = singleZone.PerformNoiseRemoval;
        bool shrinkToBlackPixelBounds = singleZone.BoundingBoxBehaviour == SingleZone.BoxBehaviour.FitToBlackPixel;

        imageRect = GetImageRect(singleZone.BoundingBox, imageComplete, noiseReduction, shrinkToBlackPixelBounds);

        // build image path corr. to groupZone.name and singleZone.name -> File name: GroupZoneName_SingleZoneName
        dirPath = FilePathHelper.CombinePaths(new string[] { projectRootFolder, "Images", "ReferenceImages", pageName, "ImageIndex_" + imageIndex.ToString(), singleZone.GroupZoneName, singleZone.Name + ".tif" });

        // Check if Dir exists, create if not
        if (!Directory.Exists(Path.GetDirectoryName(dirPath)))
          Directory.CreateDirectory(Path.GetDirectoryName(dirPath));

        // Save imageRect to built Path as Tiff.
        imageRect.WriteToTiffFile(dirPath, new TiffParams());

        return dirPath;
      }
      catch (Exception ex)
      {
        safeTraceStatic("SafeImageRect(SingleZone, Image, string, string, int)", "exception occurs\r\n" + ex.ToString());
        return null;
      }
    }

    /// <summary>
    /// Applies the same test as OMR_GroupZone_Validation to a count the caller already took, and
    /// records it in CheckRuleResult. On failure every Checked zone becomes Denied, so the group no
    /// longer holds a zone in state Checked. NotChecked and Canceled zones keep their state.
    /// </summary>
    private static void ValidateGroupZone(ref GroupZone groupZone, int nSingleZonesMarked)
    {
      bool checkRuleMatches = true;
      SingleZone wxd_SingleZone = new SingleZone();

      try
      {
        switch (groupZone.CheckRule)
        {
          case GroupZone.CheckRules.Exact:
            if (nSingleZonesMarked != groupZone.NumberOfChecks)
              checkRuleMatches = false;
            break;
          case GroupZone.CheckRules.UpTo:
            if (nSingleZonesMarked > groupZone.NumberOfChecks)
              checkRuleMatches = false;
            break;
          case GroupZone.CheckRules.AtLeast:
            if (nSingleZonesMarked < groupZone.NumberOfChecks)
              checkRuleMatches = false;
            break;
          default:
            break;
        }

        // If the CheckRule is not validated, the single zones evaluation value will be set 'Denied'
        if (checkRuleMatches)
        {
          groupZone.CheckRuleResult = GroupZone.CheckRuleResults.Correct;
        }
        else
        {
          groupZone.CheckRuleResult = GroupZone.CheckRuleResults.False;

          for (int i = 0; i < groupZone.SingleZoneList.Count; i++)
          {
            wxd_SingleZone = groupZone.SingleZoneList[i];
            if (wxd_SingleZone.IsChecked == SingleZone.EvaluationState.Checked)
              wxd_SingleZone.IsChecked = SingleZone.EvaluationState.Denied;
          }
        }
      }
      catch (Exception ex)
      {
        safeTraceStatic("ValidateGroupZone(ref GroupZone, int)", "exception occurs\r\n" + ex.ToString());
      }
    }
    #endregion

  }
}
