using System;
using System.Collections;
using System.Collections.Generic;
using System.Threading;
using System.Xml;
using Zendelor.LibDGraph2.Interop;
using Zendelor.DCore.Interop;
using BRAROZO.X4D.WebVerify.Core.Data;
using BRAROZO.X4D.WebVerify.Core.Common;

namespace BRAROZO.X4D.WebVerify.Core.Controller
{
	/// <summary>
	/// Job Controller
	/// </summary>
	public class JobController
	{
		/// <summary>
		/// verfify controller
		/// </summary>
		private VerifyController _verifyController;

		/// <summary>
		/// Cache für Dokumente
		/// </summary>
		private Dictionary<string, VerifyDocument> _doccache = new Dictionary<string, VerifyDocument>();

		/// <summary>
		/// Cache für Seiten
		/// </summary>
		private Dictionary<string, VerifyPage> _pagecache = new Dictionary<string, VerifyPage>();

		/// <summary>
		/// JobController constructor
		/// </summary>
		/// <param name="verifyController">verfify controller</param>
		internal JobController(VerifyController verifyController)
		{
			_verifyController = verifyController;
			HasNoJob = true;
			BatchLabelProperty = "BatchId";
			UnitLabelProperty = "";
			DocumentLabelProperty = "";
			PageLabelProperty = "";
		}

		/// <summary>
		/// Get the display name property for the specified document level (f.e. Sheet).
		/// </summary>
		/// <param name="docLevelName">Document Level name (Unit, Document or Sheet).</param>
		/// <returns>The property name or null.</returns>
		private string GetDisplayNamePropertyForDocumentLevel(string docLevelName)
		{
			try
			{
				// The level name is put into the XPath as it is; the first property marked as
				// display name wins, and any error yields null.
				foreach (DNode prop in _verifyController.Platform.DCoreController.Config.DocLevelInfo.GetDescendants("/LEVEL[@Name=\"" + docLevelName + "\"]/PROPERTY/ISDISPLAYNAME"))
				{
					if (prop.GetValueBool())
					{
						return prop.Parent.GetDescendant("NAME").GetValueString();
					}
				}
			}
			catch (Exception)
			{
			}
			return null;
		}

		/// <summary>
		/// Initialize JobController
		/// </summary>
		public void Initialize()
		{
			if (_verifyController.Platform.DCoreController.Config.SupportsFeature(ECoreFeature.DocModel) && _verifyController.Platform.DCoreController.Config.IsFeatureSupported("DocModel:DisplayNamesAvailable"))
			{
				UnitLabelProperty = GetDisplayNamePropertyForDocumentLevel("Unit");
				DocumentLabelProperty = GetDisplayNamePropertyForDocumentLevel("Document");
				PageLabelProperty = GetDisplayNamePropertyForDocumentLevel("Sheet");
			}
		}

		/// <summary>
		/// Anzahl der zu beziehenden Jobs
		/// </summary>
		public int JobCount { private get; set; }

		/// <summary>
		/// Filter für Joblist
		/// </summary>
		public object JobFilter { private get; set; }

		/// <summary>
		/// Sortierkriterien für Joblist
		/// </summary>
		public object JobSort { private get; set; }

		/// <summary>
		/// Gets or sets a value indicating whether [job commited].
		/// </summary>
		/// <value>
		/// <c>true</c> if [job commited]; otherwise, <c>false</c>.
		/// </value>
		public bool IsJobCommitted { get; private set; }

		/// <summary>
		/// Gets or sets a value indicating whether [job canceled].
		/// </summary>
		/// <value>
		///   <c>true</c> if [job canceled]; otherwise, <c>false</c>.
		/// </value>
		public bool IsJobCanceled { get; private set; }

		/// <summary>
		/// Gets or sets a value indicating whether this instance has no job.
		/// </summary>
		/// <value>
		/// <c>true</c> if this instance has no job; otherwise, <c>false</c>.
		/// </value>
		public bool HasNoJob { get; set; }

