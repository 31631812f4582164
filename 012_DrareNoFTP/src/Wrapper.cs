/*
 * Connects to a server over FTP, FTPS or SFTP and uploads folders and documents according to
 * configured rules. SetParameter stores connection settings one label at a time and clears the
 * Connected and Logged flags whenever a setting changes. Connect checks or opens the connection
 * for the chosen protocol, and Reset closes the SFTP session. GetNodes and GetObjectTypes offer
 * remote folders and the two object types for browsing, while GetParameter returns overwrite
 * choices, a step descriptor and a configuration XML. AddObject walks a rule set in order: folder
 * rules advance the rule set context's CurrentNode, and document rules upload each file under it,
 * renaming, skipping or failing on names that already exist as each rule says.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using Chilkat;
using Renci.SshNet;
using ErrorCode = DrareNo.Base.ErrorCode;

namespace DrareNo.FTP
{
    internal class Wrapper : Base.Wrapper
    {
		#region Context
		public class Context
		{
			#region Constructor

			
			public Context()
			{
			}

			#endregion Constructor
			
			#region Properties

			public string CurrentNode;
			#endregion Properties
		}
		#endregion Context

		#region Attributs

		/// <summary>
		/// Root path used for the connection check, the root browse node and the base of FTP upload
		/// URIs; it never changes.
		/// </summary>
		private readonly string _path = "/";

		private Protocol _protocol;
		private string _host;
		private int _port;
		private string _hostKeyFingerprint;
		private string _username;
		private AuthenticationMode _authenticationMode;
		private string _password;
		private string _keyPath;
		private string _certificatePath;
		private bool _disableStrictHostKeyVerification;

		#endregion Attributs

		#region Constructor

		public Wrapper ( Base.ConfigBase config ) : base(config)
        {
		}

        #endregion Constructor

        #region Implementations

        /// <summary>
        /// Applies one named setting. The base class gets the label first and keeps it if it
        /// accepts it. Otherwise the label is matched, ignoring case, against the connection
        /// settings below, and false is returned for a label none of them knows.
        /// </summary>
        public override bool SetParameter(string label, string value)
        { 
	        Logger.TraceVerbose($"FTP.Wrapper.SetParameter:: \"{label}\"");
			
			// First call the base method to set object type before checking for connection.
			if (base.SetParameter( label, value ))
			{
				return true;
			}

			if (label.Equals("protocol", StringComparison.InvariantCultureIgnoreCase))
			{
				// Convert.ToInt32 returns 0 for null, so a null value clears the flags and stores
				// protocol 0; a non-numeric string throws FormatException before anything is
				// stored.
				if (value == null || Convert.ToInt32(value) != (int)_protocol)
				{
					// Any change to a connection setting clears both flags, so the wrapper no
					// longer reports a live session for the changed settings.
					Connected = Logged = false;
				}
				_protocol = (Protocol)Convert.ToInt32(value);
				return true;
			}
				
			if (label.Equals("server", StringComparison.InvariantCultureIgnoreCase))
			{
				// Text settings are compared ignoring case, so a change in letter case alone
				// leaves the flags as they are while the new text is still stored.
				if (value == null || !value.Equals(_host, StringComparison.InvariantCultureIgnoreCase))
				{
					Connected = Logged = false;
				}
				_host = value;
				return true;
			}
				
			if (label.Equals("port", StringComparison.InvariantCultureIgnoreCase))
			{
				int port = 0;
				// A null or non-integer value clears the flags and stores 0. For example, "21"
				// with 21 already stored keeps the connection, while "abc" resets it and sets the
				// port to 0.
				if (value == null || !int.TryParse(value, out port) || port != _port)
				{
					Connected = Logged = false;
				}
				_port = port;
				return true;
			}

			if (label.Equals("hostkeyfingerprint", StringComparison.InvariantCultureIgnoreCase))
			{
				if (value == null || !value.Equals(_hostKeyFingerprint, StringComparison.InvariantCultureIgnoreCase))
				{
					Connected = Logged = false;
				}
				_hostKeyFingerprint = value;
				return true;
			}
				
			if (label.Equals("username", StringComparison.InvariantCultureIgnoreCase))
			{
				if (value == null || !value.Equals(_username, StringComparison.InvariantCultureIgnoreCase))
				{
					Connected = Logged = false;
				}
				_username = value;
				return true;
			}

			if (label.Equals("authmode", StringComparison.InvariantCultureIgnoreCase) 
				|| label.Equals("authenticationmode", StringComparison.InvariantCultureIgnoreCase))
			{
				// Both label spellings are accepted; null maps to mode 0, as with protocol.
				if (value == null || Convert.ToInt32(value) != (int)_authenticationMode)
				{
					Connected = Logged = false;
				}
				_authenticationMode = (AuthenticationMode)Convert.ToInt32(value);
				return true;
			}

			if (label.Equals("password", StringComparison.InvariantCultureIgnoreCase))
			{
				if (value == null || !value.Equals(_password, StringComparison.InvariantCultureIgnoreCase))
				{
					Connected = Logged = false;
				}
				_password = value;
				return true;
			}

			if (label.Equals("keypath", StringComparison.InvariantCultureIgnoreCase))
			{
				if (value == null || !value.Equals(_keyPath, StringComparison.InvariantCultureIgnoreCase))
				{
					Connected = Logged = false;
				}
				_keyPath = value;
				return true;
			}

			if (label.Equals("certpath", StringComparison.InvariantCultureIgnoreCase))
			{
				if (value == null || !value.Equals(_certificatePath, StringComparison.InvariantCultureIgnoreCase))
				{
					Connected = Logged = false;
				}
				_certificatePath = value;
				return true;
			}

            if (label.Equals("disablestricthostkeyverification", StringComparison.InvariantCultureIgnoreCase))
		    {
                // Only "true" in any letter case or "1" turn the option on, and null or any other
                // text turns it off. Only a change in the resulting flag resets the connection.
                bool value2 = value != null && (value.Equals("true", StringComparison.InvariantCultureIgnoreCase) || value == "1");
                if (value2 != _disableStrictHostKeyVerification)
                {
                    Connected = Logged = false;
                }
                _disableStrictHostKeyVerification = value2;
                return true;
		    }
			
			return false;
        }

        /// <summary>
        /// Answers queries by label after lower-casing it. An empty label, or one that matches none
        /// of the cases below, gives an empty string.
        /// </summary>
        public override string GetParameter(string label)
        {
	        Logger.TraceVerbose($"FTP.Wrapper.GetParameter:: \"{label}\"");
            var response = "";
            if (string.IsNullOrEmpty(label))
                return response;
            label = label.ToLower();

            if (label.StartsWith("overwrite."))
            {
                // Strips the ten-character prefix "overwrite.", so "overwrite.folder" yields
                // "folder". Folder and document both get the same three choices 0;1;2, and any
                // other type falls through to an empty answer.
                var type = label.Substring(10);
                if (string.IsNullOrEmpty(type))
                    return response;
                if (type.ToLower().Equals("folder"))
                    return new StringBuilder().Append("0;").Append("1;").Append("2").ToString();
                if (type.ToLower().Equals("document"))
                    return new StringBuilder().Append("0;").Append("1;").Append("2").ToString();
            }

            if ("descriptor".Equals(label, StringComparison.InvariantCultureIgnoreCase))
            {
                // Describes the setup steps: a connection step with five parameters, then an
                // optional object type step.
                response += "<descriptor>";
                response += "<step name=\"connection\">";
                response += "<parameter name=\"protocol\" type=\"protocol\"/>";
                response += "<parameter name=\"server\" type=\"server\"/>";
                response += "<parameter name=\"port\" type=\"port\"/>";
                response += "<parameter name=\"username\" type=\"username\"/>";
                response += "<parameter name=\"password\" type=\"password\"/>";
                response += "</step>";
                response += "<step name=\"objectType\" optional=\"true\"/>";
                response += "</descriptor>";
            }

            if ("configuration".Equals(label, StringComparison.InvariantCultureIgnoreCase))
            {
				// The password goes through Crypto.Encrypt before it is embedded; the other values
				// are interpolated as they are, without XML escaping.
				var encryptedPassword = Crypto.Encrypt(_password);    

                response += "<config target=\"DrareNo.FTP.dll\">";
                response += "<connection ";
				// The protocol is written by its enum name, such as Sftp, not by number. Host key,
				// authentication mode, key path and certificate path are not written.
				response += $"protocol=\"{_protocol}\" ";
                response += $"server=\"{_host}\" ";
                response += $"port=\"{_port}\" ";
                response += $"username=\"{_username}\" ";
                response += $"password=\"{encryptedPassword}\">";
                response += "<ruleset>";
                response += "<rule";
				// One rule for the current ObjectType, holding the fields from WriteFields.
				response += $" type=\"{ObjectType}\"";
				response += ">";
                response += WriteFields();
                response += "</rule>";
                response += "</ruleset>";
                response += "</connection>";
                response += "</config>";
            }

            return response;
        }

        /// <summary>
        /// Disconnects first, then checks or opens a connection for the stored protocol. Both flags
        /// become true only after the protocol call returns; a protocol outside the three known
        /// values throws ArgumentOutOfRangeException before that.
        /// </summary>
        public override bool Connect()
        {
	        Logger.TraceVerbose("FTP.Wrapper.Connect::");
			Disconnect();

			switch (_protocol)
			{
				case Protocol.Ftp:
					ConnectToFtpServer(_host, _port, _path, _username, _password);
					break;
				case Protocol.Ftps:
					ConnectToFtpsServer(_host, _port, _path, _username, _password);
					break;
				case Protocol.Sftp:
					// Only SFTP receives the host key fingerprint, the strictness flag and the key
					// path.
					ConnectToSftpServer(_host, _port, _hostKeyFingerprint, _disableStrictHostKeyVerification, _path, _username, _password, _keyPath);
					break;
				default:
					throw new ArgumentOutOfRangeException();
			}
            
            return Connected = Logged = true;
        }

	    /// <summary>
	    /// FTP and FTPS only check the connection here; the later FTP and FTPS helper calls take
	    /// the credentials again on each call.
	    /// </summary>
	    private void ConnectToFtpServer(string host, int port, string path, string username, string password)
	    {
			FtpHelper.CheckFtpConnection(host, port, path, username, password);
		}

		private void ConnectToFtpsServer(string host, int port, string path, string username, string password)
		{
			FtpHelper.CheckFtpsConnection(host, port, path, username, password);
		}

		/// <summary>
		/// Opens the SFTP session in the helper; the later SFTP helper calls take no host or
		/// credentials. The authentication mode picks the key list: none for password, one loaded
		/// from a key file, or one taken from a certificate in the Windows store.
		/// </summary>
		private void ConnectToSftpServer(string host, int port, string hostKeyFingerprint, bool disableStrictHostKeyVerification, string path, string username, string password, string keyPath)
	    {
		    PrivateKeyFile keyFile;
		    PrivateKeyFile[] keyFiles;
			switch (_authenticationMode)
			{
				case AuthenticationMode.Password:
					FtpHelper.SftpConnect(host, port, hostKeyFingerprint, disableStrictHostKeyVerification, path, username, password, null);
				    break;
				case AuthenticationMode.Key:
					// The password is also handed to the key loader, and a null result is reported
					// as a missing file.
					keyFile = FtpHelper.GetPrivateKeyFromFile(keyPath, password);
					if (keyFile == null)
					{
						throw new ICException(ErrorCode.FileNotFound, "File not found", $"Private key file [{keyPath}] not found.");
					}
					keyFiles = new[] { keyFile };
					FtpHelper.SftpConnect(host, port, hostKeyFingerprint, disableStrictHostKeyVerification, path, username, password, keyFiles);
				    break;
				case AuthenticationMode.Certificate:
					// Get certificate from the Windows store
					if (string.IsNullOrEmpty(_certificatePath))
					{
						throw new ICException(ErrorCode.InvalidConfiguration, "Invalid configuration", "Certificate path is null or empty.");
					}

					var pathArray = _certificatePath.Split(new[] { '@', ':' });
					string thumbprint = null;
					string issuer = null;
					string isSerial = null;
					if (pathArray.Length == 3)
					{
						thumbprint = pathArray[0];
						issuer = pathArray[1].Substring(3);
						isSerial = pathArray[2].Substring(3);
					}

					var certificate = FtpHelper.GetCertificateFromWindowsStore(thumbprint, issuer, isSerial);
					if (certificate == null)
					{
						throw new ICException(ErrorCode.Internal, "Internal error", $"Certificate [{_certificatePath}] not found.");
					}

					keyFile = FtpHelper.GetPrivateKeyFromCertificate(certificate, password);
					if (keyFile == null)
					{
						throw new ICException(ErrorCode.Internal, "Internal error", $"Unable to get private key from certificate [{_certificatePath}].");
					}

					keyFiles = new[] { keyFile };
					FtpHelper.SftpConnect(host, port, hostKeyFingerprint, disableStrictHostKeyVerification, path, username, password, keyFiles);
				    break;
				default:
					throw new ArgumentOutOfRangeException();
			}
	    }

		/// <summary>
		/// Closes the helper's SFTP session; FTP and FTPS hold no session here, and an unknown
		/// protocol throws.
		/// </summary>
		protected override void Reset()
		{
			switch (_protocol)
			{
				case Protocol.Sftp:
					FtpHelper.SftpDisconnect();
					break;
				case Protocol.Ftp:
				case Protocol.Ftps:
					break;
				default:
					throw new ArgumentOutOfRangeException();
			}
		}

		/// <summary>
		/// Lists browse nodes, or returns an empty list when Prepare fails. An empty id returns the
		/// root "/" as one folder node. Otherwise the id is combined with the root, so "data" gives
		/// "/data", and the subfolders there are listed for the current protocol.
		/// </summary>
		public override List<Base.DataContract.Node> GetNodes( string id )
		{
			Logger.TraceVerbose($"FTP.Wrapper.GetNodes:: \"{id}\"");
			var nodes = new List<Base.DataContract.Node>();

			if (!Prepare())
			{
				return nodes;
			}

			var path = _path;
			if (string.IsNullOrEmpty(id))
			{
				var node = new Base.DataContract.Node { Id = path, Name = path, Type = "folder"};
				nodes.Add(node);
			}
			else
			{
				path = System.IO.Path.Combine(path, id);

				switch (_protocol)
				{
					case Protocol.Ftp:
						// Child nodes carry only the folder name as Id, not the full path, and "."
						// and ".." entries are dropped.
						var ftpFolders = FtpHelper.GetFtpDirectories(_host, _port, path, _username, _password);
						foreach (var folder in ftpFolders)
						{
							if (!(".".Equals(folder) || "..".Equals(folder)))
							{
								var node = new Base.DataContract.Node { Id = folder, Name = folder, Type = "folder" };
								nodes.Add(node);
							}
						}
						break;
					case Protocol.Ftps:
						var ftpsFolders = FtpHelper.GetFtpsDirectories(_host, _port, path, _username, _password, _certificatePath);
						foreach (var folder in ftpsFolders)
						{
							if (!(".".Equals(folder) || "..".Equals(folder)))
							{
								var node = new Base.DataContract.Node { Id = folder, Name = folder, Type = "folder" };
								nodes.Add(node);
							}
						}
						break;
					case Protocol.Sftp:
						// No host or credentials are passed here, unlike the FTP and FTPS
						// listings.
						var sFtpFolders = FtpHelper.GetSftpDirectories(path);
						foreach (var folder in sFtpFolders)
						{
							if (!(".".Equals(folder) || "..".Equals(folder)))
							{
								var node = new Base.DataContract.Node { Id = folder, Name = folder, Type = "folder" };
								nodes.Add(node);
							}
						}
						break;
				}
			}
			return nodes;
		}

		/// <summary>
		/// Offers the two object types the rules accept, folder and document, once Prepare
		/// succeeds; otherwise returns an empty list.
		/// </summary>
		public override List<Base.DataContract.ObjectType> GetObjectTypes(string id)
		{
			Logger.TraceVerbose($"FTP.Wrapper.ObjectTypes:: \"{id}\"");
            
			if (!Prepare())
			{
				return new List<Base.DataContract.ObjectType>();
			}

			return new List<Base.DataContract.ObjectType>
			{
				new Base.DataContract.ObjectType { Id = "folder", Name = "Folder" },
				new Base.DataContract.ObjectType { Id = "document", Name = "Document" }
			};
		}

		/// <summary>
		/// Runs every rule of the rule set in order against one set of fields and files. The files
		/// are materialised once because each document rule enumerates them again. Folder rules
		/// move the context's CurrentNode, so later rules create their objects inside the folder
		/// made or reused before them. A rule of any other type throws, leaving the objects from
		/// earlier rules in place.
		/// </summary>
		public override bool AddObject<T>(T ruleSetBase, Base.Evaluator evaluator, Dictionary<string, string> fields, IEnumerable<string> files)
		{
			Logger.TraceVerbose("FTP.Wrapper.AddObject::");
			var list = files as IList<string> ?? files.ToList();
			var ruleSet = ruleSetBase as Config.RuleSet;
			if (ruleSet == null)
			{
				throw new ICException(ErrorCode.Internal, "Internal error", "Provided ruleset is incompatible");
			}

			switch (_protocol)
			{
				case Protocol.Ftp:
				case Protocol.Ftps:
					ruleSet.Context.CurrentNode = new UriBuilder("ftp", _host, _port, _path).Uri.ToString();
					break;
				case Protocol.Sftp:
					// SFTP works with paths relative to the session, starting from an empty node.
					ruleSet.Context.CurrentNode = "";
					break;
				default:
					throw new ArgumentOutOfRangeException();
			}

			foreach (var rule in ruleSet.Rules)
			{
				if (rule.ObjectType.Equals("folder", StringComparison.InvariantCultureIgnoreCase))
				{
					CreateFolder(ruleSet, rule, evaluator, fields);
				}
				else if ("document".Equals(rule.ObjectType, StringComparison.InvariantCultureIgnoreCase))
				{
					CreateObject(ruleSet, rule, evaluator, fields, list);
				}
				else
				{
					throw new ICException(ErrorCode.Unknown, "Invalid object type", $"Invalid object type '{rule.ObjectType}'");
				}
			}
			return true;
		}

		/// <summary>
		/// Creates, reuses or renames one folder below the current node and moves CurrentNode into
		/// it. The name defaults to the expression "name", is evaluated against the fields, and has
		/// the characters &lt; &gt; : " / \ | ? * replaced by '_'.
		/// </summary>
		private void CreateFolder(Config.RuleSet ruleSet, Config.Rule rule, Base.Evaluator evaluator, Dictionary<string, string> fields)
		{
			var folder = rule.Name.Length > 0 ? rule.Name : "name";
			folder = evaluator.Evaluate(folder, fields).Replace('<', '_').Replace('>', '_').Replace(':', '_').Replace('"', '_').Replace('/', '_').Replace('\\', '_').Replace('|', '_').Replace('?', '_').Replace('*', '_');

			var node = ruleSet.Context.CurrentNode;
			if (!string.IsNullOrEmpty(rule.Path))
			{
				switch (_protocol)
				{
					case Protocol.Ftp:
					case Protocol.Ftps:
						var ruleFolder = evaluator.Evaluate(rule.Path, fields);
						if (node.EndsWith("/") && ruleFolder.StartsWith("/"))
						{
							node = node.Remove(node.Length - 1);
						}
						node = $"{node}{ruleFolder}";
						break;
					case Protocol.Sftp:
						ruleFolder = evaluator.Evaluate(rule.Path, fields);
						node = ruleFolder.StartsWith("/") ? ruleFolder.Substring(1) : ruleFolder;
						break;
					default:
						throw new ArgumentOutOfRangeException();
				}
			}

			var currentNode = $"{node}{( node.EndsWith("/") || folder.StartsWith("/") ? "" : "/" )}{folder}";

			switch (_protocol)
			{
				case Protocol.Ftp:
					if (FtpHelper.FindFtpDirectory(currentNode, _username, _password))
					{
						// Existing reuses the folder and returns at once, Rename asks the renamer
						// for names until one is free, and any other mode fails with ObjectExists;
						// the FTPS and SFTP branches follow the same pattern.
						switch (rule.Overwrite)
						{
							case Base.ConfigBase.OverWrite.Existing:
								ruleSet.Context.CurrentNode = currentNode;
								// Do not create folders, use existing ones ; do not update fields
								return;
							case Base.ConfigBase.OverWrite.Rename:
								var renamer = Base.Renamer.Init(folder);
								// Keep iterating until we find a folder that does not exist
								do
								{
									var name = renamer.Next();
									currentNode = $"{node}{( node.EndsWith("/") || name.StartsWith("/") ? "" : "/" )}{name}";
								} while (FtpHelper.FindFtpDirectory(currentNode, _username, _password));
								break;
							default:
								throw new ICException(ErrorCode.ObjectExists, "Folder already exists", $"Folder {folder} already exists");
						}
					}
					// Reached both when the folder was absent and after Rename has found a free
					// path.
					FtpHelper.CreateFtpFolder(currentNode, _username, _password);
					break;
				case Protocol.Ftps:
					if (FtpHelper.FindFtpsDirectory(currentNode, _username, _password))
					{
						switch (rule.Overwrite)
						{
							case Base.ConfigBase.OverWrite.Existing:
								ruleSet.Context.CurrentNode = currentNode;
								// Do not create folders, use existing ones ; do not update fields
								return;
							case Base.ConfigBase.OverWrite.Rename:
								var renamer = Base.Renamer.Init(folder);
								// Keep iterating until we find a folder that does not exist
								do
								{
									var name = renamer.Next();
									currentNode = $"{node}{( node.EndsWith("/") || name.StartsWith("/") ? "" : "/" )}{name}";
								} while (FtpHelper.FindFtpsDirectory(currentNode, _username, _password));
								break;
							default:
								throw new ICException(ErrorCode.ObjectExists, "Folder already exists", $"Folder {folder} already exists");
						}
					}
					FtpHelper.CreateFtpsFolder(currentNode, _username, _password);
					break;
				case Protocol.Sftp:
					// SFTP looks up and creates by parent and name separately, so Rename replaces
					// folder itself and then rebuilds currentNode from it.
					if (FtpHelper.FindSftp(node, folder))
					{
						switch (rule.Overwrite)
						{
							case Base.ConfigBase.OverWrite.Existing:
								ruleSet.Context.CurrentNode = currentNode;
								// Do not create folders, use existing ones ; do not update fields
								return;
							case Base.ConfigBase.OverWrite.Rename:
								var renamer = Base.Renamer.Init(folder);
								// Keep iterating until we find a folder that does not exist
								string newFolder;
								do
								{
									newFolder = renamer.Next();
								} while (FtpHelper.FindSftp(node, newFolder));
								folder = newFolder;
								currentNode = $"{node}{( node.EndsWith("/") || folder.StartsWith("/") ? "" : "/" )}{folder}";
								break;
							default:
								throw new ICException(ErrorCode.ObjectExists, "Folder already exists", $"Folder {folder} already exists");
						}
					}
					FtpHelper.CreateSftpFolder(node, folder);
					break;
				default:
					throw new ArgumentOutOfRangeException();
			}

			// The new or renamed folder becomes the base for the rules that follow.
			ruleSet.Context.CurrentNode = currentNode;
		}

		/// <summary>
		/// Uploads every file under the current node, with one name per file. Unlike CreateFolder
		/// it leaves CurrentNode unchanged, so a later rule still builds on the last folder.
		/// </summary>
		private void CreateObject(Config.RuleSet ruleSet, Config.Rule rule, Base.Evaluator evaluator, Dictionary<string, string> fields, IEnumerable<string> files)
		{
			foreach (var sourcePath in files)
			{
				// Defaults to the expression "filename". The variables are set before evaluation,
				// so the name expression can use each file's own name, full path and extension.
				var name = rule.Name.Length > 0 ? rule.Name : "filename";
				// Add standards transformers variables
				evaluator.Variables["filename"] = Path.GetFileName(sourcePath);	// File name. Without path info. E.g c:\brarozo\document.pdf->document.pdf
				evaluator.Variables["filepath"] = Path.GetFullPath(sourcePath);// Full file path. E.g c:\brarozo\document.pdf -> c:\brarozo\document.pdf
				evaluator.Variables["extension"] = GetFileExtension(sourcePath);
				// Replace special characters
				name = evaluator.Evaluate(name, fields).Replace('<', '_').Replace('>', '_').Replace(':', '_').Replace('"', '_').Replace('/', '_').Replace('\\', '_').Replace('|', '_').Replace('?', '_').Replace('*', '_');

				var node = ruleSet.Context.CurrentNode;
				// For FTP and FTPS, rule paths are joined as in CreateFolder. For SFTP the path is
				// appended to the node with its leading slash dropped, rather than replacing the
				// node.
				if (!string.IsNullOrEmpty(rule.Path))
				{
					switch (_protocol)
					{
						case Protocol.Ftp:
						case Protocol.Ftps:
							var ruleFolder = evaluator.Evaluate(rule.Path, fields);
							if (node.EndsWith("/") && ruleFolder.StartsWith("/"))
							{
								node = node.Remove(node.Length - 1);
							}
							node = $"{node}{ruleFolder}";
							break;
						case Protocol.Sftp:
							ruleFolder = evaluator.Evaluate(rule.Path, fields);
							if (ruleFolder.StartsWith("/"))
							{
								node = $"{node}{ruleFolder.Substring(1)}";
							}
							else
							{
								node = $"{node}{ruleFolder}";
							}
							break;
						default:
							throw new ArgumentOutOfRangeException();
					}
				}

				string currentNode;
				switch (_protocol)
				{
					case Protocol.Ftp:
						currentNode = $"{node}{( node.EndsWith("/") || name.StartsWith("/") ? "" : "/" )}{name}";
						if (FtpHelper.FindFtpFile(currentNode, _username, _password))
						{
							switch (rule.Overwrite)
							{
								case Base.ConfigBase.OverWrite.Existing:
									// continue moves on to the next file, so an existing document
									// is kept, not uploaded and not traced.
									continue;
								case Base.ConfigBase.OverWrite.Rename:
									var renamer = Base.Renamer.Init(name);
									// Keep iterating until we find a document that does not exist
									do
									{
										var tempName = renamer.Next();
										currentNode = $"{node}{( node.EndsWith("/") || tempName.StartsWith("/") ? "" : "/" )}{tempName}";
									} while (FtpHelper.FindFtpFile(currentNode, _username, _password));
									break;
								default:
									throw new ICException(ErrorCode.ObjectExists, "File already exists", $"Document {name} already exists");
							}
						}
						FtpHelper.CreateFtpFile(sourcePath, currentNode, _username, _password);
						// Records the upload location with URI escaping applied.
						Config.SaveTrace( 0, 0, Uri.EscapeUriString(currentNode) );
						break;
					case Protocol.Ftps:
						currentNode = $"{node}{( node.EndsWith("/") || name.StartsWith("/") ? "" : "/" )}{name}";
						if (FtpHelper.FindFtpsFile(currentNode, _username, _password))
						{
							switch (rule.Overwrite)
							{
								case Base.ConfigBase.OverWrite.Existing:
									continue;
								case Base.ConfigBase.OverWrite.Rename:
									var renamer = Base.Renamer.Init(name);
									// Keep iterating until we find a document that does not exist
									do
									{
										var tempName = renamer.Next();
										currentNode = $"{node}{( node.EndsWith("/") || tempName.StartsWith("/") ? "" : "/" )}{tempName}";
									} while (FtpHelper.FindFtpsFile(currentNode, _username, _password));
									break;
								default:
									throw new ICException(ErrorCode.ObjectExists, "File already exists", $"Document {name} already exists");
							}
						}
						FtpHelper.CreateFtpsFile(sourcePath, currentNode, _username, _password);
						Config.SaveTrace( 0, 0, Uri.EscapeUriString(currentNode) );
						break;
					case Protocol.Sftp:
						// SFTP nodes built by CreateFolder begin with a slash, such as "/A", so it
						// is stripped and the helper gets the relative "A".
						if (node.StartsWith("/"))
						{
							node = node.Substring(1);
						}
						if (FtpHelper.FindSftp(node, name))
						{
							switch (rule.Overwrite)
							{
								case Base.ConfigBase.OverWrite.Existing:
									continue;
								case Base.ConfigBase.OverWrite.Rename:
									var renamer = Base.Renamer.Init(name);
									// Keep iterating until we find an object that does not exist
									string newName;
									do
									{
										newName = renamer.Next();
									} while (FtpHelper.FindSftp(node, newName));
									name = newName;
									break;
								default:
									throw new ICException(ErrorCode.ObjectExists, "File already exists", $"Document {name} already exists");
							}
						}
						// The last argument is true only when the rule's mode is Rename.
						FtpHelper.CreateSftpFile(sourcePath, node, name, rule.Overwrite == Base.ConfigBase.OverWrite.Rename);
						var sftpUri = $"sftp://{_username}@{_host}/{node}/{Uri.EscapeDataString(name)}";
						Config.SaveTrace(0, 0, sftpUri);
						break;
					default:
						throw new ArgumentOutOfRangeException();
				}
			}
		}

		#endregion Implementations
    }
}
