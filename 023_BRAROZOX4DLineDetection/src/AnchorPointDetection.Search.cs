using System;
using System.Collections.Generic;

using System.Windows;


using System.Threading.Tasks;
using System.Diagnostics;

using System.IO;

using System.Linq;

using BRAROZO.X4D.Serializer;
using BRAROZO.X4D.Imaging;


namespace BRAROZO.X4D.LineDetection
{
	[Serializable]
	public partial class AnchorPointDetection : ISerialisable
	{
    #region names

    /// <summary>
    /// possible anchor point types
    /// </summary>
    public enum AnchorPointType
    {
      /// <summary>
      /// The enum order differs from the switch order elsewhere; code compares by name, so the
      /// numeric values carry no meaning.
      /// </summary>
      Corner_bottom_left,   // positioned on a corner
      Corner_bottom_right,  // positioned on a corner
      Corner_top_left,      // positioned on a corner
      Corner_top_right,     // positioned on a corner
      Cross,                // positioned on a crossing
      Edge_bottom,          // positioned on a edge
      Edge_left,            // positioned on a edge
      Edge_right,           // positioned on a edge
      Edge_top,             // positioned on a edge
      None,                 // no AnchorPoint type found

      // The spellings of the designer's anchor-point registration (025 Utilities/AnchorPoints*.cs, GeometryAndMath.cs),
      // one set per file, joined by what each file does with them (which partners it searches in which direction);
      // the placeholders of a missing corner are None.
      // AnchorPoints.cs
      AnchorPoint_UpperLeftCorner = Corner_top_left, AnchorPoint_UpperRightCorner = Corner_top_right,
      AnchorPoint_LowerLeftCorner = Corner_bottom_left, AnchorPoint_LowerRightCorner = Corner_bottom_right, AnchorPoint_Cross = Cross,
      AnchorPoint_VerticalEdge_Middle = Edge_top, AnchorPoint_VerticalEdge_Left = Edge_left, AnchorPoint_VerticalEdge_Right = Edge_right,
      AnchorPoint_HorizontalEdge = Edge_bottom, AnchorPoint_None = None,
      // AnchorPoints.CoordinateChecks.cs
      IsTopLeftAnchorPoint = Corner_top_left, IsTopRightAnchorPoint = Corner_top_right, IsBottomLeftAnchorPoint = Corner_bottom_left,
      IsBottomRightAnchorPoint = Corner_bottom_right, IsTopAnchorPoint = Edge_top, IsLeftAnchorPoint = Edge_left, IsRightAnchorPoint = Edge_right,
      IsBottomAnchorPoint = Edge_bottom, IsCross = Cross,
      // AnchorPoints.PartnerChecks.cs
      top_left = Corner_top_left, top_right = Corner_top_right, bottom_left = Corner_bottom_left, bottom_right = Corner_bottom_right, cross = Cross,
      edge_top = Edge_top, edge_left = Edge_left, edge_right = Edge_right, edge_bottom = Edge_bottom,
      // AnchorPoints.ReferenceSearch.cs
      AnchorPoint_top_left = Corner_top_left, AnchorPoint_top_right = Corner_top_right, AnchorPoint_bottom_left = Corner_bottom_left,
      AnchorPoint_bottom_right = Corner_bottom_right, AnchorPoint_cross = Cross, AnchorPoint_edge_top = Edge_top, AnchorPoint_edge_left = Edge_left,
      AnchorPoint_edge_right = Edge_right, AnchorPoint_edge_bottom = Edge_bottom, AnchorPoint_edge_right_bottom = None,
      // AnchorPoints.BottomRightReferences.cs
      PartnerTop = Edge_right, PartnerTopLeft = Corner_top_right, TopLeft = Edge_bottom, BottomLeft = Corner_bottom_left, PartnerBottomLeft = Cross,
      PartnerRight = Edge_left, PartnerLeft = Edge_top, PartnerBottom = Corner_top_left, BOTTOM = None,
      // AnchorPoints.BottomAndLeftEdgeReferences.cs
      Edge_Top = Cross, Edge_Bottom_Right = Edge_top, Edge_Right = Edge_right, Edge_Left = Edge_bottom, Edge_Bottom_Left = Corner_bottom_left,
      Edge_Top_Left = Edge_left, Edge_Bottom = Corner_top_left, Edge_Top_Right = Corner_bottom_right, Undefined = None,
      // AnchorPoints.TopCornerReferences.cs
      Angle_left = Corner_top_left, Angle_right = Corner_top_right, Angle_top = Corner_bottom_left, Angle_bottom = Corner_bottom_right,
      DoublePeak_right = Edge_top, DoublePeak_bot = Edge_left, DoublePeak_left = Edge_right, DoublePeak_top = Edge_bottom,
      // AnchorPoints.CompleteAnchorPointListReference.cs
      Vertical_Left_Down = Cross, T_Structure_Left_Missing = Edge_right, Vertical_Right_Down = Edge_bottom, T_Structure_Right_Missing = Corner_bottom_right,
      T_Structure_Bottom_Missing = Edge_top, Vertical_Left_Top = Edge_left, T_Structure_Top_Missing = Corner_top_left, Empty = None,
      // AnchorPoints.RightAndTopEdgeReferences.cs
      PNP_ANCHOR_RIGHT_BOTTOM = Edge_right, PNP_ANCHOR_RIGHT_TOP = Corner_top_right, PNP_ANCHOR_LEFT_BOTTOM = Cross, PNP_ANCHOR_LEFT_TOP = Edge_left,
      PNP_ANCHOR_NON_SYMMETRY_LEFT_BOTTOM_RIGHT_TOP = Edge_top, PNP_ANCHOR_NON_SYMMETRY_LEFT_TOP_RIGHT_BOTTOM = Corner_top_left,
      PNP_ANCHOR_BOTTOM_LEFT = Edge_bottom, PNP_ANCHOR_TOP_LEFT = Corner_bottom_right, PNP_ANCHOR_CORNER = None,
      // GeometryAndMath.cs
      NOT_DETECTED = None
    }

