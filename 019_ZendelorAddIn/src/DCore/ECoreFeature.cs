using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCore
{
    // Support for additional features of the ICore2-Interface
    [ComVisible(false)]
    public enum ECoreFeature
    {
        // Return file system connectors (e.g. in GetConnectors)
        crFeatureConnectorFS = 1,

        // Return connectors running on the WOM (e.g. in GetConnectors)
        crFeatureConnectorWOM = 2,

        // Support user tables in the database
        crFeatureUserTables = 3,

        // Support changes in the licensing interface of the WOM (LicenseXX() function family)
        crFeatureLicensing22 = 4,

        // Support for the crfmtDecimalField format type in ICore2.Prepare
        crFeatureDecimalField = 5,

        // Support of the .ScannedPageProperties length
        crFeatureDocPropertySize = 6,

        // Support for configuration files
        crFeatureXConfig = 7,

        // Support for .NET (VSTA) PlugIns
        crFeatureVstaAddins = 8,

        // Support for field weightings
        crFeatureFieldWeights = 9,

        // Support decision on offline behaviour
        crFeatureIsInOfflineMode = 10,

        // Support for document serializing (fetch/normalize functions)
        crFeatureDocSerializing = 11,

        // Support for "statistics-mode"
        crFeatureStatistics = 12,

        // Support for private-queues
        crFeaturePrivateQueues = 13,
        // 035's spellings
        Decimal = crFeatureDecimalField,
    }
}
