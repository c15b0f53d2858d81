// Stands for MYOB.KM.Core.dll of the installed MYOB AE Document Manager: pbWrapper loads it from the
// Document Manager folder under ProgramFiles to know the product is installed, and calls nothing in it.
[assembly: System.Reflection.AssemblyTitle("MYOB.KM.Core (stand-in)")]
