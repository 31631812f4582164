using System;
using System.Collections.Generic;
using TorroVan.Messages;
using TorroVan.LowLevel;

#pragma warning disable 1591
// Generated file from TorroVan - Do not modify

namespace TorroVan.Services.API
{ 
	/// <summary>
	/// Static wrappers for the "Stats" server interface; the private constructor keeps the class
	/// from being instantiated. Every report method sends a single argument under the wire name
	/// "reportDescription", and that string has to match the server's parameter name.
	/// </summary>
	public class Stats
	{
        // Should not be instantiated
        private Stats(){}
        
       /// <summary>
		/// Calls the computeAuthoryListUsageReport function of the Stats Server Interface.
		/// </summary>
		/// <param name="reportDescription">reportDescription is of type TorroVan.Messages.MAuthorityListUsageReport</param>
		/// (Server Interface Documentation) Generates 3 csv files for authority list usage report. Stops and output an error in the case of a technicalIssue in the request. (server side configured admin group required, performAuthoryListUsageReport rights required). (no error expected from retrieve requesting process)
		public static TorroVan.Messages.MCode ComputeAuthoryListUsageReport(TorroVan.Messages.MAuthorityListUsageReport reportDescription, TorroVan.LowLevel.Connection connection)
		{
		    // The MCode created here is passed into CallSingle and then returned unchanged as an
		    // object reference, so the result is whatever the connection stores into this
		    // instance.
		    TorroVan.Messages.MCode message = new TorroVan.Messages.MCode();
		    
            // Prepare Call
            
            connection.CallSingle<TorroVan.Messages.MCode>(false, "Stats", "computeAuthoryListUsageReport", new string [] {"reportDescription" }, new System.Type[] {typeof(TorroVan.Messages.MAuthorityListUsageReport)}, new TorroVan.LowLevel.IMessage [] { reportDescription}, message);
            
            
            // Handle return type
            return message;
		}
        /// <summary>
		/// Calls the computeThesaurusConceptUsageReport function of the Stats Server Interface.
		/// </summary>
		/// <param name="reportDescription">reportDescription is of type TorroVan.Messages.MThesaurusConceptUsageReport</param>
		public static TorroVan.Messages.MCode ComputeThesaurusConceptUsageReport(TorroVan.Messages.MThesaurusConceptUsageReport reportDescription, TorroVan.LowLevel.Connection connection)
		{
		    // The result is returned in the MCode instance created here, in the same way as the
		    // other report methods.
		    TorroVan.Messages.MCode message = new TorroVan.Messages.MCode();
		    
            // Prepare Call
            
            connection.CallSingle<TorroVan.Messages.MCode>(false, "Stats", "computeThesaurusConceptUsageReport", new string [] {"reportDescription" }, new System.Type[] {typeof(TorroVan.Messages.MThesaurusConceptUsageReport)}, new TorroVan.LowLevel.IMessage [] { reportDescription}, message);
            
            
            // Handle return type
            return message;
		}
        /// <summary>
		/// Calls the computeDCObjectCreationReport function of the Stats Server Interface.
		/// </summary>
		/// <param name="reportDescription">reportDescription is of type TorroVan.Messages.MDCObjectProgressionUsageReport</param>
		public static TorroVan.Messages.MCode ComputeDCObjectCreationReport(TorroVan.Messages.MDCObjectProgressionUsageReport reportDescription, TorroVan.LowLevel.Connection connection)
		{
		    // The parameter type is MDCObjectProgressionUsageReport, unlike the other DCObject
		    // reports, which take MDCObjectUsageReport.
		    TorroVan.Messages.MCode message = new TorroVan.Messages.MCode();
		    
            // Prepare Call
            
            connection.CallSingle<TorroVan.Messages.MCode>(false, "Stats", "computeDCObjectCreationReport", new string [] {"reportDescription" }, new System.Type[] {typeof(TorroVan.Messages.MDCObjectProgressionUsageReport)}, new TorroVan.LowLevel.IMessage [] { reportDescription}, message);
            
            
            // Handle return type
            return message;
		}
        /// <summary>
		/// Calls the computeDCObjectMonthlyCreationReport function of the Stats Server Interface.
		/// </summary>
		/// <param name="reportDescription">reportDescription is of type TorroVan.Messages.MDCObjectUsageReport</param>
		public static TorroVan.Messages.MCode ComputeDCObjectMonthlyCreationReport(TorroVan.Messages.MDCObjectUsageReport reportDescription, TorroVan.LowLevel.Connection connection)
		{
		    // The type passed in the Type array has to match the message type of
		    // reportDescription.
		    TorroVan.Messages.MCode message = new TorroVan.Messages.MCode();
		    
            // Prepare Call
            
            connection.CallSingle<TorroVan.Messages.MCode>(false, "Stats", "computeDCObjectMonthlyCreationReport", new string [] {"reportDescription" }, new System.Type[] {typeof(TorroVan.Messages.MDCObjectUsageReport)}, new TorroVan.LowLevel.IMessage [] { reportDescription}, message);
            
            
            // Handle return type
            return message;
		}
        /// <summary>
		/// Calls the computeDCObjectYearlyCreationReport function of the Stats Server Interface.
		/// </summary>
		/// <param name="reportDescription">reportDescription is of type TorroVan.Messages.MDCObjectUsageReport</param>
		public static TorroVan.Messages.MCode ComputeDCObjectYearlyCreationReport(TorroVan.Messages.MDCObjectUsageReport reportDescription, TorroVan.LowLevel.Connection connection)
		{
		    // The wire function name differs from the monthly variant only in "Yearly", so this
		    // string decides which report is built.
		    TorroVan.Messages.MCode message = new TorroVan.Messages.MCode();
		    
            // Prepare Call
            
            connection.CallSingle<TorroVan.Messages.MCode>(false, "Stats", "computeDCObjectYearlyCreationReport", new string [] {"reportDescription" }, new System.Type[] {typeof(TorroVan.Messages.MDCObjectUsageReport)}, new TorroVan.LowLevel.IMessage [] { reportDescription}, message);
            
            
            // Handle return type
            return message;
		}
        /// <summary>
		/// Calls the computeDCObjectAverageDailyCreationReport function of the Stats Server Interface.
		/// </summary>
		/// <param name="reportDescription">reportDescription is of type TorroVan.Messages.MDCObjectUsageReport</param>
		public static TorroVan.Messages.MCode ComputeDCObjectAverageDailyCreationReport(TorroVan.Messages.MDCObjectUsageReport reportDescription, TorroVan.LowLevel.Connection connection)
		{
		    // The result is returned in this MCode instance once CallSingle has been called with
		    // it.
		    TorroVan.Messages.MCode message = new TorroVan.Messages.MCode();
		    
            // Prepare Call
            
            connection.CallSingle<TorroVan.Messages.MCode>(false, "Stats", "computeDCObjectAverageDailyCreationReport", new string [] {"reportDescription" }, new System.Type[] {typeof(TorroVan.Messages.MDCObjectUsageReport)}, new TorroVan.LowLevel.IMessage [] { reportDescription}, message);
            
            
            // Handle return type
            return message;
		}
        /// <summary>
		/// Calls the computeDCObjectAverageMonthlyCreationReport function of the Stats Server Interface.
		/// </summary>
		/// <param name="reportDescription">reportDescription is of type TorroVan.Messages.MDCObjectUsageReport</param>
		public static TorroVan.Messages.MCode ComputeDCObjectAverageMonthlyCreationReport(TorroVan.Messages.MDCObjectUsageReport reportDescription, TorroVan.LowLevel.Connection connection)
		{
		    // The same request type as the other DCObject creation reports is used, and only the
		    // function name changes.
		    TorroVan.Messages.MCode message = new TorroVan.Messages.MCode();
		    
            // Prepare Call
            
            connection.CallSingle<TorroVan.Messages.MCode>(false, "Stats", "computeDCObjectAverageMonthlyCreationReport", new string [] {"reportDescription" }, new System.Type[] {typeof(TorroVan.Messages.MDCObjectUsageReport)}, new TorroVan.LowLevel.IMessage [] { reportDescription}, message);
            
            
            // Handle return type
            return message;
		}
        /// <summary>
		/// Calls the computeTaskReport function of the Stats Server Interface.
		/// </summary>
		/// <param name="reportDescription">reportDescription is of type TorroVan.Messages.MTaskReport</param>
		/// (Server Interface Documentation) This function launches the asynchronously computation of the TaskReport. The output format of this report is CSV. Two files are returned find_instance_2_users.csv  which summarise all end users involved in the knowledge node finding activities, and find_instance_2_itemDCObjects.csv which summarise for each individual end users, the DC objects that they have created during this period. In both files columns are separated by the ',' character. Configuration a functionnal unit must be created during configuration for the task. Rights performTaskReport is required on this functional unit to launch this service.
		public static TorroVan.Messages.MCode ComputeTaskReport(TorroVan.Messages.MTaskReport reportDescription, TorroVan.LowLevel.Connection connection)
		{
		    // The returned MCode is the same instance that is passed to CallSingle here, so the
		    // caller receives whatever the connection leaves in it. The server documents this
		    // report as computed asynchronously and written as two comma-separated CSV files, so
		    // the code alone does not mean the report is finished.
		    TorroVan.Messages.MCode message = new TorroVan.Messages.MCode();
		    
            // Prepare Call
            
            connection.CallSingle<TorroVan.Messages.MCode>(false, "Stats", "computeTaskReport", new string [] {"reportDescription" }, new System.Type[] {typeof(TorroVan.Messages.MTaskReport)}, new TorroVan.LowLevel.IMessage [] { reportDescription}, message);
            
            
            // Handle return type
            return message;
		}
	}
}

