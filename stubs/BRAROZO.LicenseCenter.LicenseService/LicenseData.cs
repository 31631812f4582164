// Stands in for the licence server's data contracts (LicenseContent, LicenseFault), which are not in the repo.
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace BRAROZO.X4D.LicenseService.Contracts
{
    [DataContract]
    public class LicenseContent
    {
        [DataMember] public string Guid { get; set; }
        [DataMember] public string Name { get; set; }
        [DataMember] public Dictionary<string, string> SystemKeys { get; set; }
        [DataMember] public Dictionary<string, int> IntegerKeys { get; set; }
        [DataMember] public Dictionary<string, bool> BooleanKeys { get; set; }
    }

    [DataContract]
    public class LicenseFault
    {
        [DataMember] public int ErrorCode { get; set; }
        [DataMember] public string ErrorMessage { get; set; }
    }
}
