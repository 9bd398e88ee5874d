' The radio link to the PCR1000 stand-in, status polling, tuning and the Levels tab.
Public Module RadioTests

    Public Sub Run()
        Harness.Run("host mode goes on-line, initialises the radio and shows its S-meter", AddressOf HostModeOnLine)
    End Sub

    Private Sub HostModeOnLine()
        Dim port As Integer = FreePort()
        Dim radio As New StandIn("PCR1000", port & " 14250000:9")
        Try
            Check(radio.Printed("listening"), "the radio stand-in did not start")
            StartProgram()
            Rcvr.mnuHostAdrs.PerformClick()
            KeyPad("127.0.0.1")
            Rcvr.mnuHostPort.PerformClick()
            KeyPad(CStr(port))
            CheckEqual("Host Adrs=127.0.0.1", Rcvr.mnuComPort.Text, "host address menu")
            Rcvr.chkOnLine.Checked = True
            Check(radio.Printed("RX J4700", 15000), "InitializeRadio did not reach the radio: " & String.Join("|", radio.Lines()) & " log: " & String.Join("|", Rcvr.lstLog.Items.Cast(Of Object)()) & " online " & Rcvr.chkOnLine.Checked & " " & Rcvr.lblNotes.Text)
            Rcvr.txtFreq.Focus()
            Pump(100)
            KeyPad("14.25")
            Check(radio.Printed("RX K00014250000", 5000), "tuning did not reach the radio: " & String.Join("|", radio.Lines()))
            Check(WaitFor(Function() Rcvr.lblSMtr.Text = "S9", 5000), "S-meter shows " & Rcvr.lblSMtr.Text)
        Finally
            StopProgram()
            radio.Stop()
        End Try
    End Sub

End Module
