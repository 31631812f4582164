using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Runtime.InteropServices;
using BRAROZO.X4D.Import.Common;
using Zendelor.DCore.Interop;

namespace Zendelor.Import.Interop
{
    /// <summary>
    /// The import component the worker attaches to DCore with: the current batch, its signal and the page import extensions.
    /// </summary>
    [Serializable]
    [ComVisible(true)]
    [ClassInterface(ClassInterfaceType.AutoDual)]
    public partial class Import : IDisposable
    {
        private ITalk talk;
        private SuperDoc currentBatch;
        // The worker's controller and domain. An import add-in in its own application domain is handed this very object
        // (the runtime passes the component as an interface pointer), but its calls run with that domain's statics,
        // where Globals knows no controller: the component hands the worker's on to them.
        private readonly Controller controller;
        private readonly int domain;

        public Import(ITalk Talk)
        {
            talk = Talk;
            controller = Globals.mController;
            domain = AppDomain.CurrentDomain.Id;
            Signal = new Signal();
            Extensions = new Extensions();
        }

        public Signal Signal { get; private set; }
        public Extensions Extensions { get; private set; }

        /// <summary>A new batch of the connected controller; it becomes the current batch.</summary>
        public SuperDoc CreateBatch()
        {
            OnWorkersController();
            Extensions.InitializeGlobalInstance();
            currentBatch = Globals.mController.CreateSuperDoc();
            return currentBatch;
        }

        /// <summary>Sends the current batch to the workflow queue QWFC.</summary>
        public bool CommitBatch()
        {
            if (currentBatch == null) return false;
            OnWorkersController();
            Globals.mController.SendJob("QWFC", currentBatch, 100);
            talk.SendLogMessage("Batch " + currentBatch.Name + " sent to QWFC");
            currentBatch = null;
            return true;
        }

        /// <summary>Sends the current batch, marked with the reason, to the queue QTrash.</summary>
        public void SendCurrentBatchToTrash(string Reason)
        {
            if (currentBatch == null) return;
            OnWorkersController();
            currentBatch.ErrorDescription = Reason;
            Globals.mController.SendJob("QTrash", currentBatch, 100);
            currentBatch = null;
        }

        /// <summary>Deletes the current batch with its documents (from the store where it was stored).</summary>
        public bool DeleteBatch()
        {
            if (currentBatch == null) return false;
            OnWorkersController();
            Globals.mController.RemoveSuperDoc(currentBatch.Level, currentBatch.Id);
            currentBatch = null;
            return true;
        }

        /// <summary>Writes the message to the worker's log; a category left out is the first one (crMsgAlways).</summary>
        public void SendLogMessage(object sMessageText, object MsgCategory, object sFunctionName)
        {
            OnWorkersController();
            int category = MsgCategory == null ? 0 : Convert.ToInt32(MsgCategory);
            Logging.SendLogMessage(Convert.ToString(sMessageText), category == 0 ? ELogMsgCategory.crMsgAlways : (ELogMsgCategory)category, Convert.ToString(sFunctionName));
        }

        /// <summary>
        /// Adds a file to a page's content, as the worker's own channels do: the file's bytes as the property, its path as the
        /// property's path (FScanImage: FScanPath) where the document model's path size takes it. The 3.x form (with a data
        /// type) has no runtime here.
        /// </summary>
        public dynamic AssignBLOB(object doc, object PropName, object path, object DataType = null, object Index = null)
        {
            if (DataType != null) throw Script3x.NoRuntime("Import.AssignBLOB");
            OnWorkersController();
            SuperDoc page = (SuperDoc)doc;
            string property = (string)PropName, file = (string)path;
            if (property.EndsWith("Image"))
            {
                string pathProperty = property.Substring(0, property.IndexOf("Image")) + "Path";
                int maxSize = Globals.mController.Config.DocPropertyMaxSize((int)EDocLevel.crSheet, "FScanPath");
                if (maxSize < file.Length)
                    Logging.LogWarning("The path \"" + file + "\" exceeds the size " + maxSize + ". Please increase the size of " + pathProperty + " in the document model!");
                else
                    page.set_UserProperty(pathProperty, file);
            }
            page.set_UserProperty(property, File.ReadAllBytes(file));
            return true;
        }

        private void OnWorkersController()
        {
            if (AppDomain.CurrentDomain.Id != domain) Globals.mController = controller;
        }

        public void Dispose()
        {
            currentBatch = null;
        }
    }

    public partial class Signal
    {
        // The values SetValue was given, kept with the controller (global parameter) so that they outlive the worker.
        private Dictionary<ESIGNALATTRIBUTE, object> values = new Dictionary<ESIGNALATTRIBUTE, object>();

        private static string ParameterName { get { return "ImportSignal" + Globals.mController.Config.InstanceId; } }

        public object GetValue(ESIGNALATTRIBUTE Attribute)
        {
            if (values.Count == 0 && Globals.mController != null && Globals.mController.IsConnected)
            {
                string stored = Convert.ToString(Globals.mController.Config.GetGlobalParameter(ParameterName));
                if (!string.IsNullOrEmpty(stored))
                {
                    string[] v = stored.Split('\t');
                    Store(v[0], (ESTATE)int.Parse(v[1]), v[2], v[3], int.Parse(v[4]), int.Parse(v[5]));
                }
            }
            object o;
            if (Attribute == ESIGNALATTRIBUTE.eImpState) return pState;
            return values.TryGetValue(Attribute, out o) ? o : "";
        }

        public void Delete()
        {
            values.Clear();
            pState = ESTATE.eImpNoState;
            if (Globals.mController != null && Globals.mController.IsConnected)
                Globals.mController.Config.SetGlobalParameter(ParameterName, "");
        }

        private void Store(string BatchId, ESTATE State, string sParam1, string sParam2, int lParam1, int lParam2)
        {
            pState = State;
            if (BatchId == "" && values.Count > 0)
            {
                // A state change alone keeps the batch and parameters of the last SetValue.
                BatchId = (string)values[ESIGNALATTRIBUTE.eImpBatchId]; sParam1 = (string)values[ESIGNALATTRIBUTE.eImpSParam1];
                sParam2 = (string)values[ESIGNALATTRIBUTE.eImpSParam2]; lParam1 = (int)values[ESIGNALATTRIBUTE.eImpLParam1]; lParam2 = (int)values[ESIGNALATTRIBUTE.eImpLParam2];
            }
            values[ESIGNALATTRIBUTE.eImpBatchId] = BatchId;
            values[ESIGNALATTRIBUTE.eImpSParam1] = sParam1;
            values[ESIGNALATTRIBUTE.eImpSParam2] = sParam2;
            values[ESIGNALATTRIBUTE.eImpLParam1] = lParam1;
            values[ESIGNALATTRIBUTE.eImpLParam2] = lParam2;
            values[ESIGNALATTRIBUTE.eImpLastModified] = DateTime.Now;
            if (Globals.mController != null && Globals.mController.IsConnected)
                Globals.mController.Config.SetGlobalParameter(ParameterName, string.Join("\t", BatchId, (int)State, sParam1, sParam2, lParam1, lParam2));
        }
    }

    public partial class Utils
    {
        /// <summary>The number of pages (frames) of an image file.</summary>
        public static int GetImgPageCount(string FileName)
        {
            using (System.Drawing.Image image = System.Drawing.Image.FromFile(FileName))
                return image.GetFrameCount(new FrameDimension(image.FrameDimensionsList[0]));
        }
    }
}
