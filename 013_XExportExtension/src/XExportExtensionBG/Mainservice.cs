using System.Collections;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Ipc;
using System.Runtime.Serialization.Formatters;
using System.Threading;

namespace XExportExtensionBG
{
    /// <summary>
    /// The out-of-process server: <c>XExportExtensionBG.exe &lt;IID&gt; &lt;name&gt;</c> serves a ServiceControl (one a writer) as
    /// <c>ipc://&lt;name&gt;Channel&lt;IID&gt;/&lt;name&gt;Control&lt;IID&gt;</c> until the host asks it to exit or goes away.
    /// </summary>
    static class Mainservice
    {
        internal static readonly ManualResetEvent Processend = new ManualResetEvent(false);

        static void Main(string[] args)
        {
            string iid = args[0], name = args[1];
            IDictionary props = new Hashtable();
            props["portName"] = name + "Channel" + iid;
            props["name"] = name + "Channel" + iid;
            var provider = new BinaryServerFormatterSinkProvider { TypeFilterLevel = TypeFilterLevel.Full };
            ChannelServices.RegisterChannel(new IpcChannel(props, new BinaryClientFormatterSinkProvider(), provider), false);
            RemotingServices.Marshal(new WriterControl { Uri = name + "Control" + iid }, name + "Control" + iid);
            Processend.WaitOne();
        }
    }

    /// <summary>
    /// Each writer starts a server (039's NewRemoteClass), but the first server of a host's instance keeps the channel
    /// and serves the later writers: a writer's start (SetServerPID) gets a control of its own, with the writer's
    /// defaults, in place of the earlier writer's.
    /// </summary>
    class WriterControl : ServiceControl, XExportExtension.IXExportInterface
    {
        internal string Uri;

        void XExportExtension.IXExportInterface.SetServerPID(int pid)
        {
            RemotingServices.Disconnect(this);
            var next = new WriterControl { Uri = Uri };
            RemotingServices.Marshal(next, Uri);
            next.SetServerPID(pid);
        }
    }
}
