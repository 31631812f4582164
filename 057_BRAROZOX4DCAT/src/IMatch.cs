/*
 * Root-namespace twin of the FreeText IMatch, but without an ISubText base.
 */
namespace BRAROZO.X4D.CAT
{
	internal interface IMatch
	{
		double Deviation {get;}
		int Index {get;}
	}
}
