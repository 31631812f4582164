using System;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Reflection;
using System.Collections.Generic;
using Microsoft.VisualBasic;
using Zendelor.WOM.Interop;
using Zendelor.WOMC.Interop;
using Document = Zendelor.WOMC.Interop.Document;
using Zendelor.LibDGraph2.Interop;
using Zendelor.DCore.Interop;
using Zendelor.DCID.Interop;

namespace Zendelor.WomStatistics.Utils
{
	/// <summary>
	/// Script helper for extended statistics capturing into WOM reporting tables.
	/// </summary>
	[ComVisible(false)]
	public class Helper : IDisposable
	{		
		private int _usedConnId = -1;

		#region Member variables
		// cache section data
		private bool _statisticsEnabled = false;

		// cache the document property names used for business identifier
		private string _batchIdPropName;
		private string _unitIdPropName;
		private string _docIdPropName;

		// WOM wrapper objects
		private Zendelor.WOM.Interop.System _womSystem;
		private Zendelor.WOM.Interop.ConfigurationRepository womCfgRep;
		private Zendelor.WOM.Interop.Statistics _womStatistics;
		private Zendelor.WOM.Interop.DocumentRepository _womDocRep;

		// usertable ids of the Clients and ClientParameters tables
		private int _tableClients;
		private int _tableClientParameters;
		#endregion

		#region Imported DLL functions
		/// <summary>
		/// Windows API 
		/// Blockwise output to debug stream
		/// All strings are at most 4KB in length.
		/// The system adds a newline character upon call.
		/// </summary>
		/// <param name="lpOutputString">string to be written.</param>
		[DllImport("kernel32.dll")] private static extern void OutputDebugString(string lpOutputString); 
		#endregion

		#region Constructor
		/// <summary>
		/// Default constructor
		/// </summary>
		public Helper()
		{
			safeTrace("ctor", "");
			safeTrace("ctor", "assembly=" + this.GetType().Assembly.Location + " fullname=" + this.GetType().Assembly.FullName);
		}	
		#endregion
			
		#region Public methods (WomStatistics.Utils.Helper interface)
		/// <summary>
		/// Check whether a feature is supported
		/// </summary>
		/// <param name="feature">feature</param>
		/// <returns>supported or not</returns>
		public bool SupportsFeature(SupportedFeature feature)
		{
			switch (feature)
			{
				case SupportedFeature.None: 
					return true;

				case SupportedFeature.StatisticsV4: 
					return true;

				case SupportedFeature.CidManagement:
					return true;

				case SupportedFeature.ModuleManagement:
					return true;
			}

			// unknown feature
			return false;
		}

		/// <summary>
		/// Process a new or changed WOM connection and initialize helper instance
		/// accordingly.
		///   - WOM version must be at least 2.1.2 for extended statistics support
		///   - WOM statistics engine shall be enabled
		///   - retrieve business key document property names from document metadata
		///   - retrieve table ids required to query clients and clientparameters table
		///   
		///  This interal method stores the preconditions required by most other interface
		///  methods in this utility class.
		/// </summary>
		/// <param name="connId">WOM connection id</param>
		private void processConnection(int connId)
		{
			// if client provides the same connection id, there is no need to reinitialize our WOM wrapper objects
			if (_usedConnId == connId)
				return;

			// init varibles (enables default enabled)
			_batchIdPropName = null;
			_unitIdPropName = null;
			_docIdPropName = null;
			_statisticsEnabled = false;

			// store system object just used for API version check
			_womSystem = new Zendelor.WOM.Interop.SystemClass();

			// WOM V2.1.2 or above is required to support this API in case of statistics only
			int apiVersion = Convert.ToInt32(_womSystem.GetServerParameter("InterfaceVersion"));

			if (apiVersion >= 212)
			{
				// always release old stats instance, if present
				if (_womStatistics != null)
					if (Marshal.IsComObject(_womStatistics)) Marshal.ReleaseComObject(_womStatistics);

				_womStatistics = new StatisticsClass();

				// query server setting WOM V2.1.2
				// determines if V4 statistics engine is enabled
				_statisticsEnabled = _womStatistics.GetStatisticsEnabled();
			}
			else
			{
				safeTrace("processConnection", "wom interface too old: " + apiVersion);
			}
			if (!_statisticsEnabled)
			{
				safeTrace("processConnection", "statistics not enabled");
				// always release old stats instance, if present
				if (_womStatistics != null)
					if (Marshal.IsComObject(_womStatistics)) Marshal.ReleaseComObject(_womStatistics);

				return;
			}

			// store doc repository
			_womDocRep = new DocumentRepositoryClass();

			// define and retrieve property column infos (define big arrays of objects to 
			// generically request column information from bcs)

			// WOM semantics for EDocumentPropertyView: 
			//  <= 0 user defined document properties, NOT PART OF "CORE" SCHEMA    (1)
			//  >  0 (negative) visible to the end user, PART OF THE "CORE" SCHEMA  (2)
			//  >  1 basic document property                                        (3)

			TDOCPROPERTYINFO[] colInfos;	// returned column info structure
			int entry;	// enumeration loop counter

			// retrieve document properties of a document (entry 1)
			colInfos = new TDOCPROPERTYINFO[0];
            _womDocRep.GetDocumentProperties(connId, 1, ref colInfos);
			for (entry = 0; entry < colInfos.Length; ++entry)
				if (colInfos[entry].eViewPriority == EDOCPROPVIEW.EDOCPROPVIEW_BASIC)
					_docIdPropName = colInfos[entry].sName;

			// retrieve document properties of an unit (entry 2)
			colInfos = new TDOCPROPERTYINFO[0];
			_womDocRep.GetDocumentProperties(connId, 2, ref colInfos);
			for (entry = 0; entry < colInfos.Length; ++entry)
				if (colInfos[entry].eViewPriority == EDOCPROPVIEW.EDOCPROPVIEW_BASIC)
					_unitIdPropName = colInfos[entry].sName;

			// retrieve document properties of a batch (entry 3)
			colInfos = new TDOCPROPERTYINFO[0];
			_womDocRep.GetDocumentProperties(connId, 3, ref colInfos);
			for (entry = 0; entry < colInfos.Length; ++entry)
				if (colInfos[entry].eViewPriority == EDOCPROPVIEW.EDOCPROPVIEW_BASIC)
					_batchIdPropName = colInfos[entry].sName;


			// get the usertable ids required to query value rows in client and config tables
			womCfgRep = new ConfigurationRepositoryClass();

			// retrieve usertables and table metadata (expensive WOM operation)
			object paramTableNameArray = null;
			object paramTableViewArray = null;
			object paramTableIdArray = null;
			object paramNoOfRowsArray = null;

			womCfgRep.GetUserTableList(connId, 
				ref paramTableNameArray, 
				ref paramTableViewArray, 
				ref paramNoOfRowsArray,
				ref paramTableIdArray
				);

			object[] tableNameArray = (object[])paramTableNameArray;
			object[] tableIdArray = (object[])paramTableIdArray;

			// we need to find Clients and ClientParameters table
			for (int tableNameIdx = 0; tableNameIdx < tableNameArray.Length; ++tableNameIdx)
			{
				if ((string)tableNameArray[tableNameIdx] == "Clients")
					_tableClients = (int)tableIdArray[tableNameIdx];

				if ((string)tableNameArray[tableNameIdx] == "ClientParameters")
					_tableClientParameters = (int)tableIdArray[tableNameIdx];
			}

			if (_tableClients == 0)
				throw new InvalidOperationException("Missing WOM Clients table");

			if (_tableClientParameters == 0)
				throw new InvalidOperationException("Missing WOM ClientParameters table");

			// remeber connection id for quick access in methods below
			_usedConnId = connId;
		}

