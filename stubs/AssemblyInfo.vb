' Stubs.dll: the stand-ins for outside code that can't be had on this machine (see README.md).
<Assembly: System.Reflection.AssemblyTitle("Stubs")>
