/*
 * Holds the settings for one FTP, FTPS or SFTP connection and for the rules attached to it, and
 * converts each named attribute between its string form and a typed property in both directions.
 * The Config passes its two attribute name lists to the base and creates Connection objects. A
 * Connection creates RuleSets, and a RuleSet creates Rules. Each GetAttribute writes a property
 * back in the string form its SetAttribute accepts, reporting default values such as "name" or
 * "Document" as null. Connection.SetAttribute also passes every label and value on to its Wrapper
 * target, so the two stay in step.
 */
using System;
using System.Collections.Generic;

using DrareNo.Base;


namespace DrareNo.FTP
{
    class Config : ConfigBase
    {
        /// <summary>
        /// The static attribute lists are initialized before the first instance is built, so they
        /// are already filled when passed to the base constructor here.
        /// </summary>
        public Config()
            : base("FTP", "FTP", ConnectionAttrs, RuleAttrs)
        {
        }

        protected override ConnectionBase CreateConnection(ConfigBase config)
        {
            // The cast assumes the base always passes a Config; any other ConfigBase would throw
            // InvalidCastException.
            return new Connection((Config)config);
        }

        /// <summary>
        /// Computes an expected key from the hardware key and compares the given key with it. A
        /// fixed offset is added, then two 32-bit values are made, one by a left rotation of 4 and
        /// one by a right rotation of 2. Each is adjusted first depending on whether the sum is odd
        /// or even. Both are printed as 8-digit hex and joined into 16 characters, and the key
        /// matches only if it equals that text, ignoring case.
        /// </summary>
        public override Boolean CheckSoftwareKey(string key)
        {
            uint hk = (uint)GetHardwareKey();

            uint hk1 = hk;
            // uint addition is unchecked by default, so a large hardware key wraps around instead
            // of throwing.
            hk1 += 0x60 + 0x2103D;

            uint tmp = (hk1 % 2) != 0 ? Lrotl(hk1 + 5, 4) : Lrotl(hk1, 4);
            uint tmp1 = (hk1 % 2) != 0 ? Lrotr(hk1, 2) : Lrotr(hk1 - 0x0a, 2);

            // The "x8" format pads with leading zeros, so the expected text is always exactly 16
            // hex digits, and a key of any other length never matches.
            return String.Compare(String.Format("{0:x8}", tmp) + String.Format("{0:x8}", tmp1), key, StringComparison.OrdinalIgnoreCase) == 0;
        }

        /// <summary>
        /// These names must match the labels handled by Connection.GetAttribute and SetAttribute.
        /// The match ignores case, so "authmode" here still pairs with "authMode" there.
        /// </summary>
        static readonly List<string> ConnectionAttrs = new List<string> {"server", "port", "username", "password", "hostKeyFingerprint", "disableStrictHostKeyVerification", "keyPath", "certPath", "protocol", "authmode"};
        /// <summary>
        /// Label names used by Rule.GetAttribute and SetAttribute, matched ignoring case.
        /// </summary>
        static readonly List<string> RuleAttrs = new List<string> {"name", "path", "type", "overwrite"};

        #region Rule
        /// <summary>
        /// One rule names a target path, an object name, an object type and how an existing object
        /// is handled on write.
        /// </summary>
        public class Rule : RuleBase
        {
            internal string Path { get; set; }
            internal string Name { get; set; }
            internal string ObjectType { get; set; }
            internal ConfigBase.OverWrite Overwrite { get; set; }

            /// <summary>
            /// A new rule has an empty type rather than "Document", so GetAttribute reports "" for
            /// it until SetAttribute("type", ...) runs.
            /// </summary>
            public Rule(ConfigBase config)
                : base(config)
            {
                ObjectType = "";
                Name = "name";
                Path = "";
                Overwrite = OverWrite.Rename;
            }
            public Rule(Rule rule)
                : base(rule)
            {
                ObjectType = rule.ObjectType;
                Name = rule.Name;
                Path = rule.Path;
                Overwrite = rule.Overwrite;
            }

            /// <summary>
            /// Labels are compared ignoring case, and unknown labels give null. A name equal to
            /// "name" or a type equal to "Document" comes back as null, so an empty value set
            /// through SetAttribute reads back as null rather than as the stored default.
            /// </summary>
            protected override string GetAttribute(string label)
            {
                if (String.Compare(label, "name", true) == 0)
                {
                    if (Name == "name") return null;
                    return Name;
                }

                if (String.Compare(label, "path", true) == 0)
                {
                    return Path;
                }

                if (String.Compare(label, "type", true) == 0)
                {
                    if (ObjectType == "Document") return null;
                    return ObjectType;
                }

                if (String.Compare(label, "overwrite", true) == 0)
                {
                    // Overwrite is written as the integer of its enum value, and SetAttribute
                    // reads it back only from the texts "0", "1" and "2".
                    return ((int)Overwrite).ToString();
                }

                return null;
            }

