using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;
using BRAROZO.X4D.CAT.Internal;


namespace BRAROZO.X4D.CAT.FreeText
	{

	/// <summary>
	/// Read-only collection of lines.
	/// </summary>
	public class LineCollection : ReadOnlyCollection<Line>
		{

		internal LineCollection(IList<Line> oList)
			: base(oList)
			{
			}

		internal string ToString(bool bBest)
			{

			string s = "";
			bool bSep = false;
			foreach (Line l in this)
				{
				if (bSep)
					{
					// Lines are separated by a newline, with none after the last.
					s += "\n";
					}
				s += l.Segments.ToString(bBest);
				bSep = true;
				}

			return s;
			}


		/// <summary>
		/// Starts from an empty box and grows it to hold every line; an empty collection gives the
		/// empty box.
		/// </summary>
		internal Box GetBox()
			{

			Box o = new Box();
			foreach (Line l in this)
				{
				o.Swallow(l.GetBox());
				}
			return o;
			}


		/// <summary>
		/// Common bounding box of the lines.
		/// </summary>
		public Rectangle BoundingBox
			{
			get
				{
				return GetBox().Rectangle;
				}
			}


		/// <summary>
		/// Text of the all best alternative characters in the lines.
		/// </summary>
		public string Value
			{
			get
				{
				return ToString(false);
				}
			}



		/// <summary>
		/// Text of the all alternative characters in the lines.
		/// </summary>
		public override string ToString()
			{

			return ToString(true);
			}


		/// <summary>
		/// User variable available for custom storing.
		/// </summary>
		public Object UserTag
			{
			get;
			set;
			}

		}	// LineCollection


	}