namespace TorroVan.Services.API
{ 
	/// <summary>
	/// Static wrappers for the "StorageEngineCentera" server interface. The configuration is read
	/// through LoadConfiguration and written back whole through StoreConfiguration.
	/// </summary>
	public class StorageEngineCentera
	{
        // Should not be instantiated
        private StorageEngineCentera(){}
        
       /// <summary>
		/// Calls the loadConfiguration function of the StorageEngineCentera Server Interface.
		/// </summary>
		/// (Server Interface Documentation) The rights eSE_CONFIGURE and eSE_VIEWCONFIGURATION are required
		public static TorroVan.Messages.MCenteraConfiguration LoadConfiguration(TorroVan.LowLevel.Connection connection)
		{
		    // An empty MCenteraConfiguration is passed in to receive the result. The empty name,
		    // type and value arrays mean the server function takes no arguments.
		    TorroVan.Messages.MCenteraConfiguration message = new TorroVan.Messages.MCenteraConfiguration();
		    
            // Prepare Call
            
            connection.CallSingle<TorroVan.Messages.MCenteraConfiguration>(false, "StorageEngineCentera", "loadConfiguration", new string [] {}, new System.Type[] {}, new TorroVan.LowLevel.IMessage [] {}, message);
            
            
            // Handle return type
            return message;
		}
        /// <summary>
		/// Calls the storeConfiguration function of the StorageEngineCentera Server Interface.
		/// </summary>
		/// <param name="configuration">configuration is of type TorroVan.Messages.MCenteraConfiguration</param>
		/// (Server Interface Documentation) The rights eSE_CONFIGURE and eSE_MODIFYCONFIGURATION are required.
		public static void StoreConfiguration(TorroVan.Messages.MCenteraConfiguration configuration, TorroVan.LowLevel.Connection connection)
		{
		    // Prepare Call
            
            connection.CallNone(true, "StorageEngineCentera", "storeConfiguration", new string [] {"configuration" }, new System.Type[] {typeof(TorroVan.Messages.MCenteraConfiguration)}, new TorroVan.LowLevel.IMessage [] { configuration});
            
		}
	}
}

