// Stand-in for the TorroVan document-management server, which can't be had. A small HttpListener
// server on 127.0.0.1 that speaks the SDK's protocol: the framed RPC calls on /api/sbm (JSON "INJP"
// frames, status 1 = ok, 2 = user error, 3 = system error) and the REST routes on /api/rest. It keeps
// its databases, users, theme images and staged import batches in memory (images in a folder) and
// answers only the calls listed in Rpc() and Rest(). The login password travels RSA-encrypted with
// the client's public key; the private key is the server's own and not here, so the stand-in
// checks the user and database, not the password.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using TorroVan.LowLevel;
using TorroVan.Messages;
using TorroVan.Tools;

namespace TorroVanServer
{
    public class StandInServer : IDisposable
    {
        private const int ChunkSize = 4096;
        private readonly HttpListener listener = new HttpListener();
        private readonly Dictionary<string, string[]> languages = new Dictionary<string, string[]>(StringComparer.OrdinalIgnoreCase);
        private readonly HashSet<string> users = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
        private readonly Dictionary<string, JObject> batches = new Dictionary<string, JObject>();
        private readonly Dictionary<string, byte[]> files = new Dictionary<string, byte[]>();
        private int nextId;

        /// <param name="themeFolder">Folder whose files are the theme images.</param>
        public StandInServer(string themeFolder)
        {
            this.ThemeFolder = themeFolder;
            TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
            probe.Start();
            int port = ((IPEndPoint)probe.LocalEndpoint).Port;
            probe.Stop();
            this.Url = "http://127.0.0.1:" + port + "/";
            listener.Prefixes.Add(this.Url);
        }

        public string Url { get; private set; }

        public string ThemeFolder { get; private set; }

        public void AddDatabase(string database, params string[] databaseLanguages)
        {
            languages[database] = databaseLanguages;
        }

        public void AddUser(string database, string login)
        {
            users.Add(database + "/" + login);
        }

        public void Start()
        {
            listener.Start();
            new Thread(Serve) { IsBackground = true }.Start();
        }

        public void Dispose()
        {
            listener.Close();
        }

        public static void Main(string[] args)
        {
            StandInServer server = new StandInServer(args.Length > 0 ? args[0] : Directory.GetCurrentDirectory());
            server.AddDatabase("DEMO", "EN", "FR");
            server.AddUser("DEMO", "admin");
            server.Start();
            Console.WriteLine("TorroVan stand-in server on " + server.Url + " (database DEMO, user admin); Enter stops it.");
            Console.ReadLine();
        }

        private void Serve()
        {
            while (listener.IsListening)
            {
                HttpListenerContext context;
                try
                {
                    context = listener.GetContext();
                }
                catch (Exception)
                {
                    return;
                }
                try
                {
                    if (context.Request.Url.AbsolutePath == "/api/sbm")
                        Rpc(context);
                    else if (context.Request.Url.AbsolutePath.StartsWith("/api/rest/"))
                        Rest(context);
                    else
                        context.Response.StatusCode = 404;
                }
                catch (Exception e)
                {
                    Console.Error.WriteLine(e);
                    context.Response.StatusCode = 500;
                }
                context.Response.Close();
            }
        }

        // ---------------------------------------------------------------- RPC (/api/sbm)

