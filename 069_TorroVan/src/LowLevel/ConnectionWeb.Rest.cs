/*
 * Sends REST calls over an existing ConnectionWeb. The extension methods pick the HTTP verb and
 * body kind, and SendRest builds the URL, adds the session headers, writes the body and turns the
 * response into T. A body is sent raw when it is BinaryData, as multipart/form-data when the
 * multipart flag is set, and as JSON otherwise. Failures become one of two exception types, split
 * on whether the server answered at all. BuildRestUrl fills the route's placeholders and appends
 * the non-null query values, using the same serializer as the body.
 */
namespace TorroVan.LowLevel
{
    using System;
    using System.IO;
    using System.Net;
    using System.Text;
    using System.Web;

    using Newtonsoft.Json;

    using TorroVan.JsonConverters;
    using TorroVan.Messages;
    using TorroVan.Tools;
    using TorroVan.Types;

    /// <summary>
    /// REST calls of the newer services. A route such as "/database/code({database})/x/code({x})"
    /// is sent to "&lt;server&gt;/api/rest" + route, with {database} taken from the session and each
    /// other {name} from the path values (encoded by TorroVanPathParameterCodec). Query values that
    /// are messages travel as URL-encoded JSON. Errors come back as an MServerError body and are
    /// thrown as TorroVanRestApiException.
    /// </summary>
    public static class RestConnection
    {
        /// <summary>
        /// Only GET passes query values; the other verbs carry their data in path values and the
        /// body.
        /// </summary>
        public static T SendGet<T>(this Connection connection, string route, string[] pathNames, IMessage[] pathValues, string[] queryNames, IMessage[] queryValues)
        {
            return Web(connection).SendRest<T>("GET", route, pathNames, pathValues, queryNames, queryValues, null, false);
        }

        public static T SendPost<T>(this Connection connection, string route, string[] pathNames, IMessage[] pathValues, object body)
        {
            return Web(connection).SendRest<T>("POST", route, pathNames, pathValues, null, null, body, false);
        }

        public static T SendPut<T>(this Connection connection, string route, string[] pathNames, IMessage[] pathValues, object body)
        {
            return Web(connection).SendRest<T>("PUT", route, pathNames, pathValues, null, null, body, false);
        }

        public static T SendPostMultipart<T>(this Connection connection, string route, string[] pathNames, IMessage[] pathValues, object body)
        {
            return Web(connection).SendRest<T>("POST", route, pathNames, pathValues, null, null, body, true);
        }

        /// <summary>
        /// The BinaryData is streamed as the raw request body, with a content type taken from its
        /// file name.
        /// </summary>
        public static T SendPutFile<T>(this Connection connection, string route, string[] pathNames, IMessage[] pathValues, BinaryData file)
        {
            return Web(connection).SendRest<T>("PUT", route, pathNames, pathValues, null, null, file, false);
        }

        public static T SendDelete<T>(this Connection connection, string route, string[] pathNames, IMessage[] pathValues)
        {
            return Web(connection).SendRest<T>("DELETE", route, pathNames, pathValues, null, null, null, false);
        }

        /// <summary>
        /// REST needs the HTTP request handling of ConnectionWeb, so any other Connection is
        /// rejected with ClientError.
        /// </summary>
        private static ConnectionWeb Web(Connection connection)
        {
            ConnectionWeb web = connection as ConnectionWeb;
            if (web == null)
            {
                throw new ClientError("REST services are only reachable through a ConnectionWeb");
            }
            return web;
        }
    }

