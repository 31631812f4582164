/*
 * Declares four ShowFormAndSend overloads, each of which adds parameters to the one before. The
 * first adds a body and a log-file flag, the next in-memory attachments, and the last file
 * attachments; both kinds of attachment are string-keyed dictionaries. Each overload returns a
 * DialogResult.
 */
using System.Collections.Generic;
using System.Windows.Forms;

namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Services
{
    public interface IFeedbackService
    {

        DialogResult ShowFormAndSend( string caption, string subject );
        
        DialogResult ShowFormAndSend( string caption, string subject, string body, 
                                        bool attachLogFiles );
        DialogResult ShowFormAndSend( string caption, string subject, string body, 
                                        Dictionary<string , string> inMemAttachments,
                                        bool attachLogFiles );

        DialogResult ShowFormAndSend( string caption, string subject, string body,                                        
                                       Dictionary<string , string> inMemAttachments,
                                       Dictionary<string , string> fileAttachments,
                                       bool attachLogFiles );
    }
}
