using System.ServiceModel;
using BRAROZO.X4D.LicenseService.Contracts;

namespace BRAROZO.X4D.LicenseService.Services
{
    /// <summary>
    /// ISvcManagement - Vertrag
    /// </summary>
    [ServiceContract(Namespace = "http://licenseservice.contracts.evvatro.net/ISvcManagement")]
	internal interface ISvcManagement
	{
        /// <summary>
        /// InitService
        /// </summary>
        /// <remarks>
        /// Aufrufbar ohne vorherige Verbindung.
        /// </remarks>
        [OperationContract]
        string InitService(string cookie);

        /// <summary>
        /// GetBaseInfo
        /// </summary>
        /// <remarks>
        /// Aufrufbar ohne vorherige Verbindung.
        /// </remarks>
        [OperationContract]
        string GetBaseInfo();
	}

    /// <summary>
    /// Fehlercodes
    /// </summary>
    /// <remarks>Es muss ein vorzeichenbehafteter Integer sein, da Errors in den Clients mit Integer dargestellt werden</remarks>
    internal enum LicenseFaultErrorCodes
    {
		None			    = 0,
		InternalError		= 1,
		ServiceNotLicensed	= 2,
        EmptyCookie = 3,
        InvalidCookie=4,
        UnknownCookie=5,
        InstanceZombied=6,
        InstancesExhausted=7,
        ConnectionClosed=8,
        EmptyLicenseId = 9,
        InvalidLicenseId = 10,
        NoLicensesAvaliable = 11,
        LicenseExpired = 12,
        InvalidLicense = 13,

        NoAvailableInstances = 14,
        InvalidTenantName = 15,
        EmptyParameter = 16
    }
}
