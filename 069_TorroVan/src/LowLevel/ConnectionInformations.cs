namespace TorroVan.LowLevel
{
	/// <summary>
	/// Holder of the settings used to open a connection; every value is set once in a constructor
	/// and exposed read-only.
	/// </summary>
	public class ConnectionInformations
	{
		/// <summary>
		/// Server where connection will be done
		/// </summary>
		public string Server { get { return server; } }

		private string server;

		/// <summary>
		/// Asked database on server
		/// </summary>
		public string DataBase { get { return this.database; } }

		private string database;

		/// <summary>
		/// Login for connection
		/// </summary>
		public string Login { get { return login; } }

		private string login;

		/// <summary>
		/// Password for connection
		/// </summary>
		public string Password { get { return password; } }

		private string password;

		/// <summary>
		/// User on behalf of whom the connection is done
		/// </summary>
		public string OnBehalfOf { get { return this.onBehalfOf; } }

		private string onBehalfOf;

		/// <summary>
		/// Status of connection ( pooled or direct )
		/// </summary>
		public bool Pooled { get { return this.pooled; } }

		private bool pooled;

		/// <summary>
		/// Language of the user
		/// </summary>
		public string Language { get { return this.language; } }

		private string language;

        /// <summary>
        /// Trust process
        /// </summary>
        internal bool Trusted { get { return this.trusted; } }

        private bool trusted;

        /// <summary>
        /// Contructor of connection structure
        /// </summary>
        /// <param name="server">Server where connection will be done</param>
        /// <param name="pooled">Status of connection ( pooled or direct )</param>
        public ConnectionInformations(string server, bool pooled)
        {
            // This form leaves database, login, password, onBehalfOf and language null, so it only
            // carries the server and the pooling choice.
            this.server = server;
            this.pooled = pooled;
            // Trusted defaults to false, so only the full constructor can mark a trust login.
            this.trusted = false;
        }
		/// <summary>
		/// Constructor of connection structure
		/// </summary>
		/// <param name="server">Server where connection will be done</param>
		/// <param name="database">Asked database on server</param>
		/// <param name="login">Login visible by user</param>
		/// <param name="password">Password for connection</param>
        /// <param name="onBehalfOf">User onbehalf ofwhich an administration user do the connection</param>
		/// <param name="pooled">Status of connection ( pooled or direct )</param>
        /// <param name="language">The language settings of the user</param>
        /// <param name="trusted">Is the login method of trust type</param>
		public ConnectionInformations(string server,
                                      string database,
                                      string login,
                                      string password,
                                      string onBehalfOf,
                                      bool pooled,
                                      string language,
                                      bool trusted)
		{
			// Values are stored as given, with no null or empty check.
			this.server = server;
			this.database = database;
			this.login = login;
			this.password = password;
            this.onBehalfOf = onBehalfOf;
			this.pooled = pooled;
            this.language = language;
            this.trusted = trusted;
        }
	}
}
