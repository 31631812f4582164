using System;
using System.Runtime.InteropServices;

using Zendelor;


namespace Zendelor.AddIn.DCID
{
	/// <summary>
	/// Defines a custom document value entry template that can be used individually by a client.
	/// Because it is independent from the CID based value entry scheme, certain ocr engines can take
	/// full advantage of this flexible mechanism.
	/// </summary>
    [ComVisible(false)]
	[CLSCompliant(true)]
	public class CustomRegionTemplate
	{
		/// <summary>
		/// Both properties forward straight to the COM object without checks.
		/// </summary>
		internal Zendelor.DCID.Interop.ICustomRegionTemplate m_InternalCOMObject;

		/// <summary>
		/// Creates a new CustomRegionTemplate from the given Zendelor.DCID.Interop.CustomRegionTemplate.
		/// </summary>
        [CLSCompliant(false)]
		public CustomRegionTemplate(Zendelor.DCID.Interop.ICustomRegionTemplate value)
		{
			m_InternalCOMObject = value;
		}
		
		/// <summary>
		/// Returns or sets the ProgID of a custom region.
		/// </summary>
		public string ProgID
		{
			get { return m_InternalCOMObject.ProgID; }
			set { m_InternalCOMObject.ProgID = value; }
		}


		/// <summary>
		/// Sets or gets all data to be initialized when a CustomRegion is injected.
		/// This is a list of zero or multiple datagraphs (IGraphs).
		/// Linked data graphs are limited to anchor points and options.
		/// </summary>
		public string[] Links
		{
            // Read converts the COM variant into a new string array; change an entry by assigning
            // the whole array back.
            get { return Converter.ConvertVariantToStringArray(m_InternalCOMObject.Links); }
            set { m_InternalCOMObject.Links = value; }
		}
	}
}
