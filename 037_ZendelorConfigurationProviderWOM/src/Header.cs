using System;
using Dtec = Zendelor.Configuration;

namespace Zendelor.Configuration.ProviderWOM
{
  [Serializable]
  struct Header
  {
    public int providerFormat;                                // format version ploc storage
    public int providerFlags;                                 // flags ploc storage
    public Dtec.Framework.ObjectHeader projectHeader;         // the formats of the project

    /// <summary>
    /// initialize header struct
    /// </summary>
    /// <param name="h">commond header stuff</param>
    internal Header(Dtec.Serialization.Header h)
    {
      providerFormat = h.providerFormat;
      providerFlags = h.providerFlags;
      // Builds a new ObjectHeader from the serialized one, so this struct holds its own project
      // header object.
      projectHeader = new Dtec.Framework.ObjectHeader(h.projectHeader);
    }
  }
}
