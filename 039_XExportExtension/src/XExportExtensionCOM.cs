/*
 * Passes callback requests from a remoting client to another thread and waits for each answer.
 * XExportCallback is a MarshalByRefObject exposed through ICallbackInterface. Each of its methods
 * writes a function code and its arguments into the shared XExportCallFunc record, then blocks in
 * DoCall until the handling side has acted. That side is woken by startcall, reads callfunc,
 * stores any return value in callfunc.result and sets endcall. Every method writes the same
 * record, so callers must issue only one call at a time.
 */
using System;
using System.Runtime.InteropServices;
using Microsoft.VisualBasic;
using System.Threading;
using Zendelor;
using Microsoft.VisualBasic.FileIO;

// XML

using System.Drawing.Imaging;
using PdfSharp.Drawing;
using PdfSharp.Pdf;
using PdfSharp.Pdf.IO;
using System.Security.Cryptography;

using Zendelor.DCore;

using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Ipc;


namespace XExportExtension
{
    /// <summary>
    /// Request record shared by the calling and handling threads: callbackfunc picks the operation,
    /// param1, param2 and intparam carry its inputs, and result carries its boxed return value.
    /// </summary>
    [ComVisible(false)]
    class XExportCallFunc
    {
        public ECallBackFunc callbackfunc;
        public string param1;
        public string param2;
        public int intparam;
        /// <summary>
        /// Most methods clear this before calling. The handler must store exactly the type the
        /// caller unboxes, because unboxing null into bool, int or double throws.
        /// </summary>
        public Object result;
    }

    [ComVisible(false)]
    class XExportCallback : System.MarshalByRefObject, ICallbackInterface, IDisposable
    {
        private bool disposed = false;
        /// <summary>
        /// Set once per request to wake the handler. An AutoResetEvent resets itself after
        /// releasing one waiter, so each Set serves a single request.
        /// </summary>
        internal AutoResetEvent startcall = new AutoResetEvent(false);
        /// <summary>
        /// Set by the handler when callfunc.result is ready; DoCall waits on it.
        /// </summary>
        internal AutoResetEvent endcall = new AutoResetEvent(false);
        internal XExportCallFunc callfunc = new XExportCallFunc();
        /// <summary>
        /// Index of the last child requested by NextChildSuperDoc; -1 means the next request starts
        /// at child 0.
        /// </summary>
        private int childindex = -1;

        [System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.LinkDemand,
        Flags = System.Security.Permissions.SecurityPermissionFlag.Infrastructure)]
        public override object InitializeLifetimeService()
        {
            // A null lease keeps the remoted object alive until Delete disconnects it, instead of
            // letting it expire after the default lease time.
            return null;
        }

        internal XExportCallback()
        {
        }

        private void DoCall()
        {
            // The record is fully written before the signal, so the handler reads complete inputs,
            // and the caller blocks until the result is stored.
            startcall.Set();
            endcall.WaitOne();
        }

        public void Delete()
        {
            // Stops remoting from serving this object; with the null lease, this is what ends its
            // remote lifetime.
            RemotingServices.Disconnect(this);
        }

        public void log_debug2(string FunctionName, string msg)
        {
            callfunc.callbackfunc = ECallBackFunc.log_debug2;
            callfunc.param1 = FunctionName;
            callfunc.param2 = msg;
            callfunc.result = null;

            DoCall();
        }

        public void DisposeSuperDoc()
        {
            callfunc.callbackfunc = ECallBackFunc.DisposeSuperDoc;

            DoCall();
        }

        public bool NextChildSuperDoc()
        {
            // Example with three children: successive calls send 0, 1 and 2 and get true, then
            // send 3, get false and reset to -1, so the next loop restarts at 0.
            childindex++;
            callfunc.callbackfunc = ECallBackFunc.NextChildSuperDoc;
            callfunc.intparam = childindex;
            callfunc.result = null;

            DoCall();

            if(! (bool) callfunc.result)
            {
                childindex = -1;
                return false;
            }

            return true;
        }

        public bool SuperDocIsRegular()
        {
            callfunc.callbackfunc = ECallBackFunc.SuperDocIsRegular;
            callfunc.result = null;

            DoCall();

            return (bool) callfunc.result;
        }

        public bool SuperDocIsAttachment()
        {
            callfunc.callbackfunc = ECallBackFunc.SuperDocIsAttachment;
            callfunc.result = null;

            DoCall();

            return (bool) callfunc.result;
        }

        public bool SuperDocHasResult(string prefix)
        {
            callfunc.callbackfunc = ECallBackFunc.SuperDocHasResult;
            callfunc.param1 = prefix;
            callfunc.result = null;

            DoCall();

            return (bool) callfunc.result;
        }

        public int SuperDocLevel()
        {
            callfunc.callbackfunc = ECallBackFunc.SuperDocLevel;
            callfunc.result = null;

            DoCall();

            return (int) callfunc.result;
        }

        public bool SuperDocIsDeleted()
        {
            callfunc.callbackfunc = ECallBackFunc.SuperDocIsDeleted;
            callfunc.result = null;

            DoCall();

            return (bool) callfunc.result;
        }

        public byte[] SuperDocGetBlobProperty(string name)
        {
            callfunc.callbackfunc = ECallBackFunc.SuperDocGetBlobProperty;
            callfunc.param1 = name;
            callfunc.result = null;

            DoCall();

            return (byte[]) callfunc.result;
        }

        public string SuperDocGetStringProperty(string name)
        {
            callfunc.callbackfunc = ECallBackFunc.SuperDocGetStringProperty;
            callfunc.param1 = name;
            callfunc.result = null;

            DoCall();

            return (string) callfunc.result;
        }

        public double SuperDocSheetRotation(string prefix)
        {
            callfunc.callbackfunc = ECallBackFunc.SuperDocSheetRotation;
            callfunc.param1 = prefix;
            callfunc.result = null;

            DoCall();

            return (double) callfunc.result;
        }

        public XExportExtensionBG.RecoResultClone GetRecoResult(string prefix, string mClassifierPrefix)
        {
            callfunc.callbackfunc = ECallBackFunc.GetRecoResult;
            callfunc.param1 = prefix;
            callfunc.param2 = mClassifierPrefix;
            callfunc.result = null;

            DoCall();

            return (XExportExtensionBG.RecoResultClone) callfunc.result;
        }

        [ComVisible(false)]
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        private void Dispose(bool disposing)
        {
            try
            {
                if (!this.disposed)
                {
                    // The events are closed and set to null here, so any callback made after
                    // disposal fails in DoCall.
                    if (disposing)
                    {
                        // free other managed objects that implement
                        // IDisposable only
                        if (startcall != null) { startcall.Close(); startcall = null; }
                        if (endcall != null) { endcall.Close(); endcall = null; }
                    }

                    disposed = true;
                }
            }
            catch
            {
                throw;
            }
        }
    }
}
