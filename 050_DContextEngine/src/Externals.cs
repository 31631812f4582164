/*
 * Wraps a host controller object handed to Connect and exposes it to the rest of the engine
 * through static members. Connect stores the controller, picks the CAT interpreter and sets the
 * API-mode flag. Most members dereference the stored controller directly, and only a few return a
 * default when it is null. Members read the CID configuration (region templates, custom formats
 * and the "ConText" and "XConfig" custom graphs), walk the SuperDoc tree, write the
 * "VerifyComment" user property, decrypt license parameters and rebuild free text from "FFreeText"
 * byte buffers. Nested static classes group user-parameter tables, interpreter calls,
 * verify-component access and finder dispatch, all sharing the same stored controller and
 * interpreter.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;

using Microsoft.VisualBasic;

using Zendelor.DCore.Interop;
using Zendelor.DCat.Interop;
using Zendelor.DCID.Interop;
using Zendelor.DFingerprint.Interop;
using Zendelor.DRID.Interop;
using Zendelor.DRecoResult.Interop;
using Zendelor.LibDGraph2.Interop;
using Zendelor.Verify.Interop;
using ERegionType = Zendelor.DCID.Interop.ERegionType;
using ITable = Zendelor.DRID.Interop.ITable;
using IRegion = Zendelor.DRID.Interop.IRegion;

using System.Web;

using BRAROZO.X4D.CAT;
using CatFreeText = BRAROZO.X4D.CAT.FreeText.FreeText;
using CatPage = BRAROZO.X4D.CAT.FreeText.Page;
using IControl = Zendelor.Verify.Interop.IControl;


namespace DContextEngine
{
  /// <summary>
  /// All state here is static and process-wide, so one Connect call serves every caller until
  /// another Connect replaces the controller.
  /// </summary>
  internal static class Externals
  {

    /// <summary>
    /// Host controller stored by Connect and null before that. ClientName, MappingId, ClientId and
    /// XConfigGraph check for null and return "", 0, -1 or null, but most other members dereference
    /// it without checking.
    /// </summary>
    private static Controller CoreApplication = null;

    /// <summary>
    /// True when the controller has no Connector. WomDB.GetUserParameterTableLayout and
    /// GetUserParameterTableList then return empty arrays instead of querying the configuration.
    /// </summary>
    private static bool gAPIMode = false;

    /// <summary>
    /// Interpreter chosen in Connect and shared by CatInterp and every Process finder call.
    /// </summary>
    private static Interp gCatInterp = null;

    // GetLcValueName Konstanten

    private const string csSetLcValueName = "SetLcValueName";
    /// <summary>
    /// Extended-property names for the license lookup: writing csSetLcValueName selects a
    /// parameter, and reading csGetLcValue then returns that parameter's encrypted bytes, or null
    /// when it is absent.
    /// </summary>
    private const string csGetLcValue = "GetLcValue";

    // Context-Lizenzschlüssel

    private const string csLicenseKey = "ContextEngine";

    /// <summary>
    /// License parameter that switches line-item processing; it is read only when
    /// LicenseParameterExists reports it.
    /// </summary>
    private const string csLicenseKeyLineItems = "SPAPLineItems";

    /// <summary>
    /// Stays false until ResetLicense decrypts "1" for csLicenseKey; CheckForValidLicense throws
    /// while it is false.
    /// </summary>
    private static bool m_bValidLicense = false;
    /// <summary>
    /// Starts true and keeps that value unless ResetLicense finds the line-item parameter present
    /// and decrypts something other than "1".
    /// </summary>
    private static bool m_bValidLicenseLineItems = true;

        /// <summary>
        /// Lizenz zur Verarbeitung von Positionen vorhanden?
        /// </summary>
    internal static bool LicensedLineItems
    {
      get { return m_bValidLicenseLineItems; }
    }



    /// <summary>
    /// Returns Environment.MachineName. The catch rethrows the original exception unchanged, so
    /// callers see the same failure. GetLicenseParameterValue uses the result in its decryption
    /// key.
    /// </summary>
    private static string GetComputerNameEx()
    {
      try
      {
        // Get the name of the local computer.
        return Environment.MachineName;
      }
      catch (Exception E) 
      {
        string s = E.StackTrace;
        throw;
      }
    }

    
    internal static string ClientName
    {
      get
      {
        if (CoreApplication == null) return "";

        if (CoreApplication.Config == null)  return "";

        return CoreApplication.Config.ClientName;
      }
    }


    /// <summary>
    /// The cast and CatDB4Context.Init both run before the null check. With a null AppObject the
    /// method then returns, leaving the API flag and interpreter as they were.
    /// </summary>
    internal static void Connect(object AppObject)
    {
      CoreApplication = (Controller)AppObject;
      Finders.CatDB4Context.Init((Zendelor.DCore.Interop.Controller)CoreApplication);


      if (AppObject == null) return;


      // No Connector on the controller is treated as API mode, which later makes WomDB table
      // listings return empty arrays.
      gAPIMode = (CoreApplication.Connector == null);

      
      // Without Utilities, the interpreter is taken from CatDB4Context; reading its gCatInterp
      // forces that one-time creation here.
      if (CoreApplication.Utilities == null)
      {
        // Interpreter muss aus CID besorgt werden, macht das aber nur beim ersten Zugriff, das
        // wird hier einmalig erzwungen

        gCatInterp = Finders.CatDB4Context.gCatInterp;
      }
      else
      {
        gCatInterp = CoreApplication.Utilities.CATInterpreter;
      }

      // Guarantees that after a successful Connect, CatInterp and Process always have an
      // interpreter. Otherwise Connect fails before returning.
      if (gCatInterp == null) throw new ApplicationException("Error initializing CAT-Interpreter");
    }


    /// <summary>
    /// Instance id from the configuration, or 0 when there is no controller or configuration.
    /// </summary>
    public static int MappingId
    {
        get
        {
            if (CoreApplication == null) return 0;

            if (CoreApplication.Config == null) return 0;

            return CoreApplication.Config.InstanceId;
        }
    }

    internal static bool APIMode
    {
      get { return gAPIMode; }
      set { gAPIMode = value; }
    }


    internal static string ComponentRole
    {
      get { return CoreApplication.ComponentRole; }
    }

    internal static SuperDoc BatchSuperdoc
    {
      get { return CoreApplication.CurrentJob.SuperDoc; }
    }

    internal static bool CIDRegionExists(string Name)
    {
      return (CoreApplication.Config.CID.RegionTemplates.get_ItemExists(Name));

    }

    /// <summary>
    /// False both when no template of that name exists and when the lookup yields null; otherwise
    /// the template's IsTableColumn flag decides.
    /// </summary>
    internal static bool IsTableRegion(string RegionName)
    {
      if (!CIDRegionExists(RegionName)) return false;

      IRegionTemplate RtRead = CoreApplication.Config.CID.RegionTemplates.get_Item(RegionName);

      if (RtRead == null) return false;

      return RtRead.IsTableColumn;
    }


    internal static IRegionTemplate CIDRegionTemplate(string Name)
    {
      return CoreApplication.Config.CID.RegionTemplates.get_Item(Name);
    }

    /// <summary>
    /// Looks up the "Config" node under the "ConText" custom graph. An empty or null Name returns
    /// that node itself, a missing Config node returns null, and any other name returns the
    /// matching descendant of Config.
    /// </summary>
    internal static DNode CIDContextConfig(string Name)
    {
      DGraph g = CoreApplication.Config.CID.BaseConfiguration.get_CustomNode("ConText");

      DNode Node = g.GetDescendant("Config");

      if (Node == null) return Node;
      if (string.IsNullOrEmpty(Name)) return Node;

      return Node.GetDescendant(Name);
    }
    
    /// <summary>
    /// An empty Prefix falls back to the global classifier prefix, and a null global becomes "".
    /// Without controller, configuration or CID the prefix itself comes back. Otherwise the first
    /// "ConText" entry whose Name starts with the prefix supplies its Classifiers/Classifier/Name
    /// value. No graph or no match returns null. Because every string starts with "", an empty
    /// prefix matches the first entry.
    /// </summary>
    internal static string GetClassifierFromPrefix(string Prefix)
    {
      if (string.IsNullOrEmpty(Prefix)) Prefix = ContextGlobals.gClassifierPrefix;
      if (Prefix == null) Prefix = "";

      if (CoreApplication == null) return Prefix;
      if (CoreApplication.Config == null) return Prefix;
      if (CoreApplication.Config.CID == null) return Prefix;

      DGraph g = CoreApplication.Config.CID.BaseConfiguration.get_CustomNode("ConText");

      if (g == null) return null;

      DNode Node = g.Root;

      foreach (DNode Child in Node.GetDescendants("ConText"))
      {
        if (Child.GetDescendant("Name").Value.ToString().StartsWith(Prefix) == false) continue;

        DNode nd = Child.GetDescendant("Classifiers/Classifier/Name");
        

        string Result = nd.Value.ToString();

        return Result;
      }

      return null;
    }


    /// <summary>
    /// Navigates DBLayout/Tables/&lt;Table&gt; in the "ConText" graph and returns the first
    /// CONJUNCTIONS/ITEM whose NAME attribute equals Name exactly, or null.
    /// </summary>
    internal static DNode GetConjuctionFromCID(string Table, string Name)
    {
      DGraph g = CoreApplication.Config.CID.BaseConfiguration.get_CustomNode("ConText");

      DNode Node = g.GetDescendant("DBLayout/Tables");

      DNode n = Node.GetDescendant(Table);

      DNodeCollection Conjuctions = n.GetDescendants("CONJUNCTIONS/ITEM");

      foreach (DNode c in Conjuctions) 
        if (c.get_Attribute("NAME") == Name) return c;

      return null;
    }

    /// <summary>
    /// Returns "" when no custom format of that name exists, otherwise the format's regular
    /// expression.
    /// </summary>
    internal static string CIDRegExp(string Name)
    {
      bool bExists = CoreApplication.Config.CID.BaseConfiguration.Formats.Custom.get_ItemExists(Name);

      if (bExists == false) return "";

      IStringFormat SFn = CoreApplication.Config.CID.BaseConfiguration.Formats.Custom.get_Item(Name);

      return SFn.RegularExpression;
    }


    /// <summary>
    /// Reads the column list of a region template from a graph snapshot of CID. It returns null
    /// when no REGTPL carries the NAME, and otherwise the values of REGTPLPAR/COLUMNS children in
    /// document order.
    /// </summary>
    internal static System.Collections.Generic.List<string> CIDTableColumns(string Name)
    {
      DGraph cidGraph = null;

      // Zugriff auf die Graphversion von CID in allen unseren Komponenten immer als Try..Catch protected loop mit bis zu 10 Zugriffen versuchen, 
      // weil das parallel zu ca. 2 % aller Fehler in der Komponente 'retry' führt.
      // (Meldung : leerer Stream/Invalid Format)

      for (int i = 0; i < 10; i ++)    
      {
        try
        {
          cidGraph = CoreApplication.Config.CID.SaveToGraph();
        }
        catch
        {
          if (i == 9) throw;  // nach 10 Versuchen gehts nicht, dann soll Fehler geworfen werden
          continue; 
        }

        break;    // wenn es klappt, dann loop verlassen
      }
 
      // The loop only ends by success or by rethrowing on the tenth failure, so cidGraph is set
      // when this line runs.
      DNode NdRoot = cidGraph.Root;
      DNode NdRegions = NdRoot.GetDescendant("REGIONTEMPLATES");
      DNode NdRegion = null;

      // Attribute comparison is exact and case-sensitive; the first matching template wins.
      foreach (DNode n in NdRegions.GetDescendants("REGTPL"))
      {
        if (n.get_Attribute("NAME") != Name) continue;

        NdRegion = n;
        break;
      }

      if (NdRegion == null) return null;

      DNode NdCols = NdRegion.GetDescendant("REGTPLPAR").GetDescendant("COLUMNS");

      List<string> sColumns = new List<string>();

      foreach (DNode Col in NdCols.Children) 
      {
        sColumns.Add(Col.Value.ToString());
      }

      return sColumns;
    }


    /// <summary>
    /// Depth-first search of any depth; the first match in pre-order (parent before children,
    /// children in list order) is returned, or null.
    /// </summary>
    private static SuperDoc FindSdFromRoot(SuperDoc Root, string SuperDocId)
    {
      if (Root.Id == SuperDocId) return Root;

      if (Root.Children != null)
      {
        foreach (SuperDoc SD in Root.Children)
        {
          SuperDoc SD_Child = FindSdFromRoot(SD, SuperDocId);

          if (SD_Child != null) return SD_Child;
        }
      }

      return null;
    }


    /// <summary>
    /// Unlike FindSdFromRoot, this checks only the root and three levels below it (children,
    /// grandchildren, great-grandchildren). An id deeper than that returns null.
    /// </summary>
    private static SuperDoc FindSdFromBatch(SuperDoc Root, string SuperDocId)
    {
      if (Root.Id == SuperDocId) 
      {
          return Root;
      }

      if (Root.Children != null)
      {

        for (int ChildNo = 0; ChildNo < Root.Children.Count; ChildNo++)
        {
          SuperDoc SD_Child = Root.Children[ChildNo];

          if (SD_Child.Id == SuperDocId)
          {
            return SD_Child;
          }

          if (SD_Child.Children != null)
          {
            for (int ChildNo1 = 0; ChildNo1 < SD_Child.Children.Count; ChildNo1++)
            {
              SuperDoc SD_Child1 = SD_Child.Children[ChildNo1];

              if (SD_Child1.Id == SuperDocId)
              {
                return SD_Child1;
              }

              if (SD_Child1.Children != null)
              {
                for (int ChildNo2 = 0; ChildNo2 < SD_Child1.Children.Count; ChildNo2++)
                {
                  SuperDoc SD_Child2 = SD_Child1.Children[ChildNo2];

                  if (SD_Child2.Id == SuperDocId)
                  {
                    return SD_Child2;
                  }
                }
              }
            }
          }
        }
      }

      return null;
    }

    /// <summary>
    /// First asks the controller directly via GetSuperDoc(1, Id, false). Any exception is logged
    /// and replaced by a search of the current job's SuperDoc tree through FindSdFromBatch. Null
    /// results from no controller, no job, no job SuperDoc or no match.
    /// </summary>
    internal static SuperDoc GetDocSuperDocFromId(string Id)
    {
      SuperDoc SD = null;

      if (CoreApplication == null) return SD;

      // Direkt versuchen, SD aus DCore zu holen
      try
      {
        SD = CoreApplication.GetSuperDoc(1, Id, false);
        return SD;
      }
      catch (Exception Ex)
      {
        string s = Ex.Message;
        Logger.Log("Cannot get Superdocc " + Id + " dirctly from DCore, trying workaround!");
      }

      //
      // geht nicht direkt, also Workaround...
      // 
      Job BatchJob = CoreApplication.CurrentJob;

      if (BatchJob == null)
      {
        Logger.Log("Workaround failed because no Job is available.");

        return null;
      }


      SuperDoc BatchSD = BatchJob.SuperDoc;

      if (BatchSD == null)
      {
        Logger.Log("Workaround failed because current Job has no SuperDoc.");

        return null;
      }

      Logger.Log("Trying " + BatchSD.Id + " as root batch SuperDoc for searching " + Id);

      SD = FindSdFromBatch(BatchSD, Id);

      return SD;
    }


    /// <summary>
    /// Starts at the current job's SuperDoc and climbs to the first ancestor with Level of 1 or
    /// more. At level 3 the first locked grandchild is returned. Otherwise it descends first
    /// children until Level is at most 1. For example, a level 0 page climbs to its level 1 parent,
    /// which is returned, and a level 2 start descends to its first level 1 child.
    /// </summary>
    internal static SuperDoc GetAnyDocSuperDoc()
    {
      if (CoreApplication.CurrentJob == null) return null;

      SuperDoc sd = CoreApplication.CurrentJob.SuperDoc;

      while (sd != null) if (sd.Level < 1) sd = sd.Parent; else break;


      // In the level 3 case the search looks exactly two levels down and picks the first
      // grandchild with Locked set, scanning children and grandchildren in list order.
      if (sd.Level == 3)
      {
        for (int i = 0; i < sd.Children.Count; i ++)
        {
          SuperDoc ShSd = sd.Children[i];


          for (int j = 0; j < ShSd.Children.Count; j ++)
          {
            SuperDoc r = ShSd.Children[j];

            if (r.Locked) return r;

          }
        }
      }

      while (sd != null) 
        if (sd.Level > 1)   // Bis zu Level 2 nach unten gehen, weil es auch schon in der Validierung gewesen sein kann
        {
          if (sd.Children.Count > 0) sd = sd.Children[0];
          else break;
        }
        else break;
      return sd;
    }

    /// <summary>
    /// Client id from the configuration, or -1 when there is no controller or configuration.
    /// </summary>
    internal static int ClientId
    {
      get 
      {
        if (CoreApplication == null) return -1;
        if (CoreApplication.Config == null) return -1;

        return CoreApplication.Config.ClientId; 
      }

    }



    /// <summary>
    /// Starts from the shared CatFreeText.RejectSymbol. When CID exists it takes the CID global
    /// reject character and writes it back to RejectSymbol, so reading this property also updates
    /// the symbol all free-text objects use.
    /// </summary>
    internal static string RejectChar
    {
      get
      {
        string Result = CatFreeText.RejectSymbol;

        if (CoreApplication.Config.CID == null) return Result;

        Result = CoreApplication.Config.CID.BaseConfiguration.GlobalParameter.RejectChar;
        
        CatFreeText.RejectSymbol = Result;

        return Result;
      }
    }


    internal static IMasterDataTables MasterDataTables
    {
      get
      {
        return CoreApplication.Config.CID.BaseConfiguration.DBLayout.MasterDataTables;
      }
    }


    internal static IDocuments CIDDocuments
    {
      get
      {
        return CoreApplication.Config.CID.Documents;
      }
    }

    internal static bool SupportsFeature(ECoreFeature Feature)
    {
      return (CoreApplication.Config.SupportsFeature(Feature));
    }

    internal static bool DocPropertyExists(int DocLevel, string Name)
    {
      return CoreApplication.Config.DocPropertyExists(DocLevel, Name);
    }

    /// <summary>
    /// Returns null on any missing link from controller through configuration and CID to the
    /// "XConfig" custom node.
    /// </summary>
    private static DGraph XConfigGraph
    {
      get
      {
        if (CoreApplication == null) return null;

        Config Cfg = CoreApplication.Config;

        if (Cfg == null) return null;

        CID Cid = Cfg.CID;

        if (Cid == null) return null;

        return Cid.BaseConfiguration.get_CustomNode("XConfig");

      }

    }

    /// <summary>
    /// Rows of the XConfig key/value table, each expected to have KEY and VALUE descendants.
    /// </summary>
    private static DNodeCollection XConfigs
    {
      get    
      {  
        return XConfigGraph.Root.GetDescendant("ROWS").GetDescendants("ROW");
      }
    }

      /// <summary>
      /// gibt Client-Parameter zurück.
      /// </summary>
    internal static string GetClientParameter(string ParamName)
    {
        if (CoreApplication == null) return null;

          return (string)CoreApplication.Config.GetClientParameter(ClientId, ParamName);
    }


    /// <summary>
    /// Case-insensitive exact key match done by upper-casing both sides. The first matching row
    /// decides, returning null when it has no VALUE node; no matching row also gives null.
    /// </summary>
    internal static string XConfigValue(string Node)
    {
      Node = Node.ToUpper();

      foreach (DNode n in XConfigs)
      {
        DNode nKey = n.GetDescendant("KEY");
  

        if (nKey.Value.ToString().ToUpper() == Node)
        {

          DNode nVal = n.GetDescendant("VALUE");

          if (nVal == null) return null;

          return nVal.Value.ToString();
        }
      }

      return null;
    }


    /// <summary>
    /// Collects every XConfig row whose key contains Node, case-insensitively. The dictionary key
    /// is the rest of the row key after Node.Length characters, trimmed of whitespace and colons.
    /// For example, Node "mail" and key "MAIL: Host" give "Host". Rows without a VALUE node or
    /// value are skipped.
    /// </summary>
    internal static Dictionary<string, string> XConfigList(string Node)
    {
      Node = Node.ToUpper();

      Dictionary<string, string> Ht = new Dictionary<string, string>();

      foreach (DNode n in XConfigs)
      {
        DNode nKey = n.GetDescendant("KEY");


        if (nKey.Value.ToString().ToUpper().Contains(Node))
        {

          DNode nVal = n.GetDescendant("VALUE");

          if (nVal == null) continue;
          if (nVal.Value == null) continue;

          string s = nKey.Value.ToString().Substring(Node.Length).Trim().Trim(':');

          // Dictionary.Add throws ArgumentException when two rows trim to the same key.
          Ht.Add(s, nVal.Value.ToString());

        }
      }

      return Ht;

    }



    /// <summary>
    /// This and the following helpers up to TimerTickDiff pass straight through to the controller's
    /// Utilities object with no null handling of their own.
    /// </summary>
    internal static int CheckRegionBuiltins(ERegionType RegionType, string Value)
    {
      return CoreApplication.Utilities.CheckRegionBuiltins(RegionType, Value);
    }

    internal static string FormatField(ERegionType RegionType, string Value, EFormatFieldFlag FormatOptions, object Options)
    {
      return (CoreApplication.Utilities.FormatField(RegionType, Value, FormatOptions, Options));
    }


    internal static string AmountFromVariant(decimal Value)
    {
      return CoreApplication.Utilities.AmountFromVariant(Value);
    }


    internal static string DecimalFromVariant(double Value, ref int Precision)
    {
      return CoreApplication.Utilities.DecimalFromVariant(Value, ref Precision);
    }

    internal static object VariantFromDate(string Datum)
    {
      return CoreApplication.Utilities.VariantFromDate(Datum);
    }

    internal static object VariantFromAmount(string Amount)
    {
      return CoreApplication.Utilities.VariantFromAmount(Amount);
    }


    internal static int GetTimerTick()
    {
      return CoreApplication.Utilities.GetTimerTick();
    }

    internal static int TimerTickDiff(int T1, int T2)
    {
      return CoreApplication.Utilities.TimerTickDiff(T1, T2);
    }

    /// <summary>
    /// Reads through the controller's Connector, whereas GetExtendedProperty and
    /// SetExtendedProperty below go to the controller itself.
    /// </summary>
    internal static object ExtendedProperty(string Name)
    {
      return CoreApplication.Connector.get_ExtendedProperty(Name);
    }

    internal static object GetExtendedProperty(string Name)
    {
      return (CoreApplication.get_ExtendedProperty(Name));
    }

    internal static void SetExtendedProperty(string Name, object Value)
    {
      CoreApplication.set_ExtendedProperty(Name, Value);
    }


    internal static void LogMessage(ELogMsgSource Source, ELogMsgCategory Category, string PackageName, 
      string FunctionName, string MessageText, SuperDoc Superdoc)
    {
      CoreApplication.LogMessage(Source, Category, PackageName, FunctionName, MessageText, Superdoc);
    }

    /// <summary>
    /// Logs an info entry from the "Context" package with the build string from Context.Build as
    /// its message text.
    /// </summary>
    internal static void LogMessage(string FunctionName)
    {
      LogMessage(ELogMsgSource.MS_COMPONENT, ELogMsgCategory.LOGCAT_INFO, "Context", FunctionName, Context.Build, null);
    }

    /// <summary>
    /// Frame 0 is LogCaller itself, so frame 1 is the method that called it. Its declaring type's
    /// full name plus method name is logged as the function name.
    /// </summary>
    internal static void LogCaller()
    {
      StackTrace t = new StackTrace();

      var c = t.GetFrame(1).GetMethod();

      string Name = c.ReflectedType.FullName;

      Name = Name + "." + c.Name;

      LogMessage(Name);
    }


    /// <summary>
    /// Splits VerifyComment at '\r', strips '\n' from each piece, drops pieces containing SubString
    /// and rejoins the rest with CRLF. For example, "a\r\nb x\r\nc" with "x" becomes "a\r\nc".
    /// Without a current SuperDoc or with an empty comment nothing changes.
    /// </summary>
    internal static void RemoveVerifyCommentLine(string SubString)
    {
      if (ContextEnvironment.SuperDoc == null) return;

      string Val = (string)ContextEnvironment.SuperDoc.get_UserProperty("VerifyComment");

      if (Val == null) return;
      if (Val.Length == 0) return;

      string[] s = Val.Split('\r');

      string NewVal = "";

      foreach (string t in s)
      {
        string r = t.Trim('\n');
        if (r.Contains(SubString)) continue;
        NewVal += "\r\n" + r;
      }

      // Removes the CRLF added before the first kept line and any surrounding whitespace.
      NewVal = NewVal.Trim('\r').Trim('\n').Trim();

      ContextEnvironment.SuperDoc.set_UserProperty("VerifyComment", NewVal);
    }

    /// <summary>
    /// Appends Message as a new line of the VerifyComment user property and logs it as a rejection.
    /// It returns ReturnValue so a caller can log and return in one statement; without a current
    /// SuperDoc it returns false and writes nothing.
    /// </summary>
    internal static bool VerifyDocLog(string Message, bool ReturnValue)
    {

            // UPROP Verify Comment mit Logmeldung füllen,
      if (ContextEnvironment.SuperDoc == null) return false; 

      string Val = (string)ContextEnvironment.SuperDoc.get_UserProperty("VerifyComment");

      if (Val == null) Val = "";

      if (Val.Length != 0) Val += "\r\n";

      Val += Message;

      ContextEnvironment.SuperDoc.set_UserProperty("VerifyComment", Val);


      string CallerName = "";

      // Environment.StackTrace lists the runtime's own frames first and then this method, so after
      // splitting at '\r' the fourth line is the caller's frame. The first seven characters, the
      // line break and the "at" prefix, are cut off.
      string[] r = Environment.StackTrace.Split('\r');

      CallerName = r[3].Substring(7);

    
      // Auch KeyValueEntry für Highres Log ausgeben

      LogMessage(ELogMsgSource.MS_COMPONENT, ELogMsgCategory.LOGCAT_REJECTION, "Context",
        CallerName, Message, null);



      return (ReturnValue);

    }


    /// <summary>
    /// The returned matcher is initialised with the stored controller before use.
    /// </summary>
    internal static FingerprintMatch CreateFingerPrintMatch()
    {
      FingerprintMatch FPM = new FingerprintMatchClass();
      FPM.Initialise(CoreApplication);
      return FPM;
    }

    internal static bool CreateDocResult(RID Result, string DocType)
    {
      return (CoreApplication.DocHandler.CreateDocResult(Result, DocType));
    }

    internal static bool BuildDocumentResult(RID Result)
    {
      return CoreApplication.DocHandler.BuildDocumentResult(Result);

    }
    


    /// <summary>
    /// Same walk as GetClassifierFromPrefix but with an exact name match and an explicit [0] index
    /// in the classifier path. Returns null when no ConText entry has that name.
    /// </summary>
    internal static string FindContextnodeDescendant(string sSettingName) {

      IBaseConfiguration BC = CoreApplication.Config.CID.BaseConfiguration;

      DGraph Root = BC.get_CustomNode("ConText");

      foreach (DNode child in Root.GetDescendants("ConText")) {
        if (child.GetDescendant("Name").GetValueString() == sSettingName) {

          DNode node = child.GetDescendant("Classifiers/Classifier[0]/Name");
          return node.GetValueString();
        }
      }

      return null;
    }


    /// <summary>
    /// Selecting the parameter and then reading csGetLcValue must happen in this order; a non-null
    /// byte array means the parameter exists.
    /// </summary>
    internal static bool LicenseParameterExists(string ParamName)
    {
      Externals.SetExtendedProperty(csSetLcValueName, ParamName);

      byte[] bytFingerprint = (byte[])Externals.GetExtendedProperty(csGetLcValue);

      return (bytFingerprint != null);
   }

    /// <summary>
    /// Returns the decrypted license value, "1" when decryption yields an empty string, and "" when
    /// the parameter is missing or any step throws.
    /// </summary>
    internal static string GetLicenseParameterValue(string ParamName)
    {
      //
      // License Examination
      // 

      try
      {

        SetExtendedProperty(csSetLcValueName, ParamName);
      

        byte[] bytFingerprint = (byte[])GetExtendedProperty(csGetLcValue);

        if (bytFingerprint != null && bytFingerprint.GetType() == typeof(System.Byte[]))
        {
          string strKey;
          // The decryption key is the connection handle's digits followed by the lower-cased
          // machine name, reversed as a whole. For example, handle 42 on "HOST" gives "42host" and
          // then "tsoh24".
          int connHandle = (int)GetExtendedProperty("ConnectionHandle");

          strKey = connHandle.ToString();

          string strComputerName = GetComputerNameEx();

          strKey = Strings.StrReverse(strKey + strComputerName.ToLower());

          string strReturn = modRC4.Decrypt(strKey, bytFingerprint);


          if (strReturn.Length == 0) return "1";

          
          // Both offsets fall in 7..13 and depend on the handle. For example, handle 10 gives
          // start 10%7+7 = 10 and length 14%7+7 = 7, so a 30-character decrypted string yields
          // Substring(10, 13), dropping 10 leading and 7 trailing characters.
          int start = connHandle % 7 + 7;
          int length = ((connHandle + 4) % 7 + 7);
          
          return strReturn.Substring(start, strReturn.Length - length - start);
        }
        else
        {
          return "";
        }
      }
      catch (Exception E)
      {
        return "";
      }
    }

      /// <summary>
      /// Lizenzparameter aus CoreApplication dekodieren
      /// </summary>
    internal static int GetLicenseParameterAsInt(string ParamName)
    {
      // Empty or missing values become 0. Convert.ToInt32 throws FormatException on a non-numeric
      // value.
      string s = GetLicenseParameterValue(ParamName);
      if (string.IsNullOrEmpty(s)) return 0;

      return Convert.ToInt32(s);
    }


    internal static void CheckForValidLicense()
    {
      if (!m_bValidLicense)
      {
        throw new ApplicationException("No license " + csLicenseKey + " found");
      }
    }


    /// <summary>
    /// The main flag is recomputed on every call. The line-item flag is overwritten only when its
    /// parameter exists, so otherwise it keeps its previous value. FieldWeights.Reset runs after
    /// both flags are set.
    /// </summary>
    internal static void ResetLicense()
    {
      
      m_bValidLicense = GetLicenseParameterValue(Externals.csLicenseKey) == "1";
      
      if (LicenseParameterExists(csLicenseKeyLineItems)) m_bValidLicenseLineItems = GetLicenseParameterValue(csLicenseKeyLineItems) == "1";

      FieldWeights.Reset();

    }


    internal static void ClearGCDummy()
    {
    }

    internal static void ClearGC()
    {
    }
    
    /// <summary>
    /// Forces a collection of the given generation and waits for finalizers on a separate
    /// foreground thread. This thread spins on a stopwatch and aborts the waiter once more than 10
    /// seconds have passed.
    /// </summary>
    private static void ClearGC(int Generation)
    {
      GC.Collect(Generation, GCCollectionMode.Forced);

      System.Threading.Thread th = new System.Threading.Thread(new System.Threading.ThreadStart(GC.WaitForPendingFinalizers));
      th.IsBackground = false;
      th.Name = "WaitingForGCThread";
      th.Priority = System.Threading.ThreadPriority.Highest;
      th.Start();

      Stopwatch stopw = new Stopwatch();
      bool retVal = false;
      double lastValue = 0;
      stopw.Start();
      while (th.IsAlive)
      {
        lastValue = stopw.Elapsed.TotalSeconds;
        if (lastValue > 10)
        {
          retVal = true;
          break;
        }
      }

      if (retVal) th.Abort();
    }

    internal static class SF2
    {
      internal static void Reset()
      {
      }
    }



    /// <summary>
    /// Rebuilds free text for a SuperDoc from the "FFreeText" byte buffers stored as user
    /// properties on page-level SuperDocs.
    /// </summary>
    internal class FreeText
    {
      /// <summary>
      /// Returns null for a null SuperDoc or when no level 0 "FFreeText" property is defined. Above
      /// page level it recursively concatenates each child's pages in child order by serialising
      /// and appending binary buffers. At page level it reads the page's own buffer.
      /// </summary>
      private static Pages GetFreetextPagesFromSD(SuperDoc SD)
      {
        if (SD == null) return null;

        if (DocPropertyExists(0, "FFreeText") == false) return null;

        Pages P = new PagesClass();

        if (SD.Level > 0)
        {
          for (int i = 0; i < SD.Children.Count; i++)
          {
            Pages SubPages = GetFreetextPagesFromSD(SD.Children[i]);

            if (SubPages == null) continue;

            byte[] Buffer;
            Buffer = SubPages.WriteBinaryBuffer();

            P.AppendBinaryBuffer(ref Buffer);
          }

          return P;
        }
        else
        {
          byte[] Buffer = (byte[])SD.get_UserProperty("FFreeText");

          // A page without a stored buffer gets a fixed built-in buffer, so every page still
          // contributes a Pages object.
          if (Buffer == null)
            Buffer =
            new byte[]{
                120,156,227,22,103,100,172,8,51,17,98,98,96,96,96,6,98,78,32,78,78,44,177,178,114,43,173,98,
                96,4,114,64,152,3,136,93,82,211,18,75,115,74,24,118,112,51,48,44,224,103,96,208,97,132,96,6,
                168,26,24,96,100,192,20,3,233,145,131,138,193,197,65,54,114,35,217,14,2,92,48,219,93,18,75,
                18,225,170,64,128,23,201,88,16,150,128,210,108,72,106,128,182,48,4,37,150,251,100,230,165,58,
                149,166,49,176,67,213,175,43,176,65,114,11,220,1,0,128,36,19,132 };


          P.ReadBinaryBuffer(ref Buffer);

          return P;
        }
      }
      /// <summary>
      /// Converts through Pages: all page buffers are gathered, serialised once and read into a new
      /// CatFreeText.
      /// </summary>
      internal static CatFreeText FromSDOld(SuperDoc SD)
      {
        if (SD == null) return null;

        
        CatFreeText Result = new CatFreeText();

        Pages P = GetFreetextPagesFromSD(SD);

        if (P == null) return null;
        if (Result == null) return null;

        Result.ReadFromBuffer(P.WriteBinaryBuffer());

        return Result;
      }

      /// <summary>
      /// Chooses which recognition result the free text exposes. When every page has an alias equal
      /// to Alias or starting with it, that alias is selected. Otherwise the classifier found for
      /// the prefix is used when it is among RecoNames, then a partly matching alias, then the
      /// first reco name. Text without reco names is returned unchanged.
      /// </summary>
      private static CatFreeText FreeTextWithAlias(CatFreeText Ft, string Alias)
      {
        if (Ft == null) return null;
        if (Ft.RecoNames.Count == 0) return Ft;

        // Alias vorhanden?

        if (Alias == null) Alias = "";

        bool bAllPagesAliased = true;
        bool bOneOfPageAliased = false;    // mindestens eine Seite des FT mit Alias

        string ca = Alias;




        // The page loop stops at the first page without a matching alias, so bOneOfPageAliased
        // only reflects pages up to that one. With Alias "" any page carrying at least one alias
        // counts, because every string starts with "".
        foreach (CatPage P in Ft.Pages)
        {
          bool bOnePageAliased = false;

          foreach (string s in Ft.RecoNames)
          {
            ReadOnlyCollection<string> Als = P.GetRecoAliases(s);

            List<string> aliases = new List<string>(Als);

            int bla;

            // An exact match marks the page but leaves ca unchanged. Only a prefix match below
            // stores the found alias, so ca holds the last prefix match seen on any page.
            bla = aliases.IndexOf(Alias);

            if (bla > -1)
            {
              bOnePageAliased = true;
              break;
            }

            foreach (string f in aliases)
              if (f.StartsWith(Alias))
              {
                ca = f;
                bOnePageAliased = true;
                break;
              }

            if (bOnePageAliased)
            {
              break;
            }
          }

          bOneOfPageAliased |= bOnePageAliased;

          if (bOnePageAliased == false)
          {
            bAllPagesAliased = false;
            break;
          }

        }


        if (bAllPagesAliased)
        {
          // Assigns only when the value differs, so an already matching selection is not set
          // again.
          if (Ft.CurrentRecoAlias != ca) Ft.CurrentRecoAlias = ca;
          return Ft;
        }

        // sonst Check, ob der Classifier in RecoNames enthalten ist, 
        // das wird meistens so sein.

        string cn = Externals.GetClassifierFromPrefix(Alias);

        if (Ft.RecoNames.Contains(cn))
        {
          if (Ft.CurrentRecoName != cn) Ft.CurrentRecoName = cn;
          return Ft;
        }

        if (bOneOfPageAliased)
        {
          if (Ft.CurrentRecoAlias != ca) Ft.CurrentRecoAlias = ca;
          return Ft;
        }

        // Sonst ersten nehmen.

        if (Ft.CurrentRecoName != Ft.RecoNames[0]) Ft.CurrentRecoName = Ft.RecoNames[0];
        return Ft;
      }


  


      /// <summary>
      /// Only a local SuperDoc that is not in edit state has its stored buffer read. Any other kind
      /// or state, or a missing property, falls back to the built-in buffer.
      /// </summary>
      private static CatFreeText FromPageSD(SuperDoc PageSD)
      {
        byte[] Buffer = null;

        if (PageSD.Kind == EDocKind.DOC_Local)
        {
          // Wenn das Superdoc gerade bearbeitet wird, nicht aus der UserProp lesen
          // (dort sind noch uralte Daten eingetragen)

          if (PageSD.State != EDocState.DOC_Edit)
            Buffer = (byte[])PageSD.get_UserProperty("FFreeText");
        }
        if (Buffer == null)
          Buffer =
            new byte[]{
                120,156,227,22,103,100,172,8,51,17,98,98,96,96,96,6,98,78,32,78,78,44,177,178,114,43,173,98,
                96,4,114,64,152,3,136,93,82,211,18,75,115,74,24,118,112,51,48,44,224,103,96,208,97,132,96,6,
                168,26,24,96,100,192,20,3,233,145,131,138,193,197,65,54,114,35,217,14,2,92,48,219,93,18,75,
                18,225,170,64,128,23,201,88,16,150,128,210,108,72,106,128,182,48,4,37,150,251,100,230,165,58,
                149,166,49,176,67,213,175,43,176,65,114,11,220,1,0,128,36,19,132 };

        CatFreeText Result = new CatFreeText();

        Result.ReadFromBuffer(Buffer);
        return Result;
      }



      /// <summary>
      /// A page (level 0) is read directly and anything above level 1 yields null. At level 1 the
      /// first page of each child's free text is appended at the end in child order.
      /// </summary>
      internal static CatFreeText FromSD(SuperDoc SD)
      {
        if (SD.Level == 0) return FromPageSD(SD);
        if (SD.Level > 1) return null;


        CatFreeText Ft = new CatFreeText();


        foreach (SuperDoc Sd in SD.Children)
        {
          CatFreeText Pg = FromPageSD(Sd);

          Ft.CopyPage(Pg.Pages[0], Ft.Pages.Count);
        }

        return Ft;
      }


      /// <summary>
      /// Same assembly as FromSD, with FreeTextWithAlias then choosing the recognition result for
      /// the single page or the combined text.
      /// </summary>
      internal static CatFreeText FromSD(SuperDoc SD, string Alias)
      {
        if (SD.Level == 0) return FreeTextWithAlias(FromPageSD(SD), Alias);
        if (SD.Level > 1)  return null;

        CatFreeText Ft = new CatFreeText();

        foreach (SuperDoc Sd in SD.Children)
        {
          CatFreeText Pg = FromPageSD(Sd);

          Ft.CopyPage(Pg.Pages[0], Ft.Pages.Count);
        }

        return FreeTextWithAlias(Ft, Alias);
      }
    }


    /// <summary>
    /// Thin wrappers over the configuration's user-parameter tables and global parameters, with no
    /// null checks on the controller.
    /// </summary>
    internal static class WomDB
    {
      internal static int AddUserParameterTableRow(string TableName, object Parameters)
      {
        return (CoreApplication.Config.AddUserParameterTableRow(TableName, Parameters));
      }

      internal static void SetUserParameters(string TableName, int RowId, object Parameters)
      {
        CoreApplication.Config.SetUserParameters(TableName, RowId, Parameters);
      }


      internal static object GetUserParameter(string TableName, int RowId, string ParameterName)
      {
        return (CoreApplication.Config.GetUserParameter(TableName, RowId, ParameterName));
      }

      internal static string GetUserParameterStr(string TableName, int RowId, string ParameterName)
      {
        object o = CoreApplication.Config.GetUserParameter(TableName, RowId, ParameterName);

        if (o == null) return "";

        return o.ToString();
      }

      internal static object GetGlobalParameter(string ParameterName)
      {
        return (CoreApplication.Config.GetGlobalParameter(ParameterName));
      }

      internal static void SetGlobalParameter(string ParameterName, object Value)
      {
        CoreApplication.Config.SetGlobalParameter(ParameterName, Value);
      }


      internal static string GetGlobalParameterStr(string ParameterName)
      {
        object o = GetGlobalParameter(ParameterName);

        if (o == null) return "";

        return o.ToString();
      }



      /// <summary>
      /// A null value returns int.MinValue and an int returns as is. Any other value is parsed from
      /// its string form; int.TryParse sets n to 0 on failure, so unparsable text returns 0 rather
      /// than int.MinValue.
      /// </summary>
      internal static int GetUserParameterInt(string TableName, int RowId, string ParameterName)
      {
        object NoteId = CoreApplication.Config.GetUserParameter(TableName, RowId, ParameterName);

        if (NoteId == null) return int.MinValue;
        if (NoteId is int) return (int)NoteId;

        int n = int.MinValue;

        int.TryParse(NoteId.ToString(), out n);

        return n;
      }


      /// <summary>
      /// Null arguments are replaced by Type.Missing, so the COM call receives them as omitted
      /// optional parameters.
      /// </summary>
      internal static object GetUserParameterRowList(string TableName, object Filter, object Sort = null, object MaxRows = null)
      {
        object FF = (Filter != null ? Filter : Type.Missing);
        object SS = (Sort != null ? Sort : Type.Missing);
        object MR = (MaxRows != null ? MaxRows : Type.Missing);

        return CoreApplication.Config.GetUserParameterRowList(TableName, FF, SS, MR);
      }

      internal static void DeleteUserParameterTableRow(string TableName, int RowId)
      {
        CoreApplication.Config.DeleteUserParameterTableRow(TableName, RowId);

      }

      internal static object[] GetUserParameterTableLayout(string TableName)
      {
        if (APIMode) return new object[0];

        return (object[])CoreApplication.Config.GetUserParameterTableLayout(TableName);
      }


      internal static string[] GetUserParameterTableList()
      {
        if (APIMode) return new string[0];

        return ConvertTo.StringArray(CoreApplication.Config.GetUserParameterTableList());
      }
    }


    /// <summary>
    /// Forwards to the interpreter picked in Connect; calls made before a successful Connect have
    /// no interpreter to use.
    /// </summary>
    internal static class CatInterp
    {
      internal static int Apply(string Function, object Parameters)
      {
        return (gCatInterp.Apply(Function, Parameters));
      }

      internal static int Eval(string Script)
      {
        return (gCatInterp.Eval(Script));
      }

      internal static string Result
      {
        get
        {
          return gCatInterp.Result;
        }
      }

      internal static object SplitList(string List)
      {
        return gCatInterp.SplitList(List);
      }
    }


    /// <summary>
    /// Each member works only when the component role contains "verify" or "supervisor", compared
    /// case-insensitively. Most also require the component to be an IVerifyCore.
    /// </summary>
    internal static class VerifyCore
    {
      /// <summary>
      /// Returns null when there is no controller or component, or the role is not verify or
      /// supervisor. Otherwise it returns the SuperDoc of the verify component's current document.
      /// </summary>
      internal static SuperDoc CurrentSuperDoc
      {
        get
        {
          if (CoreApplication == null) return null;
          if (CoreApplication.Component == null) return null;

          IVerifyCore Vc = null;
          SuperDoc SD = null;

          // Wenn nicht in verify, nichts zurückgeben

          if (ComponentRole.ToLower().Contains("verify") == false &&
              ComponentRole.ToLower().Contains("supervisor") == false) return null;

          try
          {
            Vc = CoreApplication.Component as IVerifyCore;

            Document D = Vc.CurrentDocument;
            SD = D.SuperDoc;

          }
          finally
          {
            try
            {
            }
            catch { }
          }

          return SD;
        }
      }

      /// <summary>
      /// Unlike the other getters it throws when the role is not verify or supervisor. It returns
      /// null when the component is not an IVerifyCore or the current page has no sheet.
      /// </summary>
      internal static SuperDoc CurrentVerifyPageSuperDoc
      {
        get
        {
          if (ComponentRole.ToLower().Contains("verify") == false &&
              ComponentRole.ToLower().Contains("supervisor") == false) throw new ApplicationException("Verify not available!");

          Zendelor.DCore.Interop.Page Pg;
          IVerifyCore Vc;
          SuperDoc SD = null;


          Vc = CoreApplication.Component as IVerifyCore;

          if (Vc != null)
          {
            try
            {
              Pg = Vc.CurrentPage;

              if (Pg != null)
                if (Pg.Sheet != null) SD = Pg.Sheet.SuperDoc;
            }
            finally
            {
            }
          }

          return SD;
        }
      }

      /// <summary>
      /// Concatenates the non-empty "FFreeText" buffers of the current SuperDoc's children in child
      /// order. Children without a buffer are skipped rather than filled with a default. Null only
      /// when there is no current SuperDoc.
      /// </summary>
      internal static Pages CurrentDocPages
      {
        get
        {
          SuperDoc Batch = CurrentSuperDoc;

          if (Batch == null) return null;

          Pages Pages = new PagesClass();

          foreach (SuperDoc SD in Batch.Children)
          {
            byte[] Buffer = (byte[])SD.get_UserProperty("FFreeText");

            if (Buffer == null) continue;
            if (Buffer.Length == 0) continue;

            Pages.AppendBinaryBuffer(ref Buffer);
          }

          return Pages;
        }
      }


      internal static RID CurrentVerifyDocResult
      {
        get
        {
          IVerifyCore Vc = null;
          RID Result = null;

          // Wenn nicht in verify, nichts zurückgeben
          if (ComponentRole.ToLower().Contains("verify") == false &&
              ComponentRole.ToLower().Contains("supervisor") == false) return null;
          
          Vc = CoreApplication.Component as IVerifyCore;


          if (Vc == null) return null;
          if (Vc.CurrentDocument == null) return null;

          try
          {
            Result = Vc.CurrentDocument.Result;
          }
          finally
          {
          }

          return Result;
        }
      }


      /// <summary>
      /// The current region is cast directly to IField, so a region of another type raises
      /// InvalidCastException.
      /// </summary>
      internal static IField CurrentVerifyField
      {
        get
        {
          IVerifyCore Vc = null;
          IField Result = null;

          // Wenn nicht in verify, nichts zurückgeben
          if (ComponentRole.ToLower().Contains("verify") == false &&
              ComponentRole.ToLower().Contains("supervisor") == false) return null;

          Vc = CoreApplication.Component as IVerifyCore;

 
          if (Vc == null) return null;
          if (Vc.CurrentRegion == null) return null;

          try
          {
            Result = (IField)Vc.CurrentRegion;
          }
          finally
          {
          }

          return Result;
        }
      }


      /// <summary>
      /// The validator is notified only in a verify or supervisor role with an IVerifyCore
      /// component; otherwise the call does nothing.
      /// </summary>
      internal static void NotifyTableContentDeleted(ITable Table)
      {
        if (ComponentRole.ToLower().Contains("verify") == false &&
            ComponentRole.ToLower().Contains("supervisor") == false) return;


        IVerifyCore Vc = CoreApplication.Component as IVerifyCore;
        if (Vc == null) return;


        CoreApplication.Validator.NotifyTableContentDeleted(Table);
      }


      internal static void NotifyTableRowAdded(ITable Table)
      {
        if (ComponentRole.ToLower().Contains("verify") == false &&
            ComponentRole.ToLower().Contains("supervisor") == false) return;


        IVerifyCore Vc = CoreApplication.Component as IVerifyCore;
        if (Vc == null) return;


        CoreApplication.Validator.NotifyTableRowAdded(Table);
      }


      /// <summary>
      /// Does nothing when any frame on the current call stack belongs to a method named
      /// CallDataEvent. Otherwise it revalidates and refreshes the image view.
      /// </summary>
      internal static void UpdateAll()
      {
        if (ComponentRole.ToLower().Contains("verify") == false &&
            ComponentRole.ToLower().Contains("supervisor") == false) return;

        IVerifyCore Vc = CoreApplication.Component as IVerifyCore;
        if (Vc == null) return;

        StackTrace st = new StackTrace();

        foreach (StackFrame sf in st.GetFrames())
        {
            String sMethodName = sf.GetMethod().Name;

            if (sMethodName == "CallDataEvent")
                return;
        }

        // Revalidation needs both a current region and a validator and passes the current
        // document's result as the region. The image view is refreshed even when revalidation is
        // skipped.
        if (Vc.CurrentRegion != null)
          if (CoreApplication.Validator != null)
            CoreApplication.Validator.RevalidateRegion((IRegion)Vc.CurrentDocument.Result);
        
        Vc.ImageView.Update();
      }

      /// <summary>
      /// Same stack check as UpdateAll. A missing validator returns before the image view refresh,
      /// whereas UpdateAll still refreshes.
      /// </summary>
      internal static void UpdateRegion(IRegion Region)
      {
        if (Region == null) return;

        if (ComponentRole.ToLower().Contains("verify") == false &&
            ComponentRole.ToLower().Contains("supervisor") == false) return;

        IVerifyCore Vc = CoreApplication.Component as IVerifyCore;
        if (Vc == null) return;


        StackTrace st = new StackTrace();

        foreach (StackFrame sf in st.GetFrames())
        {
          String sMethodName = sf.GetMethod().Name;

          if (sMethodName == "CallDataEvent")
            return;
        }


        if (CoreApplication.Validator == null) return;
        CoreApplication.Validator.RevalidateRegion(Region);
        Vc.ImageView.Update();
      }


      /// <summary>
      /// Writes value into the active cell of the edit view's active control. It returns false when
      /// the role, component, control or cell is missing.
      /// </summary>
      internal static bool CreateActiveCell(string value)
      {

        if (ComponentRole.ToLower().Contains("verify") == false &&
            ComponentRole.ToLower().Contains("supervisor") == false) return false;


        IVerifyCore Vc = CoreApplication.Component as IVerifyCore;
        if (Vc == null) return false;

        IControl Ctrl = Vc.EditView.ActiveControl;

        if (Ctrl == null) return false;
        if (Ctrl.ActiveCell == null) return false;

        Ctrl.ActiveCell.Text = value;

        return true;
      }


      internal static IRegion GetActiveRegion()
      {

        if (ComponentRole.ToLower().Contains("verify") == false &&
            ComponentRole.ToLower().Contains("supervisor") == false) return null;


        IVerifyCore Vc = CoreApplication.Component as IVerifyCore;
        if (Vc == null) return null;

        IControl Ctrl = Vc.EditView.ActiveControl;

        if (Ctrl == null) return null;

        return Ctrl.Region;
      }


      /// <summary>
      /// Only checks the role string. It does not require the component to be an IVerifyCore.
      /// </summary>
      internal static bool VerifyActive
      {
        get
        {
          if (CoreApplication == null) return false;

          if (ComponentRole.ToLower().Contains("verify")) return true;
          if (ComponentRole.ToLower().Contains("supervisor")) return true;

          return false;
        }
      }
    }


    /// <summary>
    /// Each call creates a fresh finder and runs it over the free text with the shared interpreter,
    /// returning the finder's result.
    /// </summary>
    internal static class Process
    {


      internal static RID Creditor(RID rid, DGraph cfg, Finders.CFreeText Cft)
      {
        Finders.Creditor Cr = new Finders.Creditor();

        return Cr.ProcessFreetext(gCatInterp, rid, cfg, Cft);

      }

      internal static RID Address(RID rid, DGraph cfg, Finders.CFreeText Cft)
      {
        Finders.Address Ad = new Finders.Address();

        return Ad.ProcessFreetext(gCatInterp, rid, cfg, Cft);

      }

      internal static RID Footer(RID rid, DGraph cfg, Finders.CFreeText Cft)
      {
        Finders.Footer Fo = new Finders.Footer();

        return Fo.ProcessFreetext(gCatInterp, rid, cfg, Cft);
      }

    }
  }


}
