/*
 * Imports mail batches laid out on disk as folders of TIFF pages plus an optional header index.
 * ImportBatch reads header fields from Mail.ind or Mail.ind.xml and builds a batch id from sender
 * and subject. It creates a batch carrying these fields and the configured properties. It then
 * imports the body and attachments of every folder that holds an 'original' subfolder as child
 * documents, pairing each page file with a copy in a 'color' subfolder when one exists.
 * GetMultiBatch counts mail folders whose signal files mark them scanned but not yet in process,
 * and returns one collect id that ImportBatch maps to the whole import data path.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Zendelor.DCore.Interop;
using Zendelor.Import.Interop;
using BRAROZO.X4D.Import.Common;
using BRAROZO.X4D.Import.Configuration.Configurations;
using System.Text.RegularExpressions;
using System.Linq;

namespace BRAROZO.X4D.Import.Channels
{

  class XMailFetcherRunner: StandardRunner
  {
    private const string CNAME = "XMailFetcherImport";


    /// <summary>
    /// File and folder names expected inside a mail folder: the body page, the header index, the
    /// raw message, the subfolder that marks a mail root, and two subfolders the recursive scan
    /// never enters.
    /// </summary>
    private const string CMAILBODY = "MailBody.tif";
    private const string CINDEXFILE = "Mail.ind";
    private const string CORIGINALMESSAGE = "Mail.msg";
    private const string CORIGINALPATH = "original";
    private const string CERRORPATH = "error";
    private const string CCOLORPATH = "color";


    public bool importMailBody
    {
      // The raw configuration value is cast directly, so a value that is not a boolean makes this
      // getter throw.
      get { return (bool)Config["Import_XMail_ImportMailBody"]; }
    }

    public override SignalStateExtensions SignalExtensions
    {
      get 
      {
        // Built once from configuration and cached in pSignalExtensions, so configuration changes
        // made after the first access are not picked up.
        if (pSignalExtensions != null)
          return pSignalExtensions;

        string extScanned =   (string)Config["Import_FileExtensionScanned"];
        string extImporting = (string)Config["Import_FileExtensionImporting"];
        string extImported =  (string)Config["Import_FileExtensionImported"];
        string extError =     (string)Config["Import_FileExtensionError"];
        string jobFileName =  (string)Config["Import_Standard_JobFileName"];
        string jobExtension = (string)Config["Import_Standard_JobFileExtension"];
        pSignalExtensions = new CustomSignalStateExtensions(extScanned, extImporting, extImported, extError, jobFileName, jobExtension, null);
                
        return pSignalExtensions;
      }
    }

    public XMailFetcherRunner(Scheduler importApp, BasicConfiguration config)
            : base(importApp, config)
    {
      // The cast throws InvalidCastException unless the configuration passed in is an
      // XMailFetcherConfig.
      Config = (XMailFetcherConfig)config;
    }


    /// <summary>
    /// Gets the E-mail address (Name in brackets/name before @ and everything without '.' and other non character/number characters)
    /// </summary>
    private string parseMailAdress(string mailAddress)
    {
      Regex re = new Regex(@"(.*)<(.*)>");
      Match m = re.Match(mailAddress);
      if (m.Success)
        return m.Groups[1].Value.Trim().Replace(" ", "_");

      string[] tmp = mailAddress.Split('@');
      re = new Regex(@"[!#$%&'\*\+-/=?^`\.{|}~]");
      return re.Replace(tmp[0], "_");
    }


    /// <summary>
    /// Gets the E-mail address (Name in brackets/name before @ and everything without '.' and other non character/number characters)
    /// </summary>
    private string parseIndMailAdress(string mailAddress)
    {
      // Only the first entry of a ';'-separated list is used. If it contains a comma, the greedy
      // first group takes the text before the last comma, so 'Doe, John;x@y' gives 'Doe'. Spaces
      // and punctuation in that text become '_'. Without a comma, the part before '@' is cleaned
      // the same way.
      string[] tmp = mailAddress.Split(';');
      Regex re = new Regex(@"(.*),(.*)");
      Match m = re.Match(tmp[0]);
      re = new Regex(@"[!#$%&'\*\+-/=?^`\.{|}~]");
      if (m.Success)
        return re.Replace(m.Groups[1].Value.Trim().Replace(" ", "_"), "_");

      tmp = tmp[0].Split('@');
      re = new Regex(@"[!#$%&'\*\+-/=?^`\.{|}~]");
      return re.Replace(tmp[0], "_");
    }
 
    private void ReadSubDirs(string dir, List<string> dirList)
    {
      DirectoryInfo di = new DirectoryInfo(dir);    
      // GetDirectories with a plain name lists only direct children, so a folder counts as a mail
      // root when it directly contains a subfolder named 'original'. The folder is added before
      // any of its descendants.
      if (di.GetDirectories(CORIGINALPATH).Count() == 1)
        // Subfolder CORIGINALPATH found! This is the root of an mail-subjob
        dirList.Add(dir);
      
      foreach (string subdir in Directory.GetDirectories(dir))
      {  
        // Names are compared without extension, so the scan skips 'original', 'error' and 'color'
        // (and, for example, 'color.bak'). It still descends into every other child, including the
        // other children of a mail root.
        if (Path.GetFileNameWithoutExtension(subdir) != CORIGINALPATH &
            Path.GetFileNameWithoutExtension(subdir) != CERRORPATH &
            Path.GetFileNameWithoutExtension(subdir) != CCOLORPATH)
        {
          ReadSubDirs(subdir, dirList);
        }        
      }
    }
  
    /// <summary>
    /// Returns mail roots in depth-first pre-order, starting with the batch folder itself when that
    /// folder holds 'original'.
    /// </summary>
    private List<string> GetMailPathes(string batchPath)
    {
      List<string> dirList = new List<string>();
      ReadSubDirs(batchPath, dirList);

      return dirList;
    }


    /// <summary>
    /// Each x4D import channel must implement the import function of the channel.
    /// This function will be called once for each batch provided by the previous function GetFirstBatch, ...., GetNextBatch
    /// </summary>
    public override EIMPORTSCRIPTRESULT ImportBatch(string ID)
    {
      string batchPath = Path.Combine(ImportDataPath, ID);

      // The collect id produced by GetMultiBatch has no folder of its own: it makes the whole
      // import data path one batch, so every mail root below it lands in a single batch.
      if (ID == "...Collect...")
        batchPath = ImportDataPath;

      if (!Directory.Exists(batchPath))
        return Logging.ImportError("Batchdirectory not found: " + batchPath + ". Cancel import of batch '" + ID + "'.");

      string IndexFile = Path.Combine(batchPath, CINDEXFILE);
      string xIndexFile = IndexFile + ".xml";
      bool xml = false;
      // An XML index, when present, takes precedence over the plain Mail.ind.
      if (File.Exists(xIndexFile))
      {
        xml = true;
        IndexFile = xIndexFile;
      }
      Dictionary<string, string> commonProperties = new Dictionary<string, string>();
      // In the plain index each field is chosen by line position, not by the text before the
      // colon.
      string[] headerProperties = { "From", "To", "Cc", "Subject", "Received", "Date" };

      StreamReader idxFile = null;
      if (File.Exists(IndexFile))
        idxFile = new StreamReader(IndexFile);

      if (idxFile != null)
      {
        if (xml)
        {
          var reader = new System.Xml.XmlTextReader(idxFile);
          reader.XmlResolver = null;
          var document = new System.Xml.XmlDocument(); 
          System.Xml.XmlNode node = null;
          // Reads top-level nodes in order until the element named Root, skipping anything before
          // it. Without a Root element, no header field is set.
          while (true)
          {            
            node = document.ReadNode(reader);
            if (node == null)
            {
              break;
            }
            if (node.Name == "Root")
            {
              break;
            }
          }
          if (node != null)
          if (node.Name == "Root")
          {
            // Only the text of the first Address/MailAddress under From is taken, so with several
            // addresses just the first survives. To and Cc follow the same pattern, and Cc must
            // have child nodes.
            System.Xml.XmlNode FromNode = node.SelectSingleNode("From");
            if (FromNode != null)
            {
              FromNode = FromNode.SelectSingleNode("Address/MailAddress");
              if (FromNode != null)
                FromNode = FromNode.FirstChild;
              if (FromNode != null)
                commonProperties.Add("From", FromNode.Value);
            }

            System.Xml.XmlNode ToNode = node.SelectSingleNode("To");
            if (ToNode != null)
            {
              ToNode = ToNode.SelectSingleNode("Address/MailAddress");
              if (ToNode != null)
                ToNode = ToNode.FirstChild;
              if (ToNode != null)
                commonProperties.Add("To", ToNode.Value);
            }

            System.Xml.XmlNode CCNode = node.SelectSingleNode("Cc");
            if (CCNode != null)
            if (CCNode.ChildNodes.Count > 0)
            {
              CCNode = CCNode.SelectSingleNode("Address/MailAddress");
              if (CCNode != null)
                CCNode = CCNode.FirstChild;
              if (CCNode != null)
                commonProperties.Add("Cc", CCNode.Value);
            }

            // Subject, Received and Date take the value of their first child node; an empty
            // element leaves the field unset.
            System.Xml.XmlNode SubjectNode = node.SelectSingleNode("Subject");
            if (SubjectNode != null)
              SubjectNode = SubjectNode.FirstChild;
            if (SubjectNode != null)
              commonProperties.Add("Subject", SubjectNode.Value);

            System.Xml.XmlNode ReceivedNode = node.SelectSingleNode("Received");
            if (ReceivedNode != null)
              ReceivedNode = ReceivedNode.FirstChild;
            if (ReceivedNode != null)
              commonProperties.Add("Received", ReceivedNode.Value);

            System.Xml.XmlNode DateNode = node.SelectSingleNode("Date");
            if (DateNode != null)
              DateNode = DateNode.FirstChild;
            if (DateNode != null)
              commonProperties.Add("Date", DateNode.Value);
          }
        }
        else
        {
          int linenr = -1;
          while (!idxFile.EndOfStream)
          {
            linenr++;
            string line = idxFile.ReadLine().Trim();
            if (line.Length == 0)
              continue;

            int IDX = line.IndexOf(':');
            if (IDX < 1)
              continue;
            // A line that ends with its first colon carries no value and is skipped, so that field
            // stays absent rather than empty.
            if (!(IDX + 1 < line.Length))
              continue;
            if (linenr >= headerProperties.Length)
              continue;
            // The value is everything after the first colon, so 'Received: 10:15' keeps '10:15'.
            string value = line.Substring(IDX + 1).Trim();
            string[] tmp = line.Split(':');
            if (tmp.Length > 1)
              commonProperties.Add(headerProperties[linenr], value);
            else
              commonProperties.Add(headerProperties[linenr], "");
          }
        }
        idxFile.Close();
      }

      string batchname = "";
      bool doesnotcontainat = false;
      if (commonProperties.ContainsKey("From"))
      {
        if (commonProperties["From"].Contains('@'))
        {
          batchname = ID + "_" + parseIndMailAdress(commonProperties["From"].Split('@')[0]);
          if (commonProperties.ContainsKey("Subject"))
          {
            Regex re = new Regex(@"[^a-zA-Z0-9_-]");
            batchname += "_" + re.Replace(commonProperties["Subject"], "_");
          }
          if (batchname.Length > ImportApp.maxBatchIdLength)
            batchname = batchname.Substring(0, ImportApp.maxBatchIdLength);
        }
        else
          doesnotcontainat= true;
      }
      if (batchname.Length == 0)
        batchname = ID;

      int ClientId = Config.ClientId;
      // A client id below 1 is accepted only when the connection works on the file system;
      // otherwise the import throws.
      if (ClientId < 1)
        if (!Connection.useFileSystem)
          throw new Exception("Error Importing batch: '" + ID + "' No Client specified for XMailFetcher configuration!");
      SuperDoc Batch = null;
      Batch = Connection.ScriptImportTools.CreateBatch();
      Batch.set_UserProperty("BatchId", batchname);
      Batch.set_UserProperty("ClientId", ClientId);
      // Positive priorities are capped at 3; zero or a negative value leaves the batch default in
      // place.
      if (Priority > 0)
        Batch.Priority = System.Math.Min(3, Priority);

      if (ProcessInfo.Length > 0)
        Batch.set_UserProperty("Subset", ProcessInfo);
        
      //   Get the configured properties from the configuration, in an dictionary
      Dictionary<string, string> configColumns = 
            new Dictionary<string, string>((Dictionary<string, string>)Config.BatchProperties.Value);

      //  Merge the two set's of properties
      foreach (string key in configColumns.Keys)
        if (!commonProperties.ContainsKey(key))
          commonProperties.Add(key, configColumns[key]);

      //  Set Import Locale to current system culture;
      commonProperties.Add("ImportLocale", System.Globalization.CultureInfo.CurrentCulture.IetfLanguageTag.Split('-')[0].ToUpper());

      //  Add Info from ScanDate to the Batch
      commonProperties.Add("ScanDate", File.GetCreationTime(Path.Combine(batchPath, CINDEXFILE)).ToString("u"));

      //  Add Original Message
      string origMailFileName = Path.Combine(batchPath, CORIGINALMESSAGE);
      // The raw message is stored whole as Base64, which makes the property about a third larger
      // than the file.
      if (File.Exists(origMailFileName))
      {
        byte[] bindata = System.IO.File.ReadAllBytes(origMailFileName);
        string base64 = Convert.ToBase64String(bindata);
        commonProperties.Add("OriginalMessage", base64);
      }

      // Header-derived values win over configured ones because the merge only adds missing keys.
      // ImportLocale, ScanDate and OriginalMessage are added with Add, so a configured property
      // with one of those names throws ArgumentException before this point.
      SetSuperDocUserProperties(Batch, commonProperties);
      SetSuperDocUserProperties(Batch, unknownProperties);

      List<string> mailPathes = GetMailPathes(batchPath);

      XImportExtension.XFileImporter activeExtension = null;
      activeExtension = Scheduler.CreateImportExtension();
      activeExtension.Initialize(Globals.mController);

      activeExtension.ExtractText = false;
      // Text extraction ends up as the inverse of Import_IgnoreDocText.
      activeExtension.ExtractText = !(bool)Config["Import_IgnoreDocText"];

      //  Iterate through the eml-paths of the batch
      foreach (string pathOfMail in mailPathes)
      {
        // Add new child to batch super doc
        SuperDoc child = (SuperDoc)Batch.CreateChild();

        // Maps a generated key to each TIFF found directly in the mail folder, except the body
        // page; subfolders are not searched.
        Dictionary<string, string> collectedFiles = new Dictionary<string, string>();
        // Collect and assign pages to subdocument for each eml-path
        foreach (string fileName in Directory.GetFiles(pathOfMail, "*.tif"))
        {
          string attachmentName = Path.GetFileNameWithoutExtension(fileName).ToUpper();

          if (Path.GetFileName(fileName) != CMAILBODY)
          {
            // The key keeps only the letters A-Z of the upper-cased file name, then gets '_' plus
            // a counter. On a clash, another counter is appended to the previous key, so
            // 'report1.tif' and 'report2.tif' become 'REPORT_0' and 'REPORT_0_1'.
            Regex re = new Regex(@"[^A-Z]*");
            attachmentName = re.Replace(attachmentName, "");
            for (int i = 0; true; i++)
            {
              attachmentName += "_" + i;
              if (!collectedFiles.ContainsKey(attachmentName))
              {
                collectedFiles.Add(attachmentName, fileName);
                break;
              }
            }
          }
        }
        
        // Import body of message as first document to split task
        string bodyfile = Path.Combine(pathOfMail, CMAILBODY);
        // The body page gets its own child ahead of the attachments, and only when the
        // configuration asks for it.
        if (importMailBody)
        {
          SuperDoc subchild = (SuperDoc)child.CreateChild();
          activeExtension.ImportPages(bodyfile, XImportExtension.XFileTypes.xTIF, subchild, true);
        }

        //  Import documents as sub doc, according to focus on white/color
        foreach (string currFile in collectedFiles.Keys)
        {
          string attachmentName = currFile;

          SuperDoc subchild = (SuperDoc)child.CreateChild();

          string cfile = collectedFiles[attachmentName];
          
          string dname = Path.GetDirectoryName(cfile);
          // wfile tracks the plain version of the attachment and cfile the colour version; both
          // start as the collected file.
          string wfile = cfile;

          // Process attachments                                 
          if (doesnotcontainat)
          {
            // When From had no '@', each attachment records as DocumentSource the From value
            // joined with the attachment's file name.
            string fileName = Path.GetFileName(cfile);
            string fromPath = commonProperties["From"];
            string origFilePath = Path.Combine(fromPath, fileName);
            Dictionary<string, string> mailprop = new Dictionary<string, string>();
            mailprop.Add("DocumentSource", origFilePath);
            SetSuperDocUserProperties(subchild, mailprop);
          }
             
          // If the collected file already sits in a 'color' folder, the plain version is looked
          // for one level up. When no plain version exists there, the colour file stands for both.
          if (dname.EndsWith(Path.DirectorySeparatorChar + CCOLORPATH))
          {
            dname = dname.Substring(0, dname.Length - (CCOLORPATH.Length + 1));
            wfile = Path.Combine(dname, Path.GetFileName(cfile));
            if (!File.Exists(wfile))
              wfile = cfile;
          }
          else
          {
              // check for color-version
              string tfname = Path.GetFileName(cfile);
              // Otherwise the colour copy is looked for in the 'color' subfolder, falling back to
              // the collected file.
              string tdir = Path.Combine(dname, CCOLORPATH);
              cfile = Path.Combine(tdir, tfname);
              if (!File.Exists(cfile))
                cfile = wfile;
          }

          if (wfile == cfile)
          {
            // only true if just one version of the file exists
            activeExtension.ImportPages(cfile, XImportExtension.XFileTypes.xTIFColor, subchild, true);
          }
          else
          {
            // finally both, white and colored, should exist
            activeExtension.ImportPages(cfile, XImportExtension.XFileTypes.xTIFColorCoverPage, subchild, true);
            // The colour pages go in first as a cover page, then the plain pages follow on the
            // same child.
            activeExtension.ImportPages(wfile, XImportExtension.XFileTypes.xTIF, subchild, false);
          }
          // Each attachment child is committed as soon as its pages are in, while the batch itself
          // is committed once after all mails.
          subchild.CommitTree();          
        }
      }
      // The id is read back before CommitBatch so it can be named in the log entry or the
      // exception.
      string currentBatchID = Batch.get_UserProperty("BatchId").ToString();

      // A failed commit throws, so the import does not report IMPORT_OK for this batch.
      if (Connection.ScriptImportTools.CommitBatch())
        Logging.LogDebug("Batch: '" + currentBatchID + "' succesfully committed to WOM");
      else
        throw new Exception("Batch '" + currentBatchID + "' created but unable to send to WFC! Leaving Batch without Job!");

      if (activeExtension != null)
      {
        activeExtension.Dispose();
        activeExtension = null;
      }

      // Two collect-and-finalize rounds are run because objects released by finalizers in the
      // first round can only be reclaimed in the second.
      GC.Collect();
      GC.WaitForPendingFinalizers();
      GC.Collect();
      GC.WaitForPendingFinalizers();

      return EIMPORTSCRIPTRESULT.IMPORT_OK;
    }


    /// <summary>
    /// Deletion of a physical batch file set.
    /// </summary>
    public override EIMPORTSCRIPTRESULT DeleteBatch(string ID)
    {
      return base.DeleteBatch(ID);
    }

    protected string GetMultiBatch(int MaxMails)
    { 
      XMailFetcherConfig Config = (XMailFetcherConfig)this.Config;
      // Signal files whose last access lies more than three minutes after the current time are
      // ignored.
      int delayMinutes = 3;

      DateTime lastTime = DateTime.Now;
      lastTime = lastTime.AddMinutes(delayMinutes);
      DateTime lastTimeUTC = lastTime.ToUniversalTime();

      int countmails = 0;

      // main dir:
      string[] mainEntries = Directory.GetDirectories(ImportDataPath);
      foreach (var mainEntry in mainEntries)
      {
        string BatchID = Path.GetFileNameWithoutExtension(mainEntry);
        DirectoryInfo signalDirInfo = new DirectoryInfo(ImportSignalPath);
          
        // Signal files sit flat in ImportSignalPath and are tied to a mail folder by starting with
        // the folder name followed by a dot.
        FileInfo[] fileInfoList = signalDirInfo.GetFiles(BatchID + ".*", System.IO.SearchOption.TopDirectoryOnly);
        int contscanned = 0;
        int cntcrossed = 0;
          
        foreach (FileInfo fileInfo in fileInfoList)
        {          
          if ((fileInfo.Attributes & FileAttributes.ReadOnly) == FileAttributes.ReadOnly)
          {
            Logging.LogWarning("Cannot handle readonly signal file " + fileInfo.FullName);
            continue;
          }
          // Extensions are lower-cased before comparison, so the configured extensions must be
          // lower-case and include the leading dot that FileInfo reports.
          string ext = fileInfo.Extension.ToLower();          
          if (fileInfo.LastAccessTimeUtc > lastTimeUTC) continue;
          if (ext == SignalExtensions.extScanned) contscanned++;
          if (ext == SignalExtensions.extImported | ext == SignalExtensions.extImportError | ext == SignalExtensions.extImporting) cntcrossed++;
        }
        // A folder with any importing, imported or error signal is skipped with a warning, even
        // when it also has a scanned signal.
        if (cntcrossed > 0)
        {
          Logging.LogWarning("Cannot handle more than one signal file for one the mail" + BatchID);
          continue;
        }
        if (contscanned == 0) continue;           
          
        // Counting stops once MaxMails is reached. For example, with MaxMails 5 and folders A
        // (scanned signal), B (scanned and importing signals) and C (no signal), the count is 1
        // and the collect id is returned.
        countmails++;
        if (countmails >= MaxMails)
          break;
      }
      if (countmails == 0)
        return null;

      // The result names no folder: it is the configuration id, the separator and the collect
      // marker that ImportBatch turns into the whole import data path.
      return ConfigId + AbstractRunner.ValueSeparator + "...Collect...";
    }
    public override string GetFirstBatch()
    {
      // An empty or missing import data path is logged, and the NullError result is returned
      // instead of a batch id.
      if (ImportDataPath.Length == 0 | !System.IO.Directory.Exists(ImportDataPath))
        return (string)Logging.NullError("Invalid import data path for configuration: '" + ConfigName + "' !");

      XMailFetcherConfig Config = (XMailFetcherConfig)this.Config;

      return GetImportBatchFrom_SeparatedSignal();
    }
    public override Zendelor.Import.Interop.EIMPORTSCRIPTRESULT AddBatchesToList(BatchList BatchList)
    {
      return AddBatchesFromSignalDirectory(BatchList);
    }

  }
}
