using Zendelor.Configuration.Serialization;
using System;
using System.Runtime.InteropServices;

namespace Zendelor.Configuration.Framework
{
	/// <summary>
	/// Top-level ConfigRoot object for configuration model.
	/// </summary>
	[Guid("26ee7b40-cd80-4ad7-8129-1f8c54cc11df")]
	public interface IConfigRoot : IDisposable
	{
		/// <summary>
		/// Loads core configuration.
		/// </summary>
		/// <param name="persistenceManager">The storage manager.</param>
		/// <param name="projectPath">The project path.</param>
		void Load(IStorageManager persistenceManager, string projectPath);

		/// <summary>
		/// Saves the core configuration.
		/// </summary>
		/// <param name="persistenceManager">The storage manager.</param>
		/// <param name="projectPath">The project path.</param>
		void Save(IStorageManager persistenceManager, string projectPath);

		/// <summary>
		/// Gets the configuration location.
		/// </summary>
		string Location { get; }

		/// <summary>
		/// Indicates whether the object has been disposed.
		/// </summary>
		bool Disposed { get; }		
	}
}
