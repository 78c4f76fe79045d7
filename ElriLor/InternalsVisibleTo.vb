' 002 AllaTix's frmSetup opens folders with this part's Misc.OpenFile (a Friend module); the programs
' RTISub (017) and ElreVex (008) call Misc's PadString and IsFileToLarge.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("AllaTix")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("RTISub")>
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("ElreVex")>
