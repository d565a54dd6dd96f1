' Stand-in for the main program that the updater opens after unpacking: says that it started, and where.
Module StreamBeats
    Sub Main()
        Console.WriteLine("StreamBeats started from " & Environment.GetCommandLineArgs()(0))
    End Sub
End Module
