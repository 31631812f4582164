// TorroVan.SDK core: a saved server connection and the Office default actions stored with it.
using System;
using System.Xml.Serialization;

namespace TorroVan.SDK.Messages
{
    /// <summary>How a connection authenticates: user and password, or a Windows (Spnego) ticket.</summary>
    public enum ConnectionMode
    {
        Normal,
        Spnego
    }

    /// <summary>Which version of a document an Office action takes.</summary>
    public enum VersionOptions
    {
        Ask,
        Minor,
        Major,
        Branch,
        Root,
        Translation
    }

    /// <summary>Answer of a yes/no default action.</summary>
    public enum StandardOptions
    {
        Ask,
        Yes,
        No
    }

    /// <summary>How a mail is stored.</summary>
    public enum MailFormatOptions
    {
        Ask,
        Msg,
        Eml,
        Body,
        Split
    }

    /// <summary>
    /// One saved connection (server URL and database) with its default actions. Saved with
    /// XmlSerializer in the local configuration file.
    /// </summary>
    [Serializable]
    public class ConnectionInfo
    {
        [XmlIgnore]
        public string _id = Guid.NewGuid().ToString();

        public string ID
        {
            get { return _id; }
            set { _id = value; }
        }

        public string ServerUrl { get; set; }

        public string DatabaseName { get; set; }

        public ConnectionMode Mode { get; set; }

        public string LocalConfig { get; set; }

        public VersionOptions Version { get; set; }

        public StandardOptions Reserve { get; set; }

        public StandardOptions Unreserve { get; set; }

        public MailFormatOptions MailFormat { get; set; }

        public StandardOptions Attachment { get; set; }

        public StandardOptions AttachmentIndex { get; set; }

        public bool LastConnection { get; set; }

        public bool ConnectOnStartup { get; set; }
    }
}
