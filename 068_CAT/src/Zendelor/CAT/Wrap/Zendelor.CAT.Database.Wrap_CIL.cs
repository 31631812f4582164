/*
 * Wraps a native Db.Base pointer in a disposable object that also records a cache-size limit.
 */
using cat;

namespace Zendelor.CAT.Wrap
{
	public sealed partial class DbBase : SealedDisposer
	{
		private unsafe Db.Base* _pDbBase;

		private long _iMaxMem;

		public unsafe void SetCacheSize(string sMemSize)
		{
			// Both overloads store what Util.MaxMem returns.
			_iMaxMem = Util.MaxMem(sMemSize);
		}

		public unsafe void SetCacheSize(long iMaxMem)
		{
			_iMaxMem = Util.MaxMem(iMaxMem);
		}

		protected sealed override unsafe void DeleteObjects()
		{
			Db.Base* pDbBase = _pDbBase;
			if (pDbBase != null)
			{
				// Flag 1 makes DeleteDbBase destroy and also free the storage.
				Module1.DeleteDbBase(pDbBase, 1u);
			}
			// Nulling the pointer makes any later call skip the delete.
			_pDbBase = null;
		}

		internal unsafe Db.Base* Ptr()
		{
			CheckDisposed("Zendelor.CAT.Wrap.DbBase.Ptr");
			Db.Base* pDbBase = _pDbBase;
			return pDbBase;
		}
	}
}
