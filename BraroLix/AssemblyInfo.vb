Imports System.Runtime.CompilerServices

' The programs RTISub (017) and ElreVex (008) call the Friend modules PropertyFunctions and SubStats.
<Assembly: InternalsVisibleTo("RTISub")>
<Assembly: InternalsVisibleTo("ElreVex")>
