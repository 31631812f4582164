using System.Runtime.CompilerServices;

// The add-in manager creates the host items through their internal constructors and reads their internals.
[assembly: InternalsVisibleTo("AddInManager")]
[assembly: InternalsVisibleTo("DVSTAHostItems.Tests")]