    public partial class ConnectionWeb
    {
        internal T SendRest<T>(string method, string route, string[] pathNames, IMessage[] pathValues, string[] queryNames, IMessage[] queryValues, object body, bool multipart)
        {
            TorroVanMessageSerializer serializer = new TorroVanMessageSerializer();
            string url = BuildRestUrl(serializer, route, pathNames, pathValues, queryNames, queryValues);

            RestWebClient client = new RestWebClient();
            HttpWebRequest request = (HttpWebRequest)client.GetWebRequest(new Uri(url), method, _timeout);
            // Anonymous sessions send no identity headers. Otherwise every header value is
            // base64-encoded, and the on-behalf-of header is added only when that operator is set.
            if (!sessionInformation.IsAnonymous())
            {
                request.Headers.Add(HttpBasedProtocolConstants.HTTP_HEADER_FOR_DATABASE_NAME, HttpTools.base64Encode(sessionInformation.getDatabaseName()));
                request.Headers.Add(HttpBasedProtocolConstants.HTTP_HEADER_FOR_LANGUAGE, HttpTools.base64Encode(sessionInformation.getDataLanguage()));
                request.Headers.Add(HttpBasedProtocolConstants.HTTP_HEADER_FOR_CREDENTIALS_TYPE, HttpTools.base64Encode(sessionInformation.getMode().ToString()));
                request.Headers.Add(HttpBasedProtocolConstants.HTTP_HEADER_FOR_USER_NAME, HttpTools.base64Encode(sessionInformation.getLogin()));
                request.Headers.Add(HttpBasedProtocolConstants.HTTP_HEADER_FOR_USER_CREDENTIALS, HttpTools.base64Encode(sessionInformation.getPasswordRSA()));
                if (!string.IsNullOrEmpty(sessionInformation.getOnBehalfOf()))
                {
                    request.Headers.Add(HttpBasedProtocolConstants.HTTP_HEADER_FOR_SUBSTITUTED_OPERATOR, HttpTools.base64Encode(sessionInformation.getOnBehalfOf()));
                }
            }

            // BinaryData is checked first, so a BinaryData body is streamed raw even when
            // multipart is true. Without an original file name, the content type is
            // application/octet-stream.
            if (body is BinaryData)
            {
                BinaryData file = (BinaryData)body;
                request.ContentType = file.OriginalFileName == null ? "application/octet-stream" : MimeMapping.GetMimeMapping(file.OriginalFileName);
                using (Stream output = request.GetRequestStream())
                {
                    Stream input = file.GetReadingStream();
                    input.CopyTo(output);
                    input.Close();
                }
            }
            else if (body != null && multipart)
            {
                // The BinaryDataConverter collects file parts while the body is serialized. The
                // JSON goes out as the first part, named data, followed by each collected file
                // part and then the closing boundary.
                BinaryDataConverter files = new BinaryDataConverter();
                string json = serializer.SerializeObject(body, files);
                // A fresh GUID in N form gives each request its own boundary, making a clash with
                // part content unlikely.
                string boundary = "----TorroVan" + Guid.NewGuid().ToString("N");
                request.ContentType = "multipart/form-data; boundary=" + boundary;
                using (Stream output = request.GetRequestStream())
                {
                    PostMultiPartItem data = new PostMultiPartItem("data") { Boundary = boundary, ContentType = "application/json" };
                    WriteText(output, data.SerializeHeaders() + json + "\r\n");
                    foreach (PostMultiPartItem part in files.Parts)
                    {
                        part.Boundary = boundary;
                        WriteText(output, part.SerializeHeaders());
                        part.Content.CopyTo(output);
                        WriteText(output, "\r\n");
                        // Each part is disposed as soon as its content has been copied, releasing
                        // its stream before the next part is written.
                        part.Dispose();
                    }
                    WriteText(output, "--" + boundary + "--\r\n");
                }
            }
            else if (body != null)
            {
                request.ContentType = "application/json; charset=utf-8";
                using (Stream output = request.GetRequestStream())
                {
                    WriteText(output, serializer.SerializeObject(body));
                }
            }
            else if (method != "GET" && method != "DELETE")
            {
                request.ContentLength = 0;
            }

            HttpWebResponse response;
            try
            {
                response = (HttpWebResponse)request.GetResponse();
            }
            catch (WebException e)
            {
                // No response at all, as on a refused connection or a timeout, becomes
                // TorroVanConnectionException; an HTTP error status is handled below.
                if (e.Response == null)
                {
                    throw new TorroVanConnectionException(e);
                }
                using (HttpWebResponse failed = (HttpWebResponse)e.Response)
                {
                    string text = new StreamReader(failed.GetResponseStream(), Encoding.UTF8).ReadToEnd();
                    MServerError error;
                    try
                    {
                        // The error body is parsed as MServerError. When it is not JSON, an
                        // MServerError of nature http is built from the status text and the raw
                        // body instead, so the caller still gets TorroVanRestApiException with the
                        // status code.
                        error = serializer.DeserializeObject<MServerError>(text);
                    }
                    catch (JsonException)
                    {
                        error = new MServerError { Nature = "http", Message = failed.StatusDescription, Details = text };
                    }
                    throw new TorroVanRestApiException((int)failed.StatusCode, error);
                }
            }

            using (response)
            using (Stream input = response.GetResponseStream())
            {
                // Binary results are copied into a new BinaryData. The file name comes from
                // Content-Disposition: attachment; filename="report.pdf" gives report.pdf once
                // quotes, spaces and semicolons are trimmed.
                if (typeof(T) == typeof(BinaryData))
                {
                    BinaryData result = new BinaryData();
                    using (Stream output = result.GetWritingStream())
                    {
                        input.CopyTo(output);
                    }
                    string disposition = response.Headers["Content-Disposition"];
                    if (disposition != null && disposition.Contains("filename="))
                    {
                        result.OriginalFileName = disposition.Substring(disposition.IndexOf("filename=") + 9).Trim('"', ' ', ';');
                    }
                    return (T)(object)result;
                }
                string text = new StreamReader(input, Encoding.UTF8).ReadToEnd();
                // T of object, or a blank body, yields default(T): null for reference types, and
                // zero or false for value types.
                if (typeof(T) == typeof(object) || text.Trim().Length == 0)
                {
                    return default(T);
                }
                return serializer.DeserializeObject<T>(text);
            }
        }

