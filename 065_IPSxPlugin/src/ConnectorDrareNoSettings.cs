// The missing part of the plug-in assembly IPSxPlugin: the connector plug-in's factory and the settings its export and import
// read (target connector, its configuration, registration), written from the plug-in's calls.
using System.IO;
using System.Xml.Linq;
using IPSxCore;

namespace IPSxPlugin
{
    public partial class ConnectorDrareNoFactory : PluginFactory
    {
        internal static ConnectorDrareNoFactory Instance { get; private set; }

        public ConnectorDrareNoFactory()
        {
            Instance = this;
            Description = new PluginDescription("Connector", "ConnectorDrareNo", "", 1, 0);
        }

        public override Plugin CreateInstance(IService service) { return new ConnectorDrareNo(); }

        public override Settings CreateSettings() { return new ConnectorDrareNoSettings(); }
    }

    public partial class ConnectorDrareNoSettings
    {
        /// <summary>The connector's file, e.g. "DrareNo.FTP.dll", loaded from BaseDirectory.</summary>
        public string Target { get; set; }
        public string BaseDirectory { get; set; }
        /// <summary>A configuration file of the connector; without one, WriteConfig's text is used.</summary>
        public string ConfigFile { get; set; }
        public string ConfigData { get; set; }
        /// <summary>Import from the repository instead of export.</summary>
        public bool Input { get; set; }
        public bool OAuthBased { get; set; }
        public bool PromptForSettings { get; set; }
        public bool Connected { get; private set; }
        public string Token { get; set; }
        public string Folder { get; set; }
        public string FolderId { get; set; }

        /// <summary>Export through the connector framework's own program (DrareNo.exe) instead of in process.</summary>
        public bool External { get; set; }
        /// <summary>The connector's configuration face that Connect loaded (the import lists and downloads through it).</summary>
        public DrareNo.Api.Core Config { get; private set; }

        /// <summary>
        /// Loads the target connector with the configuration (ConfigFile, else WriteConfig's text) and connects it; false with
        /// the connector's error in Config.GetLastError(). Not interactive: the connector shows no dialog.
        /// </summary>
        public bool Connect(bool interactive)
        {
            Disconnect();
            string config = string.IsNullOrEmpty(ConfigFile) ? (ConfigData = WriteConfig()) : ConfigFile;
            Config = new DrareNo.Api.Core();
            if (!string.IsNullOrEmpty(BaseDirectory) && Directory.Exists(BaseDirectory)) Config.SetParameter("baseDirectory", BaseDirectory);
            if (!interactive) Config.SetParameter("interactive", "false");
            Connected = Config.Load(GetTarget(config)) && Config.Initialize(config) && Config.Connect();
            return Connected;
        }

        public void Disconnect()
        {
            if (Config != null) Config.Disconnect();
            Connected = false;
        }

        public string WriteConfig()
        {
            return new XElement("Configuration", new XAttribute("target", Target ?? ""), new XElement("Folder", Folder ?? "")).ToString();
        }

        public string GetConfigFile() { return ConfigFile; }

        /// <summary>The connector the configuration names, else the settings' target.</summary>
        public string GetTarget(string config)
        {
            try
            {
                var t = (string)XDocument.Load(config).Root.Attribute("target");
                if (!string.IsNullOrEmpty(t)) return t;
            }
            catch (System.Exception) { }
            return Target;
        }

        /// <summary>The connector's registration key; connectors are registered with a licence, and none is here, so there is no key.</summary>
        public string GetMagicKey(string target) { return null; }

        /// <summary>The text of a connector framework's error: its message (else its title) and its code; null for none.</summary>
        public string GetErrorMessage(DrareNo.Api.ErrorMessage error)
        {
            if (error == null || error.Code == DrareNo.Base.ErrorCode.Ok) return null;
            return (string.IsNullOrEmpty(error.Message) ? error.Title : error.Message) + " (" + (int)error.Code + ")";
        }

        /// <summary>Registered only with a registration key for the target (licence check).</summary>
        public bool IsRegistered() { return !string.IsNullOrEmpty(GetMagicKey(Target)); }
    }
}
