// Stand-in for the capture engine's DCore runtime interop (Zendelor.DCore.Interop): the contract of an extender plug-in,
// which the runtime creates by its ProgId and calls on connect, on client changes and on data and verifier events.
namespace Zendelor.DCore.Interop
{
    public enum ExtenderFeature
    {
        ExtenderFeature_ManualDecomposition = 1,
    }

    public interface IExtender
    {
        bool SupportsFeature(ExtenderFeature feature);
        string GetVersionString();
        void DisposeModule();
        void SetDCore(_Controller App);
        void OnAttachFinished();
        void OnConnect();
        void OnConnectFinished();
        void OnDisconnect();
        void InitializeNewCID();
        void OnClientEntered();
        void OnClientLeaved();
        bool DataEventHandlerExists(string eventName, EDataEventType eventType, object dataObject);
        bool OnFireDataScript(int eventPhase, string eventName, EDataEventType eventType, object dataObject, ref object vResult, ref object vParams);
        bool CompEventHandlerExists(string eventName);
        bool OnFireCompScript(int eventPhase, string eventName, ref object vResult, ref object vParams);
    }
}