    /// <summary>
    /// stores the line direction (horizontal or vertical)
    /// </summary>
    public enum LineDirections
    {
      horizontal,       // refers to horizontal lines
      vertical,         // refers to vertical lines
      undefined,        // line direction not supported
      Horizontal = horizontal, Vertical = vertical, None = undefined, notDefined = undefined // the designer's spellings (025)
    }

    /// <summary>
    /// position of an intersection along a line
    /// </summary>
    public enum Zones
    {
      /// <summary>
      /// Zones are relative to the line start: left means near X for horizontal lines and near Y
      /// (top) for vertical lines.
      /// </summary>
      left_zone,   // near the start of the line
      middle_zone, // in the middle of the line
      none,        // outside the line
      right_zone   // near the end of the line
    }

    #endregion


    #region Tracing

    /// <summary>
    /// writes a trace message
    /// </summary>
    /// <param name="source">calling method</param>
    /// <param name="message">message</param>
    private void safeTrace(string source,
                           string message)
    {
      Trace.WriteLine("BRAROZO.X4D.LineDetection::AnchorPointDetection: "
                        + source + ": "
                        + message + Environment.NewLine);
    }

    /// <summary>
    /// writes a trace message
    /// </summary>
    /// <param name="source">calling method</param>
    /// <param name="message">message</param>
    private static void safeTraceStatic(string source,
                                        string message)
    {
      Trace.WriteLine("BRAROZO.X4D.LineDetection::AnchorPointDetection: "
                        + source + ": "
                        + message + Environment.NewLine);
    }

    #endregion


		#region Members

    /// <summary>
    /// These lists are replaced, not cleared, on each search, so references taken from the
    /// properties earlier keep the old results.
    /// </summary>
    private AnchorPointList _ConnectedLinesList = new AnchorPointList();
    private LineList _LineList_horizontal = new LineList();
    private LineList _LineList_vertical = new LineList();
		private List<LineDetection.Line> _LineDetectionLineList = new List<LineDetection.Line>();

    public AnchorPointList ConnectedLinesList
    {
      get { return _ConnectedLinesList; }
    }		
		public LineList LineList_horizontal
		{
			get { return _LineList_horizontal; }
		}
		public LineList LineList_vertical
		{
			get { return _LineList_vertical; }
		}		
		public List<LineDetection.Line> LineDetectionLineList
		{
			get { return _LineDetectionLineList; }
		}

		// this object is used to synchronise list access within the parallel loops.
		private object _ThisLock = new object();

		#endregion


