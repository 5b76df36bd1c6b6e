' Stand-in für talreDex_Checker.exe, das nicht zu diesem Projekt gehört:
' läuft, bis es beendet wird, und tut sonst nichts.
Module Program

    Sub Main()
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
    End Sub

End Module