namespace TorroVan.Services.API
{ 
	/// <summary>
	/// Static wrappers for the "StorageEngines" server interface. Every state change
	/// (ActivateReadOnly, Desactivate, Reactivate) sends the engine code under the wire name
	/// "objid".
	/// </summary>
	public class StorageEngines
	{
        // Should not be instantiated
        private StorageEngines(){}
        
       /// <summary>
		/// Calls the searchCode function of the StorageEngines Server Interface.
		/// </summary>
		/// <param name="criteria">criteria is of type TorroVan.Messages.MStorageEngineSearchCriteria</param>
		/// (Server Interface Documentation) The right eSE_VIEW is required.
		public static System.Collections.Generic.IList<TorroVan.Messages.MCode> SearchCode(TorroVan.Messages.MStorageEngineSearchCriteria criteria, TorroVan.LowLevel.Connection connection)
		{
            // A fresh empty list is handed to CallList and that same instance is returned. Each
            // call therefore gets its own list, and a caller never shares results with an earlier
            // search.
            IList<TorroVan.Messages.MCode> message_list = new List<TorroVan.Messages.MCode>();
		    
            // Prepare Call
            
            connection.CallList<TorroVan.Messages.MCode>(false, "StorageEngines", "searchCode", new string [] {"criteria" }, new System.Type[] {typeof(TorroVan.Messages.MStorageEngineSearchCriteria)}, new TorroVan.LowLevel.IMessage [] { criteria}, message_list);
            
            
            // Handle return type
            return message_list;
		}
        /// <summary>
		/// Calls the searchInfo function of the StorageEngines Server Interface.
		/// </summary>
		/// <param name="criteria">criteria is of type TorroVan.Messages.MStorageEngineSearchCriteria</param>
		/// (Server Interface Documentation) The right eSE_VIEW is required.
		public static System.Collections.Generic.IList<TorroVan.Messages.MStorageEngineInfo> SearchInfo(TorroVan.Messages.MStorageEngineSearchCriteria criteria, TorroVan.LowLevel.Connection connection)
		{
            // The same MStorageEngineSearchCriteria is accepted by SearchCode, SearchInfo and
            // Count, so one criteria object can be used for a count and then for the matching
            // search.
            IList<TorroVan.Messages.MStorageEngineInfo> message_list = new List<TorroVan.Messages.MStorageEngineInfo>();
		    
            // Prepare Call
            
            connection.CallList<TorroVan.Messages.MStorageEngineInfo>(false, "StorageEngines", "searchInfo", new string [] {"criteria" }, new System.Type[] {typeof(TorroVan.Messages.MStorageEngineSearchCriteria)}, new TorroVan.LowLevel.IMessage [] { criteria}, message_list);
            
            
            // Handle return type
            return message_list;
		}
        /// <summary>
		/// Calls the count function of the StorageEngines Server Interface.
		/// </summary>
		/// <param name="criteria">criteria is of type TorroVan.Messages.MStorageEngineSearchCriteria</param>
		public static TorroVan.Messages.MInteger Count(TorroVan.Messages.MStorageEngineSearchCriteria criteria, TorroVan.LowLevel.Connection connection)
		{
		    // The count comes back wrapped in an MInteger message, not as a plain int. Callers
		    // read the value from the returned message.
		    TorroVan.Messages.MInteger message = new TorroVan.Messages.MInteger();
		    
            // Prepare Call
            
            connection.CallSingle<TorroVan.Messages.MInteger>(false, "StorageEngines", "count", new string [] {"criteria" }, new System.Type[] {typeof(TorroVan.Messages.MStorageEngineSearchCriteria)}, new TorroVan.LowLevel.IMessage [] { criteria}, message);
            
            
            // Handle return type
            return message;
		}
        /// <summary>
		/// Calls the load function of the StorageEngines Server Interface.
		/// </summary>
		/// <param name="id">id is of type TorroVan.Messages.MCode</param>
		/// (Server Interface Documentation) Everyone is able to load a storage engine, unless it was marked as invisible.
		public static TorroVan.Messages.MStorageEngineInfo Load(TorroVan.Messages.MCode id, TorroVan.LowLevel.Connection connection)
		{
		    // The result instance is created before the call and returned as is. According to the
		    // server, an engine marked as invisible cannot be loaded.
		    TorroVan.Messages.MStorageEngineInfo message = new TorroVan.Messages.MStorageEngineInfo();
		    
            // Prepare Call
            
            connection.CallSingle<TorroVan.Messages.MStorageEngineInfo>(false, "StorageEngines", "load", new string [] {"id" }, new System.Type[] {typeof(TorroVan.Messages.MCode)}, new TorroVan.LowLevel.IMessage [] { id}, message);
            
            
            // Handle return type
            return message;
		}
        /// <summary>
		/// Calls the activateReadOnly function of the StorageEngines Server Interface.
		/// </summary>
		/// <param name="tmpthisinstance">objid is of type TorroVan.Messages.MCode</param>
		/// (Server Interface Documentation) The right eSE_ACTIVATE_READ is required.
		public static void ActivateReadOnly(TorroVan.Messages.MCode tmpthisinstance, TorroVan.LowLevel.Connection connection)
		{
		    // Prepare Call
            
            connection.CallNone(true, "StorageEngines", "activateReadOnly", new string [] {"objid" }, new System.Type[] {typeof(TorroVan.Messages.MCode)}, new TorroVan.LowLevel.IMessage [] { tmpthisinstance});
            
		}
        /// <summary>
		/// Calls the desactivate function of the StorageEngines Server Interface.
		/// </summary>
		/// <param name="tmpthisinstance">objid is of type TorroVan.Messages.MCode</param>
		public static void Desactivate(TorroVan.Messages.MCode tmpthisinstance, TorroVan.LowLevel.Connection connection)
		{
		    // Prepare Call
            
            connection.CallNone(true, "StorageEngines", "desactivate", new string [] {"objid" }, new System.Type[] {typeof(TorroVan.Messages.MCode)}, new TorroVan.LowLevel.IMessage [] { tmpthisinstance});
            
		}
        /// <summary>
		/// Calls the reactivate function of the StorageEngines Server Interface.
		/// </summary>
		/// <param name="tmpthisinstance">objid is of type TorroVan.Messages.MCode</param>
		public static void Reactivate(TorroVan.Messages.MCode tmpthisinstance, TorroVan.LowLevel.Connection connection)
		{
		    // Prepare Call
            
            connection.CallNone(true, "StorageEngines", "reactivate", new string [] {"objid" }, new System.Type[] {typeof(TorroVan.Messages.MCode)}, new TorroVan.LowLevel.IMessage [] { tmpthisinstance});
            
		}
	}
}

