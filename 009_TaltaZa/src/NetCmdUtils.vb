' Holds one routine that calls SupExtEditor.SetCommandHelp, then stores a command name.
Option Explicit On


Module NetCmdUtils

   Public Sub NetworkRename()
      
      SupExtEditor.SetCommandHelp(SupExtEditor.ActEdt(), "")
      Dim CurCmd As String
      CurCmd = "PipNetRen"

   End Sub



End Module
