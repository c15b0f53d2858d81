Imports System.Reflection

' The version that AssemblyVersion reports (the file version) and the import and validation logs show.
<Assembly: AssemblyTitle("pbWrapper")>
<Assembly: AssemblyVersion("1.0.0.0")>
<Assembly: AssemblyFileVersion("1.0.0.0")>
