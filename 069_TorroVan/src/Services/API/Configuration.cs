using System;
using System.Xml.Serialization;
using TorroVan.LowLevel;
using TorroVan.Messages;

namespace TorroVan.Services.API {
	/// <summary>
	/// Classe liée à la configuration des serveurs
	/// </summary>
	public class Configuration
	{
		/// <summary>
		/// The private constructor keeps this class from being instantiated, so every operation is
		/// reached through its static methods.
		/// </summary>
		private Configuration() {}

		/// <summary>
		/// Permet de lire la configuration des emails
		/// </summary>
		public static TorroVan.Messages.MDatabaseMailOutOptions LoadMailOutConfiguration(TorroVan.LowLevel.Connection connection) {
			TorroVan.Messages.MDatabaseMailOutOptions result = new TorroVan.Messages.MDatabaseMailOutOptions();
			// Each Load and Save pair here shares one options type, so the object returned by Load
			// can be passed back unchanged to the matching Save.
			connection.CallSingle(false, "Configuration", "loadMailOutConfiguration", new string[] { }, new Type[] { }, new TorroVan.LowLevel.IMessage[] { }, result);
			return result;
		}

		/// <summary>
		/// Permet d'enregistrer la configuration des emails
		/// </summary>
		public static void SaveMailOutConfiguration(TorroVan.Messages.MDatabaseMailOutOptions mailOutConfiguration, TorroVan.LowLevel.Connection connection) {
			// The whole options object is sent, so leaving out fields the caller did not load can
			// overwrite them on the server.
			connection.CallNone(true, "Configuration", "saveMailOutConfiguration", new string[] { "mailOutConfiguration" }, new Type[] { typeof(TorroVan.Messages.MDatabaseMailOutOptions) }, new TorroVan.LowLevel.IMessage[] { mailOutConfiguration });
		}

		/// <summary>
		/// Permet de supprimer la configuration des emails
		/// </summary>
		public static void ClearMailOutConfiguration(TorroVan.LowLevel.Connection connection) {
			// This sends no arguments, and it is the only Clear operation in this class; the other
			// option groups have only Load and Save.
			connection.CallNone(true, "Configuration", "clearMailOutConfiguration", new string[] { }, new Type[] { }, new TorroVan.LowLevel.IMessage[] { });
		}

		/// <summary>
		/// Permet de lire la configuration de l'intéragration avec Office
		/// </summary>
		public static TorroVan.Messages.MDatabaseOfficeIntegrationOptions LoadOfficeIntegrationConfiguration(TorroVan.LowLevel.Connection connection) {
			TorroVan.Messages.MDatabaseOfficeIntegrationOptions result = new TorroVan.Messages.MDatabaseOfficeIntegrationOptions();
			// Every load here creates an empty message and relies on CallSingle to fill it, so the
			// returned object is a new instance on each call.
			connection.CallSingle(false, "Configuration", "loadOfficeIntegrationConfiguration", new string[] { }, new Type[] { }, new TorroVan.LowLevel.IMessage[] { }, result);
			return result;
		}

		/// <summary>
		/// Permet d'enregistrer la configuration de l'intéragration avec Office
		/// </summary>
		public static void SaveOfficeIntegrationConfiguration(TorroVan.Messages.MDatabaseOfficeIntegrationOptions officeIntegrationConfiguration, TorroVan.LowLevel.Connection connection) {
			connection.CallNone(true, "Configuration", "saveOfficeIntegrationConfiguration", new string[] { "officeIntegrationConfiguration" }, new Type[] { typeof(TorroVan.Messages.MDatabaseOfficeIntegrationOptions) }, new TorroVan.LowLevel.IMessage[] { officeIntegrationConfiguration });
		}

		/// <summary>
		/// Permet de lire la configuration de la recherche rapide
		/// </summary>
		public static TorroVan.Messages.MDatabaseQuickSearchOptions LoadQuickSearchConfiguration(TorroVan.LowLevel.Connection connection) {
			TorroVan.Messages.MDatabaseQuickSearchOptions result = new TorroVan.Messages.MDatabaseQuickSearchOptions();
			// The operation names are sent as strings. If the pair "loadQuickSearchConfiguration"
			// and "saveQuickSearchConfiguration" is edited, both strings must still match the
			// server.
			connection.CallSingle(false, "Configuration", "loadQuickSearchConfiguration", new string[] { }, new Type[] { }, new TorroVan.LowLevel.IMessage[] { }, result);
			return result;
		}

		/// <summary>
		/// Permet d'enregistrer la configuration de la recherche rapide
		/// </summary>
		public static void SaveQuickSearchConfiguration(TorroVan.Messages.MDatabaseQuickSearchOptions quickSearchConfiguration, TorroVan.LowLevel.Connection connection) {
			connection.CallNone(true, "Configuration", "saveQuickSearchConfiguration", new string[] { "quickSearchConfiguration" }, new Type[] { typeof(TorroVan.Messages.MDatabaseQuickSearchOptions) }, new TorroVan.LowLevel.IMessage[] { quickSearchConfiguration });
		}

		/// <summary>
		/// Permet de lire la configuration de la recherche d'étiquettes
		/// </summary>
		public static TorroVan.Messages.MDatabaseLabelSearchOptions LoadLabelSearchConfiguration(TorroVan.LowLevel.Connection connection) {
			TorroVan.Messages.MDatabaseLabelSearchOptions result = new TorroVan.Messages.MDatabaseLabelSearchOptions();
			// Label search has its own options type, separate from quick search, and the two are
			// loaded and saved independently.
			connection.CallSingle(false, "Configuration", "loadLabelSearchConfiguration", new string[] { }, new Type[] { }, new TorroVan.LowLevel.IMessage[] { }, result);
			return result;
		}

