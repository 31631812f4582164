/*
 * Lists the states a progress dialog's form can be in, with None as zero.
 */
namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.BusinessEntities
{
    public enum ProgressDialogState
    {
        None = 0,
        Configured = 1,
        Shown = 2,
        Hidden = 3,
        Closed = 4
    }
}
