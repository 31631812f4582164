using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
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

        public Import(ITalk Talk)
        {
            talk = Talk;
            Signal = new Signal();
            Extensions = new Extensions();
        }

        public Signal Signal { get; private set; }
        public Extensions Extensions { get; private set; }

        /// <summary>A new batch of the connected controller; it becomes the current batch.</summary>
        public SuperDoc CreateBatch()
        {
            Extensions.InitializeGlobalInstance();
            currentBatch = Globals.mController.CreateSuperDoc();
            return currentBatch;
        }

        /// <summary>Sends the current batch to the workflow queue QWFC.</summary>
        public bool CommitBatch()
        {
            if (currentBatch == null) return false;
            Globals.mController.SendJob("QWFC", currentBatch, 100);
            talk.SendLogMessage("Batch " + currentBatch.Name + " sent to QWFC");
            currentBatch = null;
            return true;
        }

        /// <summary>Sends the current batch, marked with the reason, to the queue QTrash.</summary>
        public void SendCurrentBatchToTrash(string Reason)
        {
            if (currentBatch == null) return;
            currentBatch.ErrorDescription = Reason;
            Globals.mController.SendJob("QTrash", currentBatch, 100);
            currentBatch = null;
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
