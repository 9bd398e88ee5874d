' The DX cluster: connecting, spots, filters and logging from a spot.
Public Module DXTests

    Public Sub Run()
    End Sub

End Module
