Imports System.Runtime.CompilerServices

' The programs RTISub (017) and ElreVex (008) call the Friend modules Licensing and Main.
<Assembly: InternalsVisibleTo("RTISub")>
<Assembly: InternalsVisibleTo("ElreVex")>
