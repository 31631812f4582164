using System;

namespace TorroVan.Tools
{
	/// <summary>
	/// HTTP based constants.
	/// </summary>
	public class HttpBasedProtocolConstants
	{
		/// <summary>
		/// The Header name for the database name
		/// </summary>
		public const string HTTP_HEADER_FOR_DATABASE_NAME = "Database";
		/// <summary>
		/// the header for the language.
		/// </summary>
		public const string HTTP_HEADER_FOR_LANGUAGE = "Language";
		/// <summary>
		/// The type of user credentials.
		/// </summary>
		public const string HTTP_HEADER_FOR_CREDENTIALS_TYPE = "LoginType";
		/// <summary>
		/// The name of the user.
		/// </summary>
		public const string HTTP_HEADER_FOR_USER_NAME = "User";
		/// <summary>
		/// The name of the substituted operator login name for the session.
		/// </summary>
		public const string HTTP_HEADER_FOR_SUBSTITUTED_OPERATOR = "Delegate";
		/// <summary>
		/// The password of the user.
		/// </summary>
		public const string HTTP_HEADER_FOR_USER_CREDENTIALS = "Credentials";
		/// <summary>
		/// the TorroVan POST API.
		/// </summary>
		public const string HTTP_API_SBM = "api/sbm";
		/// <summary>
		/// HTTP post method token
		/// </summary>
		public const string HTTP_METHOD_POST = "POST";
		/// <summary>
		/// http content type for TorroVan API.
		/// </summary>
		public const string HTTP_CONTENT_TYPE = "application/TorroVan-protocol";
		/// <summary>
		/// Timeout in milliseconds.
		/// </summary>
		public const Int32 DEFAULT_TIMEOUT = 100000;
	}
}
