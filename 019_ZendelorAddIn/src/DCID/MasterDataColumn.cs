namespace Zendelor.AddIn.DCID
{
	using Zendelor.DCID.Interop;
	using Zendelor.AddIn.LibDGraph2;
	using Zendelor.LibDGraph2.Interop;

	/// <summary>
	/// Combined Wrapper-Class for IMasterDataColumn
	/// </summary>
	[System.CLSCompliant(true)]
	[System.Runtime.InteropServices.ComVisible(false)]
	public class MasterDataColumn
	{
		/// <summary>
		/// The engine object behind every member; set once in the constructor.
		/// </summary>
		internal IMasterDataColumn m_InternalCOMObject;

		///<summary>
		/// Wrapper-Class for IMasterDataColumn
		///</summary>
		[System.CLSCompliant(false)]
		public MasterDataColumn(IMasterDataColumn value)
		{
			m_InternalCOMObject = value;
		}

		///<summary>
		///Gets the column name 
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
		///Gets or sets the column tag (might be used by the application) 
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
		///Gets or sets the DisplayName 
		///</summary>
		public string DisplayName
		{
			get
			{
				// DisplayName is kept apart from Name, so setting it does not rename the column.
				return m_InternalCOMObject.DisplayName;
			} 
			set
			{
				m_InternalCOMObject.DisplayName = value;
			}
		}

		///<summary>
		///Renames a column 
		///</summary>
		public void Rename(string NewName)
		{
			// The rename happens in the engine and changes the key used by the owning collection's
			// indexer.
			m_InternalCOMObject.Rename(NewName);
		}
	}
}
