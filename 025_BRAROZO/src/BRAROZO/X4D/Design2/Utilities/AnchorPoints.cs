using BRAROZO.X4D.Imaging;
using BRAROZO.X4D.LineDetection;
using System;
using System.Diagnostics;
using System.Linq;
using System.Windows;


namespace BRAROZO.X4D.Design2.Utilities
{
	/// <summary>
	/// Can be used to create and modifiy anchorpoints on an image.
	/// </summary>
	public partial class AnchorPoints
	{

		#region Trace

		/// <summary>
		/// Logs information about a source.
		/// </summary>
		/// <param name="source">A string containing the method or property source.</param>
		/// <param name="message">A string containing the message to log.</param>
		private static void safeTrace(string source, string message)
		{
			Trace.WriteLine("----- BRAROZO.X4D.Design2.Utilities::" + "AnchorPoints: " + source + ": " + message + System.Environment.NewLine);
		}

		#endregion


		#region methods

		/// <summary>
		/// Creates AnchorPoints for a prepared image.
		/// </summary>
		/// <param name="imagePreprocessed">The prepared image.</param>
		/// <returns>A list with line connections, or null if there is an error.</returns>
		public static AnchorPointList CreateAnchorPoints(Image imagePreprocessed)
		{
			// The detector is set up inside the try so that any failure, including a bad image, is
			// logged and turned into a null result instead of reaching the caller.
			AnchorPointDetection anchorpointdetection = new AnchorPointDetection();
			AnchorPointList anchorpointlist;
			try
			{
				LineDetectionParameters searchparameters = new LineDetectionParameters();
				// The unscaled DISPLAY_LINE_LENGTH is passed here; FindRelevantAnchorPoints later
				// rescales it to the image resolution.
				searchparameters.AnchorLineLength = Parameters.DISPLAY_LINE_LENGTH;
				searchparameters.LineOffset = Parameters.LINE_OFFSET;
				searchparameters.MaxLineThickness = Parameters.MAX_LINE_THICKNESS;
				searchparameters.MinAnchorDistanceToImageBoundary = Parameters.MIN_ANCHOR_DISTANCE_TO_IMAGE_BOUNDARY;
				searchparameters.MinLineLength = Parameters.MIN_LINE_LENGTH;
				// Both directions are searched because every anchor type is made of one horizontal
				// and one vertical line.
				searchparameters.SearchHorizontalLines = true;
				searchparameters.SearchVerticalLines = true;

				anchorpointlist = anchorpointdetection.SearchAnchorPoints(imagePreprocessed, searchparameters);
			}
			catch (Exception ex)
			{
				safeTrace("CreateAnchorPoints(Image)", "exception occurs" + "\r\n" + ex.ToString());
				return null;
			}
			return anchorpointlist;
		}

		/// <summary>
		/// Creates a list combinations with connected anchorpoints.
		/// </summary>
		/// <param name="anchorpointlist">The list with anchorpoints.</param>
		/// <param name="dpiX">The horiontal resolution of the image.</param>
		/// <param name="dpiY">The vertical resolution of the image.</param>
		/// <returns>The list with combinations containing connected anchorpoints, or null if there is an error.</returns>
		public static AnchorPointCombinationList CreateCombinationsAnchorPoints(AnchorPointList anchorpointlist, int dpiX, int dpiY)
		{
			AnchorPointCombinationList anchorPointCombinations = new AnchorPointCombinationList();

			try
			{
				double widthFactor;
				double heightFactor;
				// Parameters are expressed for a 300 dpi grid. Each axis factor is dpi / 300, so
				// 600 dpi gives 2.0 and 150 dpi gives 1.0 / 2.0 = 0.5.
				double virGridPixel = 300;

				// dpiX is an int divided by a double, so the result is fractional. A resolution of
				// 0 gives a factor of 0, and this method does not reject it the way the other
				// entry points do.
				widthFactor = dpiX / virGridPixel;
				heightFactor = dpiY / virGridPixel;

				// The distance is the mean of both axis scalings, rounded to a whole pixel. With a
				// constant of 10 at 600 x 300 dpi the result is (20 + 10) / 2 = 15.
				double distCombination = (int)Math.Round(((Parameters.MIN_DIST_COMBINATION * widthFactor) + (Parameters.MIN_DIST_COMBINATION * heightFactor)) / 2.0);
				double thresholdOffset = (int)Math.Round(((Parameters.THRESHOLD_OFFSET * widthFactor) + (Parameters.THRESHOLD_OFFSET * heightFactor)) / 2.0);

				// This method returns null only when an exception reaches this catch. An empty
				// input yields whatever SearchConnectedAnchorPointReferences returns.
				anchorPointCombinations = SearchConnectedAnchorPointReferences(anchorpointlist, distCombination, thresholdOffset);
			}
			catch (Exception ex)
			{
				safeTrace("CreateCombinationsAnchorPoints(AnchorPointList, int, int)", "exception occurs" + "\r\n" + ex.ToString());
				return null;
			}
			return anchorPointCombinations;
		}

