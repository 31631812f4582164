namespace Zendelor.AddIn.DCID
{
	using Zendelor.DCID.Interop;
	using Zendelor.AddIn.LibDGraph2;
	using Zendelor.LibDGraph2.Interop;

	/// <summary>
	/// Combined Wrapper-Class for ILanguage
	/// </summary>
	[System.Runtime.InteropServices.ComVisible(false)]
	[System.CLSCompliant(true)]
	public class Language
	{
		/// <summary>
		/// The engine object behind every member; set once in the constructor.
		/// </summary>
		internal ILanguage m_InternalCOMObject;

		///<summary>
		/// Wrapper-Class for ILanguage
		///</summary>
		[System.CLSCompliant(false)]
		public Language(ILanguage value)
		{
			m_InternalCOMObject = value;
		}

		///<summary>
		///Get the Name 
		///</summary>
		public string Name
		{
			get
			{
				// Name is read only here; change it through Rename.
				return m_InternalCOMObject.Name;
			}
		}

		///<summary>
		///Get and set the Tag 
		///</summary>
		public string Tag
		{
			get
			{
				return m_InternalCOMObject.Tag;
			} 
			set
			{
				m_InternalCOMObject.Tag = value;
			}
		}

		///<summary>
		///Rename the current object 
		///</summary>
		public void Rename(string NewName)
		{
			// The rename happens in the engine, so names in the owning collection change with it.
			m_InternalCOMObject.Rename(NewName);
		}
	}
}
