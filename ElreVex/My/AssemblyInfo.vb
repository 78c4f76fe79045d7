' The product name that Backup and Restore from backup read (My.Application.Info.ProductName):
' the name of the program's data folder. No company is given, as the data paths read it.
<Assembly: Reflection.AssemblyProduct("Expenses and Benefits Submissions")>
