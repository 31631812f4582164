// TorroVan.SDK core: the open session a client works in (service factory, session, application path).
using System;
using TorroVan.LowLevel;
using TorroVan.Services;
using TorroVan.SDK.Messages;

namespace TorroVan.SDK
{
    /// <summary>
    /// An open session on one TorroVan database: the services to call, what the session is bound to,
    /// and the folder of the application (default images live in its "default" sub-folder).
    /// </summary>
    public class Context
    {
        public Context(IServiceFactory serviceFactory, string serverUrl, string applicationPath)
        {
            if (serviceFactory == null)
                throw new ArgumentNullException("serviceFactory");
            this.ServiceFactory = serviceFactory;
            this.ApplicationPath = applicationPath;
            string database = serviceFactory.Session == null ? null : serviceFactory.Session.getDatabaseName();
            this.Session = new Session(new Database(database, new Server(new Uri(serverUrl))));
        }

        public IServiceFactory ServiceFactory { get; private set; }

        public Session Session { get; private set; }

        public string ApplicationPath { get; private set; }

        /// <summary>
        /// Logs in to the database of a saved connection and returns the context of that session.
        /// A Spnego connection logs in with the ticket given as password.
        /// </summary>
        public static Context Open(ConnectionInfo connection, string login, string password, string language, string applicationPath)
        {
            ConnectionInformations informations = new ConnectionInformations(connection.ServerUrl, connection.DatabaseName, login, password, null, false, language, false);
            IServiceFactory factory = APIFactory.CreateFactoryFactory(informations, connection.Mode == ConnectionMode.Spnego);
            return new Context(factory, connection.ServerUrl, applicationPath);
        }
    }

    /// <summary>What a session is bound to.</summary>
    public class Session
    {
        public Session(Database database)
        {
            this.Database = database;
        }

        public Database Database { get; private set; }
    }

    /// <summary>The database of a session and the server that holds it.</summary>
    public class Database
    {
        public Database(string name, Server server)
        {
            this.Name = name;
            this.Server = server;
        }

        public string Name { get; private set; }

        public Server Server { get; private set; }
    }

    /// <summary>A TorroVan server, by its address.</summary>
    public class Server
    {
        public Server(Uri url)
        {
            this.Url = url;
        }

        public Uri Url { get; private set; }
    }

    /// <summary>A collection of items of the context, looked up by a string key.</summary>
    public interface IContextCollection<TItem, TValue>
    {
        TValue this[string key] { get; }

        System.Collections.Generic.IList<TValue> Values { get; }

        int Count { get; }

        bool TryGetValue(string key, out TValue value);

        bool ContainsKey(string key);

        bool Add(TItem value);

        bool Update(TItem value);

        bool Remove(string key);

        void Flush();
    }
}