namespace TorroVan.Services.API
{ 
	/// <summary>
	/// Static wrappers for the "StorageEngineTSM" server interface. Link and Unlink identify the
	/// engine by the wire name "objid" and the retention rule by "retentionDefinition".
	/// </summary>
	public class StorageEngineTSM
	{
        // Should not be instantiated
        private StorageEngineTSM(){}
        
       /// <summary>
		/// Calls the loadConfiguration function of the StorageEngineTSM Server Interface.
		/// </summary>
		/// (Server Interface Documentation) The rights eSE_CONFIGURE and eSE_VIEWCONFIGURATION are required
		public static TorroVan.Messages.MTSMConfiguration LoadConfiguration(TorroVan.LowLevel.Connection connection)
		{
		    // The call takes no arguments, so all three argument arrays are empty and must stay
		    // the same length.
		    TorroVan.Messages.MTSMConfiguration message = new TorroVan.Messages.MTSMConfiguration();
		    
            // Prepare Call
            
            connection.CallSingle<TorroVan.Messages.MTSMConfiguration>(false, "StorageEngineTSM", "loadConfiguration", new string [] {}, new System.Type[] {}, new TorroVan.LowLevel.IMessage [] {}, message);
            
            
            // Handle return type
            return message;
		}
        /// <summary>
		/// Calls the getManagementClassCode function of the StorageEngineTSM Server Interface.
		/// </summary>
		/// <param name="retentionDefinition">retentionDefinition is of type TorroVan.Messages.MCode</param>
		public static TorroVan.Messages.MCode GetManagementClassCode(TorroVan.Messages.MCode retentionDefinition, TorroVan.LowLevel.Connection connection)
		{
		    // The retention definition code goes out as the only argument, and the resulting
		    // management class code comes back in this new MCode instance.
		    TorroVan.Messages.MCode message = new TorroVan.Messages.MCode();
		    
            // Prepare Call
            
            connection.CallSingle<TorroVan.Messages.MCode>(false, "StorageEngineTSM", "getManagementClassCode", new string [] {"retentionDefinition" }, new System.Type[] {typeof(TorroVan.Messages.MCode)}, new TorroVan.LowLevel.IMessage [] { retentionDefinition}, message);
            
            
            // Handle return type
            return message;
		}
        /// <summary>
		/// Calls the storeConfiguration function of the StorageEngineTSM Server Interface.
		/// </summary>
		/// <param name="configuration">configuration is of type TorroVan.Messages.MTSMConfiguration</param>
		/// (Server Interface Documentation) The rights eSE_CONFIGURE and eSE_MODIFYCONFIGURATION are required.
		public static void StoreConfiguration(TorroVan.Messages.MTSMConfiguration configuration, TorroVan.LowLevel.Connection connection)
		{
		    // Prepare Call
            
            connection.CallNone(true, "StorageEngineTSM", "storeConfiguration", new string [] {"configuration" }, new System.Type[] {typeof(TorroVan.Messages.MTSMConfiguration)}, new TorroVan.LowLevel.IMessage [] { configuration});
            
		}
        /// <summary>
		/// Calls the search function of the StorageEngineTSM Server Interface.
		/// </summary>
		public static System.Collections.Generic.IList<TorroVan.Messages.MTSMManagementClass> Search(TorroVan.LowLevel.Connection connection)
		{
            // The list is created here and filled through CallList. The server search takes no
            // criteria, so the arrays are empty.
            IList<TorroVan.Messages.MTSMManagementClass> message_list = new List<TorroVan.Messages.MTSMManagementClass>();
		    
            // Prepare Call
            
            connection.CallList<TorroVan.Messages.MTSMManagementClass>(false, "StorageEngineTSM", "search", new string [] {}, new System.Type[] {}, new TorroVan.LowLevel.IMessage [] {}, message_list);
            
            
            // Handle return type
            return message_list;
		}
        /// <summary>
		/// Calls the link function of the StorageEngineTSM Server Interface.
		/// </summary>
		/// <param name="tmpthisinstance">objid is of type TorroVan.Messages.MCode</param>
		/// <param name="retentionDefinition">retentionDefinition is of type TorroVan.Messages.MCode</param>
		public static void Link(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MCode retentionDefinition, TorroVan.LowLevel.Connection connection)
		{
		    // Prepare Call
            
            connection.CallNone(true, "StorageEngineTSM", "link", new string [] {"objid", "retentionDefinition" }, new System.Type[] {typeof(TorroVan.Messages.MCode), typeof(TorroVan.Messages.MCode)}, new TorroVan.LowLevel.IMessage [] { tmpthisinstance, retentionDefinition});
            
		}
        /// <summary>
		/// Calls the unlink function of the StorageEngineTSM Server Interface.
		/// </summary>
		/// <param name="tmpthisinstance">objid is of type TorroVan.Messages.MCode</param>
		public static void Unlink(TorroVan.Messages.MCode tmpthisinstance, TorroVan.LowLevel.Connection connection)
		{
		    // Prepare Call
            
            connection.CallNone(true, "StorageEngineTSM", "unlink", new string [] {"objid" }, new System.Type[] {typeof(TorroVan.Messages.MCode)}, new TorroVan.LowLevel.IMessage [] { tmpthisinstance});
            
		}
	}
}

