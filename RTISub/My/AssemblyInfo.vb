' The product name the Tools menu's Backup and Restore read (My.Application.Info.ProductName): the
' name of the program's data folder. No company is given, as the data paths read it.
<Assembly: Reflection.AssemblyProduct("RTI Submission")>