		#region SearchAnchorPoints
		/// <summary>
		/// Compares every geometry field and the type by value; null pairs are never equal, but a
		/// pair with a null line throws and yields false through the catch.
		/// </summary>
		public bool IsEqual(ConnectedLines pair1, ConnectedLines pair2)
		{
			try
			{
				if (pair1 == null || pair2 == null)
				{
					return false;
				}
				if (pair1.HorizontalLine.Direction == pair2.HorizontalLine.Direction &&
						pair1.HorizontalLine.Height == pair2.HorizontalLine.Height &&
						pair1.HorizontalLine.Width == pair2.HorizontalLine.Width &&
						pair1.HorizontalLine.X == pair2.HorizontalLine.X &&
						pair1.HorizontalLine.Y == pair2.HorizontalLine.Y &&

						pair1.VerticalLine.Direction == pair2.VerticalLine.Direction &&
						pair1.VerticalLine.Height == pair2.VerticalLine.Height &&
						pair1.VerticalLine.Width == pair2.VerticalLine.Width &&
						pair1.VerticalLine.X == pair2.VerticalLine.X &&
						pair1.VerticalLine.Y == pair2.VerticalLine.Y &&

						pair1.AnchorPointType == pair2.AnchorPointType)
				{
					return true;
				}
			}
			catch (Exception error)
			{
				safeTrace("IsEqual(ConnectedLines, ConnectedLines)", "exception occurs\r\n" + error.ToString());
				return false;
			}
			return false;
		}


		/// <summary>
		/// the main method working on anchor points
		/// </summary>
		/// <param name="imageBuffer">byte buffer: image</param>
		/// <param name="width">image width</param>
		/// <param name="height">image height</param>
		/// <param name="verticalResolution">image vertical resolution</param>
		/// <param name="horizontalResolution">image horizontal resolution</param>
		/// <param name="parameters">parameter class containing the necessary LineDetectionV3 parameters</param>
		/// <returns>list containing the found anchor points</returns>
		public AnchorPointList SearchAnchorPoints(byte[] imageBuffer, int width, int height, int horizontalResolution, int verticalResolution, LineDetectionParameters parameters)
		{
			// for the return value
			AnchorPointList anchorPointList = null;
			Image tmpImage = new Image();

			try
			{
				// A null buffer returns null rather than an empty list, as do all failures.
				if (imageBuffer == null)
				{
					return null;
				}

				// image conversion
				tmpImage.SetPixelArray(PixelArrayFormat.DPA_UINT8_C1, imageBuffer, width, height, horizontalResolution, verticalResolution);

				// call main method
				anchorPointList = SearchAnchorPoints(tmpImage, parameters);
			}
			catch (Exception error)
			{
				safeTrace("SearchAnchorPoints(byte[], int, int, int, int , LineDetectionParameters)", "exception occurs\r\n" + error.ToString());
				return null;
			}

			return anchorPointList;
		}

    /// <summary>
    /// the main method working on anchor points
    /// </summary>
    /// <param name="imageBuffer">byte buffer: image</param>
    /// <param name="width">image width</param>
    /// <param name="height">image height</param>
    /// <param name="verticalResolution">image vertical resolution</param>
		/// <param name="horizontalResolution">image horizontal resolution</param>
		/// <param name="parameters">parameter class containing the necessary LineDetectionV3 parameters</param>
    /// <param name="regionOfInterest">rectangle region of interest in pixel</param>
		/// <returns>list containing the found anchor points</returns>
    public AnchorPointList SearchAnchorPoints(byte[] imageBuffer, int width, int height, int horizontalResolution, int verticalResolution, 
                                              LineDetectionParameters parameters, Int32Rect regionOfInterest)
    {
      // for the return value
      AnchorPointList anchorPointList = null;
      Image tmpImage = new Image();
      Image croppedImage = new Image();

      try
      {
        if (imageBuffer == null)
        {
          return null;
        }

        // image conversion
        tmpImage.SetPixelArray(PixelArrayFormat.DPA_UINT8_C1, imageBuffer, width, height, horizontalResolution, verticalResolution);

				// copy ROI
        croppedImage = (Image)(tmpImage.CopyRect(regionOfInterest));

        // call main method
        anchorPointList = SearchAnchorPoints(croppedImage, parameters);
      }
      catch (Exception error)
      {
        safeTrace("SearchAnchorPoints(byte[], int, int, int, int , LineDetectionParameters, Int32Rect)", "exception occurs\r\n" + error.ToString());
        return null;
      }

      return anchorPointList;
    }

		/// <summary>
		/// the main method working on anchor points
		/// </summary>
		/// <param name="imagePath">image path</param>
		/// <param name="parameters">parameter class containing the necessary LineDetectionV3 parameters</param>
		/// <returns>list containing the found anchor points</returns>
		public AnchorPointList SearchAnchorPoints(string imagePath, LineDetectionParameters parameters)
		{
			// for the return value
			AnchorPointList anchorPointList = null;
			Image tmpImage = new Image();

			try
			{
				// image conversion
				if (File.Exists(imagePath))
				{
					tmpImage.ReadFromFile(imagePath);

					// call main method
					anchorPointList = SearchAnchorPoints(tmpImage, parameters);
				}
			}
			catch (Exception error)
			{
				safeTrace("SearchAnchorPoints(string, LineDetectionParameters)", "exception occurs\r\n" + error.ToString());
				return null;
			}

			return anchorPointList;
		}

