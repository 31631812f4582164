/*
 * Declares a callback signature for focus changes that carries only the sender.
 */
namespace IPSxDesigner
{
    public delegate void FocusChangedEventHandler(object sender);
}
