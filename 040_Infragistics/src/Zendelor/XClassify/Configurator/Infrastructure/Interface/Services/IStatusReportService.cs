/*
 * Sets status messages, optionally tagged with a source or built from a format and arguments. Also
 * sets a named progress bar's value and tooltip, and the shell title.
 */
using System;

namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Services
{
    public interface IStatusReportService
    {
        void SetStatusMessage(string message);
        void SetStatusMessage(string source, string message);

        void SetStatusMessage(string source, string format, params Object[] args);

        void SetProgressValue(string progressBarName, string tooltipText, int value);

        void SetShellTitle(string title);
    }
}
