using System.Runtime.InteropServices;

namespace Zendelor.Configuration.Framework
{
	/// <summary>
	/// Interface for custom persisters.
	/// </summary>
	[ComVisible(false)]
	public interface IPersistObject
	{
		/// <summary>
		/// Load a specific objct.
		/// </summary>
		void Load(IStorageManager persistenceManager, object objectId);

		/// <summary>
		/// Save a specific object.
		/// </summary>
		void Save(IStorageManager persistenceManager, object objectId);
	}
}
