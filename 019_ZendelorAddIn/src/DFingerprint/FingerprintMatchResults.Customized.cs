using System;
using System.Collections;
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DFingerprint
{
	/// <remarks>
    /// This object is a container for a list of Fingerprint Match Results.
    /// </remarks>
	// UPGRADE_NOTE: The attribute ComVisible is applied to change the visibility for the following class to false.
	[CLSCompliant(true), ComVisible(false)]
	public class FingerprintMatchResults: IEnumerable
	{
		/// <summary>
		/// The wrapped COM result list, as returned by the matcher.
		/// </summary>
		internal Zendelor.DFingerprint.Interop.FingerprintMatchResults m_InternalCOMObject;
		[CLSCompliant(false)]
		public FingerprintMatchResults(Zendelor.DFingerprint.Interop.FingerprintMatchResults value)
		{
			m_InternalCOMObject = value;
		}
		[CLSCompliant(false)]
		public FingerprintMatchResults(Zendelor.DFingerprint.Interop.FingerprintMatchResultsClass value)
		{
			m_InternalCOMObject = value;
		}
		
		public FingerprintMatchResult this[int Index]
		{
			get
			{
				FingerprintMatchResult get_Item = null;
				// The index is passed to COM unchanged.
				Zendelor.DFingerprint.Interop.FingerprintMatchResult ItemUnderlying = m_InternalCOMObject[Index];
				// A null item gives null rather than a wrapper around null.
				if (ItemUnderlying != null)
				{
					get_Item = new FingerprintMatchResult(ItemUnderlying);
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
			// The COM enumerator is wrapped so iteration yields FingerprintMatchResult wrappers.
			return new FingerprintMatchResultsEnumerator(m_InternalCOMObject.GetEnumerator());
		}
		
		public void Clear()
        {
			m_InternalCOMObject.Clear();
		}
		
		public void Remove(int lIndex)
        {
			m_InternalCOMObject.Remove(lIndex);
		}
	}
	
	/// <summary>
	/// This enumerator which allows contained objects to be iterated through
	/// </summary>
	public class FingerprintsEnumerator: IEnumerator
	{
		private IEnumerator m_Enumerator;
		public FingerprintsEnumerator(IEnumerator Enumerator)
		{
			m_Enumerator = Enumerator;
		}
		
		public object Current
		{
			get
			{
				// Each read builds a new wrapper; the cast throws if the COM item is not a
				// Fingerprint.
				return new Fingerprint((Zendelor.DFingerprint.Interop.Fingerprint) m_Enumerator.Current);
			}
		}
		
		public bool MoveNext()
        {
			// Position and Reset are handled by the wrapped enumerator.
			return m_Enumerator.MoveNext();
		}
		
		public void Reset()
        {
			m_Enumerator.Reset();
		}
	}
	
	/// <summary>
	/// This enumerator which allows contained objects to be iterated through
	/// </summary>
	public class FingerprintMatchResultsEnumerator: IEnumerator
	{
		private IEnumerator m_Enumerator;
		public FingerprintMatchResultsEnumerator(IEnumerator Enumerator)
		{
			m_Enumerator = Enumerator;
		}
		
		public object Current
		{
			get
			{
				// Each read builds a new wrapper; the cast throws if the item is of another type.
				return new FingerprintMatchResult((Zendelor.DFingerprint.Interop.FingerprintMatchResult) m_Enumerator.Current);
			}
		}
		
		public bool MoveNext()
        {
			// Forwarded; this class keeps no state of its own.
			return m_Enumerator.MoveNext();
		}
		
		public void Reset()
        {
			m_Enumerator.Reset();
		}
	}
}
