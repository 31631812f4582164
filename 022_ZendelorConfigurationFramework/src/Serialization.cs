using System;

// The persisted header types that providers write with BinaryFormatter (root.xcc, WOM data).
// Members are those the providers and Framework.ObjectHeader use.
namespace Zendelor.Configuration.Serialization
{
	/// <summary>
	/// Compression of the stored items; other spellings used by the providers are aliases.
	/// </summary>
	public enum CompressionMode
	{
		Uncompressed = 0,
		Zipped = 1,
		NoCompression = Uncompressed,
		Off = Uncompressed,
		Unspecified = Zipped,
		On = Zipped,
	}

	/// <summary>
	/// Storage layout hint; other spellings used by the providers are aliases.
	/// </summary>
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
	}

	/// <summary>
	/// The manager's part of a stored object header.
	/// </summary>
	[Serializable]
	public struct ObjectHeader
	{
		public int managerFormat;
		public int managerFlags;
		public CompressionMode compressionSettings;
		public PreferredStorageStrategy storageStrategy;
		public int customFormat;
		public int customFlags;
	}

	/// <summary>
	/// The provider's header written at the start of a stored object.
	/// </summary>
	[Serializable]
	public struct Header
	{
		public int providerFormat;
		public int providerFlags;
		public ObjectHeader projectHeader;
	}
}