		/// <summary>
		/// Creates a list with anchorpoints from given combinations.
		/// </summary>
		/// <param name="anchorPointCombinations">The list containing combinations of anchorpoints.</param>
		/// <returns>A list with anchorpoints, or null if there is an error.</returns>
		public static AnchorPointList CreateFinalAnchorPointList(AnchorPointCombinationList anchorPointCombinations)
		{
			AnchorPointList anchorPointList;
			anchorPointList = new AnchorPointList();
			try
			{
				// Points are collected in combination order, so points from the biggest shapes
				// come first in the result.
				for (int i = 0; i < anchorPointCombinations.Count; i++)
				{
					for (int u = 0; u < anchorPointCombinations[i].Count; u++)
					{
						// AnchorPoint_None entries are placeholders that keep the four corner
						// slots of a combination. They are not real marks, so they are skipped.
						if (anchorPointCombinations[i][u].AnchorPointType != AnchorPointDetection.AnchorPointType.AnchorPoint_None)
						{
							// Equality is by value (see IsEqual), so the same mark shared by
							// several combinations is added once. The check scans the whole result
							// each time, so the cost is quadratic in the number of points.
							if (!IsAnchorPointPartOfList(anchorPointCombinations[i][u], anchorPointList)) // no duplicate entries
							{
								anchorPointList.Add(anchorPointCombinations[i][u]);
							}
						}
					}
				}
			}
			catch (Exception ex)
			{
				safeTrace("CreateFinalAnchorPointList(AnchorPointCombinationList)", "exception occurs" + "\r\n" + ex.ToString());
				return null;
			}
			return anchorPointList;
		}

		/// <summary>
		/// Creates scale and offset parameters between two anchorpoint lists, by searching the biggest triangles or rectangles.
		/// </summary>
		/// <param name="anchorPointCombinationList_reference">The reference list of anchorpoint.</param>
		/// <param name="anchorPointCombinationList_compare">The anchorpoint list that should be compared to the reference list.</param>
		/// <returns>The parameters how scale and offset an anchorpoint list to reach the same measures as reference anchorpoint list,
		/// or null if there is an error.</returns>
		public static ScalingOffsetParameters DetermineParametersAnchorpoints(AnchorPointCombinationList anchorPointCombinationList_reference, AnchorPointCombinationList anchorPointCombinationList_compare, int dpiX_reference, int dpiY_reference, int dpiX_compare, int dpiY_compare)
		{
			try
			{
				// Both resolutions are divisors in the zoom factors below, so zero or negative
				// values are rejected before any division. Throwing here sends control to the
				// catch, and the method returns null.
				if (dpiX_reference <= 0 || dpiY_reference <= 0)
				{
					throw new Exception("The reference image resolution is <= 0.");
				}
				if (dpiX_compare <= 0 || dpiY_compare <= 0)
				{
					throw new Exception("The compared image resolution is <= 0.");
				}
				// Having nothing to compare is not an error. It returns default parameters, so
				// callers can tell "no match" from null, which means a failure.
				if (anchorPointCombinationList_reference.Count <= 0 || anchorPointCombinationList_compare.Count <= 0)
				{
					return new ScalingOffsetParameters();
				}

				int[] indizes = new int[2];

				// A null result means the search failed. A -1 in either slot means no matching
				// shape was found, and that is treated like the empty case.
				indizes = FindBiggestMatchingTriangleOrBox(anchorPointCombinationList_reference, anchorPointCombinationList_compare);
				if (indizes == null)
				{
					return null;
				}
				int indizes_reference = indizes[0];
				int indizes_compare = indizes[1];
				if (indizes_reference == -1 || indizes_compare == -1)
				{
					return new ScalingOffsetParameters();
				}

				double zoomFactorX;
				double zoomFactorY;
				double scaleWidthFactor;
				double scaleHeightFactor;

				// The zoom factor brings the compared image to the reference resolution. Reference
				// 300 dpi against compared 600 dpi gives 0.5.
				zoomFactorX = (double)dpiX_reference / (double)dpiX_compare;
				zoomFactorY = (double)dpiY_reference / (double)dpiY_compare;

				// An empty rectangle means the combination yields no usable bounding box. It would
				// also make the Width and Height below zero, so it is treated as a failure.
				Int32Rect box_reference = GeometryAndMath.GetRect(anchorPointCombinationList_reference[indizes_reference]);
				if (box_reference == Int32Rect.Empty)
				{
					return null;
				}

				Int32Rect box_compare = GeometryAndMath.GetRect(anchorPointCombinationList_compare[indizes_compare]);
				if (box_compare == Int32Rect.Empty)
				{
					return null;
				}

				// Scale is measured after zooming, so it only covers size differences not
				// explained by dpi. Example: compared width 2000 at zoom 0.5 is 1000, the
				// reference width is 1100, so the scale is 1.1.
				scaleWidthFactor = box_reference.Width / (box_compare.Width * zoomFactorX);
				scaleHeightFactor = box_reference.Height / (box_compare.Height * zoomFactorY);

				int offset_left;
				int offset_top;

				// The offset is where the compared box's corner lands after zoom and scale, minus
				// the reference corner. Continuing the example: 200 * 0.5 * 1.1 = 110, minus a
				// reference X of 100, gives an offset of 10.
				offset_left = (int)Math.Round(((box_compare.X * zoomFactorX) * scaleWidthFactor) - box_reference.X);
				offset_top = (int)Math.Round(((box_compare.Y * zoomFactorY) * scaleHeightFactor) - box_reference.Y);

				return new ScalingOffsetParameters(zoomFactorX, zoomFactorY, scaleWidthFactor, scaleHeightFactor, offset_left, offset_top);
			}
			catch (Exception ex)
			{
				safeTrace("DetermineParametersAnchorpoints(AnchorPointCombinationList, AnchorPointCombinationList, int, int, int, int)", "exception occurs" + "\r\n" + ex.ToString());
				return null;
			}
		}