        private void Rpc(HttpListenerContext context)
        {
            Stream input = context.Request.InputStream;
            byte[] magic = ReadBytes(input, 4);
            if (Encoding.ASCII.GetString(magic) != "INJP")
            {
                context.Response.StatusCode = 400;
                return;
            }
            ReadInt(input);
            JObject call = JObject.Parse(Encoding.UTF8.GetString(ReadChunks(input)));
            for (int key = ReadInt(input); key > 0; key = ReadInt(input))
                ReadChunks(input);

            string service = (string)call["service"];
            string method = (string)call["method"];
            JObject args = (JObject)call["args"];
            int status = 1;
            IMessage result = null;
            string error = null;
            try
            {
                if (service == "Server" && method == "loginWithFullCredentials")
                {
                    MLogin login = Read<MLogin>(args["login"]);
                    if (!languages.ContainsKey(login.Database.Code) || !users.Contains(login.Database.Code + "/" + login.User.Code) || string.IsNullOrEmpty(login.Password))
                        throw new UserError("Unknown user or wrong password");
                }
                else if (service == "Database" && method == "load")
                {
                    // Asked by the client right after login, before it sends session headers.
                    {
                        string code = Read<MCode>(args["id"]).Code;
                        if (!languages.ContainsKey(code))
                            throw new UserError("Unknown database " + code);
                        MDatabaseInfo info = new MDatabaseInfo();
                        info.Code = new MCode(code);
                        info.State = new MState("Active");
                        foreach (string language in languages[code])
                            info.Languages.Add(new MDatabaseLanguage { Language = language, Required = language == languages[code][0] });
                        result = info;
                    }
                }
                else
                {
                    string database = Header(context, "Database");
                    if (database == null || !users.Contains(database + "/" + Header(context, "User")))
                        throw new UserError("Not logged in");
                    throw new InvalidOperationException("No method " + service + "." + method + " on this server");
                }
            }
            catch (UserError e)
            {
                status = 2;
                error = e.Message;
            }
            catch (Exception e)
            {
                status = 3;
                error = e.Message;
            }

            MemoryStream body = new MemoryStream();
            StreamWriter text = new StreamWriter(body, new UTF8Encoding(false));
            JsonTextWriter json = new JsonTextWriter(text);
            json.WriteStartObject();
            json.WritePropertyName("status");
            json.WriteValue(status);
            if (result != null)
                result.WriteToJSON(new SerializationContext(json), "result", result.GetType());
            if (error != null)
            {
                json.WritePropertyName("error");
                json.WriteStartObject();
                json.WritePropertyName("message");
                json.WriteValue(error);
                json.WritePropertyName("details");
                json.WriteValue(service + "." + method);
                json.WriteEndObject();
            }
            json.WriteEndObject();
            json.Flush();

            context.Response.ContentType = "application/TorroVan-protocol";
            Stream output = context.Response.OutputStream;
            output.Write(magic, 0, 4);
            WriteInt(output, 0);
            WriteChunks(output, body.ToArray());
            WriteInt(output, 0);
        }

        private static T Read<T>(JToken token) where T : IMessage, new()
        {
            JsonTextReader reader = new JsonTextReader(new StringReader(token.ToString()));
            reader.Read();
            T message = new T();
            message.ReadFromJSON(new DeserializationContext(reader, new ErrorBag()));
            return message;
        }

        private static string Header(HttpListenerContext context, string name)
        {
            string value = context.Request.Headers[name];
            return value == null ? null : Encoding.UTF8.GetString(Convert.FromBase64String(value));
        }

        private static byte[] ReadBytes(Stream input, int count)
        {
            byte[] bytes = new byte[count];
            for (int done = 0; done < count; )
            {
                int n = input.Read(bytes, done, count - done);
                if (n == 0)
                    throw new IOException("Frame ended early");
                done += n;
            }
            return bytes;
        }

        private static int ReadInt(Stream input)
        {
            byte[] b = ReadBytes(input, 4);
            return (b[0] << 24) | (b[1] << 16) | (b[2] << 8) | b[3];
        }

        private static void WriteInt(Stream output, int value)
        {
            output.Write(new[] { (byte)(value >> 24), (byte)(value >> 16), (byte)(value >> 8), (byte)value }, 0, 4);
        }

        /// <summary>Chunks of 4096 bytes; a shorter (maybe empty) chunk ends the block.</summary>
        private static byte[] ReadChunks(Stream input)
        {
            MemoryStream data = new MemoryStream();
            int size;
            do
            {
                size = ReadInt(input);
                data.Write(ReadBytes(input, size), 0, size);
            }
            while (size == ChunkSize);
            return data.ToArray();
        }

        private static void WriteChunks(Stream output, byte[] data)
        {
            int offset = 0;
            while (true)
            {
                int size = Math.Min(ChunkSize, data.Length - offset);
                WriteInt(output, size);
                output.Write(data, offset, size);
                offset += size;
                if (size < ChunkSize)
                    return;
            }
        }

        private class UserError : Exception
        {
            public UserError(string message) : base(message) { }
        }

        // ---------------------------------------------------------------- REST (/api/rest)

