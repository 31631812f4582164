/*
 * Turns raw 8-bit pixel buffers into Image objects and runs two OMR operations for an IPSCheckBox:
 * cropping and saving a reference image of its zone, and evaluating whether it is ticked. Each
 * buffer overload validates and converts its input through CreateImageFromBuffer and then calls
 * the matching Image overload. The evaluation overloads run OMR_Helper on the checkbox's group
 * zone and copy the result back onto it, so IPSCheckBox.EvaluationState reports it afterwards.
 * Every public method catches exceptions, traces them and returns null or EvaluationStates.None.
 */
using BRAROZO.X4D.Design2.OMR;
using BRAROZO.X4D.Imaging;
using BRAROZO.X4D.LineDetection;
using System;
using System.Diagnostics;

namespace BRAROZO.ALRITO.Design2.IPS
{
    /// <summary>
    /// Holds no fields, so one instance can serve any number of checkboxes.
    /// </summary>
    public class IPSCheckBoxDesign
    {
        #region Helper
        /// <summary>
        /// Same trace format as in IPSCheckBox, but with this class's name in the prefix.
        /// </summary>
        private void safeTrace(string source, string message)
        {
            Trace.WriteLine("----- "
                + "BRAROZO.ALRITO.Design2.IPSCheckBoxDesign" + "::"
                + "IPSCheckBoxDesign" + ": "
                + source + ": "
                + message + Environment.NewLine);
        }
        #endregion Helper

        public IPSCheckBoxDesign()
        {

        }

