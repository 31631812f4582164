// Stands in for the product's missing core IPSxCore: namespaces its callers import (each needs one type to exist).
namespace IPSxCore.Extensions { internal static class _Ns { } }
namespace IPSxCore.Expression { internal static class _Ns { } }
namespace IPSxCore.Exceptions { internal static class _Ns { } }
namespace IPSxCore.Sets { internal static class _Ns { } }
namespace IPSxCore.IndexingFields { internal static class _Ns { } }
namespace IPSxCore.Ihm.Views { internal static class _Ns { } }
namespace IPSxCore.Ihm.Popups { internal static class _Ns { } }
namespace IPSxPlugins.Operation.ResultExplicit { internal static class _Ns { } }
namespace IdrsExtensions { internal static class _Ns { } }
