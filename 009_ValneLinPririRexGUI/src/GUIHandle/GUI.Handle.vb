' Writes a fixed console message, then returns an empty string.
Namespace GUIHandle
Public Module GUIModule
    Public Function testHandle7()
        ' Write adds no newline, so later output continues on the same line.
        Console.Write("Im being Handled")
        Return ""
    End Function
End Module
End Namespace
