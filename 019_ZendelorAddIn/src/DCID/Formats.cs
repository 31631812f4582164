namespace Zendelor.AddIn.DCID
{
	using Zendelor.DCID.Interop;
	using Zendelor.AddIn.LibDGraph2;
	using Zendelor.LibDGraph2.Interop;

	/// <summary>
	/// Combined Wrapper-Class for IFormats
	/// </summary>
	[System.CLSCompliant(true)]
	[System.Runtime.InteropServices.ComVisible(false)]
	public class Formats
	{
		/// <summary>
		/// The engine object behind every format list; set once in the constructor.
		/// </summary>
		internal IFormats m_InternalCOMObject;

		///<summary>
		/// Wrapper-Class for IFormats
		///</summary>
		[System.CLSCompliant(false)]
		public Formats(IFormats value)
		{
			m_InternalCOMObject = value;
		}

		///<summary>
		///Represents a list of 'Date'-formats 
		///</summary>
		public StringFormats Date
		{
			get
			{
				// Each format list reads the engine property twice and returns null when it is
				// absent.
				if (m_InternalCOMObject.Date == null)
				{
					return null; 
				}
				else
				{
					// A new StringFormats wrapper is built on every read, so two reads are never
					// the same instance.
					return new StringFormats(m_InternalCOMObject.Date);
				}
			} 
		}

		///<summary>
		///Represents a list of 'Amount'-formats 
		///</summary>
		public StringFormats Amount
		{
			get
			{
				if (m_InternalCOMObject.Amount == null)
				{
					return null; 
				}
				else
				{
					return new StringFormats(m_InternalCOMObject.Amount);
				}
			} 
		}

		///<summary>
		///Represents a list of 'Float'-formats 
		///</summary>
		public StringFormats Float
		{
			get
			{
				// Same null rule as the other lists; each format kind is a separate engine list.
				if (m_InternalCOMObject.Float == null)
				{
					return null; 
				}
				else
				{
					return new StringFormats(m_InternalCOMObject.Float);
				}
			} 
		}

		///<summary>
		///Represents a list of 'Number'-formats 
		///</summary>
		public StringFormats Number
		{
			get
			{
				if (m_InternalCOMObject.Number == null)
				{
					return null; 
				}
				else
				{
					return new StringFormats(m_InternalCOMObject.Number);
				}
			} 
		}

		///<summary>
		///Represents a list of 'Zipcode'-formats 
		///</summary>
		public StringFormats Zipcode
		{
			get
			{
				// Returns null when the engine has no Zipcode list.
				if (m_InternalCOMObject.Zipcode == null)
				{
					return null; 
				}
				else
				{
					return new StringFormats(m_InternalCOMObject.Zipcode);
				}
			} 
		}

		///<summary>
		///Represents a list of 'Integer'-formats 
		///</summary>
		public StringFormats Integer
		{
			get
			{
				if (m_InternalCOMObject.Integer == null)
				{
					return null; 
				}
				else
				{
					return new StringFormats(m_InternalCOMObject.Integer);
				}
			} 
		}

		///<summary>
		///Represents a list of 'Vouchertype'-formats 
		///</summary>
		public StringFormats Vouchertype
		{
			get
			{
				if (m_InternalCOMObject.Vouchertype == null)
				{
					return null; 
				}
				else
				{
					return new StringFormats(m_InternalCOMObject.Vouchertype);
				}
			} 
		}

		///<summary>
		///Represents a list of 'Phone'-formats 
		///</summary>
		public StringFormats Phone
		{
			get
			{
				if (m_InternalCOMObject.Phone == null)
				{
					return null; 
				}
				else
				{
					return new StringFormats(m_InternalCOMObject.Phone);
				}
			} 
		}

		///<summary>
		///Represents a list of 'Custom'-formats 
		///</summary>
		public StringFormats Custom
		{
			get
			{
				// The Custom list follows the same rules as the fixed format kinds.
				if (m_InternalCOMObject.Custom == null)
				{
					return null; 
				}
				else
				{
					return new StringFormats(m_InternalCOMObject.Custom);
				}
			} 
		}
	}
}
