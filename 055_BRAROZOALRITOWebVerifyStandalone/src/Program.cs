/*
 * Runs a standalone HTTP server that passes each incoming request to a Multiplexer and prints
 * connection state changes to the console. Main reads the optional "--port" and "--style"
 * arguments and starts an HttpListener on that port. It then loops, accepting requests and handing
 * each one to the Multiplexer wrapped in MyHttpResponse. MyHttpResponse adapts the Multiplexer's
 * response interface to the listener's response and request. Any exception ends the loop and
 * prints the whole inner-exception chain; the finally block then shuts down the listener and the
 * multiplexer.
 */
using System;
using System.Linq;
using System.Net;
using BRAROZO.X4D.WebVerify.Multiplexer;
using BRAROZO.X4D.WebVerify.Core.Controller;

namespace BRAROZO.X4D.WebVerify.Standalone
{
    public class Program
    {
        /// <summary>
        /// Default port; Main overwrites it when "--port" is given.
        /// </summary>
        public static int HTTP_PORT = 8082;

        /// <summary>
        /// Keeps the request as well as the response, because redirectTo needs the request URL and
        /// getRequestHeader needs its headers.
        /// </summary>
        private class MyHttpResponse : Multiplexer.Multiplexer.HttpResponse
        {
            private HttpListenerResponse r;
            private HttpListenerRequest req;
            public MyHttpResponse(HttpListenerResponse r, HttpListenerRequest req)
            {
                this.r = r;
                this.req = req;
            }

            public void setContentType(string contentType) { r.ContentType = contentType; }
            public void addHeader(string name, string value) 
            { 
                r.AddHeader(name, value); 
            }
            public void write(byte[] b, int start, int length) { r.OutputStream.Write(b, start, length); }
            public void close() { r.OutputStream.Close(); }
            public void redirectTo(string tgt)
            {
                string basePath = req.Url.GetLeftPart(UriPartial.Path);
                tgt = basePath+(basePath.EndsWith("/")?"":"/")+tgt+req.Url.Query;
                r.StatusCode=301;
                r.AddHeader("Location", tgt);
                // The response is closed here, so nothing can be written after a redirect.
                r.Close();
            }
            public Boolean cachingIsEnabled() { return false; }
            public String getRequestHeader(string name)
            {
                return req.Headers[name];
            }
            public void setErrorcode(int errorcode) {
                // Zero or negative codes leave the current status code unchanged.
                if (errorcode>0)
                    r.StatusCode=errorcode;
            }
        }


        public static int Main(String[] args)
        {
            // Set to 1 only when the listener fails to start; every other failure still returns 0.
            int rc = 0;
            HttpListener httpListener = null;
            Multiplexer.Multiplexer multiplexer = null;
            try
            {
                // Make sure Controller.XmlKeys is loaded!
                new XmlKeys();
                new ClientEvents();

                // Takes the argument that follows "--port". With {"--port","9000"} the element at
                // index 1 matches and the port becomes 9000. If the flag is absent or is the last
                // argument, the current default is used. A non-numeric value makes int.Parse
                // throw, which the outer catch reports.
                HTTP_PORT = int.Parse(args.Where((a, i) => i > 0 && args[i - 1] == "--port").DefaultIfEmpty(HTTP_PORT.ToString()).First());
                // Same lookup for "--style"; the result is null when the flag is absent.
                String stylesheet = args.Where((a, i) => i > 0 && args[i - 1] == "--style").DefaultIfEmpty(null).First();

                ServicePointManager.DefaultConnectionLimit=100;

                // Start an HTTP Server listing on port HTTP_PORT
                try
                {
                    httpListener = new HttpListener();
                    // The "*" host binds every host name on this port.
                    httpListener.Prefixes.Add("http://*:" + HTTP_PORT + "/");
                    httpListener.Start();
                }
                catch (HttpListenerException)
                {
                    // Rethrown so the outer catch still prints the error, while the return code
                    // marks that the listener could not start.
                    rc = 1; // special case - port in use
                    throw;
                }
                System.Console.Out.WriteLine("Please browse to http://"+Environment.MachineName.ToLower() + ":" + HTTP_PORT + "/\n");

                // start the Multiplexer
                multiplexer = new Multiplexer.Multiplexer();
                multiplexer.ConnectionStateChanged += delegate(Object s, Multiplexer.Multiplexer.WebVerifyConnectionEventArgs e)
                {
                    String stateStr = "";
                    switch (e.State) 
                    {
                        case Multiplexer.Multiplexer.WebVerifyConnectionEventArgs.EState.Established: stateStr = "Established"; break;
                        case Multiplexer.Multiplexer.WebVerifyConnectionEventArgs.EState.Closed: stateStr = "Closed"; break;
                        default: stateStr = "Foo'ed"; break;
                    }
                        
                    String add1 = "";
                    // A value of -1 means the detail is unknown, so that part of the message is
                    // left out.
                    if (e.WomConnection!=-1)
                        add1 += " via WOM Connection #" + e.WomConnection;
                    if (e.PID!=-1)   
                        add1 += " bound to PID " + e.PID;
                    if (e.HasErrorInformation)
                        add1 += " due to error " + e.Error_ExceptionClass + " ('" + e.Error_Message + "')" + e.Error_Stacktrace;
                    System.Console.Out.WriteLine(String.Format("{0} connection from {1}{2}.\n", stateStr, e.MachineName, add1));
                           
                };
                // GetContext blocks until a request arrives; the loop ends only through an
                // exception.
                while (true)
                {
                    // wait for request ...
                    HttpListenerContext context = httpListener.GetContext();

                    // Substring(1) strips the leading slash. The first argument is the path alone,
                    // and the second is the path plus the query.
                    multiplexer.FireWebRequestThread(context.Request.Url.AbsolutePath.Substring(1), 
                        context.Request.Url.PathAndQuery.Substring(1),                
                        context.Request.UserLanguages,
                        context.Request.UserAgent,
                        new MyHttpResponse(context.Response, context.Request),
                        context.Request.RemoteEndPoint.Address.ToString(),
                        null, stylesheet, false, false, null);
                }
            }catch (Exception e)
            {
                System.Console.Out.Write("CRASHED :(\r\n\r\n");
                Exception tw = e;
                while(tw != null) {
                    System.Console.Out.Write(tw.GetType().ToString() + ": " + tw.Message + "\r\n" + tw.StackTrace + "\r\n\r\n" );
                    tw = tw.InnerException;
                }
                // Blocks until a line is entered, so the process does not exit before then.
                System.Console.In.ReadLine();
            }finally
            {
                if (httpListener != null)
                {
                    httpListener.Stop();
                    httpListener.Close();
                }
                if (multiplexer != null)
                    multiplexer.Close();
            }
            return rc;
        }
    }
}