		/// <summary>
		/// Check if extended statistics engine is enabled in WOM server
		/// </summary>
		/// <param name="womConnectionId">WOM connection</param>
		/// <returns>true if enabled</returns>
		public bool StatisticsEnabled(int womConnectionId)
		{
			processConnection(womConnectionId);

			return _statisticsEnabled;
		}

		/// <summary>
		/// Register batch processing context
		/// </summary>
		/// <param name="womConnectionId">WOM connection</param>
		/// <param name="batch">WOM document</param>
		/// <param name="client">client name or business process identifier</param>
		/// <param name="cfg">configuration name, version or business process configuration instance</param>
		public void RegisterBatchContext(int womConnectionId, Document batch, 
			string client, string cfg)
		{
			RegisterBatchContext(
				womConnectionId, 
				batch.DocId, 
				client, 
				cfg,
				(!string.IsNullOrEmpty(_batchIdPropName) && batch.PropExpMode == EDOCPROPEXPANSION.EDOCPROPEXPANSION_UNITS && batch.get_PropertySize(_batchIdPropName) > 0 ? ((object)batch.get_PropertyValue(_batchIdPropName)).ToString() : null));
		}

		/// <summary>
		/// Register batch processing context
		/// </summary>
		/// <param name="womConnectionId">WOM connection</param>
		/// <param name="batchId">WOM document Id</param>
		/// <param name="client">client name or business process identifier</param>
		/// <param name="cfg">configuration name, version or business process configuration instance</param>
		/// <param name="batchName">optional fixed batch identifier</param>
		public void RegisterBatchContext(int womConnectionId, int batchId, 
			string client, string cfg, string batchName)
		{
			processConnection(womConnectionId);
			if (!_statisticsEnabled)
				return;

			// build the required LibDGraph2 data structure conforming to statistics DTD v1.0
			DGraph dgraph = new DGraphClass();
			DNode statOps = dgraph.CreateDescendant("StatOps");
			DNode statOp = statOps.CreateChild("StatOp", false).CreateDescendant("OpUpdateBatch[@v=\"1\"]");

			statOp.CreateChild("Id", false)
				.SetValueInt(batchId);

			if (!string.IsNullOrEmpty(client))
				statOp.CreateChild("Client", false)
					.SetValueString(client);

			if (!string.IsNullOrEmpty(cfg))
				statOp.CreateChild("Cfg", false)
					.SetValueString(cfg);

			if (!string.IsNullOrEmpty(batchName))
				statOp.CreateChild("Name", false)
					.SetValueString(batchName);


			// serialize the data structure into a binary buffer
			byte[] buffer = dgraph.SaveToXMLBuffer();

			// hand it over to the WOM statistics engine
			_womStatistics.ProcessStatOpPack(womConnectionId, ref buffer);
		}