        /// <summary>
        /// The buffer is read as 8 bits per pixel with the given width and height; a rejected
        /// buffer makes CreateImageFromBuffer return null, and that null image is passed to the
        /// Image overload.
        /// </summary>
        public byte[] CreateReferenceImage(
            IPSCheckBox checkBox,
            string referenceImagePath,
            byte[] imageBuffer,
            int width, int height,
            int horizontalResolution,
            int verticalResolution)
        {
            byte[] vipBuffer;
            Image image = new Image();
            try
            {
                image = CreateImageFromBuffer(
                    imageBuffer,
                    width, height,
                    horizontalResolution, verticalResolution);

                vipBuffer = CreateReferenceImage(checkBox, referenceImagePath, image);
            }
            catch (Exception ex)
            {
                safeTrace("CreateReferenceImage(IPSCheckBox, string, byte[], int, int, int, int)", "exception occurs\r\n"+ ex.ToString());
                return null;
            }
            return vipBuffer;
        }
        /// <summary>
        /// Crops the first single zone's bounding box out of completeImage, applying the zone's
        /// noise removal and fit-to-black settings.
        /// </summary>
        public byte[] CreateReferenceImage(IPSCheckBox checkBox, string referenceImagePath, Image completeImage)
        {
            Image singleZoneImage = new Image();
            try
            {
                SingleZone singleZone = checkBox.GetGroupZone().SingleZoneList[0];

                bool doNoiseSuppression = singleZone.PerformNoiseRemoval;
                bool fitBoundingBoxToInnerBlackPart = singleZone.BoundingBoxBehaviour == SingleZone.BoxBehaviour.FitToBlackPixel;

                singleZoneImage = OMR_Helper.GetImageRect(
                    singleZone.BoundingBox,
                    completeImage, doNoiseSuppression,
                    fitBoundingBoxToInnerBlackPart);
                // Only FitToBlackPixel zones get a reference image; for OriginalSize the crop is
                // discarded and null is returned, with no file written and the zone's path
                // unchanged.
                if (fitBoundingBoxToInnerBlackPart == false)
                {
                    Trace.WriteLine("CheckBox '" + checkBox.Name + "' doesn't need a reference image because the bounding box behaviour is set to "
                        + singleZone.BoundingBoxBehaviour.ToString() + ". No image has been created.");
                    return null;
                }
                // The TIFF is written before the path is recorded, so a failed write leaves
                // ReferenceImagePath as it was; the bytes returned are the crop as 8-bit pixels.
                singleZoneImage.WriteToTiffFile(referenceImagePath, new TiffParams());
                singleZone.ReferenceImagePath = referenceImagePath;
                return singleZoneImage.GetPixelArray(PixelArrayFormat.Format8BppPixels);
            }
            catch (Exception ex)
            {
                safeTrace("CreateReferenceImage(IPSCheckBox, string, Image)", "exception occurs\r\n" + ex.ToString());
                return null;
            }
        }
        /// <summary>
        /// EvaluationStates.None is returned both for a real None result and for any failure, so
        /// the return value alone cannot tell the two apart.
        /// </summary>
        public IPSCheckBox.EvaluationStates EvaluateCheckbox(
            IPSCheckBox checkBox, byte[] imageBuffer, int width, int height, int horizontalResolution, int verticalResolution)
        {
            Image image = new Image();
            IPSCheckBox.EvaluationStates eState = IPSCheckBox.EvaluationStates.None;
            try
            {
                image = CreateImageFromBuffer(
                    imageBuffer,
                    width, height,
                    horizontalResolution, verticalResolution);

                eState = EvaluateCheckbox(checkBox, image);
            }
            catch (Exception ex)
            {
                safeTrace("EvaluateCheckbox(IPSCheckBox, byte[], int, int, int, int)", "exception occurs\r\n" + ex.ToString());
                return IPSCheckBox.EvaluationStates.None;
            }
            return eState;
        }
        public IPSCheckBox.EvaluationStates EvaluateCheckbox(IPSCheckBox checkBox, Image completeImage)
        {
            GroupZone gZone;
            IPSCheckBox.EvaluationStates eState = IPSCheckBox.EvaluationStates.None;
            try
            {
                // OMR_Helper evaluates the checkbox's group zone against the page image and
                // returns a group zone holding the result.
                gZone = OMR_Helper.OMR_GroupZone_Evaluation(checkBox.GetGroupZone(), completeImage);

                SingleZone singleZone = gZone.SingleZoneList[0];
                GroupZone currentGZone = checkBox.GetGroupZone();
                // Writing the rule result and IsChecked back onto the checkbox's own group zone
                // makes IPSCheckBox.EvaluationState report this run; only the first single zone is
                // copied, matching the one-zone layout IPSCheckBox builds.
                currentGZone.CheckRuleResult = gZone.CheckRuleResult;
                currentGZone.SingleZoneList[0].IsChecked = singleZone.IsChecked;

                // Same mapping as IPSCheckBox.EvaluationState; an unlisted state leaves None.
                SingleZone.EvaluationState eSZState = singleZone.IsChecked;
                if (eSZState == SingleZone.EvaluationState.Canceled)
                {
                    eState = IPSCheckBox.EvaluationStates.Canceled;
                }
                else if (eSZState == SingleZone.EvaluationState.Checked)
                {
                    eState = IPSCheckBox.EvaluationStates.Checked;
                }
                else if (eSZState == SingleZone.EvaluationState.Denied)
                {
                    eState = IPSCheckBox.EvaluationStates.Denied;
                }
                else if (eSZState == SingleZone.EvaluationState.None)
                {
                    eState = IPSCheckBox.EvaluationStates.None;
                }
                else if (eSZState == SingleZone.EvaluationState.NotChecked)
                {
                    eState = IPSCheckBox.EvaluationStates.NotChecked;
                }
            }
            catch (Exception ex)
            {
                safeTrace("EvaluateCheckbox(IPSCheckBox, Image)", "exception occurs\r\n" + ex.ToString());
                return IPSCheckBox.EvaluationStates.None;
            }
            return eState;
        }
        /// <summary>
        /// Both buffers go through the same validation; if either is rejected, the resulting null
        /// image is passed on.
        /// </summary>
        public IPSCheckBox.EvaluationStates EvaluateCheckbox(
            IPSCheckBox checkBox, byte[] imageBuffer, int width, int height, int horizontalResolution, int verticalResolution,
            byte[] refImageBuffer, int refWidth, int refHeight, int refHorizontalResolution, int refVerticalResolution
            )
        {
            Image image = new Image();
            Image refImage = new Image();
            IPSCheckBox.EvaluationStates eState = IPSCheckBox.EvaluationStates.None;
            try
            {
                image = CreateImageFromBuffer(
                    imageBuffer,
                    width, height,
                    horizontalResolution, verticalResolution);

                refImage = CreateImageFromBuffer(
                    refImageBuffer,
                    refWidth, refHeight,
                    refHorizontalResolution, refVerticalResolution);

                eState = EvaluateCheckbox(checkBox, image, refImage);
            }
            catch (Exception ex)
            {
                safeTrace("EvaluateCheckbox(IPSCheckBox, byte[], int, int, int, int, byte[], int, int, int, int)", "exception occurs\r\n" + ex.ToString());
                return IPSCheckBox.EvaluationStates.None;
            }
            return eState;
        }
        /// <summary>
        /// Like the one-image overload, but OMR_Helper also receives the reference image, such as
        /// one written by CreateReferenceImage.
        /// </summary>
        public IPSCheckBox.EvaluationStates EvaluateCheckbox(IPSCheckBox checkBox, Image completeImage, Image referenceImage)
        {
            GroupZone gZone;
            IPSCheckBox.EvaluationStates eState = IPSCheckBox.EvaluationStates.None;
            try
            {

                gZone = OMR_Helper.OMR_GroupZone_Evaluation(checkBox.GetGroupZone(), completeImage, referenceImage);

                SingleZone singleZone = gZone.SingleZoneList[0];
                GroupZone currentGZone = checkBox.GetGroupZone();
                currentGZone.CheckRuleResult = gZone.CheckRuleResult;
                currentGZone.SingleZoneList[0].IsChecked = singleZone.IsChecked;
                SingleZone.EvaluationState eSZState = singleZone.IsChecked;
                if (eSZState == SingleZone.EvaluationState.Canceled)
                {
                    eState = IPSCheckBox.EvaluationStates.Canceled;
                }
                else if (eSZState == SingleZone.EvaluationState.Checked)
                {
                    eState = IPSCheckBox.EvaluationStates.Checked;
                }
                else if (eSZState == SingleZone.EvaluationState.Denied)
                {
                    eState = IPSCheckBox.EvaluationStates.Denied;
                }
                else if (eSZState == SingleZone.EvaluationState.None)
                {
                    eState = IPSCheckBox.EvaluationStates.None;
                }
                else if (eSZState == SingleZone.EvaluationState.NotChecked)
                {
                    eState = IPSCheckBox.EvaluationStates.NotChecked;
                }
            }
            catch (Exception ex)
            {
                safeTrace("EvaluateCheckbox(IPSCheckBox, Image, Image)", "exception occurs\r\n" + ex.ToString());
                return IPSCheckBox.EvaluationStates.None;
            }
            return eState;
        }
        /// <summary>
        /// Checks that the buffer is present and that all four sizes are positive before loading
        /// the pixels as 8 bits per pixel; e.g. height 0 traces "height is &lt;= 0" and returns
        /// null without throwing.
        /// </summary>
        private Image CreateImageFromBuffer(byte[] imageBuffer, int width, int height, int horizontalResolution, int verticalResolution)
        {
            Image image = new Image();
            try
            {
                if (imageBuffer == null)
                {
                    safeTrace("CreateImageFromBuffer(byte[], int, int, int, int)", "exception occurs\r\nimageBuffer is null");
                    return null;
                }
                if (width <= 0)
                {
                    safeTrace("CreateImageFromBuffer(byte[], int, int, int, int)", "exception occurs\r\nwidth is <= 0");
                    return null;
                }
                if (height <= 0)
                {
                    safeTrace("CreateImageFromBuffer(byte[], int, int, int, int)", "exception occurs\r\nheight is <= 0");
                    return null;
                }
                if (horizontalResolution <= 0)
                {
                    safeTrace("CreateImageFromBuffer(byte[], int, int, int, int)", "exception occurs\r\nhorizontalResolution is <= 0");
                    return null;
                }
                if (verticalResolution <= 0)
                {
                    safeTrace("CreateImageFromBuffer(byte[], int, int, int, int)", "exception occurs\r\nverticalResolution is <= 0");
                    return null;
                }
                image.SetPixelArray(
                    PixelArrayFormat.Format8BppPixels,
                    imageBuffer,
                    width, height,
                    horizontalResolution, verticalResolution);
            }
            catch (Exception ex)
            {
                safeTrace("CreateImageFromBuffer(byte[], int, int, int, int)", "exception occurs\r\n" + ex.ToString());
                return null;
            }
            return image;
        }
    }
}
