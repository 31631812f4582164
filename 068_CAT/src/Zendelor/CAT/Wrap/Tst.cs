/*
 * Holds a long that Res returns; DeleteObjects has nothing to release.
 */
namespace Zendelor.CAT.Wrap
{
	public sealed class Tst : Zendelor.CAT.SealedDisposer
	{
		public Tst()
			{
				try
				{
					_i = 0;
				}
				finally
				{
					// The finally block runs even if the try throws; when Constructed is false,
					// the object disposes itself.
					if (!Constructed)
						this.Dispose();
				}
			}

      long _i;
		public long Res()
		{
			return _i;
		}
      
		protected sealed override void DeleteObjects()
		{
		}
	}
}
