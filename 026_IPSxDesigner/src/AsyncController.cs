/*
 * Contract for objects that accept named asynchronous results and expose a WPF dispatcher.
 */
using System.Windows.Threading;

namespace IPSxDesigner
{
    public interface AsyncController
    {
        void AsyncCallback(string eventName, object result);

        Dispatcher Dispatcher { get; }
    }
}
