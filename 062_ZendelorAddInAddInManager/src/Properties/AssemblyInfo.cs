// The host assembly's other parts (032 host items, 054 manager) use internal members of this contract.
using System.Runtime.CompilerServices;

[assembly: InternalsVisibleTo("AddInManager")]
[assembly: InternalsVisibleTo("DVSTAHostItems")]
[assembly: InternalsVisibleTo("Zendelor.AddIn.AddInManager.Tests")]
