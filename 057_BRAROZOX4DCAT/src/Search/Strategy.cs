/*
 * Describes a search strategy as an array of indices with a rank and a disabled flag. Cmp orders
 * strategies by rank and then by _iStratIdx. Implicit conversions let an int array stand for a
 * strategy and back.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;

namespace BRAROZO.X4D.CAT.Search
{
	[StructLayout (LayoutKind.Sequential), Guid ("8E87CA0E-34C8-4CEA-BC71-4F51ABAC6A67"), ComVisible (true)]
	public class Strategy
	{
		/// <summary>
		/// Tie-breaker in Cmp when ranks are equal.
		/// </summary>
		internal int _iStratIdx = 0;

		static int GetRank (Strategy x)
		{
			// A null strategy counts as rank 0; a non-negative rank is used as it is.
			if (x != null)
			{
				if (x.Rank >= 0)
				{
					return x.Rank;
				}
				else
				{
					// A negative rank is offset by Int32.MinValue before comparing.
					return Int32.MinValue + x.Rank;
				}
			}
			return 0;
		}

		//-----------------------------------------------------------------------------
		//compare two strategies deciding on their rank
		//-----------------------------------------------------------------------------
		internal static int Cmp (Strategy x, Strategy y)
		{
			int iRslt;

			iRslt = GetRank (x) - GetRank (y);
			if (iRslt != 0)
			{
				return iRslt;
			}
			// Equal ranks fall back to _iStratIdx, lower first.
			return x._iStratIdx - y._iStratIdx;
		}

		public Strategy ()
		{
		}

		public Strategy (int[] oIndices)
		{
			Indices = oIndices;
		}

		public Strategy (int iRank, int[] oIndices)
		{
			Rank = iRank;
			Indices = oIndices;
		}

		public int[] Indices
		{
			get;
			set;
		}

		public bool Disabled
		{
			get;
			set;
		}

		//-----------------------------------------------------------------------------
		//ranking: the smaller the better, negative values are ranked after positive ones
		//-----------------------------------------------------------------------------
		public int Rank
		{
			get;
			set;
		}

		public static implicit operator int[] (Strategy o)
		{
			// A null strategy converts to a null array.
			if (o != null)
			{
				return o.Indices;
			}
			return null;
		}

		public static implicit operator Strategy (int[] val)
		{
			// Each conversion creates a new strategy with rank 0 that references the given array.
			return new Strategy (val);
		}
	}
}