        private string BuildRestUrl(TorroVanMessageSerializer serializer, string route, string[] pathNames, IMessage[] pathValues, string[] queryNames, IMessage[] queryValues)
        {
            // Anonymous sessions take the database from the connection settings and others from
            // the session; the name is encoded like the other path values.
            string database = sessionInformation.IsAnonymous() ? informations.DataBase : sessionInformation.getDatabaseName();
            string path = route.Replace("{database}", TorroVanPathParameterCodec.EncodePathParameter(database, Encoding.UTF8));
            // pathValues needs at least as many entries as pathNames. Every occurrence of each
            // {name} in the route is replaced by the value, serialized for a path and then encoded
            // by the codec.
            for (int i = 0; pathNames != null && i < pathNames.Length; i++)
            {
                string value = serializer.SerializeUrlParameter(pathValues[i], false, Encoding.UTF8);
                path = path.Replace("{" + pathNames[i] + "}", TorroVanPathParameterCodec.EncodePathParameter(value, Encoding.UTF8));
            }

            // Trailing slashes of Server are trimmed so that appending /api/rest does not double
            // the slash.
            StringBuilder url = new StringBuilder(informations.Server.TrimEnd('/')).Append("/api/rest").Append(path);
            char separator = '?';
            // Null query values are skipped; the first pair appended takes '?' and later ones '&'.
            // Names a and b with values null and MString "x y" give ?b=x+y, since UrlEncode writes
            // a space as '+'.
            for (int i = 0; queryNames != null && i < queryNames.Length; i++)
            {
                if (queryValues[i] == null)
                {
                    continue;
                }
                string value = serializer.SerializeUrlParameter(queryValues[i], true, Encoding.UTF8);
                if (queryValues[i] is MCode || queryValues[i] is MString || queryValues[i] is MState || queryValues[i] is MPath)
                {
                    // Wrapper messages give their raw value, which is not yet URL-encoded.
                    value = HttpUtility.UrlEncode(value, Encoding.UTF8);
                }
                url.Append(separator).Append(queryNames[i]).Append('=').Append(value);
                separator = '&';
            }
            return url.ToString();
        }

        private static void WriteText(Stream output, string text)
        {
            // Encoding.UTF8.GetBytes writes no byte-order mark, so each text piece can be appended
            // to the stream directly.
            byte[] bytes = Encoding.UTF8.GetBytes(text);
            output.Write(bytes, 0, bytes.Length);
        }
    }
}
