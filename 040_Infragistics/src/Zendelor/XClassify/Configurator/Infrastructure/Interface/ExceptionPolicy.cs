using System;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;

namespace Zendelor.XClassify.Configurator.Infrastructure.Interface
{
	/// <summary>
	/// This class provides a single class to talk to the exception handling block and
	/// hide the EntLib call entirely.
	/// </summary>
 	public static class ExceptionPolicy
	{
    /// <summary>
    /// Handles the given exception, if the Default Policy is set according to the configuration file
    /// </summary>
    /// <param name="exceptionToHandle">The exception to handle</param>
    /// <returns>Specifies whether a rethrow is required</returns>
    public static bool HandleException(Exception exceptionToHandle)
    {
	    // The policy name must match a policy in the configuration file, or Enterprise Library
	    // throws instead of handling the exception.
	    bool rethrow = Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.ExceptionPolicy.HandleException(exceptionToHandle, "Default Policy");
      return rethrow;
    }

		/// <summary>
		/// Handle the given exception according to the policy described in the configuration file.
		/// </summary>
		/// <param name="exceptionToHandle">The exception to handle</param>
		/// <param name="policyName">Name of the policy to use</param>
		/// <returns> True, if a rethrow is required.</returns>
		public static bool HandleException(Exception exceptionToHandle, string policyName)
		{
			// The caller must rethrow when this returns true; this method does not rethrow by
			// itself.
			return Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.ExceptionPolicy.HandleException(exceptionToHandle, policyName);
		}

	}
}