		/// <summary>
		/// Register unit processing context 
		/// </summary>
		/// <param name="womConnectionId">WOM connection</param>
		/// <param name="unit">WOM unit instance</param>
		/// <param name="batchId">Batch Id the unit is assigned to</param>
		public void RegisterUnitContext(int womConnectionId, Document unit, int batchId)
		{
			RegisterUnitContext(
				womConnectionId, 
				unit.DocId, 
				((DateTime)unit.get_PropertyValue("BirthDate")).ToOADate(), 
				batchId);
		}

		/// <summary>
		/// Register unit processing context 
		/// </summary>
		/// <param name="womConnectionId">WOM connection</param>
		/// <param name="unitId">WOM unit Id</param>
		/// <param name="birthDate">
		/// automation date conversion of .NET DateTime birth date as created or 
		/// inherited by unit from corresponding batch
		/// </param>
		/// <param name="batchId">Batch Id the unit is assigned to</param>
		public void RegisterUnitContext(int womConnectionId, int unitId, 
			double birthDate, int batchId)
		{
			processConnection(womConnectionId);
			if (!_statisticsEnabled)
				return;

			// build the required LibDGraph2 data structure conforming to statistics DTD v1.0
			DGraph dgraph = new DGraphClass();
			DNode statOps = dgraph.CreateDescendant("StatOps");
			DNode statOp = statOps.CreateChild("StatOp", false).CreateDescendant("OpRegisterUnit[@v=\"1\"]");

			statOp.CreateChild("Id", false).SetValueInt(unitId);
			statOp.CreateChild("BatchId", false).SetValueInt(batchId);
			statOp.CreateChild("BirthDate", false).SetValueDateTime(birthDate);

			// serialize the data structure into a binary buffer
			byte[] buffer = dgraph.SaveToXMLBuffer();

			// hand it over to the WOM statistics engine
			_womStatistics.ProcessStatOpPack(womConnectionId, ref buffer);
		}

		/// <summary>
		/// Register document processing context 
		/// </summary>
		/// <param name="womConnectionId">WOM connection</param>
		/// <param name="doc">WOM document instance</param>
		/// <param name="batchId">Batch Id the document is assigned to</param>
		/// <param name="unitId">Unit Id the document is assigned to</param>
		public void RegisterDocContext(int womConnectionId, Document doc, 
			int batchId, int unitId)
		{
			RegisterDocContext(
				womConnectionId, 
				doc.DocId, 
				((DateTime)doc.get_PropertyValue("BirthDate")).ToOADate(), 
				batchId, 
				unitId);
		}

		/// <summary>
		/// Register document processing context 
		/// </summary>
		/// <param name="womConnectionId">WOM connection</param>
		/// <param name="docId">WOM document id</param>
		/// <param name="birthDate">
		/// automation date conversion of .NET DateTime birth date as created or 
		/// inherited by doc from corresponding batch
		/// </param>
		/// <param name="batchId">Batch Id the doc is assigned to</param>
		/// <param name="unitId">Unit Id the doc is assigned to</param>
		public void RegisterDocContext(int womConnectionId, int docId, double birthDate, 
			int batchId, int unitId)
		{
			processConnection(womConnectionId);
			if (!_statisticsEnabled)
				return;

			// build the required LibDGraph2 data structure conforming to statistics DTD v1.0
			DGraph dgraph = new DGraphClass();
			DNode statOps = dgraph.CreateDescendant("StatOps");
			DNode statOp = statOps.CreateChild("StatOp", false).CreateDescendant("OpRegisterDoc[@v=\"1\"]");

			statOp.CreateChild("Id", false).SetValueInt(docId);
			statOp.CreateChild("BatchId", false).SetValueInt(batchId);
			statOp.CreateChild("UnitId", false).SetValueInt(unitId);
			statOp.CreateChild("BirthDate", false).SetValueDateTime(birthDate);

			// serialize the data structure into a binary buffer
			byte[] buffer = dgraph.SaveToXMLBuffer();

			// hand it over to the WOM statistics engine
			_womStatistics.ProcessStatOpPack(womConnectionId, ref buffer);
		}

