/*
 * Declares a parameterless command and a separate contract for a settable integer Timeout.
 */
namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Commands
{
    public interface ICommand
    {
        void Execute();
    }

    public interface ISupportsTimeout
    {
        int Timeout { get; set; }
    }
}
