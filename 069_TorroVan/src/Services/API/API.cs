/*
 * Exposes remote operations, grouped by service, as static methods that each turn one call into
 * one request on a Connection. Every method builds three parallel arrays (wire parameter names,
 * declared types and IMessage values) and passes them along with a service name and an operation
 * name. Operations without a result go through CallNone, those returning one message through
 * CallSingle, and those returning many through CallList. The classes hold no state: the Connection
 * passed in is the only shared context, and no order between calls is enforced here.
 */
using System;
using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;
namespace TorroVan.Services.API {
  /// <summary>
  /// Client calls for the "LifeCycle" service; every member is static and takes the Connection as
  /// its last argument.
  /// </summary>
  public class LifeCycle {
    /// <summary>
    /// Private, so the class cannot be instantiated from outside; the class is used only through
    /// its static methods.
    /// </summary>
    LifeCycle() {
    }
    /// <summary>
    /// Sends the MFSM as the new life cycle and returns nothing, unlike LinkCategory.Create and
    /// Notification.Create, which return an MCode.
    /// </summary>
    public static void Create(MFSM lifeCycle, Connection connection) {
      // Every CallNone in this file passes true as the first argument, and every CallSingle and
      // CallList passes false. The three arrays are matched by index: name 0, type 0 and value 0
      // describe the same parameter.
      connection.CallNone(true, "LifeCycle", "create", new string[]{"lifeCycle"}, new Type[]{typeof(MFSM)}, new IMessage[]{lifeCycle});
    }
    /// <summary>
    /// Returns the count as an MInteger message rather than a plain int. It takes the same criteria
    /// type as Search, so one criteria object can be passed to both.
    /// </summary>
    public static MInteger Count(MLifeCycleSearchCriteria criteria, Connection connection) {
      MInteger result = new MInteger();
      // The MInteger constructed above is handed to the connection and then returned as the same
      // instance. Whatever the connection writes into it is what the caller sees, and if nothing
      // is written, the caller gets a freshly constructed message.
      connection.CallSingle(false, "LifeCycle", "count", new string[]{"criteria"}, new Type[]{typeof(MLifeCycleSearchCriteria)}, new IMessage[]{criteria}, result);
      return result;
    }
    public static IList<MLifeCycleInfo> Search(MLifeCycleSearchCriteria criteria, Connection connection) {
      IList<MLifeCycleInfo> result = new List<MLifeCycleInfo>();
      // The list starts empty and is returned as the same instance after the call, so an empty
      // list comes back when nothing is added to it.
      connection.CallList(false, "LifeCycle", "search", new string[]{"criteria"}, new Type[]{typeof(MLifeCycleSearchCriteria)}, new IMessage[]{criteria}, result);
      return result;
    }
    public static MLifeCycleInfo Load(MCode code, Connection connection) {
      MLifeCycleInfo result = new MLifeCycleInfo();
      // The wire name here is "code". The string, not the C# parameter name, is what gets sent, so
      // renaming the parameter leaves the request unchanged.
      connection.CallSingle(false, "LifeCycle", "load", new string[]{"code"}, new Type[]{typeof(MCode)}, new IMessage[]{code}, result);
      return result;
    }
    /// <summary>
    /// The identifier is sent first under the wire name "objid" and the MFSM second under "data";
    /// the type and value arrays follow that same order.
    /// </summary>
    public static void Update(MCode tmpthisinstance, MFSM data, Connection connection) {
      connection.CallNone(true, "LifeCycle", "update", new string[]{"objid", "data"}, new Type[]{typeof(MCode), typeof(MFSM)}, new IMessage[]{tmpthisinstance, data});
    }
    /// <summary>
    /// The operation string "desactivate" is what selects the remote operation, so the spelling
    /// must stay as it is even if the C# method is renamed.
    /// </summary>
    public static void Desactivate(MCode tmpthisinstance, Connection connection) {
      connection.CallNone(true, "LifeCycle", "desactivate", new string[]{"objid"}, new Type[]{typeof(MCode)}, new IMessage[]{tmpthisinstance});
    }
    public static void Reactivate(MCode tmpthisinstance, Connection connection) {
      connection.CallNone(true, "LifeCycle", "reactivate", new string[]{"objid"}, new Type[]{typeof(MCode)}, new IMessage[]{tmpthisinstance});
    }
    /// <summary>
    /// Same single-"objid" shape as Desactivate and Reactivate; only the operation string differs.
    /// </summary>
    public static void Delete(MCode tmpthisinstance, Connection connection) {
      connection.CallNone(true, "LifeCycle", "delete", new string[]{"objid"}, new Type[]{typeof(MCode)}, new IMessage[]{tmpthisinstance});
    }
  }

