/*
 * Holds the settings for one document-split field: an output field name, two integer selectors and
 * the last value seen. All four are exposed to COM as read/write properties without validation.
 */
using System;
using System.Runtime.InteropServices;

namespace DContextEngine
{
	/// <summary>
	/// COM access goes through _CDocSplitField only.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None)]
	[Guid("49538735-7038-44ac-9767-FAD4C6565264")]
	[ComDefaultInterface(typeof(DContextEngine._CDocSplitField))]
	public class CDocSplitField : DContextEngine._CDocSplitField
	{
		public const string ClassId = "49538735-7038-44ac-9767-FAD4C6565264";
		public const string InterfaceId = "A5BD3B28-E513-4668-A191-A38009A0FBE2";
		public const string EventsId = "191DF38E-8F7F-4592-AFA4-6FC888024B1E";
		
		//Memebervariables
		private string mTargetField;	//Name des Ausgabefeldes
		private int mDocSplitMode;		//Zu überwachendes bzw. Auszuwertendes Wertefeld
		private int mDocSplitType;		//Art der Auswertung 
		/// <summary>
		/// Starts as "~" rather than empty, so any stored value other than "~", an empty string
		/// included, differs from the initial state.
		/// </summary>
		private string mLastValue;

		public string TargetField
		{
			get
			{ 
				return mTargetField;
			}
			set 
			{ 
				mTargetField = value; 
			}
		}

		public int DocSplitMode
		{
			get
			{ 
				return mDocSplitMode;
			}
			set 
			{ 
				mDocSplitMode = value; 
			}
		}

        public int DocSplitType
        {
            get
            {
                return mDocSplitType;
            }
            set
            {
                mDocSplitType = value;
            }
        }

        public string LastValue
        {
            get
            {
                return mLastValue;
            }
            set
            {
                mLastValue = value;
            }
		}
		
		/// <summary>
		/// DocSplitMode and DocSplitType are not set here and stay 0 until a caller assigns them.
		/// </summary>
		internal CDocSplitField()
		{
			mTargetField = "";
			mLastValue = "~";
		}
	}	//Class CDocSplitField
} //namespace DContextEngine
