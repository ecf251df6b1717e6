Option Explicit On

''' <summary>
''' Logging module named by "Imports DotNetSupp.Logger" in Project.vb. No code calls a member
''' of it, so it declares none; it exists so that the import names a real module.
''' </summary>
Public Module Logger
End Module
