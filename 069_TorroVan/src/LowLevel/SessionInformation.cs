using System;
using System.Globalization;
using TorroVan.Tools;
using TorroVan.Messages;
using System.Net;

namespace TorroVan.LowLevel
{
    /// <summary>
    /// This class sotres the information related to a session and which is trabsitted
    /// alongside transmission data.
    /// </summary>
    public class SessionInformation
    {

        /// <summary>
        /// Serial version id
        /// </summary>
        private static readonly long serialVersionUID = 1L;

        /// <summary>
        /// Represents a normal login for the session. This is the case when a person uses the
        /// login.
        /// </summary>
        public static readonly int NORMAL_LOGIN = 1;

        /// <summary>
        /// Represents a trusted login for the session; tied to an IP address and the server.
        /// </summary>
        public static readonly int TRUST_LOGIN = 2;

        /// <summary>
        /// Represents a login linked to the DBA rights.
        /// </summary>
        public static readonly int DBSA_LOGIN = 3;

        /// <summary>
        /// Represents a login done by a ticket.
        /// </summary>
        public static readonly int TICKET_LOGIN = 4;

        /// <summary>
        /// Status of a session that no thread is using.
        /// </summary>
        public static readonly int STATUS_IDLE = 0;

        /// <summary>
        /// Status of a session that a thread is using.
        /// </summary>
        public static readonly int STATUS_PROCESSING = 1;

        /// <summary>
        /// The mode used to login.
        /// </summary>
        private int mode = 0;

        /// <summary>
        /// The login; in the case of an anonymous session, the login is null.
        /// </summary>
        private String login = null;

        /// <summary>
        /// The password encrypted by RSA. We use this method instead of an MD5 digest,
        /// because we can't encrypt the password twice, which would be the case if we
        /// first save it, encrypted by MD5, on the client side, and that we have to 
        /// encrypt it by the server again... For security reasons, we go forward with
        /// the RSA-encrypted password.
        /// </summary>
        private String passwordRSA = null;

        /// <summary>
        /// The connected login of a conneced session.
        /// </summary>
        /// <returns>the connected login of a conneced session</returns>
        private String onBehalfOf = null;

        /// <summary>
        /// The language used during the session.
        /// </summary>
        private String language = "EN";

        /// <summary>
        /// The database langauge of the login. The langauge must be one of the database 
        /// languages. Else, the first database language is used.
        /// </summary>
        private String dataLanguage;

        /// <summary>
        /// The Locale attached to the session.
        /// </summary>
        private CultureInfo locale = null;

        /// <summary>
        /// The current user profile info.
        /// </summary>
        private MUserInfo userInfo = null;

        /// <summary>
        /// The database generic property in the session.
        /// </summary>
        private MDatabaseInfo databaseInfo = null;

        /// <summary>
        /// The client IP address associated with the session.
        /// </summary>
        private IPAddress clientAdress = null;

        /// <summary>
        /// The creation time of the session.
        /// </summary>
        private long creationTime;

        /// <summary>
        /// The time of the last request in the session.
        /// </summary>
        private long lastRequestTime;

        /// <summary>
        /// A status flag that can be used to determine if a thread is using the session
        /// or not.
        /// </summary>
        private int status;

        /// <summary>
        /// Initializes a new anonymous session
        /// </summary>
        internal SessionInformation()
        {
            databaseInfo = null;
            login = null;
            passwordRSA = null;
            onBehalfOf = null;
            language = "EN";
            locale = CultureInfo.GetCultureInfo("en-US");
            clientAdress = null;
            creationTime = DateTime.Now.Ticks / TimeSpan.TicksPerMillisecond;
            lastRequestTime = creationTime;
            status = STATUS_IDLE;
        }

        /// <summary>
        /// Initializes a new session based on an older session
        /// </summary>
        /// <param name="old">the older session</param>
        public SessionInformation(SessionInformation old)
        {
            mode = old.mode;
            login = old.login;
            passwordRSA = old.passwordRSA;
            onBehalfOf = old.onBehalfOf;
            language = old.language;
            locale = old.locale;
            dataLanguage = old.dataLanguage;
            if (old.userInfo != null)
            {
                userInfo = new MUserInfo(old.userInfo);
            }
            if (old.databaseInfo != null)
            {
                databaseInfo = new MDatabaseInfo(old.databaseInfo);
            }
            clientAdress = old.clientAdress;
            creationTime = old.creationTime;
            lastRequestTime = old.lastRequestTime;
            status = old.status;
        }

