// Stand-in for the TorroVan document-management server, which can't be had. A small HttpListener
// server on 127.0.0.1 that speaks the SDK's protocol: the framed RPC calls on /api/sbm (JSON "INJP"
// frames, status 1 = ok, 2 = user error, 3 = system error), the REST routes on /api/rest and the
// single-sign-on ticket route /idx/<db>/<lang>/api/url/ticket/create.dcw. It keeps the objects of
// every service in memory as the JSON the client sent (see Call() and Rest()), moves their states
// with the SDK's own life-cycle machines, and serves theme images from a folder. The login password
// travels RSA-encrypted with the client's public key; the private key is the server's own and not
// here, so the stand-in checks the user and database, not the password. Tickets are checked.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Xml.Linq;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using TorroVan.FiniteStateMachines;
using TorroVan.LowLevel;
using TorroVan.Messages;
using TorroVan.Tools;

namespace TorroVanServer
{
    public class StandInServer : IDisposable
    {
        private const int ChunkSize = 4096;
        private readonly HttpListener listener = new HttpListener();
        // RPC objects: service name -> code -> the message the client sent, as JSON.
        private readonly Dictionary<string, Dictionary<string, JObject>> records = new Dictionary<string, Dictionary<string, JObject>>();
        // REST objects and files, keyed by their decoded path ("DEMO/aiprocessing/7", ".../file").
        private readonly Dictionary<string, JObject> resources = new Dictionary<string, JObject>();
        private readonly Dictionary<string, byte[]> files = new Dictionary<string, byte[]>();
        // Open tickets: value -> "database/user".
        private readonly Dictionary<string, string> tickets = new Dictionary<string, string>();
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

        /// <summary>
        /// The account that the server's integrated Windows authentication recognises on the ticket
        /// route; null turns single sign-on off. Mono's client sends no Windows credentials, so
        /// the stand-in takes every ticket request to come from this account.
        /// </summary>
        public string SsoUser { get; set; }

        public void AddDatabase(string database, params string[] databaseLanguages)
        {
            MDatabaseInfo info = new MDatabaseInfo();
            info.Code = new MCode(database);
            info.State = new MState("Active");
            foreach (string language in databaseLanguages)
                info.Languages.Add(new MDatabaseLanguage { Language = language, Required = language == databaseLanguages[0] });
            StringWriter text = new StringWriter();
            info.WriteToJSON(new SerializationContext(new JsonTextWriter(text)), typeof(MDatabaseInfo));
            Records("Database")[database] = JObject.Parse(text.ToString());
        }

