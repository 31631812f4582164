using System;
using System.ServiceModel;

namespace BRAROZO.X4D.LicenseService.Contracts
{
    [ServiceContract(Namespace = "http://licenseservice.contracts.evvatro.net/IBaseService")]
    public interface IBaseService
    {
        [OperationContract]
        int GetProtocolVersion() ;

        [OperationContract]
        bool SupportsFeature(string feature);

		[OperationContract]
		string GetLocation();

        [OperationContract]
        string GetServerInfo();

        /// <summary>
        /// Holt sich das Datum und die Uhrzeit bezugnehmend zur lokalen Zeitzone des Servers.
        /// </summary>
        /// <seealso cref="GetServerUtcTimeSpan">GetServerUtcTimeSpan()</seealso>
        [OperationContract]
        DateTime GetServerDateTime();

        /// <summary>
        /// Holt den Zeitunterschied des Servers zu UTC.
        /// </summary>
        /// <seealso cref="GetServerDateTime">GetServerDateTime()</seealso>
        [OperationContract]
        TimeSpan GetServerUtcTimeSpan();

        [OperationContract]
        string[] GetServices();

        [OperationContract]
        ServiceState GetServiceState(string serviceName);
    }

    public enum LicensingState
    {
        None = 0,
        OK = 1,
        Warning = 2,
        Error = 3,
    }

    public enum ServiceState
    {
        /// <summary>
        /// inital state
        /// </summary>
        Unknown,
        /// <summary>
        /// Status of the license service
        /// </summary>
        Init,
        /// <summary>
        /// Status of the license service
        /// </summary>
        Running,
        /// <summary>
        /// Status of the license service
        /// </summary>
        Error,
    }

}