		/// <summary>
		/// Searches a list of relevant anchorpoints.
		/// It combines similar ones, deletes overlapping ones, and deletes anchorpoints that are to small by determining partners for each one.
		/// </summary>
		/// <param name="anchorPointList">The starting list containing anchorpoints.</param>
		/// <param name="dpiX">The horizontal resolution of the image.</param>
		/// <param name="dpiY">The vertical resolution of the image.</param>
		/// <returns>The list containing relevant anchorpoints, or null if there is an error.</returns>
		public static AnchorPointList FindRelevantAnchorPoints(AnchorPointList anchorPointList, int dpiX, int dpiY)
		{
			AnchorPointList resultlist = new AnchorPointList();
			try
			{
				// Rejected before computing the axis factors. Throwing leads to the catch, so the
				// caller gets null.
				if (dpiX <= 0 || dpiY <= 0)
				{
					throw new Exception("The image resolution is <= 0.");
				}
				double widthFactor;
				double heightFactor;
				double virGridPixel = 300;

				widthFactor = dpiX / virGridPixel;
				heightFactor = dpiY / virGridPixel;

				double thresholdOffset;
				// Rounded to whole pixels but kept as a double, because the coordinate checks
				// compare it with differences of ints.
				thresholdOffset = (Parameters.THRESHOLD_OFFSET * widthFactor + Parameters.THRESHOLD_OFFSET * heightFactor) / 2.0;
				thresholdOffset = (int)Math.Round(thresholdOffset);

				double distCombination;
				distCombination = (Parameters.THRESHOLD_DIST_COMBINATION * widthFactor + Parameters.THRESHOLD_DIST_COMBINATION * heightFactor) / 2.0;
				distCombination = (int)Math.Round(distCombination);

				int displayLineLength;
				// The display line length is scaled the same way as the thresholds, so marks are
				// trimmed to a length that matches the image resolution.
				displayLineLength = (int)Math.Round((Parameters.DISPLAY_LINE_LENGTH * widthFactor + Parameters.DISPLAY_LINE_LENGTH * heightFactor) / 2.0);

				// All three steps work on the result of Copy and pass it by ref. They run in this
				// order, and each step works on the list the previous one left.
				resultlist = anchorPointList.Copy();
				// combine similar anchorpoints
				FindRelevantAnchorPoints_Combine_AnchorPoints(ref resultlist, distCombination, displayLineLength);
				// delete overlapping anchorpoints
				FindRelevantAnchorPoints_Delete_Overlapping_AnchorPoints(ref resultlist);
				// check if each anchorpoint has partner
				FindRelevantAnchorPoints_Check_AnchorPoint_Have_Partner(ref resultlist, thresholdOffset);
			}
			catch (Exception ex)
			{
				safeTrace("FindRelevantAnchorPoints(AnchorPointList, int, int)", "exception occurs" + "\r\n" + ex.ToString());
				return null;
			}

			return resultlist;
		}

		/// <summary>
		/// Checks if a list with anchorpoints is part of a combination list.
		/// </summary>
		/// <param name="anchorpointList">The list with anchorpoints.</param>
		/// <param name="resultlist">The combination list that is check if it contains all anchorpoints.</param>
		/// <returns>true, if the resultlist contains all anchorpoints, otherwise false.</returns>
		public static bool IsAnchorPointListPartOfCombination(AnchorPointList anchorpointList, AnchorPointCombinationList resultlist)
		{
			try
			{
				int counter;

				// The counter restarts for each combination, so all of the given points must be
				// found within a single combination.
				for (int i = 0; i < resultlist.Count; i++)
				{
					counter = 0;
					for (int u = 0; u < resultlist[i].Count; u++)
					{
						for (int a = 0; a < anchorpointList.Count; a++)
						{
							// Only the first match per point is counted, and then the search moves
							// on to the next entry of the combination.
							if (IsEqual(resultlist[i][u], anchorpointList[a]))
							{
								counter++;
								break;
							}
						}
						// An empty point list never counts as contained. Without the Count > 0
						// guard, a counter of 0 would match it immediately.
						if (anchorpointList.Count > 0 && anchorpointList.Count == counter)
						{
							return true;
						}
					}
				}
			}
			catch (Exception ex)
			{
				safeTrace("IsAnchorPointListPartOfCombination(AnchorPointList, AnchorPointCombinationList)", "exception occurs" + "\r\n" + ex.ToString());
				return false;

			}
			return false;
		}

