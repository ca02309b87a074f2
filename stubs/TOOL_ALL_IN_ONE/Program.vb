' Stand-in for TOOL ALL IN ONE, the host program of the updater (not in this repository).
' It only leaves a trace that it was started: a line in TOOL_ALL_IN_ONE.started in its working folder.
Module Program
    Sub Main()
        IO.File.AppendAllText("TOOL_ALL_IN_ONE.started", "started" & Environment.NewLine)
    End Sub
End Module