		/// <summary>
		/// the main method working on anchor points
		/// </summary>
		/// <param name="image">image</param>
		/// <param name="parameters">parameter class containing the necessary LineDetectionV3 parameters</param>
		/// <returns>list containing the found anchor points</returns>
		public AnchorPointList SearchAnchorPoints(Image image, LineDetectionParameters parameters)
		{
      // list containing all found connected anchor points
			AnchorPointList anchorPointList = new AnchorPointList();

			// list containing the edited anchor points
			AnchorPointList anchorPointList_edit = new AnchorPointList();
			
			// list to sort the entries of anchorPointList_edit 
			AnchorPointList anchorPointList_sortByPosition = new AnchorPointList();

      int dpiX, dpiY;

      // for the dependent parameters
      LineDetectionParameters new_parameters = new LineDetectionParameters();
			
      // Steps depend on order: the member lists must be reset before SearchSingleLines fills them,
      // and SearchConnections reads those lists.
      try
			{
				dpiX = (int)image.XResolution;
				dpiY = (int)image.YResolution;

        // update all parameters
				new_parameters = UpdateParameters(parameters, dpiX, dpiY);

				// delete old list
        _ConnectedLinesList = new AnchorPointList();
        _LineList_horizontal = new LineList();
        _LineList_vertical = new LineList();
        _LineDetectionLineList = new List<LineDetection.Line>();

				
				// step 0: search for single lines
				SearchSingleLines(image, new_parameters);

				// step 1: search connected lines
				SearchConnections(new_parameters);

        // step 2: keep connected horizontal and vertical lines
        anchorPointList = SearchAnchorPoints();

        // step 3: eliminate unnecessary anchor points
        anchorPointList_edit = EditAnchorPoints(anchorPointList, image.Height, image.Width, new_parameters);
        // Sorting runs after the parallel steps, whose add order is not deterministic, so this
        // gives a stable output order.
        anchorPointList_sortByPosition = SortAnchorPointList(anchorPointList_edit);
			}
			catch (Exception error)
			{
				safeTrace("SearchAnchorPoints(Image, LineDetectionParameters)", "exception occurs\r\n" + error.ToString());
				return null;
			}

			return anchorPointList_sortByPosition;
		}