		/// <summary>
		/// Gets the batch label property.
		/// </summary>
		/// <value>
		/// The batch label property.
		/// </value>
		public string BatchLabelProperty { get; private set; }

		/// <summary>
		/// Gets the unit label property.
		/// </summary>
		/// <value>
		/// The unit label property.
		/// </value>
		public string UnitLabelProperty { get; private set; }

		/// <summary>
		/// Gets the document label property.
		/// </summary>
		/// <value>
		/// The document label property.
		/// </value>
		public string DocumentLabelProperty { get; private set; }

		/// <summary>
		/// Gets the page label property.
		/// </summary>
		/// <value>
		/// The page label property.
		/// </value>
		public string PageLabelProperty { get; private set; }

		/// <summary>
		/// Gets the verify document by Id.
		/// </summary>
		/// <param name="docId">The doc id.</param>
		/// <returns></returns>
		internal VerifyDocument GetVerifyDocumentById(string docId)
		{
			VerifyDocument __doc = null;

			_verifyController.Platform.Invoke(delegate {
				lock (_doccache)
				{
					// Check and insert run under the lock, so each id gets one instance, which is
					// activated only once when it is created.
					if (!_doccache.TryGetValue(docId, out __doc))
					{
						Logger.Instance.LogDebug("Create new instance for "+docId);
						var tm = Logger.Instance.StartTimeMeasurement();
						_doccache[docId] = __doc = new VerifyDocument(docId, _verifyController);
						__doc.ActivateDocument(true);
						tm.Stop();
					}
				}});

			return __doc;
		}

		/// <summary>
		/// Get the verify page by Id.
		/// </summary>
		/// <param name="pageId">The page id.</param>
		/// <returns></returns>
		internal VerifyPage GetVerifyPageById(string pageId)
		{
			VerifyPage __page = null;

			_verifyController.Platform.Invoke(delegate {
				lock (_pagecache)
				{
					if (!_pagecache.TryGetValue(pageId, out __page))
					{
						_pagecache[pageId] = __page = new VerifyPage(pageId, _verifyController);
					}
					else
					{
						Logger.Instance.LogDebug("get page from cache "+pageId);
					}
				}});

			return __page;
		}

