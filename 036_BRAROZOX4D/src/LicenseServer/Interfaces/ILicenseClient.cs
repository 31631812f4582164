/*
 * Declares the COM-visible contract a host uses to talk to a license service: a feature query, a
 * Connect that returns a cookie, and calls keyed by that cookie to ping, read license content, add
 * to counters and disconnect.
 */
using System;
using System.Runtime.InteropServices;

namespace BRAROZO.X4D.LicenseServer.Interfaces
{
    // feature contract 

    [Guid("d8cfd010-f176-4a9b-9ae3-241292bed315")]
    [ComVisible(true)]
    public enum LicenseClientFeature
    {
        None = 0,
    }

    // interface

    [Guid("d7781fb8-ec95-40db-85ab-caa1f651b240")]
    [ComVisible(true)]
    public interface ILicenseClient
    {
        bool SupportsFeature(LicenseClientFeature feature);
        string Connect(string ServiceLocation, string InstanceName, string LicenseType, string Tenant);
        object PingServer(string cookie);
        object GetLicenseContent(string cookie);
        void AddCounter(string cookie, string CounterName, int Value);
        void Disconnect(string cookie);
    }
}
