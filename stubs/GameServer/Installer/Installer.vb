' Stand-in for the update installer (the Windows setup program that Cynevex downloads and starts):
' it prints the arguments it got and ends.
Module Installer
    Sub Main(args As String())
        Console.WriteLine("Installer stand-in started with arguments: " & String.Join(" ", args))
    End Sub
End Module