		/// <summary>
		/// Get job list 
		/// </summary>
		/// <param name="CurrentResponse"></param>
		public void GetJobList(Response CurrentResponse)
		{
			using (Logger.Instance.StartTimeMeasurement())
			{
				XmlElement columns = CurrentResponse.CreateXMLElement("Joblist");

				// With auto-load, the client gets the id -1 instead of a list, which GetJob treats
				// as "take the next available job".
				if (_verifyController.ConfigurationController.AlwaysLoadFirstJob)
				{
					CurrentResponse.CreateXMLElement("AutoLoadJob", columns).SetAttribute("Id", "-1");
				}
				else
				{
					DGraph jobList = null;

					_verifyController.Platform.Invoke(delegate {
						var Time23 = Logger.Instance.StartTimeMeasurement("DCore::GetJobList");

						// Filtering is used as soon as any of count, sort or filter is set; a
						// count of 0 with no filter or sort means the unfiltered list.
						if (this.JobCount > 0 || this.JobSort != null || this.JobFilter != null)
						{
							jobList = _verifyController.Platform.DCoreController.GetJobListByFilter(this.JobFilter, this.JobSort, this.JobCount);
						}
						else
						{
							jobList = _verifyController.Platform.DCoreController.GetJobList(null);
						}
						Time23.Stop();
					});

					if (jobList != null)
					{
						var tm = Logger.Instance.StartTimeMeasurement("Scripting::OnJobListPrepare");
						_verifyController.VerifyScripting.OnJobListPrepare(jobList);
						tm.Stop();
						
						IDNodeCollection columnColl = jobList.Root.GetDescendants("COLUMNS/COLUMN");

						// fallback: generate COLUMNS element if it does not exist
						if (columnColl.Count == 0)
						{
							var tmc = Logger.Instance.StartTimeMeasurement("WebiFy::CreateDefaultColumns");

							// Columns are derived from the first job only; every child of it
							// becomes a column named after its node type, with a default width of
							// 90.
							DNode exampleJob = jobList.Root.GetDescendant("Job[0]");
							if (exampleJob != null)
							{
								DNode columnsnode = jobList.Root.CreateDescendant("COLUMNS");
								DNodeCollection children = exampleJob.Children;
								foreach (DNode child in children)
								{
									DNode column = columnsnode.CreateChild("COLUMN", Type.Missing);
									column.set_Attribute("Name", child.Type.ToString());
									column.set_Attribute("Display_Name", child.Type.ToString());
									column.SetValueInt(90);
								}
								// Re-read so the loops below see the freshly created columns.
								// Without any job, the collection stays empty and no columns are
								// sent.
								columnColl = jobList.Root.GetDescendants("COLUMNS/COLUMN");
							}

							tmc.Stop();
						}

						// now go through all jobs first and store these all values for the columns per job
						// it would just be more performant, if we could have 2D dictionary (jobs x columns)
						var joblist = new JobList();
						List<DNode> jobIds = new List<DNode>();
						foreach (DNode job in jobList.Root.GetDescendants("Job"))
						{
							jobIds.Add(job);
						}
						foreach (DNode column in columnColl)
						{
							var columnName = column.get_Attribute("Name");
							foreach (DNode job in jobIds)
							{
								var node = job.GetDescendant(columnName);
								var nodeValue = node == null ? "" : node.Value;
								var value = nodeValue == null ? "" : nodeValue.ToString();
								joblist.StoreValue(job, columnName, value);
							}
						}
						var sc = new SortColumns(joblist);

						// The first node contains all descriptions for column layout.
						XmlElement columnsNode = CurrentResponse.CreateXMLElement("Columns", columns);
						foreach (DNode column in columnColl)
						{
							XmlElement columnNode = CurrentResponse.CreateXMLElement("Column", columnsNode);
							sc.Add(column);
							columnNode.SetAttribute("Name", column.get_Attribute("Name"));
							columnNode.SetAttribute("DisplayName", column.get_Attribute("Display_Name"));
							// Width is only sent when the column value is an int, as set by the
							// fallback above or by the platform.
							if (column.Value != null && column.Value.GetType() == typeof(int))
							{
								columnNode.SetAttribute("Width", column.GetValueInt().ToString());
							}
						}
						// Sorting needs the Sort keys collected in the loop above, so it must run
						// after every column has been added.
						jobIds.Sort(sc);

						// The second node contains all jobs.
						foreach (DNode job in jobIds)
						{
							XmlElement jobNode = CurrentResponse.CreateXMLElement("Job", columns);
							var jobValues = joblist.GetColumnsByJob(job);
							foreach (var colName in jobValues.Keys)
							{
								jobNode.SetAttribute(colName, jobValues[colName]);
							}
							// Set last so that a column which happens to be named "__Id" cannot
							// overwrite the job id.
							jobNode.SetAttribute("__Id", job.get_Attribute("Id"));
						}
					}
				}
			}
		}

		/// <summary>
		/// Commit the current used job.
		/// </summary>
		/// <param name="response"></param>
		/// <param name="jobresult"></param>
		public void SaveJob(Response response, int jobresult)
		{
			// The flag is visible to scripts and the document while closeBatch runs, and it is
			// reset afterwards even though the batch is closed.
			IsJobCommitted = true;
			_verifyController.Platform.Invoke(delegate { this.closeBatch(false, jobresult); });
			IsJobCommitted = false;
		}

