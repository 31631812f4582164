// Stands in for the product's public API IPSx.Api: its Base namespace, imported by the designer's format pages.
namespace IPSx.Api.Base { internal static class _Ns { } }
