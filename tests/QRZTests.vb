' Call-sign look-up through the QRZ stand-in.
Public Module QRZTests

    Public Sub Run()
    End Sub

End Module