        /// <summary>
        /// Initializes a new SessionInformation class.
        /// </summary>
        /// <param name="mode">the authentication mode</param>
        /// <param name="databaseInfo">the database object</param>
        /// <param name="login">the login</param>
        /// <param name="password">the password hex digest</param>
        /// <param name="onBehalfOf">the login of the user if not anonymous</param>
        /// <param name="language">the language of the user</param>
        public SessionInformation(int mode, MDatabaseInfo databaseInfo, string login, string password, string onBehalfOf, string language)
        {
            this.mode = mode;
            this.databaseInfo = databaseInfo;
            this.login = login;
            this.passwordRSA = password;
            this.onBehalfOf = onBehalfOf;
            this.clientAdress = null;
            setLanguage(language);
            this.creationTime = DateTime.Now.Ticks / TimeSpan.TicksPerMillisecond;
            this.lastRequestTime = creationTime;
            this.status = STATUS_IDLE;
        }

        /// <summary>
        /// Returns true if the session is an anonymous session. false otherwise.
        /// </summary>
        /// <returns>true if the user is anonymous</returns>
        public Boolean IsAnonymous()
        {
            return login == null;
        }

        /// <summary>
        /// Returns true if the session is not anonymous, not bound to a database and logged
        /// as the database manager. false otherwise.
        /// </summary>
        /// <returns>true if the session is linked to the database manager</returns>
        public Boolean isLoggedOnAdminDatabase()
        {
            if (IsAnonymous())
            {
                return false;
            }
            if (databaseInfo != null)
            {
                return false;
            }
            // The connection is not done.
            return ReservedObjects.RESERVED_USER_DATABASES_SYSTEM_ADMINISTRATOR.Equals(login);
        }

        /// <summary>
        /// Compares two sessions for equality. Returns false if o is null, or not of the right type.
        /// </summary>
        /// <param name="o">an object to compare</param>
        /// <returns>true if the objects are equals or false otherwise</returns>
        public override Boolean Equals(Object o)
        {
            if (o == null)
            {
                return false;
            }
            if (!o.GetType().Equals(GetType()))
            {
                return false;
            }
            SessionInformation si = (SessionInformation)o;
            Boolean dbEquals = true;
            if (databaseInfo == null && si.databaseInfo != null)
            {
                return false;
            }
            if (databaseInfo != null && si.databaseInfo == null)
            {
                return false;
            }
            // code cannot be null!
            if (databaseInfo != null && si.databaseInfo != null)
            {
                dbEquals = (databaseInfo.Code.Equals(si.databaseInfo.Code));
            }
            return dbEquals
                && EqualsString(this.login, si.login)
                && EqualsString(this.passwordRSA, si.passwordRSA)
                && EqualsString(this.onBehalfOf, si.onBehalfOf)
                && EqualsString(this.language, si.language);
        }

        /// <summary>
        /// Returns the hashcode for the object.
        /// </summary>
        /// <returns></returns>
        public override int GetHashCode()
        {
            return GetStringHashCode(databaseInfo != null ? databaseInfo.Code.Code : null)
                ^ GetStringHashCode(login)
                ^ GetStringHashCode(passwordRSA)
                ^ GetStringHashCode(onBehalfOf)
                ^ GetStringHashCode(language);
        }

        /// <summary>
        /// Returns the hash code for a string
        /// </summary>
        /// <param name="str">the string</param>
        /// <returns>the hash code</returns>
        private int GetStringHashCode(string str)
        {
            if (str == null)
            {
                return 0;
            }
            return str.GetHashCode();
        }

        /// <summary>
        /// Returns true if both string a and b are equal or if they are both null.
        /// </summary>
        /// <param name="a">a string or null</param>
        /// <param name="b">a string or null</param>
        /// <returns>true if this.a is equal to b</returns>
        private Boolean EqualsString(string a, string b)
        {
            if (a == null)
            {
                return b == null;
            }
            return (a.Equals(b));
        }

        /// <summary>
        /// Returns the user interface language or null if unspecified.
        /// The user interface language is the session language.
        /// </summary>
        /// <returns>the language</returns>
        public String getUILanguage()
        {
            return language;
        }

        /// <summary>
        /// Returns the database interface language.
        /// The database language is inherited from the session language if possible.
        /// Else, it is the first database language.
        /// </summary>
        /// <returns>the language</returns>
        public String getDataLanguage()
        {
            return dataLanguage;
        }

