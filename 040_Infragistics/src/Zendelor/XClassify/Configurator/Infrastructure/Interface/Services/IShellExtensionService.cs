/*
 * Activates the shell and reports the size and location of a given workspace type.
 */
using System.Drawing;

namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Services
{
    public interface IShellExtensionService
    {
        void ActivateShell();

        Size GetWorkspaceSize(ShellWorkspaceType workSpace);

        Point GetWorkspaceLocation(ShellWorkspaceType workSpace);
    }
}