    /// <summary>
    /// classifies the anchor point by the zones of the intersection in both lines
    /// </summary>
    /// <param name="line1">first line</param>
    /// <param name="line2">second line</param>
    /// <param name="intersectionPoint">intersection of both lines</param>
    /// <param name="lineOffset">line offset</param>
    /// <param name="lineLength">anchor line length</param>
    /// <returns>anchor point type</returns>
    private AnchorPointType GetAnchorPointType(Line line1, Line line2, System.Windows.Point intersectionPoint, int lineOffset, int lineLength)
    {
      AnchorPointType returnValue = AnchorPointType.None;
      Zones line2Zone = Zones.none;
      Zones line1Zone = Zones.none;

      try
      {
        line1Zone = GetZone(line1, intersectionPoint, lineOffset, lineLength);
        line2Zone = GetZone(line2, intersectionPoint, lineOffset, lineLength);

        // The mapping depends on which argument is vertical: for the vertical line, left_zone
        // means top and right_zone means bottom.
        if (line1.Direction == LineDirections.vertical && line2.Direction == LineDirections.horizontal)
        {
          // corner top left
          if (line1Zone == Zones.left_zone && line2Zone == Zones.left_zone)
          {
            returnValue = AnchorPointType.Corner_top_left;
          }
          // corner top right
          else if (line1Zone == Zones.left_zone && line2Zone == Zones.right_zone)
          {
            returnValue = AnchorPointType.Corner_top_right;
          }
          // corner bottom left
          else if (line1Zone == Zones.right_zone && line2Zone == Zones.left_zone)
          {
            returnValue = AnchorPointType.Corner_bottom_left;
          }
          // corner bottom right
          else if (line1Zone == Zones.right_zone && line2Zone == Zones.right_zone)
          {
            returnValue = AnchorPointType.Corner_bottom_right;
          }
          // cross middle
          else if (line1Zone == Zones.middle_zone && line2Zone == Zones.middle_zone)
          {
            returnValue = AnchorPointType.Cross;
          }
          // middle of the top line side
          else if (line1Zone == Zones.left_zone && line2Zone == Zones.middle_zone)
          {
            returnValue = AnchorPointType.Edge_top;
          }
          // middle of the left line side
          else if (line1Zone == Zones.middle_zone && line2Zone == Zones.left_zone)
          {
            returnValue = AnchorPointType.Edge_left;
          }
          // mddle of the right line side
          else if (line1Zone == Zones.middle_zone && line2Zone == Zones.right_zone)
          {
            returnValue = AnchorPointType.Edge_right;
          }
          // middle of the bottom line side
          else if (line1Zone == Zones.right_zone && line2Zone == Zones.middle_zone)
          {
            returnValue = AnchorPointType.Edge_bottom;
          }
        }
        else if (line1.Direction == LineDirections.horizontal && line2.Direction == LineDirections.vertical)
        {
          // The only caller passes the pair's HorizontalLine first, which normally lands in this
          // branch.
          if (line1Zone == Zones.left_zone && line2Zone == Zones.left_zone)
          {
            returnValue = AnchorPointType.Corner_top_left;
          }
          else if (line1Zone == Zones.right_zone && line2Zone == Zones.left_zone)
          {
            returnValue = AnchorPointType.Corner_top_right;
          }
          else if (line1Zone == Zones.left_zone && line2Zone == Zones.right_zone)
          {
            returnValue = AnchorPointType.Corner_bottom_left;
          }
          else if (line1Zone == Zones.right_zone && line2Zone == Zones.right_zone)
          {
            returnValue = AnchorPointType.Corner_bottom_right;
          }
          else if (line1Zone == Zones.middle_zone && line2Zone == Zones.middle_zone)
          {
            returnValue = AnchorPointType.Cross;
          }
          else if (line1Zone == Zones.middle_zone && line2Zone == Zones.left_zone)
          {
            returnValue = AnchorPointType.Edge_top;
          }
          else if (line1Zone == Zones.left_zone && line2Zone == Zones.middle_zone)
          {
            returnValue = AnchorPointType.Edge_left;
          }
          else if (line1Zone == Zones.right_zone && line2Zone == Zones.middle_zone)
          {
            returnValue = AnchorPointType.Edge_right;
          }
          else if (line1Zone == Zones.middle_zone && line2Zone == Zones.right_zone)
          {
            returnValue = AnchorPointType.Edge_bottom;
          }
        }
      }
      catch (Exception error)
      {
        safeTrace("GetAnchorPointType(Line, Line, Point, int, int)", "exception occurs\r\n" + error.ToString());
        return AnchorPointType.None;
      }
      return returnValue;
    }


    /// <summary>
    /// gets the pixel positions between start and end
    /// </summary>
    /// <param name="start">first position</param>
    /// <param name="end">position after the last one</param>
    /// <returns>pixel positions</returns>
    private int[] PixelToLine(int start, int end)
    {
      // Returns start..end-1; end equal to start gives an empty array and end below start throws,
      // giving null.
      int[] result;
      try
      {
        result = Enumerable.Range(start, end - start).ToArray();
      }
      catch (Exception error)
      {
        safeTrace("PixelToLine(int, int)", "exception occurs\r\n" + error.ToString());
        return null;
      }
      return result;
    }

    /// <summary>
    /// searches for anchor points in the connected lines
    /// </summary>
    /// <returns>list containg the anchor points</returns>
    private AnchorPointList SearchAnchorPoints()
    {
      // the return value
      AnchorPointList anchorPointList = new AnchorPointList();

      try
      {

        // 1) keep connected lines consisting of
        // a) horizontal line && vertical line
        Parallel.ForEach(Enumerable.Range(0, _ConnectedLinesList.Count).ToArray(), (i) =>
        {
          if ((GetDirection(_ConnectedLinesList[i].HorizontalLine) == LineDirections.horizontal && GetDirection(_ConnectedLinesList[i].VerticalLine) == LineDirections.vertical) ||
            (GetDirection(_ConnectedLinesList[i].HorizontalLine) == LineDirections.vertical && GetDirection(_ConnectedLinesList[i].VerticalLine) == LineDirections.horizontal))
          {
            lock (_ThisLock)
            {
              anchorPointList.Add(_ConnectedLinesList[i]);
            }
          }
        });
      }
      catch (Exception error)
      {
        safeTrace("SearchAnchorPoints()", "exception occurs\r\n" + error.ToString());
        return null;
      }
      return anchorPointList;
    }