		/// <summary>
		/// Checks if an anchorpoint is part of a combination list.
		/// </summary>
		/// <param name="anchorpoint">The anchorpoint that is relevant.</param>
		/// <param name="list">The list that may contain the anchorpoint.</param>
		/// <returns>true, if the list contains the anchorpoint, otherwise false.</returns>
		public static bool IsAnchorPointPartOfList(ConnectedLines anchorpoint, AnchorPointCombinationList list)
		{
			try
			{
				for (int i = 0; i < list.Count; i++)
				{
					for (int u = 0; u < list[i].Count; u++)
					{
						if (IsEqual(list[i][u], anchorpoint))
						{
							return true;
						}
					}
				}
			}
			catch (Exception ex)
			{
				safeTrace("IsAnchorPointPartOfList(ConnectedLines, AnchorPointCombinationList)", "exception occurs" + "\r\n" + ex.ToString());
				return false;
			}
			return false;
		}

		/// <summary>
		/// Checks if an anchorpoint is part of a list.
		/// </summary>
		/// <param name="anchorpoint">The anchorpoint that is relevant.</param>
		/// <param name="list">The list that may contain the anchorpoint.</param>
		/// <returns>true, if the list contains the anchorpoint, otherwise false.</returns>
		public static bool IsAnchorPointPartOfList(ConnectedLines anchorpoint, AnchorPointList list)
		{
			try
			{
				for (int i = 0; i < list.Count; i++)
				{
					if (IsEqual(list[i], anchorpoint))
					{
						return true;
					}
				}
			}
			catch (Exception ex)
			{
				safeTrace("IsAnchorPointPartOfList(ConnectedLines, AnchorPointList)", "exception occurs" + "\r\n" + ex.ToString());
				return false;
			}
			return false;
		}

		/// <summary>
		/// Checks if an anchorpoint is equal to another anchorpoint.
		/// </summary>
		/// <param name="anchorPoint1">The first anchorpoint.</param>
		/// <param name="anchorPoint2">The second anchorpoint to compare.</param>
		/// <returns>true, if the anchorpoints are equal, otherwise false.</returns>
		public static bool IsEqual(ConnectedLines anchorPoint1, ConnectedLines anchorPoint2)
		{
			try
			{
				// Two points are equal only when type and both line rectangles and directions
				// agree exactly, with no tolerance. Separate objects with identical geometry are
				// equal.
				if (anchorPoint1.HorizontalLine.Direction == anchorPoint2.HorizontalLine.Direction &&
					anchorPoint1.HorizontalLine.Height == anchorPoint2.HorizontalLine.Height &&
					anchorPoint1.HorizontalLine.Width == anchorPoint2.HorizontalLine.Width &&
					anchorPoint1.HorizontalLine.X == anchorPoint2.HorizontalLine.X &&
					anchorPoint1.HorizontalLine.Y == anchorPoint2.HorizontalLine.Y &&
					anchorPoint1.VerticalLine.Direction == anchorPoint2.VerticalLine.Direction &&
					anchorPoint1.VerticalLine.Height == anchorPoint2.VerticalLine.Height &&
					anchorPoint1.VerticalLine.Width == anchorPoint2.VerticalLine.Width &&
					anchorPoint1.VerticalLine.X == anchorPoint2.VerticalLine.X &&
					anchorPoint1.VerticalLine.Y == anchorPoint2.VerticalLine.Y &&
					anchorPoint1.AnchorPointType == anchorPoint2.AnchorPointType)
				{
					return true;
				}
			}
			catch (Exception ex)
			{
				safeTrace("IsEqual(ConnectedLines, ConnectedLines)", "exception occurs" + "\r\n" + ex.ToString());
				return false;
			}
			return false;
		}

