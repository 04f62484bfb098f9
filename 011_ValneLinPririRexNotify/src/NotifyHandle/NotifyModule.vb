' Holds testHandle8, which writes a fixed console message and returns an empty string.
Namespace NotifyHandle
Public Module NotifyModule

    Public Function testHandle8()
        Console.Write("Im being Handled")
        Return ""
    End Function
End Module
End Namespace