    /// <summary>
    /// searches the found lines for connected lines
    /// </summary>
    /// <param name="parameters">parameter class</param>
    private void SearchConnections(LineDetectionParameters parameters)
    {
      int lineOffset;

      try
      {
        // Each line's box is grown by lineOffset on all sides so lines separated by small gaps
        // still count as touching.
        lineOffset = parameters.LineOffset;

        // 1) for each horizontal line find connected vertical line
        Parallel.ForEach(Enumerable.Range(0, _LineList_horizontal.Count).ToArray(), (i) =>
        {
          Line lineHorizontal = _LineList_horizontal[i];

          int x1_horizontal = lineHorizontal.X - lineOffset;
          int x2_horizontal = lineHorizontal.X + lineHorizontal.Width + lineOffset;

          int y1_horizontal = lineHorizontal.Y - lineOffset;
          int y2_horizontal = lineHorizontal.Y + lineHorizontal.Height + lineOffset;

          for (int j = 0; j < _LineList_vertical.Count; j++)
          {
            int x1_vertical = _LineList_vertical[j].X - lineOffset;
            int x2_vertical = _LineList_vertical[j].X + _LineList_vertical[j].Width + lineOffset;

            int y1_vertical = _LineList_vertical[j].Y - lineOffset;
            int y2_vertical = _LineList_vertical[j].Y + _LineList_vertical[j].Height + lineOffset;

            // Boxes must overlap on both axes; overlap on one axis alone is not a connection.
            if (AreLinesConnected(x1_horizontal, x2_horizontal, x1_vertical, x2_vertical) &&
                AreLinesConnected(y1_horizontal, y2_horizontal, y1_vertical, y2_vertical))
            {
              // The duplicate check and the add happen under one lock so two threads cannot both
              // insert the same pair.
              lock (_ThisLock)
              {
                // connection found
                ConnectedLines newPair = new ConnectedLines();
                newPair.HorizontalLine = lineHorizontal;
                newPair.VerticalLine = _LineList_vertical[j];

                // add connected lines to list
                if (!CheckLinePairInAnchorPointList(newPair, _ConnectedLinesList))
                {
                  _ConnectedLinesList.Add(newPair);
                }
              }
            }
          }
        });
      }
      catch (Exception error)
      {
        safeTrace("SearchConnections(LineDetectionParameters)", "exception occurs\r\n" + error.ToString());
      }
    }


    #endregion


    #region EditAnchorPoints

    /// <summary>
    /// edits the anchor points
    /// </summary>
    /// <param name="anchorpointlist">input anchor point list</param>
    /// <param name="imageHeight">image height</param>
    /// <param name="imageWidth">image width</param>
    /// <param name="parameters">parameters</param>
    /// <returns>resulting anchor points</returns>
    private AnchorPointList EditAnchorPoints(AnchorPointList anchorpointlist, int imageHeight, int imageWidth, LineDetectionParameters parameters)
    {
      int BOUNDARY_OFFSET;
      int LINE_OFFSET;
      int anchorLineLength;

      AnchorPointList new_anchorpointlist = new AnchorPointList();
      AnchorPointList new_anchorpointlist_inxOrder = new AnchorPointList();

      try
      {
        // 1) take parameters
        BOUNDARY_OFFSET = parameters.MinAnchorDistanceToImageBoundary;
        LINE_OFFSET = parameters.LineOffset;
        anchorLineLength = parameters.AnchorLineLength;

        // The index overload supplies i as a long, so it is cast back for list access.
        Parallel.ForEach(Enumerable.Range(0, anchorpointlist.Count).ToArray(), (connectedLines, state, i) =>
        {

          ConnectedLines oldAnchorpoint = anchorpointlist[(int)i];
          Line horizontalLine = oldAnchorpoint.HorizontalLine;
          Line verticalLine = oldAnchorpoint.VerticalLine;

          // 1) add new items 
          // a) anchor point intersection
          System.Windows.Point intersectionPoint = GetIntersectionPoint(horizontalLine, verticalLine, imageHeight, imageWidth);
          // Drops pairs without an intersection and those within BOUNDARY_OFFSET of any image
          // border; the limits are strict.
          if ((intersectionPoint != (new Point(-1, -1)))
              && BOUNDARY_OFFSET < intersectionPoint.X && intersectionPoint.X < imageWidth - BOUNDARY_OFFSET
              && BOUNDARY_OFFSET < intersectionPoint.Y && intersectionPoint.Y < imageHeight - BOUNDARY_OFFSET
             )
          {
            // Type detection uses the centre-line intersection, while the trimmed lines are placed
            // at the border intersection.
            Point intersectionPointTypeDetection = GetIntersectionPointForTypeDetection(horizontalLine, verticalLine, imageHeight, imageWidth);
            AnchorPointType typeOfAnchorPoint = GetAnchorPointType(horizontalLine, verticalLine, intersectionPointTypeDetection, LINE_OFFSET, anchorLineLength);

            if (typeOfAnchorPoint != AnchorPointType.None)
            {
              ConnectedLines newAnchorpoint = ChangeListItemProperties(oldAnchorpoint, intersectionPoint, typeOfAnchorPoint, anchorLineLength);
              lock (_ThisLock)
              {
                new_anchorpointlist.Add(newAnchorpoint);
              }
            }
          }
        });


      }
      catch (Exception error)
      {
        safeTrace("EditAnchorPoints(AnchorPointList, int, int, LineDetectionParameters)", "exception occurs\r\n" + error.ToString());
        return null;
      }
      return new_anchorpointlist;
    }