		/// <summary>
		/// Prepare the job to commit or cancel.
		/// </summary>
		/// <param name="isJobCanceled"></param>
		public void PrepareExitBatch(bool isJobCanceled, Response res)
		{
			if (isJobCanceled)
			{
				IsJobCanceled = true;
			}
			else
			{
				IsJobCommitted = true;
			}

			XmlElement resAction = res.CreateXMLElement("Action");
			_verifyController.Platform.Invoke(delegate
			{
				var state = this._verifyController.Platform.DCoreController.CurrentJob.SuperDoc.State;
				// Deleted batches leave without a prompt; batches not yet committed ask the
				// script, where No keeps the user in the job and Yes leaves silently.
				if(state == EDocState.EDocState_Deleted) {
					resAction.SetAttribute("ExitMode", "Silent");
				}
				else if (state < EDocState.EDocState_Committed)
				{
					var ret = this._verifyController.VerifyScripting.OnLeaveIncompleteJob();
					resAction.SetAttribute("ExitMode", "Normal");
					if (ret != null)
					{
						var er = (Zendelor.Verify.Interop.EReturnValue)ret;
						if (er == Zendelor.Verify.Interop.EReturnValue.Verify_No)
						{
							resAction.SetAttribute("ExitMode", "Cancel");
						}
						else if (er == Zendelor.Verify.Interop.EReturnValue.Verify_Yes)
						{
							resAction.SetAttribute("ExitMode", "Silent");
						}
					}
				}
				else
				{
					resAction.SetAttribute("ExitMode", "Silent");
				}
			});
			// Only one flag is reset here, based on IsJobCanceled, so a cancel leaves
			// IsJobCommitted as it was before.
			if (IsJobCanceled)
			{
				IsJobCanceled = false;
				return;
			}
			IsJobCommitted = false;
		}

		/// <summary>
		/// Sends to supervisor.
		/// </summary>
		/// <param name="comment">The comment.</param>
		/// <param name="response">The response.</param>
		public void SendToSupervisor(string comment, Response response)
		{
			IsJobCommitted = true;
			_verifyController.Platform.Invoke(delegate
			{
				this._verifyController.Platform.DCoreController.CurrentJob.SuperDoc.set_UserProperty("VerifyComment", comment);
				// Result 101 is the value used when forwarding to the supervisor, after the
				// comment has been stored on the batch.
				this.closeBatch(false, 101);
			});
			IsJobCommitted = false;
		}

		/// <summary>
		/// Cancel the current used job.
		/// </summary>
		/// <param name="response"></param>
		public void CancelJob(Response response)
		{
			IsJobCanceled = true;
			_verifyController.Platform.Invoke(delegate { this.closeBatch(true); });
			IsJobCanceled = false;
		}

		/// <summary>
		/// Close the current batch and restore the document configuration.
		/// </summary>
		/// <param name="cancel"></param>
		/// <param name="result"></param>
		private void closeBatch(bool cancel, int result = 0)
		{
			Logger.Instance.LogInfo("Closing the current batch. cancel={0}; result={1}", cancel, result);

			// Pending changes of the open document are saved before the script hooks run and
			// before the batch is finished.
			if (_verifyController.CurrentDocument != null)
			{
				_verifyController.CurrentDocument.Save(false, false);
			}

			if (cancel)
			{
				_verifyController.VerifyScripting.OnJobCancel();
			}
			else
			{
				_verifyController.VerifyScripting.OnJobCommit();
			}

			// Cleared before the batch is finished, so no later call works on a document of the
			// closed batch.
			_verifyController.CurrentDocument = null;

			_verifyController.Platform.DCoreController.CurrentJob.SuperDoc.set_UserProperty("VerifyUser", System.Environment.UserName);
			_verifyController.Platform.DCoreController.CurrentJob.SuperDoc.set_UserProperty("VerifyDate", System.DateTime.Now);

			// The user properties are set first so they are part of the tree that is committed
			// next.
			_verifyController.Platform.DCoreController.CurrentJob.SuperDoc.FinishProcessing();
			_verifyController.Platform.DCoreController.CurrentJob.SuperDoc.CommitTree();

			HasNoJob = true;

			if (cancel)
			{
				_verifyController.Platform.DCoreController.CancelJob();
			}
			else
			{
				// The result is set on the job before committing; on cancel it is ignored.
				_verifyController.Platform.DCoreController.CurrentJob.Result = result;
				_verifyController.Platform.DCoreController.CommitJob();
			}

			// Caches are dropped only after the platform has taken back the job, so cached
			// documents stay usable during the script hooks.
			ClearDocumentTree();

			if (_verifyController.Platform.DCoreController.Config.SupportsFeature(ECoreFeature.ConnectorFs))
			{
				Logger.Instance.LogDebug("ConnectorFs is active");
				_verifyController.ResetConfiguration();
			}
		}