        private void Rest(HttpListenerContext context)
        {
            HttpListenerRequest request = context.Request;
            string path = request.Url.AbsolutePath.Substring("/api/rest".Length);
            // Path values are written as code(<value>), each encoded by TorroVanPathParameterCodec.
            List<string> codes = Regex.Matches(path, @"code\(([^)]*)\)").Cast<Match>()
                .Select(m => TorroVanPathParameterCodec.DecodePathParameter(Uri.UnescapeDataString(m.Groups[1].Value), Encoding.UTF8)).ToList();
            string route = Regex.Replace(path, @"code\([^)]*\)", "*");
            string database = codes.Count > 0 ? codes[0] : null;

            if (database == null || !users.Contains(database + "/" + Header(context, "User")))
            {
                Error(context, 403, "authentication", "Not logged in on " + database);
                return;
            }

            string key = request.HttpMethod + " " + route;
            switch (key)
            {
                case "GET /database/*/theme/image":
                    Json(context, new JArray(Directory.GetFiles(ThemeFolder).Select(f => new JObject(
                        new JProperty("name", Path.GetFileName(f)),
                        new JProperty("lastModified", File.GetLastWriteTimeUtc(f))))));
                    return;
                case "GET /database/*/theme/image/*/file":
                    string image = Path.Combine(ThemeFolder, Path.GetFileName(codes[1]));
                    if (!File.Exists(image))
                        break;
                    SendFile(context, Path.GetFileName(image), File.ReadAllBytes(image));
                    return;
                case "POST /database/*/standardimportbatch":
                    Json(context, Create(null, JObject.Parse(ReadText(request))));
                    return;
                case "POST /database/*/standardimportbatch/*/unit":
                case "POST /database/*/standardimportbatch/*/unit/*/document":
                case "POST /database/*/standardimportbatch/*/unit/*/document/*/page":
                    JObject parent = Find(codes);
                    if (parent == null)
                        break;
                    Json(context, Create(parent, JObject.Parse(ReadText(request))));
                    return;
                case "GET /database/*/standardimportbatch/*":
                case "GET /database/*/standardimportbatch/*/unit/*":
                case "GET /database/*/standardimportbatch/*/unit/*/document/*":
                case "GET /database/*/standardimportbatch/*/unit/*/document/*/page/*":
                    JObject item = Find(codes);
                    if (item == null)
                        break;
                    JObject shown = (JObject)item.DeepClone();
                    shown.Remove("children");
                    Json(context, shown);
                    return;
                case "PUT /database/*/standardimportbatch/*/unit/*/document/*/file":
                case "PUT /database/*/standardimportbatch/*/unit/*/document/*/page/*/file":
                    if (Find(codes) == null)
                        break;
                    MemoryStream upload = new MemoryStream();
                    request.InputStream.CopyTo(upload);
                    files[string.Join("/", codes)] = upload.ToArray();
                    return;
                case "GET /database/*/standardimportbatch/*/unit/*/document/*/file":
                case "GET /database/*/standardimportbatch/*/unit/*/document/*/page/*/file":
                    byte[] stored;
                    if (!files.TryGetValue(string.Join("/", codes), out stored))
                        break;
                    SendFile(context, (string)Find(codes)["fileName"] ?? "file", stored);
                    return;
            }
            Error(context, 404, "notfound", "Nothing at " + request.HttpMethod + " " + path);
        }

        /// <summary>The batch, unit, document or page named by the codes after the database.</summary>
        private JObject Find(List<string> codes)
        {
            JObject item;
            if (codes.Count < 2 || !batches.TryGetValue(codes[1], out item))
                return null;
            for (int i = 2; i < codes.Count && item != null; i++)
                item = (JObject)item["children"][codes[i]];
            return item;
        }

        private string Create(JObject parent, JObject data)
        {
            string id = "SI" + Interlocked.Increment(ref nextId);
            data["id"] = id;
            data["state"] = parent == null ? "Creating" : "Created";
            data["creationDate"] = DateTime.UtcNow;
            data["children"] = new JObject();
            if (parent == null)
                batches[id] = data;
            else
                ((JObject)parent["children"])[id] = data;
            return id;
        }

        private static string ReadText(HttpListenerRequest request)
        {
            return new StreamReader(request.InputStream, Encoding.UTF8).ReadToEnd();
        }

        private static void Json(HttpListenerContext context, object value)
        {
            byte[] body = Encoding.UTF8.GetBytes(JsonConvert.SerializeObject(value));
            context.Response.ContentType = "application/json; charset=utf-8";
            context.Response.OutputStream.Write(body, 0, body.Length);
        }

        private static void SendFile(HttpListenerContext context, string name, byte[] data)
        {
            context.Response.ContentType = "application/octet-stream";
            context.Response.AddHeader("Content-Disposition", "attachment; filename=\"" + name + "\"");
            context.Response.OutputStream.Write(data, 0, data.Length);
        }

        private static void Error(HttpListenerContext context, int status, string nature, string message)
        {
            context.Response.StatusCode = status;
            Json(context, new Dictionary<string, string> { { "nature", nature }, { "message", message }, { "details", "" } });
        }
    }
}
