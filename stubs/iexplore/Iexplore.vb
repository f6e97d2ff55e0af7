' Stand-in for the web browser (iexplore.exe) that a double-click on a GPS cell starts: a host
' program, not rebuilt here. It only records the address it is asked to open: it prints it and
' appends it to iexplore.txt in the working folder.
Module Iexplore

    Sub Main(args As String())
        Dim address As String = String.Join(" ", args)
        Console.WriteLine(address)
        IO.File.AppendAllText("iexplore.txt", address & vbLf)
    End Sub

End Module
