/*
 * Supplies the geometry for the anchor-point search. SearchConnections pairs a horizontal and a
 * vertical line when AreLinesConnected finds both their widened x ranges and y ranges overlapping,
 * and keeps the pair only if CheckLinePairInAnchorPointList finds no equal one. EditAnchorPoints
 * passes each pair to GetIntersectionPoint, which returns (-1,-1) when the lines do not cross
 * inside the image, and to GetIntersectionPointForTypeDetection, whose point GetAnchorPointType
 * classifies through GetZone. ChangeListItemProperties then rebuilds the pair as two short lines
 * placed around the crossing, and GetDirection sorts detected rectangles into horizontal or
 * vertical.
 */
using System;

using BRAROZO.X4D.Imaging;


namespace BRAROZO.X4D.LineDetection
{
	public partial class AnchorPointDetection
	{
    #region AreLinesConnected

    /// <summary>
    /// Tests whether two closed ranges on one axis overlap, with each range given as start and end
    /// and start not above end. SearchConnections calls it twice, once for x and once for y, with
    /// each range widened by LineOffset on both sides. A horizontal and a vertical line count as
    /// connected only when both axes overlap, so lines that meet within that margin are still
    /// paired.
    /// </summary>
    private bool AreLinesConnected(int horizontalLineStart, int horizontalLineEnd, int verticalLineStart, int verticalLineEnd)
    {
      try
      {
        // The four cases are: v inside h, v starting before h and ending inside it, v starting
        // inside h and ending after it, and h inside v. Together they mean vs <= he and hs <= ve,
        // so touching ends count. Example: h = [10,50] and v = [45,80] match the third case, and h
        // = [10,50] with v = [50,60] also matches.
        if ((horizontalLineStart <= verticalLineStart && verticalLineStart <= horizontalLineEnd && verticalLineEnd <= horizontalLineEnd) //    |--------------|                     
            || (verticalLineStart <= horizontalLineStart && horizontalLineStart <= verticalLineEnd && verticalLineEnd <= horizontalLineEnd) // |-------------------------|
            || (horizontalLineStart <= verticalLineStart && verticalLineStart <= horizontalLineEnd && horizontalLineEnd <= verticalLineEnd) //           |--------------|
            || (verticalLineStart <= horizontalLineStart && horizontalLineStart <= verticalLineEnd && horizontalLineEnd <= verticalLineEnd) // |-------------|
            )
        {
          return true;
        }
      }
      catch (Exception error)
      {
        safeTrace("AreLinesConnected(int, int, int, int)", "exception occurs\r\n" + error.ToString());
        return false;
      }
      // Reached for disjoint ranges, for example h = [10,20] and v = [30,40].
      return false;
    }

    #endregion


    #region ChangeListItemProperties

