/*
 * Runs as a Windows service whose worker thread attaches to the document-processing controller,
 * starts and watches helper processes, and routes each incoming batch job to its next queue. The
 * worker loops: it reads the license and registry settings, connects, loads the workflow
 * configuration, sets up file-system watchers, then polls for jobs until it is stopped or the CID
 * file changes, and then it reconnects. Each job goes through processJob, which can first cut
 * flagged documents or projects out into new batches (Cut, cutBatch, cutBatchByTag) and then picks
 * a rule from the workflow table. Watcher callbacks and a timeout thread share the component
 * counters and the job flag with the worker, under lockobject and lockjob.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Configuration;
using System.Configuration.Install;
using System.Diagnostics;
using System.IO;
using System.Management;
using System.Reflection;
using System.Security.Permissions;

using System.ServiceProcess;

using System.Text;
using System.Text.RegularExpressions;
using System.Threading;

using Microsoft.Win32;
using Zendelor.DCore.Interop;
using Zendelor.DCID.Interop;
using Zendelor.MSVBVM60.Interop;
using Zendelor.DRID.Interop;
using Zendelor.LibDGraph2.Interop;
using BRAROZO.X4D.FSController.Properties;
using Document = Zendelor.DCore.Interop.Document;


namespace BRAROZO.X4D.FSController
{
    public partial class FSController : ServiceBase
    {

        /// <summary>
        /// Reset to -1 before every attach and then passed to Connect.
        /// </summary>
        private int mMapId = -1;
        private DateTime lastCheck = DateTime.Now;
        /// <summary>
        /// One second. This is how long each pass of the job loop waits on ewm, so a stop request
        /// or a CID change is seen within about a second.
        /// </summary>
        private TimeSpan CheckInterval = new TimeSpan(0, 0, 1);
        /// <summary>
        /// Set by initDocModelProps. processJob tries to cut a batch only when this is true.
        /// </summary>
        private bool mDocModSplitPropExists;
        private string mBatchIdFormatString;
        private string gsBatchIdRule;
        /// <summary>
        /// Rebuilt by getCutterSettings on every Cut. It lists the attribute names read from the
        /// source batch node and copied onto each new batch the cut creates.
        /// </summary>
        private List<string> gdcCutterCopyOnCut;
        private List<string> gdcCutterPropagateOnCut;
        /// <summary>
        /// Start attempts per component name, kept by SetDictionary and read by GetDictionary. A
        /// count of 10 or more makes CheckComponent log that it is giving up, but it still starts
        /// the process.
        /// </summary>
        private Dictionary<string, int> Components = new Dictionary<string, int>();
        /// <summary>
        /// Guarded by lockjob. The queue watcher and the periodic component check set it, and it is
        /// cleared when GetJob finds nothing, so the controller is polled only when a job may have
        /// arrived. It starts as true so that the first pass polls.
        /// </summary>
        private bool jobarrived = true;
        private object lockjob = new object();
        private DateTime lastDBAct = DateTime.Now;
        /// <summary>
        /// Serialises CheckComponent between the worker thread and the watcher callbacks. Monitor
        /// locks are reentrant, so MyOnDBChanged can hold it while it calls CheckComponent.
        /// </summary>
        private object lockobject = new object();
        private const string APP_NAME = "FSController";
        private string mRole;
        /// <summary>
        /// Set before the service stops itself. OnStop's wait loop ends as soon as it is true.
        /// </summary>
        private bool stoprequest;
        /// <summary>
        /// Auto-reset event created in OnStart and signalled by OnStop. Every wait in MyWorker
        /// returns true on that signal, and the worker then returns.
        /// </summary>
        private EventWaitHandle ewm;
        private const string mDCore = @"Software\Zendelor\Jalnevo\DCore";
        private const string mDCoreProfile = @"Software\Zendelor\Jalnevo\DCore\Profiles";
        private const string mWomComp = @"Software\Zendelor\WOM\Components\{0}\2.0";
        private const string mIPSReg = @"Software\I.R.I.S.\BRAROZOPowerscan 10";
        private const string mIPSRegKey = "X4D";
        private const string LicenseFile = "ipsfs.key";
        private const string IPSErrorFile = "ipsfs.error";
        private string m_IPSConfigDir;
        private string m_queuedirectory;
        private Controller mController;
        private DGraph mWorkflowGraph;
        private string MessageTextWorkflow = "";
        /// <summary>
        /// Maps a queue name to its JobInQueueTimeOut in minutes. loadConfig fills it, and when it
        /// is non-empty MyWorker starts Timeoutworker.
        /// </summary>
        Dictionary<string, int> gTimeoutqueues;
        Thread myWorkerThread;
        Thread myTimeOutworker;
        FileSystemWatcher myWatcher;
        FileSystemWatcher myDBWatcher;
        FileSystemWatcher myCIDWatcher;
        FileSystemWatcher myQueueWatcher;
        /// <summary>
        /// A 0/1 flag changed only through Interlocked. The CID watcher sets it, and the job loop
        /// swaps it back to 0 to decide whether to reconnect.
        /// </summary>
        private int CIDchanged;
        /// <summary>
        /// Stays -1 until initDocModelProps reads the maximum size of the batch property
        /// VerifyComment. setBatchVerifyComment truncates to it.
        /// </summary>
        private int gVerifyCommentPropSize = -1;
        private IContainer components;

        /// <summary>
        /// Reads the VerifyComment size limit, then checks that the split properties exist on the
        /// project level (SourceId, SplitTag, SplitOut, TargetId) and on the document level
        /// (SourceId, SplitTag, SplitOut). The combined result goes into mDocModSplitPropExists,
        /// and the method itself returns true.
        /// </summary>
        bool initDocModelProps()
        {
            bool toreturn = true;
            gVerifyCommentPropSize = mController.Config.DocPropertyMaxSize((int)EDocLevel.crBatch, "VerifyComment");
            toreturn = true;
            if (toreturn)
            {
                toreturn = mController.Config.DocPropertyExists((int)EDocLevel.crProject, "SourceId") &&
                           mController.Config.DocPropertyExists((int)EDocLevel.crProject, "SplitTag") &&
                           mController.Config.DocPropertyExists((int)EDocLevel.crProject, "SplitOut") &&
                           mController.Config.DocPropertyExists((int)EDocLevel.crProject, "TargetId");
            }
            if (toreturn)
            {
                toreturn = mController.Config.DocPropertyExists((int)EDocLevel.crDocument, "SourceId") &&
                           mController.Config.DocPropertyExists((int)EDocLevel.crDocument, "SplitTag") &&
                           mController.Config.DocPropertyExists((int)EDocLevel.crDocument, "SplitOut");
            }
            mDocModSplitPropExists = toreturn;
            return true;
        }

        /// <summary>
        /// Returns true as soon as a child or grandchild of the batch has a SplitOut value that
        /// casts to true. A null or empty value gives "" from Convert.ToString and is skipped, so
        /// the bool cast runs only on set values. Levels below the grandchildren are not checked.
        /// </summary>
        bool scanForCut(SuperDoc dcbatch)
        {
            foreach (SuperDoc dcSD in dcbatch.Children)
            {
                if (!String.IsNullOrEmpty(Convert.ToString(Convert.ToString(dcSD["SplitOut"]))))
                {
                    if ((bool)(dcSD["SplitOut"]))
                    {
                        return true;
                    }
                }
                foreach (SuperDoc dcSD1 in dcSD.Children)
                {
                    if (!String.IsNullOrEmpty(Convert.ToString(Convert.ToString(dcSD1["SplitOut"]))))
                    {
                        if ((bool)(dcSD1["SplitOut"]))
                        {
                            return true;
                        }
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Reads the BATCH_SPLITTING section of the workflow graph. When that node is missing, both
        /// lists stay empty and gsBatchIdRule keeps its earlier value.
        /// </summary>
        void getCutterSettings()
        {
            gdcCutterCopyOnCut = new List<string>();
            gdcCutterPropagateOnCut = new List<string>();
            string sValue;
            DNode dnp = mWorkflowGraph.GetDescendant("BATCH_SPLITTING");
            if (dnp != null)
            {
                sValue = getDGraphChildString(dnp, "BATCH_ID_RULE");
                if (!string.IsNullOrEmpty(sValue))
                {
                    gsBatchIdRule = sValue;
                    logDebug("BatchIdRule=" + gsBatchIdRule, "getCutterSettings");
                }
                sValue = getDGraphChildString(dnp, "COPY_ON_CUT");
                // split2Dict replaces the list even when the value is empty, so the two names
                // appended below are the only entries when COPY_ON_CUT is not configured.
                if (split2Dict(sValue, @",", ref gdcCutterCopyOnCut))
                {
                    logDebug("COPY_ON_CUT=" + sValue, "getCutterSettings");
                }
                if (!gdcCutterCopyOnCut.Contains("CID"))
                {
                    gdcCutterCopyOnCut.Add("CID");
                }
                if (!gdcCutterCopyOnCut.Contains("ClientId"))
                {
                    gdcCutterCopyOnCut.Add("ClientId");
                }
                sValue = getDGraphChildString(dnp, "PROPAGATE_ON_CUT");
                if (split2Dict(sValue, @",", ref gdcCutterPropagateOnCut))
                {
                    logDebug("PROPAGATE_ON_CUT=" + sValue, "getCutterSettings");
                }
            }
        }

        /// <summary>
        /// Both Contains calls run because of the non-short-circuit &amp;. The rule is accepted
        /// when it contains either placeholder, for example "Cut_$(BatchId)".
        /// </summary>
        bool checkCutterSettings()
        {
            if (!gsBatchIdRule.Contains(@"$(BatchId)") & !gsBatchIdRule.Contains(@"$(Id)"))
            {
                logError("$(BatchId) or $(Id) must be present in the wfcfg.xml parameter BATCH_ID_RULE='" + gsBatchIdRule + "' - giving up...", "checkCutterSettings");
                return false;
            }
            else
            {
                mBatchIdFormatString = gsBatchIdRule;
                return true;
            }
        }

        /// <summary>
        /// Entry point of a cut. It loads the cutter settings, validates the id rule and hands over
        /// to cutBatch. eOK becomes eDeleted when the source batch has lost all its children, and
        /// every exception becomes eFailed.
        /// </summary>
        EResult Cut(ref SuperDoc dcBatch)
        {
            try
            {
                getCutterSettings();
                if (!checkCutterSettings())
                {
                    return EResult.eFailed;
                };

                string BatchName;
                bool SourceBatchDeleted = false;

                BatchName = "Batch Id=" + dcBatch.Id;
                logDebug("got Batch Id= " + BatchName, "Cut");

                if (dcBatch == null)
                {
                    logDebug(BatchName + " doesn't exists anymore", "Cut");
                    return EResult.eOK;
                }
                else
                    BatchName = Convert.ToString(Convert.ToString(dcBatch["BatchId"]));
                logDebug(BatchName ?? "", "Cut");

                // Each result of cutBatch is passed on unchanged, except that eOK turns into
                // eDeleted when SourceBatchDeleted was set.
                switch (cutBatch(ref dcBatch, BatchName, ref SourceBatchDeleted))
                {
                    case EResult.eOK:
                        if (SourceBatchDeleted)
                        {
                            logWarning(@"Batch " + BatchName + " with Batch Id=" + dcBatch.Id + " is now empty", "Cut");
                            return EResult.eDeleted;
                        }
                        break;

                    case EResult.eFailed:
                        return EResult.eFailed;

                    case EResult.eSendToSupervisor:
                        return EResult.eSendToSupervisor;

                    case EResult.eNothingToDo:
                        return EResult.eNothingToDo;
                }
                return EResult.eOK;
            }
            catch (Exception ex)
            {
                logError(ex, "Cut");
                return EResult.eFailed;
            }
        }

        /// <summary>
        /// Collects the split tags and runs cutBatchByTag once for each of them. dcBatch is passed
        /// by reference because cutBatchByTag disposes it and fetches it again, so the caller ends
        /// up with the reloaded batch.
        /// </summary>
        EResult cutBatch(ref SuperDoc dcBatch, string BatchName, ref bool SourceBatchDeleted)
        {
            EResult eResult = EResult.eFailed;
            try
            {
                List<string> Tags;
                try
                {
                    Tags = scanForSplitTags(dcBatch);
                }
                catch (Exception ex)
                {
                    logError("Error while cutting: " + ex.Message, "cutBatch");
                    setBatchVerifyComment(dcBatch, ex.Message);
                    dcBatch.ErrorState = EErrorState.crConfigError;
                    dcBatch.ErrorDescription = ex.Message;
                    return EResult.eSendToSupervisor;
                }

                // scanForSplitTags returns null only after it has caught an exception. The split
                // flags are then cleared so that the batch is not picked up for cutting again.
                if (Tags == null)
                {
                    logWarning("No object to cut out found: batch " + BatchName, "cutBatch");
                    ClearBatchOfBatchSettings(dcBatch);
                    eResult = EResult.eNothingToDo;
                }
                else if (Tags.Count == 0)
                {
                    // An empty list means the batch had no children at document or project level.
                    // One pass with the empty tag still runs.
                    if (cutBatchByTag(ref dcBatch, BatchName, "", ref SourceBatchDeleted))
                    {
                        eResult = EResult.eOK;
                    }
                    else
                    {
                        eResult = EResult.eFailed;
                    }
                }
                else
                {
                    if (Tags.Count > 0 || !Tags.Contains(""))
                    {
                        string sTags = string.Empty;
                        foreach (string Tag in Tags)
                        {
                            sTags = sTags + Tag + " ";
                        }
                        logDebug("splitting by tags: " + sTags, "cutBatch");
                    }

                    // The tags run in the order they were found, with "" last. The first failure
                    // returns eFailed, and once the source batch is empty the remaining tags are
                    // skipped.
                    foreach (string tag in Tags)
                    {
                        if (cutBatchByTag(ref dcBatch, BatchName, tag, ref SourceBatchDeleted))
                        {
                            eResult = EResult.eOK;
                        }
                        else
                        {
                            eResult = EResult.eFailed;
                        }
                        if (eResult == EResult.eFailed)
                        {
                            logError("CutBatchByTag failed for SplitTag= " + tag + " , batch " + BatchName, "cutBatch");
                            return eResult;
                        }
                        if (SourceBatchDeleted)
                        {
                            logDebug("source batch " + BatchName + " became empty", "cutBatch");
                            break;
                        }
                    }
                }
                return eResult;
            }
            catch (Exception ex)
            {
                logError(ex, "cutBatch");
                return eResult;
            }
        }

        /// <summary>
        /// Moves every document or project whose SplitOut is set and whose SplitTag equals
        /// CurrentTag out of the source batch file and into one new batch. The new batch is sent to
        /// QConsole and the source batch is reloaded. It returns false on an exception, after the
        /// partly built batch has been sent with eCutError.
        /// </summary>
        bool cutBatchByTag(ref SuperDoc dcBatch, string BatchName, string CurrentTag, ref bool SourceBatchDeleted)
        {
            string Key = string.Empty;
            int lvlBatch = mController.Config.DocLevelCount - 1;
            bool BatchIdSet = false;
            string Sourcename = string.Empty;
            string BatchPath = string.Empty;
            string currentdir = string.Empty;
            SuperDoc dcNB = null;
            SuperDoc dcLB = null;
            SuperDoc dcChild1 = null;
            SuperDoc dcChild2 = null;
            DGraph dgSource = null;
            DNode odSource = null;
            List<DNode> odFiles = new List<DNode>();

            int idx = -1;
            int oldidx = -1;

            try
            {
                Sourcename = dcBatch.Id;
                // When the id contains '#', the first 11 characters are dropped. The rest is used
                // as the file path of the batch graph.
                if (Sourcename.IndexOf('#') > -1)
                {
                    Sourcename = Sourcename.Substring(11);
                }
                // The batch is disposed before its file is loaded and rewritten through a separate
                // graph. It is fetched again by path after the source graph has been saved, or
                // unchanged when no part matched the tag.
                dcBatch.Dispose();

                // The batch file is edited as a plain graph. Nodes that are moved out are removed
                // from it, and it is saved back to the same path.
                dgSource = (DGraph)Activator.CreateInstance(typeof(DGraphClass));
                dgSource.LoadFromFile(Sourcename);

                BatchPath = Path.GetDirectoryName(Sourcename);

                // Flattens the graph depth-first into odFiles, so each node is followed by its
                // descendants. odFiles[0], the first node under WOMDOCUMENTS, is taken as the
                // source batch, and the COPY_ON_CUT attributes are read from it.
                foreach (DNode dn in dgSource.GetDescendant("WOMDOCUMENTS").Children)
                {
                    odFiles.Add(dn);
                    foreach (DNode dnpage in dn.Children)
                    {
                        odFiles.Add(dnpage);
                        foreach (DNode dnfields in dnpage.Children)
                        {
                            odFiles.Add(dnfields);
                            foreach (DNode dnfield in dnfields.Children)
                            {
                                odFiles.Add(dnfield);
                            }
                        }
                    }
                }
                odSource = odFiles[0];

                // The loop starts at 1 to skip the batch node. A node's Level decides its
                // handling: lvlBatch-1 is treated as a document with projects and pages below it,
                // and lvlBatch-2 as a project with pages.
                for (int idn = 1; idn < odFiles.Count; idn++)
                {
                    DNode odFile = odFiles[idn];
                    if ((Convert.ToInt32(odFile["Level"])) == (lvlBatch - 1))
                    {
                        idx = idn;
                        // A node must have children and pass SplitOutSet for the current tag. A
                        // flagged node without children stays in the source batch.
                        if ((odFile.Children.Count > 0) && SplitOutSet(odFile, CurrentTag))
                        {
                            // The new batch is created only on the first match. When nothing
                            // matches, dcNB stays null and the source file is neither saved nor
                            // changed.
                            if (dcNB == null)
                            {
                                dcNB = mController.CreateSuperDoc();
                                Key = dcNB.Id;
                                if (Key.IndexOf('#') > -1)
                                {
                                    Key = Key.Substring(11);
                                }
                                // Directory of the new batch's file. It is passed to CopyToTarget
                                // as the target directory.
                                currentdir = Path.GetDirectoryName(Key);

                                foreach (string fld in gdcCutterCopyOnCut)
                                {
                                    string fldval = null;
                                    try
                                    {
                                        fldval = GetAttribute(odSource, fld);
                                        if (!string.IsNullOrEmpty(fldval))
                                        {
                                            CopyToTargetProp(dcNB, fld, fldval, BatchPath, false);
                                        }
                                    }
                                    catch (Exception ex)
                                    {
                                        logError("Error in CutterCopyOnCut in property " + fld + ": " + ex.Message, "cutBatchByTag");
                                    }
                                }


                                // The PROPAGATE_ON_CUT attributes are taken only from the first
                                // matched node, because BatchIdSet is local to this call.
                                if (!BatchIdSet)
                                {
                                    propagateBatchProperties(dcNB, odFile, BatchPath);
                                    BatchIdSet = true;
                                }
                                // Only the $(BatchId) placeholder is replaced here. For example, a
                                // rule "Cut_$(BatchId)" with BatchName "B17" gives "Cut_B17". When
                                // the limit is 10 and bid has 14 characters, it is cut to 9
                                // characters.
                                string bid = gsBatchIdRule.Replace(@"$(BatchId)", BatchName);
                                if (bid.Length > (mController.Config.DocPropertyMaxSize(lvlBatch, "BatchId")))
                                {
                                    logWarning(@"BatchId " + bid + " too long - will be truncated", "cutBatchByTag");
                                    bid = bid.Substring(0, (mController.Config.DocPropertyMaxSize(lvlBatch, "BatchId")) - 1);
                                }
                                dcNB["BatchId"] = bid;
                            }
                            // Copies the document, its projects and their pages as three new
                            // levels under the new batch. Each SuperDoc is disposed as soon as it
                            // has been filled.
                            dcChild1 = dcNB.CreateChild();

                            CopyToTarget(dcChild1, odFile, currentdir, BatchPath, true);
                            foreach (DNode odproj in odFile.Children)
                            {
                                // Every child consumed here also advances idn, so the outer loop
                                // does not visit these entries of the flat list again. Entries
                                // deeper than the pages are not skipped this way.
                                idn++;
                                dcChild2 = dcChild1.CreateChild();
                                CopyToTarget(dcChild2, odproj, currentdir, BatchPath, true);
                                foreach (DNode odpage in odproj.Children)
                                {
                                    idn++;
                                    SuperDoc dcChild3 = dcChild2.CreateChild();
                                    CopyToTarget(dcChild3, odpage, currentdir, BatchPath, true);
                                    dcChild3.Dispose();
                                }
                                dcChild2.Dispose();
                                dcChild2 = null;
                            }
                            dcChild1.Dispose();
                            dcChild1 = null;
                            // Removing the node from the source graph is what takes it out of the
                            // source batch once the graph is saved.
                            odFile.RemoveFromGraph();
                        }
                    }
                    else if (Convert.ToInt32(odFile["Level"]) == (lvlBatch - 2))
                    {
                        // A project can be flagged on its own even when its document is not. idx
                        // still holds the flat index of the last document-level node seen, and
                        // that node is its parent.
                        if (odFile.Children.Count > 0 && SplitOutSet(odFile, CurrentTag))
                        {
                            if (dcNB == null)
                            {
                                dcNB = mController.CreateSuperDoc();
                                currentdir = dcNB.Id;
                                if (currentdir.IndexOf('#') > -1)
                                {
                                    currentdir = currentdir.Substring(11);
                                }
                                currentdir = Path.GetDirectoryName(currentdir);

                                foreach (string fld in gdcCutterCopyOnCut)
                                {
                                    string fldval = null;
                                    try
                                    {
                                        fldval = GetAttribute(odSource, fld);
                                        if (!string.IsNullOrEmpty(fldval))
                                        {
                                            CopyToTargetProp(dcNB, fld, fldval, BatchPath, false);
                                        }
                                    }
                                    catch (Exception ex)
                                    {
                                        logError("Error in CutterCopyOnCut in property " + fld + ": " + ex.Message, "cutBatchByTag");
                                    }
                                }

                                if (!BatchIdSet)
                                {
                                    propagateBatchProperties(dcNB, odFile, BatchPath);
                                    BatchIdSet = true;
                                }
                                {
                                    string bid = gsBatchIdRule.Replace(@"$(BatchId)", BatchName);
                                    if (bid.Length > (mController.Config.DocPropertyMaxSize(lvlBatch, "BatchId")))
                                    {
                                        logWarning(@"BatchId " + bid + " too long - will be truncated", "cutBatchByTag");
                                        bid = bid.Substring(0, (mController.Config.DocPropertyMaxSize(lvlBatch, "BatchId")) - 1);
                                    }
                                    dcNB["BatchId"] = bid;
                                }
                            }
                            // Projects that come from the same source document share one new
                            // document. For example, two flagged projects under one document give
                            // one new document with two project children, while projects from
                            // another document start a new one.
                            if (oldidx != idx)
                            {
                                if (dcChild1 != null)
                                {
                                    dcChild1.Dispose();
                                }
                                oldidx = idx;
                                dcChild1 = dcNB.CreateChild();
                                dcChild1.ErrorState = EErrorState.crNoError;
                            }
                            dcChild2 = dcChild1.CreateChild();

                            CopyToTarget(dcChild2, odFile, currentdir, BatchPath, true);
                            foreach (DNode child in odFile.Children)
                            {
                                idn++;
                                SuperDoc dcChild3 = dcChild2.CreateChild();
                                CopyToTarget(dcChild3, child, currentdir, BatchPath, true);
                                dcChild3.Dispose();
                            }
                            dcChild2.Dispose();
                            odFile.RemoveFromGraph();
                        }
                    }
                }
                if (dcChild1 != null)
                {
                    dcChild1.Dispose();
                    dcChild1 = null;
                }
                odFiles.Clear();

                // The source graph is saved first, without the moved nodes. The new batch's
                // children then have their states rebuilt and their split flags cleared, and the
                // new batch's own state is rebuilt without clearing them.
                if (dcNB != null)
                {
                    dgSource.WriteFormattedXML = true;
                    dgSource.SaveToXMLFile(Sourcename);
                    dgSource = null;
                    foreach (SuperDoc child in dcNB.Children)
                    {
                        reEvaluateState(child, true);
                    }

                    reEvaluateState(dcNB, false);

                    // The new batch is marked as coming from QCutter, so the next workflow
                    // decision for it uses that queue.
                    PutSourceAttribut(dcNB, "QCutter", "FS_SourceQueue");

                    mController.SendJob("QConsole", dcNB, (int)EPROCESSJOB.eCutted);

                    // The source batch is fetched again by path so that it reflects the saved
                    // file. Its children are walked from the end so that RemoveChild(n) does not
                    // shift the indexes still to be visited, and children left without children of
                    // their own are removed.
                    dcBatch = mController.GetSuperDoc(lvlBatch, Sourcename, false);
                    foreach (SuperDoc child in dcBatch.Children)
                    {
                        reEvaluateState(child, false);
                    }
                    reEvaluateState(dcBatch, false);
                    for (int n = (dcBatch.Children.Count - 1); n >= 0; n--)
                    {
                        dcChild1 = dcBatch.Children[n];
                        int Childs = dcChild1.Children.Count;
                        dcChild1.Dispose();
                        if (Childs == 0)
                        {
                            dcBatch.RemoveChild(n);
                        }
                    }

                    // The caller sees SourceBatchDeleted when no child is left. For example, when
                    // every document of the batch was cut out, the count here is 0.
                    if (dcBatch.Children.Count == 0)
                    {
                        SourceBatchDeleted = true;
                    }
                    else
                    {
                        SourceBatchDeleted = false;
                    }

                }
                else
                {
                    dcBatch = mController.GetSuperDoc(lvlBatch, Sourcename, false);
                }
                return true;
            }
            catch (Exception ex)
            {
                // Disposes whatever children are still open. A batch that was already created is
                // passed on with eCutError instead of being kept.
                if (dcChild2 != null)
                {
                    dcChild2.Dispose();
                    dcChild2 = null;
                }
                if (dcChild1 != null)
                {
                    dcChild1.Dispose();
                    dcChild1 = null;
                }
                if (dcNB != null)
                {
                    mController.SendJob("QConsole", dcNB, (int)EPROCESSJOB.eCutError);
                }
                logError(ex, "cutBatchByTag");
                return false;
            }
        }

        /// <summary>
        /// Rebuilds a node's State and ErrorState from its children and can clear their split
        /// flags. When the node has no children, the values are worked out but nothing is written
        /// to it.
        /// </summary>
        bool reEvaluateState(SuperDoc sd, bool resetsplitflags)
        {
            EDocState State;
            EErrorState Error;
            bool existsrescan = false;
            int plus1 = 0;
            if (sd.Children.Count == 0)
            {
                State = EDocState.crStateDeleted;
                Error = EErrorState.crNoError;
            }
            else
            {
                // Deleted+1 acts as a ceiling above every live state, so the first live child
                // always lowers it.
                State = EDocState.crStateDeleted + 1;
                Error = EErrorState.crNoError;
                foreach (SuperDoc child1 in sd.Children)
                {
                    // Deleted children are counted in plus1 and do not affect the lowest state. A
                    // deleted child in rescan error is remembered.
                    if ((long)(child1.State) >= ((long)EDocState.crStateDeleted))
                    {
                        plus1++;
                        if (child1.ErrorState == EErrorState.crRescan)
                        {
                            existsrescan = true;
                        }
                    }
                    else
                    {
                        // The parent takes the lowest state of its live children, and the error of
                        // that child unless Supervisor has already been chosen. For example, live
                        // children in states 3 and 5 and one deleted child give state 3 with the
                        // error of the state-3 child.
                        if (child1.State < State)
                        {
                            State = child1.State;
                            if (Error != EErrorState.crSupervisor)
                            {
                                Error = child1.ErrorState;
                            }
                        }
                        // A single live child in Supervisor error makes the parent Supervisor,
                        // whatever its state.
                        if (child1.ErrorState == EErrorState.crSupervisor && Error != EErrorState.crSupervisor)
                        {
                            Error = EErrorState.crSupervisor;
                        }
                    }

                    if (resetsplitflags)
                    {
                        child1["SplitTag"] = string.Empty;
                        if (child1.Level == (int)EDocLevel.crProject)
                        {
                            child1["TargetId"] = 0;
                        }
                        else
                        {
                            child1["SplitOut"] = false;
                        }
                    }
                }
                // When every child is deleted, the parent is deleted too, and it gets the Rescan
                // error if any deleted child had it.
                if (sd.Children.Count == plus1)
                {
                    State = EDocState.crStateDeleted;
                }
                if (State == EDocState.crStateDeleted & existsrescan)
                {
                    Error = EErrorState.crRescan;
                }
                if ((sd.State != State) || (sd.ErrorState != Error))
                {
                    sd.State = State;
                    sd.ErrorState = Error;
                }

                // Batch-level nodes keep their own flags. Other nodes lose SplitTag and SplitOut,
                // and projects also have TargetId set to 0.
                if (resetsplitflags && sd.Level != (int)EDocLevel.crBatch)
                {
                    sd["SplitTag"] = string.Empty;
                    sd["SplitOut"] = false;
                    if (sd.Level == (int)EDocLevel.crProject)
                    {
                        sd["TargetId"] = 0;
                    }
                }
            }
            return true;
        }

        /// <summary>
        /// Copies each PROPAGATE_ON_CUT attribute of the node onto the target. A failing property
        /// is logged, and the remaining ones are still copied.
        /// </summary>
        void propagateBatchProperties(SuperDoc target, DNode orgdoc, string BatchDir)
        {
            foreach (string fld in gdcCutterPropagateOnCut)
            {
                try
                {
                    string fldval = null;
                    fldval = GetAttribute(orgdoc, fld);
                    if (!string.IsNullOrEmpty(fldval))
                    {
                        CopyToTargetProp(target, fld, fldval, BatchDir, false);
                    }
                }
                catch (Exception ex)
                {
                    logError("Error in CutterCopyOnCut in property " + fld + ": " + ex.Message, "propagateBatchProperties");
                }
            }
        }

        /// <summary>
        /// Scans the attributes by index and matches the name without regard to case. It returns
        /// the first match as a string, or null when the node has no such attribute.
        /// </summary>
        string GetAttribute(DNode dn, string AttrName)
        {
            object attname = null;
            object attvalue = null;
            for (int attri = 0; attri < dn.AttributeCount; attri++)
            {
                dn.GetAttributeByIndex(attri, ref attname, ref attvalue);
                if (string.Equals(Convert.ToString(attname), AttrName, StringComparison.InvariantCultureIgnoreCase))
                {
                    return Convert.ToString(attvalue);
                }
            }
            return null;
        }

        /// <summary>
        /// The node matches when SplitOut is a non-zero integer and its SplitTag equals Tag, with a
        /// missing tag counted as "". For example, SplitOut "1" with no SplitTag matches Tag "",
        /// but SplitTag "A" does not. A non-numeric SplitOut throws from Convert.ToInt32.
        /// </summary>
        bool SplitOutSet(DNode dn, string Tag)
        {
            string sValue;
            sValue = GetAttribute(dn, "SplitOut");
            if (!string.IsNullOrEmpty(sValue))
            {
                if (Convert.ToInt32(sValue) != 0)
                {
                    sValue = GetAttribute(dn, "SplitTag");
                    if (!string.IsNullOrEmpty(sValue) || string.IsNullOrEmpty(Tag))
                    {
                        if ((sValue ?? string.Empty) == Tag)
                        {
                            return true;
                        }
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Collects the distinct trimmed SplitTag values of the children and grandchildren, and
        /// appends "" once if any of them was empty. For example, the tags "A", " ", "B", "A" give
        /// ["A", "B", ""]. Only a caught exception yields null.
        /// </summary>
        List<string> scanForSplitTags(SuperDoc dcBatch)
        {
            try
            {
                List<string> toreturn = new List<string>();
                string TagValue;
                bool foundsplittagproperty = false;
                bool foundemptysplittag = false;
                foundsplittagproperty = true;
                foreach (SuperDoc child in dcBatch.Children)
                {
                    TagValue = Convert.ToString(child["SplitTag"]).Trim();
                    if (!string.IsNullOrEmpty(TagValue))
                    {
                        if (!toreturn.Contains(TagValue))
                        {
                            toreturn.Add(TagValue);
                        }
                    }
                    else
                    {
                        foundemptysplittag = true;
                    }
                    foreach (SuperDoc child2 in child.Children)
                    {
                        TagValue = Convert.ToString(child2["SplitTag"]).Trim();
                        if (!string.IsNullOrEmpty(TagValue))
                        {
                            if (!toreturn.Contains(TagValue))
                            {
                                toreturn.Add(TagValue);
                            }
                        }
                        else
                        {
                            foundemptysplittag = true;
                        }
                    }
                }
                if (foundemptysplittag)
                {
                    toreturn.Add(string.Empty);
                }
                if (foundsplittagproperty)
                {
                    return toreturn;
                }
                return null;
            }
            catch (Exception ex)
            {
                logError(ex, "scanForSplitTags");
                return null;
            }
        }

        /// <summary>
        /// Clears SplitTag and SplitOut on both child levels. Each assignment swallows its own
        /// exception, so one property that cannot be set does not stop the others.
        /// </summary>
        bool ClearBatchOfBatchSettings(SuperDoc dcBatch)
        {
            try
            {
                foreach (SuperDoc dcBase in dcBatch.Children)
                {
                    try
                    {
                        try
                        {
                            dcBase["SplitTag"] = string.Empty;
                        }
                        catch (Exception)
                        {
                        }
                        try
                        {
                            dcBase["SplitOut"] = false;
                        }
                        catch (Exception)
                        {
                        }
                    }
                    catch (Exception ex)
                    {
                        logDebug(ex.Message, "ClearBatchOfBatchSettings");
                    }
                    foreach (SuperDoc dcProject in dcBase.Children)
                    {
                        try
                        {
                            try
                            {
                                dcProject["SplitTag"] = string.Empty;
                            }
                            catch (Exception)
                            {
                            }
                            try
                            {
                                dcProject["SplitOut"] = false;
                            }
                            catch (Exception)
                            {
                            }
                        }
                        catch (Exception ex)
                        {
                            logDebug(ex.Message, "ClearBatchOfBatchSettings");
                        }
                    }
                }
                return true;
            }
            catch (Exception ex)
            {
                logError(ex, "ClearBatchOfBatchSettings");
                return false;
            }
        }

        /// <summary>
        /// Copies every attribute of a graph node onto a SuperDoc. Level, AnalyzeState and
        /// FieldWeights are skipped, ErrorMsg, Error, Priority, State and Type go to the built-in
        /// members, and everything else goes through CopyToTargetProp.
        /// </summary>
        void CopyToTarget(SuperDoc Target, DNode dn, string TargetBatchDirectory, string BatchDirectory, bool deleteBlobs)
        {
            object attname = null;
            object attvalue = null;
            for (int attri = 0; attri < dn.AttributeCount; attri++)
            {
                dn.GetAttributeByIndex(attri, ref attname, ref attvalue);
                if (string.Equals(Convert.ToString(attname), "Level", StringComparison.Ordinal))
                {
                    continue;
                }
                else if (string.Equals(Convert.ToString(attname), "AnalyzeState", StringComparison.Ordinal))
                {
                    continue;
                }
                else if (string.Equals(Convert.ToString(attname), "FieldWeights", StringComparison.Ordinal))
                {
                    continue;
                }
                else if (string.Equals(Convert.ToString(attname), "ErrorMsg", StringComparison.Ordinal))
                {
                    Target.ErrorDescription = Convert.ToString(attvalue);
                    continue;
                }
                else if (string.Equals(Convert.ToString(attname), "Error", StringComparison.Ordinal))
                {
                    Target.ErrorState = (EErrorState)(Convert.ToInt32(attvalue));
                    continue;
                }
                else if (string.Equals(Convert.ToString(attname), "Priority", StringComparison.Ordinal))
                {
                    Target.Priority = (Convert.ToInt32(attvalue));
                    continue;
                }
                else if (string.Equals(Convert.ToString(attname), "State", StringComparison.Ordinal))
                {
                    Target.State = (EDocState)(Convert.ToInt32(attvalue));
                    continue;
                }
                else if (string.Equals(Convert.ToString(attname), "Type", StringComparison.Ordinal))
                {
                    Target.Kind = (EDocKind)(Convert.ToInt32(attvalue));
                    continue;
                }
                else
                {
                    CopyToTargetProp(Target, attname, attvalue, BatchDirectory, deleteBlobs);
                }
            }
        }

        /// <summary>
        /// When the value names an existing file in the batch directory and the target property is
        /// not a string property, the file's bytes are stored and the file is deleted if asked.
        /// Otherwise the value is stored as a string. Path.Combine returns the value itself when
        /// the value is already an absolute path.
        /// </summary>
        void CopyToTargetProp(SuperDoc Target, object name, object value, string BatchDirectory, bool delete)
        {
            string sVal = Convert.ToString(value);
            // Checking for invalid path characters first keeps Path.Combine and File.Exists from
            // throwing on ordinary text values.
            if (sVal.IndexOfAny(Path.GetInvalidPathChars()) < 0 && File.Exists(Path.Combine(BatchDirectory, sVal)))
            {
                if (mController.Config.DocPropertyType(Target.Level, Convert.ToString(name)) != VbVarType.vbString)
                {
                    using (FileStream fs = new FileStream(Path.Combine(BatchDirectory, sVal), FileMode.Open, FileAccess.Read))
                    {
                        Byte[] dgBuf = new Byte[fs.Length];
                        fs.Read(dgBuf, 0, (int)fs.Length);
                        Target[Convert.ToString(name)] = dgBuf;
                    }
                    if (delete)
                    {
                        File.Delete(Path.Combine(BatchDirectory, sVal));
                    }
                    return;
                }
            }
            Target[Convert.ToString(name)] = sVal;
            return;
        }

        public FSController()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Logs any unhandled exception to both the event log and the controller log, then sets
        /// stoprequest and stops the service.
        /// </summary>
        private void MyUnhandleHandler(object sender, UnhandledExceptionEventArgs args)
        {
            Exception exc = (Exception)args.ExceptionObject;
            EventLog.WriteEntry(string.Format(Resources.ExmessstackUnhand, exc.Message, exc.StackTrace), EventLogEntryType.Error);
            logError(string.Format(Resources.ExmessstackUnhand, exc.Message, exc.StackTrace), "MyUnhandleHandler");
            stoprequest = true;
            this.Stop();
        }

        /// <summary>
        /// The worker runs on an STA background thread, which is where every controller call is
        /// made. The event handle has to exist before the thread starts, because OnStop and the
        /// worker both use it.
        /// </summary>
        [SecurityPermission(SecurityAction.Demand, Flags = SecurityPermissionFlag.ControlAppDomain)]
        protected override void OnStart(string[] args)
        {
            string sFonction = "OnStart";
            try
            {
                AppDomain.CurrentDomain.UnhandledException += new UnhandledExceptionEventHandler(MyUnhandleHandler);
                myWorkerThread = new Thread(MyWorker);
                ewm = new EventWaitHandle(false, EventResetMode.AutoReset);
                myWorkerThread.SetApartmentState(ApartmentState.STA);
                myWorkerThread.IsBackground = true;
                myWorkerThread.Start();
            }
            catch (Exception excm)
            {
                EventLog.WriteEntry(string.Format(Resources.Exmessstack, excm.Message, excm.StackTrace), EventLogEntryType.Error);
                logError(string.Format(Resources.Exmessstack, excm.Message, excm.StackTrace), sFonction);
            }
        }

        /// <summary>
        /// Wakes the worker and then waits in 100 ms steps until it has exited or the service has
        /// already marked itself as stopping.
        /// </summary>
        protected override void OnStop()
        {
            string sFonction = "OnStop";
            try
            {
                ewm.Set();
                while (!this.stoprequest && this.myWorkerThread.IsAlive)
                {
                    Thread.Sleep(100);
                }
            }
            catch (Exception excm)
            {
                EventLog.WriteEntry(string.Format(Resources.Exmessstack, excm.Message, excm.StackTrace), EventLogEntryType.Error);
                logError(string.Format(Resources.Exmessstack, excm.Message, excm.StackTrace), sFonction);
            }
        }

        /// <summary>
        /// Keeps the error file in the configuration directory in step with the service's state.
        /// Nothing happens until MyWorker has found that directory.
        /// </summary>
        void ManageIPSErrorfile(string msg)
        {
            if (string.IsNullOrEmpty(m_IPSConfigDir))
            {
                return;
            }

            bool Finished = false;
            do
            {
                try
                {
                    string IPSErrorfilename = System.IO.Path.Combine(m_IPSConfigDir, FSController.IPSErrorFile);
                    // A null or empty message removes the error file, and any other message
                    // replaces it. A failed file operation is logged and not retried.
                    if (System.IO.File.Exists(IPSErrorfilename) && string.IsNullOrEmpty(msg))
                    {
                        System.IO.File.Delete(IPSErrorfilename);
                    }
                    else if (!string.IsNullOrEmpty(msg))
                    {
                        using (FileStream dfs = new FileStream(IPSErrorfilename, FileMode.Create, FileAccess.Write, FileShare.None))
                        {
                            dfs.Write(System.Text.Encoding.UTF8.GetBytes(msg), 0, System.Text.Encoding.UTF8.GetByteCount(msg));
                            dfs.Close();
                        }
                    }
                    Finished = true;
                }
                catch (Exception ex)
                {
                    logError(ex, "ManageIPSErrorfile");
                    Finished = true;
                }
            } while (!Finished);
        }

        /// <summary>
        /// Body of the worker thread. The outer loop runs one connect, work and disconnect cycle
        /// and repeats it after a CID change, or after an exception with a one-minute pause. It
        /// returns when ewm is signalled or when it has stopped the service itself.
        /// </summary>
        void MyWorker()
        {
            string sFonction = "MyWorker";
            bool firstmsgok = false;
            int CheckComponentInterval = 1;
            DateTime LastCheckComp = DateTime.MinValue;
            bool isfirstorrestart = false;
            string QNext = string.Empty;
            string ResetValue = string.Empty;
            int JobCommand = -1;
            string skipverify = string.Empty;
            bool isskipverify = false;
            bool startconnectmsg = false;
            bool startconnectmsg2 = false;
            bool firstconnect = false;
            bool iswebmode = false;
            TimeSpan WaitTimeOut = new TimeSpan(0, 1, 0);
            EPROCESSJOB Status = EPROCESSJOB.eSendToSupervisor;
            do
            {
                try
                {
                    // isfirstorrestart is true only after a CID change, so the log shows whether
                    // this pass is a reconnect.
                    if (!isfirstorrestart)
                    {
                        logDebug("starting", sFonction);
                    }
                    else
                    {
                        logDebug("restarting", sFonction);
                        isfirstorrestart = false;
                        CIDchanged = 0;
                    }

                    mRole = FSController.APP_NAME;

                    startconnectmsg = false;
                    startconnectmsg2 = false;

                    #region Attach and get Ips-Config
                    // This loop repeats until a connection succeeds. Each failure in web mode
                    // waits one minute on ewm, and if ewm is signalled during that wait the worker
                    // returns.
                    do
                    {
                        string Ipspath = string.Empty;
                        RegistryKey rkIPS = Registry.LocalMachine.OpenSubKey(mIPSReg);
                        // The registry value under mIPSReg is what switches on web mode. Without
                        // it, licensing is not checked and a failed connection stops the service.
                        if (rkIPS != null)
                        {
                            Ipspath = Convert.ToString(rkIPS.GetValue(mIPSRegKey, "", RegistryValueOptions.None));
                            if (!string.IsNullOrEmpty(Ipspath))
                            {
                                iswebmode = true;
                                RegistryKey rk = Registry.LocalMachine.OpenSubKey(mDCore, RegistryKeyPermissionCheck.ReadWriteSubTree);
                                if (rk != null)
                                {
                                    // If the stored license mode is not 7, the mode and the
                                    // license file path are written back.
                                    if (Convert.ToInt32(rk.GetValue("LicenseMode", -1, RegistryValueOptions.None)) != 7)
                                    {
                                        rk.SetValue("LicenseMode", 7, RegistryValueKind.DWord);
                                        rk.SetValue("LicenseFile", @"C:\Users\Public\Documents\JalnevoFS\cfg\Jalnevo.lic", RegistryValueKind.String);
                                    }
                                    Ipspath = System.IO.Path.Combine(Ipspath, "cfg", FSController.LicenseFile);
                                    if (System.IO.Directory.Exists(System.IO.Path.GetDirectoryName(Ipspath)))
                                    {
                                        m_IPSConfigDir = System.IO.Path.GetDirectoryName(Ipspath);
                                    }
                                    // A missing license file is reported to the error file and the
                                    // event log on the first attempt only. Every retry still
                                    // writes to the log.
                                    if (!System.IO.File.Exists(Ipspath))
                                    {
                                        if (!startconnectmsg)
                                        {
                                            ManageIPSErrorfile(Resources.LicNotExisting);
                                            EventLog.WriteEntry(Resources.LicNotExisting, EventLogEntryType.Error);
                                            startconnectmsg = true;
                                        }
                                        logError(Resources.LicNotExisting, sFonction);
                                        if (ewm.WaitOne(WaitTimeOut))
                                        {
                                            return;
                                        }
                                        continue;
                                    }
                                }
                                else
                                {
                                    // Without the controller's registry key the service cannot
                                    // attach, so it stops at once and does not retry.
                                    if (!startconnectmsg)
                                    {
                                        ManageIPSErrorfile(Resources.ProfNotFound);
                                        EventLog.WriteEntry(Resources.ProfNotFound, EventLogEntryType.Error);
                                        startconnectmsg = true;
                                    }
                                    logError(Resources.ProfNotFound, sFonction);
                                    stoprequest = true;
                                    this.Stop();
                                    return;
                                }
                            }
                        }
                        try
                        {
                            // A new controller object is created on every attempt, and the profile
                            // is attached before Connect is called.
                            mMapId = -1;
                            mController = (Controller)Activator.CreateInstance(typeof(ControllerClass));

                            // For example, this gives
                            // \HKEY_LOCAL_MACHINE\Software\Zendelor\Jalnevo\DCore\Profiles\FSController\FSController.
                            string sProfile = @"\HKEY_LOCAL_MACHINE\" + mDCoreProfile + @"\" + mRole + @"\" + mRole;
                            logDebug("Attach by profile " + sProfile, sFonction);

                            mController.Attach(sProfile, null, null);

                            string sClientInfos = "Attached, " + Convert.ToString(mController.Connector["ConnectorType"]) + " V" +
                                                                 Convert.ToString(mController.Connector["ConnectorVersion"]);
                            logDebug(sClientInfos, sFonction);

                            mController.Connect(mMapId);
                            logDebug("Connected, ConnId=" + mController.Connector.ConnectionHandle, sFonction);

                            log(Zendelor.DCore.Interop.ELogMsgCategory.crMsgVersion, FSController.APP_NAME + " v" + Assembly.GetExecutingAssembly().GetName().Version.ToString(4), sFonction);

                            firstconnect = true;
                        }
                        catch (Exception excm)
                        {
                            if (!startconnectmsg2)
                            {
                                ManageIPSErrorfile(string.Format(Resources.Exmessstack, excm.Message, excm.StackTrace));
                                EventLog.WriteEntry(string.Format(Resources.Exmessstack, excm.Message, excm.StackTrace), EventLogEntryType.Error);
                                startconnectmsg2 = true;
                            }
                            logError(string.Format(Resources.Exmessstack, excm.Message, excm.StackTrace), sFonction);
                            // In web mode a failed connect is retried after the wait. Otherwise
                            // the service stops itself.
                            if (!iswebmode)
                            {
                                stoprequest = true;
                                this.Stop();
                                return;
                            }
                            if (ewm.WaitOne(WaitTimeOut))
                            {
                                return;
                            }
                        }
                        if (firstconnect)
                        {
                            break;
                        }
                    } while (true);
                    #endregion

                    #region Get Workflow Configuration and some Document Properties
                    // loadConfig has to run before initDocModelProps and before the watchers,
                    // because they rely on mWorkflowGraph and gTimeoutqueues. Each failure here
                    // stops the service and leaves the outer loop.
                    if (!loadConfig())
                    {
                        string sTemp = Resources.NoWFCFG;
                        ManageIPSErrorfile(sTemp);
                        EventLog.WriteEntry(sTemp, EventLogEntryType.Error);
                        logError(sTemp, sFonction);
                        stoprequest = true;
                        this.Stop();
                        break;
                    }

                    if (!initDocModelProps())
                    {
                        string sTemp = Resources.NoProperties;
                        ManageIPSErrorfile(sTemp);
                        EventLog.WriteEntry(sTemp, EventLogEntryType.Error);
                        logError(sTemp, sFonction);
                        stoprequest = true;
                        this.Stop();
                        break;
                    }
                    #endregion
                    // Passing null deletes any leftover error file once the connection and
                    // configuration are both in order.
                    ManageIPSErrorfile(null);

                    #region Watchers on which directories will be watched?

                    // The DB watcher restarts DBManager when files in the "src" folder next to the
                    // database path change. The CID watcher reacts to XML changes in the folder of
                    // the CID file, and the queue root is read from the same key.
                    RegistryKey rksubs = Registry.LocalMachine.OpenSubKey(System.IO.Path.Combine(FSController.mDCore, @"Profiles\FSController\FSController\ConnectorProfile"));
                    if (rksubs != null)
                    {
                        string ipath = Convert.ToString(rksubs.GetValue("DBPath", "", RegistryValueOptions.None));
                        ipath = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(ipath)), "src");
                        if (Directory.Exists(ipath))
                        {
                            myDBWatcher = new FileSystemWatcher();
                            myDBWatcher.Path = ipath;
                            myDBWatcher.NotifyFilter = NotifyFilters.LastWrite | NotifyFilters.FileName;
                            myDBWatcher.Filter = "*.*";
                            myDBWatcher.Changed += new FileSystemEventHandler(MyOnDBChanged);
                            myDBWatcher.Created += new FileSystemEventHandler(MyOnDBChanged);
                            myDBWatcher.EnableRaisingEvents = true;
                        }
                        ipath = Convert.ToString(rksubs.GetValue("CIDFile", "", RegistryValueOptions.None));
                        ipath = Path.GetDirectoryName(ipath);
                        myCIDWatcher = new FileSystemWatcher();
                        myCIDWatcher.Path = ipath;
                        myCIDWatcher.NotifyFilter = NotifyFilters.LastWrite | NotifyFilters.FileName;
                        myCIDWatcher.Filter = "*.xml";
                        myCIDWatcher.Changed += new FileSystemEventHandler(MyOnCIDChanged);
                        myCIDWatcher.EnableRaisingEvents = true;
                        m_queuedirectory = Convert.ToString(rksubs.GetValue("QueueDirectory", "", RegistryValueOptions.None));
                    }
                    // Every queue path is built from m_queuedirectory, so the service stops when
                    // that value is missing.
                    if (string.IsNullOrEmpty(m_queuedirectory))
                    {
                        string sTemp = Resources.NoQueues;
                        ManageIPSErrorfile(sTemp);
                        EventLog.WriteEntry(sTemp, EventLogEntryType.Error);
                        logError(sTemp, sFonction);
                        stoprequest = true;
                        this.Stop();
                        break;
                    }
                    if (gTimeoutqueues != null && gTimeoutqueues.Count > 0)
                    {
                        myTimeOutworker = new Thread(Timeoutworker);
                        myTimeOutworker.IsBackground = true;
                        myTimeOutworker.Start();
                    }
                    // A new XML file in QConsole sets jobarrived, so the next pass polls the
                    // controller for it.
                    myQueueWatcher = new FileSystemWatcher();
                    myQueueWatcher.Path = System.IO.Path.Combine(m_queuedirectory, "QConsole");
                    myQueueWatcher.Filter = "*.xml";
                    myQueueWatcher.NotifyFilter = NotifyFilters.LastWrite | NotifyFilters.FileName;
                    myQueueWatcher.Created += new FileSystemEventHandler(MyOnQueueChanged);
                    myQueueWatcher.EnableRaisingEvents = true;

                    #endregion

                    #region Wait for events and do the job

                    // Each pass checks the components when their interval has passed, handles at
                    // most one job, and waits up to CheckInterval for a stop signal.
                    do
                    {
                        firstmsgok = true;
                        // Check the components only all 60 seconds
                        TimeSpan iTimeSpan = DateTime.Now - LastCheckComp;
                        if (iTimeSpan.TotalSeconds > CheckComponentInterval)
                        {
                            // The other components are checked only once DBManager is running.
                            // Analyze's result does not count toward firstmsgok.
                            if (!CheckComponent("DBManager"))
                            {
                                firstmsgok = false;
                            }
                            else
                            {
                                if (!CheckComponent("Import"))
                                {
                                    firstmsgok = false;
                                }
                                if (!CheckComponent("Export"))
                                {
                                    firstmsgok = false;
                                }
                                if (!CheckComponent("WebVerify"))
                                {
                                    firstmsgok = false;
                                }
                                CheckComponent("Analyze");
                            }

                            LastCheckComp = DateTime.Now;
                            // After each component check a poll is forced, so jobs are fetched
                            // even without a watcher event.
                            lock (lockjob)
                            {
                                jobarrived = true;
                            }
                        }
                        // if any of the available components could not be started, we check every second
                        if (!firstmsgok)
                        {
                            CheckComponentInterval = 1;
                        }
                        else
                        {
                            CheckComponentInterval = 60;
                        }
                        lock (lockjob)
                        {
                            if (jobarrived)
                            {
                                // The job's result code is kept as JobCommand, and the job is
                                // marked as read and committed before the batch is loaded.
                                if (mController.GetJob())
                                {
                                    logDebug("got Job", sFonction);
                                    string BatchId = mController.CurrentJob.SuperDoc.Id;
                                    JobCommand = (int)mController.CurrentJob.Result;
                                    mController.CurrentJob.Result = ((int)EPROCESSJOB.eReadJob);
                                    mController.CommitJob();

                                    SuperDoc dcBatch = mController.GetSuperDoc((int)EDocLevel.crBatch, BatchId, true);
                                    // SkipVerify
                                    skipverify = GetSourceAttribut(dcBatch, "FS_SkipVerify");
                                    // The skip-verify choice is stored in the batch's hidden
                                    // properties the first time, with "notset" when WFParam2 is
                                    // empty, so later jobs read the stored value and not WFParam2.
                                    if (string.IsNullOrEmpty(skipverify) && mController.Config.DocPropertyExists((int)EDocLevel.crBatch, "WFParam2"))
                                    {
                                        string wfParam2 = Convert.ToString(dcBatch["WFParam2"]);
                                        wfParam2 = (string.IsNullOrEmpty(wfParam2) ? "notset" : wfParam2);
                                        PutSourceAttribut(dcBatch, wfParam2, "FS_SkipVerify");
                                        skipverify = wfParam2;
                                    }
                                    isskipverify = skipverify.Equals("SKIPVERIFY", StringComparison.InvariantCultureIgnoreCase);
                                    // end skipverify

                                    skipverify = GetSourceAttribut(dcBatch, "FS_SourceQueue");

                                    ResetValue = string.Empty;
                                    // skipverify now holds the batch's stored source queue, and
                                    // that is what processJob matches the rule Queue against.
                                    Status = processJob(mWorkflowGraph.GetDescendant("WFTABLE"), ref dcBatch, skipverify, ref QNext, ref JobCommand, ref ResetValue);

                                    // Trash and deletion remove the batch. Both supervisor results
                                    // are turned into a send to QSupervisor with skip-verify
                                    // switched off.
                                    if (Status == EPROCESSJOB.eSendToTrash || Status == EPROCESSJOB.eIsDeleted)
                                    {
                                        mController.Connector.DeleteDocument(dcBatch);
                                        logWorkflow("Send batch to trash", sFonction);
                                    }
                                    else if (Status == EPROCESSJOB.eSendToSupervisor || Status == EPROCESSJOB.eSendToDefaultSupervisor)
                                    {
                                        QNext = "QSupervisor";
                                        isskipverify = false;
                                        logWorkflow("Send batch due to an error to Supervisor", sFonction);
                                        Status = EPROCESSJOB.eSendJob;
                                    }

                                    if (Status == EPROCESSJOB.eSendJob)
                                    {
                                        if (iswebmode)
                                        {
                                            // In web mode every verify queue and the supervisor
                                            // queue are redirected to QVerify1.
                                            if (QNext.StartsWith("QVerify", StringComparison.InvariantCultureIgnoreCase) || QNext.Equals("QSupervisor", StringComparison.InvariantCultureIgnoreCase))
                                            {
                                                QNext = "QVerify1";
                                            }
                                        }
                                        // A batch that skips verification is raised to
                                        // ApprovedByUser and sent to QExport in place of QVerify1.
                                        if ((QNext == "QVerify1") & (isskipverify))
                                        {
                                            logWorkflow("Send batch to Export to implement SkipVerify", sFonction);
                                            PrepareSkipVerify(dcBatch);
                                            QNext = "QExport";
                                        }
                                        if (QNext == "QTrash")
                                        {
                                            mController.Connector.DeleteDocument(dcBatch);
                                            logWorkflow("Send batch to trash", sFonction);
                                        }
                                        else
                                        {
                                            // The target queue is recorded as the batch's source
                                            // queue for the next decision. The property that named
                                            // a dynamic target queue is cleared before the batch
                                            // is sent.
                                            PutSourceAttribut(dcBatch, QNext, "FS_SourceQueue");
                                            if (!string.IsNullOrEmpty(ResetValue))
                                            {
                                                dcBatch[ResetValue] = string.Empty;
                                            }
                                            mController.SendJob(QNext, dcBatch, JobCommand);
                                            logWorkflow(string.Format("Send batch to {0}", QNext), sFonction);
                                        }
                                    }
                                    else if (Status == EPROCESSJOB.eFreeJob)
                                    {
                                        // The batch is released without being sent. HoldJob and
                                        // StopWorkflow have no branch here either, so for them
                                        // only the log is flushed.
                                        logWorkflow("Action = FreeJob", sFonction);
                                        if (!string.IsNullOrEmpty(ResetValue))
                                        {
                                            dcBatch[ResetValue] = string.Empty;
                                        }
                                        dcBatch.Dispose();
                                    }
                                    else if (Status == EPROCESSJOB.eCancelJob)
                                    {
                                        logWorkflow("Current action is CancelJob", sFonction);
                                        // CancelJob sends the batch back to QConsole with the
                                        // original command, so it goes through processJob again,
                                        // for example after a cut.
                                        mController.SendJob("QConsole", dcBatch, JobCommand);
                                    }
                                    flushLog();
                                }
                                else
                                {
                                    // The controller had no job, so polling stops until a watcher
                                    // or the next component check sets the flag again.
                                    jobarrived = false;
                                }
                            }
                        }

                        // exit because of stoprequest or restart because of changed CID
                        if (!ewm.WaitOne(CheckInterval))
                        {
                            // Exchange resets the flag and returns its old value. Only a 1 ends
                            // the loop with a restart, and 0 goes on to the next pass. A signalled
                            // ewm skips this and ends the loop without a restart.
                            if (Interlocked.Exchange(ref CIDchanged, 0) != 1)
                            {
                                continue;
                            }
                            isfirstorrestart = true;
                        }
                        break;
                    } while (true);
                    #endregion

                    // The watchers are released first so that no callback calls into the
                    // controller while it is being shut down. Then every component is stopped, and
                    // the controller is disconnected and detached.
                    if (myCIDWatcher != null)
                    {
                        myCIDWatcher.Dispose();
                        myCIDWatcher = null;
                    }
                    if (myDBWatcher != null)
                    {
                        myDBWatcher.Dispose();
                        myDBWatcher = null;
                    }
                    if (myQueueWatcher != null)
                    {
                        myQueueWatcher.Dispose();
                        myQueueWatcher = null;
                    }

                    CheckComponent("Import", true);
                    CheckComponent("Export", true);
                    CheckComponent("Analyze", true);
                    CheckComponent("DBManager", true);
                    CheckComponent("WebVerify", true);
                    mController.Disconnect("");
                    mController.Detach("");
                    // Only a CID change repeats the outer loop. A stop ends the thread.
                    if (!isfirstorrestart)
                    {
                        break;
                    }
                }
                catch (Exception excm)
                {
                    // After any error the watchers and components are torn down and the worker
                    // waits a minute. Then it tries the whole cycle again unless it is stopped
                    // during the wait.
                    ManageIPSErrorfile(string.Format(Resources.Exmessstack, excm.Message, excm.StackTrace));
                    EventLog.WriteEntry(string.Format(Resources.Exmessstack, excm.Message, excm.StackTrace), EventLogEntryType.Error);
                    logError(string.Format(Resources.Exmessstack, excm.Message, excm.StackTrace), sFonction);
                    if (myCIDWatcher != null)
                    {
                        myCIDWatcher.Dispose();
                        myCIDWatcher = null;
                    }
                    if (myDBWatcher != null)
                    {
                        myDBWatcher.Dispose();
                        myDBWatcher = null;
                    }
                    if (myQueueWatcher != null)
                    {
                        myQueueWatcher.Dispose();
                        myQueueWatcher = null;
                    }
                    if (m_queuedirectory != null)
                    {
                        CheckComponent("Import", true);
                        CheckComponent("Export", true);
                        CheckComponent("Analyze", true);
                        CheckComponent("DBManager", true);
                        CheckComponent("WebVerify", true);
                    }
                    if (firstconnect)
                    {
                        try
                        {
                            mController.Disconnect("");
                            mController.Detach("");
                        }
                        catch
                        {
                        }
                        firstconnect = false;
                    }
                    if (ewm.WaitOne(WaitTimeOut))
                    {
                        return;
                    }
                }
            } while (true);
        }

        bool CheckComponent(string name)
        {
            return CheckComponent(name, false);
        }

        /// <summary>
        /// With shutdown false, it starts the component if it is not running and returns true only
        /// when it finds it already running. With shutdown true, it stops the component. A missing
        /// registry entry gives false.
        /// </summary>
        bool CheckComponent(string name, bool shutdown)
        {
            lock (lockobject)
            {
                RegistryKey rk = Registry.LocalMachine.OpenSubKey(string.Format(mWomComp, name));
                if (rk != null)
                {
                    string workingdir = Convert.ToString(rk.GetValue("Workingdirectory", string.Empty));
                    if (!string.IsNullOrEmpty(workingdir))
                    {
                        string exename = Convert.ToString(rk.GetValue("EXEPath", string.Empty));
                        if (!string.IsNullOrEmpty(exename))
                        {
                            bool stop = false;
                            string QName = "";
                            // Only processes whose command line contains this component's working
                            // directory are counted, so copies of the same executable running from
                            // other directories are left alone.
                            Process[] procs = FilterProcesses(GetProcessesByName(Path.GetFileNameWithoutExtension(exename)), workingdir);
                            // Analyze and Export, and any shutdown, look at the component's queue
                            // folder named Q plus the component name.
                            if (name.Equals("Analyze", StringComparison.InvariantCultureIgnoreCase) ||
                                name.Equals("Export", StringComparison.InvariantCultureIgnoreCase) ||
                                shutdown)
                            {
                                QName = Path.Combine(m_queuedirectory, @"Q" + name);
                                if (Directory.Exists(QName))
                                {
                                    // The Analyze queue watcher is created once and calls back
                                    // into CheckComponent whenever a job file appears.
                                    if (myWatcher == null && name.Equals("Analyze", StringComparison.InvariantCultureIgnoreCase))
                                    {
                                        // watch for changes in queue
                                        myWatcher = new FileSystemWatcher();
                                        myWatcher.Path = QName;
                                        myWatcher.NotifyFilter = NotifyFilters.FileName;
                                        myWatcher.Filter = "*.xml";
                                        myWatcher.Created += new FileSystemEventHandler(MyOnCreated);
                                        myWatcher.EnableRaisingEvents = true;
                                    }

                                    string[] queuefiles = Directory.GetFiles(QName, "*.xml", SearchOption.TopDirectoryOnly);
                                    // Analyze is stopped when its queue is empty, so it runs only
                                    // while it has work.
                                    if ((queuefiles.Length == 0 && name.Equals("Analyze", StringComparison.InvariantCultureIgnoreCase)) || shutdown)
                                    {
                                        stop = true;
                                    }
                                    // When the component is down while its queue holds jobs, jobs
                                    // with a high retry count are moved to the verify queue.
                                    if (procs.Length == 0 && queuefiles.Length > 0)
                                    {
                                        this.CheckRetryCount(queuefiles);
                                    }
                                }
                            }

                            // On shutdown, Import and DBManager are killed only when they run with
                            // NOGUI. The loop waits in 500 ms steps until each process has exited.
                            if ((name.Equals("Import", StringComparison.InvariantCultureIgnoreCase) ||
                                name.Equals("DBManager", StringComparison.InvariantCultureIgnoreCase)) &&
                                shutdown)
                            {
                                foreach (Process p in procs)
                                {
                                    if (GetCommandLine(p).IndexOf("NOGUI") > -1)
                                    {
                                        try
                                        {
                                            p.Kill();
                                            do { } while (!p.WaitForExit(500));
                                        }
                                        catch { }
                                    }
                                }
                            }
                            else
                            if (name.Equals("WebVerify", StringComparison.InvariantCultureIgnoreCase) &&
                                shutdown)
                            {
                                // On shutdown WebVerify is killed outright, whatever its command
                                // line.
                                foreach (Process p in procs)
                                {
                                    try
                                    {
                                        p.Kill();
                                        do { } while (!p.WaitForExit(500));
                                    }
                                    catch { }
                                }
                            }
                            else
                            if (stop)
                            {
                                // A stop asks the process to exit by creating Disconnect.signal in
                                // its queue. Each process gets 60 seconds before it is killed, and
                                // false is returned when the signal file no longer exists or no
                                // process was running.
                                if (procs.Length > 0)
                                {
                                    using (FileStream diskfile = File.Create(Path.Combine(QName, "Disconnect.signal"))) { }
                                    foreach (Process ps in procs)
                                    {
                                        if (!ps.WaitForExit(60000))
                                        {
                                            ps.Kill();
                                        }
                                    }
                                    if (File.Exists(Path.Combine(QName, "Disconnect.signal")))
                                    {
                                        File.Delete(Path.Combine(QName, "Disconnect.signal"));
                                    }
                                    else
                                    {
                                        return false;
                                    }
                                }
                                else
                                {
                                    return false;
                                }
                            }
                            else
                            {
                                if (procs.Length == 0)
                                {
                                    // After 10 counted attempts the error is logged, but a start
                                    // is still attempted.
                                    if (GetDictionary(name) >= 10)
                                    {
                                        logError(string.Format("Component {0} not able to start. Giving up", name), "CheckComponent");
                                    }

                                    // Components other than WebVerify start headless with a
                                    // profile named after the executable plus "_FS". WebVerify
                                    // takes its arguments from the registry and gets no window.
                                    ProcessStartInfo cStart = new ProcessStartInfo();
                                    if (!name.Equals("WebVerify", StringComparison.InvariantCultureIgnoreCase))
                                    {
                                        cStart.Arguments = "/profile=" + Path.GetFileNameWithoutExtension(exename) + "_FS " +
                                            "/NOGUI";
                                    }
                                    cStart.WorkingDirectory = workingdir;
                                    cStart.FileName = Path.Combine(workingdir, exename);
                                    cStart.UseShellExecute = false;
                                    if (name.Equals("WebVerify", StringComparison.InvariantCultureIgnoreCase))
                                    {
                                        string webmodearg = Convert.ToString(rk.GetValue("Args", ""));
                                        if (!string.IsNullOrEmpty(webmodearg))
                                        {
                                            cStart.Arguments = webmodearg;
                                        }
                                        cStart.CreateNoWindow = true;
                                    }
                                    // Every start adds 1 to the counter and returns false, so the
                                    // caller checks again after one second. Finding the process
                                    // running resets the counter to 0.
                                    Process.Start(cStart);
                                    SetDictionary(name, 1);
                                }
                                else
                                {
                                    SetDictionary(name, 0);
                                    return true;
                                }
                            }
                        }
                    }
                }
                else
                    return false;
            }
            return false;
        }

        /// <summary>
        /// A plain substring test of the working directory against the command line returned by
        /// GetCommandLine.
        /// </summary>
        Process[] FilterProcesses(Process[] procs, string workingdirectory)
        {
            List<Process> workingdirprocs = new List<Process>();
            foreach (Process ps in procs)
            {
                if (GetCommandLine(ps).IndexOf(workingdirectory) > -1)
                {
                    workingdirprocs.Add(ps);
                }
            }
            return workingdirprocs.ToArray();
        }

        /// <summary>
        /// Checks each queue that has a timeout once a minute. Files last accessed at least that
        /// many minutes ago are moved to QConsole under the next free job name, and any error skips
        /// the rest of that pass.
        /// </summary>
        void Timeoutworker()
        {
            string QConsole = Path.Combine(m_queuedirectory, "QConsole");
            do
            {
                try
                {
                    FileInfo fi;
                    foreach (KeyValuePair<string, int> kv in gTimeoutqueues)
                    {
                        foreach (string file in Directory.GetFiles(Path.Combine(m_queuedirectory, kv.Key), "*.xml", SearchOption.TopDirectoryOnly))
                        {
                            fi = new FileInfo(file);
                            // For example, with a timeout of 30, a file last accessed 31 minutes
                            // ago is moved and one accessed 29 minutes ago stays.
                            if (DateTime.Now.Subtract(fi.LastAccessTime).TotalMinutes >= kv.Value)
                            {
                                fi.MoveTo(Path.Combine(QConsole, GetNextAvailableFile(QConsole, "job", ".xml")));
                            }
                        }
                    }
                }
                catch
                {
                }
                Thread.Sleep(60 * 1000);
            } while (true);
        }

        /// <summary>
        /// A new job file in the Analyze queue makes sure Analyze is running.
        /// </summary>
        void MyOnCreated(object source, FileSystemEventArgs e)
        {
            CheckComponent("Analyze");
        }

        void MyOnDBChanged(object source, FileSystemEventArgs e)
        {
            // Events less than 500 ms after the last handled one are ignored, so a burst of file
            // changes restarts DBManager only once.
            if (DateTime.Now.Subtract(lastDBAct).TotalMilliseconds > 500)
            {
                lock (lockobject)
                {
                    CheckComponent("DBManager", true);
                    CheckComponent("DBManager", false);
                    lastDBAct = DateTime.Now;
                }
            }
        }

        void MyOnCIDChanged(object source, FileSystemEventArgs e)
        {
            // Only the file with this name triggers a reconnect. Events are switched off after the
            // first one, so further writes cannot set the flag again before the restart.
            if (string.Equals(e.Name, @"Jalnevo.xml", StringComparison.InvariantCultureIgnoreCase))
            {
                Interlocked.Exchange(ref CIDchanged, 1);
                myCIDWatcher.EnableRaisingEvents = false;
            }
        }

        /// <summary>
        /// Only signals that a job may be waiting. The poll itself is done on the worker thread.
        /// </summary>
        void MyOnQueueChanged(object source, FileSystemEventArgs e)
        {
            lock (lockjob)
            {
                jobarrived = true;
            }
        }

        /// <summary>
        /// Returns the executable path followed by the command line read from WMI Win32_Process,
        /// separated by spaces.
        /// </summary>
        string GetCommandLine(Process process)
        {
            try
            {
                StringBuilder commandLine = new StringBuilder(process.MainModule.FileName + " ");
                using (ManagementObjectSearcher searcher = new ManagementObjectSearcher(
                    "SELECT CommandLine FROM Win32_Process WHERE ProcessId = " + process.Id))
                {
                    foreach (var @object in searcher.Get())
                    {
                        commandLine.Append(@object["CommandLine"] + " ");
                    }
                }
                return commandLine.ToString();
            }
            catch
            {
                // Without WMI the command line is read from /proc. When it cannot be read at all,
                // "/NOGUI" is returned. Such a process still counts as headless, but it fails the
                // working-directory filter unless the directory string is contained in "/NOGUI".
                return ProcCommandLine(process.Id) ?? "/NOGUI";
            }
        }

        /// <summary>
        /// Returns the start counter for a component, or 0 if none has been recorded.
        /// </summary>
        int GetDictionary(string name)
        {
            if (Components.ContainsKey(name))
            {
                return Components[name];
            }
            return 0;
        }

        /// <summary>
        /// A non-zero value is added to the counter and 0 resets it. For example, three failed
        /// starts leave 3, and finding the process running sets it back to 0.
        /// </summary>
        void SetDictionary(string name, int wert)
        {
            if (!Components.ContainsKey(name))
            {
                Components.Add(name, 0);
            }
            if (wert != 0)
            {
                Components[name] += wert;
            }
            else
            {
                Components[name] = wert;
            }
        }

        /// <summary>
        /// Reads one attribute from the root of the zipped graph stored in UnregisteredProperties.
        /// It returns "" when the property is empty, the attribute is missing, or loading fails.
        /// </summary>
        string GetSourceAttribut(SuperDoc sd, string AttrName)
        {
            try
            {
                DGraph dg = null;
                byte[] CByte = (byte[])(sd["UnregisteredProperties"]);
                if (CByte == null)
                {
                    return string.Empty;
                }
                else
                {
                    dg = (DGraph)Activator.CreateInstance(typeof(DGraphClass));
                    dg.LoadFromZippedBinaryBuffer(ref CByte);
                    DNode dnRoot = dg.Root;
                    string Value = GetAttribute(dnRoot, AttrName);
                    return string.IsNullOrEmpty(Value) ? string.Empty : Value;
                }
            }
            catch (Exception ex)
            {
                logDebug(ex.Message + Environment.NewLine + ex.StackTrace, "GetSourceQueue");
                return string.Empty;
            }
        }

        /// <summary>
        /// The value comes before the attribute name in the argument list. Any existing graph is
        /// unzipped so that its other attributes are kept, or a new one is created, and it is
        /// zipped back into UnregisteredProperties.
        /// </summary>
        void PutSourceAttribut(SuperDoc sd, string value, string Attrname)
        {
            try
            {
                DGraph dg = null;
                byte[] CByte = (byte[])(sd["UnregisteredProperties"]);
                if (CByte == null)
                {
                    dg = (DGraph)Activator.CreateInstance(typeof(DGraphClass));
                }
                else
                {
                    dg = (DGraph)Activator.CreateInstance(typeof(DGraphClass));
                    dg.LoadFromZippedBinaryBuffer(ref CByte);
                }
                dg.Root[Attrname] = value;
                CByte = dg.SaveToZippedBinaryBuffer();
                sd["UnregisteredProperties"] = CByte;
            }
            catch (Exception ex)
            {
                logDebug(ex.Message + Environment.NewLine + ex.StackTrace, "PutSourceQueue");
            }
        }

        /// <summary>
        /// Loads the WFCFG entry of the CID base configuration. Its string value is parsed as XML
        /// into mWorkflowGraph, and the queue timeouts are collected. Any failure returns false,
        /// which stops the service.
        /// </summary>
        bool loadConfig()
        {
            CID cidObj = mController.Config.CID;
            if (cidObj == null)
            {
                logError("CidObj not set!", "WFCFG:loadConfig");
                return false;
            }
            try
            {
                IBaseConfiguration baseConfig = cidObj.BaseConfiguration;
                DNode dnQueueTable;
                try
                {
                    mWorkflowGraph = (DGraph)Activator.CreateInstance(typeof(DGraphClass));
                    mWorkflowGraph = baseConfig["WFCFG"];
                    if (mWorkflowGraph == null)
                    {
                        return false;
                    }
                    DNode dnValue = mWorkflowGraph.Root.GetDescendant("Value");
                    if (dnValue == null)
                    {
                        return false;
                    }
                    // Only a string value is accepted, and it is turned into bytes with the
                    // system's default ANSI encoding before it is parsed.
                    if (dnValue.DataTypeEnum == EDatatypes.dgtString)
                    {
                        string sXml = dnValue.GetValueString();
                        byte[] xmlBuf = Encoding.Default.GetBytes(sXml);
                        mWorkflowGraph.LoadFromXMLBuffer(ref xmlBuf);
                    }
                    else
                    {
                        return false;
                    }
                }
                catch
                {
                    return false;
                }
                // gTimeoutqueues is recreated on every load, so a restart does not keep old
                // timeouts.
                dnQueueTable = mWorkflowGraph.GetDescendant("QUEUETABLE");
                gTimeoutqueues = new Dictionary<string, int>();
                if (dnQueueTable != null)
                {
                    string sTimeOut;
                    int iTimeOut;
                    foreach (DNode dnQueue in dnQueueTable.Children)
                    {
                        // Reading stops at the first child that is not a QUEUE, so queues after it
                        // are ignored.
                        if (dnQueue.Type != "QUEUE")
                        {
                            break;
                        }
                        sTimeOut = GetAttribute(dnQueue, "JobInQueueTimeOut");
                        if (!string.IsNullOrEmpty(sTimeOut) && int.TryParse(sTimeOut, out iTimeOut))
                        {
                            // A queue name that appears twice makes Add throw. The outer catch
                            // then makes loadConfig return false.
                            gTimeoutqueues.Add(GetAttribute(dnQueue, "Name"), iTimeOut);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                logWarning("Unable to load workflow information. Job canceled:" + ex.ToString() + ex.StackTrace, "WFCFG:loadConfig");
                return false;
            }
            return true;
        }

        /// <summary>
        /// Decides what happens to a job. It first cuts the batch if it is flagged, then finds a
        /// rule in WFTable for the batch state, the source queue and the job result, and turns the
        /// rule's action into an EPROCESSJOB. The target queue, command and the property to clear
        /// come back through the ref parameters.
        /// </summary>
        EPROCESSJOB processJob(DNode WFTable, ref SuperDoc dcBatch, string Queue, ref string TargetQueue, ref int JobCommand, ref string ResetProp)
        {
            EPROCESSJOB eRet = EPROCESSJOB.eProcessError;
            ResetProp = string.Empty;
            string BatchState; //dcBatch!DocState
            if (dcBatch != null)
            {
                // A batch in Supervisor error is matched as "Supervisor" whatever its state, and
                // such a batch is never cut.
                BatchState = state2String(dcBatch.State);
                if (dcBatch.ErrorState == EErrorState.crSupervisor)
                {
                    BatchState = "Supervisor";
                }
                if (mDocModSplitPropExists && BatchState != "Supervisor")
                {
                    try
                    {
                        // A successful cut returns CancelJob so the batch is decided again with
                        // its reduced content. A cut that leaves the batch empty returns IsDeleted
                        // so the caller removes it.
                        if (scanForCut(dcBatch))
                        {
                            switch (Cut(ref dcBatch))
                            {
                                case EResult.eNothingToDo:
                                    break;
                                case EResult.eOK:
                                    logWorkflow("Batch successfully cutted", "WFCFG:ProcessJob");
                                    Queue = "QCutter";
                                    ClearBatchOfBatchSettings(dcBatch);
                                    BatchState = state2String(dcBatch.State);
                                    setBatchVerifyComment(dcBatch, " ");
                                    logWorkflow("Batch cutted, cancel job for next workflow decision", "WFCFG:ProcessJob");
                                    return EPROCESSJOB.eCancelJob;

                                case EResult.eDeleted:
                                    Queue = "QCutter";
                                    logDebug("Batch successfully cutted, batch is now empty", "WFCFG:ProcessJob");
                                    return EPROCESSJOB.eIsDeleted;

                                case EResult.eFailed:
                                    logWorkflow("Something failed, will try to cancel this job and do it again", "WFCFG:ProcessJob");
                                    return EPROCESSJOB.eCancelJob;

                                case EResult.eSendToSupervisor:
                                    return EPROCESSJOB.eSendToSupervisor;

                                default:
                                    return EPROCESSJOB.eSendToSupervisor;
                            } // end switch
                        }
                    }
                    catch (Exception exn)
                    {
                        logError(exn.Message, "WFCFG:ProcessJob");
                        setBatchVerifyComment(dcBatch, exn.Message);
                        dcBatch.ErrorState = EErrorState.crConfigError;
                        dcBatch.ErrorDescription = exn.Message;
                        return EPROCESSJOB.eSendToSupervisor;
                    }
                }
            }
            else
            {
                BatchState = "NoBatch";
            }

            // A missing source queue is matched as "*".
            long ResultC = JobCommand;
            if (string.IsNullOrEmpty(Queue))
            {
                Queue = "*";
            }

            logWorkflow("searching rule for batch state=" + BatchState + ", job result=" + ResultC + ", Queue=" + Queue, "WFCFG:ProcessJob");
            DNode node = null;
            string WFActs = string.Empty;
            string Act2 = string.Empty;
            string Act1 = string.Empty;
            string Rule1 = string.Empty;
            string Rule2 = string.Empty;
            DNode nodeRule = null;

            // Rules are tried from most to least specific: any state with the exact queue and
            // result, any state with any queue and the result, this state with the exact queue,
            // this state with any queue, and then DEFAULTRULE. For example, with state Validated,
            // queue QImport and result 3, the first query is
            // RULE[@DocState="*"][@Queue="QImport"][@Result="3"].
            Rule1 = "RULE[@DocState=\"" + BatchState + "\"]";
            if (BatchState == "NoBatch")
            { Rule2 = "RULE[@DocState=\"NoBatch\"]"; }
            else
            { Rule2 = "RULE[@DocState=\"*\"]"; }
            if (nodeRule == null)
            {
                WFActs = Rule2 + "[@Queue=\"" + Queue + "\"]" + "[@Result=\"" + ResultC + "\"]";
                nodeRule = WFTable.GetDescendant(WFActs);
                checkRule(ref nodeRule);
            }
            if (nodeRule == null)
            {
                WFActs = Rule2 + "[@Queue=\"*\"]" + "[@Result=\"" + ResultC + "\"]";
                nodeRule = WFTable.GetDescendant(WFActs);
                checkRule(ref nodeRule);
            }
            if (nodeRule == null)
            {
                WFActs = Rule1 + "[@Queue=\"" + Queue + "\"]";
                nodeRule = WFTable.GetDescendant(WFActs);
                checkRule(ref nodeRule);
            }
            if (nodeRule == null)
            {
                WFActs = Rule1 + "[@Queue=\"*\"]";
                nodeRule = WFTable.GetDescendant(WFActs);
                checkRule(ref nodeRule);
            }
            if (nodeRule == null)
            {
                WFActs = "DEFAULTRULE";
                nodeRule = WFTable.GetDescendant(WFActs);
                checkRule(ref nodeRule);
            }
            // With no matching rule at all, the caller sends the batch to the supervisor.
            if (nodeRule == null)
            {
                logError("no workflow rule for State=" + BatchState + " Queue=" + Queue, "WFCFG:ProcessJob");
                return EPROCESSJOB.eSendToDefaultSupervisor;
            }

            logWorkflow("using rule " + nodeRule.GetAbsolutePath() + ": " + WFActs.Replace("@", ""), "WFCFG:ProcessJob");
            TargetQueue = string.Empty;
            // A rule with one action uses that action as it is. With several actions, the first
            // usable one is chosen.
            int iChilds = nodeRule.GetChildrenOfType("ACTION").Count;
            if (iChilds == 1)
            {
                try
                {
                    logDebug("rule contains only one action", "WFCFG:ProcessJob");
                }
                catch (Exception ex)
                {
                    logDebug(ex.Message, "WFCFG:ProcessJob");
                }
                node = nodeRule.GetDescendant("ACTION");
                Act1 = node["Type"];
            }
            else
            {
                try
                {
                    logDebug("rule contains " + iChilds + " different actions", "WFCFG:ProcessJob");
                }
                catch (Exception ex)
                {
                    logDebug(ex.Message, "WFCFG:ProcessJob");
                }

                foreach (DNode nodeAct in nodeRule.GetChildrenOfType("ACTION"))
                {
                    Act1 = nodeAct["Type"];
                    if (Act1.ToLower() == "sendjob")
                    {
                        Act2 = nodeAct["Queue"];
                        // A queue written as %Name% is read from the batch property Name. If that
                        // queue folder exists, the property is returned as ResetProp so the caller
                        // can clear it. An empty property, a missing folder or a missing batch
                        // moves on to the next action.
                        if ((Act2.StartsWith("%")) && (Act2.EndsWith("%")))
                        {
                            logDebug("Using target queue specified by batch property " + Act2, "WFCFG:ProcessJob");
                            if (dcBatch == null)
                            {
                                continue;
                            }
                            Act2 = Act2.Substring(1, Act2.Length - 2);
                            if (dcBatch.get_UserPropertySize(Act2) > 0)
                            {
                                TargetQueue = Convert.ToString(dcBatch[Act2]);
                                logDebug("Target queue specified by batch property " + Act2 + "=" + TargetQueue, "WFCFG:ProcessJob");
                                if (Directory.Exists(Path.Combine(m_queuedirectory, TargetQueue)))
                                {
                                    ResetProp = Act2;
                                    node = nodeAct;
                                    break;
                                }
                                else
                                {
                                    logError("Target queue specified by batch property " + Act2 + "=" + TargetQueue + " doesn't exist, skip the rule " + nodeAct.GetAbsolutePath(), "WFCFG:ProcessJob");
                                    TargetQueue = string.Empty;
                                    continue;
                                }
                            }
                            else
                            {
                                logDebug("Target queue specified by batch property " + Act2 + " is empty", "WFCFG:ProcessJob");
                                continue;
                            }
                        }
                        node = nodeAct;
                        break;
                    }

                    node = nodeAct;
                    break;
                }
                // When every action was skipped, the job is held.
                if (node == null)
                {
                    logError("WFE_Workflow rule " + nodeRule.GetAbsolutePath() + " (" + WFActs.Replace("@", "") + ") doesn't contain default rule", "WFCFG:ProcessJob");
                    Act1 = "holdjob";
                }
            }

            // sendjob returns the queue and command from the chosen action. freejob, holdjob and
            // stopworkflow map to their own results, and any other action text gives StopWorkflow.
            if (Act1.ToLower() == "sendjob")
            {
                if (string.IsNullOrEmpty(TargetQueue))
                {
                    TargetQueue = node["Queue"];
                }
                JobCommand = Convert.ToInt32(node["Command"]);
                logWorkflow("Action=" + Act1 + " TargetQueue=" + TargetQueue + " Command=" + JobCommand, "WFCFG:ProcessJob");
                eRet = EPROCESSJOB.eSendJob;
            }
            else if (Act1.ToLower() == "freejob")
            {
                logDebug("Action=" + Act1, "WFCFG:ProcessJob");
                eRet = EPROCESSJOB.eFreeJob;
            }
            else if (Act1.ToLower() == "holdjob")
            {
                logDebug("Action=" + Act1, "WFCFG:ProcessJob");
                eRet = EPROCESSJOB.eHoldJob;
            }
            else if (Act1.ToLower() == "stopworkflow")
            {
                logDebug("Action=" + Act1, "WFCFG:ProcessJob");
                eRet = EPROCESSJOB.eStopWorkflow;
            }
            else
            {
                logDebug("unknown Action=" + Act1, "WFCFG:ProcessJob");
                eRet = EPROCESSJOB.eStopWorkflow;
            }

            return eRet;
        }

        /// <summary>
        /// A rule whose only action has type "continue" is treated as not found, so the search goes
        /// on to the next less specific rule.
        /// </summary>
        void checkRule(ref DNode dnRule)
        {
            if ((dnRule != null) && (dnRule.GetChildrenOfType("ACTION").Count == 1))
            {
                if (dnRule.GetDescendant("ACTION")["Type"].ToLower() == "continue")
                {
                    dnRule = null;
                }
            }
        }

        /// <summary>
        /// Turns a document state into the name used in the DocState attribute of rules. Values
        /// outside these cases become "Unknown_" followed by the enum's text.
        /// </summary>
        internal static string state2String(EDocState State)
        {
            string sret = null;
            switch (State)
            {
                case EDocState.crStateNone:
                    sret = "None";
                    break;
                case EDocState.crStateScanned:
                    sret = "Scanned";
                    break;
                case EDocState.crStateExtracted:
                    sret = "Extracted";
                    break;
                case EDocState.crStateValidated:
                    sret = "Validated";
                    break;
                case EDocState.crStateApprovedByUser:
                    sret = "ApprovedByUser";
                    break;
                case EDocState.crStateApproved:
                    sret = "Approved";
                    break;
                case EDocState.crStateDeleted:
                    sret = "Deleted";
                    break;
                // The Deleted+1 ceiling used by reEvaluateState gets its own name.
                case EDocState.crStateDeleted + 1:
                    sret = "Deleted+1";
                    break;
                default:
                    sret = "Unknown_" + State;
                    break;
            }
            return sret;
        }

        /// <summary>
        /// Finds the verify queue from the WOM_Role of the first verify profile found and moves the
        /// given job files whose RetryCount is at least 10 into it. A file that cannot be read or
        /// moved is skipped.
        /// </summary>
        void CheckRetryCount(string[] files)
        {
            string VQueue;
            RegistryKey rkRoot = Registry.LocalMachine.OpenSubKey(mDCoreProfile);
            if (rkRoot != null)
            {
                RegistryKey myRole = rkRoot.OpenSubKey(@"Verify\Verify_FS_S\ConnectorProfile");
                if (myRole == null)
                {
                    myRole = rkRoot.OpenSubKey(@"Verify\Verify_FS_1\ConnectorProfile");
                }
                rkRoot.Close();
                if (myRole == null)
                {
                    return;
                }
                string wom_role = Convert.ToString(myRole.GetValue("WOM_Role", "", RegistryValueOptions.None));
                myRole.Close();
                // A leading "G" is dropped, so for example the role "GVerify1" gives the queue
                // folder QVerify1.
                if (wom_role.StartsWith("G"))
                {
                    wom_role = wom_role.Substring(1);
                }
                VQueue = System.IO.Path.Combine(m_queuedirectory, "Q" + wom_role);
                if (System.IO.Directory.Exists(VQueue))
                {
                    foreach (string file in files)
                    {
                        try
                        {
                            if (System.IO.File.Exists(file))
                            {
                                DGraph dg = (DGraph)Activator.CreateInstance(typeof(DGraphClass));
                                dg.LoadFromFile(file);
                                if (dg.Root.GetDescendant("RetryCount").GetValueInt() >= 10)
                                {
                                    System.IO.File.Move(file, Path.Combine(VQueue, GetNextAvailableFile(VQueue, "job", ".xml")));
                                }
                            }
                        }
                        catch
                        {
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns the prefix with a five-digit number one higher than the highest already in the
        /// folder. For example, job00007.xml and job00012.xml give job00013.xml, and an empty
        /// folder gives job00001.xml.
        /// </summary>
        string GetNextAvailableFile(string BaseDir, string FilePrefix, string FileExt)
        {
            string sFilix;
            int lFilix;
            int lMax = 1;
            string[] afiles = Directory.GetFiles(BaseDir, FilePrefix + "*", SearchOption.TopDirectoryOnly);
            Regex pattern1 = new Regex("^" + FilePrefix + "(?<Zahlen>\\d{5}).*");
            foreach (string file in afiles)
            {
                sFilix = System.IO.Path.GetFileNameWithoutExtension(file);
                Match mm = pattern1.Match(sFilix);
                if (mm.Success)
                {
                    lFilix = Int32.Parse(mm.Groups["Zahlen"].Value);
                    if (lFilix >= lMax)
                    {
                        lMax = lFilix + 1;
                    }
                }
            }
            // Once job99999 exists, the count starts again at 1 and the first number not used by
            // any extension is taken.
            if (lMax > 99999)
            {
                lMax = 1;
                for (; ; )
                {
                    sFilix = string.Format("{0}{1:D5}", FilePrefix, lMax);
                    if (Directory.GetFiles(BaseDir, sFilix + ".*", SearchOption.TopDirectoryOnly).Length == 0)
                    {
                        break;
                    }
                    lMax++;
                }
            }
            return string.Format("{0}{1:D5}{2}", FilePrefix, lMax, FileExt);
        }

        /// <summary>
        /// Raises the batch, its children and grandchildren to at least ApprovedByUser when the
        /// batch is below that state. Pages without a recognition result get an empty
        /// "ConText_With_Positions" result so they can be exported.
        /// </summary>
        void PrepareSkipVerify(SuperDoc sd)
        {
            if (sd.State < EDocState.crStateApprovedByUser)
            {
                sd.State = EDocState.crStateApprovedByUser;
                foreach (SuperDoc pchild in sd.Children)
                {
                    pchild.State = pchild.State < EDocState.crStateApprovedByUser ? EDocState.crStateApprovedByUser : pchild.State;
                    foreach (SuperDoc pchild1 in pchild.Children)
                    {
                        RID r = ((Document)pchild1.ClassData).Result;
                        if (r == null)
                        {
                            r = (RID)Activator.CreateInstance(typeof(RIDClass));
                            mController.DocHandler.CreateDocResult(r, "ConText_With_Positions");
                            ((Document)pchild1.ClassData).Result = r;
                        }
                        pchild1.State = pchild1.State < EDocState.crStateApprovedByUser ? EDocState.crStateApprovedByUser : pchild1.State;
                    }
                }
            }
        }

        /// <summary>
        /// Returns the trimmed string value of the single descendant of this type. Returns "" when
        /// there is none, when there is more than one, or when the value is not a string.
        /// </summary>
        string getDGraphChildString(DNode dnp, string ChildType)
        {
            if (dnp.GetDescendants(ChildType).Count > 1)
            {
                return "";
            }
            DNode dnChild = dnp.GetDescendant(ChildType);
            if (dnChild == null)
            {
                return "";
            }
            else if (dnChild.DataTypeEnum == EDatatypes.dgtUnknown)
            {
                return "";
            }
            else if (dnChild.DataTypeEnum != EDatatypes.dgtString)
            {
                return "";
            }
            else
            {
                return dnChild.GetValueString().Trim();
            }
        }

        /// <summary>
        /// Always gives dc a new list. Trimmed entries are added without blanks or duplicates, so
        /// "A, B,,A" gives ["A", "B"]. The result is true for any non-blank input, even if every
        /// entry was blank.
        /// </summary>
        bool split2Dict(string sValue, string Delimiter, ref List<string> dc)
        {
            bool toreturn = false;
            string sValueS;
            string[] Values = null;
            dc = new List<string>();
            if (split(sValue, Delimiter, ref Values))
            {
                foreach (string sVal in Values)
                {
                    sValueS = sVal.Trim();
                    if (!string.IsNullOrEmpty(sValueS))
                    {
                        if (!dc.Contains(sValueS))
                        {
                            dc.Add(sValueS);
                        }
                    }
                }
                toreturn = true;
            }
            return toreturn;
        }

        /// <summary>
        /// A blank value gives false and ss is left null. Without the delimiter the whole value is
        /// one entry, and otherwise it is split on each character of the delimiter.
        /// </summary>
        internal bool split(string sValue, string Delimiter, ref string[] ss)
        {
            ss = null;
            sValue = sValue.Trim();
            if (string.IsNullOrEmpty(sValue))
            {
                return false;
            }
            if (sValue.Contains(Delimiter))
            {
                char[] seps = Delimiter.ToCharArray();
                ss = sValue.Split(seps);
            }
            else
            {
                ss = new string[1] { sValue };
            }
            return true;
        }

        /// <summary>
        /// Empty comments are ignored, and a single space is stored, which clears the comment
        /// visibly. A comment longer than the limit keeps size-1 characters, so with a limit of 10
        /// a 15-character comment becomes 9 characters.
        /// </summary>
        internal void setBatchVerifyComment(SuperDoc dcBatch, string sVerifyComment)
        {
            try
            {
                if (!string.IsNullOrEmpty(sVerifyComment))
                {
                    if (sVerifyComment.Length > gVerifyCommentPropSize)
                    {
                        sVerifyComment = sVerifyComment.Substring(0, gVerifyCommentPropSize - 1);
                    }
                    dcBatch["VerifyComment"] = sVerifyComment;
                }
            }
            catch (Exception ex)
            {
                logError(ex.Message, "setBatchVerifyComment");
            }
        }


        #region Logging

        /// <summary>
        /// Writes through the controller once it exists, and otherwise to Trace. Logging errors are
        /// swallowed so that a log failure never breaks job handling.
        /// </summary>
        void log(ELogMsgCategory MsgCat, string mesg, string sFunction)
        {
            try
            {
                if (mController != null)
                {
                    mController.LogMessage(ELogMsgSource.crMsgSrcComponent,
                                           MsgCat,
                                           FSController.APP_NAME,
                                           sFunction,
                                           mesg,
                                           null);
                }
                else
                {
                    Trace.WriteLine("FSController::" + sFunction + ": " + mesg);
                }
            }
            catch (Exception)
            {
            }
        }

        void logDebug(string mesg, string sFunction)
        {
            log(ELogMsgCategory.crMsgDebug, mesg, sFunction);
        }

        void logError(string mesg, string sFunction)
        {
            log(ELogMsgCategory.crMsgError, mesg, sFunction);
        }

        void logError(Exception err, string sFunction)
        {
            log(ELogMsgCategory.crMsgError, @"Error: " + err.Message + Environment.NewLine + "StackTrace: " + err.StackTrace, sFunction);
        }

        /// <summary>
        /// Warnings are written in the debug category.
        /// </summary>
        void logWarning(string mesg, string sFunction)
        {
            log(ELogMsgCategory.crMsgDebug, mesg, sFunction);
        }

        /// <summary>
        /// Writes the collected workflow text as one workflow-category entry and empties the
        /// buffer. MyWorker calls it after each job.
        /// </summary>
        internal void flushLog()
        {
            if (!string.IsNullOrEmpty(MessageTextWorkflow))
            {
                log(ELogMsgCategory.crMsgWorkflow, MessageTextWorkflow, "Workflow");
                MessageTextWorkflow = string.Empty;
            }
        }

        /// <summary>
        /// Logs the message in the debug category and also appends it, with a time stamp, to the
        /// per-batch workflow text.
        /// </summary>
        void logWorkflow(string mesg, string sFunction)
        {
            log(ELogMsgCategory.crMsgDebug, mesg, sFunction);

            if (!string.IsNullOrEmpty(MessageTextWorkflow))
            {
                MessageTextWorkflow += Environment.NewLine;
            }
            else
            {
                MessageTextWorkflow = @"workflow actions for current batch: " + Environment.NewLine;
            }

            MessageTextWorkflow = MessageTextWorkflow + DateTime.Now.ToLongTimeString() + ": " + sFunction + "::" + mesg;
            // Past 1800 characters the buffer is flushed early, so one batch's actions can appear
            // in several entries.
            if (MessageTextWorkflow.Length > 1800)
            {
                flushLog();
            }
        }
        #endregion
        /// <summary>
        /// Closes ewm along with the designer components. OnStart creates ewm, so disposing is
        /// expected after the service has started.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null) components.Dispose();
                ewm.Close();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Sets the service name to APP_NAME, which is also used as the controller role and the log
        /// source name.
        /// </summary>
        private void InitializeComponent()
        {
            this.ServiceName = APP_NAME;
        }
    }
}
