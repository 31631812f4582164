using BRAROZO.X4D.Serializer;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Windows;

namespace BRAROZO.X4D.LineDetection
{
	/// <summary>
	/// Line object for Image Processing.
	/// Holds the direction and the bounding box of a line.
	/// </summary>

	[Serializable]
	public class Line
	{
		#region Member Variables
		private AnchorPointDetection.LineDirections _Direction;
		private int _Height;
		private int _Width;
		private int _X;
		private int _Y;
		#endregion Member Variables

		/// <summary>
		/// default constructor
		/// </summary>
		public Line()
		{
			Direction = AnchorPointDetection.LineDirections.undefined;
			X = 0;
			Y = 0;
			Width = 0;
			Height = 0;
		}

		#region Properteis

		/// <summary>
		/// Returns the direction of the line.
		/// </summary>
		public AnchorPointDetection.LineDirections Direction
		{
			get { return _Direction; }
			set { _Direction = value; }
		}
		public int Height
		{
			get { return _Height; }
			set 
			{
				// The event fires only on an actual change, so writing the same value again causes
				// no recompute in listeners.
				if (_Height != value)
				{
					_Height = value;
					if (BoundingBoxChanged != null)
					{
						// Each of the four coordinates raises its own event. Setting X, Y, Width
						// and Height in turn therefore notifies listeners four times, once with
						// each partly updated box.
						BoundingBoxChanged(this, new EventArgs());
					}
				}
			}
		}
		public int Width
		{
			get { return _Width; }
			set 
			{
				if (_Width != value)
				{
					_Width = value;
					if (BoundingBoxChanged != null)
					{
						BoundingBoxChanged(this, new EventArgs());
					}
				}
			}
		}
		public int X
		{
			get { return _X; }
			set 
			{
				if (_X != value)
				{
					_X = value;
					if (BoundingBoxChanged != null)
					{
						BoundingBoxChanged(this, new EventArgs());
					}
				}
			}
		}
		public int Y
		{
			get { return _Y; }
			set 
			{
				if (_Y != value)
				{
					_Y = value;
					if (BoundingBoxChanged != null)
					{
						BoundingBoxChanged(this, new EventArgs());
					}
				}
			}
		}
		#endregion Properties

		/// <summary>
		/// Writes a trace message prefixed with the class name.
		/// </summary>
		private void safeTrace(string source, string message)
		{
			Trace.WriteLine("BRAROZO.X4D.LineDetection::Line: " + source + ": " + message + Environment.NewLine);
		}

		#region Events
		public event EventHandler BoundingBoxChanged;
		#endregion Events

		/// <summary>
		/// See <see cref="T:BRAROZO.X4D.ISerialisable" />
		/// </summary>
		/// <param name="node"></param>
		public void ReadValues(Node node)
		{
			try
			{
				int indexTarget;

				if (!node.TryGetValue("Direction", out indexTarget))
				{
					//To make instance of this class set to defaut value Direction explicitly
					_Direction = AnchorPointDetection.LineDirections.undefined; 
				}
				else
				{
					_Direction = (AnchorPointDetection.LineDirections)indexTarget;
				}

				// These reads use the backing fields, not the properties, so loading a line raises
				// no BoundingBoxChanged.
				if (!node.TryGetValue("HEIGHT", out _Height))
				{
					//To make instance of this class set to defaut value Height explicitly
					_Height = 0;

				}

				if (!node.TryGetValue("WIDTH", out _Width))
				{
					//To make instance of this class set to defaut value Width explicitly
					_Width = 0;
				}

				if (!node.TryGetValue("X", out _X))
				{
					//To make instance of this class set to defaut value X explicitly
					_X = 0;
				}

				if (!node.TryGetValue("Y", out _Y))
				{
					//To make instance of this class set to defaut value Y explicitly
					_Y = 0;
				}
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
				int indexTarget = (int)_Direction;
				node.AddValue("Direction", indexTarget);
				// The key names here must match the ones read in ReadValues exactly, including
				// their upper-case spelling.
				node.AddValue("HEIGHT", _Height);
				node.AddValue("WIDTH", _Width);
				node.AddValue("X", _X);
				node.AddValue("Y", _Y);
			}
			catch (Exception e)
			{
				safeTrace("WriteValues(Node)", "exception occurs\r\n" + e.ToString());
			}
		}
	}

	/// <summary>
	/// LineList obejct 
	/// </summary>
	public class LineList : List<Line>, ISerialisable
	{
		/// <summary>
		/// Writes a trace message prefixed with the class name.
		/// </summary>
		private void safeTrace(string source, string message)
		{
			Trace.WriteLine("BRAROZO.X4D.LineDetection::LineList: " + source + ": " + message + Environment.NewLine);
		}

		/// <summary>
		/// Returns copy of itself
		/// </summary>
		/// <returns>itself</returns>
		public LineList Copy()
		{
			// The new list holds the same Line instances, not copies. Changing a line through the
			// copy also changes it in this list and notifies its listeners.
			LineList listTarget = new LineList();
			try
			{
				foreach (Line lineArea in this.ToList())
				{
					listTarget.Add(lineArea);
				}
			}
			catch (Exception e)
			{
				safeTrace("Copy()", "exception occurs\r\n" + e.ToString());
				// Callers receive null rather than a partial list when copying fails.
				return null;
			}

			return listTarget;
		}

		#region LineList
		/// <summary>
		/// See <see cref="T:BRAROZO.X4D.ISerialisable" />
		/// </summary>
		/// <param name="node"></param>
		public void ReadValues(Node node)
		{
			int iCountLineObject;
			Line line;
			Node nodeTarget = new Node();
			try
			{
				// Clearing first means a read that fails partway leaves only the lines added
				// before the failure.
				this.Clear();

				//Create line object from nodes of node contain list
				iCountLineObject = node.GetSubnodeCount("Line");
				// Subnodes are read by index in the order they were written. This matches the
				// order WriteValues adds them.
				for (int iCount = 0; iCount < iCountLineObject; iCount++)
				{
					// A single Node instance is passed by ref and reused for every index. Each
					// Line finishes reading it before the next call refills it.
					node.TryGetSubnode("Line", iCount, out nodeTarget);
					line = new Line();
					line.ReadValues(nodeTarget);
					this.Add(line);
				}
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
				Node nodeTarget;
				foreach (Line line in this)
				{
					// Each line gets its own subnode, all named "Line", because ReadValues counts
					// and indexes them by that name.
					nodeTarget = node.AddSubnode("Line");
					line.WriteValues(nodeTarget);
				}
			}
			catch (Exception e)
			{
				safeTrace("WriteValues(Node)", "exception occurs\r\n" + e.ToString());
			}
		}
		#endregion LineList
	}
}
