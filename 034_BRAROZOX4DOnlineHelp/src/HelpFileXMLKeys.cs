/*
 * Holds the namespace, prefix, prefixed element names and attribute names for one help description
 * file. HelpManager joins HelpFileRoot, a slash and a child name to form its XPath queries.
 */
namespace BRAROZO.X4D.OnlineHelp
{
    public class HelpFileXMLKeys
    {
        public const string NS = "urn:irisxtract:onlinehelp";

        public const string NSPrefix = "onlinehelp";

        public const string HelpFileRoot = "onlinehelp:HelpFile";

        public const string AvailableInComponent = "onlinehelp:AvailableInComponent";

        public const string MenuText = "onlinehelp:MenuText";

        public const string IncludeLanguage = "onlinehelp:IncludeLanguage";

        public const string ExcludeLanguage = "onlinehelp:ExcludeLanguage";

        public const string File = "onlinehelp:File";

        public const string SortIndex = "onlinehelp:SortIndex";

        public const string Name = "onlinehelp:Name";

        public const string NameAttr = "Name";

        /// <summary>
        /// Only the exact attribute value "1" turns this on.
        /// </summary>
        public const string ShowAllLanguagesAttr = "ShowAllLanguages";

        public const string CodeAttr = "Code";
    }

}