		/// <summary>
		/// Permet d'enregistrer la configuration de la recherche des étiquettes
		/// </summary>
		public static void SaveLabelSearchConfiguration(TorroVan.Messages.MDatabaseLabelSearchOptions labelSearchConfiguration, TorroVan.LowLevel.Connection connection) {
			connection.CallNone(true, "Configuration", "saveLabelSearchConfiguration", new string[] { "labelSearchConfiguration" }, new Type[] { typeof(TorroVan.Messages.MDatabaseLabelSearchOptions) }, new TorroVan.LowLevel.IMessage[] { labelSearchConfiguration });
		}

		/// <summary>
		/// Permet de lire la configuration de la visionneuse
		/// </summary>
		public static TorroVan.Messages.MDatabaseViewerOptions LoadViewerConfiguration(TorroVan.LowLevel.Connection connection) {
			TorroVan.Messages.MDatabaseViewerOptions result = new TorroVan.Messages.MDatabaseViewerOptions();
			// This follows the same pattern as the other loads: no arguments, false as the first
			// argument, and a filled options object returned.
			connection.CallSingle(false, "Configuration", "loadViewerConfiguration", new string[] { }, new Type[] { }, new TorroVan.LowLevel.IMessage[] { }, result);
			return result;
		}

		/// <summary>
		/// Permet d'enregistrer la configuration de la visionneuse
		/// </summary>
		public static void SaveViewerConfiguration(TorroVan.Messages.MDatabaseViewerOptions viewerConfiguration, TorroVan.LowLevel.Connection connection) {
			connection.CallNone(true, "Configuration", "saveViewerConfiguration", new string[] { "viewerConfiguration" }, new Type[] { typeof(TorroVan.Messages.MDatabaseViewerOptions) }, new TorroVan.LowLevel.IMessage[] { viewerConfiguration });
		}

		/// <summary>
		/// Permet de lire la configuration de la page de bienvenue
		/// </summary>
		public static TorroVan.Messages.MDatabaseWelcomePageOptions LoadWelcomePageConfiguration(TorroVan.LowLevel.Connection connection) {
			TorroVan.Messages.MDatabaseWelcomePageOptions result = new TorroVan.Messages.MDatabaseWelcomePageOptions();
			// The welcome page options are loaded on their own, with no dependence on the startup
			// page options.
			connection.CallSingle(false, "Configuration", "loadWelcomePageConfiguration", new string[] { }, new Type[] { }, new TorroVan.LowLevel.IMessage[] { }, result);
			return result;
		}

		/// <summary>
		/// Permet d'enregistrer la configuration de la page de bienvenue
		/// </summary>
		public static void SaveWelcomePageConfiguration(TorroVan.Messages.MDatabaseWelcomePageOptions welcomePageConfiguration, TorroVan.LowLevel.Connection connection) {
			connection.CallNone(true, "Configuration", "saveWelcomePageConfiguration", new string[] { "welcomePageConfiguration" }, new Type[] { typeof(TorroVan.Messages.MDatabaseWelcomePageOptions) }, new TorroVan.LowLevel.IMessage[] { welcomePageConfiguration });
		}

		/// <summary>
		/// Permet de lire la configuration du démarrage iGEC
		/// </summary>
		public static TorroVan.Messages.MDatabaseStartupPageOptions LoadStartupPageConfiguration(TorroVan.LowLevel.Connection connection) {
			TorroVan.Messages.MDatabaseStartupPageOptions result = new TorroVan.Messages.MDatabaseStartupPageOptions();
			// The summary calls this the iGEC startup, and the server name is
			// "loadStartupPageConfiguration", so it is this name that has to be kept.
			connection.CallSingle(false, "Configuration", "loadStartupPageConfiguration", new string[] { }, new Type[] { }, new TorroVan.LowLevel.IMessage[] { }, result);
			return result;
		}

		/// <summary>
		/// Permet d'enregistrer la configuration du démarrage iGEC
		/// </summary>
		public static void SaveStartupPageConfiguration(TorroVan.Messages.MDatabaseStartupPageOptions startupPageConfiguration, TorroVan.LowLevel.Connection connection) {
			connection.CallNone(true, "Configuration", "saveStartupPageConfiguration", new string[] { "startupPageConfiguration" }, new Type[] { typeof(TorroVan.Messages.MDatabaseStartupPageOptions) }, new TorroVan.LowLevel.IMessage[] { startupPageConfiguration });
		}

		/// <summary>
		/// Permet d'enregistrer la configuration d'une extension
		/// </summary>
		public static void SaveExtensionConfiguration(TorroVan.Messages.MExtensionConfiguration extensionConfiguration, TorroVan.LowLevel.Connection connection) {
			// The extension is identified from inside the configuration object itself, since no
			// separate code argument is sent.
			connection.CallNone(true, "Configuration", "saveExtensionConfiguration", new string[] { "extensionConfiguration" }, new Type[] { typeof(TorroVan.Messages.MExtensionConfiguration) }, new TorroVan.LowLevel.IMessage[] { extensionConfiguration });
		}

		/// <summary>
		/// Permet de lire la configuration d'une extension
		/// </summary>
		public static void LoadExtensionConfiguration(TorroVan.Messages.MExtensionConfiguration extensionConfiguration, TorroVan.LowLevel.Connection connection) {
			// Unlike the other loads, this uses true and returns nothing; the same
			// MExtensionConfiguration object is passed as the argument and is filled in place
			// with the server reply.
			connection.CallSingle(true, "Configuration", "loadExtensionConfiguration", new string[] { "extensionConfiguration" }, new Type[] { typeof(TorroVan.Messages.MExtensionConfiguration) }, new TorroVan.LowLevel.IMessage[] { extensionConfiguration }, extensionConfiguration);
		}
	}
}
