/*
 * Holds the provider format, provider flags and project header of a catalog; the constructor
 * copies them out of the serialization-layer header.
 */
using System;
using Ss = Zendelor.Configuration.Serialization;
using Cs = Zendelor.Configuration.Framework;

namespace Zendelor.Configuration.ProviderXFS
{
    [Serializable]
    struct Header
    {
        public int providerFormat;
        public int providerFlags;
        public Cs.ObjectHeader projectHeader;

        internal Header(Ss.Header h) {
            providerFormat = h.providerFormat;
            providerFlags = h.providerFlags;
            projectHeader = new Cs.ObjectHeader(h.projectHeader);
        }
    }
}