        /// <summary>Users are shared by the server's databases.</summary>
        public void AddUser(string database, string login)
        {
            Records("User")[login] = new JObject(new JProperty("code", Code(login)), new JProperty("data", new JObject()));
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
                    else if (Regex.IsMatch(context.Request.Url.AbsolutePath, "^/idx/[^/]+/[^/]+/api/url/ticket/create.dcw$"))
                        SsoTicket(context);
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
            JToken result = null;
            string error = null;
            try
            {
                if (service == "Server" && method.StartsWith("login"))
                    Login(method, Read<MLogin>(args["login"] ?? args["ticket"]));
                else if (service == "Server" && method == "getServerInformation")
                    result = new JObject(new JProperty("applicationName", "TorroVan stand-in"), new JProperty("sso", SsoUser != null));
                else if (service == "Database" && method == "load")
                    // Asked by the client right after login, before it sends session headers.
                    result = Item("Database", CodeOf(args["id"]));
                else
                {
                    string user = Authenticate(context);
                    if (service == "Server" && method == "logout")
                    {
                        if (Header(context, "LoginType") == SessionInformation.TICKET_LOGIN.ToString())
                            tickets.Remove(Header(context, "Credentials"));
                    }
                    else if (service == "Server" && method == "createTicket")
                        result = new JObject(new JProperty("value", NewTicket(Header(context, "Database"), CodeOf(args.Properties().First().Value["user"]) ?? user)));
                    else if (service == "User" && method == "loadCurrentUser")
                        result = Item("User", user);
                    else
                        result = Call(service, method, (string)call["type"] == "instance", args.Properties().ToList());
                }
            }
            catch (Forbidden)
            {
                context.Response.StatusCode = 403;
                return;
            }
            catch (UserError e)
            {
                status = 2;
                error = e.Message;
            }
            catch (FSMException e)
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
            {
                json.WritePropertyName("result");
                result.WriteTo(json);
            }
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

        private void Login(string method, MLogin login)
        {
            string database = login.Database.Code, user = login.User.Code, owner;
            if (!Records("Database").ContainsKey(database) || !Records("User").ContainsKey(user) || string.IsNullOrEmpty(login.Password))
                throw new UserError("Unknown user or wrong password");
            if (method == "loginWithTicket" && (!tickets.TryGetValue(login.Password, out owner) || owner != database + "/" + user))
                throw new UserError("Unknown or expired ticket");
        }

        /// <summary>The user of a call's session headers; a ticket session whose ticket ended gets HTTP 403.</summary>
        private string Authenticate(HttpListenerContext context)
        {
            string database = Header(context, "Database"), user = Header(context, "User"), owner;
            if (database == null || user == null || !Records("Database").ContainsKey(database) || !Records("User").ContainsKey(user))
                throw new UserError("Not logged in");
            if (Header(context, "LoginType") == SessionInformation.TICKET_LOGIN.ToString()
                && (!tickets.TryGetValue(Header(context, "Credentials"), out owner) || owner != database + "/" + user))
                throw new Forbidden();
            return user;
        }

        private string NewTicket(string database, string user)
        {
            string ticket = Guid.NewGuid().ToString("N");
            tickets[ticket] = database + "/" + user;
            return ticket;
        }

        /// <summary>GET /idx/db/lang/api/url/ticket/create.dcw: a ticket for the single-sign-on account.</summary>
        private void SsoTicket(HttpListenerContext context)
        {
            string database = context.Request.Url.AbsolutePath.Split('/')[2];
            if (SsoUser == null || !Records("Database").ContainsKey(database))
            {
                context.Response.StatusCode = 401;
                return;
            }
            byte[] body = Encoding.UTF8.GetBytes(new XElement("ticket", new XElement("user", SsoUser), new XElement("value", NewTicket(database, SsoUser))).ToString());
            context.Response.ContentType = "text/xml; charset=utf-8";
            context.Response.OutputStream.Write(body, 0, body.Length);
        }

        /// <summary>
        /// Any other service call, on objects kept as the JSON the client sent. Where the SDK has a
        /// state machine for the service (TorroVan.FiniteStateMachines.&lt;Service&gt;FSM), its start
        /// events create an object and its other events move the object's state. Otherwise the
        /// verb of the method decides: create/register, load/get, search, count, update,
        /// add&lt;Item&gt;, delete.
        /// </summary>
        private JToken Call(string service, string method, bool onInstance, List<JProperty> args)
        {
            Dictionary<string, JObject> items = Records(service);
            Type machineType = typeof(FSM).Assembly.GetType("TorroVan.FiniteStateMachines." + service + "FSM");
            FSM machine = machineType == null ? null : (FSM)Activator.CreateInstance(machineType);
            string verb = Regex.Match(method, "^[a-z]+").Value;
            // An instance call names its object first, as a bare code; some are sent as instance calls without one.
            if (onInstance && args.Count > 0 && args[0].Value is JObject && ((JObject)args[0].Value).Properties().All(p => p.Name == "code"))
            {
                string id = CodeOf(args[0].Value);
                JObject item = Item(service, id);
                if (machine != null)
                {
                    string next = machine.GetNextState((string)item["state"]["value"], method);
                    if (next == null)
                    {
                        items.Remove(id);
                        return null;
                    }
                    item["state"] = State(next);
                }
                else if (verb == "delete")
                {
                    items.Remove(id);
                    return null;
                }
                foreach (JProperty arg in args.Skip(1))
                {
                    if (verb == "update")
                        Merge(item, (JObject)arg.Value);
                    else if (verb == "add")
                        ((JArray)(item[arg.Name + "s"] ?? (item[arg.Name + "s"] = new JArray()))).Add(arg.Value);
                }
                return verb == "load" ? item : null;
            }

            string state = null;
            bool starts = false;
            if (machine != null)
            {
                try
                {
                    state = machine.GetNextState(null, method);
                    starts = true;
                }
                catch (FSMException)
                {
                }
            }
            if (starts || (machine == null && (verb == "create" || verb == "register")))
            {
                JObject item = new JObject();
                foreach (JProperty arg in args)
                    Merge(item, (JObject)arg.Value);
                // Kept both flat (infos extending the create data) and as "data" (infos made of an identifier and data).
                if (args.Count > 0)
                    item["data"] = args[0].Value.DeepClone();
                // An object the client names keeps that code; one the server names gets it as code and id.
                string id = CodeOf(item["code"]);
                if (id == null)
                    item["id"] = Code(id = service + (items.Count + 1));
                item["code"] = Code(id);
                if (state != null)
                    item["state"] = State(state);
                if (items.ContainsKey(id))
                    throw new UserError(service + " " + id + " already exists");
                items[id] = item;
                return Code(id);
            }
            if ((verb == "load" || verb == "get") && args.Count == 1)
                return Item(service, CodeOf(args[0].Value));
            if (verb == "search")
                return new JArray(items.Values);
            if (verb == "count")
                return new JObject(new JProperty("value", items.Count));
            throw new InvalidOperationException("No method " + service + "." + method + " on this server");
        }

        private Dictionary<string, JObject> Records(string service)
        {
            Dictionary<string, JObject> items;
            if (!records.TryGetValue(service, out items))
                records[service] = items = new Dictionary<string, JObject>();
            return items;
        }

        private JObject Item(string service, string id)
        {
            JObject item;
            if (id == null || !Records(service).TryGetValue(id, out item))
                throw new UserError("Unknown " + service + " " + id);
            return item;
        }

        private static void Merge(JObject target, JObject changes)
        {
            foreach (JProperty change in changes.Properties())
                target[change.Name] = change.Value.DeepClone();
            if (target["data"] is JObject && changes != target["data"])
                foreach (JProperty change in changes.Properties())
                    target["data"][change.Name] = change.Value.DeepClone();
        }

        /// <summary>The code of an MCode ({"code": x}) or of a message holding one, or a plain value.</summary>
        private static string CodeOf(JToken token)
        {
            if (token is JObject)
                return CodeOf(token["code"]);
            return token == null || token.Type == JTokenType.Null ? null : (string)token;
        }

        /// <summary>A state, read as an MState (value) or as an MCode (code).</summary>
        private static JObject State(string state)
        {
            return new JObject(new JProperty("value", state), new JProperty("code", state));
        }

        private static JObject Code(string id)
        {
            return new JObject(new JProperty("code", id));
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

        private class Forbidden : Exception
        {
        }

        // ---------------------------------------------------------------- REST (/api/rest)

        /// <summary>
        /// The REST routes, generically: /database/code(db)/name/code(id)/... A POST on a name
        /// creates an object under it (a JSON body, or a multipart one whose "data" part is the
        /// JSON and whose other parts are its files) and answers its id; GET on a name lists the
        /// objects under it (format=count: their number); GET/PUT/DELETE on an object loads,
        /// replaces or deletes it; POST on object/update, /desactivate, /reactivate changes it;
        /// PUT on object/name stores a file that GET gives back.
        /// </summary>
        private void Rest(HttpListenerContext context)
        {
            HttpListenerRequest request = context.Request;
            string path = request.Url.AbsolutePath.Substring("/api/rest".Length);
            // Path values are written as code(<value>), each encoded by TorroVanPathParameterCodec.
            List<string> segments = path.Split(new[] { '/' }, StringSplitOptions.RemoveEmptyEntries).Select(segment =>
            {
                Match code = Regex.Match(segment, @"^code\((.*)\)$");
                return code.Success ? TorroVanPathParameterCodec.DecodePathParameter(Uri.UnescapeDataString(code.Groups[1].Value), Encoding.UTF8) : segment;
            }).ToList();
            bool lastIsCode = path.EndsWith(")");
            string database = segments.Count > 1 && segments[0] == "database" ? segments[1] : null;

            if (database == null || !Records("Database").ContainsKey(database) || !Records("User").ContainsKey(Header(context, "User") ?? ""))
            {
                Error(context, 403, "authentication", "Not logged in on " + database);
                return;
            }
            string key = string.Join("/", segments.Skip(1));
            string owner = key.Substring(0, Math.Max(0, key.LastIndexOf('/')));
            string last = segments[segments.Count - 1];
            JObject item;

            if (key.StartsWith(database + "/theme/image"))
            {
                // Theme images are the files of the theme folder.
                if (key == database + "/theme/image" && request.HttpMethod == "GET")
                {
                    Json(context, new JArray(Directory.GetFiles(ThemeFolder).Select(f => new JObject(
                        new JProperty("name", Path.GetFileName(f)),
                        new JProperty("lastModified", File.GetLastWriteTimeUtc(f))))));
                    return;
                }
                string image = Path.Combine(ThemeFolder, Path.GetFileName(segments[segments.Count - 2]));
                if (last == "file" && File.Exists(image))
                {
                    SendFile(context, Path.GetFileName(image), File.ReadAllBytes(image));
                    return;
                }
            }
            else if (lastIsCode && resources.TryGetValue(key, out item))
            {
                switch (request.HttpMethod)
                {
                    case "GET":
                        Json(context, item);
                        return;
                    case "PUT":
                        Merge(item, JObject.Parse(ReadText(request)));
                        return;
                    case "DELETE":
                        foreach (string gone in resources.Keys.Where(k => k == key || k.StartsWith(key + "/")).ToList())
                            resources.Remove(gone);
                        return;
                }
            }
            else if (!lastIsCode && request.HttpMethod == "POST" && resources.TryGetValue(owner, out item) && (last == "update" || last == "desactivate" || last == "reactivate"))
            {
                if (last == "update")
                    Merge(item, Body(request, owner));
                else
                    item["state"] = last == "desactivate" ? "Inactive" : "Active";
                return;
            }
            else if (!lastIsCode && request.HttpMethod == "PUT" && resources.ContainsKey(owner))
            {
                MemoryStream upload = new MemoryStream();
                request.InputStream.CopyTo(upload);
                files[key] = upload.ToArray();
                return;
            }
            else if (!lastIsCode && request.HttpMethod == "GET" && files.ContainsKey(key))
            {
                SendFile(context, (string)resources[owner]["fileName"] ?? (string)resources[owner]["originalFileName"] ?? last, files[key]);
                return;
            }
            else if (!lastIsCode && request.HttpMethod == "POST" && (owner == database || resources.ContainsKey(owner)))
            {
                string id = "R" + Interlocked.Increment(ref nextId);
                JObject created = Body(request, key + "/" + id);
                created["id"] = id;
                created["creationDate"] = DateTime.UtcNow;
                resources[key + "/" + id] = created;
                Json(context, id);
                return;
            }
            else if (!lastIsCode && request.HttpMethod == "GET")
            {
                List<JObject> found = resources.Where(r => r.Key.StartsWith(key + "/") && r.Key.IndexOf('/', key.Length + 1) < 0).Select(r => r.Value).ToList();
                if (request.QueryString["format"] == "count")
                    Json(context, found.Count);
                else
                    Json(context, new JArray(found));
                return;
            }
            Error(context, 404, "notfound", "Nothing at " + request.HttpMethod + " " + path);
        }

        /// <summary>A JSON body, or the "data" part of a multipart one whose file parts are kept as key/file1, key/file2...</summary>
        private JObject Body(HttpListenerRequest request, string key)
        {
            if (!request.ContentType.StartsWith("multipart/"))
                return JObject.Parse(ReadText(request));
            MemoryStream all = new MemoryStream();
            request.InputStream.CopyTo(all);
            string boundary = "--" + request.ContentType.Substring(request.ContentType.IndexOf("boundary=") + 9);
            // Latin-1 keeps one char per byte, so the parts' bytes come back unchanged.
            Encoding bytes = Encoding.GetEncoding(28591);
            JObject data = new JObject();
            int file = 0;
            foreach (string part in bytes.GetString(all.ToArray()).Split(new[] { boundary }, StringSplitOptions.None))
            {
                int split = part.IndexOf("\r\n\r\n");
                if (split < 0)
                    continue;
                string content = part.Substring(split + 4, part.Length - split - 6);
                if (part.Substring(0, split).Contains("name=\"data\""))
                    data = JObject.Parse(Encoding.UTF8.GetString(bytes.GetBytes(content)));
                else
                    files[key + "/file" + (++file == 1 ? "" : file.ToString())] = bytes.GetBytes(content);
            }
            return data;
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
