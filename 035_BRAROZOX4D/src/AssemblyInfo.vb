Imports System.Runtime.CompilerServices

<Assembly: InternalsVisibleTo("BRAROZO.X4D.Tests")>
