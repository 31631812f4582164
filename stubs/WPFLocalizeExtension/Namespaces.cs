// Stands in for WPFLocalizeExtension (localisation front).
namespace WPFLocalizeExtension.Engine { internal class _Ns { } }
