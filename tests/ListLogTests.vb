' The frequency list, the station log and the settings.
Public Module ListLogTests

    Public Sub Run()
    End Sub

End Module
