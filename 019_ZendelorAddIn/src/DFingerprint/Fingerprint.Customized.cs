using System;
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DFingerprint
{
	/// <remarks>
    /// This object is a container for fingerprint data
    /// </remarks>
	// UPGRADE_NOTE: The attribute ComVisible is applied to change the visibility for the following class to false.
	[CLSCompliant(true), ComVisible(false)]
	public class Fingerprint
	{
		/// <summary>
		/// The wrapped COM fingerprint; collections and the matcher read this field directly.
		/// </summary>
		internal Zendelor.DFingerprint.Interop.Fingerprint m_InternalCOMObject;
		[CLSCompliant(false)]
		public Fingerprint(Zendelor.DFingerprint.Interop.Fingerprint value)
		{
			m_InternalCOMObject = value;
		}
		[CLSCompliant(false)]
		public Fingerprint(Zendelor.DFingerprint.Interop.FingerprintClass value)
		{
			m_InternalCOMObject = value;
		}

		/// <summary>
		/// This function loads an object of Fingerprint.
		/// </summary>
		/// <param name="FileName">Name of the fingerprint file to be loaded.</param>
		public object LoadFromFile(String FileName)
		{
			// The COM return value is passed back untyped and unchanged.
			return m_InternalCOMObject.LoadFromFile(FileName);
		}
		
		/// <summary>
		/// This function stores the fingerprint in a file.
		/// </summary>
		/// <param name="FileName">Name of the file where the fingerprint will be stored in.</param>
		public void SaveToFile(String FileName)
        {
			m_InternalCOMObject.SaveToFile(FileName);
		}
		
		public byte[] ConvertToBuffer()
        {
			// The variant returned by COM is cast straight to a byte array, so any other type
			// throws InvalidCastException.
			return (byte[])m_InternalCOMObject.ConvertToBuffer();
		}
		
		public void CreateFromBuffer(byte[] FingerprintBuffer)
        {
			// The byte array is boxed so COM receives it as a variant.
			m_InternalCOMObject.CreateFromBuffer(FingerprintBuffer);
		}
	}
}
