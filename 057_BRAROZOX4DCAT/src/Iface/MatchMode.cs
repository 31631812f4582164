/*
 * Match modes with fixed numbers, from Exact at 0 to Regexp at 6.
 */
namespace BRAROZO.X4D.CAT.Iface
{
	public enum MatchMode
	{
		Exact	= 0,
		Safe	= 1,
		Medium	= 2,
		Fuzzy	= 3,
		Sloppy	= 4,
		Risky	= 5,
		Regexp	= 6
	}
}
