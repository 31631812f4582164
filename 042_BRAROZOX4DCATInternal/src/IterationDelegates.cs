using System;

namespace BRAROZO.X4D.CAT.Internal
{
	// enumerate through iteration
	public delegate long ToNextDelegate();

	// a delegate for starting an enumeration procedure
	public delegate void StarIterationDelegate();

	// a delegate for stopping an enumeration procedure
	public delegate void StopIterationDelegate();

	// delegate providing boolean to indicate whether for-loop can iterate further
	public delegate bool CanIterateDelegate();

	/// <summary>
	/// Returns the item at iIdx; the range of valid indices is left to the implementation.
	/// </summary>
	public delegate T GetItemDelegate<T>(int iIdx);
	/// <summary>
	/// Fills o by reference; the bool result reports whether an item was read at iIdx.
	/// </summary>
	public delegate bool ReadItemDelegate<T>(ref T o, int iIdx);

	// an item providing its index
	public interface IIndexed
	{
		int Index { get; }
	}
}