		/// <summary>
		/// Update document tree processing context
		/// </summary>
		/// <param name="womConnectionId">WOM connection</param>
		/// <param name="batchId">Batch Id the doc is assigned to</param>
		/// <param name="client">client</param>
		/// <param name="cfg">cfg</param>
		/// <param name="trashed">value of flag indicating that batch has been trashed or renamed from #TRASH#</param>
		public void RegisterDocTreeAsTrashed(int womConnectionId, int batchId, string client, string cfg, bool trashed)
		{
			processConnection(womConnectionId);
			if (!_statisticsEnabled)
				return;

			// build the required LibDGraph2 data structure conforming to statistics DTD v1.0
			DGraph dgraph = new DGraphClass();
			DNode statOps = dgraph.CreateDescendant("StatOps");

			int[] unitIds = new int[0];

			// retrieve all unit ids belonging to a batch
			if (_womDocRep.GetDocumentList(womConnectionId, 
				(int)EDOCLEVEL.EDOCLEVEL_DOCUMENT, 
				"ParentId=" + batchId, 
				null, 
				ref unitIds))
			{
				// iterate over all retrieved unit ids
				foreach (int unitid in unitIds)
				{
					int[] docIds = new int[0];

					// retrieve all document ids of a unit
					if (_womDocRep.GetDocumentList(womConnectionId, 
						(int)EDOCLEVEL.EDOCLEVEL_PAGE, 
						"ParentId=" + unitid, 
						null, 
						ref docIds))
					{
                        // iterate over all retrieved document ids
						foreach (int docId in docIds)
						{
							// create business statistics operation for document id
							DNode statDocOp = statOps.CreateChild("StatOp", false).CreateDescendant("OpUpdateDoc[@v=\"1\"]");
							statDocOp.CreateChild("Id", false).SetValueInt(docId);
							statDocOp.CreateChild("BatchId", false).SetValueInt(batchId);
							statDocOp.CreateChild("UnitId", false).SetValueInt(unitid);
							statDocOp.CreateChild("Trashed", false).SetValueBool(trashed);
						}
					}
				}

				// iterate over all retrieved unit ids
				foreach (int unitid in unitIds)
				{
					// create business statistics operation for unit id
					DNode statUnitOp = statOps.CreateChild("StatOp", false).CreateDescendant("OpUpdateUnit[@v=\"1\"]");
					statUnitOp.CreateChild("Id", false).SetValueInt(unitid);
					statUnitOp.CreateChild("BatchId", false).SetValueInt(batchId);
					statUnitOp.CreateChild("Trashed", false).SetValueBool(trashed);
				}
			}

			// create business statistics operation for batch id
			DNode statOp = statOps.CreateChild("StatOp", false).CreateDescendant("OpUpdateBatch[@v=\"1\"]");

			statOp.CreateChild("Id", false)
				.SetValueInt(batchId);

			if (!string.IsNullOrEmpty(client))
				statOp.CreateChild("Client", false).SetValueString(client);

			if (!string.IsNullOrEmpty(cfg))
				statOp.CreateChild("Cfg", false).SetValueString(cfg);

			statOp.CreateChild("Trashed", false).SetValueBool(trashed);

			// serialize the data structure into a binary buffer
			byte[] buffer = dgraph.SaveToXMLBuffer();

			// hand it over to the WOM statistics engine
			_womStatistics.ProcessStatOpPack(womConnectionId, ref buffer);
		}

		/// <summary>
		/// Map a super document state to the enumeration value used in extended statistics
		/// </summary>
		/// <param name="docState">DCore document state</param>
		/// <param name="errorState">DCore error state</param>
		/// <returns>Equivalent Classification utilized in extended statistics</returns>
		private EStatisticsDocState mDocState2StatisticsDocState(EDocState docState, EErrorState errorState)
		{
			// a failed error state has highest priority
			if (errorState == EErrorState.EERROR_FAILED)
				return EStatisticsDocState.Failed;

			// otherwise map simple document state as defined by DCore
			switch (docState)
			{
				case EDocState.EDOCSTATE_NEW:
					return EStatisticsDocState.New;

				case EDocState.EDOCSTATE_HARVESTED:
					return EStatisticsDocState.Harvested;
				
				case EDocState.EDOCSTATE_IDENTIFIED: 
					return EStatisticsDocState.Identified;
					
				case EDocState.EDOCSTATE_DATAVALIDATED:
					return EStatisticsDocState.DataValidated;

				case EDocState.EDOCSTATE_VERIFIED: 
					return EStatisticsDocState.Verified;

				case EDocState.EDOCSTATE_EXPORTED:
					return EStatisticsDocState.Exported;
					
				case EDocState.EDOCSTATE_RECOGNIZED:
					// for backward compatibility with K5 statistics a DocState Recognized with ErrorState VALIDATION should 
					// be counted as document in error
					if (errorState != EErrorState.EERROR_VALIDATION)
						return EStatisticsDocState.Recognized;
					else
						return EStatisticsDocState.ValidationFailed;

				default: 
					throw new ArgumentException("unknown superdoc state " + docState, "docState");
			}
		}

		/// <summary>
		/// Register superdoc DocState change
		/// </summary>
		/// <param name="womConnectionId">WOM connection</param>
		/// <param name="womDoc">WOM document State</param>
		/// <param name="batchId">Batch Id the doc is assigned to, only required for docLevel = Unit and docLevel = Document</param>
		public void RegisterSuperDocStateChange(int womConnectionId, Document womDoc, int batchId)
		{
			RegisterSuperDocStateChange(
				womConnectionId, 
				womDoc, 
				batchId, 
				mDocState2StatisticsDocState(
				(EDocState)womDoc.DocState,
				(EErrorState)womDoc.DocError));
		}