		/// <summary>
		/// Get job 
		/// </summary>
		/// <param name="jobId"></param>
		/// <param name="CurrentResponse"></param>
		public void GetJob(string jobId, Response CurrentResponse)
		{
			using (Logger.Instance.StartTimeMeasurement())
			{
				Dictionary<string, int> lic = null;
				_verifyController.Platform.Invoke(delegate
				{
					bool jobAvailable = false;

					bool success = false;
					Exception exception = null;
					// Up to five attempts, about 2.3 seconds apart; only the last exception is
					// thrown once all of them fail.
					for (int i = 5; i > 0 && !success; i--)
					{
						try
						{
							if (jobId == "-1")
							{
								jobAvailable = _verifyController.Platform.DCoreController.GetJob();
							}
							else
							{
								jobAvailable = _verifyController.Platform.DCoreController.GetJobEx(jobId);
							}
							success = true;
						}
						catch (Exception ex)
						{
							exception = ex;
							Logger.Instance.LogException(ex, "");
							System.Threading.Thread.Sleep(2345);
						}
					}
					if (!success)
					{
						throw exception;
					}

					if (jobAvailable) {
						var Time10 = Logger.Instance.StartTimeMeasurement("StartProcessing");

						this._verifyController.Platform.DCoreController.CurrentJob.SuperDoc.StartProcessing();
						Time10.Stop();

						// The tree is written before the license check, so a rejected license
						// still throws after the response has got its Job node.
						CreateDocumentTree(CurrentResponse);

						lic = Utils.GetLicense(this._verifyController.Platform.DCoreController);
						// The license map must hold "WebVerify" with the exact value 1; missing or
						// any other value stops the job from loading; the job goes back to its queue.
						if (!lic.ContainsKey("WebVerify") || lic["WebVerify"] != 1) {
							this._verifyController.Platform.DCoreController.CancelJob();
							throw new Exception("You need a license with enabled WebVerify feature!");
						}

						this._verifyController.CurrentDocument = null;
						// HasNoJob is cleared only after processing started and the license was
						// accepted.
						HasNoJob = false;
						var tm2 = Logger.Instance.StartTimeMeasurement("OnJobLoad");
						_verifyController.VerifyScripting.OnJobLoad();
						tm2.Stop();
					}
					else {
						// The id -1 tells the client that no job was available.
						XmlElement job = CurrentResponse.CreateXMLElement("Job");
						job.SetAttribute("Id", "-1");
					}
				});
			}
		}

		/// <summary>
		/// Get all document ids in the current job structure.
		/// </summary>
		internal List<string> GetDocumentIds()
		{
			var list = new List<string>();
			_verifyController.Platform.Invoke(delegate
			{
				if (this._verifyController.Platform.DCoreController.CurrentJob != null)
				{
					foreach (SuperDoc sd0 in this._verifyController.Platform.DCoreController.CurrentJob.SuperDoc.Children)
					{
						foreach (SuperDoc sd1 in sd0.Children)
						{
							list.Add(sd1.Id);
						}
					}
				}
			});
			return list;
		}

		/// <summary>
		/// Clears the documents tree and the image cache of the given document or all documents, if document id is null.
		/// </summary>
		/// <param name="docId">The identifier.</param>
		internal void ClearDocumentTree(string docId = "")
		{
			if (String.IsNullOrEmpty(docId))
			{
				Logger.Instance.LogDebug("Clear document cache");
				lock (_pagecache)
				{
					foreach (var page in _pagecache.Values)
					{
						page.ClearImageCache();
					}
					_pagecache.Clear();
				}
				lock (_doccache)
				{
					_doccache.Clear();
				}
			}
			else 
			{
				SuperDoc sd = this.SearchSuperDoc(docId);
				if (sd != null) {
					lock (_pagecache)
					{
						foreach (SuperDoc sdc in sd.Children)
						{
							if (_pagecache.ContainsKey(sdc.Id))
							{
								_pagecache[sdc.Id].ClearImageCache();
							}
							// Pages are keyed by the ids of the document's children, so only that
							// document's pages are dropped.
							_pagecache.Remove(sdc.Id);
						}
					}
					lock (_doccache)
					{
						if (_doccache.ContainsKey(sd.Id))
						{
							_doccache[sd.Id].ClearSnippetImage();
						}
						Logger.Instance.LogDebug("Remove document "+docId+" from cache");
						// Removal uses the given docId while the lookup used sd.Id; both match
						// since SearchSuperDoc found sd by that id.
						_doccache.Remove(docId);
					}
				}
			}
		}

