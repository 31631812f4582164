using System;
using System.IO;
using System.Reflection;
using EnvDTE80;
using Microsoft.VisualStudio.Tools.Applications.DesignTime;
using Zendelor.NamedPipes;

namespace DVSTAInProcessHost
{
	/// <summary>
	/// The IDE's calls into the plug-in: on loading the add-in project it takes the host adapter, learns the add-in
	/// type from the project's folder (&lt;AddInDir&gt;\&lt;Type&gt;\&lt;Name&gt;\&lt;Name&gt;), listens for CIDs pushed by the add-in
	/// manager whose process started the IDE (data-script add-ins) and opens the Event Explorer.
	/// </summary>
	public partial class InProcessHost
	{
		public void Initialize(HostAdapter hostAdapter)
		{
			m_HostAdapter = hostAdapter;
			DataSingleton.m_Host = this;
			string projectDir = Path.GetDirectoryName(m_HostAdapter.Project.FullName);
			m_AddInName = Path.GetFileName(projectDir);
			m_AddInType = (Zendelor.AddIn.AddInManager.EAddInType)Enum.Parse(typeof(Zendelor.AddIn.AddInManager.EAddInType), Path.GetFileName(Path.GetDirectoryName(Path.GetDirectoryName(projectDir))), true);
			m_AddInManagerProcessId = Environment.GetEnvironmentVariable("DVSTA_AddInManager_ProcessID");
			m_HostAdapter.ProjectClosing += (s, e) => m_HostAdapter_ProjectClosing();

			if (m_AddInType == Zendelor.AddIn.AddInManager.EAddInType.Client && !string.IsNullOrEmpty(m_AddInManagerProcessId))
			{
				m_Listen = true;
				m_PipeConnection = new ServerPipeConnection("DVSTAIPHDataScriptPipe" + m_AddInManagerProcessId, 1024, 1024, 1024, false);
				m_PipeThread = new System.Threading.Thread(PipeListener) { IsBackground = true };
				m_PipeThread.Start();
			}

			object missing = null;
			m_ScriptExplorerToolWindow = ((Windows2)((DTE2)m_HostAdapter.DTE).Windows).CreateToolWindow2(null, Assembly.GetExecutingAssembly().Location,
				"DVSTAInProcessHost.ScriptExplorer", "Event Explorer", "{1486A5DE-B8CB-460f-933F-6DB816F1EDD1}", ref missing);
			m_ScriptExplorerToolWindow.Visible = true;
			UpdateScriptExplorer();
		}

		public void Shutdown()
		{
			m_HostAdapter_ProjectClosing();
		}
	}
}
