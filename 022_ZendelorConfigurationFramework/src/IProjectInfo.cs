using System;
using System.Runtime.InteropServices;

namespace Zendelor.Configuration.Framework
{
	/// <summary>
	/// Provides information about a related project.
	/// </summary>
	[ComVisible(false)]
	public interface IProjectInfo : IDisposable
	{
		/// <summary>
		/// Gets the name.
		/// </summary>
		string Name { get; }

		/// <summary>
		/// Gets the project path.
		/// </summary>
		string ProjectPath { get; }

		/// <summary>
		/// Gets the name of the client.
		/// </summary>
		string ClientName { get; }

		/// <summary>
		/// Gets the version of the project.
		/// </summary>
		IVersion Version { get; }

		/// <summary>
		/// Gets the modified date of the project.
		/// </summary>
		DateTime ModifiedDate { get; }

		/// <summary>
		/// Gets the approximate size of the project.
		/// </summary>
		long ApproximateSize { get; }

		/// <summary>
		/// Refreshes the project info. 
		/// Is is used by GetProjectInfo to ensure that current values are returned.
		/// </summary>
		void Refresh();

		/// <summary>
		/// OCR project or system project
		/// </summary>
		ProjectType ProjectType { get; }
	}
}
