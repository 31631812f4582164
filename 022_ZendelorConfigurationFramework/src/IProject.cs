using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Runtime.InteropServices;

namespace Zendelor.Configuration.Framework
{

	/// <summary>
	/// This interface provides the functions available for each reco project.
	/// </summary>
	[ComVisible(false)]
	public interface IProject : IDisposable
	{
		/// <summary>
		/// Gets or sets the name.
		/// </summary>
		string Name { get; }

		/// <summary>
		/// OCR project or system project
		/// </summary>
		ProjectType ProjectType { get; }

		/// <summary>
		/// Gets or sets the version.
		/// </summary>
		IVersion Version { get; }

		/// <summary>
		/// Gets the history information of project MAX ONE ROW
		/// </summary>
		List<IVersion> GetHistory();

		/// <summary>
		/// Sets the version. Also add a histroy log entry
		/// </summary>
		/// <param name="major">The major version number.</param>
		/// <param name="minor">The minor version number.</param>
		/// <param name="revision">The revision number.</param>
		/// <param name="description">The description.</param>
		void SetVersion(int major, int minor, int revision, string description);

		/// <summary>
		/// Gets the CID.
		/// </summary>
		object GetCID();

		/// <summary>
		/// Knowledge Route where the core file (CID) is physically located. This Routes to where? #TBD#
		/// </summary>
		string CIDPath { get; }

		/// <summary>
		/// Determines whether the project is currently injected.
		/// </summary>
		/// <returns>
		/// <c>true</c> if the project is injected; otherwise, <c>false</c>.
		/// </returns>
		bool IsInjected { get; }

		/// <summary>
		/// Injects this project with its configuration.
		/// </summary>
		void Inject();

		/// <summary>
		/// Deinjects this project; removes it from the core, and
		/// restores a previously injected project if any.
		/// </summary>
		void Deinject();

		/// <summary>
		/// Saves the current core configuration to the xConfiguration directory
		/// if that is used
		/// </summary>
		void ResetXConfiguration();

		/// <summary>
		/// Gets the docdef.
		/// </summary>
		object GetDD();

		/// <summary>
		/// Gets the recognizer configuration list, optionally
		/// includes deleted configs (return ids)
		/// </summary>
		/// <param name="all">if set to <c>true</c> [all].</param>
		ReadOnlyCollection<string> GetRecoConfigList(bool all);

		/// <summary>
		/// Gets the recognizer configuration info list, optionally
		/// includes deleted configs (return RecoConfigInfo)
		/// </summary>
		/// <param name="all">if set to <c>true</c> [all].</param>
		ReadOnlyCollection<RecoConfigInfo> GetRecoConfigInfoList(bool all);

		/// <summary>
		/// Gets info about a specific recognizer configuration.
		/// </summary>
		RecoConfigInfo GetRecoConfigInfo(string recoId);

		/// <summary>
		/// Removes all recognizer configurations of the project.
		/// </summary>
		void ClearRecoConfigs();

		/// <summary>
		/// Sets a recognizer configuration for a model. Names and versions derived from the object
		/// </summary>
		string SetRecoConfig(byte[] recoConfig);
		/// <summary>
		/// Sets a recognizer configuration for a model. Names and versions explicitly supplied
		/// </summary>
		string SetRecoConfig(byte[] recoConfig, string cfgName, string cfgDisplayName, string cfgVersion);

		/// <summary>
		/// Gets a recognizer configuration for a model.
		/// </summary>
		byte[] GetRecoConfig(string recoId);
	}
}