		/// <summary>
		/// Register superdoc DocState change
		/// </summary>
		/// <param name="womConnectionId">WOM connection</param>
		/// <param name="womDoc">WOM document State</param>
		/// <param name="batchId">Batch Id the doc is assigned to, only required for <paramref name="womDoc">womDoc</paramref>.LevelId = Unit and <paramref name="womDoc">womDoc</paramref>.LevelId = Document</param>
		/// <param name="statDocState">statistics document state</param>
		public void RegisterSuperDocStateChange(int womConnectionId, Document womDoc, int batchId, EStatisticsDocState statDocState)
		{
			processConnection(womConnectionId);
			if (!_statisticsEnabled)
				return;

			if (womDoc.LevelId > (int)EDOCLEVEL.EDOCLEVEL_BATCH
				|| womDoc.LevelId < (int)EDOCLEVEL.EDOCLEVEL_PAGE)
				throw new ArgumentException("invalid superdoc level " + (womDoc.LevelId), "womDoc");

			// build the required LibDGraph2 data structure conforming to statistics DTD v1.0
			DGraph dgraph = new DGraphClass();
			DNode statOps = dgraph.CreateDescendant("StatOps");
			DNode statOp = null;
			switch (womDoc.LevelId)
			{
				case (int)EDOCLEVEL.EDOCLEVEL_PAGE: 
					statOp = statOps.CreateChild("StatOp", false).CreateDescendant("OpRegDSC[@v=\"1\"]");
					statOp.CreateChild("BatchId", false).SetValueInt(batchId);
					break;
				
				case (int)EDOCLEVEL.EDOCLEVEL_DOCUMENT: 
					statOp = statOps.CreateChild("StatOp", false).CreateDescendant("OpRegUSC[@v=\"1\"]");
					statOp.CreateChild("BatchId", false).SetValueInt(batchId);
					break;
				
				case (int)EDOCLEVEL.EDOCLEVEL_BATCH: 
					// no batch id required for the batch itself
					statOp = statOps.CreateChild("StatOp", false).CreateDescendant("OpRegBSC[@v=\"1\"]");
					break;
			}

			statOp.CreateChild("DocId", false).SetValueInt(womDoc.DocId);

			statOp.CreateChild("DocStateId", false).SetValueInt((int)statDocState);

			// serialize the data structure into a binary buffer
			byte[] buffer = dgraph.SaveToXMLBuffer();

			// hand it over to the WOM statistics engine
			_womStatistics.ProcessStatOpPack(womConnectionId, ref buffer);
		}

		/// <summary>
		/// Register workflow action that triggers a timeout transition
		/// </summary>
		/// <param name="womConnectionId">WOM connection</param>
		/// <param name="queueName">workflow queue name</param>
		/// <param name="batch">WOM batch document instance</param>
		/// <param name="jobId">WOM workflow job id</param>
		/// <param name="jobType">enum defining type of transition</param>
		/// <param name="jobCommand">transition command</param>
		/// <param name="jobResult">transition result or exit state</param>
		/// <param name="jobPriority">priority of the queue</param>
		/// <param name="jobComment">optional job comment on worke item</param>
		public void RegisterWorkflowAction(int womConnectionId, string queueName,
			Document batch, int jobId, JobType jobType, int jobCommand, 
			int jobResult, int jobPriority, string jobComment)
		{
			if (jobType != JobType.JobTimeout)
				throw new ArgumentException("invalid jobType value " + jobType, "jobType");

			if (batch.LevelId != (int)EDOCLEVEL.EDOCLEVEL_BATCH)
				throw new ArgumentException("invalid superdoc level " + (batch.LevelId), "batch");

			processConnection(womConnectionId);
			if (!_statisticsEnabled)
				return;

			// build the required LibDGraph2 data structure conforming to statistics DTD v1.0
			DGraph dgraph = new DGraphClass();
			DNode statOps = dgraph.CreateDescendant("StatOps");
			DNode statOp = statOps.CreateChild("StatOp", false).CreateDescendant("OpAddWorkflowLog[@v=\"1\"]");

			statOp.CreateChild("Queue", false).SetValueString(queueName);
			statOp.CreateChild("BatchId", false).SetValueInt(batch.DocId);
			statOp.CreateChild("JobId", false).SetValueInt(jobId);
			statOp.CreateChild("JobType", false).SetValueInt((int)jobType);
			statOp.CreateChild("JobCommand", false).SetValueInt(jobCommand);
			statOp.CreateChild("JobResult", false).SetValueInt(jobResult);
			statOp.CreateChild("JobPriority", false).SetValueInt(jobPriority);

			if (!string.IsNullOrEmpty(jobComment))
				statOp.CreateChild("JobComment", false).SetValueString(jobComment);

			statOp.CreateChild("DocStateId", false).
				SetValueInt((int)mDocState2StatisticsDocState(
				(EDocState)batch.DocState, 
				(EErrorState)batch.DocError));

			// serialize the data structure into a binary buffer
			byte[] buffer = dgraph.SaveToXMLBuffer();

			if (Marshal.IsComObject(dgraph)) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(dgraph);
			dgraph = null;

			// hand it over to the WOM statistics engine
			_womStatistics.ProcessStatOpPack(womConnectionId, ref buffer);
		}

		/// <summary>
		/// Check if statistics are suppressed by the cid configuration
		/// </summary>
		/// <param name="cid">the cid to check</param>
		/// <returns>true if suppressed</returns>
		public bool IsStatisticsSuppressedByCID(CID cid)
		{
			bool suppressStatistics = false;
			DGraph personalConfigCustomNode = cid.BaseConfiguration.get_CustomNode(csCidStatisticsCustomNode);
			if (personalConfigCustomNode != null)
			{
				// check hardcoded value 
				DNode suppressNode = personalConfigCustomNode.GetDescendant(csCidStatisticslSuppressDataCollection);
				if (suppressNode != null)
				{
					// if set to true, suppress collection on creation, false has no further meaning
					// since we never want to override a suppress setting not initiated by us
					suppressStatistics = suppressNode.GetValueBool();
				}
				if (Marshal.IsComObject(personalConfigCustomNode)) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(personalConfigCustomNode);
			}

			// hardcoded detection of specific client name
			if (!suppressStatistics &&
				cid.Control.Client == "@@@Zendelor@@@XYZ@@Detection_1.0.1.6")
			{
				// Detection evaluation must not include cursor related information to give
				// consistent evaluation result
				suppressStatistics = true;
			}

			return suppressStatistics;
		}
		
