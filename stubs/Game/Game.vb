' Stand-in for the game that owns MuehleExt, which is not part of this project: it stores the
' sound number given as its argument where Module1 reads it, starts MuehleExt.exe beside it and
' waits for it to end.
Module Game

    Function Main(ByVal Args() As String) As Integer

        SaveSetting("Muehle gen5", "Temporary", "Sound", Args(0))
        Dim Ext As Process = Process.Start(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MuehleExt.exe"))
        Ext.WaitForExit()
        Return Ext.ExitCode

    End Function

End Module
