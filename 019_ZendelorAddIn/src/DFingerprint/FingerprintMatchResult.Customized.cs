/*
 * Exposes one fingerprint match result from the COM interop layer as .NET properties. Every getter
 * and setter reads or writes the held COM object directly, so the wrapper caches nothing. A value
 * read here therefore always reflects the current state of the underlying COM result.
 */
using System;
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DFingerprint
{
	/// <remarks>
    /// This object returns one matching criterium of Fingerprint.Match
    /// </remarks>
	// UPGRADE_NOTE: The attribute ComVisible is applied to change the visibility for the following class to false.
	[CLSCompliant(true), ComVisible(false)]
	public class FingerprintMatchResult
	{
		/// <summary>
		/// Several wrappers can be created around one COM result, for example a new one on each
		/// call to the FingerprintMatchResults indexer or enumerator Current, and they all share
		/// this state.
		/// </summary>
		internal Zendelor.DFingerprint.Interop.FingerprintMatchResult m_InternalCOMObject;
		[CLSCompliant(false)]
		public FingerprintMatchResult(Zendelor.DFingerprint.Interop.FingerprintMatchResult value)
		{
			m_InternalCOMObject = value;
		}
		[CLSCompliant(false)]
		public FingerprintMatchResult(Zendelor.DFingerprint.Interop.FingerprintMatchResultClass value)
		{
			m_InternalCOMObject = value;
		}
		
		public int FingerprintID
		{
			get
			{
				return m_InternalCOMObject.FingerprintID;
			}
			set
			{
				m_InternalCOMObject.FingerprintID = value;
			}
		}
		
		public int MatchedTextLineCount
		{
			get
			{
				return m_InternalCOMObject.MatchedTextLineCount;
			}
			set
			{
				m_InternalCOMObject.MatchedTextLineCount = value;
			}
		}
		
		public double MatchConfidence
		{
			get
			{
				return m_InternalCOMObject.MatchConfidence;
			}
			set
			{
				m_InternalCOMObject.MatchConfidence = value;
			}
		}
		
		public int InputTextLineCount
		{
			get
			{
				return m_InternalCOMObject.InputTextLineCount;
			}
			set
			{
				m_InternalCOMObject.InputTextLineCount = value;
			}
		}
		
		public int ReferenceTextLineCount
		{
			get
			{
				return m_InternalCOMObject.ReferenceTextLineCount;
			}
			set
			{
				m_InternalCOMObject.ReferenceTextLineCount = value;
			}
		}
	}
}
