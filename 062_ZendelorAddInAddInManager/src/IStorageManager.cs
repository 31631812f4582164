/*
 * Declares a COM contract, fixed by its Guid and dispatch IDs, for getting and setting add-in
 * directories, passing a CID, listing deploy info overall or per role, totalling deploy sizes and
 * checking consistency.
 */
using System;
using System.Runtime.InteropServices;
using System.Security.Cryptography;

namespace Zendelor.AddIn.AddInManager
{	
	[Guid("94A63D43-A261-45a5-B901-F8484CF11B9F")]
	public interface IStorageManager
	{
				/// <summary>
				/// Late-bound COM callers invoke members by these dispatch IDs, so renumbering them
				/// breaks existing callers.
				/// </summary>
				[DispId(1)]
		string AddInDirectory {get; set;}

				[DispId(2)]
		string AddInTemplateDirectory {get; set;}

				/// <summary>
				/// An object parameter is marshalled as a COM VARIANT.
				/// </summary>
				[DispId(10)]
		void SetCID(object CID);

				[DispId(20)]
		IDeployInfo[] GetDeployInfo();

				[DispId(21)]
		IDeployInfo[] GetDeployInfoByRole(string RoleName);

				[DispId(22)]
		long GetDeploySizeByRole(string RoleName);

				[DispId(23)]
		long GetDeploySize();

				[DispId(24)]
		bool CheckAddInConsistency();
	}
}
