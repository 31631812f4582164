using System;
using System.Runtime.InteropServices;

namespace Zendelor.Configuration.Framework
{
	/// <summary>
	/// The type of version used
	/// </summary>
	[ComVisible(false)]
	public interface IVersion : IEquatable<IVersion>, IComparable<IVersion>
	{
		/// <summary>
		/// The Major version number
		/// </summary>
		int Major { get; }
		/// <summary>
		/// The Minor version number
		/// </summary>
		int Minor { get; }
		/// <summary>
		/// The Revision number
		/// </summary>
		int Revision { get; }
		/// <summary>
		/// The destription
		/// </summary>
		string Description { get; }
		
		/// <summary>
		/// Returns a String representing the object.
		/// </summary>
		new string ToString();
		
		/// <summary>
		/// Returns a String representing the object, using the passed format.
		/// </summary>
		string ToString(string format);
	}
}
