' 002 AllaTix's frmSetup opens folders with this part's Misc.OpenFile (a Friend module).
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("AllaTix")>