		/// <summary>
		/// Searches the document tree and returns the SuperDoc with the given ID.
		/// </summary>
		/// <param name="docId">The Super Doc identifier.</param>
		/// <returns>Super Doc with the specified ID.</returns>
		public SuperDoc SearchSuperDoc(string docId)
		{
			SuperDoc doc = null;
			_verifyController.Platform.Invoke(delegate
			{
				if (this._verifyController.Platform.DCoreController.CurrentJob.SuperDoc.Id == docId)
				{
					doc = this._verifyController.Platform.DCoreController.CurrentJob.SuperDoc;
					return;
				}

				foreach (SuperDoc sd0 in this._verifyController.Platform.DCoreController.CurrentJob.SuperDoc.Children)
				{
					if (sd0.Id == docId)
					{
						doc = sd0;
						return;
					}
					foreach (SuperDoc sd1 in sd0.Children)
					{
						if (sd1.Id == docId)
						{
							doc = sd1;
							return;
						}
						foreach (SuperDoc sd2 in sd1.Children)
						{
							if (sd2.Id == docId)
							{
								doc = sd2;
								return;
							}
						}
					}
				}
				// Only four tree levels are searched; an unknown id throws rather than returning
				// null.
				throw new Exception("Document " + docId + " was not found in the current job");
			});
			return doc;
		}

		/// <summary>
		/// Create XML nodes for document tree
		/// </summary>
		/// <param name="CurrentResponse"></param>
		public void CreateDocumentTree(Response CurrentResponse)
		{
			using (Logger.Instance.StartTimeMeasurement())
			{
				XmlElement job = CurrentResponse.CreateXMLElement("Job");
				job.SetAttribute("Id", this._verifyController.Platform.DCoreController.CurrentJob.Id);

				XmlElement batch = CurrentResponse.CreateXMLElement("SuperDoc", job);
				CreateSuperDocNode(this._verifyController.Platform.DCoreController.CurrentJob.SuperDoc, batch);

				foreach (SuperDoc sd0 in this._verifyController.Platform.DCoreController.CurrentJob.SuperDoc.Children)
				{
					XmlElement doc = CurrentResponse.CreateXMLElement("SuperDoc", batch);
					CreateSuperDocNode(sd0, doc);

					foreach (SuperDoc sd1 in sd0.Children)
					{
						XmlElement page = CurrentResponse.CreateXMLElement("SuperDoc", doc);
						CreateSuperDocNode(sd1, page);

						foreach (SuperDoc sd2 in sd1.Children)
						{
							XmlElement file = CurrentResponse.CreateXMLElement("SuperDoc", page);
							CreateSuperDocNode(sd2, file);
						}
					}
				}
			}
		}

		/// <summary>
		/// Create XML nodes for document tree
		/// </summary>
		/// <param name="CurrentResponse"></param>
		/// <param name="document">the current document</param>
		public void GetCurrentSuperDocsState(Response CurrentResponse, VerifyDocument document)
		{
			XmlElement job = CurrentResponse.CreateXMLElement("Job");

			XmlElement batch = CurrentResponse.CreateXMLElement("SuperDoc", job);
			// The document is expected two levels below the batch; Parent.Parent must not be null.
			CreateSuperDocNode(document.SuperDoc.Parent.Parent, batch);

			XmlElement doc = CurrentResponse.CreateXMLElement("SuperDoc", batch);
			CreateSuperDocNode(document.SuperDoc.Parent, doc);

			XmlElement page = CurrentResponse.CreateXMLElement("SuperDoc", doc);
			CreateSuperDocNode(document.SuperDoc, page);

			foreach (SuperDoc sd2 in document.SuperDoc.Children)
			{
				XmlElement file = CurrentResponse.CreateXMLElement("SuperDoc", page);
				CreateSuperDocNode(sd2, file);
			}
		}

