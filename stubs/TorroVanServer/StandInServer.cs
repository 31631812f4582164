// Stand-in for the TorroVan document-management server, which can't be had. A small HttpListener
// server on 127.0.0.1 that speaks the SDK's protocol: the framed RPC calls on /api/sbm (JSON "INJP"
// frames, status 1 = ok, 2 = user error, 3 = system error), the REST routes on /api/rest and the
// single-sign-on ticket route /idx/<db>/<lang>/api/url/ticket/create.dcw. It keeps the objects of
// every service in memory as the JSON the client sent (see Call() and Rest()) with the files sent
// along, moves their states with the SDK's own life-cycle machines (or Moves/BatchMoves where the
// SDK has none), answers searches and counts by their criteria, and serves theme images from a
// folder. It listens on 127.0.0.1, on a free port or the one given (--port). The login password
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
        // Files sent with RPC calls: "blob:n" -> content; the stored JSON names them.
        private readonly Dictionary<string, byte[]> blobs = new Dictionary<string, byte[]>();
        // Open tickets: value -> "database/user".
        private readonly Dictionary<string, string> tickets = new Dictionary<string, string>();
        private int nextId;

        /// <param name="themeFolder">Folder whose files are the theme images.</param>
        public StandInServer(string themeFolder) : this(themeFolder, 0)
        {
        }

        /// <param name="port">The port to listen on; 0 takes a free one.</param>
        public StandInServer(string themeFolder, int port)
        {
            this.ThemeFolder = themeFolder;
            if (port == 0)
            {
                TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
                probe.Start();
                port = ((IPEndPoint)probe.LocalEndpoint).Port;
                probe.Stop();
            }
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
            Records("User")[login] = new JObject(new JProperty("code", Code(login)), new JProperty("state", State("Active")), new JProperty("data", new JObject()));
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

        /// <summary>The server as the program starts it, started: database DEMO (EN, FR), user admin, who is also the single-sign-on account.</summary>
        public static StandInServer Demo(string themeFolder, int port)
        {
            StandInServer server = new StandInServer(themeFolder, port);
            server.AddDatabase("DEMO", "EN", "FR");
            server.AddUser("DEMO", "admin");
            server.SsoUser = "admin";
            server.Start();
            return server;
        }

        /// <summary>Arguments: [--port n] [themeFolder]; see Demo.</summary>
        public static void Main(string[] args)
        {
            List<string> rest = args.ToList();
            int port = 0, at = rest.IndexOf("--port");
            if (at >= 0 && at + 1 < rest.Count)
            {
                port = int.Parse(rest[at + 1]);
                rest.RemoveRange(at, 2);
            }
            StandInServer server = Demo(rest.Count > 0 ? rest[0] : Directory.GetCurrentDirectory(), port);
            Console.WriteLine("TorroVan stand-in server on " + server.Url + " (database DEMO, user admin, single sign-on as admin); Enter or a signal stops it.");
            // Started in the background (stdin redirected or closed) it runs until it is stopped by a signal.
            string line = null;
            try
            {
                if (!Console.IsInputRedirected)
                    line = Console.ReadLine();
            }
            catch (IOException)
            {
            }
            if (line == null)
                Thread.Sleep(Timeout.Infinite);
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
            // Files travel after the body, each under the key that the body's binary fields name
            // (as a string); they are kept as blobs and the fields name the blob ("blob:n").
            Dictionary<string, string> received = new Dictionary<string, string>();
            for (int key = ReadInt(input); key > 0; key = ReadInt(input))
            {
                string blob = "blob:" + Interlocked.Increment(ref nextId);
                blobs[blob] = ReadChunks(input);
                received[key.ToString()] = blob;
            }
            foreach (JValue reference in Strings(call["args"]).Where(v => received.ContainsKey((string)v)).ToList())
                reference.Value = received[(string)reference.Value];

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
                        result = Call(service, method, (string)call["type"] == "instance", args.Properties().ToList(), user);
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
            // A stored file in the result goes with the answer as an attachment, numbered from 1.
            List<string> sent = new List<string>();
            if (result != null)
            {
                result = result.DeepClone();
                foreach (JValue reference in Strings(result).Where(v => blobs.ContainsKey((string)v)).ToList())
                {
                    sent.Add((string)reference.Value);
                    reference.Value = sent.Count.ToString();
                }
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
            for (int key = 0; key < sent.Count; key++)
            {
                WriteInt(output, key + 1);
                WriteChunks(output, blobs[sent[key]]);
            }
            WriteInt(output, 0);
        }

        private void Login(string method, MLogin login)
        {
            string database = login.Database.Code, user = login.User.Code, owner;
            if (!Records("Database").ContainsKey(database) || !Records("User").ContainsKey(user) || string.IsNullOrEmpty(login.Password))
                throw new UserError("Unknown user or wrong password");
            if (method == "loginWithTicket" && (!tickets.TryGetValue(login.Password, out owner) || owner != database + "/" + user))
                throw new UserError("Unknown or expired ticket");
            if (StateOf(Records("User")[user]["state"]) == "Inactive")
                throw new UserError("User " + user + " is deactivated");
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
        /// events create an object and its events move the object's state; services without one
        /// follow Moves. Otherwise the verb of the method decides: create/register, load/get,
        /// download, search, count (by the criteria sent), update, add&lt;Item&gt;, delete.
        /// </summary>
        private JToken Call(string service, string method, bool onInstance, List<JProperty> args, string user)
        {
            Dictionary<string, JObject> items = Records(service);
            Type machineType = typeof(FSM).Assembly.GetType("TorroVan.FiniteStateMachines." + service + "FSM");
            FSM machine = machineType == null ? null : (FSM)Activator.CreateInstance(machineType);
            string verb = Regex.Match(method, "^[a-z]+").Value;
            string[] move;
            if (!Moves.TryGetValue(service + "." + method, out move))
                Moves.TryGetValue(method, out move);
            // An instance call names its object first, as a bare code; some are sent as instance calls without one.
            if (onInstance && args.Count > 0 && IsCode(args[0].Value))
            {
                string id = CodeOf(args[0].Value);
                JObject item = Item(service, id);
                JObject data = args.Skip(1).Select(a => a.Value).OfType<JObject>().FirstOrDefault(a => !IsCode(a));
                string entry = args.Count > 1 && IsCode(args[1].Value) ? CodeOf(args[1].Value) : null;
                if (machine != null && machine.GetStatesAllowingEvent(method).Count > 0)
                {
                    string next = machine.GetNextState(StateOf(item["state"]), method);
                    if (next == null)
                    {
                        items.Remove(id);
                        return null;
                    }
                    item["state"] = State(next);
                }
                else if (move != null)
                {
                    if (!move[0].Split(' ').Contains(StateOf(item["state"])))
                        throw new UserError(service + " " + id + " is " + StateOf(item["state"]) + ": no " + method);
                    item["state"] = State(move[1]);
                }
                else if (verb == "delete" && entry == null)
                {
                    items.Remove(id);
                    return null;
                }
                if (verb == "add" && data != null)
                    return Add(item, method.Substring(3), data, user);
                if (entry != null && (verb == "load" || verb == "download" || verb == "delete"))
                {
                    JObject found = Entry(item, entry);
                    if (found == null)
                        throw new UserError("No " + entry + " in " + service + " " + id);
                    if (verb == "delete")
                        (found.Parent is JProperty ? found.Parent : found).Remove();
                    return verb == "delete" ? null : found;
                }
                if (data != null && (verb == "update" || move != null))
                    Merge(item, data);
                return verb == "load" ? item : null;
            }

            if (service == "WorkflowExecution" && method == "startExecutionForObject")
                return StartExecution(CodeOf(args[0].Value), CodeOf(args[1].Value), user);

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
                    item["data"] = (args.FirstOrDefault(a => a.Name == "data") ?? args[0]).Value.DeepClone();
                // An object the client names keeps that code; one the server names gets it as code and id.
                string id = CodeOf(item["code"]);
                if (id == null)
                    item["id"] = Code(id = service + (items.Count + 1));
                item["code"] = Code(id);
                if (machine == null && item["state"] == null)
                    item["state"] = State(service == "Task" ? "Pending" : "Active");
                else if (state != null)
                    item["state"] = State(state);
                if (item["creationDate"] == null)
                    item["creationDate"] = Now();
                if (items.ContainsKey(id))
                    throw new UserError(service + " " + id + " already exists");
                items[id] = item;
                return Code(id);
            }
            if ((verb == "load" || verb == "get") && args.Count == 1)
                return Item(service, CodeOf(args[0].Value));
            if (verb == "search" || verb == "count")
            {
                JObject criteria = args.Where(a => a.Name == "criteria").Select(a => a.Value).OfType<JObject>().FirstOrDefault();
                List<JObject> found = items.Values.Where(i => service == "DCObject"
                    ? Filter(i, criteria == null ? null : criteria["filter"]) && Matches(i, criteria == null ? null : new JObject(criteria.Properties().Where(p => p.Name == "id" || p.Name == "ids")))
                    : Matches(i, criteria)).ToList();
                if (verb == "count")
                    return new JObject(new JProperty("value", found.Count));
                JArray results = new JArray(method.EndsWith("Id") || method.EndsWith("Code") ? found.Select(i => i["code"]) : found);
                // The document searches answer one result object that holds the list.
                if (service == "DCObject" && Regex.IsMatch(method, "^search(Path)?(Id|ShortInfo|IndexCardInfo|Info|FullInfo)?$"))
                    return new JObject(new JProperty("size", found.Count), new JProperty("limitCrossed", false), new JProperty("results", results));
                return results;
            }
            throw new InvalidOperationException("No method " + service + "." + method + " on this server");
        }

        /// <summary>
        /// Life cycles of the objects of services that have no state machine in the SDK: event (or
        /// service.event) -> the states it leaves (space-separated) and the state it enters. Such
        /// objects start "Active", tasks "Pending".
        /// </summary>
        private static readonly Dictionary<string, string[]> Moves = new Dictionary<string, string[]>
        {
            { "desactivate", new[] { "Active", "Inactive" } },
            { "reactivate", new[] { "Inactive", "Active" } },
            { "Task.accept", new[] { "Pending", "Accepted" } },
            { "Task.progress", new[] { "Accepted InProgress", "InProgress" } },
            { "Task.finish", new[] { "Accepted InProgress", "Finished" } },
        };

        /// <summary>
        /// add&lt;What&gt;(object, data): a version goes into the object's version tree (under its
        /// parentVersion, else the root) with its file as "binary"; a note into "notes"; anything
        /// else into the list "&lt;what&gt;s", once per code or language. Versions and notes get a code.
        /// </summary>
        private JToken Add(JObject item, string what, JObject data, string user)
        {
            string code = what + Interlocked.Increment(ref nextId);
            if (what == "Version")
            {
                JObject file = data["data"] as JObject ?? new JObject();
                JObject version = new JObject(
                    new JProperty("code", Code(code)),
                    new JProperty("versionNumber", (item.Descendants().OfType<JProperty>().Count(p => p.Name == "versionNumber") + 1).ToString()),
                    new JProperty("creationDate", Now()),
                    new JProperty("creator", Code(user)),
                    new JProperty("versionType", data["versionType"]),
                    new JProperty("language", data["language"]),
                    new JProperty("binaryInfo", new JObject(new JProperty("code", Code(code)), new JProperty("baseInfo", file["baseInfo"]))),
                    new JProperty("binary", file["dataAsRawBinary"]));
                foreach (JProperty unset in version.Descendants().OfType<JProperty>().Where(p => p.Value.Type == JTokenType.Null).ToList())
                    unset.Remove();
                string parent = CodeOf(data["parentVersion"]);
                JObject under = parent == null ? item["rootVersion"] as JObject : Entry(item, parent);
                if (parent != null && under == null)
                    throw new UserError("No version " + parent);
                if (under == null)
                    item["rootVersion"] = version;
                else
                    ((JArray)(under["versions"] ?? (under["versions"] = new JArray()))).Add(version);
                return Code(code);
            }
            JObject entry = (JObject)data.DeepClone();
            string list = what.EndsWith("Note") ? "notes" : char.ToLowerInvariant(what[0]) + what.Substring(1) + "s";
            JArray entries = (JArray)(item[list] ?? (item[list] = new JArray()));
            if (what.EndsWith("Note"))
            {
                entry["code"] = Code(code);
                entry["type"] = what == "GraphicalNote" ? "A" : "N";
                entry["creator"] = Code(user);
                entry["creationDate"] = entry["lastUpdateDate"] = Now();
            }
            foreach (string key in new[] { "code", "language" })
                if (entry[key] != null && entries.Any(e => CodeOf(e[key]) == CodeOf(entry[key])))
                    throw new UserError(what + " " + CodeOf(entry[key]) + " is already there");
            entries.Add(entry);
            return entry["code"] == null ? null : entry["code"].DeepClone();
        }

        /// <summary>A part of an object (version, note, entry of a list) by its code.</summary>
        private static JObject Entry(JObject item, string code)
        {
            return item.Descendants().OfType<JObject>().FirstOrDefault(o => o.Count > 1 && CodeOf(o["code"]) == code);
        }

        /// <summary>Starts an active workflow graph on a document whose type the graph allows.</summary>
        private JToken StartExecution(string graph, string target, string user)
        {
            JObject workflow = Item("Workflow", graph), document = Item("DCObject", target);
            if (StateOf(workflow["state"]) != "Active")
                throw new UserError("Workflow " + graph + " is " + StateOf(workflow["state"]));
            JToken type = document["properties"] == null ? null : document["properties"]["objectType"];
            JArray types = workflow["objectTypes"] as JArray;
            if (types != null && types.Count > 0 && !types.Any(t => CodeOf(t) == CodeOf(type)))
                throw new UserError("Workflow " + graph + " does not start on objects of type " + CodeOf(type));
            string id = "Execution" + Interlocked.Increment(ref nextId);
            Records("WorkflowExecution")[id] = new JObject(
                new JProperty("id", Code(id)), new JProperty("code", Code(id)), new JProperty("graph", Code(graph)),
                new JProperty("objectId", Code(target)), new JProperty("objectType", type), new JProperty("state", State("Running")),
                new JProperty("creationDate", Now()), new JProperty("startUser", Code(user)));
            return Code(id);
        }

        // Criteria fields that choose no objects.
        private static readonly string[] NoFilters = { "paging", "sorting", "counting", "sortOptions", "fieldsToDisplay", "popupFields", "language", "filter", "sdstype" };

        /// <summary>
        /// Whether an object meets search criteria: id/ids by its code, state/states by its state,
        /// xContaining by a part of the values under its field x (or xs), any other field by
        /// equal values. An empty criterion (null, empty list, false) chooses nothing.
        /// </summary>
        private static bool Matches(JObject item, JObject criteria)
        {
            if (criteria == null)
                return true;
            foreach (JProperty criterion in criteria.Properties())
            {
                JToken wanted = criterion.Value;
                if (NoFilters.Contains(criterion.Name) || wanted.Type == JTokenType.Null || (wanted is JContainer && !wanted.HasValues)
                    || (wanted.Type == JTokenType.Boolean && !(bool)wanted))
                    continue;
                List<string> want = Texts(wanted).ToList(), have;
                string name = criterion.Name;
                bool containing = name.EndsWith("Containing");
                if (containing)
                    name = name.Substring(0, name.Length - "Containing".Length);
                if (name == "id" || name == "ids")
                    have = new List<string> { CodeOf(item["id"]) ?? CodeOf(item["code"]) };
                else if (name == "state" || name == "states")
                {
                    have = new List<string> { StateOf(item["state"]) };
                    want = (wanted is JArray ? wanted.Children().ToList() : new List<JToken> { wanted }).Select(StateOf).ToList();
                }
                else
                    have = new[] { item, item["data"] as JObject }.Where(o => o != null)
                        .SelectMany(o => new[] { o[name], o[name + "s"] }).SelectMany(Texts).ToList();
                if (!have.Any(h => h != null && want.Any(w => containing ? h.IndexOf(w, StringComparison.OrdinalIgnoreCase) >= 0 : string.Equals(h, w, StringComparison.OrdinalIgnoreCase))))
                    return false;
            }
            return true;
        }

        /// <summary>
        /// The filter of a document search: groups (operator 0 = or, 1 = and), the parent folder,
        /// a field (property or index-card field) compared by its operator.
        /// </summary>
        private static bool Filter(JObject item, JToken filter)
        {
            if (filter == null || filter.Type == JTokenType.Null)
                return true;
            if (filter["filters"] is JArray)
            {
                IEnumerable<bool> each = filter["filters"].Select(f => Filter(item, f));
                return (int?)filter["operator"] == 1 ? each.All(b => b) : !filter["filters"].HasValues || each.Any(b => b);
            }
            if (filter["parent"] != null)
                return (string)item["position"] == "IN" && CodeOf(item["reference"]) == CodeOf(filter["parent"]);
            if (filter["field"] == null)
                throw new InvalidOperationException("Search filter " + (string)filter["sdstype"] + " is not served here");
            string field = CodeOf(filter["field"]);
            List<string> want = Texts(filter["values"]).ToList();
            List<string> have = item.Descendants().OfType<JObject>().Where(o => o.Count > 1 && CodeOf(o["code"]) == field && o["value"] != null).SelectMany(o => Texts(o["value"]))
                .Concat(item.Descendants().OfType<JProperty>().Where(p => string.Equals(p.Name, field, StringComparison.OrdinalIgnoreCase)).SelectMany(p => Texts(p.Value))).ToList();
            Func<Func<string, string, bool>, bool> any = test => have.Any(h => want.Any(w => test(h, w)));
            Func<string, string, int> compare = (h, w) =>
            {
                decimal a, b;
                return decimal.TryParse(h, out a) && decimal.TryParse(w, out b) ? a.CompareTo(b) : string.CompareOrdinal(h, w);
            };
            switch ((string)filter["operator"] ?? "eq")
            {
                case "sp": return have.Count > 0;
                case "un": return have.Count == 0;
                case "eq": case "il": case "al": return any((h, w) => string.Equals(h, w, StringComparison.OrdinalIgnoreCase));
                case "ne": case "ol": return !any((h, w) => string.Equals(h, w, StringComparison.OrdinalIgnoreCase));
                case "co": return any((h, w) => h.IndexOf(w, StringComparison.OrdinalIgnoreCase) >= 0);
                case "bw": return any((h, w) => h.StartsWith(w, StringComparison.OrdinalIgnoreCase));
                case "ew": return any((h, w) => h.EndsWith(w, StringComparison.OrdinalIgnoreCase));
                case "lt": return any((h, w) => compare(h, w) < 0);
                case "le": return any((h, w) => compare(h, w) <= 0);
                case "gt": return any((h, w) => compare(h, w) > 0);
                case "ge": return any((h, w) => compare(h, w) >= 0);
                default: throw new InvalidOperationException("Search operator " + (string)filter["operator"] + " is not served here");
            }
        }

        /// <summary>The plain values in a token (a code's code, a label's language and value, ...).</summary>
        private static IEnumerable<string> Texts(JToken token)
        {
            if (token == null || token.Type == JTokenType.Null)
                return Enumerable.Empty<string>();
            if (token is JValue)
                return new[] { token.Type == JTokenType.Date ? ((DateTime)token).ToString("o") : token.ToString() };
            return ((JContainer)token).Descendants().OfType<JValue>().Where(v => v.Type != JTokenType.Null).SelectMany(Texts);
        }

        /// <summary>A state, as an MState ({"value": x}), an MCode ({"code": x}) or plain.</summary>
        private static string StateOf(JToken state)
        {
            return state is JObject ? (string)state["value"] ?? CodeOf(state) : CodeOf(state);
        }

        private static bool IsCode(JToken token)
        {
            return token is JObject && ((JObject)token).Properties().All(p => p.Name == "code" || p.Name == "sdstype");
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

        /// <summary>The time as the RPC messages write it.</summary>
        private static string Now()
        {
            return DateTime.UtcNow.ToString("yyyy-MM-dd HH:mm:ss");
        }

        /// <summary>The string values inside a token.</summary>
        private static IEnumerable<JValue> Strings(JToken token)
        {
            JContainer container = token as JContainer;
            return container == null ? Enumerable.Empty<JValue>() : container.Descendants().OfType<JValue>().Where(v => v.Type == JTokenType.String);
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
        /// objects under it that meet the criteria sent (format=count: their number); GET/PUT
        /// (or POST)/DELETE on an object loads, updates or deletes it; POST on object/update,
        /// /desactivate, /reactivate changes it, and on batch/&lt;event&gt; moves a staged import
        /// batch (BatchMoves); PUT on object/name stores a file that GET gives back.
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
            else if (request.HttpMethod != "GET" && Locked(context, key, last))
                return;
            else if (lastIsCode && resources.TryGetValue(key, out item))
            {
                switch (request.HttpMethod)
                {
                    case "GET":
                        Json(context, item);
                        return;
                    case "PUT":
                    case "POST":
                        Merge(item, Body(request, key));
                        return;
                    case "DELETE":
                        foreach (string gone in resources.Keys.Where(k => k == key || k.StartsWith(key + "/")).ToList())
                            resources.Remove(gone);
                        return;
                }
            }
            else if (!lastIsCode && request.HttpMethod == "POST" && resources.TryGetValue(owner, out item) && BatchMoves.ContainsKey(last) && owner.StartsWith(database + "/" + Batches + "/"))
            {
                string[] move = BatchMoves[last];
                if (!move[0].Split(' ').Contains((string)item["state"]))
                {
                    Error(context, 409, "state", "Batch " + item["id"] + " is " + item["state"] + ": no " + last);
                    return;
                }
                item["state"] = move[1];
                return;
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
                if (key == database + "/" + Batches)
                    created["state"] = "Creating";
                resources[key + "/" + id] = created;
                Json(context, id);
                return;
            }
            else if (!lastIsCode && request.HttpMethod == "GET")
            {
                JObject criteria = request.QueryString["criteria"] == null ? null : JObject.Parse(request.QueryString["criteria"]);
                List<JObject> found = resources.Where(r => r.Key.StartsWith(key + "/") && r.Key.IndexOf('/', key.Length + 1) < 0 && Matches(r.Value, criteria)).Select(r => r.Value).ToList();
                if (request.QueryString["format"] == "count")
                    Json(context, found.Count);
                else
                    Json(context, new JArray(found));
                return;
            }
            Error(context, 404, "notfound", "Nothing at " + request.HttpMethod + " " + path);
        }

        // Staged import batches: they take units, documents and pages while "Creating"; a POST on
        // batch/<event> moves them: event -> the states it leaves (space-separated), the state it enters.
        private const string Batches = "standardimportbatch";
        private static readonly Dictionary<string, string[]> BatchMoves = new Dictionary<string, string[]>
        {
            { "commit", new[] { "Creating", "Committed" } },
            { "processing", new[] { "Committed", "Processing" } },
            { "processed", new[] { "Processing", "Processed" } },
            { "processfail", new[] { "Processing", "Failed" } },
            { "retry", new[] { "Failed", "Committed" } },
            { "rollback", new[] { "Committed Failed Processed", "RolledBack" } },
            { "cancel", new[] { "Creating Committed Failed", "Cancelled" } },
        };

        /// <summary>A change inside a batch that no longer takes changes: answered 409.</summary>
        private bool Locked(HttpListenerContext context, string key, string last)
        {
            string[] parts = key.Split('/');
            JObject batch;
            if (parts.Length < 3 || parts[1] != Batches || !resources.TryGetValue(string.Join("/", parts.Take(3)), out batch) || (string)batch["state"] == "Creating"
                || (parts.Length == 4 && BatchMoves.ContainsKey(last)) || (parts.Length == 3 && context.Request.HttpMethod == "DELETE"))
                return false;
            Error(context, 409, "state", "Batch " + parts[2] + " is " + batch["state"] + " and takes no changes");
            return true;
        }

        /// <summary>A JSON body (none gives an empty object), or the "data" part of a multipart one whose file parts are kept as key/file1, key/file2...</summary>
        private JObject Body(HttpListenerRequest request, string key)
        {
            if (request.ContentType == null || !request.ContentType.StartsWith("multipart/"))
            {
                string text = ReadText(request);
                return text.Trim().Length == 0 ? new JObject() : JObject.Parse(text);
            }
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
