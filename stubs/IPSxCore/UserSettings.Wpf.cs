// Stands in for the product core IPSxCore: the user setting the Project Manager's restart sets, and saving it.
using System;
using System.IO;
using System.Xml.Linq;

namespace IPSxCore
{
    public partial class UserSettings
    {
        public bool LoginAsked { get; set; }

        public static string FilePath
        {
            get { return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "IPSx", "UserSettings.xml"); }
        }

        public static void Save()
        {
            Directory.CreateDirectory(Path.GetDirectoryName(FilePath));
            new XElement("UserSettings", new XElement("LoginAsked", Current.LoginAsked)).Save(FilePath);
        }
    }
}