            /// <summary>
            /// Empty or null name and type are replaced by the defaults "name" and "Document".
            /// Unknown labels are ignored.
            /// </summary>
            public override void SetAttribute(string label, string value)
            {
                if (String.Compare(label, "name", true) == 0)
                {
                    Name = String.IsNullOrEmpty(value) ? "name" : value;
                    return;
                }

                if (String.Compare(label, "path", true) == 0)
                {
                    // The path is stored exactly as given, including null.
                    Path = value ;
                    return;
                }

                if (String.Compare(label, "type", true) == 0)
                {
                    ObjectType = String.IsNullOrEmpty(value) ? "Document" : value;
                    return;
                }

                if (String.Compare(label, "overwrite", true) == 0)
                {
                    // Only the exact texts "0", "1" and "2" are accepted; any other text, such as
                    // " 1" or "01", leaves Overwrite unchanged.
                    if (value.Equals("0"))
                    {
                        Overwrite = ConfigBase.OverWrite.Error;
                        return;
                    }
                    if (value.Equals("1"))
                    {
                        Overwrite = ConfigBase.OverWrite.Rename;
                        return;
                    }
                    if (value.Equals("2"))
                    {
                        Overwrite = ConfigBase.OverWrite.Erase;
                        return;
                    }
                }
            }

        }
        #endregion

        #region RuleSet
        public class RuleSet : RuleSetBase
        {
            /// <summary>
            /// Created only by the constructor that takes a ConfigBase.
            /// </summary>
            internal Wrapper.Context Context;
            public RuleSet(ConfigBase config)
                : base(config)
            {
                Context = new Wrapper.Context();
            }
            public RuleSet(RuleSet ruleSet)
                : base(ruleSet)
            {
            }

            /// <summary>
            /// Factory used by the base so that every rule in this set is a Config.Rule.
            /// </summary>
            public override RuleBase CreateRule()
            {
                return new Rule(this.Config);
            }

            protected override RuleBase CopyRule(RuleBase rule)
            {
                // The cast requires the source rule to be a Config.Rule.
                return new Rule((Rule)rule);
            }
        }
        #endregion

        #region Connection
        /// <summary>
        /// Holds host, port, credentials, key and certificate paths, protocol and authentication
        /// mode for one server, and forwards settings to its Wrapper target.
        /// </summary>
        public class Connection : ConnectionBase
        {
            internal const int DefaultFtpPort = 21;
            internal const int DefaultSftpPort = 22;

            private int _port;

            #region Properties

            internal string Host { get; set; }

            /// <summary>
            /// SetAttribute and the constructors write _port directly, bypassing this setter.
            /// </summary>
            internal int Port
            {
                get { return _port; }
                set
                {
                    _port = value;
                }
            }

            internal string HostKeyFingerprint { get; set; }

            internal string Username { get; set; }

            internal string Password { get; set; }

            internal bool DisableStrictHostKeyVerification { get; set; }
            
            internal string KeyPath { get; set; }

            internal string CertificatePath { get; set; }
            
            internal Protocol Protocol { get; set; }

            internal AuthenticationMode AuthenticationMode { get; set; }
            #endregion
            /// <summary>
            /// Starts as FTP with password authentication and port 0. Each connection gets its own
            /// Wrapper built from the config.
            /// </summary>
            public Connection(Config config) : base(config)
            {
                Protocol = Protocol.Ftp;
                AuthenticationMode = AuthenticationMode.Password;
                Host = "";
                Username = "";
                Password = "";
                _port = 0;
                HostKeyFingerprint = "";
                KeyPath = "";
                CertificatePath = "";
                DisableStrictHostKeyVerification = false;
                Target = new Wrapper(config);
            }
            /// <summary>
            /// Copies every setting from the source connection, but builds a new Wrapper from
            /// config instead of sharing the source's target.
            /// </summary>
            public Connection(Config config, Connection connection)
                : base(connection)
            {
                Protocol = connection.Protocol;
                AuthenticationMode = connection.AuthenticationMode;
                Host = connection.Host;
                _port = connection._port;
                HostKeyFingerprint = connection.HostKeyFingerprint;
                Username = connection.Username;
                Password = connection.Password;
                DisableStrictHostKeyVerification = connection.DisableStrictHostKeyVerification;
                KeyPath = connection.KeyPath;
                CertificatePath = connection.CertificatePath;
                Target = new Wrapper(config);
            }