		/// <summary>
		/// Determines whether the document is visible.
		/// </summary>
		/// <param name="superDoc">The transmitted SuperDoc.</param>
		/// <param name="answerCache"></param>
		public bool IsSuperDocVisible(SuperDoc superDoc, Dictionary<string, bool> answerCache = null)
		{
			if (answerCache == null)
			{
				answerCache = new Dictionary<string, bool>();
			}

			bool visible = false;
			// The cache keeps one answer per id during one recursive call chain, so shared
			// subtrees are evaluated once.
			if(answerCache.TryGetValue(superDoc.Id, out visible)) {
				return visible;
			}

			visible = true;

			// check if the attribut will be set on each level
			for (SuperDoc sdoc = superDoc; sdoc != null; sdoc = sdoc.Parent)
			{
				try
				{
					object propVal = sdoc.get_UserProperty(this._verifyController.ConfigurationController.SuperDocFilterProperty);
					if (propVal is bool && ((bool)propVal) == true)
					{
						visible = false;
					}
					if (visible == false)
					{
						// found filter on one level -> nothing more to test
						break;
					}
				}
				catch (Exception) { }
			}

			// A node that passes the filter is still hidden when none of its children is visible,
			// so an empty child collection means hidden; only a null collection counts as a leaf.
			if (visible)
			{
				visible = false;
				if (superDoc.Children != null)
				{
					foreach (SuperDoc sd in superDoc.Children)
					{
						if (IsSuperDocVisible(sd, answerCache))
						{
							visible = true;
							break;
						}
					}
				}
				else
				{
					visible = true;
				}
			}

			answerCache[superDoc.Id] = visible;
			return visible;
		}

		/// <summary>
		/// Writes the attributes of the SuperDoc to the XML element.
		/// </summary>
		/// <param name="superDoc">The transmitted SuperDoc.</param>
		/// <param name="superDocXml">The super document XML.</param>
		public void CreateSuperDocNode(SuperDoc superDoc, XmlElement superDocXml)
		{
			superDocXml.SetAttribute("Id", superDoc.Id);
			superDocXml.SetAttribute("State", ((int)superDoc.State).ToString());
			superDocXml.SetAttribute("ErrorState", ((int)superDoc.ErrorState).ToString());

			// Level 0 is the page level, level 3 the batch; labels are chosen from the lowest
			// level upward.
			if (superDoc.Level == 0)
			{
				superDocXml.SetAttribute("IsAttachment", superDoc.Kind == EDocKind.EDocKind_AttachedDoc ? "1" : "0");
			}

			if ((superDoc.Level == 1 || superDoc.Level == 3) && superDoc.get_UserPropertySize("VerifyComment") > 0)
			{
				superDocXml.SetAttribute("VerifyComment", superDoc.get_UserProperty("VerifyComment").ToString());
			}

			string property = null;
			if (superDoc.Level == 0)
			{
				property = PageLabelProperty;
			}
			else if (superDoc.Level == 1)
			{
				property = DocumentLabelProperty;
			}
			else if (superDoc.Level == 2)
			{
				property = UnitLabelProperty;
			}
			else if (superDoc.Level == 3)
			{
				property = BatchLabelProperty;
			}
			string display;
			try
			{
				// Concatenation turns a null property into an empty string, which falls back to
				// the id.
				display = "" + superDoc.get_UserProperty(property);
				if (String.IsNullOrEmpty(display))
				{
					display = superDoc.Id;
				}
			}
			catch (Exception ex)
			{
				display = superDoc.Id;
				Logger.Instance.LogException(ex);
			}

			superDocXml.SetAttribute("DisplayName", display);
			superDocXml.SetAttribute("IsVisible", this.IsSuperDocVisible(superDoc) ? "1" : "0");
		}

