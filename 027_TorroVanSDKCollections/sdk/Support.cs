// TorroVan.SDK core: events, exceptions, mutex and storage helpers used by the SDK collections.
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.IsolatedStorage;
using System.Threading;
using System.Xml.Serialization;

namespace TorroVan.SDK.EventHandling
{
    /// <summary>Event data carrying one value.</summary>
    public class EventArgs<T> : EventArgs
    {
        public EventArgs(T value)
        {
            this.Value = value;
        }

        public T Value { get; private set; }
    }
}

namespace TorroVan.SDK.ExceptionHandling
{
    public class ItemNotFoundException : Exception
    {
        public ItemNotFoundException() : base("Item not found in the collection") { }
    }

    public class ItemAlreadyExistsInCollectionException : Exception
    {
        public ItemAlreadyExistsInCollectionException(string message) : base(message) { }
    }

    public class ConnectionInfoNotFoundException : ItemNotFoundException
    {
    }

    public class ImageNotFoundException : ItemNotFoundException
    {
    }
}

namespace TorroVan.SDK.Extensions
{
    /// <summary>
    /// Re-entrant use of a mutex: a thread that already holds it does not wait again, and is told
    /// so, so that only the outermost holder releases it.
    /// </summary>
    public static class MutexExtensions
    {
        [ThreadStatic]
        private static HashSet<Mutex> held;

        /// <summary>Takes the mutex; alreadyHeld is true when this thread held it already.</summary>
        public static void CustomAllocateMutex(this Mutex mutex, out bool alreadyHeld)
        {
            if (held == null)
                held = new HashSet<Mutex>();
            alreadyHeld = held.Contains(mutex);
            if (alreadyHeld)
                return;
            try
            {
                mutex.WaitOne();
            }
            catch (AbandonedMutexException)
            {
                // The previous holder died: the mutex now belongs to this thread.
            }
            held.Add(mutex);
        }

        public static void CustomReleaseMutex(this Mutex mutex)
        {
            if (held != null && held.Remove(mutex))
                mutex.ReleaseMutex();
        }
    }
}

namespace TorroVan.SDK.Tools
{
    public static class SerializationHelper
    {
        /// <summary>Reads an XmlSerializer text; gives default(T) when the text is not such a document.</summary>
        public static T DeserializeStringToObject<T>(string text)
        {
            try
            {
                using (StringReader reader = new StringReader(text))
                {
                    return (T)new XmlSerializer(typeof(T)).Deserialize(reader);
                }
            }
            catch (InvalidOperationException)
            {
                return default(T);
            }
        }
    }

    /// <summary>Files in the isolated storage of the user and the machine.</summary>
    public class IsolateStorageHelper
    {
        private readonly IsolatedStorageFile store;

        private IsolateStorageHelper(IsolatedStorageFile store)
        {
            this.store = store;
        }

        public static IsolateStorageHelper GetByUserAndMachine()
        {
            return new IsolateStorageHelper(IsolatedStorageFile.GetStore(IsolatedStorageScope.User | IsolatedStorageScope.Assembly, null, null));
        }

        public bool FileExists(string name)
        {
            return store.FileExists(name);
        }

        public Stream OpenFile(string name)
        {
            return store.OpenFile(name, FileMode.Open, FileAccess.Read);
        }

        public void RenameFile(string name, string newName)
        {
            store.MoveFile(name, newName);
        }
    }

    public enum Enum73Versions { a, i, j, b, r, t }

    public enum Enum73Standard { a, y, n }

    public enum Enum73MailFormatMessage { a, m, e, b, s }

    /// <summary>
    /// The 7.3 client configuration (%APPDATA%/TorroVan/config.xml): the servers it knew and the
    /// Office default actions of each.
    /// </summary>
    [XmlRoot("Configuration")]
    public class Configuration73
    {
        [XmlElement("Server")]
        public List<Server73> Servers = new List<Server73>();

        public static string FileName
        {
            get { return Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "TorroVan"), "config.xml"); }
        }

        /// <summary>Servers of the 7.3 configuration; an empty list when there is no such file.</summary>
        public static List<Server73> GetServer()
        {
            if (!File.Exists(FileName))
                return new List<Server73>();
            using (StreamReader reader = new StreamReader(FileName))
            {
                return ((Configuration73)new XmlSerializer(typeof(Configuration73)).Deserialize(reader)).Servers;
            }
        }
    }

    public class Server73
    {
        public string Name;
        public bool SSO;
        public string Database;
        public string LocalConfig;
        public Office73 Office = new Office73();
    }

    public class Office73
    {
        public DefaultActions73 DefaultActions = new DefaultActions73();
    }

    public class DefaultActions73
    {
        public Action73<Enum73Versions> Version = new Action73<Enum73Versions>();
        public Action73<Enum73Standard> Reserve = new Action73<Enum73Standard>();
        public Action73<Enum73MailFormatMessage> Format = new Action73<Enum73MailFormatMessage>();
        public Action73<Enum73Standard> Unreserve = new Action73<Enum73Standard>();
        public Action73<Enum73Standard> Attach = new Action73<Enum73Standard>();
        public Action73<Enum73Standard> AttachIndex = new Action73<Enum73Standard>();
    }

    public class Action73<T>
    {
        [XmlAttribute("value")]
        public T Value;
    }
}