    /// <summary>
    /// Builds the final anchor pair from a connected pair, the crossing point, its classified type
    /// and the anchor line length. Each line is cut to anchorLineLength along its own direction and
    /// placed so that it starts at, ends at or is centred on the crossing, depending on the type.
    /// Each line keeps its own thickness, that is Height for horizontal lines and Width for
    /// vertical ones. EditAnchorPoints calls it after GetAnchorPointType has returned a type other
    /// than None.
    /// </summary>
    private ConnectedLines ChangeListItemProperties(ConnectedLines anchorpoint, System.Windows.Point intersectionPoint, AnchorPointType type, int anchorLineLength)
    {
      ConnectedLines newPair;
      // Both lines are new objects filled field by field, so the Line objects of the input pair
      // are not modified.
      Line buildingLine = new Line();
      Line alignLine = new Line();

      try
      {
        buildingLine.Direction = anchorpoint.HorizontalLine.Direction;
        buildingLine.Height = anchorpoint.HorizontalLine.Height;
        buildingLine.Width = anchorpoint.HorizontalLine.Width;
        buildingLine.X = anchorpoint.HorizontalLine.X;
        buildingLine.Y = anchorpoint.HorizontalLine.Y;
        alignLine.Direction = anchorpoint.VerticalLine.Direction;
        alignLine.Height = anchorpoint.VerticalLine.Height;
        alignLine.Width = anchorpoint.VerticalLine.Width;
        alignLine.X = anchorpoint.VerticalLine.X;
        alignLine.Y = anchorpoint.VerticalLine.Y;

        // In every case only X, Y and the length dimension are written. The other line's Width or
        // Height read in the offsets is always its thickness, which no case overwrites, so the
        // order of the assignments does not change the result. A type with no case leaves both
        // copies as they were.
        switch (type)
        {
          case AnchorPointType.Corner_top_left:

            // Top-left: both lines start at the crossing and run right and down.
            if (buildingLine.Direction == LineDirections.horizontal && alignLine.Direction == LineDirections.vertical)
            {
              // horizontal line
              buildingLine.X = (int)intersectionPoint.X;
              buildingLine.Y = (int)intersectionPoint.Y;
              buildingLine.Width = anchorLineLength;

              // vertical line
              alignLine.X = (int)intersectionPoint.X;
              alignLine.Y = (int)intersectionPoint.Y;
              alignLine.Height = anchorLineLength;
            }
            else if (buildingLine.Direction == LineDirections.vertical && alignLine.Direction == LineDirections.horizontal)
            {
              // vertical line
              buildingLine.X = (int)intersectionPoint.X;
              buildingLine.Y = (int)intersectionPoint.Y;
              buildingLine.Height = anchorLineLength;

              // horizontal line
              alignLine.X = (int)intersectionPoint.X;
              alignLine.Y = (int)intersectionPoint.Y;
              alignLine.Width = anchorLineLength;
            }
            break;
          case AnchorPointType.Corner_top_right:
            if (buildingLine.Direction == LineDirections.horizontal && alignLine.Direction == LineDirections.vertical)
            {
              // horizontal line
              buildingLine.X = (int)intersectionPoint.X + alignLine.Width - anchorLineLength;
              buildingLine.Y = (int)intersectionPoint.Y;
              buildingLine.Width = anchorLineLength;

              // vertical line
              alignLine.X = (int)intersectionPoint.X;
              alignLine.Y = (int)intersectionPoint.Y;
              alignLine.Height = anchorLineLength;
            }
            else if (buildingLine.Direction == LineDirections.vertical && alignLine.Direction == LineDirections.horizontal)
            {
              // vertical line
              buildingLine.X = (int)intersectionPoint.X;
              buildingLine.Y = (int)intersectionPoint.Y;
              buildingLine.Height = anchorLineLength;

              // horizontal line
              alignLine.X = (int)intersectionPoint.X + buildingLine.Width - anchorLineLength;
              alignLine.Y = (int)intersectionPoint.Y;
              alignLine.Width = anchorLineLength;
            }
            break;
          case AnchorPointType.Corner_bottom_left:
            if (buildingLine.Direction == LineDirections.horizontal && alignLine.Direction == LineDirections.vertical)
            {

              // horizontal line
              buildingLine.X = (int)intersectionPoint.X;
              buildingLine.Y = (int)intersectionPoint.Y;
              buildingLine.Width = anchorLineLength;

              // vertical line
              alignLine.X = (int)intersectionPoint.X;
              // Bottom-left: the vertical line ends at the lower side of the horizontal line.
              // Example: crossing Y 200, horizontal thickness 4, length 40 gives Y = 164.
              alignLine.Y = (int)intersectionPoint.Y + buildingLine.Height - anchorLineLength;
              alignLine.Height = anchorLineLength;
            }
            else if (buildingLine.Direction == LineDirections.vertical && alignLine.Direction == LineDirections.horizontal)
            {
              // vertical line
              buildingLine.X = (int)intersectionPoint.X;
              // The roles are swapped here, so alignLine.Height is the horizontal line's
              // thickness.
              buildingLine.Y = (int)intersectionPoint.Y + alignLine.Height - anchorLineLength;
              buildingLine.Height = anchorLineLength;

              // horizontal line
              alignLine.X = (int)intersectionPoint.X;
              alignLine.Y = (int)intersectionPoint.Y;
              alignLine.Width = anchorLineLength;
            }
            break;
          case AnchorPointType.Corner_bottom_right:
            if (buildingLine.Direction == LineDirections.horizontal && alignLine.Direction == LineDirections.vertical)
            {
              // horizontal line
              buildingLine.X = (int)intersectionPoint.X + alignLine.Width - anchorLineLength;
              buildingLine.Y = (int)intersectionPoint.Y;
              buildingLine.Width = anchorLineLength;

              // vertical line
              alignLine.X = (int)intersectionPoint.X;
              alignLine.Y = (int)intersectionPoint.Y + buildingLine.Height - anchorLineLength;
              alignLine.Height = anchorLineLength;
            }
            else if (buildingLine.Direction == LineDirections.vertical && alignLine.Direction == LineDirections.horizontal)
            {
              // vertical line
              buildingLine.X = (int)intersectionPoint.X;
              buildingLine.Y = (int)intersectionPoint.Y + alignLine.Height - anchorLineLength;
              buildingLine.Height = anchorLineLength;

              // horizontal line
              alignLine.X = (int)intersectionPoint.X + buildingLine.Width - anchorLineLength;
              alignLine.Y = (int)intersectionPoint.Y;
              alignLine.Width = anchorLineLength;
            }
            break;
          case AnchorPointType.Cross:
            if (buildingLine.Direction == LineDirections.horizontal && alignLine.Direction == LineDirections.vertical)
            {
              // horizontal line
              buildingLine.X = (int)intersectionPoint.X + alignLine.Width / 2 - anchorLineLength / 2;
              buildingLine.Y = (int)intersectionPoint.Y;
              buildingLine.Width = anchorLineLength;

              // vertical line
              alignLine.X = (int)intersectionPoint.X;
              // Centred the same way in y, using the horizontal line's thickness.
              alignLine.Y = (int)intersectionPoint.Y + buildingLine.Height / 2 - anchorLineLength / 2;
              alignLine.Height = anchorLineLength;
            }
            else if (buildingLine.Direction == LineDirections.vertical && alignLine.Direction == LineDirections.horizontal)
            {
              // vertical line
              buildingLine.X = (int)intersectionPoint.X;
              buildingLine.Y = (int)intersectionPoint.Y + alignLine.Height / 2 - anchorLineLength / 2;
              buildingLine.Height = anchorLineLength;

              // horizontal line
              alignLine.X = (int)intersectionPoint.X + buildingLine.Width / 2 - anchorLineLength / 2;
              alignLine.Y = (int)intersectionPoint.Y;
              alignLine.Width = anchorLineLength;
            }
            break;
          case AnchorPointType.Edge_top:
            if (buildingLine.Direction == LineDirections.horizontal && alignLine.Direction == LineDirections.vertical)
            {
              // horizontal line
              buildingLine.X = (int)intersectionPoint.X + alignLine.Width / 2 - anchorLineLength / 2;
              buildingLine.Y = (int)intersectionPoint.Y;
              buildingLine.Width = anchorLineLength;

              // vertical line
              alignLine.X = (int)intersectionPoint.X;
              alignLine.Y = (int)intersectionPoint.Y;
              alignLine.Height = anchorLineLength;
            }
            else if (buildingLine.Direction == LineDirections.vertical && alignLine.Direction == LineDirections.horizontal)
            {
              // vertical line
              buildingLine.X = (int)intersectionPoint.X;
              buildingLine.Y = (int)intersectionPoint.Y;
              buildingLine.Height = anchorLineLength;

              // horizontal line
              alignLine.X = (int)intersectionPoint.X + buildingLine.Width / 2 - anchorLineLength / 2;
              alignLine.Y = (int)intersectionPoint.Y;
              alignLine.Width = anchorLineLength;
            }
            break;
          case AnchorPointType.Edge_left:
            if (buildingLine.Direction == LineDirections.horizontal && alignLine.Direction == LineDirections.vertical)
            {
              // horizontal line
              buildingLine.X = (int)intersectionPoint.X;
              buildingLine.Y = (int)intersectionPoint.Y;
              buildingLine.Width = anchorLineLength;

              // vertical line
              alignLine.X = (int)intersectionPoint.X;
              alignLine.Y = (int)intersectionPoint.Y + buildingLine.Height / 2 - anchorLineLength / 2;
              alignLine.Height = anchorLineLength;
            }
            else if (buildingLine.Direction == LineDirections.vertical && alignLine.Direction == LineDirections.horizontal)
            {
              // vertical line
              buildingLine.X = (int)intersectionPoint.X;
              buildingLine.Y = (int)intersectionPoint.Y + alignLine.Height / 2 - anchorLineLength / 2;
              buildingLine.Height = anchorLineLength;

              // horizontal line
              alignLine.X = (int)intersectionPoint.X;
              alignLine.Y = (int)intersectionPoint.Y;
              alignLine.Width = anchorLineLength;
            }
            break;
          case AnchorPointType.Edge_right:
            if (buildingLine.Direction == LineDirections.horizontal && alignLine.Direction == LineDirections.vertical)
            {
              // horizontal line
              buildingLine.X = (int)intersectionPoint.X + alignLine.Width - anchorLineLength;
              buildingLine.Y = (int)intersectionPoint.Y;
              buildingLine.Width = anchorLineLength;

              // vertical line
              alignLine.X = (int)intersectionPoint.X;
              alignLine.Y = (int)intersectionPoint.Y + buildingLine.Height / 2 - anchorLineLength / 2;
              alignLine.Height = anchorLineLength;
            }
            else if (buildingLine.Direction == LineDirections.vertical && alignLine.Direction == LineDirections.horizontal)
            {
              // vertical line
              buildingLine.X = (int)intersectionPoint.X;
              buildingLine.Y = (int)intersectionPoint.Y + alignLine.Height / 2 - anchorLineLength / 2;
              buildingLine.Height = anchorLineLength;

              // horizontal line
              alignLine.X = (int)intersectionPoint.X + buildingLine.Width - anchorLineLength;
              alignLine.Y = (int)intersectionPoint.Y;
              alignLine.Width = anchorLineLength;
            }
            break;
          case AnchorPointType.Edge_bottom:
            if (buildingLine.Direction == LineDirections.horizontal && alignLine.Direction == LineDirections.vertical)
            {
              // horizontal line
              buildingLine.X = (int)intersectionPoint.X + alignLine.Width / 2 - anchorLineLength / 2;
              buildingLine.Y = (int)intersectionPoint.Y;
              buildingLine.Width = anchorLineLength;

              // vertical line
              alignLine.X = (int)intersectionPoint.X;
              alignLine.Y = (int)intersectionPoint.Y + buildingLine.Height - anchorLineLength;
              alignLine.Height = anchorLineLength;
            }
            else if (buildingLine.Direction == LineDirections.vertical && alignLine.Direction == LineDirections.horizontal)
            {
              // vertical line
              buildingLine.X = (int)intersectionPoint.X;
              buildingLine.Y = (int)intersectionPoint.Y + alignLine.Height - anchorLineLength;
              buildingLine.Height = anchorLineLength;

              // horizontal line
              alignLine.X = (int)intersectionPoint.X + buildingLine.Width / 2 - anchorLineLength / 2;
              alignLine.Y = (int)intersectionPoint.Y;
              alignLine.Width = anchorLineLength;
            }
            break;
          // Types without a case, None among them, keep the copied geometry.
          default:
            break;
        }

        newPair = new ConnectedLines();
        // The lines are assigned by their stored Direction, so the result's HorizontalLine holds
        // the horizontal line even if the input pair had the two lines swapped.
        if (buildingLine.Direction == LineDirections.horizontal && alignLine.Direction == LineDirections.vertical)
        {
          newPair.HorizontalLine = buildingLine;
          newPair.VerticalLine = alignLine;
        }
        else if (buildingLine.Direction == LineDirections.vertical && alignLine.Direction == LineDirections.horizontal)
        {
          newPair.HorizontalLine = alignLine;
          newPair.VerticalLine = buildingLine;

        }
        // The type is stored on the pair, so IsEqual also tells apart pairs whose lines match but
        // whose types differ.
        newPair.AnchorPointType = type;

      }
      catch (Exception error)
      {
        safeTrace("ChangeListItemProperties(ConnectedLines, Point, AnchorPointType, int)", "exception occurs\r\n" + error.ToString());
        // A caller gets null instead of a partly built pair.
        return null;
      }
      return newPair;
    }

