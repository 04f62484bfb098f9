Namespace UpdaterServiceHandle
Public Module UpdaterServiceModule

    ''' <summary>
    ''' Writes a fixed message to the console and returns an empty string.
    ''' </summary>
    Public Function testHandle10() As Object
        Console.Write("Im being Handled")
        Return ""

    End Function
End Module
End Namespace
