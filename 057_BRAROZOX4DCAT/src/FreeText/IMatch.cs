/*
 * Internal match contract adding a deviation and an index to ISubText.
 */
namespace BRAROZO.X4D.CAT.FreeText
{
	internal interface IMatch : ISubText
	{
		double Deviation {get;}
		int Index {get;}
	}
}
