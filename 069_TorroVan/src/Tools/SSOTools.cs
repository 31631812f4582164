/*
 * Fetches a ticket over HTTP with the caller's Windows credentials and reads it from XML into a
 * Ticket, and asks a server whether it reports single sign-on. GetTicketInformation returns null
 * when the status is not 200 or the body does not deserialize. IsAConnectionUsingSSO goes through
 * the API factory to a server service and returns the Sso flag of its server information.
 */
using System;
using System.IO;
using System.Net;
using System.Xml;
using System.Xml.Serialization;
using System.Security.Principal;
using TorroVan.Messages;
using TorroVan.LowLevel;
using TorroVan.Services;


namespace TorroVan.Tools
{
    public static class SSOTools
    {
        public const string SS0_CONNECTION_URL = "{0}/idx/{1}/{2}/api/url/ticket/create.dcw";

        public static Ticket GetTicketInformation(String url)
        {
            HttpWebRequest webRequest;
            Ticket ticket = null;

            webRequest = (HttpWebRequest)WebRequest.Create(url);
            // Sends the current Windows identity and allows delegation. Redirects are not
            // followed, so a redirect response is not 200 and the method gives null.
            webRequest.ImpersonationLevel = TokenImpersonationLevel.Delegation;
            webRequest.UseDefaultCredentials = true;
            webRequest.AllowAutoRedirect = false;

            using (HttpWebResponse response = (HttpWebResponse)webRequest.GetResponse())
            if (response.StatusCode == HttpStatusCode.OK)
            {
                Stream streamResponse = response.GetResponseStream();
                String xmlmsg = String.Empty;
                response.GetResponseHeader(xmlmsg);

                StreamReader reader = new StreamReader(streamResponse);
                XmlTextReader xmlReader = new XmlTextReader(reader);
                // No DTD is allowed and no resolver is set, so a body with a DTD fails to parse,
                // and the catch below turns that into null.
                xmlReader.DtdProcessing = DtdProcessing.Prohibit;
                xmlReader.XmlResolver = null;
                try
                {
                    XmlSerializer deserializer = new XmlSerializer(typeof(Ticket));
                    ticket = (Ticket)deserializer.Deserialize(xmlReader);
                }
                catch (Exception)
                {
                    return null;
                }
                finally
                {
                    if (xmlReader != null) xmlReader.Close();
                }
            }

            return ticket;
        }

        public static bool IsAConnectionUsingSSO(String server)
        {
            ConnectionInformations connectionInformations = new ConnectionInformations(server, true);
            IServerService serverService = APIFactory.CreateFactoryFactory(connectionInformations, false).ClearCacheService<IServerService>();

            return serverService.GetServerInformation().Sso;
        }
    }

    /// <summary>
    /// By default XmlSerializer maps the root element ticket and the child elements user and value
    /// onto these lowercase properties.
    /// </summary>
    [XmlRoot("ticket")]
    public class Ticket
    {
        public String user
        {
            get;
            set;
        }

        public String value
        {
            get;
            set;
        }

    }
}
