' Runs every test of the program and prints "N passed, N failed" on its last line.
Public Module Program

    <STAThread>
    Public Sub Main()
        StartTests.Run()
        RadioTests.Run()
        ListLogTests.Run()
        ScanTests.Run()
        DXTests.Run()
        QRZTests.Run()
        CETests.Run()
        Console.WriteLine(Passed & " passed, " & Failed & " failed")
        Environment.Exit(If(Failed = 0, 0, 1))
    End Sub

End Module