    #endregion


    #region CheckLinePairInAnchorPointList

    /// <summary>
    /// Reports whether the list already holds a pair equal to the given one, by a linear scan.
    /// SearchConnections calls it inside its lock together with the Add, so the check and the
    /// insertion cannot interleave between the parallel iterations. Each call costs O(n), so
    /// filling the list this way grows quadratically.
    /// </summary>
    private bool CheckLinePairInAnchorPointList(ConnectedLines pair, AnchorPointList lineList)
    {
      try
      {
        for (int i = 0; i < lineList.Count; i++)
        {
          // IsEqual compares direction, size and position of both lines plus the anchor point
          // type, and returns false when either pair is null.
          if (IsEqual(lineList[i], pair))
          {
            return true;
          }
        }
      }
      catch (Exception error)
      {
        safeTrace("CheckLinePairInAnchorPointList(ConnectedLines, AnchorPointList)", "exception occurs\r\n" + error.ToString());
        return false;
      }
      return false;
    }

    #endregion
    
    
        #region GetZone

    /// <summary>
    /// classifies the anchor point by its position in the anchor point lines.
    /// </summary>
    /// <param name="line">anchor point line</param>
    /// <param name="point">anchor point intersection</param>
    /// <returns>zone: left, middle, right or none</returns>
    private Zones GetZone(Line line, System.Windows.Point point, int lineOffset, int lineLength)
    {
      int selectedAxis, zone_1_max, zone_2_min, zone_2_max;
      Zones zone = Zones.none;
      try
      {
        // selectedAxis is the crossing's distance from the line's start along its length. Left
        // zone means near the start, middle zone the inner part, and right zone near the end.
        if (line.Direction == LineDirections.horizontal)
        {
          // x-values
          selectedAxis = (int)point.X - line.X;
          // The left zone begins 2 * lineOffset before the line start, so a crossing slightly
          // outside a line that stops short near an image corner still counts.
          int min_zone_1 = -2 * lineOffset; // the zones reach beyond the line ends because the anchor lines are to short on images corners
          // The end zones are the smaller of lineLength and one third of the line. Example: Width
          // 300, lineLength 40 and lineOffset 5 give left (-10,40), middle [40,260] and right
          // (260,310). A crossing at offset 20 is left, 150 is middle, 280 is right and 320 is
          // none.
          zone_1_max = Math.Min(lineLength, (int)((1.0 / 3.0) * line.Width));
          // For a short line the thirds decide. Width 60 with lineLength 40 gives zone_1_max =
          // min(40,20) = 20 and zone_2_min = max(20,40) = 40, so the middle is [20,40]. Because
          // zone_1_max is at most a third and zone_2_min at least two thirds of the line, the
          // zones never overlap.
          zone_2_min = Math.Max(line.Width - lineLength, (int)((2.0 / 3.0) * line.Width));
          zone_2_max = line.Width + 2 * lineOffset; // the zones reach beyond the line ends because the anchor lines are to short on images corners

          // The end zones exclude their limits and the middle includes them, so an offset exactly
          // equal to zone_1_max or zone_2_min is middle.
          if (min_zone_1 < selectedAxis && selectedAxis < zone_1_max)
          {
            zone = Zones.left_zone;
          }
          else if (zone_1_max <= selectedAxis && selectedAxis <= zone_2_min)
          {
            zone = Zones.middle_zone;
          }
          else if (zone_2_min < selectedAxis && selectedAxis < zone_2_max)
          {
            zone = Zones.right_zone;
          }
          else
          {
            zone = Zones.none;
          }
        }
        else if (line.Direction == LineDirections.vertical)
        {
          // y-values
          selectedAxis = (int)point.Y - line.Y;
          // Same rules along y using Height, so for a vertical line left means near the top and
          // right near the bottom.
          int min_zone_1 = -2 * lineOffset; // the zones reach beyond the line ends because the anchor lines are to short on images corners
          zone_1_max = Math.Min(lineLength, (int)((1.0 / 3.0) * line.Height));
          zone_2_min = Math.Max(line.Height - lineLength, (int)((2.0 / 3.0) * line.Height));
          zone_2_max = line.Height + 2 * lineOffset; // the zones reach beyond the line ends because the anchor lines are to short on images corners

          if (min_zone_1 < selectedAxis && selectedAxis < zone_1_max)
          {
            zone = Zones.left_zone;
          }
          else if (zone_1_max <= selectedAxis && selectedAxis <= zone_2_min)
          {
            zone = Zones.middle_zone;
          }
          else if (zone_2_min < selectedAxis && selectedAxis < zone_2_max)
          {
            zone = Zones.right_zone;
          }
          else
          {
            zone = Zones.none;
          }
        }
      }
      catch (Exception error)
      {
        safeTrace("GetZone(Line, Point, int, int)", "exception occurs\r\n" + error.ToString());
        return Zones.none;
      }
      // A line whose Direction is neither horizontal nor vertical keeps the initial none.
      return zone;
    }

