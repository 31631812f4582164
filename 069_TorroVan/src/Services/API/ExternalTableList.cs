using System;
using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;

namespace TorroVan.Services.API {
    /// <summary>
    /// Client-side Generated Wrapper for service ExternalTableList
    /// </summary>
    public class ExternalTableList {
    
        
        /// <summary>
        /// Private constructor to prevent instance creation
        /// </summary>
        private ExternalTableList() {
        }
        
        /// <summary>
        /// void create(in string[] ExternalTableList)
        /// </summary>
        public static MCode Create(MExternalTableListCreateData ExternalTableList, TorroVan.LowLevel.Connection connection)  {
            // The returned code object starts empty and is filled in place by CallSingle through
            // the return collector, so the caller receives whatever the server wrote into it.
            MCode __ret = new MCode();
            // The wire name "ExternalTableList" must match the server's parameter name; renaming
            // the C# parameter is harmless, but changing this string breaks the call.
            connection.CallSingle(/* isStateful: */ false, /* service: */ "ExternalTableList", /* method: */ "create", new string[]{"ExternalTableList"}, new Type[]{typeof(MExternalTableListCreateData)}, new IMessage[]{ExternalTableList}, /* returnCollector: */ __ret);
            return __ret;
        }
        
        
        /// <summary>
        /// int count(inout MExternalTableList.SearchCriteria criteria)
        /// </summary>
        public static MInteger Count(MExternalTableListSearchCriteria criteria, TorroVan.LowLevel.Connection connection)  {
            // Count takes the same criteria type as Search, so one criteria object can be used for
            // both a page count and the page itself.
            MInteger __ret = new MInteger();
            connection.CallSingle(/* isStateful: */ false, /* service: */ "ExternalTableList", /* method: */ "count", new string[]{"criteria"}, new Type[]{typeof(MExternalTableListSearchCriteria)}, new IMessage[]{criteria}, /* returnCollector: */ __ret);
            return __ret;
        }
        
        
        /// <summary>
        /// inout MExternalTableList.Info[] search(inout MExternalTableList.SearchCriteria criteria)
        /// </summary>
        public static IList<MExternalTableListInfo> Search(MExternalTableListSearchCriteria criteria, TorroVan.LowLevel.Connection connection)  {
            IList<MExternalTableListInfo> __ret = new List<MExternalTableListInfo>();
            // CallList appends results into the list passed as collector; an empty result leaves
            // an empty list rather than null.
            connection.CallList(/* isStateful: */ false, /* service: */ "ExternalTableList", /* method: */ "search", new string[]{"criteria"}, new Type[]{typeof(MExternalTableListSearchCriteria)}, new IMessage[]{criteria}, /* returnCollector: */ __ret);
            return __ret;
        }
        
        
        /// <summary>
        /// MExternalTableList.Info load(in string code)
        /// </summary>
        public static MExternalTableListInfo Load(MCode code, TorroVan.LowLevel.Connection connection)  {
            MExternalTableListInfo __ret = new MExternalTableListInfo();
            // The string array, type array and message array are matched by position, so adding a
            // parameter means extending all three in the same order.
            connection.CallSingle(/* isStateful: */ false, /* service: */ "ExternalTableList", /* method: */ "load", new string[]{"code"}, new Type[]{typeof(MCode)}, new IMessage[]{code}, /* returnCollector: */ __ret);
            return __ret;
        }
        
        
        /// <summary>
        /// inout MExternalTableList.FullInfo loadFullInfo(inout MExternalTableList.FullInfo info)
        /// </summary>
        public static MExternalTableListFullInfo LoadFullInfo(MExternalTableListFullInfo info, TorroVan.LowLevel.Connection connection)  {
            MExternalTableListFullInfo __ret = new MExternalTableListFullInfo();
            // The info argument is sent and a fresh instance receives the reply; the argument
            // object itself is not the value returned.
            connection.CallSingle(/* isStateful: */ false, /* service: */ "ExternalTableList", /* method: */ "loadFullInfo", new string[]{"info"}, new Type[]{typeof(MExternalTableListFullInfo)}, new IMessage[]{info}, /* returnCollector: */ __ret);
            return __ret;
        }
        
        
        /// <summary>
        /// inout MExternalTableList.EntryData loadEntry(in string instance, in string entry, in MExternalTableList.EntryFilter[] filters)
        /// </summary>
        public static MExternalTableListEntryData LoadEntry(MCode instance, MCode entry, MExternalTableListFilterList filters, TorroVan.LowLevel.Connection connection)  {
            MExternalTableListEntryData __ret = new MExternalTableListEntryData();
            // Instance, entry and filters must stay in this order, which is the order the server
            // signature declares.
            connection.CallSingle(/* isStateful: */ false, /* service: */ "ExternalTableList", /* method: */ "loadEntry", new string[]{"instance", "entry", "filters"}, new Type[]{typeof(MCode), typeof(MCode), typeof(MExternalTableListFilterList)}, new IMessage[]{instance, entry, filters}, /* returnCollector: */ __ret);
            return __ret;
        }
        
        
        /// <summary>
        /// inout MExternalTableList.EntryData[] loadEntries(in string instance, in MExternalTableList.EntryFilter[] filters)
        /// </summary>
        public static IList<MExternalTableListEntryData> LoadEntries(MCode instance, MExternalTableListFilterList filters, TorroVan.LowLevel.Connection connection)  {
            IList<MExternalTableListEntryData> __ret = new List<MExternalTableListEntryData>();
            // Same parameter order as LoadEntry without the entry code; results arrive as a list
            // filled by CallList.
            connection.CallList(/* isStateful: */ false, /* service: */ "ExternalTableList", /* method: */ "loadEntries", new string[]{"instance", "filters"}, new Type[]{typeof(MCode), typeof(MExternalTableListFilterList)}, new IMessage[]{instance, filters}, /* returnCollector: */ __ret);
            return __ret;
        }
        
        
        /// <summary>
        /// MExternalTableList.ValuesEntriesData loadValues(in string instance, in string entry, in MExternalTableList.ValuesEntriesFilter[] filters)
        /// </summary>
        public static MExternalTableListValuesEntriesData LoadValues(MCode instance, MCode entry, MExternalTableListFilterList filters, TorroVan.LowLevel.Connection connection)  {
            MExternalTableListValuesEntriesData __ret = new MExternalTableListValuesEntriesData();
            // Filters here use the same list type as LoadEntry although the server signature names
            // a different filter element type.
            connection.CallSingle(/* isStateful: */ false, /* service: */ "ExternalTableList", /* method: */ "loadValues", new string[]{"instance", "entry", "filters"}, new Type[]{typeof(MCode), typeof(MCode), typeof(MExternalTableListFilterList)}, new IMessage[]{instance, entry, filters}, /* returnCollector: */ __ret);
            return __ret;
        }
        
        
        /// <summary>
        /// update(in string objid, in MExternalTableList.Data data)
        /// </summary>
        public static void Update(MCode tmpthisinstance, MExternalTableListData data, TorroVan.LowLevel.Connection connection)  {
            // This call is stateful and sends the target code under the wire name "objid", not
            // under the C# parameter name.
            connection.CallNone(/* isStateful: */ true, /* service: */ "ExternalTableList", /* method: */ "update", new string[]{"objid", "data"}, new Type[]{typeof(MCode), typeof(MExternalTableListData)}, new IMessage[]{tmpthisinstance, data});
            return;
        }
        
        
        /// <summary>
        /// desactivate(in string objid)
        /// </summary>
        public static void Desactivate(MCode tmpthisinstance, TorroVan.LowLevel.Connection connection)  {
            // The server method name is spelled "desactivate"; the string must keep that spelling
            // to reach the server method.
            connection.CallNone(/* isStateful: */ true, /* service: */ "ExternalTableList", /* method: */ "desactivate", new string[]{"objid"}, new Type[]{typeof(MCode)}, new IMessage[]{tmpthisinstance});
            return;
        }
        
        
        /// <summary>
        /// reactivate(in string objid)
        /// </summary>
        public static void Reactivate(MCode tmpthisinstance, TorroVan.LowLevel.Connection connection)  {
            // Stateful like the other mutating calls; the code is again sent as "objid".
            connection.CallNone(/* isStateful: */ true, /* service: */ "ExternalTableList", /* method: */ "reactivate", new string[]{"objid"}, new Type[]{typeof(MCode)}, new IMessage[]{tmpthisinstance});
            return;
        }
        
        
        /// <summary>
        /// delete(in string objid)
        /// </summary>
        public static void Delete(MCode tmpthisinstance, TorroVan.LowLevel.Connection connection)  {
            // Nothing is returned; a server-side failure can only surface from CallNone itself.
            connection.CallNone(/* isStateful: */ true, /* service: */ "ExternalTableList", /* method: */ "delete", new string[]{"objid"}, new Type[]{typeof(MCode)}, new IMessage[]{tmpthisinstance});
            return;
        }
        
    }


}
