using BRAROZO.X4D.Serializer;
using System;
using System.Diagnostics;
using System.Linq;
using System.Windows;


namespace BRAROZO.X4D.LineDetection
{
	/// <summary>
	/// Connected lines object made of a horizontal and a vertical line
	/// and the reference point they determine.
	/// </summary>
	[Serializable]
	public class ConnectedLines : ISerialisable
	{
		#region Member Variables
		private AnchorPointDetection.AnchorPointType _AnchorPointType;
		//vertical and horizontal line for generating connected 
		private Line _HorizontalLine;
		private Line _VerticalLine;
		private Point _ReferencePoint;

		#endregion Member Variables

		/// <summary>
		/// default constructor
		/// </summary>
		public ConnectedLines()
			: base()
		{
			// Assigning through the properties runs UpdateReferencePoint, but the new lines are
			// 0x0, so the empty-line check returns early and ReferencePoint stays at (0,0).
			AnchorPointType = AnchorPointDetection.AnchorPointType.None;

			HorizontalLine = new Line();
			HorizontalLine.BoundingBoxChanged += new EventHandler(Handle_BoundingBoxChanged);

			VerticalLine = new Line();
			VerticalLine.BoundingBoxChanged += new EventHandler(Handle_BoundingBoxChanged);
		}

		#region Properties

		/// <summary>
		/// Returns the anchor point type.
		/// </summary>
		public AnchorPointDetection.AnchorPointType AnchorPointType
		{
			get { return _AnchorPointType; }
			set { _AnchorPointType = value; }
		}

		/// <summary>
		/// Returns the horizontal line. 
		/// </summary>
		public Line HorizontalLine
		{
			get { return _HorizontalLine; }
			set
			{
				// Only a different instance is subscribed and triggers a recompute. Assigning the
				// same line again does nothing.
				if (_HorizontalLine != value)
				{
					_HorizontalLine = value;
					// From here on, any change to the new line's X, Y, Width or Height recomputes
					// ReferencePoint.
					_HorizontalLine.BoundingBoxChanged += new EventHandler(Handle_BoundingBoxChanged);
					UpdateReferencePoint();
				}
			}
		}

		/// <summary>
		/// Returns the vertical line.
		/// </summary>
		public Line VerticalLine
		{
			get { return _VerticalLine; }
			set
			{
				if (_VerticalLine != value)
				{
					_VerticalLine = value;
					_VerticalLine.BoundingBoxChanged += new EventHandler(Handle_BoundingBoxChanged);
					UpdateReferencePoint();
				}
			}
		}

		/// <summary>
		/// Returns the reference point of the connected object.
		/// This point is determined by the horitonzal and vertical lines.
		/// </summary>
		public Point ReferencePoint
		{
			get { return _ReferencePoint; }
			// The public setter lets callers overwrite the computed point. The next bounding-box
			// change replaces it again.
			set { _ReferencePoint = value; }
		}

		#endregion Properties

		/// <summary>
		/// Writes a trace message prefixed with the class name.
		/// </summary>
		private void safeTrace(string source, string message)
		{
			Trace.WriteLine("BRAROZO.X4D.LineDetection::ConnectedLines: " + source + ": " + message + Environment.NewLine);
		}

		/// <summary>
		/// Runs synchronously inside a Line property setter. Exceptions are traced here so a failed
		/// recompute never reaches the code that set the coordinate.
		/// </summary>
		void Handle_BoundingBoxChanged(object sender, EventArgs evt)
		{
			try
			{
				UpdateReferencePoint();
			}
			catch (Exception e)
			{
				safeTrace("Handle_BoundingBoxChanged(object, EventArgs)", "exception occurs\r\n" + e.ToString());
			}
		}

		/// <summary>
		/// See <see cref="T:BRAROZO.X4D.ISerialisable" />
		/// </summary>
		/// <param name="node"></param>
		public void ReadValues(Node node)
		{
			int indexTarget;
			Node nodeTarget;
			try
			{
				// A missing key falls back to None rather than keeping the previous type. This
				// makes a read independent of the instance's earlier state.
				if (!node.TryGetValue("AnchorPointType", out indexTarget))
				{
					//To make instance of this class set to defaut value AnchorPointType explicitly
					_AnchorPointType = AnchorPointDetection.AnchorPointType.None;
				}
				else
				{
					_AnchorPointType = (AnchorPointDetection.AnchorPointType)indexTarget;
				}

				node.TryGetSubnode("HorizontalLine", out nodeTarget);
				// Line.ReadValues writes its fields directly, so BoundingBoxChanged is not raised;
				// ReferencePoint is recomputed once both lines are read.
				_HorizontalLine.ReadValues(nodeTarget);

				node.TryGetSubnode("VerticalLine", out nodeTarget);
				// Any exception from either line is caught below. A failure on the horizontal line
				// skips reading the vertical one.
				_VerticalLine.ReadValues(nodeTarget);
				UpdateReferencePoint();
			}
			catch (Exception e)
			{
				safeTrace("ReadValues(Node)", "exception occurs\r\n" + e.ToString());
			}
		}

		/// <summary>
		/// See <see cref="T:BRAROZO.X4D.ISerialisable" />
		/// </summary>
		/// <param name="node"></param>
		public void WriteValues(Node node)
		{
			try
			{
				int indexTarget = (int)_AnchorPointType;
				// The type is stored as its integer value, so renumbering the enum changes how
				// saved settings load.
				node.AddValue("AnchorPointType", indexTarget);

				Node nodeTarget = node.AddSubnode("HorizontalLine");
				_HorizontalLine.WriteValues(nodeTarget);

				nodeTarget = node.AddSubnode("VerticalLine");
				_VerticalLine.WriteValues(nodeTarget);
			}
			catch (Exception e)
			{
				safeTrace("WriteValues(Node)", "exception occurs\r\n" + e.ToString());
			}
		}

		private void UpdateReferencePoint()
		{
			try
			{
				//nothing update if one of lines is empty.

				if (HorizontalLine.Width <= 0 || HorizontalLine.Height <= 0
					|| VerticalLine.Width <= 0 || VerticalLine.Height <= 0)
				{
					// A line with no area is treated as not yet detected. ReferencePoint keeps its
					// last value instead of being reset.
					return;
				}

				double x, y;
				// The point is the centre of the smallest box enclosing both lines. Horizontal
				// X=10,Y=50,W=100,H=4 and vertical X=20,Y=0,W=4,H=120 give left 10, right 110, top
				// 0, bottom 120, so the point is (60,60).
				var top = Math.Min(HorizontalLine.Y, VerticalLine.Y);
				var left = Math.Min(HorizontalLine.X, VerticalLine.X);
				var right = Math.Max(HorizontalLine.X + HorizontalLine.Width, VerticalLine.X + VerticalLine.Width);
				var bottom = Math.Max(HorizontalLine.Y + HorizontalLine.Height, VerticalLine.Y + VerticalLine.Height);

				//calcurate reference point from Horizontal and vertical lines
				x = Math.Floor(left + (right - left) / 2D);
				// Floor drops half pixels. A span from 10 to 115 has centre 62.5, which becomes
				// 62.
				y = Math.Floor(top + (bottom - top) / 2D);
				ReferencePoint = new Point(x, y);
			}
			catch (Exception e)
			{
				safeTrace("UpdateReferencePoint()", "exception occurs\r\n" + e.ToString());
			}
		}
	}
}