    #endregion
    
    
                #region GetDirection

    /// <summary>
    /// gets the line direction (horizontal or vertical)
    /// </summary>
    /// <param name="line">line</param>
    /// <returns>line direction</returns>
    private LineDirections GetDirection(Line line)
    {
      try
      {
        // The longer side gives the direction. Example: 200 x 4 is horizontal, and 4 x 200 is
        // vertical.
        if (line.Width > line.Height)
        {
          return LineDirections.horizontal;
        }
        else if (line.Height > line.Width)
        {
          return LineDirections.vertical;
        }
  

      }
      catch (Exception error)
      {
        safeTrace("GetDirection(Line)", "exception occurs\r\n" + error.ToString());
        return LineDirections.undefined;
      }
      // Equal sides, such as 5 x 5 or 0 x 0, give undefined, and SearchSingleLines stores such
      // lines in neither list.
      return LineDirections.undefined;

    }

    #endregion
    
    
        #region GetIntersectionPoint

    /// <summary>
    /// this method computes the intersecting point of two vectors: analytical 2D-geometry
    /// </summary>
    /// <param name="line1">input line1</param>
    /// <param name="line2">input line2</param>
    /// <param name="height">image height</param>
    /// <param name="width">image width</param>
    /// <returns>point of intersection</returns>
    private System.Windows.Point GetIntersectionPoint(Line line1, Line line2, int height, int width)
    {
      double a1, m1, a2, m2, c1, c2, c3, S_x, S_y; // for line equation
      // (-1,-1) is the "no crossing" value, and EditAnchorPoints compares against it.
      System.Windows.Point intersection = new System.Windows.Point(-1, -1);

      try
      {
        // 1) define the lines
        // a) which direction
        System.Windows.Point A, B, C, D; // we are in 2D-space

        // Each line is reduced to a segment along its top or left edge, with its thickness
        // ignored. Any other direction returns the sentinel.
        if (line1.Direction == LineDirections.horizontal)
        {
          A = new System.Windows.Point(line1.X, line1.Y);
          B = new System.Windows.Point(line1.X + line1.Width, line1.Y);
        }
        else if (line1.Direction == LineDirections.vertical)
        {
          A = new System.Windows.Point(line1.X, line1.Y);
          B = new System.Windows.Point(line1.X, line1.Y + line1.Height);
        }
        else
        {
          // cannot handle other direction only horitontal and vertical are allowed
          return intersection;
        }
        // b) which direction
        if (line2.Direction == LineDirections.horizontal)
        {
          C = new System.Windows.Point(line2.X, line2.Y);
          D = new System.Windows.Point(line2.X + line2.Width, line2.Y);
        }
        else if (line2.Direction == LineDirections.vertical)
        {
          C = new System.Windows.Point(line2.X, line2.Y);
          D = new System.Windows.Point(line2.X, line2.Y + line2.Height);
        }
        else
        {
          // cannot handle other direction only horitontal and vertical are allowed
          return intersection;
        }

        // 2) compute the linear function mx + c for both lines
        // a) here for line1
        a1 = B.Y - A.Y;
        // Each line is written as a*x + m*y = c, with a = dy and m = -dx of its two points, so c
        // follows from either point.
        m1 = A.X - B.X;
        c1 = a1 * A.X + m1 * A.Y;

        // b) here for line2
        a2 = D.Y - C.Y;
        m2 = C.X - D.X;
        // Two horizontal lines both have a = 0, and a zero-length line has a = m = 0. In both
        // cases the determinant formed next is 0 and the sentinel is returned.
        c2 = a2 * C.X + m2 * C.Y;

        // 3) compute the interception point
        c3 = a1 * m2 - a2 * m1;

        // a) check for parallel lines or same lines
        // this case checks if the lines are parallel or rather equal.
        if (c3 == 0) // intersect of constant lines 
        {
          // eliminate this lines
          return intersection;
        }

        // b) here we compute the intersection S(S_x, S_y)
        S_x = (int)Math.Round((m2 * c1 - m1 * c2) / c3, 0);
        // Cramer's rule on the two equations: x = (m2*c1 - m1*c2)/det and y = (a1*c2 - a2*c1)/det.
        // The lines are treated as infinite, so the segments themselves need not reach the point.
        // Example: horizontal (100,50) width 200 gives a1 0, m1 -200, c1 -10000. Vertical (150,20)
        // height 100 gives a2 100, m2 0, c2 15000. Then det = 20000, x = 3000000/20000 = 150 and y
        // = 1000000/20000 = 50. Math.Round rounds halves to even.
        S_y = (int)Math.Round((a1 * c2 - a2 * c1) / c3, 0);

        // c) take the values out if intersection point is outside the image
        if ((S_x >= 0 && S_x < width) && (S_y >= 0 && S_y < height))
        {
          // Only points with 0 <= x < width and 0 <= y < height are returned. Anything outside the
          // image falls through to the sentinel.
          intersection = new System.Windows.Point(S_x, S_y);
          return intersection;
        }
     
      }
      catch (Exception error)
      {
        safeTrace("GetIntersectionPoint(Line, Line, int, int)", "exception occurs\r\n" + error.ToString());
        // On an exception the caller also gets the sentinel, so it cannot tell a failure from a
        // missing crossing.
        return new System.Windows.Point(-1, -1);
      }
      // Reached when the crossing lies outside the image.
      return intersection;
    }

