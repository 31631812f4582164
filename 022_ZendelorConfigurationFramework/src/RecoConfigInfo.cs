using System;
using Zendelor.Configuration.Serialization;
using System.Runtime.InteropServices;

namespace Zendelor.Configuration.Framework
{
	/// <summary>
	/// A RecoConfigInfo object contains
	/// information on one single recognizer configuration.
	/// </summary>
	[Serializable]
	[ComVisible(false)]
	public class RecoConfigInfo : IEquatable<RecoConfigInfo>
	{
		/// <summary>
		/// Fields start empty rather than null so ToString can call ToString on them after the
		/// default constructor.
		/// </summary>
		private string _name = string.Empty;
		private string _displayName = string.Empty;
		private string _version = string.Empty;
		/// <summary>
		/// The three-argument constructor leaves the id empty, so ToString then ends in " []".
		/// </summary>
		private string _id = string.Empty;
		/// <summary>
		/// Default constructor
		/// </summary>
		public RecoConfigInfo()
			: base()
		{
		}

		/// <summary>
		/// Constructor with parameters
		/// </summary>
		/// <param name="name">The (core) name of recognizer configuration.</param>
		/// <param name="displayName">The (display) name of recognizer configuration.</param>
		/// <param name="version">The version of recognizer configuration.</param>
		/// <param name="id">The Id of recognizer configuration.</param>
		public RecoConfigInfo(string name, string displayName, string version, string id)
		{
			// Arguments are stored as given; a null here makes ToString throw on the first three
			// fields.
			_name = name;
			_displayName = displayName;
			_version = version;
			_id = id;
		}

		/// <summary>
		/// Constructor with parameters
		/// </summary>
		/// <param name="name">The name of recognizer configuration.</param>
		/// <param name="displayName">The (display) name of recognizer configuration.</param>
		/// <param name="version">The version of recognizer configuration.</param>
		public RecoConfigInfo(string name, string displayName, string version)
		{
			_name = name;
			_displayName = displayName;
			_version = version;
		}

		/// <summary>
		/// Overriden ToString() method
		/// </summary>
		/// <returns>
		/// A string representation of this <see cref="RecoConfigInfo"/> object.
		/// </returns>
		/// <remarks>
		/// <para>
		/// A RecoConfigInfo object contains
		/// information on a single recognizer configuration.
		/// </para>
		/// <para>
		/// ...and this ToString() method returns the name of 
		/// that recognizer configuration.
		/// </para>
		/// </remarks>
		public override string ToString()
		{
			// Fields joined with '#' and the id in brackets, e.g. "inv#Invoice#2 [7]".
			return _name.ToString() + "#" + _displayName.ToString() + "#" + _version.ToString() + " [" + _id + "]";
		}

		/// <summary>
		/// Overloaded ToString() method
		/// </summary>
		/// <returns>A string representation of this <see cref="RecoConfigInfo"/> object.</returns>
		public string ToString(string format)
		{
			// Format placeholders map {0} name, {1} display name, {2} version, {3} id; a higher
			// index throws FormatException.
			string formatString = format;
			return string.Format(formatString, _name, _displayName, _version, _id);
		}



		/// <summary>
		/// Document spec recognizer config (aka *recognizer*) name
		/// </summary>
		public string Name
		{
			get { return _name; }
			set { _name = value; }
		}
		/// <summary>
		/// Document spec recognizer config (aka recognizer) name
		/// </summary>
		public string DisplayName
		{
			get { return _displayName; }
			set { _displayName = value; }
		}

		/// <summary>
		/// Document spec recognizer config (aka recognizer) version
		/// </summary>
		public string Version
		{
			get { return _version; }
			set { _version = value; }
		}
		/// <summary>
		/// Get/set Zendelor recognizer Id per document spec
		/// </summary>
		public string Id
		{
			get { return _id; }
			set { _id = value; }
		}

		#region IEquatable<RecoConfigInfo> Members

		/// <summary>
		/// Implemented explicitly, so it is reached only through an IEquatable reference;
		/// object.Equals and GetHashCode stay reference based.
		/// </summary>
		bool IEquatable<RecoConfigInfo>.Equals(RecoConfigInfo other)
		{
			if (other == null) return false;
			// All four fields must match with ordinal string equality; a null other never equals.
			return (_name == other.Name && _displayName == other.DisplayName && _id == other.Id && _version == other.Version);
		}

		#endregion
	}
}
