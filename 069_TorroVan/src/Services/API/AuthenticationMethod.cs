/*
 * Turns the remote "AuthenticationMethod" operations into static calls over a Connection supplied
 * by the caller. Each method packs its arguments into three arrays: wire names, types and message
 * values. The three arrays are matched by position. It then passes them, with the service and
 * operation names, to CallSingle, CallList or CallNone, depending on whether one object, a list or
 * nothing comes back. The only shared piece is the connection, since no state is kept between
 * calls. The leading flag is false for the load and search calls and true for the save and delete
 * calls.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using TorroVan.LowLevel;
using TorroVan.Messages;

namespace TorroVan.Services.API {
	/// <summary>
	/// Methodes permettant la gestion de l'authentification des utilisateurs
	/// </summary>
	public class AuthenticationMethod
	{
		/// <summary>
		/// A private constructor means the class cannot be instantiated, so its members can only be
		/// reached statically.
		/// </summary>
		private AuthenticationMethod() {}

		/// <summary>
		/// Permet de charger la configuration d'authentification
		/// </summary>
		public static TorroVan.Messages.MAuthenticationMethodConfigurationMain LoadMainConfiguration(TorroVan.LowLevel.Connection connection) {
			TorroVan.Messages.MAuthenticationMethodConfigurationMain result = new TorroVan.Messages.MAuthenticationMethodConfigurationMain();
			// The result object is passed in and later returned as the same reference. Its content
			// after return is whatever CallSingle writes into it, and if nothing is written, the
			// caller gets a default-constructed instance.
			connection.CallSingle(false, "AuthenticationMethod", "loadMainConfiguration", new string[] { }, new Type[] { }, new TorroVan.LowLevel.IMessage[] { }, result);
			return result;
		}

		/// <summary>
		/// Permet de sauvegarder la configuration d'authentification
		/// </summary>
		public static void SaveMainConfiguration(TorroVan.Messages.MAuthenticationMethodConfigurationMain configuration, TorroVan.LowLevel.Connection connection) {
			connection.CallNone(true, "AuthenticationMethod", "saveMainConfiguration", new string[] { "configuration" }, new Type[] { typeof(TorroVan.Messages.MAuthenticationMethodConfigurationMain) }, new TorroVan.LowLevel.IMessage[] { configuration });
		}

		/// <summary>
		/// Permet de rechercher les methodes d'authentification
		/// </summary>
		public static System.Collections.Generic.IList<TorroVan.Messages.MCode> SearchMethods(TorroVan.LowLevel.Connection connection) {
			System.Collections.Generic.IList<TorroVan.Messages.MCode> result = new System.Collections.Generic.List<TorroVan.Messages.MCode>();
			// There are no arguments, so all three arrays are empty. The list is created here and
			// returned whatever happens, so it comes back empty rather than null when CallList
			// adds nothing.
			connection.CallList(false, "AuthenticationMethod", "searchMethods", new string[] { }, new Type[] { }, new TorroVan.LowLevel.IMessage[] { }, result);
			return result;
		}

		/// <summary>
		/// Permet de charger la configuration d'une methode
		/// </summary>
		public static System.Collections.Generic.IList<TorroVan.Messages.MAuthenticationMethodConfigurationBase> LoadMethodConfiguration(TorroVan.Messages.MCode method, TorroVan.LowLevel.Connection connection) {
			System.Collections.Generic.IList<TorroVan.Messages.MAuthenticationMethodConfigurationBase> result = new System.Collections.Generic.List<TorroVan.Messages.MAuthenticationMethodConfigurationBase>();
			connection.CallList(false, "AuthenticationMethod", "loadMethodConfiguration", new string[] { "method" }, new Type[] { typeof(TorroVan.Messages.MCode) }, new TorroVan.LowLevel.IMessage[] { method }, result);
			return result;
		}

		/// <summary>
		/// Permet de sauvegarder la configuration d'une methode d'authentification
		/// </summary>
		public static void SaveMethodConfiguration(TorroVan.Messages.MCode method, TorroVan.Messages.MAuthenticationMethodConfigurationBase authenticationMethod, TorroVan.LowLevel.Connection connection) {
			// The names, types and values arrays each hold method first and authenticationMethod
			// second, and they must be reordered together.
			connection.CallNone(true, "AuthenticationMethod", "saveMethodConfiguration", new string[] { "method", "authenticationMethod" }, new Type[] { typeof(TorroVan.Messages.MCode), typeof(TorroVan.Messages.MAuthenticationMethodConfigurationBase) }, new TorroVan.LowLevel.IMessage[] { method, authenticationMethod });
		}

		/// <summary>
		/// Permet de (re)initialiser la configuration d'une methode d'authentification
		/// </summary>
		public static void DeleteMethodConfiguration(TorroVan.Messages.MCode method, TorroVan.LowLevel.Connection connection) {
			// Uses the same wire layout as LoadMethodConfiguration, but goes through CallNone with
			// the flag set to true, so nothing is returned.
			connection.CallNone(true, "AuthenticationMethod", "deleteMethodConfiguration", new string[] { "method" }, new Type[] { typeof(TorroVan.Messages.MCode) }, new TorroVan.LowLevel.IMessage[] { method });
		}
	}
}