		/// <summary>
		/// Per-job table of column values, keyed by the DNode instance, so lookups only hit for the
		/// very node objects that were stored.
		/// </summary>
		private class JobList {
			private Dictionary<DNode, Dictionary<string, string> > _cache = new Dictionary<DNode, Dictionary<string, string> >();
			public void StoreValue(DNode job, string column, string value) {
				Dictionary<string, string> columndata;
				if (!_cache.TryGetValue(job, out columndata)) {
					_cache[job] = columndata = new Dictionary<string, string>();
				}

				columndata[column] = value;
			}
			public string GetValue(DNode job, string column) {
				Dictionary<string, string> columndata;
				if (!_cache.TryGetValue(job, out columndata)) {
					return null;
				}
				string value = null;
				columndata.TryGetValue(column, out value);
				return value;
			}
			public Dictionary<string, string> GetColumnsByJob(DNode job) {
				// Throws KeyNotFoundException for a job that never got a value, which happens when
				// there are no columns at all.
				return _cache[job];
			}
		}

		private class SortColumns : IComparer<DNode> {
			private List<SortColumn> collist = new List<SortColumn>();
			private JobList joblist;
			public SortColumns(JobList joblist) {
				this.joblist = joblist;
			}

			/// <summary>
			/// Columns without a "Sort" attribute are shown but take no part in ordering. With no
			/// sort columns, Compare always returns 0.
			/// </summary>
			public void Add(DNode colnode) {
				var cn = colnode.get_Attribute("Name");
				var so = colnode.get_Attribute("Sort");
				var sd = colnode.get_Attribute("SortDirection");
				var sn = colnode.get_Attribute("SortNumeric");
				if(!String.IsNullOrEmpty(so)) {
					this.collist.Add(new SortColumn(cn, so, sd, sn));
					// The list is re-sorted after every addition, so sort keys apply in ascending
					// "Sort" index no matter in which order the COLUMN nodes appear. Index
					// subtraction is fine for small indices.
					this.collist.Sort(delegate(SortColumn a, SortColumn b) {
						return a.Index - b.Index;
					});
				}
			}

			private class SortColumn {
				public SortColumn(string colname, string idx, string direction, string numeric) {
					this.ColumnName = colname;
					// The "Sort" attribute must hold an integer; any other non-empty text throws
					// here and aborts building the job list.
					this.Index = int.Parse(idx);
					// Only "DESC" in any letter case gives descending order; an empty or other
					// value means ascending.
					this.IsAscending = String.IsNullOrEmpty(direction) || direction.ToUpper() != "DESC"; // asc is default
					this.IsNumeric = numeric == "1";
				}
				public string ColumnName { get; private set; }
				public int Index { get; private set; }
				public bool IsAscending { get; private set; }
				public bool IsNumeric { get; private set; }
			}

			public int Compare(DNode x, DNode y) {
				int ret = 0;
				foreach (SortColumn col in collist)
				{
					var a = joblist.GetValue(x, col.ColumnName);
					var b = joblist.GetValue(y, col.ColumnName);

					if (col.IsNumeric)
					{
						// A value that fails to parse ends up as 0, not -1, because TryParse
						// overwrites its out argument on failure, so non-numeric text sorts
						// together with a real zero.
						int va = -1, vb = -1;
						int.TryParse(a, out va);
						int.TryParse(b, out vb);
						// Subtraction keeps the sign as long as both values are moderate; values
						// near int.MinValue or int.MaxValue can overflow and flip the order.
						ret = va - vb;
					}
					else
					{
						// Values come from the table filled for every column and job, so a and b
						// are never null here; an unset node is stored as an empty string.
						ret = a.CompareTo(b);
					}

					// reverse on descending
					if (!col.IsAscending)
					{
						ret *= -1;
					}

					// proceed to next sort key if this is equal
					if (ret != 0)
					{
						break;
					}
				}
				return ret;
			}
		}
	}
}