    #endregion


    #region SeraprateSingleLines

    /// <summary>
    /// searches the image for single lines
    /// </summary>
    /// <param name="image">input image</param>
    /// <param name="parameters">parameter class</param>
    private void SearchSingleLines(Image image, LineDetectionParameters parameters)
    {
      ImageBin imageBin = new ImageBin();
      Line tmpLine;
      // The detector works on a binary copy so the caller's image is not modified.
      LineDetection LineDetectionV3 = new LineDetection();
      LineDirections tmpLineDirection;
      List<LineDetection.Line> lineDetectionLineList = new List<LineDetection.Line>();

      try
      {
        // 0) we make a copy of the image to avoid changes of the input image
        imageBin = image.CreateImageBinCopy();

        // 1) search for all single lines in the given image
        lineDetectionLineList = LineDetectionV3.LineSearch(imageBin, parameters);

        // 2) keep a copy of the found lines
        _LineDetectionLineList = lineDetectionLineList.ToList<LineDetection.Line>();

        // 3) convert the found lines and sort them by direction
        for (int i = 0; i < lineDetectionLineList.Count; i++)
        {
          // line attributes
          tmpLine = new Line();
          // Bounds are truncated to int; lines whose width equals their height get no direction
          // and are dropped.
          tmpLine.Height = (int)(lineDetectionLineList[i].bottom - lineDetectionLineList[i].top);
          tmpLine.Width = (int)(lineDetectionLineList[i].right - lineDetectionLineList[i].left);
          tmpLine.X = (int)(lineDetectionLineList[i].left);
          tmpLine.Y = (int)(lineDetectionLineList[i].top);

          // add direction
          tmpLineDirection = GetDirection(tmpLine);
          tmpLine.Direction = tmpLineDirection;

          // add to list
          if (tmpLineDirection == LineDirections.horizontal)
          {
            _LineList_horizontal.Add(tmpLine);
          }
          else if (tmpLineDirection == LineDirections.vertical)
          {
            _LineList_vertical.Add(tmpLine);
          }

        }
      }
      catch (Exception error)
      {
        safeTrace("SearchSingleLines(Image, LineDetectionParameters)", "exception occurs\r\n" + error.ToString());
      }

    }

    #endregion


    #region SortAnchorPointList

    /// <summary>
    /// sorts the anchor points from top to bottom and from left to right
    /// </summary>
    /// <param name="anchorPointList">anchor points to sort</param>
    /// <returns>sorted anchor points</returns>
    private AnchorPointList SortAnchorPointList(AnchorPointList anchorPointList)
    {
      AnchorPointList sortedAnchorPointList = new AnchorPointList();

      try
      {
        bool inserted;
        ConnectedLines tmpAnchorPoint;
        ConnectedLines anchorPointListedAnchorPoint;
        int tmpVerticalPosition, tmpHorizontalPosition, sortedAnchorPointVerticalPosition, sortedAnchorPointHorizontalPosition;

        // Insertion sort by the top-left corner of the pair's lines: smaller Y first, then smaller
        // X; O(n²) but stable for equal positions.
        for (int i = 0; i < anchorPointList.Count; i++)
        {
          inserted = false;
          tmpAnchorPoint = anchorPointList[i];

          // get smallest y-value
          tmpVerticalPosition = Math.Min(tmpAnchorPoint.HorizontalLine.Y, tmpAnchorPoint.VerticalLine.Y);
          tmpHorizontalPosition = Math.Min(tmpAnchorPoint.HorizontalLine.X, tmpAnchorPoint.VerticalLine.X);

          for (int j = 0; j < sortedAnchorPointList.Count; j++)
          {
            // get anchorpoint from sortedList
            anchorPointListedAnchorPoint = sortedAnchorPointList[j];

            // get smallest y-value
            sortedAnchorPointVerticalPosition = Math.Min(anchorPointListedAnchorPoint.HorizontalLine.Y, anchorPointListedAnchorPoint.VerticalLine.Y);
            sortedAnchorPointHorizontalPosition = Math.Min(anchorPointListedAnchorPoint.HorizontalLine.X, anchorPointListedAnchorPoint.VerticalLine.X);

            // anchor point is closer to the top of the image --> insert at position
            if (tmpVerticalPosition < sortedAnchorPointVerticalPosition)
            {
              sortedAnchorPointList.Insert(j, tmpAnchorPoint);
              inserted = true;
              break;
            }
            // anchor point is closer to left edge of the image --> insert at postion
            else if (tmpVerticalPosition == sortedAnchorPointVerticalPosition)
            {
              if (tmpHorizontalPosition < sortedAnchorPointHorizontalPosition)
              {
                sortedAnchorPointList.Insert(j, tmpAnchorPoint);
                inserted = true;
                break;
              }
            }
          }
          // anchor point is closer to the bottom edge of the image
          if (!inserted)
          {
            sortedAnchorPointList.Add(tmpAnchorPoint);
          }
        }

      }
      catch (Exception error)
      {
        safeTrace("SortAnchorPointList(AnchorPointList)", "exception occurs\r\n" + error.ToString());
        return null;
      }

      return sortedAnchorPointList;
    }

