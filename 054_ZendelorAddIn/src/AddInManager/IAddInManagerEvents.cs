using System.Runtime.InteropServices;

namespace Zendelor.AddIn.AddInManager
{
   /// <summary>
   /// Event source interface of the COM class AddInManager (ComSourceInterfaces): the manager raises no events.
   /// </summary>
   [ComVisible(true), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
   public interface IAddInManagerEvents
   {
   }
}
