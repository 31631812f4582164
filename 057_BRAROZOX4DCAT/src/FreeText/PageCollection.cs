using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;


namespace BRAROZO.X4D.CAT.FreeText
	{

	/// <summary>
	/// Read-only collection of pages.
	/// </summary>
	public class PageCollection : ReadOnlyCollection<Page>
		{

		internal PageCollection(IList<Page> oList)
			: base(oList)
			{
			}

		/// <summary>
		/// bBest false yields the best reading; true asks for all alternatives.
		/// </summary>
		internal string ToString(bool bBest)
			{

			string s = "";

			bool bSep = false;
			foreach (Page p in this)
				{
				if (bSep)
					{
					// Pages are separated by a form feed, with none after the last.
					s += "\f";
					}
				s += p.Lines.ToString(bBest);
				bSep = true;
				}

			return s;
			}


		/// <summary>
		/// Text of the all best alternative characters in the pages.
		/// </summary>
		public string Value
			{
			get
				{
				return ToString(false);
				}
			}



		/// <summary>
		/// Text of the all alternative characters in the pages.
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

		}	// PageCollection


	}
