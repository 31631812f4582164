using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;
using BRAROZO.X4D.CAT.Internal;


namespace BRAROZO.X4D.CAT.FreeText
	{

	/// <summary>
	/// Read-only collection of characters, ordinary or fuzzy.
	/// </summary>
	public class FuzzyCharCollection : ReadOnlyCollection<FuzzyChar>
		{

		internal FuzzyCharCollection(IList<FuzzyChar> oList)
			: base(oList)
			{
			}

		internal string ToString(bool bBest)
			{

			string s = "";

			foreach (FuzzyChar c in this)
				{
				s += c.ToString(bBest);
				}

			return s;
			}


		/// <summary>
		/// Bounding box grown from each character; an empty collection gives the empty box.
		/// </summary>
		internal Box GetBox()
			{

			Box o = new Box();

			foreach (FuzzyChar c in this)
				{
				o.Swallow(c.GetBox());
				}

			return o;
			}

		/// <summary>
		/// Builds the n-th string from each character's n-th alternative; characters with fewer
		/// reuse their last one and those with none give the reject symbol.
		/// </summary>
		private ReadOnlyCollection<string> GetAlts()
			{

			List<string> o = new List<string>();
			bool bTryAdd = true;
			while(bTryAdd)
				{
				bTryAdd = false;
				string s = "";
				foreach(FuzzyChar c in this)
					{
					int i = c.AltCount();
					// Stops once no character has an n-th alternative, e.g. counts 2 and 3 give
					// three strings, the first character repeating its second reading in the
					// third.
					if(i > o.Count)
						{
						s += (new CharAlternative(c, o.Count)).Value;
						bTryAdd = true;
						}
					else if(i>0)
						{
						s += (new CharAlternative(c, i-1)).Value;
						}
					else
						{
						s += FreeText.RejectSymbol;
						}
					}
				if(bTryAdd)
					{
					o.Add(s);
					}
				}

			return new ReadOnlyCollection<string>(o);
			}



		/// <summary>
		/// Common bounding box of the characters.
		/// </summary>
		public Rectangle BoundingBox
			{
			get
				{
				return GetBox().Rectangle;
				}
			}


		/// <summary>
		/// Text of the all best alternative characters in the fuzzy characters.
		/// </summary>
		public string Value
			{
			get
				{
				return ToString(false);
				}
			}



		/// <summary>
		/// Text of the all alternative characters in the fuzzy characters.
		/// </summary>
		public override string ToString()
			{

			return ToString(true);
			}

		/// <summary>
		/// Gets all best alternatives for the whole character sequence.
		/// </summary>
		public ReadOnlyCollection<string> Alternatives
			{
			get
				{
				return GetAlts();
				}
			}


		/// <summary>
		/// User variable available for custom storing.
		/// </summary>
		public Object UserTag
			{
			get;
			set;
			}

		}	// FuzzyCharCollection


	}