		/// <summary>
		/// Add 4 corner anchorpoints to a combination list.
		/// The anchorpoints will be saved with the highest distance in the list.
		/// </summary>
		/// <param name="resultlist">The combination list to save corner anchorpoints.</param>
		/// <param name="top_left">The anchorpoint at the top left.</param>
		/// <param name="top_right">The anchorpoint at the top right.</param>
		/// <param name="bottom_left">The anchorpoint at the bottom left.</param>
		/// <param name="bottom_right">The anchorpoint at the bottom right.</param>
		/// <param name="minDistCombination">The minimum distance between two anchorpoints.</param>
		private static void AddToResultList(ref AnchorPointCombinationList resultlist,
											ConnectedLines top_left, ConnectedLines top_right,
											ConnectedLines bottom_left, ConnectedLines bottom_right,
											double minDistCombination)
		{
			AnchorPointList anchorpoint;
			anchorpoint = new AnchorPointList();
			try
			{
				// Shapes whose spread cannot be measured (-1) or is not positive are dropped
				// before any list work.
				double distance_newAnchorPoint = GeometryAndMath.GetDistanceConnectedAnchorPoints(top_left, top_right, bottom_left, bottom_right);
				if (distance_newAnchorPoint == -1)
				{
					return;
				}
				if (distance_newAnchorPoint <= 0)
				{
					return;
				}

				anchorpoint = new AnchorPointList();
				// One shared placeholder fills every missing corner, so each combination always
				// holds four entries in the order top-left, top-right, bottom-left, bottom-right.
				ConnectedLines emptyAnchorpoint = new ConnectedLines();
				emptyAnchorpoint.AnchorPointType = AnchorPointDetection.AnchorPointType.AnchorPoint_None;
				if (top_left.AnchorPointType != AnchorPointDetection.AnchorPointType.AnchorPoint_None)
				{
					anchorpoint.Add(top_left);
				}
				else
				{
					anchorpoint.Add(emptyAnchorpoint);
				}
				if (top_right.AnchorPointType != AnchorPointDetection.AnchorPointType.AnchorPoint_None)
				{
					anchorpoint.Add(top_right);
				}
				else
				{
					anchorpoint.Add(emptyAnchorpoint);
				}
				if (bottom_left.AnchorPointType != AnchorPointDetection.AnchorPointType.AnchorPoint_None)
				{
					anchorpoint.Add(bottom_left);
				}
				else
				{
					anchorpoint.Add(emptyAnchorpoint);
				}
				if (bottom_right.AnchorPointType != AnchorPointDetection.AnchorPointType.AnchorPoint_None)
				{
					anchorpoint.Add(bottom_right);
				}
				else
				{
					anchorpoint.Add(emptyAnchorpoint);
				}

				// Rejects a shape whose four entries are already all present in an existing
				// combination.
				if (IsAnchorPointListPartOfCombination(anchorpoint, resultlist)) // prevent duplicates
				{
					return;
				}

				distance_newAnchorPoint = GeometryAndMath.GetDistanceConnectedAnchorPoints(top_left, top_right, bottom_left, bottom_right);
				if (distance_newAnchorPoint == -1)
				{
					return;
				}

				// Shapes smaller than the resolution-scaled minimum are not kept.
				if (distance_newAnchorPoint < minDistCombination) // dist to cross anchorpoint must be more than given minDist
				{
					return;
				}

				bool bInsert;
				bInsert = false;

				double distance_tempAnchorPoint;
				// The list is kept sorted by descending distance. A new shape goes in front of the
				// first smaller one, so index 0 always holds the largest shape.
				for (int i = 0; i < resultlist.Count; i++)
				{
					distance_tempAnchorPoint = GeometryAndMath.GetDistanceConnectedAnchorPoints(resultlist[i]);
					if (distance_tempAnchorPoint == -1)
					{
						// If any stored combination cannot be measured, the new shape is discarded
						// instead of being placed at an uncertain position.
						return;
					}
					if(distance_newAnchorPoint > distance_tempAnchorPoint)
					{
						resultlist.Insert(i, anchorpoint);
						bInsert = true;
						break;
					}
				}

				// A shape that is not larger than any stored shape, or that is added to an empty
				// list, goes at the end.
				if(!bInsert)
				{
					resultlist.Add(anchorpoint);
				}
			}
			catch (Exception ex)
			{
				safeTrace("AddToResultList(ref AnchorPointCombinationList, ConnectedLines, ConnectedLines, ConnectedLines, ConnectedLines, double)", "exception occurs" + "\r\n" + ex.ToString());
			}
		}

