' The assembly's file version, which the About box reads (AboutBox1.vb: its AssemblyFileVersion attribute, element 0,
' read without a check) and the licence check keeps as Command.dllVersion (VerifyLicense.vb: the file's FileVersion).
<Assembly: Reflection.AssemblyFileVersion("1.0.0.0")>