namespace TorroVan.Services.API
{ 
	/// <summary>
	/// Static wrappers for the "StorageEngineXAM" server interface. Its member names and shapes
	/// mirror StorageEngineTSM, but it uses XAM message types and management policies rather than
	/// classes.
	/// </summary>
	public class StorageEngineXAM
	{
        // Should not be instantiated
        private StorageEngineXAM(){}
        
       /// <summary>
		/// Calls the loadConfiguration function of the StorageEngineXAM Server Interface.
		/// </summary>
		/// (Server Interface Documentation) The rights eSE_CONFIGURE and eSE_VIEWCONFIGURATION are required
		public static TorroVan.Messages.MXAMConfiguration LoadConfiguration(TorroVan.LowLevel.Connection connection)
		{
		    // An empty MXAMConfiguration is passed in to receive the configuration. No arguments
		    // are sent.
		    TorroVan.Messages.MXAMConfiguration message = new TorroVan.Messages.MXAMConfiguration();
		    
            // Prepare Call
            
            connection.CallSingle<TorroVan.Messages.MXAMConfiguration>(false, "StorageEngineXAM", "loadConfiguration", new string [] {}, new System.Type[] {}, new TorroVan.LowLevel.IMessage [] {}, message);
            
            
            // Handle return type
            return message;
		}
        /// <summary>
		/// Calls the getManagementPolicyCode function of the StorageEngineXAM Server Interface.
		/// </summary>
		/// <param name="retentionDefinition">retentionDefinition is of type TorroVan.Messages.MCode</param>
		/// (Server Interface Documentation) This service needs EQUELLADMIN role
		public static TorroVan.Messages.MCode GetManagementPolicyCode(TorroVan.Messages.MCode retentionDefinition, TorroVan.LowLevel.Connection connection)
		{
		    // The result instance is created before the call and returned. According to the
		    // server, this service needs the EQUELLADMIN role.
		    TorroVan.Messages.MCode message = new TorroVan.Messages.MCode();
		    
            // Prepare Call
            
            connection.CallSingle<TorroVan.Messages.MCode>(false, "StorageEngineXAM", "getManagementPolicyCode", new string [] {"retentionDefinition" }, new System.Type[] {typeof(TorroVan.Messages.MCode)}, new TorroVan.LowLevel.IMessage [] { retentionDefinition}, message);
            
            
            // Handle return type
            return message;
		}
        /// <summary>
		/// Calls the storeConfiguration function of the StorageEngineXAM Server Interface.
		/// </summary>
		/// <param name="configuration">configuration is of type TorroVan.Messages.MXAMConfiguration</param>
		/// (Server Interface Documentation) The rights eSE_CONFIGURE and eSE_MODIFYCONFIGURATION are required.
		public static void StoreConfiguration(TorroVan.Messages.MXAMConfiguration configuration, TorroVan.LowLevel.Connection connection)
		{
		    // Prepare Call
            
            connection.CallNone(true, "StorageEngineXAM", "storeConfiguration", new string [] {"configuration" }, new System.Type[] {typeof(TorroVan.Messages.MXAMConfiguration)}, new TorroVan.LowLevel.IMessage [] { configuration});
            
		}
        /// <summary>
		/// Calls the search function of the StorageEngineXAM Server Interface.
		/// </summary>
		/// (Server Interface Documentation) This service needs EQUELLADMIN role
		public static System.Collections.Generic.IList<TorroVan.Messages.MXAMManagementPolicy> Search(TorroVan.LowLevel.Connection connection)
		{
            // A new list is created for each call and returned after CallList. According to the
            // server, this search needs the EQUELLADMIN role.
            IList<TorroVan.Messages.MXAMManagementPolicy> message_list = new List<TorroVan.Messages.MXAMManagementPolicy>();
		    
            // Prepare Call
            
            connection.CallList<TorroVan.Messages.MXAMManagementPolicy>(false, "StorageEngineXAM", "search", new string [] {}, new System.Type[] {}, new TorroVan.LowLevel.IMessage [] {}, message_list);
            
            
            // Handle return type
            return message_list;
		}
        /// <summary>
		/// Calls the link function of the StorageEngineXAM Server Interface.
		/// </summary>
		/// <param name="tmpthisinstance">objid is of type TorroVan.Messages.MCode</param>
		/// <param name="retentionDefinition">retentionDefinition is of type TorroVan.Messages.MCode</param>
		public static void Link(TorroVan.Messages.MCode tmpthisinstance, TorroVan.Messages.MCode retentionDefinition, TorroVan.LowLevel.Connection connection)
		{
		    // Prepare Call
            
            connection.CallNone(true, "StorageEngineXAM", "link", new string [] {"objid", "retentionDefinition" }, new System.Type[] {typeof(TorroVan.Messages.MCode), typeof(TorroVan.Messages.MCode)}, new TorroVan.LowLevel.IMessage [] { tmpthisinstance, retentionDefinition});
            
		}
        /// <summary>
		/// Calls the unlink function of the StorageEngineXAM Server Interface.
		/// </summary>
		/// <param name="tmpthisinstance">objid is of type TorroVan.Messages.MCode</param>
		public static void Unlink(TorroVan.Messages.MCode tmpthisinstance, TorroVan.LowLevel.Connection connection)
		{
		    // Prepare Call
            
            connection.CallNone(true, "StorageEngineXAM", "unlink", new string [] {"objid" }, new System.Type[] {typeof(TorroVan.Messages.MCode)}, new TorroVan.LowLevel.IMessage [] { tmpthisinstance});
            
		}
	}
}