		/// <summary>
		/// Changes the size of the anchorpoints horizontal and vertical line.
		/// </summary>
		/// <param name="rect_old">Old size of an anchorpoint.</param>
		/// <param name="type">The type of the anchorpoint.</param>
		/// <param name="direction">The direction of the line (horizontal or vertical).</param>
		/// <param name="displayLineLength">The new length of the anchorpoint line.</param>
		/// <returns>The new size of the anchorpoint, or new Int32Rect(0, 0, 0, 0) if there is an error.</returns>
		private static Int32Rect ChangeAnchorPointLength(Int32Rect rect_old, AnchorPointDetection.AnchorPointType type, AnchorPointDetection.LineDirections direction, int displayLineLength)
		{
			int offset;
			Int32Rect rect_return = new Int32Rect();
			try
			{
				// The method works on a copy, so the caller's rectangle is left as it was.
				rect_return = new Int32Rect(rect_old.X, rect_old.Y, rect_old.Width, rect_old.Height);
				if (direction == AnchorPointDetection.LineDirections.Horizontal)
				{
					switch (type)
					{
						// Trimming keeps the end of the line that touches the junction. Left-side
						// types keep X. Right-side types move X by the removed length. Middle
						// types move X by half, rounded toward zero: a width of 105 trimmed to 100
						// shifts X by 2.
						case AnchorPointDetection.AnchorPointType.AnchorPoint_LowerLeftCorner:
							rect_return.Width = displayLineLength;
							break;
						case AnchorPointDetection.AnchorPointType.AnchorPoint_LowerRightCorner:
							// If displayLineLength is larger than the current width, the offset is
							// negative and the line grows toward the junction side.
							offset = rect_return.Width - displayLineLength;
							rect_return.Width = displayLineLength;
							rect_return.X = rect_return.X + offset;
							break;
						case AnchorPointDetection.AnchorPointType.AnchorPoint_UpperLeftCorner:
							rect_return.Width = displayLineLength;
							break;
						case AnchorPointDetection.AnchorPointType.AnchorPoint_UpperRightCorner:
							offset = rect_return.Width - displayLineLength;
							rect_return.Width = displayLineLength;
							rect_return.X = rect_return.X + offset;
							break;
						case AnchorPointDetection.AnchorPointType.AnchorPoint_Cross:
							offset = rect_return.Width - displayLineLength;
							rect_return.Width = displayLineLength;
							rect_return.X = rect_return.X + offset / 2;
							break;
						case AnchorPointDetection.AnchorPointType.AnchorPoint_HorizontalEdge:
							offset = rect_return.Width - displayLineLength;
							rect_return.Width = displayLineLength;
							rect_return.X = rect_return.X + offset / 2;
							break;
						case AnchorPointDetection.AnchorPointType.AnchorPoint_VerticalEdge_Left:
							rect_return.Width = displayLineLength;
							break;
						case AnchorPointDetection.AnchorPointType.AnchorPoint_VerticalEdge_Right:
							offset = rect_return.Width - displayLineLength;
							rect_return.Width = displayLineLength;
							rect_return.X = rect_return.X + offset;
							break;
						case AnchorPointDetection.AnchorPointType.AnchorPoint_VerticalEdge_Middle:
							offset = rect_return.Width - displayLineLength;
							rect_return.Width = displayLineLength;
							rect_return.X = rect_return.X + offset / 2;
							break;
						default:
							break;
					}
				}
				else if (direction == AnchorPointDetection.LineDirections.Vertical)
				{
					switch (type)
					{
						case AnchorPointDetection.AnchorPointType.AnchorPoint_LowerLeftCorner:
							// Vertically, lower types keep the bottom end by moving Y down by the
							// removed length. Upper types keep Y.
							offset = rect_return.Height - displayLineLength;
							rect_return.Height = displayLineLength;
							rect_return.Y = rect_return.Y + offset;
							break;
						case AnchorPointDetection.AnchorPointType.AnchorPoint_LowerRightCorner:
							offset = rect_return.Height - displayLineLength;
							rect_return.Height = displayLineLength;
							rect_return.Y = rect_return.Y + offset;
							break;
						case AnchorPointDetection.AnchorPointType.AnchorPoint_UpperLeftCorner:
							rect_return.Height = displayLineLength;
							break;
						case AnchorPointDetection.AnchorPointType.AnchorPoint_UpperRightCorner:
							rect_return.Height = displayLineLength;
							break;
						case AnchorPointDetection.AnchorPointType.AnchorPoint_Cross:
							offset = rect_return.Height - displayLineLength;
							rect_return.Height = displayLineLength;
							rect_return.Y = rect_return.Y + offset / 2;
							break;
						case AnchorPointDetection.AnchorPointType.AnchorPoint_HorizontalEdge:
							offset = rect_return.Height - displayLineLength;
							rect_return.Height = displayLineLength;
							rect_return.Y = rect_return.Y + offset;
							break;
						case AnchorPointDetection.AnchorPointType.AnchorPoint_VerticalEdge_Left:
							offset = rect_return.Height - displayLineLength;
							// Left and right vertical edges keep the middle of their vertical
							// line. Integer division rounds the shift toward zero.
							rect_return.Height = displayLineLength;
							rect_return.Y = rect_return.Y + offset / 2;
							break;
						case AnchorPointDetection.AnchorPointType.AnchorPoint_VerticalEdge_Right:
							offset = rect_return.Height - displayLineLength;
							rect_return.Height = displayLineLength;
							rect_return.Y = rect_return.Y + offset / 2;
							break;
						case AnchorPointDetection.AnchorPointType.AnchorPoint_VerticalEdge_Middle:
							// The middle vertical edge keeps its top. This matches the "edge top"
							// partner check used for it in CheckCoordinates.
							rect_return.Height = displayLineLength;
							break;
						default:
							break;
					}
				}
			}
			catch (Exception ex)
			{
				safeTrace("ChangeAnchorPointLength(Int32Rect, AnchorPointDetection.AnchorPointType, AnchorPointDetection.LineDirections, int)", "exception occurs" + "\r\n" + ex.ToString());
				return new Int32Rect(0, 0, 0, 0);
			}
			return rect_return;
		}

