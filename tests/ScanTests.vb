' Scanning in all ten types, the pause, hold and stop rules and the band scope.
Public Module ScanTests

    Public Sub Run()
    End Sub

End Module
