/*
 * Wraps a ScanOperation value with a localized display name for selection lists. ToString indexes
 * names by the enum's integer value, so the array order must follow ScanOperation. All offers
 * InsertAfter and then InsertBefore. Append builds a new AppendSimple instance on each read.
 */
using System.Collections.Generic;
using IPSxCore;
using System.ComponentModel;

using WPFLocalizeExtension.Engine;

namespace IPSxServiceApi
{
    public class ScanMode : INotifyPropertyChanged
    {
        public ScanOperation Mode { get; private set; }

        public static ScanMode Append
        {
            get { return new ScanMode { Mode = ScanOperation.AppendSimple }; }
        }

        /// <summary>
        /// Each string is a localization key passed to Babl.GetString, not display text.
        /// </summary>
        static string[] names = new string[] {
		    // ScanOperation.AppendSimple			= 0
		    "AppendSimple", 
		    // ScanOperation.InsertBefore			= 1
		    "InsertBefore", 
		    // ScanOperation.InsertAfter			= 2
		    "InsertAfter", 
		    // ScanOperation.Replace			    = 3
		    "Replace"};

        /// <summary>
        /// Shared instances: every read of All returns this same array.
        /// </summary>
        static ScanMode[] listOfAllScanModes = new ScanMode[] {
                new ScanMode {
                    Mode = ScanOperation.InsertAfter
                },
                new ScanMode {
                    Mode = ScanOperation.InsertBefore
                }

        };
        public static IEnumerable<ScanMode> All
        {
            get { return listOfAllScanModes; }
        }

        public override string ToString()
        {
            return Babl.GetString(names[(int)Mode]);
        }

        public event PropertyChangedEventHandler PropertyChanged;

        protected void OnPropertyChanged(string propertyName)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
