/*
 * Holds the XML namespace, prefix and prefixed element names that HelpManager uses with XPath to
 * read the component ordering file, config.xml.
 */
namespace BRAROZO.X4D.OnlineHelp
{
    public class HelpFileConfigXMLKeys
    {
        public const string NS = "urn:irisxtract:onlinehelpconfig";

        public const string NSPrefix = "onlinehelpconfig";

        public const string HelpFilesRoot = "onlinehelpconfig:HelpFiles";

        public const string Component = "onlinehelpconfig:Component";

        public const string HelpDocument = "onlinehelpconfig:HelpDocument";

        public const string NameAttr = "Name";
    }
}
