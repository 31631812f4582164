using Zendelor.CAT;
using Diagnostics = System.Diagnostics;

namespace Zendelor.CAT.Wrap
{
	public sealed partial class DbDsc: SealedDisposer
	{
		unsafe private cat.ci* _pDbDsc= null;

		protected override sealed unsafe void DeleteObjects()
		{
			if (_pDbDsc!=null)
				dlt(_pDbDsc);
			// Clearing after delete keeps a repeated DeleteObjects call from freeing the same
			// native object twice.
			_pDbDsc=null;
		}

		unsafe internal cat.ci* Ptr()
		{
			// Throws once disposed, so callers never receive a freed pointer.
			CheckDisposed("Zendelor.CAT.Wrap.DbDsc.Ptr");
			return _pDbDsc;
		}
	}
}
