/*
 * Defines the WCF contract the license client calls on the service: protocol, feature, location
 * and server-time queries, plus a session API in which Connect returns a cookie that Disconnect,
 * Ping, GetLicenseContent and AddCounter take. Only the session operations declare LicenseFault as
 * a fault contract, so their errors reach the client as FaultException<LicenseFault> with a code
 * and message.
 */
using System.ServiceModel;
using BRAROZO.X4D.LicenseService.Contracts;
using System;


namespace BRAROZO.X4D.LicenseService.Services
{
    [ServiceContract(Namespace = "http://licenseservice.contracts.evvatro.net/IClient")]
	internal interface IClientService
    {
        [OperationContract] int GetProtocolVersion();
        [OperationContract] bool SupportsFeature(string feature);

        [OperationContract]
        string GetLocation();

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


        /// <summary>
        /// Returns the cookie that identifies the session in every later call.
        /// </summary>
        [OperationContract]
        [FaultContract(typeof(LicenseFault))]
        string Connect(string InstanceName, string LicenseType, string LicenseTenant);

        [OperationContract]
        [FaultContract(typeof(LicenseFault))]
        void Disconnect(string Cookie);

        [OperationContract]
        [FaultContract(typeof(LicenseFault))]
        string Ping(string Cookie);
        
        [OperationContract]
        [FaultContract(typeof(LicenseFault))]
        LicenseContent GetLicenseContent(string Cookie);
        
        [OperationContract]
        [FaultContract(typeof(LicenseFault))]
        void AddCounter(string Cookie, string CounterName, int Value);
	}
}