		/// <summary>
		/// Checks the coordinates from an anchorpoint and its partner.
		/// </summary>
		/// <param name="reference_anchorpoint">The reference anchorpoint to which the other anchorpoint has to lie in a specific quadrant.</param>
		/// <param name="anchorpoint">The other anchorpoint that will be checked towards the reference anchorpoint.</param>
		/// <param name="partnerType">The further oriention of the lines of the anchorpoint (e.g. whether the anchorpoint is upper left or lower right).</param>
		/// <param name="thresholdOffset">The threshold between anchorpoints that are no cross.</param>
		/// <returns>true, if the anchorpoints fulfill the conditions, otherwise false.</returns>
		private static bool CheckCoordinates(ConnectedLines reference_anchorpoint, ConnectedLines anchorpoint, NextPartnerType partnerType, double thresholdOffset)
		{
			// Each reference type has its own quadrant rule. Types without a rule fall through to
			// false, so they never get a partner.
			bool checked_Coordinates = true;
			try
			{
				// check coordinates of cross
				if (reference_anchorpoint.AnchorPointType == AnchorPointDetection.AnchorPointType.AnchorPoint_UpperLeftCorner)
				{
					// Only the cross check uses partnerType. The corner and edge checks decide
					// from the types and coordinates alone.
					checked_Coordinates = CheckCoordinates_reference_top_left(reference_anchorpoint, anchorpoint, thresholdOffset);
				}
				else if (reference_anchorpoint.AnchorPointType == AnchorPointDetection.AnchorPointType.AnchorPoint_UpperRightCorner)
				{
					checked_Coordinates = CheckCoordinates_reference_top_right(reference_anchorpoint, anchorpoint, thresholdOffset);
				}
				else if (reference_anchorpoint.AnchorPointType == AnchorPointDetection.AnchorPointType.AnchorPoint_LowerLeftCorner)
				{
					checked_Coordinates = CheckCoordinates_reference_bottom_left(reference_anchorpoint, anchorpoint, thresholdOffset);
				}
				else if (reference_anchorpoint.AnchorPointType == AnchorPointDetection.AnchorPointType.AnchorPoint_LowerRightCorner)
				{
					checked_Coordinates = CheckCoordinates_reference_bottom_right(reference_anchorpoint, anchorpoint, thresholdOffset);
				}
				else if (reference_anchorpoint.AnchorPointType == AnchorPointDetection.AnchorPointType.AnchorPoint_Cross)
				{
					checked_Coordinates = CheckCoordinates_reference_cross(reference_anchorpoint, anchorpoint, partnerType, thresholdOffset);
				}
				// check coordinates of edge
				else if (reference_anchorpoint.AnchorPointType == AnchorPointDetection.AnchorPointType.AnchorPoint_VerticalEdge_Middle)
				{
					checked_Coordinates = CheckCoordinates_reference_edge_top(reference_anchorpoint, anchorpoint, thresholdOffset);
				}
				else if (reference_anchorpoint.AnchorPointType == AnchorPointDetection.AnchorPointType.AnchorPoint_VerticalEdge_Left)
				{
					checked_Coordinates = CheckCoordinates_reference_edge_left(reference_anchorpoint, anchorpoint, thresholdOffset);
				}
				else if (reference_anchorpoint.AnchorPointType == AnchorPointDetection.AnchorPointType.AnchorPoint_VerticalEdge_Right)
				{
					checked_Coordinates = CheckCoordinates_reference_edge_right(reference_anchorpoint, anchorpoint, thresholdOffset);
				}
				else if (reference_anchorpoint.AnchorPointType == AnchorPointDetection.AnchorPointType.AnchorPoint_HorizontalEdge)
				{
					checked_Coordinates = CheckCoordinates_reference_edge_bottom(reference_anchorpoint, anchorpoint, thresholdOffset);
				}
				else
				{
					checked_Coordinates = false;
				}
			}
			catch (Exception ex)
			{
				safeTrace("CheckCoordinates(ConnectedLines, ConnectedLines, NextPartnerType, double)", "exception occurs" + "\r\n" + ex.ToString());
				return false;
			}
			return checked_Coordinates;
		}

		/// <summary>
		/// Checks only the coordinates of two anchorpoints if the reference anchorpoint is of type AnchorPoint_LowerLeftCorner.
		/// </summary>
		/// <param name="reference_anchorpoint">The anchorpoint that is reference, and of the type AnchorPoint_LowerLeftCorner.</param>
		/// <param name="anchorpoint">The other anchorpoint which has to lie in a specific quadrant towards the reference anchorpoint.</param>
		/// <param name="thresholdOffset">The threshold between anchorpoints that are no cross.</param>
		/// <returns>true, if the reference anchorpoint is of the type AnchorPoint_LowerLeftCorner, and the other anchorpoint
		/// is in the correct quadrant, otherwise false.</returns>
		private static bool CheckCoordinates_reference_bottom_left(ConnectedLines reference_anchorpoint, ConnectedLines anchorpoint, double thresholdOffset)
		{
			// Each failed condition clears the flag without returning early. The result is true
			// only if every condition for the partner's type holds.
			bool checked_Coordinates = true;
			try
			{
				// Partners above a lower-left corner must share its vertical line within
				// thresholdOffset. Image Y grows downward, so "top" means a Y that is not greater.
				if (anchorpoint.AnchorPointType == AnchorPointDetection.AnchorPointType.AnchorPoint_UpperLeftCorner || anchorpoint.AnchorPointType == AnchorPointDetection.AnchorPointType.AnchorPoint_VerticalEdge_Left)
				{
					// must have similar width/x
					if (Math.Abs(anchorpoint.VerticalLine.X - reference_anchorpoint.VerticalLine.X) > thresholdOffset)
					{
						checked_Coordinates = false;
					}
					// top
					if (anchorpoint.HorizontalLine.Y > reference_anchorpoint.HorizontalLine.Y)
					{
						checked_Coordinates = false;
					}
				}
				else if (anchorpoint.AnchorPointType == AnchorPointDetection.AnchorPointType.AnchorPoint_UpperRightCorner || anchorpoint.AnchorPointType == AnchorPointDetection.AnchorPointType.AnchorPoint_VerticalEdge_Middle || anchorpoint.AnchorPointType == AnchorPointDetection.AnchorPointType.AnchorPoint_VerticalEdge_Right || anchorpoint.AnchorPointType == AnchorPointDetection.AnchorPointType.AnchorPoint_Cross)
				{
					// right
					if (anchorpoint.VerticalLine.X < reference_anchorpoint.VerticalLine.X)
					{
						checked_Coordinates = false;
					}
					// top
					if (anchorpoint.HorizontalLine.Y > reference_anchorpoint.HorizontalLine.Y)
					{
						checked_Coordinates = false;
					}
				}
				else if (anchorpoint.AnchorPointType == AnchorPointDetection.AnchorPointType.AnchorPoint_LowerRightCorner || anchorpoint.AnchorPointType == AnchorPointDetection.AnchorPointType.AnchorPoint_HorizontalEdge)
				{
					// right
					if (anchorpoint.VerticalLine.X < reference_anchorpoint.VerticalLine.X)
					{
						checked_Coordinates = false;
					}
					// must have similar y/height
					if (Math.Abs(anchorpoint.HorizontalLine.Y - reference_anchorpoint.HorizontalLine.Y) > thresholdOffset)
					{
						checked_Coordinates = false;
					}
				}
				else
				{
					checked_Coordinates = false;
				}
			}
			catch (Exception ex)
			{
				safeTrace("CheckCoordinates_reference_bottom_left(ConnectedLines, ConnectedLines, double)", "exception occurs" + "\r\n" + ex.ToString());
				return false;
			}
			return checked_Coordinates;
		}