        /// <summary>
        /// Sets the user interface language used in the session
        /// </summary>
        /// <param name="language">a language</param>
        public void setLanguage(String language)
        {
            if (language == null)
            {
                if (databaseInfo != null)
                {
                    this.language = databaseInfo.Languages[0].Language;
                }
                else
                {
                    this.language = MLocalizedItem.LANGUAGE_ENGLISH;
                }
            }
            else
            {
                this.language = language;
            }
            // the cultureInfo takes the language only if two letter.
            locale = new CultureInfo(this.language);
            dataLanguage = this.language;
            if (databaseInfo != null)
            {
                Boolean found = false;
                foreach (MDatabaseLanguage mlo in databaseInfo.Languages)
                {
                    if (this.language.Equals(mlo.Language))
                    {
                        dataLanguage = this.language;
                        found = true;
                        break;
                    }
                }
                if (!found)
                {
                    dataLanguage = databaseInfo.Languages[0].Language;
                }
            }
        }

        /// <summary>
        /// Returns the login of the user. This is null if the user is anonymous.
        /// </summary>
        /// <returns>the login</returns>
        public String getLogin()
        {
            return login;
        }

        /// <summary>
        /// Returns the RSA-crypted password of the user.
        /// </summary>
        /// <returns>the crypted password</returns>
        public String getPasswordRSA()
        {
            return passwordRSA;
        }

        /// <summary>
        /// Return the login of the user connected onto another user. Returns null if the
        /// two users are the same.
        /// </summary>
        /// <returns>tehe login of the connected user or null</returns>
        public String getOnBehalfOf()
        {
            return onBehalfOf;
        }

        /// <summary>
        /// Sets the login of the user connected onto another user.
        /// </summary>
        /// <param name="onBehalfOf">tehe login of the connected user or null</param>
        public void setOnBehalfOf(String onBehalfOf)
        {
            this.onBehalfOf = onBehalfOf;
        }

        /// <summary>
        /// Sets the ticket for the user session
        /// </summary>
        /// <param name="ticket">the ticket</param>
        public void setTicket(String ticket)
        {
            this.passwordRSA = ticket;
        }

        /// <summary>
        /// Returns the Locale to which the session is bound, and which should be used in
        /// alla api calls
        /// </summary>
        /// <returns></returns>
        public CultureInfo getLocale()
        {
            return locale;
        }

        /// <summary>
        /// The login mode used for the session
        /// </summary>
        /// <returns></returns>
        public int getMode()
        {
            return mode;
        }

        /// <summary>
        /// Sets the current mode. See Login-Mode for the values
        /// </summary>
        /// <param name="mode"></param>
        public void setMode(int mode)
        {
            this.mode = mode;
        }

        /// <summary>
        /// Returns the current user profile info object
        /// </summary>
        /// <returns></returns>
        public MUserInfo getUserInfo()
        {
            return userInfo;
        }

        /// <summary>
        /// Sets the current user profile info object
        /// </summary>
        /// <param name="userInfo"></param>
        public void setUserInfo(MUserInfo userInfo)
        {
            this.userInfo = userInfo;
        }

        /// <summary>
        /// Returns the database info linked to this session. This is the database
        /// that has been connected at the time of the login of the user.
        /// </summary>
        /// <returns></returns>
        public MDatabaseInfo getDatabaseInfo()
        {
            return databaseInfo;
        }

        /// <summary>
        /// Returns the name of the database from the databaseinfo
        /// </summary>
        /// <returns></returns>
        public String getDatabaseName()
        {
            if (databaseInfo == null)
            {
                return null;
            }
            return databaseInfo.Code.Code;
        }

        /// <summary>
        /// Returns the client adress associated to this session
        /// </summary>
        /// <returns></returns>
        public IPAddress getClientAdress()
        {
            return clientAdress;
        }

        /// <summary>
        /// Sets the client adress for the current session. The adress may become null if the client
        /// is a J2ME client or if the adress cannot be determined.
        /// </summary>
        /// <param name="clientAdress"></param>
        public void setClientAdress(IPAddress clientAdress)
        {
            this.clientAdress = clientAdress;
        }

        /// <summary>
        /// Returns the creatoin time of the session in ms
        /// </summary>
        /// <returns></returns>
        public long getCreationTime()
        {
            return creationTime;
        }

        /// <summary>
        /// Returns the last answer time from the session in ms
        /// </summary>
        /// <returns></returns>
        public long getLastRequestTime()
        {
            return lastRequestTime;
        }
    }

}
