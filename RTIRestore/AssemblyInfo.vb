Imports System.Runtime.CompilerServices

' The tests drive the Friend cRestorer, the worker beneath the restore form.
<Assembly: InternalsVisibleTo("Backup.Tests")>
