using System;
using System.Runtime.InteropServices;
using Zendelor.Configuration.Serialization;

namespace Zendelor.Configuration.Framework
{
	/// <summary>
	/// Object header defines storage properties for data written
	/// </summary>
	[Serializable]
	[ComVisible(false)]
	public struct ObjectHeader
	{
		/// <summary>
		/// Defines the manager format
		/// </summary>
		public int managerFormat;

		/// <summary>
		/// Defines the manager flags
		/// </summary>
		public int managerFlags;

		/// <summary>
		/// Defines the target compression mode
		/// </summary>
		public CompressionSettings compressionSettings;
		/// <summary>
		/// Storage layout hint mirrored from the provider's StorageStrategy.
		/// </summary>
		public PreferredStorageStrategy storageStrategy;

		/// <summary>
		/// Defines the custom format
		/// </summary>
		public int customFormat;

		/// <summary>
		/// Defines the custom flags
		/// </summary>
		public int customFlags;

		/// <summary>
		/// initializes the header
		/// </summary>
		/// <param name="h">The header to initialize from.</param>
		public ObjectHeader(Serialization.ObjectHeader h)
		{
			this.managerFormat = h.managerFormat;
			this.managerFlags = h.managerFlags;
			this.customFormat = h.customFormat;
			this.customFlags = h.customFlags;
			// Compression modes this type does not know fall back to Zipped.
			switch (h.compressionSettings)
			{
				case CompressionMode.Uncompressed:
					this.compressionSettings = CompressionSettings.Uncompressed;
					break;
				case CompressionMode.Zipped:
					this.compressionSettings = CompressionSettings.Zipped;
					break;
				default:
					this.compressionSettings = CompressionSettings.Zipped;
					break;
			}
			// Unknown storage strategies fall back to Unlimited, so conversion never fails.
			switch (h.storageStrategy)
			{
				case Serialization.PreferredStorageStrategy.SingleItem:
					storageStrategy = PreferredStorageStrategy.SingleItem;
					break;
				case Serialization.PreferredStorageStrategy.SmallItemGroup:
					storageStrategy = PreferredStorageStrategy.SmallItemGroup;
					break;
				case Serialization.PreferredStorageStrategy.Unlimited:
					storageStrategy = PreferredStorageStrategy.Unlimited;
					break;
				default:
					storageStrategy = PreferredStorageStrategy.Unlimited;
					break;
			}
		}
	}
}
