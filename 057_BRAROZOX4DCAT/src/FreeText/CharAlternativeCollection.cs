using System.Collections.Generic;
using System.Collections.ObjectModel;


namespace BRAROZO.X4D.CAT.FreeText
	{
	/// <summary>
	/// Read-only collection of multiple choice items.
	/// </summary>
	public class CharAlternativeCollection : ReadOnlyCollection<CharAlternative>
		{

		internal CharAlternativeCollection(IList<CharAlternative> oList)
			: base(oList)
			{
			}

		/// <summary>
		/// Returns value of the first element of the alternative list.
		/// </summary>
		public override string ToString()
			{

			// An empty list gives the reject symbol.
			return Count > 0 ? this[0].ToString() : FreeText.RejectSymbol;
			}
		}	// CharAlternativeCollection


	}
