using System;
using System.Collections.Generic;
using System.Drawing;
using BRAROZO.X4D.CAT.Internal;


namespace BRAROZO.X4D.CAT.FreeText
	{
	/// <summary>
	/// Generic input region.
	/// </summary>
	public class Region
		{

		/// <summary>
		/// Rectangles whose content is selected; an empty list does not restrict the area at all.
		/// </summary>
		List<Box> _oInclBoxes = new List<Box>();
		/// <summary>
		/// Rectangles removed from the selection; they keep the Percent units of the inclusion
		/// list.
		/// </summary>
		List<Box> _oExclBoxes = new List<Box>();


		/// <summary>
		/// Creates a copy of this region.
		/// </summary>
		private Region Clone()
			{

			// Deep copy: boxes are copied one by one so edits to the clone never reach this
			// region's boxes.
			Region o = new Region();

			o.Capturing = Capturing;
			o.FirstPage = FirstPage;
			o.PageCount = PageCount;
			o.Percent = Percent;

			foreach(Box c in _oInclBoxes)
				{
				o._oInclBoxes.Add(c.Copy());
				}
			foreach (Box c in _oExclBoxes)
				{
				o._oExclBoxes.Add(c.Copy());
				}

			return o;
			}


		/// <summary>
		/// Converts percent region to the dots.
		/// </summary>
		internal Region FromPercent(int iWidth, int iHeight)
			{

			// Returns this same instance, not a copy, when coordinates are already in dots, so
			// callers must not mutate the result.
			if(!Percent)
				{
				return this;
				}

			// Percent is left false on the result because the converted boxes are in dots.
			Region o = new Region();

			o.Capturing = Capturing;
			o.FirstPage = FirstPage;
			o.PageCount = PageCount;

			foreach (Box c in _oInclBoxes)
				{
				o._oInclBoxes.Add(c.FromPercent(iWidth, iHeight));
				}
			foreach (Box c in _oExclBoxes)
				{
				o._oExclBoxes.Add(c.FromPercent(iWidth, iHeight));
				}

			return o;
			}



		/// <summary>
		/// Percent and dot rectangles cannot be combined without page size, so mixing them is
		/// rejected.
		/// </summary>
		private void CheckPercentFlag(Region o)
			{

			if(o.Percent != Percent)
				{
				throw Msg.Exception("Regions with different Percent flag cannot be intersected");
				}
			}

		/// <summary>
		/// Sets this region to the intersection of itself and region o.
		/// </summary>
		/// <param name="o">Second operand of the intersection.</param>
		/// <param name="iPageCnt">Document page count.</param>
		/// <returns>False if the intersection is empty.</returns>
		internal bool Intersect(Region o, int iPageCnt)
			{

			// Page range is resolved against the document first; an empty own range clears the
			// region and needs no look at o.
			int iBeg = PageBeg(iPageCnt);
			int iEnd = PageEnd(iPageCnt);

			if (iBeg >= iEnd)
				{
				Clear();
				return false;
				}

			// A null operand restricts nothing, so the own range stands as it is.
			if(o==null)
				{
				return true;
				}

			// Narrows to the overlap, e.g. own pages 2..10 and o pages 5..20 give 5..10.
			if(iBeg < o.PageBeg(iPageCnt))
				{
				iBeg = o.PageBeg(iPageCnt);
				}

			if (iEnd > o.PageEnd(iPageCnt))
				{
				iEnd = o.PageEnd(iPageCnt);
				}

			Box[] aBoxAnd, aBoxSub;

			// A single default Box marks the region as suppressing everything, unlike the empty
			// list which means everything.
			if(iBeg >= iEnd)
				{
				Clear();
				_oInclBoxes.AddRange(new Box[]{new Box()});	// all suppressed
				return false;
				}
			else
				{
				FirstPage = iBeg;
				PageCount = iEnd - iBeg;
				}

			if(o._oInclBoxes.Count>0)
				{
				if(_oInclBoxes.Count==0)
					{
					// Shares o's list, so later edits to either region's inclusion boxes affect
					// both.
					_oInclBoxes = o._oInclBoxes;	// shallow copy
					// The flag check is only needed when this region already has exclusion boxes
					// in its own units.
					if(_oExclBoxes.Count>0)
						{
						CheckPercentFlag(o);
						}
					Percent = o.Percent;
					}
				else
					{
					CheckPercentFlag(o);
					aBoxAnd = Glb.Intersection(GetInclBoxes(), o.GetInclBoxes());
					_oInclBoxes.Clear();
					if(aBoxAnd.Length>0)
						{
						_oInclBoxes.AddRange(aBoxAnd);
						// An empty first box from the intersection means nothing remains to
						// select.
						if (aBoxAnd[0].IsEmpty)
							{
							return false;
							}
						}
					}
				}

			if(o._oExclBoxes.Count>0)
				{
				if (_oExclBoxes.Count == 0)
					{
					// Shares o's list, as with the inclusion boxes.
					_oExclBoxes = o._oExclBoxes;	// shallow copy
					if (_oInclBoxes.Count > 0)
						{
						CheckPercentFlag(o);
						}
					Percent = o.Percent;
					}
				else
					{
					CheckPercentFlag(o);
					aBoxSub = Glb.Intersection(this.GetExclBoxes(), o.GetExclBoxes());
					_oExclBoxes.Clear();
					// An empty exclusion intersection excludes nothing, so the list is left empty.
					if(aBoxSub.Length>0 && !aBoxSub[0].IsEmpty)
						{
						_oExclBoxes.AddRange(aBoxSub);
						}
					}
				}

			return true;
			}

		/// <summary>
		/// Removes redundant page subrange and inclusion/exclusion rectangles,
		/// e.g. generated by initial clearing of the caching mechanism.
		/// </summary>
		/// <param name="iPageCnt">Document page count.</param>
		internal void Shrink(int iPageCnt)
			{

			// A range covering the whole document is stored as 0, meaning all pages.
			if(PageCount==iPageCnt)
				{
				PageCount = 0;
				}

			_oInclBoxes = SelectNonTrivial(_oInclBoxes);
			_oExclBoxes = SelectNonTrivial(_oExclBoxes);
			}


		/// <summary>
		/// Drops rectangles which do not effectively restrict anything.
		/// </summary>
		/// <param name="oSrc">List of rectangles.</param>
		/// <returns>Filtered rectangle list.</returns>
		private List<Box> SelectNonTrivial(List<Box> oSrc)
			{

			// Scans first so the original list is returned unchanged when every box counts.
			bool bEq = true;

			// The condition is re-evaluated after each step, so the loop stops at the first
			// trivial box.
			for(int i = 0; bEq && i < oSrc.Count; bEq=BoxIsNonTrivial(oSrc[i]), i++)
				{
				}

			if(bEq)
				{
				return oSrc;
				}
			else
				{
				List<Box> o = new List<Box>();

				for(int i = 0; i < oSrc.Count; i++)
					{
					Box x = oSrc[i];
					if(BoxIsNonTrivial(x))
						{
						o.Add(x);
						}
					}

				return o;
				}
			}


		/// <summary>
		/// Null or zero-size boxes restrict nothing; in percent mode a 0,0,100,100 box covers the
		/// whole page.
		/// </summary>
		private bool BoxIsNonTrivial(Box oBox)
			{

			if (oBox == null || oBox.H == 0 || oBox.W == 0)
				{
				return false;
				}
			if(!Percent)
				{
				return true;
				}
			else
				{
				return oBox.X != 0 || oBox.Y != 0 || oBox.H != 100 || oBox.W != 100;
				}
			}



		/// <summary>
		/// A null region selects everything, like a trivial one.
		/// </summary>
		internal static bool IsTrivial(Region o)
			{

			return o == null || o.IsTrivial();
			}

		private bool IsTrivial(List<Box> oBoxArr)
			{

			if (oBoxArr == null)
				{
				return true;
				}

			foreach(Box x in oBoxArr)
				{
				if(BoxIsNonTrivial(x))
					{
					return false;
					}
				}

			return true;
			}

		internal bool IsTrivial()
			{

			// Trivial means all pages and no effective box, so it has nothing to serialize.
			return FirstPage == 0 && PageCount == 0 && IsTrivial(_oInclBoxes) && IsTrivial(_oExclBoxes);
			}

		internal int PageBeg(int iPageCnt)
			{

			// A start beyond the document is capped to iPageCnt, making the range empty.
			int i = Pages.PageBeg(FirstPage, iPageCnt);

			if (i <= iPageCnt)
				{
				return i;
				}
			else
				{
				return iPageCnt;	// capping
				}
			}

		/// <summary>
		/// Returns page index of the end of the first subrange of specified region
		/// or the end of document -- whichever is reached earlier.
		/// </summary>
		/// <param name="iPageCnt">Document page count.</param>
		internal int PageEnd(int iPageCnt)
			{

			// A positive PageCount counts from the resolved start, e.g. start 3 and count 4 gives
			// end 7 when the document has at least 7 pages.
			int i = PageCount > 0 ? PageBeg(iPageCnt) + PageCount : Pages.PageEnd(PageCount, iPageCnt);

			if(i <= iPageCnt)
				{
				return i;
				}
			else
				{
				return iPageCnt;	// capping
				}
			}
 
		internal bool CheckPage(int iPage, int iPageCnt)
			{

			// End is exclusive.
			return	iPage >= PageBeg(iPageCnt) &&
					iPage <  PageEnd(iPageCnt);
			}

		internal static bool CheckPage(Region oRegion, int iPage, int iPageCnt)
			{

			if(oRegion!=null)
				{
				return oRegion.CheckPage(iPage, iPageCnt);
				}
			else
				{
				// Without a region every page of the document is accepted.
				return iPage>=0 && iPage<iPageCnt;
				}
			}


		/// <summary>
		/// Low two bits of Capturing.
		/// </summary>
		internal int SnippingMode
			{
			get
				{
				return ((int)Capturing & 3);
				}
			}

		/// <summary>
		/// Bits above the low two of Capturing, e.g. 9 gives mode 1 and items 2.
		/// </summary>
		internal int SnippingItems
			{
			get
				{
				return ((int)Capturing >> 2);
				}
			}

		internal void DumpCfg(Data oData)
			{
			if (!oData.IsNode())
				{
				oData.SetToRoot();
				}

			// Nothing is written for a trivial region.
			if (IsTrivial())
				{
				return;
				}

			if (SnippingMode != 0)
				{
				oData.CreateChildInt("SnippingMode", SnippingMode);
				}
			if (SnippingItems != 0)
				{
				oData.CreateChildInt("SnippingItems", SnippingItems);
				}

			if (_oInclBoxes.Count>0)
				{
				oData.SetToNewSucc("InclGeom");
				if(Percent)
					{
					oData.CreateChildBool("Percent", true);
					}

				for(int i=0; i < _oInclBoxes.Count; i++)
					{
					oData.SetToNewSucc("Range");
					Box o = _oInclBoxes[i];
					if(o.X0!=0)
						{
						oData.CreateChildInt("Left", o.X0);
						}
					if (o.Y0 != 0)
						{
						oData.CreateChildInt("Top", o.Y0);
						}
					// Full-page width or height in percent is omitted as the default.
					if (o.W != 0 && (!Percent || o.W!=100))
						{
						oData.CreateChildInt("Width", o.W);
						}
					if (o.H != 0 && (!Percent || o.H!=100))
						{
						oData.CreateChildInt("Height", o.H);
						}
					// The page range is repeated in every Range node because each range carries
					// its own pages.
					if (FirstPage != 0)
						{
						oData.CreateChildInt("PageBeg", FirstPage);
						}
					if (PageCount != 0)
						{
						oData.CreateChildInt("PageCnt", PageCount);
						}
					oData.SetToPred();
					}
				oData.SetToPred();
				}
			else if(FirstPage!=0 || PageCount!=0)
				{
				oData.SetToNewSucc("InclGeom");
				oData.SetToNewSucc("Range");
				if (FirstPage != 0)
					{
					oData.CreateChildInt("PageBeg", FirstPage);
					}
				if (PageCount != 0)
					{
					oData.CreateChildInt("PageCnt", PageCount);
					}
				oData.SetToPred();
				oData.SetToPred();
				}

			if (_oExclBoxes.Count > 0)
				{
				oData.SetToNewSucc("ExclGeom");

				for(int i=0; i < _oExclBoxes.Count; i++)
					{
					oData.SetToNewSucc("Range");
					Box o = _oExclBoxes[i];
					if (o.X0 != 0)
						{
						oData.CreateChildInt("Left", o.X0);
						}
					if (o.Y0 != 0)
						{
						oData.CreateChildInt("Top", o.Y0);
						}
					if (o.W != 0)
						{
						oData.CreateChildInt("Width", o.W);
						}
					if (o.H != 0)
						{
						oData.CreateChildInt("Height", o.H);
						}
					if (FirstPage != 0)
						{
						oData.CreateChildInt("PageBeg", FirstPage);
						}
					if (PageCount != 0)
						{
						oData.CreateChildInt("PageCnt", PageCount);
						}
					oData.SetToPred();
					}
				oData.SetToPred();
				}
			}


		private const string CsTgRegion			= "Region";
		private const string CsTgCapturing		= "Capturing";
		private const string CsTgFirstPage		= "FirstPage";
		private const string CsTgPageCount		= "PageCount";
		private const string CsTgPercent		= "Percent";
		private const string CsTgIncludingBox	= "IncludingBox";
		private const string CsTgExcludingBox	= "ExcludingBox";
		private const string CsTgX				= "X";
		private const string CsTgY				= "Y";
		private const string CsTgWidth			= "Width";
		private const string CsTgHeight			= "Height";


		private static void WriteBoxToXML(Box oBox, Data oData)
			{

			if (oBox.X0 != 0)
				{
				oData.CreateChildStr(CsTgX, oBox.X0.ToString());
				}

			if(oBox.Y0!=0)
				{
				oData.CreateChildStr(CsTgY, oBox.Y0.ToString());
				}

			if(oBox.W!=0)
				{
				oData.CreateChildStr(CsTgWidth, oBox.W.ToString());
				}

			if(oBox.H!=0)
				{
				oData.CreateChildStr(CsTgHeight, oBox.H.ToString());
				}
			}

		private static void WriteBoxListoXML(List<Box> oBoxArr, string sName, Data oData)
			{

			for(int i=0; i < oBoxArr.Count; i++)
				{
				oData.SetToNewSucc(sName);

				WriteBoxToXML(oBoxArr[i], oData);

				oData.SetToPred();
				}
			}

		internal void WriteToXML(Data oData)
			{
			if (!oData.IsNode())
				{
				oData.SetToRoot();
				}

			if (IsTrivial())
				{
				return;
				}

			oData.SetToNewSucc(CsTgRegion);

			if (Capturing!= 0)
				{
				oData.CreateChildStr(CsTgCapturing, Capturing.ToString());
				}

			if (FirstPage != 0)
				{
				oData.CreateChildStr(CsTgFirstPage, FirstPage.ToString());
				}

			if (PageCount != 0)
				{
				oData.CreateChildStr(CsTgPageCount, PageCount.ToString());
				}

			if (Percent)
				{
				oData.CreateChildStr(CsTgPercent, true.ToString());
				}

			WriteBoxListoXML(_oInclBoxes, CsTgIncludingBox, oData);
			WriteBoxListoXML(_oExclBoxes, CsTgExcludingBox, oData);

			oData.SetToPred();
			}


		internal void LoadFromXML(Data oData)
			{

			// State is reset even when nothing is loaded, so a missing node yields the default
			// region.
			Reset();

			if(oData==null || !oData.IsNode())
				{
				return;
				}
			if(!oData.SetToSucc(CsTgRegion))
				{
				return;
				}

			string s = oData.GetChildValStr(CsTgCapturing, CapturingMode.AllTouchingChars.ToString());
			// Enum.Parse ignores case here and throws on a name that is not a CapturingMode.
			Capturing = (CapturingMode)Enum.Parse(typeof(CapturingMode), s, true);

			FirstPage = Data.ReadChildInt(oData, CsTgFirstPage, 0);
			PageCount = Data.ReadChildInt(oData, CsTgPageCount, 0);
			Percent = Data.ReadChildBool(oData, CsTgPercent, false);

			int[] r = oData.GetNamedSuccArr(CsTgIncludingBox);
			if(r!=null)
				{
				foreach(int i in r)
					{
					oData.SetToNode(i);

					Box o = new Box();
					o.X0 = Data.ReadChildInt(oData, CsTgX, 0);
					o.Y0 = Data.ReadChildInt(oData, CsTgY, 0);
					// Width and height are stored; the box edges are rebuilt from the origin.
					o.X1 = o.X0 + Data.ReadChildInt(oData, CsTgWidth, 0);
					o.Y1 = o.Y0 + Data.ReadChildInt(oData, CsTgHeight, 0);
					_oInclBoxes.Add(o);

					oData.SetToPred();
					}
				}

			r = oData.GetNamedSuccArr(CsTgExcludingBox);
			if (r != null)
				{
				foreach (int i in r)
					{
					oData.SetToNode(i);

					Box o = new Box();
					o.X0 = Data.ReadChildInt(oData, CsTgX, 0);
					o.Y0 = Data.ReadChildInt(oData, CsTgY, 0);
					o.X1 = o.X0 + Data.ReadChildInt(oData, CsTgWidth, 0);
					o.Y1 = o.Y0 + Data.ReadChildInt(oData, CsTgHeight, 0);
					_oExclBoxes.Add(o);

					oData.SetToPred();
					}
				}


			// Leaves the Region node entered by SetToSucc above.
			oData.SetToPred();

			// With page count 0 only trivial boxes are dropped; the page range is kept.
			Shrink(0);
			}


		internal Box[] GetInclBoxes()
			{

			return _oInclBoxes.ToArray();
			}

		internal Box[] GetExclBoxes()
			{

			return _oExclBoxes.ToArray();
			}

		private Rectangle[] GetInclRectangles()
			{

			Rectangle[] r = new Rectangle[_oInclBoxes.Count];
			for (int i = 0; i < _oInclBoxes.Count; i++)
				{
				r[i] = _oInclBoxes[i].Rectangle;
				}
			return r;
			}
		private Rectangle[] GetExclRectangles()
			{

			Rectangle[] r = new Rectangle[_oExclBoxes.Count];
			for (int i = 0; i < _oExclBoxes.Count; i++)
				{
				r[i] = _oExclBoxes[i].Rectangle;
				}
			return r;
			}

		private void SetInclRectangles(Rectangle[] oRectangles)
			{

			// Replaces the list, so boxes shared with another region by Intersect are not altered.
			_oInclBoxes = new List<Box>(oRectangles.Length);

			foreach(Rectangle r in oRectangles)
				{
				Box o = new Box();
				o.Rectangle = r;
				_oInclBoxes.Add(o);
				}
			}

		private void SetExclRectangles(Rectangle[] oRectangles)
			{

			_oExclBoxes = new List<Box>(oRectangles.Length);

			foreach (Rectangle r in oRectangles)
				{
				Box o = new Box();
				o.Rectangle = r;
				_oExclBoxes.Add(o);
				}
			}

		private void Swap()
			{

			List<Box> o = _oInclBoxes;
			_oInclBoxes = _oExclBoxes;
			_oExclBoxes = o;
			}

		private void Reset()
			{
			_oInclBoxes = new List<Box>();
			_oExclBoxes = new List<Box>();
			FirstPage = 0;
			PageCount = 0;
			Capturing = CapturingMode.AllTouchingChars;
			}

		private void AddIncls(Rectangle[] oRects)
			{

			foreach(Rectangle r in oRects)
				{
				Box o = new Box();
				o.Rectangle = r;
				_oInclBoxes.Add(o);
				}
			}

		private void AddExcls(Rectangle[] oRects)
			{

			foreach (Rectangle r in oRects)
				{
				Box o = new Box();
				o.Rectangle = r;
				_oExclBoxes.Add(o);
				}
			}

		/// <summary>
		/// Adds the given Box objects themselves, not copies.
		/// </summary>
		internal void AddIncls(Box[] oBoxes)
			{

			foreach(Box o in oBoxes)
				{
				_oInclBoxes.Add(o);
				}
			}

		internal void AddExcls(Box[] oBoxes)
			{

			foreach (Box o in oBoxes)
				{
				_oExclBoxes.Add(o);
				}
			}





		public Region()
			{
			}

		public Region(Rectangle oRectangle)
			{

			AddIncludingRectangle(oRectangle);
			}

		public Region(Rectangle[] oRectangles)
			{

			AddIncludingRectangles(oRectangles);
			}



		/// <summary>
		/// Empties area and page specification of this region
		/// and resets the capturing mode.
		/// </summary>
		public void Clear()
			{

			Reset();
			}

		/// <summary>
		/// Swaps inclusion/exclusion collections.
		/// </summary>
		public void Invert()
			{

			Swap();
			}


		/// <summary>
		/// Rectangular areas with unambiguous meaning with respect to inclusion.
		/// </summary>
		public Rectangle[] IncludingBoundingBoxes	{	get { return GetInclRectangles();		}	
													set { SetInclRectangles(value);			}	}

		/// <summary>
		/// Rectangular areas with unambiguous meaning with respect to exclusion.
		/// </summary>
		public Rectangle[] ExcludingBoundingBoxes   {	get { return GetExclRectangles();		}	
													set { SetExclRectangles(value);			}	}

		/// <summary>
		/// Addss list of rectangular areas with unambiguous meaning with respect to inclusion.
		/// </summary>
		public void AddIncludingRectangles(Rectangle[] oRectangles)
			{

			AddIncls(oRectangles);
			}

		/// <summary>
		/// Adds rectangular area with unambiguous meaning with respect to inclusion.
		/// </summary>
		public void AddIncludingRectangle(Rectangle oRectangle)
			{

			AddIncls(new Rectangle[]{oRectangle});
			}

		/// <summary>
		/// Adds list of rectangular areas with unambiguous meaning with respect to exclusion.
		/// </summary>
		public void AddExcludingRectangles(Rectangle[] oRectangles)
			{

			AddExcls(oRectangles);
			}

		/// <summary>
		/// Adds rectangular area with unambiguous meaning with respect to exclusion.
		/// </summary>
		public void AddExcludingRectangle(Rectangle oRectangle)
			{

			AddExcls(new Rectangle[]{oRectangle});
			}




		/// <summary>
		/// Specifies which characters would be captured if a part
		/// of them is included into the area.
		/// Capturing modes are substituted with context dependent constants.
		/// Raw numbers are also allowed.
		/// Captured characters are returned in greater elements of FuzzyText.
		/// Elements smaller then the captured boundaries are returned as well.
		/// However, if smaller elements are larger (e.g. capturing a line
		/// means returning a page with its all lines not only the captured
		/// one) then the token Function points to one of the new hierarchy
		/// elementss.
		/// </summary>
		public CapturingMode Capturing
			{
			get;
			set;
			}


		/// <summary>
		/// Index of the first page of the first range
		/// of the first rectangle (0 based.)
		/// </summary>
		public int FirstPage { get; set; }
		 
		/// <summary>
		/// Number of pages in the range following page FirstPage.
		/// If it is 0 or negative then all available pages following
		/// FirstPage are included into the range.
		/// </summary>
		public int PageCount { get; set; }
 

		/// <summary>
		/// Specifies whether the rectangles are given in percent
		/// of the page size.
		/// </summary>
		public bool Percent { get; set; }



		/// <summary>
		/// Clones the object. It is useful for OCR servers
		/// to prevent the clients from unpredicted impact
		/// to one another through the OCR objects.
		/// </summary>
		/// <param name="o">Original region to copy.</param>
		/// <returns>Copy of the passed object.</returns>
		public static Region Copy(Region o)
			{

			if(o!=null)
				{
				return o.Clone();
				}
			else
				{
				return null;
				}
			}


		}	// Region


	}
