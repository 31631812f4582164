using System;
using TorroVan.LowLevel;
using TorroVan.Messages;

namespace TorroVan.Services.API {
    /// <summary>
    /// Client-side Generated Wrapper for service IdGeneration
    /// </summary>
    public class IdGeneration {
    
        
        /// <summary>
        /// Private constructor to prevent instance creation
        /// </summary>
        private IdGeneration() {
        }
        
        /// <summary>
        /// inout long getNextId([fromcontext] in string objid, in long increment)
        /// </summary>
        public static MLong GetNextId(MString tmpthisinstance, MLong increment, TorroVan.LowLevel.Connection connection)  {
            // The counter is named by a string sent as "objid", and increment tells the server how
            // far to advance it in one call.
            MLong __ret = new MLong();
            // Each call changes server-side state, so repeating it yields a different value.
            connection.CallSingle(/* isStateful: */ true, /* service: */ "IdGeneration", /* method: */ "getNextId", new string[]{"objid", "increment"}, new Type[]{typeof(MString), typeof(MLong)}, new IMessage[]{tmpthisinstance, increment}, /* returnCollector: */ __ret);
            return __ret;
        }
        
        
        /// <summary>
        /// reset([fromcontext] in string objid, in long initialValue)
        /// </summary>
        public static void Reset(MString tmpthisinstance, MLong initialValue, TorroVan.LowLevel.Connection connection)  {
            // Sets the named counter back to initialValue; order is the counter name, then the
            // value.
            connection.CallNone(/* isStateful: */ true, /* service: */ "IdGeneration", /* method: */ "reset", new string[]{"objid", "initialValue"}, new Type[]{typeof(MString), typeof(MLong)}, new IMessage[]{tmpthisinstance, initialValue});
            return;
        }
        
        
        /// <summary>
        /// delete([fromcontext] in string objid)
        /// </summary>
        public static void Delete(MString tmpthisinstance, TorroVan.LowLevel.Connection connection)  {
            // Removes the named counter on the server; nothing is returned.
            connection.CallNone(/* isStateful: */ true, /* service: */ "IdGeneration", /* method: */ "delete", new string[]{"objid"}, new Type[]{typeof(MString)}, new IMessage[]{tmpthisinstance});
            return;
        }
        
    }


}
