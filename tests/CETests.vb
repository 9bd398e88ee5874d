' Spoken frequencies, the UTC clock, the hardware buttons and the screen layouts.
Public Module CETests

    Public Sub Run()
    End Sub

End Module