		/// <summary>
		/// Check if the base config part of the given CID contains a custom node with contents that requires special statistics handling.
		/// </summary>
		/// <param name="cid">the cid to check</param>
		/// <returns>true, if CID contains the statistics node</returns>
		public bool IsStatisticsNodeInCID(CID cid)
		{
			DGraph personalConfigCustomNode = cid.BaseConfiguration.get_CustomNode(csCidStatisticsCustomNode);
			bool statisticsNodeInCID = false;
			if (personalConfigCustomNode != null)
			{
				statisticsNodeInCID = true;
				if (Marshal.IsComObject(personalConfigCustomNode)) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(personalConfigCustomNode);
			}
		
			return statisticsNodeInCID;
		}

		/// <summary>
		/// Remove the custom node from the base config part of the given CID.
		/// </summary>
		/// <param name="cid">the cid to update</param>
		public void PurgeStatisticsNodeInCID(CID cid)
		{
			cid.BaseConfiguration.set_CustomNode(csCidStatisticsCustomNode, (DGraph)null);
		}

		/// <summary>
		/// Create and set the custom node in the base config part of the given CID.
		/// </summary>
		/// <param name="cid">the cid to update</param>
		/// <param name="suppressStatistics">supprerss statistics also for LayoutAdmin and other modules that respect CID flag</param>
		/// <param name="suppressedFields">a collection of document property names that must not be captureds)</param>
		public void SetStatisticsCfgInCID(CID cid, bool suppressStatistics, List<string> suppressedFields)
		{
			DGraph customNodeContainer = cid.BaseConfiguration.get_CustomNode(csCidStatisticsCustomNode);
			if (customNodeContainer == null)
			{
				// create missing custom node container
				customNodeContainer = new DGraphClass();
			}

			// set suppressed collection flag in the custom node
			customNodeContainer.CreateDescendant(csCidStatisticslSuppressDataCollection).SetValueBool(suppressStatistics);

			// clear and set suppressed fields comma separated in the custom node
			if (suppressedFields == null || suppressedFields.Count == 0)
			{
				customNodeContainer.RemoveDescendant(csCidStatisticsSuppressedFields);
			}
			else
			{
				string suppressedFieldsAsCommaList = Strings.Join(suppressedFields.ConvertAll(s => s.Trim()).ToArray(), ",");
				customNodeContainer.CreateDescendant(csCidStatisticsSuppressedFields).SetValueString(suppressedFieldsAsCommaList);
			}

			// write back updated custom node
			cid.BaseConfiguration.set_CustomNode(csCidStatisticsCustomNode, customNodeContainer);

			if (Marshal.IsComObject(customNodeContainer)) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(customNodeContainer);
		}

		/// <summary>
		/// Reads a comma separated list of suppressed fields from CID.
		/// </summary>
		/// <param name="cid">the cid to inspect</param>
		/// <returns>list of suppressed fields or empty list</returns>
		public List<string> GetSuppressedFieldsFromCid(CID cid)
		{
			List<string> suppressedFields = new List<string>();
			DGraph statisticsTree = cid.BaseConfiguration.get_CustomNode(csCidStatisticsCustomNode);
			if (statisticsTree == null)
				return suppressedFields;

			try
			{
				DNode suppressedFieldsNode = statisticsTree.GetDescendant(csCidStatisticsSuppressedFields);
				if (suppressedFieldsNode == null || suppressedFieldsNode.DataTypeEnum != EDatatypes.EDATATYPES_STRING)
					return suppressedFields;

				string suppressedFieldsAsCommaSeparatedList = suppressedFieldsNode.GetValueString().Trim();
				if (string.IsNullOrEmpty(suppressedFieldsAsCommaSeparatedList))
					return suppressedFields;

				// split at comma and remove empty items and white space
				string[] fldArray = suppressedFieldsAsCommaSeparatedList.Split(new char[] {','}, StringSplitOptions.RemoveEmptyEntries);
				if (fldArray == null || fldArray.Length == 0)
					return suppressedFields;

				// convert array to list and remove whitespace in all list items
				return new List<string>(fldArray).ConvertAll(s => s.Trim());
			}
			finally
			{
				if (Marshal.IsComObject(statisticsTree)) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(statisticsTree);
			}
		}