            #region Rules

            public override RuleSetBase CreateRuleSet()
            {
                return new RuleSet(Config);
            }

            protected override RuleSetBase CopyRuleSet(RuleSetBase ruleSet)
            {
                return new RuleSet((RuleSet)ruleSet);
            }
            #endregion
            #region Attributes and attributeses
            /// <summary>
            /// The password is returned encrypted, and SetAttribute decrypts it, so stored
            /// attributes hold the encrypted form while the property holds plain text. The boolean
            /// is written as "1" or "0", and the enums as their integer values.
            /// </summary>
            protected override string GetAttribute(string label)
            {
                if (String.Compare(label, "server", true) == 0)
                {
                    return Host;
                }

                if (String.Compare(label, "port", true) == 0)
                {
                    return _port.ToString();
                }

                if (String.Compare(label, "username", true) == 0)
                {
                    return Username;
                }

                if (String.Compare(label, "password", true) == 0)
                {
                    return Crypto.Encrypt(Password);
                }

                if (String.Compare(label, "hostKeyFingerprint", true) == 0)
                {
                    return HostKeyFingerprint;
                }

                if (String.Compare(label, "disableStrictHostKeyVerification", true) == 0)
                {
                    return DisableStrictHostKeyVerification ? "1" : "0";
                } 

                if (String.Compare(label, "keyPath", true) == 0)
                {
                    return KeyPath;
                }

                if (String.Compare(label, "certPath", true) == 0)
                {
                    return CertificatePath;
                }

                if (String.Compare(label, "protocol", true) == 0)
                {
                    return ((int)Protocol).ToString();
                }

                // Matches "authmode" in the attribute list because the comparison ignores case.
                if (String.Compare(label, "authMode", true) == 0)
                {
                    return ((int)AuthenticationMode).ToString();
                }

                return null;
            } // GetAttribute

            /// <summary>
            /// Exactly one branch runs per label. Unknown labels change nothing here but still
            /// reach Target.SetParameter at the end.
            /// </summary>
            public override void SetAttribute(string label, string value)
            {
                if (String.Compare(label, "server", true) == 0)
                {
                    Host = value;
                }
                else if (String.Compare(label, "port", true) == 0)
                {
                    // TryParse sets _port to 0 when parsing fails, so "abc" or null resets the
                    // port to 0 instead of keeping the old value.
                    int.TryParse(value, out _port);
                }
                else if (String.Compare(label, "username", true) == 0)
                {
                    Username = value;
                }
                else if (String.Compare(label, "password", true) == 0)
                {
                    if (value != null )
                        Password = value = Crypto.Decrypt(value);
                }
                else if (String.Compare(label, "hostKeyFingerprint", true) == 0)
                {
                    HostKeyFingerprint = value;
                }
                else if (String.Compare(label, "disableStrictHostKeyVerification", true) == 0)
                {
                    int disableStrictHostKeyVerification;
                    // Text that is not a number keeps the previous setting. Any non-zero integer
                    // counts as true, so "2" disables strict verification just as "1" does.
                    if (int.TryParse(value, out disableStrictHostKeyVerification))
                    {
                        DisableStrictHostKeyVerification = disableStrictHostKeyVerification != 0;
                    }
                }
                else if (String.Compare(label, "keyPath", true) == 0)
                {
                    KeyPath = value;
                }
                else if (String.Compare(label, "certPath", true) == 0)
                {
                    CertificatePath = value;
                }
                else if (String.Compare(label, "protocol", true) == 0)
                {
                    int protocol;
                    if (int.TryParse(value, out protocol))
                    {
                        // The cast does not check the range, so any integer is stored even if no
                        // Protocol member has that value.
                        Protocol = (Protocol)protocol;
                    }
                }
                else if (String.Compare(label, "authmode", true) == 0)
                {
                    int authMode;
                    if (int.TryParse(value, out authMode))
                    {
                        AuthenticationMode = (AuthenticationMode)authMode;
                    }
                }

                // Runs for every label, after the local property has been updated.
                Target.SetParameter(label, value);
            }
            #endregion
        }
#endregion
    }
}