		/// <summary>
		/// Checks only the coordinates of two anchorpoints if the reference anchorpoint is of type AnchorPoint_LowerRightCorner.
		/// </summary>
		/// <param name="reference_anchorpoint">The anchorpoint that is reference, and of the type AnchorPoint_LowerRightCorner.</param>
		/// <param name="anchorpoint">The other anchorpoint which has to lie in a specific quadrant towards the reference anchorpoint.</param>
		/// <param name="thresholdOffset">The threshold between anchorpoints that are no cross.</param>
		/// <returns>true, if the reference anchorpoint is of the type AnchorPoint_LowerRightCorner, and the other anchorpoint
		/// is in the correct quadrant, otherwise false.</returns>
		private static bool CheckCoordinates_reference_bottom_right(ConnectedLines reference_anchorpoint, ConnectedLines anchorpoint, double thresholdOffset)
		{
			bool checked_Coordinates = true;
			try
			{
				// The mirror of the lower-left rule: partners lie to the upper left, or share X
				// within the threshold when they sit on the right edge.
				if (anchorpoint.AnchorPointType == AnchorPointDetection.AnchorPointType.AnchorPoint_UpperLeftCorner || anchorpoint.AnchorPointType == AnchorPointDetection.AnchorPointType.AnchorPoint_VerticalEdge_Middle || anchorpoint.AnchorPointType == AnchorPointDetection.AnchorPointType.AnchorPoint_VerticalEdge_Left || anchorpoint.AnchorPointType == AnchorPointDetection.AnchorPointType.AnchorPoint_Cross)
				{
					// left
					if (anchorpoint.VerticalLine.X > reference_anchorpoint.VerticalLine.X)
					{
						checked_Coordinates = false;
					}
					// top
					if (anchorpoint.HorizontalLine.Y > reference_anchorpoint.HorizontalLine.Y)
					{
						checked_Coordinates = false;
					}
				}
				else if (anchorpoint.AnchorPointType == AnchorPointDetection.AnchorPointType.AnchorPoint_UpperRightCorner || anchorpoint.AnchorPointType == AnchorPointDetection.AnchorPointType.AnchorPoint_VerticalEdge_Right)
				{
					// x has to be similar
					if (Math.Abs(anchorpoint.VerticalLine.X - reference_anchorpoint.VerticalLine.X) > thresholdOffset)
					{
						checked_Coordinates = false;
					}
					// top
					if (anchorpoint.HorizontalLine.Y > reference_anchorpoint.HorizontalLine.Y)
					{
						checked_Coordinates = false;
					}
				}
				else if (anchorpoint.AnchorPointType == AnchorPointDetection.AnchorPointType.AnchorPoint_LowerLeftCorner || anchorpoint.AnchorPointType == AnchorPointDetection.AnchorPointType.AnchorPoint_HorizontalEdge)
				{
					// left
					if (anchorpoint.VerticalLine.X > reference_anchorpoint.VerticalLine.X)
					{
						checked_Coordinates = false;
					}
					// y has to be similar
					if (Math.Abs(anchorpoint.HorizontalLine.Y - reference_anchorpoint.HorizontalLine.Y) > thresholdOffset)
					{
						checked_Coordinates = false;
					}
				}
				else
				{
					checked_Coordinates = false;
				}
			}
			catch (Exception ex)
			{
				safeTrace("CheckCoordinates_reference_bottom_right(ConnectedLines, ConnectedLines, double)", "exception occurs" + "\r\n" + ex.ToString());
				return false;
			}
			return checked_Coordinates;
		}

		#endregion
	}
}
