' Stand-in for UpdateGrial.exe, the program that the data server hands out and Start launches: it
' only prints the arguments it got.
Module UpdateGrial
    Sub Main(ByVal args() As String)
        Console.WriteLine("UpdateGrial " & String.Join(" ", args))
    End Sub
End Module
