/*
 * Bundles an object header, a path and up to two persistence providers; Cleanup closes and
 * disposes whichever providers are set and clears each reference, so a second call does nothing.
 */
using System;
using Zendelor.Configuration.Framework;

namespace Zendelor.Configuration.XClassify
{
	internal class ConfigObjectHandle
	{
		public ObjectHeader _projectHeader   = new ObjectHeader();
		public IPersistenceProvider _mainProvider  = null;
		public IPersistenceProvider _cacheProvider = null;
		public string     _objectPath    = null;

		public void Cleanup()
		{
			if (_mainProvider != null)
			{
				_mainProvider.CloseStorage();
				((IDisposable)_mainProvider).Dispose();
				_mainProvider = null;
			}
			if (_cacheProvider != null)
			{
				_cacheProvider.CloseStorage();
				((IDisposable)_cacheProvider).Dispose();
				_cacheProvider = null;
			}
		}
	}
}
