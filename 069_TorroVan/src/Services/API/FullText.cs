using System;
using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Messages;

namespace TorroVan.Services.API {
    /// <summary>
    /// Client-side Generated Wrapper for service FullText
    /// </summary>
    public class FullText {
    
        
        /// <summary>
        /// Private constructor to prevent instance creation
        /// </summary>
        private FullText() {
        }
        
        /// <summary>
        /// list<MFullText.Capabilities> getAvailableEngines()
        /// </summary>
        public static IList<MFullTextCapabilities> GetAvailableEngines(TorroVan.LowLevel.Connection connection)  {
            IList<MFullTextCapabilities> __ret = new List<MFullTextCapabilities>();
            // With no arguments, the three parallel arrays are empty but still required by
            // CallList.
            connection.CallList(/* isStateful: */ false, /* service: */ "FullText", /* method: */ "getAvailableEngines", new string[]{}, new Type[]{}, new IMessage[]{}, /* returnCollector: */ __ret);
            return __ret;
        }
        
        
        /// <summary>
        /// configureEngine(in MFullText.Configuration configuration)
        /// </summary>
        public static void ConfigureEngine(MFullTextConfiguration configuration, TorroVan.LowLevel.Connection connection)  {
            // Configuration changes use a stateful call, while reading the configuration back uses
            // a stateless one.
            connection.CallNone(/* isStateful: */ true, /* service: */ "FullText", /* method: */ "configureEngine", new string[]{"configuration"}, new Type[]{typeof(MFullTextConfiguration)}, new IMessage[]{configuration});
            return;
        }
        
        
        /// <summary>
        /// inout MFullText.Configuration getEngineConfiguration()
        /// </summary>
        public static MFullTextConfiguration GetEngineConfiguration(TorroVan.LowLevel.Connection connection)  {
            MFullTextConfiguration __ret = new MFullTextConfiguration();
            // The reply is written into a fresh configuration object, not into any object passed
            // earlier to ConfigureEngine.
            connection.CallSingle(/* isStateful: */ false, /* service: */ "FullText", /* method: */ "getEngineConfiguration", new string[]{}, new Type[]{}, new IMessage[]{}, /* returnCollector: */ __ret);
            return __ret;
        }
        
        
        /// <summary>
        /// inout MFullText.Capabilities getCapabilities()
        /// </summary>
        public static MFullTextCapabilities GetCapabilities(TorroVan.LowLevel.Connection connection)  {
            MFullTextCapabilities __ret = new MFullTextCapabilities();
            // Returns the capabilities of one engine, whereas GetAvailableEngines returns a list
            // of them.
            connection.CallSingle(/* isStateful: */ false, /* service: */ "FullText", /* method: */ "getCapabilities", new string[]{}, new Type[]{}, new IMessage[]{}, /* returnCollector: */ __ret);
            return __ret;
        }
        
        
        /// <summary>
        /// inout string constructQueryString(in MFullText.QueryElements elements)
        /// </summary>
        public static MString ConstructQueryString(MFullTextQueryElements elements, TorroVan.LowLevel.Connection connection)  {
            MString __ret = new MString();
            // The query string is built on the server from the elements, so its syntax follows the
            // configured engine.
            connection.CallSingle(/* isStateful: */ false, /* service: */ "FullText", /* method: */ "constructQueryString", new string[]{"elements"}, new Type[]{typeof(MFullTextQueryElements)}, new IMessage[]{elements}, /* returnCollector: */ __ret);
            return __ret;
        }
        
        
        /// <summary>
        /// inout string analyzeQuery(in string queryString)
        /// </summary>
        public static MString AnalyzeQuery(MString queryString, TorroVan.LowLevel.Connection connection)  {
            MString __ret = new MString();
            // Both input and output are single strings; the result is a new MString filled in by
            // the collector.
            connection.CallSingle(/* isStateful: */ false, /* service: */ "FullText", /* method: */ "analyzeQuery", new string[]{"queryString"}, new Type[]{typeof(MString)}, new IMessage[]{queryString}, /* returnCollector: */ __ret);
            return __ret;
        }
        
        
        /// <summary>
        /// list<string> extractWordsFromQueryString(in string queryString)
        /// </summary>
        public static IList<MString> ExtractWordsFromQueryString(MString queryString, TorroVan.LowLevel.Connection connection)  {
            IList<MString> __ret = new List<MString>();
            // Each extracted word comes back as its own MString element in the list.
            connection.CallList(/* isStateful: */ false, /* service: */ "FullText", /* method: */ "extractWordsFromQueryString", new string[]{"queryString"}, new Type[]{typeof(MString)}, new IMessage[]{queryString}, /* returnCollector: */ __ret);
            return __ret;
        }
        
        
        /// <summary>
        /// int count(inout MFullText.PendingIndexingSearchCriteria criteria)
        /// </summary>
        public static MInteger Count(MPendingIndexingSearchCriteria criteria, TorroVan.LowLevel.Connection connection)  {
            MInteger __ret = new MInteger();
            // This count is over the indexing queue; it is a different service from
            // ExternalTableList.Count despite the shared name.
            connection.CallSingle(/* isStateful: */ false, /* service: */ "FullText", /* method: */ "count", new string[]{"criteria"}, new Type[]{typeof(MPendingIndexingSearchCriteria)}, new IMessage[]{criteria}, /* returnCollector: */ __ret);
            return __ret;
        }
        
        
        /// <summary>
        /// inout MFullText.PendingIndexingInfo[] search(inout MFullText.PendingIndexingSearchCriteria criteria)
        /// </summary>
        public static IList<MPendingIndexingInfo> Search(MPendingIndexingSearchCriteria criteria, TorroVan.LowLevel.Connection connection)  {
            IList<MPendingIndexingInfo> __ret = new List<MPendingIndexingInfo>();
            // Uses the same criteria type as Count, so one criteria object serves for both calls.
            connection.CallList(/* isStateful: */ false, /* service: */ "FullText", /* method: */ "search", new string[]{"criteria"}, new Type[]{typeof(MPendingIndexingSearchCriteria)}, new IMessage[]{criteria}, /* returnCollector: */ __ret);
            return __ret;
        }
        
        
        /// <summary>
        /// retryAll()
        /// </summary>
        public static void RetryAll(TorroVan.LowLevel.Connection connection)  {
            // Acts on every queued indexing item with no filter; the per-item Retry below takes a
            // code instead.
            connection.CallNone(/* isStateful: */ true, /* service: */ "FullText", /* method: */ "retryAll", new string[]{}, new Type[]{}, new IMessage[]{});
            return;
        }
        
        
        /// <summary>
        /// cancelAll()
        /// </summary>
        public static void CancelAll(TorroVan.LowLevel.Connection connection)  {
            // Bulk counterpart of Cancel, with no argument to limit which items are affected.
            connection.CallNone(/* isStateful: */ true, /* service: */ "FullText", /* method: */ "cancelAll", new string[]{}, new Type[]{}, new IMessage[]{});
            return;
        }
        
        
        /// <summary>
        /// inout MBinaryContent computeHtmlHighlightedRendition([fromcontext] in string objid, in string rawQueryString)
        /// </summary>
        public static MBinaryContent ComputeHtmlHighlightedRendition(MCode tmpthisinstance, MString rawQueryString, TorroVan.LowLevel.Connection connection)  {
            MBinaryContent __ret = new MBinaryContent();
            // The document code is sent as "objid" ahead of the raw query; the HTML comes back as
            // binary content.
            connection.CallSingle(/* isStateful: */ true, /* service: */ "FullText", /* method: */ "computeHtmlHighlightedRendition", new string[]{"objid", "rawQueryString"}, new Type[]{typeof(MCode), typeof(MString)}, new IMessage[]{tmpthisinstance, rawQueryString}, /* returnCollector: */ __ret);
            return __ret;
        }
        
        
        /// <summary>
        /// inout MBinaryContent computeHtmlSummary([fromcontext] in string objid, in string theme)
        /// </summary>
        public static MBinaryContent ComputeHtmlSummary(MCode tmpthisinstance, MString theme, TorroVan.LowLevel.Connection connection)  {
            MBinaryContent __ret = new MBinaryContent();
            // The theme string picks the summary focus; the order is the document code, then the
            // theme.
            connection.CallSingle(/* isStateful: */ true, /* service: */ "FullText", /* method: */ "computeHtmlSummary", new string[]{"objid", "theme"}, new Type[]{typeof(MCode), typeof(MString)}, new IMessage[]{tmpthisinstance, theme}, /* returnCollector: */ __ret);
            return __ret;
        }
        
        
        /// <summary>
        /// list<MFullText.WeightedTheme> computeThemes([fromcontext] in string objid)
        /// </summary>
        public static IList<MWeightedTheme> ComputeThemes(MCode tmpthisinstance, TorroVan.LowLevel.Connection connection)  {
            IList<MWeightedTheme> __ret = new List<MWeightedTheme>();
            // A stateful call that returns a list of weighted themes for the document code.
            connection.CallList(/* isStateful: */ true, /* service: */ "FullText", /* method: */ "computeThemes", new string[]{"objid"}, new Type[]{typeof(MCode)}, new IMessage[]{tmpthisinstance}, /* returnCollector: */ __ret);
            return __ret;
        }
        
        
        /// <summary>
        /// retry([fromcontext] in string objid)
        /// </summary>
        public static void Retry(MCode tmpthisinstance, TorroVan.LowLevel.Connection connection)  {
            // Retries a single queued item identified by the code sent as "objid".
            connection.CallNone(/* isStateful: */ true, /* service: */ "FullText", /* method: */ "retry", new string[]{"objid"}, new Type[]{typeof(MCode)}, new IMessage[]{tmpthisinstance});
            return;
        }
        
        
        /// <summary>
        /// cancel([fromcontext] in string objid)
        /// </summary>
        public static void Cancel(MCode tmpthisinstance, TorroVan.LowLevel.Connection connection)  {
            // Cancels a single queued item identified by the code sent as "objid".
            connection.CallNone(/* isStateful: */ true, /* service: */ "FullText", /* method: */ "cancel", new string[]{"objid"}, new Type[]{typeof(MCode)}, new IMessage[]{tmpthisinstance});
            return;
        }
        
    }


}
