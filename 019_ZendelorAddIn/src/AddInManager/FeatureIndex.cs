using System;
using System.Collections.Generic;
using System.Diagnostics;
using Zendelor.AddIn.DCore;
using version = System.Version;

namespace Zendelor.AddIn.AddInManager { 
	/// <summary>
	/// Provides a very crude indexer of the features that are supported in this run-time version of the addin-manager.  The
	/// particular versions of each in-built feature are registered here on construction and referred to later.
	/// </summary>
	internal class FeatureIndex {

		/// <summary>
		/// Maps feature name to its normalised version string; a later Register for the same name
		/// overwrites the earlier entry.
		/// </summary>
		Dictionary<string, string> m_FeatureVersionLookup;

		version m_CurrentVersion;

		string m_ComponentName;

		/// <summary>
		/// Initialises the store of lookups for feature versions that are marked as being present in the current version 
		/// of the code.
		/// </summary>
		/// <param name="componentName">Component this index is for</param>
		/// <param name="currentVersion">Version of that component</param>
		public FeatureIndex(string componentName, version currentVersion) {
			// initialise
			m_FeatureVersionLookup = new Dictionary<string, string>();
			
			// copies
			m_ComponentName = componentName;
			m_CurrentVersion = currentVersion;
		}

		/// <summary>
		/// Register a particular feature at a particular version, into the lookup.  This should occur at construction of any
		/// object within this plugin model version.
		/// </summary>
		/// <param name="featureName">Name of the feature being registered</param>
		/// <param name="featureVersion">Version at which the feature is supported</param>
		public void Register(string featureName, string featureVersion) {
			// A null or malformed version string only traces and leaves any existing entry
			// untouched, so a bad registration makes the feature read as unsupported rather than
			// throwing at construction.
			try {
				// parse the version information passed, so that we can catch any errors
				version v = new version(featureVersion);

				// add to the lookup
				m_FeatureVersionLookup[featureName] = v.ToString();
			}
			catch(Exception ex) {
				// m_CurrentVersion may be null here; string.Format prints it as empty, so the
				// trace itself does not fail.
				Trace.WriteLine(string.Format("Failed to register feature \"{0}\" as being supported for component {1}, version {2}.", featureName, m_ComponentName, m_CurrentVersion));
				Trace.WriteLine(ex);
			}
		}

		/// <summary>
		/// Determine if a particular feature is supported at the current interface version, by its name
		/// </summary>
		/// <param name="featureName">Name of the feature to test</param>
		/// <returns>True if the feature is supported, false otherwise</returns>
		public bool IsFeatureSupported(string featureName) {
			// A null featureName makes TryGetValue throw; the catch turns that into a plain false.
			try {
				// find the version registered for the feature
				string registeredVersion = null;
				// Unregistered names are unsupported, with no trace.
				if(!m_FeatureVersionLookup.TryGetValue(featureName, out registeredVersion))
					return false;

				// version is registered supported - so test it
				return m_CurrentVersion >= new version(registeredVersion);
			}
			catch(Exception ex) {
				// Reached when m_CurrentVersion is null or the lookup key is null; either way the
				// answer is false.
				Trace.WriteLine(string.Format("Failed to check if feature \"{0}\" is supported for component {1}, version {2}.", featureName, m_ComponentName, m_CurrentVersion));
				Trace.WriteLine(ex);
			}

			// registered unsupported
			return false;
		}
	}
}
