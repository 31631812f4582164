/*
 * A mutable major/minor/revision version with a free-text description, which can be copied from a
 * DCID IVersion and compared with that interface, with the framework IVersion and with itself.
 * Equality and ordering use only the three numbers, checked in the order major, minor, revision;
 * the description plays no part. ToString gives forms such as 1_2_3, which appear in the mismatch
 * messages in Utilities.
 */
using System;
using Zendelor.Configuration.Framework;

namespace Zendelor.Configuration.XClassify
{
	/// <summary>
	/// Major minor version identification class. Concept is same as the Microsoft's Version class implementation.
	/// But not derived from that as we can not force/override the comparison functions.
	/// </summary>
	[Serializable]
	[System.Runtime.InteropServices.ComVisible(false)]
	public class Version : IVersion, IEquatable<IVersion>, IComparable<IVersion>, IEquatable<Version>, IComparable<Version> 
	{
		private int    major   = 0;
		private int    minor   = 0;
		private int    revision= 0;
		private string description;

		public Version() {}

		/// <summary>
		/// Copy-constructor from CID version
		/// </summary>
		public Version(Zendelor.DCID.Interop.IVersion cidVersion)
		{
			this.major   = cidVersion.Major;
			this.minor   = cidVersion.Minor;
			this.revision= cidVersion.Revision;
			description= cidVersion.Description;
		}

		public override string ToString()
		{
			return major.ToString() + "_" + minor.ToString() + "_" + revision.ToString();
		}
		/// <summary>
		/// The format receives major, minor, revision and description as {0} to {3}; with "{0}.{1}"
		/// and version 1_2_3 the result is "1.2".
		/// </summary>
		public string ToString(string format)
		{
			return string.Format(format, major, minor, revision, description);
		}

		public int Major
		{
			set {major = value;}
			get {return major;}
		}

		public int Minor    
		{
			set {minor = value;}
			get {return minor;}
		}

		public int Revision 
		{
			set {revision = value;}
			get {return revision;}
		}

		public string Description
		{
			set {description = value;}
			get {return description;}
		}

		#region IVersion implementation

		string IVersion.ToString()
		{
			return this.ToString();
		}

		#endregion

		#region UnmanagedCOM implementation

		/// <summary>
		/// Copy assignment from IVersion
		/// </summary>
		public void Assign(Zendelor.DCID.Interop.IVersion cidVersion)
		{
			major    = cidVersion.Major;
			minor    = cidVersion.Minor;
			revision = cidVersion.Revision;
			description= cidVersion.Description;			
		}

		#endregion

		#region IEquatable<IVersion,Version> & IComparable<IVersion,Version> implementation

		/// <summary>
		/// Explicit, so it is reachable only through an IEquatable&lt;IVersion&gt; reference;
		/// Equals(Version) goes through it, which makes a null Version compare unequal.
		/// </summary>
		bool IEquatable<IVersion>.Equals(IVersion other)
		{
			if (other == null) return false;

			return   this.major    == other.Major
				&&   this.minor    == other.Minor
				&&   this.revision == other.Revision;
		}

		/// <summary>
		/// Trace: for 1_4_0 against 1_3_9 the minors differ, so 4.CompareTo(3) returns 1 and
		/// revision is never looked at.
		/// </summary>
		public int CompareTo(IVersion other)
		{
			Guard.ArgumentNotNull(other, "other");

			if (this.major    != other.Major)    return this.major   .CompareTo(other.Major);
			if (this.minor    != other.Minor)    return this.minor   .CompareTo(other.Minor);
			return this.revision.CompareTo(other.Revision);
		}

		public bool Equals(Zendelor.DCID.Interop.IVersion other)
		{
			if (other == null) return false;

			return   this.major    == other.Major
				&&   this.minor    == other.Minor
				&&   this.revision == other.Revision;
		}

		/// <summary>
		/// Used by the non-strict check in Utilities, where a positive result (stored version newer
		/// than the CID's) raises an exception.
		/// </summary>
		public int CompareTo(Zendelor.DCID.Interop.IVersion other)
		{
			Guard.ArgumentNotNull(other, "other");

			if (this.major    != other.Major)    return this.major   .CompareTo(other.Major);
			if (this.minor    != other.Minor)    return this.minor   .CompareTo(other.Minor);
			return this.revision.CompareTo(other.Revision);
		}

		public bool Equals(Version other)
		{
			return ((IEquatable<IVersion>)this).Equals((IVersion)other);
		}

		/// <summary>
		/// Unlike Equals(Version), a null argument throws ArgumentNullException instead of
		/// returning a result.
		/// </summary>
		public int CompareTo(Version other)
		{
			if (other == null) throw new ArgumentNullException("other");

			if (this.major    != other.Major)    return this.major   .CompareTo(other.Major);
			if (this.minor    != other.Minor)    return this.minor   .CompareTo(other.Minor);
			return this.revision.CompareTo(other.Revision);
		}

		#endregion
	}
}