		/// <summary>
		/// Update the configuration table by creating a configuration row for the 
		/// benefit of the materialized business performance start view
		/// </summary>
		/// <param name="womConnectionId">WOM connection id</param>
		/// <param name="cid">the applied CID to get the configuration name and version</param>
		public void RegisterConfiguration(int womConnectionId, CID cid)
		{
			string suppressedFields = null;
			DGraph personalConfigCustomNode = cid.BaseConfiguration.get_CustomNode(csCidStatisticsCustomNode);
			if (personalConfigCustomNode != null)
			{
				// check hardcoded value 
				DNode suppressNode = personalConfigCustomNode.GetDescendant(csCidStatisticsSuppressedFields);
				if (suppressNode != null && suppressNode.DataTypeEnum == EDatatypes.EDATATYPES_STRING)
				{
					suppressedFields = suppressNode.GetValueString().Trim();
				}
				if (Marshal.IsComObject(personalConfigCustomNode)) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(personalConfigCustomNode);
			}
	
			processConnection(womConnectionId);
			if (!_statisticsEnabled)
				return;

			// build the required LibDGraph2 data structure conforming to statistics DTD v1.0
			DGraph dgraph = new DGraphClass();
			DNode statOps = dgraph.CreateDescendant("StatOps");
			DNode statOp = statOps.CreateChild("StatOp", false).CreateDescendant("OpRegisterConfiguration[@v=\"1\"]");

			statOp.CreateChild("Client", false).SetValueString(cid.Control.Client);

			string cfgVersion = string.Format("#{0}.{1}.{2}", 
				cid.Control.CurrentVersion.Major, 
				cid.Control.CurrentVersion.Minor, 
				cid.Control.CurrentVersion.Revision);

			statOp.CreateChild("Cfg", false).SetValueString(cfgVersion);

			if (!string.IsNullOrEmpty(suppressedFields))
				statOp.CreateChild(csCidStatisticsSuppressedFields, false).SetValueString(suppressedFields);

			// serialize the data structure into a binary buffer
			byte[] buffer = dgraph.SaveToXMLBuffer();

			if (Marshal.IsComObject(dgraph)) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(dgraph);
			dgraph = null;

			// hand it over to the WOM statistics engine
			_womStatistics.ProcessStatOpPack(womConnectionId, ref buffer);
		}


		#region module management
		// loads an assembly from PATH/BIN in the DCPROCDIR or PATH/ in the AsyncProcessor folder
		internal string RegisterModule(int flags, string moduleName, byte[] moduleVersion)
		{
			Assembly loadedAssembly = flags == 0 ? Assembly.Load(moduleVersion) : Assembly.LoadFrom(moduleName);


			// the explicit exception handling within this try/catch loop is intended. It is well known that LoadFrom loads an assembly from
			// any path, but reflecting the assembly will cause internal APIs to check for additional assembly dependencies and crashes
			// on NOT FINDING the dependent assemblies in the CURRENT/BIN directory. even these are NOT actually required in the call context.
			// the assembly was just "use dependent" assemblies in the context of the types used.
			// Talking to C Sharp MVP and Microsoft Regulars did not bring up an explanation for this behavior, Apart form using an assembly probing
			// event handler there is no support to limit the reflection method scope to the current global assembly cache.
			// the application level assembly paths just do not apply.
			try
			{
				foreach (Type type in Assembly.GetExecutingAssembly().GetTypes())
				{
				}
			}
			catch (System.Reflection.ReflectionTypeLoadException e)
			{
				if (e.LoaderExceptions != null)
					foreach (Exception x in e.LoaderExceptions)
					{
					}
			}

			try
			{
				foreach (Type type in loadedAssembly.GetTypes())
				{
				}
			}
			catch (System.Reflection.ReflectionTypeLoadException e)
			{
				if (e.LoaderExceptions != null)
					foreach (Exception x in e.LoaderExceptions)
					{
					}
			}

			return loadedAssembly.FullName;
		}

		// does CreateObject (in the dotnet sense)
		internal object CreateInstance(int flags, string moduleName, string moduleVersion)
		{
			object obj = null;

			switch(flags)
			{
				// flags == 0 means version or moduleName contains "acutal" assembly for instantiation
				// these calls come from AsyncProcess where the assemblies are loaded explicitly via byte array 
				// at run time. although the assembly can be found by GetCallingAssembly() or GetExecutingAssembly()
				// only the AppDomain can get the full inventory of loaded assemblies where the assembly can be
				// queried via reflection.
				case 0:
					string typeName = moduleVersion;

					// now collect all active/loaded assemblies from the current application domain
					Assembly[] allassemblies = AppDomain.CurrentDomain.GetAssemblies();

					// create this helper var to be returned upon success only
					Assembly containingAssembly = null;

					foreach (Assembly assembly in allassemblies)
					{
						if (assembly.FullName.Equals(moduleName, System.StringComparison.OrdinalIgnoreCase))
						{
							// okay, let's drill down, this is our target assembly we want to create an instance of
							containingAssembly = assembly;
						}
					}

					if (containingAssembly == null)
					{
						return null;
					}

					// create instance of this class "containingAssembly.typeName" (typename stored upon RIP) and hand it over to scripter
					obj = containingAssembly.CreateInstance(typeName);
					break;

				// flags == 1 means FQDN is used: namespace.module_class,namespace.module,version=1.0.0.0,etc., we create on the spot
				case 1:
					obj = Activator.CreateInstance(moduleName, moduleVersion);
					break;
			}

			return obj;
		}
		#endregion


		#region LicenseTable
		/// <summary>
		/// Query a user defined table for row ids
		/// </summary>
		/// <param name="tableId">id of the table to query for entries</param>
		/// <param name="filter">some SQL boolean expression</param>
		/// <returns>list of row ids, null on error</returns>
		private List<int> queryUserTableRows(int tableId, string filter)
		{
			object clientParametersRowIdArray = null;
			if (! womCfgRep.GetUserTableRowIds(_usedConnId, tableId, filter, null, ref clientParametersRowIdArray))
				return null;

			object[] clientParametersRowIds = (object[])clientParametersRowIdArray;
			return new List<object>(clientParametersRowIds).ConvertAll(o => Convert.ToInt32(o));
		}

