/*
 * Holds a page name, a DocID flag and a growable array of CDocSplitField entries reached through
 * an integer indexer. Writing past the end enlarges the array, and reading out of range yields
 * null. DocSplitFieldl and DocSplitFieldu give the lower and upper index bounds for loops over the
 * entries.
 */
using System;
using System.Runtime.InteropServices;

namespace DContextEngine
{
	[ClassInterface(ClassInterfaceType.None)]
	[Guid("877AC261-789C-4fee-92A8-095E7C4E7FAD")]
	[ComDefaultInterface(typeof(DContextEngine._CDocSplitValues))]
    public class CDocSplitValues : DContextEngine._CDocSplitValues
	{
		public const string ClassId = "877AC261-789C-4fee-92A8-095E7C4E7FAD";
		public const string InterfaceId = "650CF64F-D04C-4ecb-A910-044A95C217F6";
		public const string EventsId = "A10EC277-9A44-4fc8-B1E3-70462021DCBC";

		private string mPageName;
        private bool mDocID;
		private CDocSplitField[] gcDocSplitFields;

		public string PageName
		{
			get
			{
				return mPageName;
			}
			set 
			{ 
				mPageName = value; 
			}
		}

        public bool DocID
        {
            get
            {
                return mDocID;
            }
            set
            {
                mDocID = value;
            }
        }
										
		internal CDocSplitValues() //Construktor
		{
            mDocID = true;
			mPageName = "~";
			// A zero-length array, so DocSplitFieldu reports -1 until the first entry is stored.
			gcDocSplitFields = new CDocSplitField[0];
		}

		public CDocSplitField this[int Index]
		{
			get
			{
				// A negative or too-large index returns null instead of throwing.
				if(Index >= 0 && Index <= gcDocSplitFields.GetUpperBound(0))
					return gcDocSplitFields[Index];
				else
					return null;
			}
			set
			{
				try
				{
					// Example: with one entry (upper bound 0), storing at index 3 resizes the
					// array to length 4 and leaves slots 1 and 2 null. A negative index skips both
					// steps and stores nothing.
					if(Index > gcDocSplitFields.GetUpperBound(0))
						Array.Resize(ref gcDocSplitFields, Index+1);

					if(Index >= 0 && Index <= gcDocSplitFields.GetUpperBound(0))
						gcDocSplitFields[Index] = value;
				}
				catch (Exception ErrorInfo)
				{
					string x = ErrorInfo.StackTrace;
					throw; 
				}
			}
		}

		public int DocSplitFieldu
		{
			get
			{
				return gcDocSplitFields.GetUpperBound(0);
			}
		}

		/// <summary>
		/// Always 0, because the array is zero-based.
		/// </summary>
		public int DocSplitFieldl
		{
			get
			{
				return 0;
			}
		}
	}	//Class CDocSplitValues
}
