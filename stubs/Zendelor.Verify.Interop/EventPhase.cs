// Stand-in for the verifier's interop (Zendelor.Verify.Interop): the phase of a verifier event handed to extenders.
namespace Zendelor.Verify.Interop
{
    public enum EVerifyEventPhase
    {
        VERIFY_EVENT_PHASE_CALLBACK = 1,
    }
}
