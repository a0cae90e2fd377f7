' The program's start: Notetaker.exe runs the note-taker's shell.
Friend Module Program
    Sub Main()
        Loader.RunPronto()
    End Sub
End Module
