// Stands in for the product's missing core IPSxCore: the events a plug-in sends to the application that hosts it (e.g.
// "showCancel": an output destination failed, may the others go on?), answered by the application's handlers.
namespace IPSxCore
{
    public partial class AppEvent
    {
        public AppEvent(string name, object sender) { Name = name; Sender = sender; }
    }

    public partial class PluginApplication
    {
        /// <summary>Hands the event to the application's handlers.</summary>
        public void Send(AppEvent appEvent) { Event?.Invoke(appEvent); }
    }

    public partial class Plugin
    {
        /// <summary>Sends the event to the hosting application; without one (a service, a console host) it stays unhandled and without result.</summary>
        public virtual void SendEvent(AppEvent appEvent)
        {
            if (Application != null) Application.Send(appEvent);
        }
    }
}
