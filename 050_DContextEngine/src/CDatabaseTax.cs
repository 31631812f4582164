/*
 * Names the tax table, the column holding the country code and four tax columns numbered 1 to 4.
 * The internal constructor sets fixed defaults, and COM clients read or change them through the
 * properties.
 */
using System;
using System.Runtime.InteropServices;

namespace DContextEngine
{
	/// <summary>
	/// COM members come from _CDatabaseTax; no class interface is generated.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None)]
	[Guid("BC954C0D-5609-4a16-A9F0-9033CD2AE1B3")]
	[ComDefaultInterface(typeof(DContextEngine._CDatabaseTax))]
	public class CDatabaseTax : _CDatabaseTax
	{
		public const string ClassId = "BC954C0D-5609-4a16-A9F0-9033CD2AE1B3";
		public const string InterfaceId = "3648057A-0297-4f59-8453-59D58E7D11F7";
		public const string EventsId = "A0D8881F-9E4D-4778-94CA-453D741ECE2C";

		private string mName;
		private string mColumnCountryCode;
		private string mColumnTax1;
		private string mColumnTax2;
		private string mColumnTax3;
		private string mColumnTax4;
		
		public string Name
		{
			get
			{
				return mName;
			}
			set 
			{ 
				mName = value; 
			}
		}

        public string ColumnCountryCode
        {
            get
            {
                return mColumnCountryCode;
            }
            set
            {
                mColumnCountryCode = value;
            }
        }

		/// <summary>
		/// The four tax column properties are independent; nothing here requires them to name
		/// different columns.
		/// </summary>
		public string ColumnTax1
		{
			get
			{
				return mColumnTax1;
			}
			set 
			{ 
				mColumnTax1 = value; 
			}
		}

		public string ColumnTax2
		{
			get
			{
				return mColumnTax2;
			}
			set 
			{ 
				mColumnTax2 = value; 
			}
		}
			
		public string ColumnTax3
		{
			get
			{
				return mColumnTax3;
			}
			set 
			{ 
				mColumnTax3 = value; 
			}
		}

		public string ColumnTax4
		{
			get
			{
				return mColumnTax4;
			}

			set 
			{ 
				mColumnTax4 = value; 
			}
		}
		
		/// <summary>
		/// Every column name is set here, so none of the six fields is null until a setter stores
		/// null.
		/// </summary>
		internal CDatabaseTax()
		{
			mName = "Stamm_MWST";
			mColumnCountryCode = "LAND";
			mColumnTax1 = "MWST1";
			mColumnTax2 = "MWST2";
			mColumnTax3 = "MWST3";
			mColumnTax4 = "MWST4";
		}
	}
}
