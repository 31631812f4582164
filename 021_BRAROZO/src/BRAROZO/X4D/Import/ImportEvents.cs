/*
 * Fires script event handlers by reflection on the script manager held by Globals.mController.
 * CompEventHandlerExists checks whether a handler is registered, and FireCompEvent runs it with
 * the event name, a result slot and an argument array. Each event name is prefixed with the add-in
 * name and GUID when an add-in name is given. Reflection copies ref arguments back into the
 * argument array after Invoke, so every fire method reads the handler's result from element 1 of
 * that array.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using System.Threading;
using System.Reflection;
using Zendelor.Import.Interop;
using BRAROZO.X4D.Import.Configuration;
using BRAROZO.X4D.Import.Common;

namespace BRAROZO.X4D.Import
{
  class ImportEvents
  {
    private string AddIn = null;
    // The script manager may offer FireCompEvent more than once; the event data is (name, ref result, ref arguments).
    private static readonly Type[] FireCompEventSignature = { typeof(string), typeof(object).MakeByRefType(), typeof(object).MakeByRefType() };

    public ImportEvents(string AddInName, string GUID)
    {
      AddIn = AddInName;
      // For example, add-in 'A' with GUID 'g' gives the prefix 'A%%g%%'; a null or empty name
      // gives no prefix.
      if (AddIn == null) 
        AddIn = "";
      if (AddIn.Length > 0)
        AddIn += "%%" + GUID + "%%";
    }

    public void Terminate()
    {
      // Lets pending window messages run, then waits 100 ms.
      Application.DoEvents();
      Thread.Sleep(100);
    }

    public bool EventHandlerExists(string name)
    {
      name = AddIn + name; // prefix with script name (compilation unit)

      // Looked up by name at run time; a script manager without this method reports every handler
      // as missing.
      MethodInfo mi = Globals.mController.ScriptManager.GetType().GetMethod("CompEventHandlerExists");
      if (mi == null) return false;

      object[] args = new object[1];
      args[0] = name;

      bool retVal = false;

      try
      {
        retVal = (bool)mi.Invoke(Globals.mController.ScriptManager, args);
      }
      catch (Exception e)
      {
        // Invoke wraps handler exceptions in TargetInvocationException, so the inner exception is
        // the one logged. Any failure counts as no handler.
        if (e.InnerException != null)
          e = e.InnerException;
        Logging.NullError(e.Message);
        return false;
      }

      return retVal;
    }

    private object SimpleFireReturningObject(string EventName)
    {
      // Unlike the result-returning helpers, a missing handler here throws OutDatedException
      // instead of logging an error.
      if (!EventHandlerExists(EventName))
        throw (new BRAROZO.X4D.Import.Configuration.OutDatedException());
      object result = null;
      object[] eventData = new object[3];
      eventData[0] = AddIn + EventName;
      eventData[1] = result;	  // OUTPUT: returned object of the event handler
      eventData[2] = new Object[] { };	  // optional argument (In net there is only one optional argument for all events!)

      MethodInfo mi;
      mi = Globals.mController.ScriptManager.GetType().GetMethod("FireCompEvent", FireCompEventSignature);
      mi.Invoke(Globals.mController.ScriptManager, eventData);
      // Returns null when the handler leaves the result slot untouched.
      return eventData[1];
    }

    private EIMPORTSCRIPTRESULT SimpleBatchFireReturningResult(string EventName, string BatchId)
    {
      if (!EventHandlerExists(EventName))
        return Logging.ImportError("VSTA Eventhandler for event " + EventName + " does not exist");
      // IMPORT_ERROR stays as the result if the handler does not set one. The batch id is passed
      // as the only argument.
      EIMPORTSCRIPTRESULT Result = EIMPORTSCRIPTRESULT.IMPORT_ERROR;
      object[] eventData = new object[3];
      eventData[0] = AddIn + EventName;
      eventData[1] = Result;
      eventData[2] = new Object[] { BatchId };

      MethodInfo mi;
      mi = Globals.mController.ScriptManager.GetType().GetMethod("FireCompEvent", FireCompEventSignature);
      mi.Invoke(Globals.mController.ScriptManager, eventData);
      return (EIMPORTSCRIPTRESULT)eventData[1];
    }

    private EIMPORTSCRIPTRESULT SimpleFireReturningResult(string EventName)
    {
      if (!EventHandlerExists(EventName))
        return Logging.ImportError("VSTA Eventhandler for event " + EventName + " does not exist");
      EIMPORTSCRIPTRESULT Result = EIMPORTSCRIPTRESULT.IMPORT_ERROR;
      object[] eventData = new object[3];
      eventData[0] = AddIn + EventName;
      eventData[1] = Result;	  // OUTPUT: result of the event handler
      eventData[2] = new Object[] { };

      MethodInfo mi;
      mi = Globals.mController.ScriptManager.GetType().GetMethod("FireCompEvent", FireCompEventSignature);
      mi.Invoke(Globals.mController.ScriptManager, eventData);
      if (eventData.Count<object>() < 3)
        return Result;
      return (EIMPORTSCRIPTRESULT)eventData[1];
    }

    public BatchList FireEventOnGetBatchList(string ChannelId)
    {
      object[] RetVal = (object[])SimpleFireReturningObject("OnGetBatchList");
      BatchList batchList = new BatchList();
      if (RetVal == null) 
        return batchList;
      foreach (object batch in RetVal)
        {
          object[] a = (object[])batch;
          // Each entry must be an object array holding an id, a second string and a numeric state.
          // For example, 'B7' from channel 'C1' becomes 'C1|B7'.
          batchList.AddNewItem(ChannelId + "|" +  (string)a[0], (string)a[1], (ESTATE)Convert.ToInt16(a[2]));
        }
  
      return batchList;

    }
    public string FireEventOnGetFirstBatch()
    {
      object[] RetVal = (object[])SimpleFireReturningObject("OnGetFirstBatch");
      // Only the first element is used, as a string; a null result means no batch.
      if (RetVal != null) return RetVal[0].ToString();
      else return null;
    }


    public EIMPORTSCRIPTRESULT FireEventOnImportBatch(string Id)
    {
      // A missing handler yields IMPORT_ERROR without the log entry that the helper would write.
      if (!EventHandlerExists("OnImportBatch"))
        return EIMPORTSCRIPTRESULT.IMPORT_ERROR; // allow  ScriptImport handling exception

      return SimpleBatchFireReturningResult("OnImportBatch", Id);
    }

    public EIMPORTSCRIPTRESULT FireEventOnDeleteBatch(string Id)
    {
      if (!EventHandlerExists("OnDeleteBatch"))
        return EIMPORTSCRIPTRESULT.IMPORT_ERROR; // allow  ScriptImport handling exception

      return SimpleBatchFireReturningResult("OnDeleteBatch", Id);
    }

    public EIMPORTSCRIPTRESULT FireEventOnImportError(int ErrNumber, string Id)
    {
      // The message joins number and id with no separator, so 5 and 'B1' read '5B1'.
      if (!EventHandlerExists("OnImportError"))
        throw (new Exception("Unhandled script Error:\r\n" + ErrNumber + Id));
      EIMPORTSCRIPTRESULT Result = EIMPORTSCRIPTRESULT.IMPORT_ERROR;
      // The error number and batch id are passed as the argument array, and the handler's result
      // comes back in element 1.
      object[] args = new object[3] { AddIn + "OnImportError", Result, new Object[] { ErrNumber, Id } };
      MethodInfo mi = Globals.mController.ScriptManager.GetType().GetMethod("FireCompEvent", FireCompEventSignature);
      mi.Invoke(Globals.mController.ScriptManager, args);
      return (EIMPORTSCRIPTRESULT)args[1];
    }

    public EIMPORTSCRIPTRESULT FireEventOnInit()
    {
      // A missing handler returns the result of Logging.ImportError.
      return SimpleFireReturningResult("OnInit");
    }

    public EIMPORTSCRIPTRESULT FireEventOnResumeImport()
    {
      return SimpleFireReturningResult("OnResumeImport");
    }

    public EIMPORTSCRIPTRESULT FireEventOnRollBack()
    {
      return SimpleFireReturningResult("OnRollBack");
    }
  }
}
