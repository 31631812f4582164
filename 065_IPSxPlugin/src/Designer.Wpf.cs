// The missing part of the plug-in assembly IPSxPlugin that the project designer (026) names: the settings of the extraction,
// input-file and operation-stack plug-ins (those plug-ins are not in the repository).
using IPSxCore;

namespace IPSxPlugin
{
    public partial class ExtractSettings : Settings { }

    public partial class InputFileSettings : Settings { }

    public partial class OperationStackSettings : Settings { }

    /// <summary>One operation of an operation stack.</summary>
    public partial class StackElement { }
}
