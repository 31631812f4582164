/*
 * Three storage strategies numbered 0 to 2; the other seven members are aliases of them.
 */
using System.Runtime.InteropServices;

namespace Zendelor.Configuration.Framework
{
	[ComVisible(false)]
	public enum PreferredStorageStrategy
	{
		SingleItem,
		SmallItemGroup,
		Unlimited,
		InMemory = SingleItem,
		InMemoryOptimize1 = SmallItemGroup,
		SeekableStream = Unlimited,
		OneContainerOneItem = SingleItem,
		OneContainerManyItems = SmallItemGroup,
		OneStorageContainerPerItem = Unlimited,
		/// <summary>
		/// serial equals Unlimited, 2.
		/// </summary>
		serial = Unlimited
	}
}