    #endregion
    
    #region GetIntersectionPointForTypeDetection

    /// <summary>
    /// this method computes the intersecting point of two vectors: analytical 2D-geometry
    /// </summary>
    /// <param name="line1">input line1</param>
    /// <param name="line2">input line2</param>
    /// <param name="height">image height</param>
    /// <param name="width">image width</param>
    /// <returns>point of intersection</returns>
    private System.Windows.Point GetIntersectionPointForTypeDetection(Line line1, Line line2, int height, int width)
    {
      double a1, m1, a2, m2, c1, c2, c3, S_x, S_y; // for line equation
      // Same sentinel as GetIntersectionPoint.
      System.Windows.Point intersection = new System.Windows.Point(-1, -1);

      try
      {

        // 1) define the lines
        // a) which direction
        System.Windows.Point A, B, C, D; // we are in 2D-space

        if (line1.Direction == LineDirections.horizontal)
        {
          // Lines thicker than 10 pixels are moved to their centre line, so classification
          // measures from the middle of a wide stroke. Example: Y 50 with Height 14 gives y = 50 +
          // 7 = 57. A Height of exactly 10 keeps the top edge.
          if (line1.Height > 10)
          {
            A = new System.Windows.Point(line1.X, line1.Y + (int)Math.Floor((double)line1.Height / 2));
            B = new System.Windows.Point(line1.X + line1.Width, line1.Y + (int)Math.Floor((double)line1.Height / 2));
          }
          else
          {
            A = new System.Windows.Point(line1.X, line1.Y);
            B = new System.Windows.Point(line1.X + line1.Width, line1.Y);
          }
        }
        else if (line1.Direction == LineDirections.vertical)
        {
          // Same rule for a vertical line's Width. Width 21 gives X + 10.
          if (line1.Width > 10)
          {
            A = new System.Windows.Point(line1.X + (int)Math.Floor((double)line1.Width / 2), line1.Y);
            B = new System.Windows.Point(line1.X + (int)Math.Floor((double)line1.Width / 2), line1.Y + line1.Height);
          }
          else
          {
            A = new System.Windows.Point(line1.X, line1.Y);
            B = new System.Windows.Point(line1.X, line1.Y + line1.Height);
          }

        }
        else
        {
          // cannot handle other direction only horitontal and vertical are allowed
          return intersection;
        }
        // b) which direction
        if (line2.Direction == LineDirections.horizontal)
        {
          // line2 follows the same centre-line rule as line1.
          if (line2.Height > 10)
          {
            C = new System.Windows.Point(line2.X, line2.Y + (int)Math.Floor((double)line2.Height / 2));
            D = new System.Windows.Point(line2.X + line2.Width, line2.Y + (int)Math.Floor((double)line2.Height / 2));
          }
          else
          {
            C = new System.Windows.Point(line2.X, line2.Y);
            D = new System.Windows.Point(line2.X + line2.Width, line2.Y);
          }

        }
        else if (line2.Direction == LineDirections.vertical)
        {
          if (line2.Width > 10)
          {
            C = new System.Windows.Point(line2.X + (int)Math.Floor((double)line2.Width / 2), line2.Y);
            D = new System.Windows.Point(line2.X + (int)Math.Floor((double)line2.Width / 2), line2.Y + line2.Height);
          }
          else
          {
            C = new System.Windows.Point(line2.X, line2.Y);
            D = new System.Windows.Point(line2.X, line2.Y + line2.Height);
          }
        }
        else
        {
          // cannot handle other direction only horitontal and vertical are allowed
          return intersection;
        }

        // 2) compute the linear function mx + c for both lines
        // a) here for line1
        a1 = B.Y - A.Y;
        // From here the equations, the parallel check and the in-image check match
        // GetIntersectionPoint, applied to the shifted points.
        m1 = A.X - B.X;
        c1 = a1 * A.X + m1 * A.Y;

        // b) here for line2
        a2 = D.Y - C.Y;
        m2 = C.X - D.X;
        c2 = a2 * C.X + m2 * C.Y;

        // 3) compute the interception point
        c3 = a1 * m2 - a2 * m1;

        // a) check for parallel lines or same lines
        // this case checks if the lines are parallel or rather equal.
        if (c3 == 0) // intersect of constant lines 
        {
          // eliminate this lines
          return intersection;
        }

        // b) here we compute the intersection S(S_x, S_y)
        S_x = (int)Math.Round((m2 * c1 - m1 * c2) / c3, 0);
        // The result can differ from GetIntersectionPoint by up to half a line's thickness.
        // EditAnchorPoints uses this point only for GetAnchorPointType and places the new lines at
        // the edge-based point.
        S_y = (int)Math.Round((a1 * c2 - a2 * c1) / c3, 0);

        // c) take the values out if intersection point is outside the image
        if ((S_x >= 0 && S_x < width) && (S_y >= 0 && S_y < height))
        {
          intersection = new System.Windows.Point(S_x, S_y);
          return intersection;
        }
      }
      catch (Exception error)
      {
        safeTrace("GetIntersectionPoint(Line, Line, int, int)", "exception occurs\r\n" + error.ToString());
        return new System.Windows.Point(-1, -1);
      }
      // Also (-1,-1) when the crossing is outside the image. GetZone then most likely returns none
      // and the pair gets type None.
      return intersection;
    }


    #endregion
	}
}