    #endregion


		#region UpdateParameters

		/// <summary>
		/// sets non-vital and dependent values
		/// </summary>
		/// <param name="parameters">LineDetectionV3 parameters</param>
		/// <param name="dpiX">current image horizontal resolution</param>
		/// <param name="dpiY">current image vertical resolution</param>
		/// <returns>returns a new parameter class filled with modified parameter values</returns>
		private LineDetectionParameters UpdateParameters(LineDetectionParameters parameters, int dpiX, int dpiY)
		{
			double xRatio, yRatio;
			int anchorLineLength, anchorLineLength_new, lineOffset, lineOffset_new, max_linethickness,
					max_linethickness_new, dist_anchorpoint_imageboarder, dist_anchorpoint_imageboarder_new, min_linelength, min_linelength_new;

			// for the return value
			LineDetectionParameters new_parameters = new LineDetectionParameters();

			try
			{

				// vertical and horizontal anchor point resolution are the reference sizes with which the actual image is compared
				int horizontalResolution = parameters.RefHorizontalResolution;
				int verticalResolution = parameters.RefVerticalResolution;

				// compute the relative resolution ratio for the given resolution
				xRatio = (double)dpiX / (double)horizontalResolution;
				yRatio = (double)dpiY / (double)verticalResolution;

				// get parameters
				anchorLineLength = parameters.AnchorLineLength;
				// Scales by the mean of both ratios, e.g. 40 px at 300 dpi reference with a
				// 600x300 dpi image gives round(40*(2+1)/2)=60.
				anchorLineLength_new = (int)Math.Round(((anchorLineLength * xRatio) + (anchorLineLength * yRatio)) / 2);

				lineOffset = parameters.LineOffset;
				lineOffset_new = (int)Math.Round(((lineOffset * xRatio) + (lineOffset * yRatio)) / 2);

				max_linethickness = parameters.MaxLineThickness;
				max_linethickness_new = (int)Math.Round(((max_linethickness * xRatio) + (max_linethickness * yRatio)) / 2);

				dist_anchorpoint_imageboarder = parameters.MinAnchorDistanceToImageBoundary;
				dist_anchorpoint_imageboarder_new = (int)Math.Round(((dist_anchorpoint_imageboarder * xRatio) + (dist_anchorpoint_imageboarder * yRatio)) / 2);

				min_linelength = parameters.MinLineLength;
				min_linelength_new = (int)Math.Round(((min_linelength * xRatio) + (min_linelength * yRatio)) / 2);


				// set parameters dependend on the image resolution
				new_parameters.AnchorLineLength = anchorLineLength_new;
				new_parameters.LineOffset = lineOffset_new;
				new_parameters.MaxLineThickness = max_linethickness_new;
				new_parameters.MinAnchorDistanceToImageBoundary = dist_anchorpoint_imageboarder_new;
				new_parameters.MinLineLength = min_linelength_new;
				// Only the listed fields are copied; other parameter fields keep the defaults of a
				// new LineDetectionParameters.
				new_parameters.SearchHorizontalLines = parameters.SearchHorizontalLines;
				new_parameters.SearchVerticalLines = parameters.SearchVerticalLines;
			}
			catch (Exception error)
			{
				safeTrace("UpdateParameters(LineDetectionParameters, int, int)", "exception occurs\r\n" + error.ToString());
				return null;
			}
			return new_parameters;
		}

		#endregion
	}
}
