using System;
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DFingerprint
{
	/// <remarks>
    /// This object implements a library of functions for robustly 
    /// fingerprinting documents, i.e. detecting if an input document 
    /// contains the fingerprint (or parts of the fingerprint) of a 
    /// reference document. The documents may have been copied (several times), 
    /// or printed and scanned. Moderate deformations in the scanning process 
    /// do not substantially alter the matching behaviour.
    /// </remarks>
	// UPGRADE_NOTE: The attribute ComVisible is applied to change the visibility for the following class to false.
	[CLSCompliant(true), ComVisible(false)]
	public class FingerprintMatch
	{
		/// <summary>
		/// The wrapped COM matcher; all members forward to it.
		/// </summary>
		internal Zendelor.DFingerprint.Interop.FingerprintMatch m_InternalCOMObject;
		[CLSCompliant(false)]
		public FingerprintMatch(Zendelor.DFingerprint.Interop.FingerprintMatch value)
		{
			m_InternalCOMObject = value;
		}
		[CLSCompliant(false)]
		public FingerprintMatch(Zendelor.DFingerprint.Interop.FingerprintMatchClass value)
		{
			m_InternalCOMObject = value;
		}
		
		public Fingerprint CreateFingerprint()
        {
			// A new COM fingerprint object is created on every call and is not tied to this
			// matcher.
			return new Fingerprint(new Zendelor.DFingerprint.Interop.FingerprintClass());
		}
		
		public Fingerprints CreateFingerprintCollection()
        {
			// Also a fresh COM collection each time, independent of the one set with
			// SetFingerprintCollection.
			return new Fingerprints(new Zendelor.DFingerprint.Interop.FingerprintsClass());
		}

		/// <summary>
		/// This function initiates the configuration process of the Fingerprint.Match dlib and 
		/// must be called before using any other function.
		/// </summary>
		/// <param name="Controller">COM DCore Controller Object</param>
		[System.Obsolete("Replaced by Initialize"), System.ComponentModel.Browsable(false), System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
		public void Initialise(Zendelor.AddIn.DCore.Controller Controller)
		{
			// Kept only for older callers; it forwards to Initialize.
			Initialize(Controller);
		}

		/// <summary>
		/// This function initiates the configuration process of the Fingerprint.Match dlib and 
		/// must be called before using any other function.
		/// </summary>
		/// <param name="Controller">COM DCore Controller Object</param>
		public void Initialize(Zendelor.AddIn.DCore.Controller Controller)
		{
			// Controller is dereferenced without a null check, so a null argument throws here.
			m_InternalCOMObject.Initialise(Controller.m_InternalCOMObject);
		}
		
		/// <summary>
		/// This function performs a fingerprint match in the collection. 
		/// Improved quality using positional information of matching lines 
		/// for detecting repeating lines. Used in combination with mark fingerprinting. 
		/// </summary>
		/// <param name="Fingerprint">The Fingerprint to be used for matching</param>
		/// <param name="Fingerprints">Fingerprint collection</param>
		/// <returns>Result for "best matching document fingerprint"</returns>
		public FingerprintMatchResults MatchInCollectionExpert(Fingerprint Fingerprint, Fingerprints Fingerprints)
        {
			// Stays null when the COM call returns no results, so callers must check for null.
			FingerprintMatchResults MatchInCollectionExpert = null;
			// Null wrappers are passed to COM as null instead of being dereferenced.
			Zendelor.DFingerprint.Interop.FingerprintMatchResults MatchResults = m_InternalCOMObject.MatchInCollectionExpert((Fingerprint == null) ? (null) : (Fingerprint.m_InternalCOMObject), (Fingerprints == null) ? (null) : (Fingerprints.m_InternalCOMObject));
			if (MatchResults != null)
			{
				MatchInCollectionExpert = new FingerprintMatchResults(MatchResults);
			}
			return MatchInCollectionExpert;
		}
		
		/// <summary>
		/// This function performs a fingerprint match with a given document using the reference documents loaded in the Match object.
		/// In contrary to the "function MatchInCollection", this function returns a FingerprintMatchResults object
		/// containing a sorted list of the most relevant documents.
		/// </summary>
		/// <param name="Fingerprint">The Fingerprint to be used for matching</param>
		/// <returns>FingerprintMatchResults object</returns>
		public FingerprintMatchResults MatchFingerprint(Fingerprint Fingerprint)
        {
			FingerprintMatchResults MatchFingerprint = null;
			// Matches against the collection given earlier to SetFingerprintCollection, not one
			// passed in.
			Zendelor.DFingerprint.Interop.FingerprintMatchResults MatchResults = m_InternalCOMObject.MatchFingerprint((Fingerprint == null) ? (null) : (Fingerprint.m_InternalCOMObject));
			if (MatchResults != null)
			{
				MatchFingerprint = new FingerprintMatchResults(MatchResults);
			}
			return MatchFingerprint;
		}
		
		/// <summary>
		/// This function parses the reference fingerprint set and provides the data structure
		/// for future matches against that set of fingerprints. Must be called after
		/// initialization process or if the reference document sets changes.
		/// </summary>
		/// <param name="Fingerprints">Fingerprint collection</param>
		public void SetFingerprintCollection(Fingerprints Fingerprints)
        {
			// A null collection is forwarded to COM as null.
			m_InternalCOMObject.SetFingerprintCollection((Fingerprints == null) ? (null) : (Fingerprints.m_InternalCOMObject));
		}
		
		/// <summary>
		/// Performs a normal fingerprint match in the collection.
		/// </summary>
		/// <param name="Fingerprint">The Fingerprint to be used for matching</param>
		/// <param name="Fingerprints">Fingerprint collection</param>
		/// <returns>"Best matching document fingerprint"</returns>
		public int MatchInCollection(Fingerprint Fingerprint, Fingerprints Fingerprints)
        {
			// Returns the raw integer from COM without conversion.
			return m_InternalCOMObject.MatchInCollection((Fingerprint == null) ? (null) : (Fingerprint.m_InternalCOMObject), (Fingerprints == null) ? (null) : (Fingerprints.m_InternalCOMObject));
		}
	}
}