  /// <summary>
  /// Client calls for the "LinkCategory" service, with the same call shapes as LifeCycle plus a
  /// separate rules update.
  /// </summary>
  public class LinkCategory {
    LinkCategory() {
    }
    /// <summary>
    /// Uses CallSingle with false rather than CallNone, because the created category's MCode comes
    /// back in the result object.
    /// </summary>
    public static MCode Create(MLinkCategoryCreateData category, Connection connection) {
      MCode result = new MCode();
      connection.CallSingle(false, "LinkCategory", "create", new string[]{"category"}, new Type[]{typeof(MLinkCategoryCreateData)}, new IMessage[]{category}, result);
      return result;
    }
    public static MInteger Count(MLinkCategorySearchCriteria criteria, Connection connection) {
      MInteger result = new MInteger();
      connection.CallSingle(false, "LinkCategory", "count", new string[]{"criteria"}, new Type[]{typeof(MLinkCategorySearchCriteria)}, new IMessage[]{criteria}, result);
      return result;
    }
    public static IList<MLinkCategoryInfo> Search(MLinkCategorySearchCriteria criteria, Connection connection) {
      IList<MLinkCategoryInfo> result = new List<MLinkCategoryInfo>();
      connection.CallList(false, "LinkCategory", "search", new string[]{"criteria"}, new Type[]{typeof(MLinkCategorySearchCriteria)}, new IMessage[]{criteria}, result);
      return result;
    }
    /// <summary>
    /// Unlike LifeCycle.Load, the identifier goes out under the wire name "id".
    /// </summary>
    public static MLinkCategoryInfo Load(MCode id, Connection connection) {
      MLinkCategoryInfo result = new MLinkCategoryInfo();
      connection.CallSingle(false, "LinkCategory", "load", new string[]{"id"}, new Type[]{typeof(MCode)}, new IMessage[]{id}, result);
      return result;
    }
    /// <summary>
    /// Sends general category data; rules travel only through UpdateRules, which is a separate
    /// operation with its own message type.
    /// </summary>
    public static void Update(MCode tmpthisinstance, MLinkCategoryData category, Connection connection) {
      connection.CallNone(true, "LinkCategory", "update", new string[]{"objid", "category"}, new Type[]{typeof(MCode), typeof(MLinkCategoryData)}, new IMessage[]{tmpthisinstance, category});
    }
    /// <summary>
    /// Same "objid"-first layout as Update, but the second parameter is named "rules" and typed
    /// MLinkCategoryRules.
    /// </summary>
    public static void UpdateRules(MCode tmpthisinstance, MLinkCategoryRules rules, Connection connection) {
      connection.CallNone(true, "LinkCategory", "updateRules", new string[]{"objid", "rules"}, new Type[]{typeof(MCode), typeof(MLinkCategoryRules)}, new IMessage[]{tmpthisinstance, rules});
    }
    public static void Desactivate(MCode tmpthisinstance, Connection connection) {
      connection.CallNone(true, "LinkCategory", "desactivate", new string[]{"objid"}, new Type[]{typeof(MCode)}, new IMessage[]{tmpthisinstance});
    }
    public static void Reactivate(MCode tmpthisinstance, Connection connection) {
      connection.CallNone(true, "LinkCategory", "reactivate", new string[]{"objid"}, new Type[]{typeof(MCode)}, new IMessage[]{tmpthisinstance});
    }
    public static void Delete(MCode tmpthisinstance, Connection connection) {
      connection.CallNone(true, "LinkCategory", "delete", new string[]{"objid"}, new Type[]{typeof(MCode)}, new IMessage[]{tmpthisinstance});
    }
  }
  /// <summary>
  /// Client calls for the "Logging" service. There is no create, update or delete here, only
  /// counting, searching, loading entries and reading or writing one configuration.
  /// </summary>
  public class Logging {
    Logging() {
    }
    public static MInteger Count(MLoggingSearchCriteria criteria, Connection connection) {
      MInteger result = new MInteger();
      connection.CallSingle(false, "Logging", "count", new string[]{"criteria"}, new Type[]{typeof(MLoggingSearchCriteria)}, new IMessage[]{criteria}, result);
      return result;
    }
    /// <summary>
    /// Search yields MLoggingShortData items, while Load returns the fuller MLoggingData for a
    /// single id.
    /// </summary>
    public static IList<MLoggingShortData> Search(MLoggingSearchCriteria criteria, Connection connection) {
      IList<MLoggingShortData> result = new List<MLoggingShortData>();
      connection.CallList(false, "Logging", "search", new string[]{"criteria"}, new Type[]{typeof(MLoggingSearchCriteria)}, new IMessage[]{criteria}, result);
      return result;
    }
    public static MLoggingData Load(MCode id, Connection connection) {
      MLoggingData result = new MLoggingData();
      connection.CallSingle(false, "Logging", "load", new string[]{"id"}, new Type[]{typeof(MCode)}, new IMessage[]{id}, result);
      return result;
    }
    /// <summary>
    /// Sends the whole MLoggingConfiguration as one parameter named "configuration";
    /// LoadConfiguration reads back the same message type.
    /// </summary>
    public static void SaveConfiguration(MLoggingConfiguration configuration, Connection connection) {
      connection.CallNone(true, "Logging", "saveConfiguration", new string[]{"configuration"}, new Type[]{typeof(MLoggingConfiguration)}, new IMessage[]{configuration});
    }
    public static MLoggingConfiguration LoadConfiguration(Connection connection) {
      MLoggingConfiguration result = new MLoggingConfiguration();
      // The operation takes no parameters, so all three arrays are empty and stay the same length.
      connection.CallSingle(false, "Logging", "loadConfiguration", new string[]{}, new Type[]{}, new IMessage[]{}, result);
      return result;
    }
  }
  /// <summary>
  /// Client calls for the "LTA" service, split into a transfers family (count and search) and a
  /// requests family (count, search, retry and cancel).
  /// </summary>
  public class LTA {
    LTA() {
    }
    /// <summary>
    /// Transfers and requests use different criteria types, so a criteria object for one family
    /// cannot be passed to the other.
    /// </summary>
    public static MInteger CountTransfers(MLTATransferSearchCriteria criteria, Connection connection) {
      MInteger result = new MInteger();
      connection.CallSingle(false, "LTA", "countTransfers", new string[]{"criteria"}, new Type[]{typeof(MLTATransferSearchCriteria)}, new IMessage[]{criteria}, result);
      return result;
    }
    public static IList<MLTATransferInfo> SearchTransfers(MLTATransferSearchCriteria criteria, Connection connection) {
      IList<MLTATransferInfo> result = new List<MLTATransferInfo>();
      connection.CallList(false, "LTA", "searchTransfers", new string[]{"criteria"}, new Type[]{typeof(MLTATransferSearchCriteria)}, new IMessage[]{criteria}, result);
      return result;
    }
    public static MInteger CountRequests(MLTARequestSearchCriteria criteria, Connection connection) {
      MInteger result = new MInteger();
      connection.CallSingle(false, "LTA", "countRequests", new string[]{"criteria"}, new Type[]{typeof(MLTARequestSearchCriteria)}, new IMessage[]{criteria}, result);
      return result;
    }
    public static IList<MLTARequestInfo> SearchRequests(MLTARequestSearchCriteria criteria, Connection connection) {
      IList<MLTARequestInfo> result = new List<MLTARequestInfo>();
      connection.CallList(false, "LTA", "searchRequests", new string[]{"criteria"}, new Type[]{typeof(MLTARequestSearchCriteria)}, new IMessage[]{criteria}, result);
      return result;
    }
    /// <summary>
    /// Carries no identifier or criteria, so the single request applies to whatever the service
    /// treats as all requests.
    /// </summary>
    public static void RetryAllRequests(Connection connection) {
      connection.CallNone(true, "LTA", "retryAllRequests", new string[]{}, new Type[]{}, new IMessage[]{});
    }
    public static void CancelAllRequests(Connection connection) {
      connection.CallNone(true, "LTA", "cancelAllRequests", new string[]{}, new Type[]{}, new IMessage[]{});
    }
    /// <summary>
    /// Acts on one request identified by the MCode, sent as "objid", in contrast to the
    /// parameterless RetryAllRequests.
    /// </summary>
    public static void RetryRequest(MCode tmpthisinstance, Connection connection) {
      connection.CallNone(true, "LTA", "retryRequest", new string[]{"objid"}, new Type[]{typeof(MCode)}, new IMessage[]{tmpthisinstance});
    }
    public static void CancelRequest(MCode tmpthisinstance, Connection connection) {
      connection.CallNone(true, "LTA", "cancelRequest", new string[]{"objid"}, new Type[]{typeof(MCode)}, new IMessage[]{tmpthisinstance});
    }
  }
  /// <summary>
  /// Client calls for the "Notification" service: definition management plus a configuration whose
  /// message type is MDatabaseMarkUnreadOptions.
  /// </summary>
  public class Notification {
    Notification() {
    }
    /// <summary>
    /// Like LinkCategory.Create, this returns the new MCode through CallSingle; the input is sent
    /// under the name "definition".
    /// </summary>
    public static MCode Create(MNotificationCreateData definition, Connection connection) {
      MCode result = new MCode();
      connection.CallSingle(false, "Notification", "create", new string[]{"definition"}, new Type[]{typeof(MNotificationCreateData)}, new IMessage[]{definition}, result);
      return result;
    }
    public static MInteger Count(MNotificationSearchCriteria criteria, Connection connection) {
      MInteger result = new MInteger();
      connection.CallSingle(false, "Notification", "count", new string[]{"criteria"}, new Type[]{typeof(MNotificationSearchCriteria)}, new IMessage[]{criteria}, result);
      return result;
    }
    public static IList<MNotificationInfo> Search(MNotificationSearchCriteria criteria, Connection connection) {
      IList<MNotificationInfo> result = new List<MNotificationInfo>();
      connection.CallList(false, "Notification", "search", new string[]{"criteria"}, new Type[]{typeof(MNotificationSearchCriteria)}, new IMessage[]{criteria}, result);
      return result;
    }
    /// <summary>
    /// The identifier is sent under the wire name "instance", unlike the "id" and "code" used by
    /// Load in other services.
    /// </summary>
    public static MNotificationInfo Load(MCode instance, Connection connection) {
      MNotificationInfo result = new MNotificationInfo();
      connection.CallSingle(false, "Notification", "load", new string[]{"instance"}, new Type[]{typeof(MCode)}, new IMessage[]{instance}, result);
      return result;
    }
    /// <summary>
    /// Returns MDatabaseMarkUnreadOptions rather than a Notification-named type; SaveConfiguration
    /// sends the same type under "markUnreadConfiguration".
    /// </summary>
    public static MDatabaseMarkUnreadOptions LoadConfiguration(Connection connection) {
      MDatabaseMarkUnreadOptions result = new MDatabaseMarkUnreadOptions();
      connection.CallSingle(false, "Notification", "loadConfiguration", new string[]{}, new Type[]{}, new IMessage[]{}, result);
      return result;
    }
    public static void SaveConfiguration(MDatabaseMarkUnreadOptions markUnreadConfiguration, Connection connection) {
      connection.CallNone(true, "Notification", "saveConfiguration", new string[]{"markUnreadConfiguration"}, new Type[]{typeof(MDatabaseMarkUnreadOptions)}, new IMessage[]{markUnreadConfiguration});
    }
    /// <summary>
    /// Sends the identifier as "objid" and the MNotificationOptions as "data", in that order.
    /// </summary>
    public static void Update(MCode tmpthisinstance, MNotificationOptions data, Connection connection) {
      connection.CallNone(true, "Notification", "update", new string[]{"objid", "data"}, new Type[]{typeof(MCode), typeof(MNotificationOptions)}, new IMessage[]{tmpthisinstance, data});
    }
    public static void Delete(MCode tmpthisinstance, Connection connection) {
      connection.CallNone(true, "Notification", "delete", new string[]{"objid"}, new Type[]{typeof(MCode)}, new IMessage[]{tmpthisinstance});
    }
  }
  /// <summary>
  /// Client calls for the "RecentDocuments" service: one write operation and one search.
  /// </summary>
  public class RecentDocuments {
    RecentDocuments() {
    }
    /// <summary>
    /// Sends a single MRecentDocumentData and returns nothing, since it goes through CallNone.
    /// </summary>
    public static void AddRecentDocument(MRecentDocumentData recentDocument, Connection connection) {
      connection.CallNone(true, "RecentDocuments", "addRecentDocument", new string[]{"recentDocument"}, new Type[]{typeof(MRecentDocumentData)}, new IMessage[]{recentDocument});
    }
    /// <summary>
    /// Results are bare MCode values, not info records, so callers must load any details
    /// separately.
    /// </summary>
    public static IList<MCode> SearchRecentDocuments(MRecentDocumentsSearchCriteria criteria, Connection connection) {
      IList<MCode> result = new List<MCode>();
      connection.CallList(false, "RecentDocuments", "searchRecentDocuments", new string[]{"criteria"}, new Type[]{typeof(MRecentDocumentsSearchCriteria)}, new IMessage[]{criteria}, result);
      return result;
    }
  }
  /// <summary>
  /// Client calls for the "RenditionRequest" service, with bulk and per-request retry and cancel
  /// plus configuration load and save.
  /// </summary>
  public class RenditionRequest {
    RenditionRequest() {
    }
    public static MInteger Count(MRenditionRequestSearchCriteria criteria, Connection connection) {
      MInteger result = new MInteger();
      connection.CallSingle(false, "RenditionRequest", "count", new string[]{"criteria"}, new Type[]{typeof(MRenditionRequestSearchCriteria)}, new IMessage[]{criteria}, result);
      return result;
    }
    public static IList<MRenditionRequestInfo> Search(MRenditionRequestSearchCriteria criteria, Connection connection) {
      IList<MRenditionRequestInfo> result = new List<MRenditionRequestInfo>();
      connection.CallList(false, "RenditionRequest", "search", new string[]{"criteria"}, new Type[]{typeof(MRenditionRequestSearchCriteria)}, new IMessage[]{criteria}, result);
      return result;
    }
    /// <summary>
    /// Parameterless bulk operation; Retry further down targets a single request by its MCode
    /// instead.
    /// </summary>
    public static void RetryAll(Connection connection) {
      connection.CallNone(true, "RenditionRequest", "retryAll", new string[]{}, new Type[]{}, new IMessage[]{});
    }
    public static void CancelAll(Connection connection) {
      connection.CallNone(true, "RenditionRequest", "cancelAll", new string[]{}, new Type[]{}, new IMessage[]{});
    }
    public static MRenditionRequestConfiguration LoadConfiguration(Connection connection) {
      MRenditionRequestConfiguration result = new MRenditionRequestConfiguration();
      connection.CallSingle(false, "RenditionRequest", "loadConfiguration", new string[]{}, new Type[]{}, new IMessage[]{}, result);
      return result;
    }
    /// <summary>
    /// The message type is the same one LoadConfiguration returns, so a loaded configuration can be
    /// edited and sent back as is.
    /// </summary>
    public static void SaveConfiguration(MRenditionRequestConfiguration configuration, Connection connection) {
      connection.CallNone(true, "RenditionRequest", "saveConfiguration", new string[]{"configuration"}, new Type[]{typeof(MRenditionRequestConfiguration)}, new IMessage[]{configuration});
    }
    public static void Retry(MCode tmpthisinstance, Connection connection) {
      connection.CallNone(true, "RenditionRequest", "retry", new string[]{"objid"}, new Type[]{typeof(MCode)}, new IMessage[]{tmpthisinstance});
    }
    /// <summary>
    /// Sends only the "objid" identifier; no reason or options travel with the cancel.
    /// </summary>
    public static void Cancel(MCode tmpthisinstance, Connection connection) {
      connection.CallNone(true, "RenditionRequest", "cancel", new string[]{"objid"}, new Type[]{typeof(MCode)}, new IMessage[]{tmpthisinstance});
    }
  }
  /// <summary>
  /// Client calls for the "RenditionServer" service. Only Count and Search exist here, so this
  /// class sends no CallNone requests.
  /// </summary>
  public class RenditionServer {
    RenditionServer() {
    }
    public static MInteger Count(MRenditionServerSearchCriteria criteria, Connection connection) {
      MInteger result = new MInteger();
      connection.CallSingle(false, "RenditionServer", "count", new string[]{"criteria"}, new Type[]{typeof(MRenditionServerSearchCriteria)}, new IMessage[]{criteria}, result);
      return result;
    }
    /// <summary>
    /// Search returns MRenditionServerInfo items in the list built here, which stays empty if the
    /// connection adds none.
    /// </summary>
    public static IList<MRenditionServerInfo> Search(MRenditionServerSearchCriteria criteria, Connection connection) {
      IList<MRenditionServerInfo> result = new List<MRenditionServerInfo>();
      connection.CallList(false, "RenditionServer", "search", new string[]{"criteria"}, new Type[]{typeof(MRenditionServerSearchCriteria)}, new IMessage[]{criteria}, result);
      return result;
    }
  }
}
