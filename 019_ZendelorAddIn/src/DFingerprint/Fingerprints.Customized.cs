using System;
using System.Collections;
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DFingerprint
{
	/// <remarks>
    /// This object is a container for a fingerprint collection.
    /// </remarks>
	// UPGRADE_NOTE: The attribute ComVisible is applied to change the visibility for the following class to false.
	[CLSCompliant(true), ComVisible(false)]
	public class Fingerprints: IEnumerable
	{
		/// <summary>
		/// The wrapped COM collection; the matcher reads this field directly.
		/// </summary>
		internal Zendelor.DFingerprint.Interop.Fingerprints m_InternalCOMObject;
		[CLSCompliant(false)]
		public Fingerprints(Zendelor.DFingerprint.Interop.Fingerprints value)
		{
			m_InternalCOMObject = value;
		}
		[CLSCompliant(false)]
		public Fingerprints(Zendelor.DFingerprint.Interop.FingerprintsClass value)
		{
			m_InternalCOMObject = value;
		}
		
		public Fingerprint this[int Index]
		{
			get
			{
				Fingerprint get_Item = null;
				// The index is passed to COM unchanged, so its base and range are whatever COM
				// uses.
				Zendelor.DFingerprint.Interop.Fingerprint ItemUnderlying = m_InternalCOMObject[Index];
				// A null item gives null rather than a wrapper around null.
				if (ItemUnderlying != null)
				{
					// A new wrapper is built on each access, so two reads give distinct objects
					// over the same COM item.
					get_Item = new Fingerprint(ItemUnderlying);
				}
				return get_Item;
			}
		}
		
		public int Count
		{
			get
			{
				return m_InternalCOMObject.Count;
			}
		}
		
		public IEnumerator GetEnumerator()
        {
			// The COM enumerator is wrapped so that iteration yields Fingerprint wrappers.
			return new FingerprintsEnumerator(m_InternalCOMObject.GetEnumerator());
		}
		
		public void Clear()
        {
			m_InternalCOMObject.Clear();
		}
		
		public void Remove(int lIndex)
        {
			// The index is passed through unchanged, as with the indexer.
			m_InternalCOMObject.Remove(lIndex);
		}
		
		/// <summary>
		/// This function puts the assigned object at the end of the fingerprint collection
		/// </summary>
		/// <returns>Created Fingerprint</returns>
		public Fingerprint CreateAtEnd()
        {
			Fingerprint CreateAtEnd = null;
			// Created inside the COM collection itself, so the returned wrapper refers to the
			// stored item.
			Zendelor.DFingerprint.Interop.Fingerprint fingerprintObject = m_InternalCOMObject.CreateAtEnd();
			// Null from COM is returned as null.
			if (fingerprintObject != null)
			{
				CreateAtEnd = new Fingerprint(fingerprintObject);
			}
			return CreateAtEnd;
		}
		
		/// <summary>
		/// This function loads all Fingerprints in a folder
		/// </summary>
		/// <param name="FolderName">Folder name</param>
		/// <param name="FingerprintFileExtension">Fingerprint file extension</param>
		public void LoadFromFolder(String FolderName, String FingerprintFileExtension)
        {
			// Folder and extension are passed to COM unchanged.
			m_InternalCOMObject.LoadFromFolder(FolderName, FingerprintFileExtension);
		}
		
		/// <summary>
		/// This function saves all fingerprints to a folder
		/// </summary>
		/// <param name="FolderName">Folder name</param>
		/// <param name="FingerprintFileExtension">Fingerprint file extension</param>
		public void SaveToFolder(String FolderName, String FingerprintFileExtension)
        {
			m_InternalCOMObject.SaveToFolder(FolderName, FingerprintFileExtension);
		}
	}
}
