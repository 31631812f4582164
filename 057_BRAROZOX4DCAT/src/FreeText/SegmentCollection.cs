using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;
using BRAROZO.X4D.CAT.Internal;


namespace BRAROZO.X4D.CAT.FreeText
	{

	/// <summary>
	/// Read-only collection of segments.
	/// </summary>
	public class SegmentCollection : ReadOnlyCollection<Segment>
		{

		internal SegmentCollection(IList<Segment> oList)
			: base(oList)
			{
			}

		internal string ToString(bool bBest)
			{

			string s = "";
			bool bSep = false;
			foreach (Segment ss in this)
				{
				if (bSep)
					{
					// Segments are joined by a single space.
					s += " ";
					}
				s += ss.ToString(bBest);
				bSep = true;
				}

			return s;
			}


		/// <summary>
		/// Bounding box grown from each segment; an empty collection gives the empty box.
		/// </summary>
		internal Box GetBox()
			{

			Box o = new Box();
			foreach (Segment s in this)
				{
				o.Swallow(s.GetBox());
				}
			return o;
			}


		/// <summary>
		/// Common bounding box of the segments.
		/// </summary>
		public Rectangle BoundingBox
			{
			get
				{
				return GetBox().Rectangle;
				}
			}


		/// <summary>
		/// Text of the all best alternative characters in the segments.
		/// </summary>
		public string Value
			{
			get
				{
				return ToString(false);
				}
			}



		/// <summary>
		/// Text of the all alternative characters in the segments.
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

		}	// SegmentCollection


	}
