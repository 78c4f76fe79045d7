' Imported by name in 014 (Imports VELROLIXDataClasses.Structures / .ToolsModule).
Public Module Structures
End Module

Public Module ToolsModule
End Module