		/// <summary>
		/// Checks the WOM database for a publically stored statistics license key.
		/// </summary>
		/// <param name="womConnectionId">WOM database connection</param>
		/// <param name="clientId">client to check if he is licensed for statistics</param>
		/// <returns>true if statistics vector is enabled by license</returns>
		public bool IsStatisticsEnabledByLicense(int womConnectionId, int clientId)
		{
			const string csMethodName = "IsStatisticsEnabledByLicense";
			processConnection(womConnectionId);

			// reset in case of error
			string lic = null;

			// query license mapping parameter in the Client Parameters table
			List<int> clientParameterRowIds = 
				queryUserTableRows(_tableClientParameters, 
				"ClientId=" + clientId + " AND Name='" + CS_Mapping_ClientParamName + "'");
			if (clientParameterRowIds == null || clientParameterRowIds.Count == 0)
			{
				// probably table does NOT even exist, so no statistics flag must be configured
				return true;
			}

			// the name of the license key is ".LicenseMapping", the value is a license name from LicenseKeyRepository section
			System.Object valueObj = 
				womCfgRep.GetUserTableValue(_usedConnId, _tableClientParameters, clientParameterRowIds[0], "Value");

			if (valueObj is string)
			{
				lic = valueObj as string;
			}

			if (string.IsNullOrEmpty(lic))
			{
				// no key ".LicenseMapping" or invalid value means no statistics flag must be configured after return
				return true;
			}

			// query LicenseKeyRepository (get binary license structure)	
			Object licenseValueObj = _womSystem.GetApplicationAttribute(
				_usedConnId,
				"CollPropValue",
				new object[] {"LB2", lic}
				);
			if (licenseValueObj == null)
			{
				// if license section does not exist, statistics must run as runtime/ detection licences running want it
				// intentionally treat license as valid and configure statistics
				return true;
			}

			// convert value av variant BASE64String to binary
			byte[] licenseValue = Convert.FromBase64String(licenseValueObj.ToString());
			DGraph licenseRepository = new DGraphClass();
			licenseRepository.LoadFromBinaryBuffer(ref licenseValue);

			// <LP Name="ProductionDB">
			//  <LV>
			//    0x00000000.0x00000000
			//  </LV>
			// </LP>
			DNode licenseKey = licenseRepository.GetDescendant("LP[@Name=\"ProductionDB\"]");
			if (licenseKey == null)
			{
				safeTrace(csMethodName, "missing license key ProductionDB in license " + lic);
				return false;
			}

			DNode licenseKeyValue = licenseKey.GetDescendant("LV");
			bool vectorEnabled = licenseKeyValue.GetValueBool();
			if (Marshal.IsComObject(licenseRepository)) System.Runtime.InteropServices.Marshal.FinalReleaseComObject(licenseRepository);

			return vectorEnabled;
		}
		#endregion
		#endregion

		#region Dispose
		void IDisposable.Dispose()
		{
			// prevent from releasing a WOM object twice or
			// if connection isn't initialized yet
			if (!_statisticsEnabled)
				return;

			if (_womSystem != null)
				if (Marshal.IsComObject(_womSystem)) Marshal.ReleaseComObject(_womSystem);

			if (womCfgRep != null)
				if (Marshal.IsComObject(womCfgRep)) Marshal.ReleaseComObject(womCfgRep);

			if (_womStatistics != null)
				if (Marshal.IsComObject(_womStatistics)) Marshal.ReleaseComObject(_womStatistics);

			if (_womDocRep != null)
				if (Marshal.IsComObject(_womDocRep)) Marshal.ReleaseComObject(_womDocRep);
		}
		#endregion

		#region Private methods
		/// <summary>
		/// Write message to Outputdebugstring
		/// </summary>
		/// <param name="source">Method launching the trace message</param>
		/// <param name="message">Trace message</param>
		private static void safeTrace(string source, string message)
		{
			OutputDebugString(csTitle + ":: " + source + ": " + message + Environment.NewLine);
		}

		/// <summary>
		/// Write exception message to Outputdebugstring if an exception was caught in the method
		/// </summary>
		/// <param name="source">Method launching the trace message</param>
		/// <param name="e">Caught exception to provide in trace message</param>
		private static void safeTraceException(string source, Exception e)
		{
			OutputDebugString(csTitle + ":: " + source + ": exception\r\n" + e.ToString() + Environment.NewLine);
		}

		/// <summary>
		/// Debug trace to debugger
		/// </summary>
		/// <param name="source"></param>
		/// <param name="message"></param>
		[Conditional("DEBUG")]
		private void debugTrace(string source, string message)
		{
			safeTrace(source, message);
		}
		#endregion
		
		#region Members: compile time constant declarations
		/// <summary>
		/// Custom node container name 
		/// </summary>
		private const string csCidStatisticsCustomNode = "Statistics";
		/// <summary>
		/// Name of boolean value in statistics custom node
		/// </summary>
		private const string csCidStatisticslSuppressDataCollection = "SuppressDataCollection";
		/// <summary>
		/// Name of optional list of document properties to exclude
		/// </summary>
		private const string csCidStatisticsSuppressedFields = "SuppressedFields";

		/// <summary>
		/// Name of the session-based publically stored user key ".LicenseMapping"
		/// </summary>
		private const string CS_Mapping_ClientParamName = ".LicenseMapping";

		/// <summary>
		/// Window title to be used for tracing
		/// </summary>
		private const string csTitle = "WomStatistics.Utils.Helper";
		#endregion
	}
}
