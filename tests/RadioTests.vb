' The radio link to the PCR1000 stand-in over TCP/IP and over a serial line, status polling,
' tuning, the Levels tab, the Bluetooth adapter settings and the demo's connection time.
Imports System.IO

Public Module RadioTests

    Private radio As StandIn
    Private serialLine As StandIn

    Public Sub Run()
        Harness.Run("host mode goes on-line, initialises the radio, shows its S-meter and turns it off", AddressOf HostModeOnLine)
        Harness.Run("the serial line goes on-line through the COM and baud menus; a missing port stays off-line", AddressOf SerialOnLine)
        Harness.Run("status: squelch, centre meter in FM, DTMF digits, and a wait with no reply ending", AddressOf Status)
        Harness.Run("tuning by key pad, spin bars, slider, band, VFO, mode, filter, above 12 m, tone, band plan and list", AddressOf Tuning)
        Harness.Run("the button bar recalls a frequency and is set through the key pad", AddressOf ButtonBar)
        Harness.Run("the Levels tab sends each slider and switch", AddressOf Levels)
        Harness.Run("Bluetooth: Save writes the adapter's commands and a BlueRadios port gets its rate", AddressOf Bluetooth)
        Harness.Run("an unregistered copy goes off-line after 5 minutes on-line", AddressOf DemoConnectionTime)
    End Sub

    ''' <summary>Starts the radio stand-in with its signals and the program, on-line in host mode.</summary>
    Private Sub OnLine(ByVal signals As String)
        Dim port As Integer = FreePort()
        radio = New StandIn("PCR1000", port & " " & signals)
        Check(radio.Printed("listening"), "the radio stand-in did not start")
        StartProgram()
        HostOnLine(radio, port)
        ' The start-up's attenuator command may be sent as on or off, so either is accepted. The
        ' first check gets the long wait. Because Or evaluates both sides, the second is always
        ' checked as well, for up to another 100 ms.
        Check(radio.Printed("RX J4701", 15000) Or radio.Printed("RX J4700", 100), "InitializeRadio did not reach the radio")
        ' Cleared so later checks see only the lines caused by the case's own actions.
        radio.Clear()
    End Sub

    Private Sub Tune(ByVal mhz As String)
        Rcvr.txtFreq.Focus()
        ' Pumping lets the focus event run. When the key pad is still closed, the handler is
        ' called directly, so KeyPad always types into an open pad.
        Pump(50)
        If Not Rcvr.pnlKeyPad.Visible Then Invoke("txtFreq_GotFocus", Rcvr.txtFreq, EventArgs.Empty)
        KeyPad(mhz)
    End Sub

    Private Sub Finish()
        StopProgram()
        If radio IsNot Nothing Then radio.Stop()
        If serialLine IsNot Nothing Then serialLine.Stop()
        radio = Nothing
        serialLine = Nothing
    End Sub

    Private Sub HostModeOnLine()
        Try
            OnLine("14250000:9")
            ' In host mode the COM menu shows the host address in place of a port.
            CheckEqual("Host Adrs=127.0.0.1", Rcvr.mnuComPort.Text, "host address menu")
            Tune("14.25")
            Check(radio.Printed("RX K00014250000"), "tuning did not reach the radio")
            ' 14.25 MHz is the carrier in this case's signals, so the meter should read S9 and its
            ' bar should be at 9.
            Check(WaitFor(Function() Rcvr.lblSMtr.Text = "S9"), "S-meter shows " & Rcvr.lblSMtr.Text)
            CheckEqual(9, Rcvr.prgSMtr.Value, "S-meter bar")
            Rcvr.mnuRadioDiagnostics.PerformClick()
            ' With diagnostics on, commands and replies are echoed into the DX list as "Tx:" and
            ' "Rx:" lines; the I1? status query is the one looked for.
            Check(WaitFor(Function() Rcvr.lstLog.Items.Cast(Of Object).Any(Function(i) CStr(i).StartsWith("Tx: I1?"))), "no Tx diagnostics in the DX list")
            Check(Rcvr.lstLog.Items.Cast(Of Object).Any(Function(i) CStr(i).StartsWith("Rx: I1")), "no Rx diagnostics in the DX list")
            ' Yes answers the power-off question raised by going off-line. The radio then gets
            ' H100 and the socket closes.
            Answers.Enqueue("Yes")
            Rcvr.chkOnLine.Checked = False
            Check(SawDialog("Turn off PCR1000?"), "no power-off question")
            Check(radio.Printed("RX H100"), "the radio was not turned off")
            Check(radio.Printed("client disconnected"), "the socket was not closed")
            CheckEqual("Off-line", Rcvr.lblNotes.Text, "note off-line")
        Finally
            Finish()
        End Try
    End Sub

    Private Sub SerialOnLine()
        Try
            Dim port As Integer = FreePort()
            ' The link name includes the free port, so separate runs do not share a path.
            Dim tty As String = Path.Combine(Path.GetTempPath(), "ttyCTR" & port)
            radio = New StandIn("PCR1000", port & " 14250000:9")
            Check(radio.Printed("listening"), "the radio stand-in did not start")
            serialLine = New StandIn("socat", "pty,link=" & tty & ",raw,echo=0 tcp:127.0.0.1:" & port)
            Check(WaitFor(Function() File.Exists(tty)), "socat made no serial line")
            ' The SERIALNET_COMn variables map a COM name to a device path. COM4 points at a path
            ' that does not exist, so opening it must fail.
            Environment.SetEnvironmentVariable("SERIALNET_COM3", tty)
            Environment.SetEnvironmentVariable("SERIALNET_COM4", Path.Combine(Path.GetTempPath(), "noSuchPort"))
            StartProgram()
            Rcvr.mnuCom4.PerformClick()
            Rcvr.chkOnLine.Checked = True
            Check(SawDialog("Unable to open COM4"), "no message for a port that cannot open")
            ' After the failed open, the on-line box must be cleared again.
            Check(Not Rcvr.chkOnLine.Checked, "still on-line after the port failed")
            Rcvr.mnuCom3.PerformClick()
            Rcvr.mnu19200.PerformClick()
            CheckEqual("Com Properties (COM3)", Rcvr.mnuComPort.Text, "COM menu")
            CheckEqual("Baud = 19200", Rcvr.mnuBaud.Text, "baud menu")
            Rcvr.chkOnLine.Checked = True
            ' Over the serial line, H101 and the end of the start-up each get 15 s.
            Check(radio.Printed("RX H101", 15000), "H101 did not reach the radio over the serial line")
            Check(radio.Printed("RX J4700", 15000), "InitializeRadio did not finish over the serial line")
            CheckEqual("On-line: COM3 at 19200 baud", Rcvr.lblNotes.Text, "note on-line")
            Check(Not Rcvr.cboRadio.Enabled And Rcvr.btnVFO.Visible, "controls not set for on-line")
            Tune("14.25")
            Check(WaitFor(Function() Rcvr.lblSMtr.Text = "S9"), "no S-meter over the serial line")
            Answers.Enqueue("No")
            Rcvr.chkOnLine.Checked = False
            ' No keeps the radio powered, so 300 ms pass with no H100.
            Check(Not radio.Printed("RX H100", 300), "the radio was turned off after No")
            Check(Rcvr.cboRadio.Enabled And Not Rcvr.btnVFO.Visible, "controls not set for off-line")
        Finally
            Finish()
        End Try
    End Sub

    Private Sub Status()
        Try
            OnLine("146520000:9 --dtmf 12*#")
            ' Mode index 4 is FM, the mode in which the centre meter is shown.
            Rcvr.cboMode.SelectedIndex = 4
            Tune("146.52")
            Check(radio.Printed("RX K00146520000"), "FM tuning did not reach the radio")
            ' ">..|..<" is the centred reading when tuned exactly to the 146.52 carrier.
            Check(WaitFor(Function() Rcvr.lblCenter.Visible AndAlso Rcvr.lblCenter.Text = ">..|..<"), "no centre meter in FM with open squelch")
            CheckEqual(1, Rcvr.inUnsquelched, "squelch open on the signal")
            Rcvr.chkDTMF.Checked = True
            Check(WaitFor(Function() Rcvr.txtDTMF.Text = "12*#"), "DTMF digits: " & Rcvr.txtDTMF.Text)
            Tune("146.60")
            ' 146.60 is off the only carrier, so the squelch closes and the centre meter hides.
            Check(WaitFor(Function() Rcvr.inUnsquelched = 0 And Not Rcvr.lblCenter.Visible), "squelch still open off the signal")
            ' A radio that stopped answering: the wait ends on the time-out.
            radio.Stop()
            Dim timeOuts As Integer = Rcvr.inTimeOutCntr
            Dim started As DateTime = DateTime.Now
            Invoke("TxPCRMsg", "I1?")
            Check(DateTime.Now.Subtract(started).TotalSeconds < 2, "a wait with no reply did not end")
            Check(Rcvr.inTimeOutCntr > timeOuts, "the time-out was not counted")
        Finally
            Finish()
        End Try
    End Sub

    Private Sub Tuning()
        Try
            ' A carrier at S5 on 14.07 MHz; tuning there sets CW from the band plan.
            OnLine("14070000:5")
            Tune("14.07")
            Check(radio.Printed("RX K00014070000"), "key pad tuning")
            CheckEqual("CW", Rcvr.cboMode.Text, "the band plan's mode for 14.070")
            radio.Clear()
            ' This spin bar steps up when its value goes to -1, so 14.070.000 becomes 14.071.000.
            Rcvr.vsc1000.Value = -1
            Check(radio.Printed("RX K00014071000"), "the 1 kHz spin bar")
            Rcvr.vsc100k.Value = 1
            ' One step down on the 100 kHz bar would give 13.971 MHz, which is below 20 m. Nothing
            ' is sent, and the display stays at 14.071.000.
            Check(Not radio.Printed("RX K00013971000", 300) And Rcvr.txtFreq.Text = "  14.071.000", "a step below the band was not ignored")
            Rcvr.hscCoarse.Value += 1
            Check(radio.Printed("RX K00014072000"), "the coarse slider at 1 kHz per step")
            Rcvr.chkBandSpread.Checked = True
            CheckEqual("  14.072.000", Rcvr.chkBandSpread.Text, "band spread anchor")
            ' With band spread on, the slider's middle is the anchor and each step is 1 Hz, so
            ' five steps above the middle give 14.072.005.
            Rcvr.hscCoarse.Value = Rcvr.hscCoarse.Maximum \ 2 + 5
            Check(radio.Printed("RX K00014072005"), "band spread tunes 1 Hz per step")
            Rcvr.chkBandSpread.Checked = False
            radio.Clear()
            ' A value of -1 on the band bar moves up one band, from 20 m to 17 m, where the VFO's
            ' frequency for that band is 18.069 MHz.
            Rcvr.vscBand.Value = -1
            Check(radio.Printed("RX K00018069000"), "band up to 17 m tunes its VFO frequency")
            CheckEqual("17 m", Rcvr.cboBand.Text, "band after band up")
            Rcvr.cboBand.SelectedIndex = 9
            Check(radio.Printed("RX K00014072005"), "the band combo returns to 20 m's last frequency")
            Rcvr.btnVFO.PerformClick()
            CheckEqual("VFO-B", Rcvr.btnVFO.Text, "VFO button")
            ' VFO-B starts at 5 MHz here. Switching back to VFO-A sends 14.072.005 again.
            Check(radio.Printed("RX K00005000000"), "VFO-B tunes its own frequency")
            Rcvr.btnVFO.PerformClick()
            Check(radio.Printed("RX K00014072005", 3000), "VFO-A comes back")
            ' B=A copies VFO-A into VFO-B, so switching to B then shows the same frequency.
            Rcvr.btnAB.PerformClick()
            Rcvr.btnVFO.PerformClick()
            CheckEqual("  14.072.005", Rcvr.txtFreq.Text, "B=A copied VFO-A to VFO-B")
            radio.Clear()
            Rcvr.chkUseCBOMode.Checked = True
            Rcvr.cboMode.SelectedIndex = 1
            ' With Use Mode on, the tune command carries mode and filter digits after the ten
            ' frequency digits. Choosing the 6k filter changes only the last digit, from 0 to 1.
            Check(radio.Printed("RX K000140720050100"), "USB with the 2.8k filter")
            Tune("7.02")
            ' Use Mode keeps the combo's USB, although the band plan gives CW for 7.020.
            Check(radio.Printed("RX K000070200000100"), "Use Mode keeps USB over the band plan's CW")
            Rcvr.cboFilter.SelectedIndex = 1
            Check(radio.Printed("RX K000070200000101"), "the 6k filter resends the frequency")
            ' 24.9995 MHz lies above the 12 m band and still tunes; band index 1 is the combo
            ' entry that covers it.
            Tune("24.9995")
            Check(radio.Printed("RX K00024999500"), "24.9995 MHz, above the 12 m band")
            CheckEqual(1, Rcvr.cboBand.SelectedIndex, "the band of 24.9995 MHz")
            Rcvr.cboMode.SelectedIndex = 4
            Rcvr.cboToneType.SelectedIndex = 1
            ' Tone index 10 is 88.5 and goes out as hex 0A. Tone type 0 then sends 00.
            Rcvr.cboTone.SelectedIndex = 10
            Check(radio.Printed("RX J510A"), "tone 88.5 is tone number 0A")
            radio.Clear()
            Rcvr.cboToneType.SelectedIndex = 0
            Check(radio.Printed("RX J5100"), "no tone")
            Rcvr.grdList.CurrentRowIndex = 0
            ' Clicking the first list row tunes WWV-5, at 5 MHz with the AM mode digits.
            Invoke("grdList_Click", Rcvr.grdList, EventArgs.Empty)
            Check(radio.Printed("RX K00005000000020"), "the list entry WWV-5 in AM")
            CheckEqual("WWV-5", Rcvr.lblName.Text, "list entry name")
        Finally
            Finish()
        End Try
    End Sub

    Private Sub ButtonBar()
        Try
            OnLine("")
            Rcvr.btnBtnBar.PerformClick()
            Check(Rcvr.picBtnBar.Visible And Rcvr.btnBtnBar.Text = "BTN", "the button bar did not open")
            ' The click point picks the button. (80,15) is button 3, which holds 10 MHz for VFO-A.
            Invoke("picBtnBar_MouseUp", Rcvr.picBtnBar, New MouseEventArgs(MouseButtons.Left, 1, 80, 15, 0))
            Check(radio.Printed("RX K00010000000"), "button 3 of VFO-A did not recall 10 MHz")
            ' (180,28) is button 5 in its corner 2, which opens the key pad to store a frequency
            ' rather than recall one.
            Invoke("picBtnBar_MouseUp", Rcvr.picBtnBar, New MouseEventArgs(MouseButtons.Left, 1, 180, 28, 0))
            Check(Rcvr.pnlKeyPad.Visible And Rcvr.lblKeyPad.Text = "SET VFO-A BUTTON 5", "the key pad did not open to set button 5")
            KeyPad("7.1")
            ' btnBarFreq is zero-based, so index 4 is button 5. Storing a frequency must not tune
            ' the radio.
            CheckEqual("   7.100.000", CType(GetField("btnBarFreq"), ArrayList)(4), "button 5 kept its new frequency")
            Check(Not radio.Printed("RX K00007100000", 300), "a corner-2 set tuned the radio")
            Rcvr.btnBtnBar.PerformClick()
            Check(Not Rcvr.picBtnBar.Visible, "the button bar did not close")
        Finally
            Finish()
        End Try
    End Sub

    Private Sub Levels()
        Try
            OnLine("")
            Rcvr.tabCtrl.SelectedTab = Rcvr.tabLev
            ' Each level goes out as its command followed by two hex digits of the value. Volume
            ' 100 is 64, squelch 16 is 10, IF shift 200 is C8, and centring sends 80, which is
            ' 128.
            Rcvr.tbrVolume.Value = 100
            Check(radio.Printed("RX J4064"), "volume")
            CheckEqual(100, Rcvr.prgVolume.Value, "volume bar")
            Rcvr.tbrSquelch.Value = 16
            Check(radio.Printed("RX J4110"), "squelch")
            Rcvr.tbrIFShift.Value = 200
            Check(radio.Printed("RX J43C8"), "IF shift")
            CheckEqual(200, Rcvr.prgIFShift.Value, "IF shift bar")
            Rcvr.btnCenterPCRCtrls.PerformClick()
            Check(radio.Printed("RX J4380"), "centre puts IF shift back to the middle")
            Rcvr.tbrDSP.Value = 5
            Check(radio.Printed("RX J8205"), "DSP noise reducer level")
            ' Switches send 00 or 01 after their command code. AGC is on at start, so clearing it
            ' sends 00.
            Rcvr.chkAGC.Checked = False
            Check(radio.Printed("RX J4500"), "AGC off")
            Rcvr.chkNB.Checked = True
            Check(radio.Printed("RX J4601"), "noise blanker on")
            Rcvr.chkATT.Checked = True
            Check(radio.Printed("RX J4701"), "attenuator on")
            Rcvr.chkDSPOn.Checked = True
            Check(radio.Printed("RX J8101"), "DSP on")
            Rcvr.chkDSPNotch.Checked = True
            Check(radio.Printed("RX J8301"), "auto notch on")
        Finally
            Finish()
        End Try
    End Sub

    Private Sub Bluetooth()
        Try
            Dim port As Integer = FreePort()
            Dim tty As String = Path.Combine(Path.GetTempPath(), "ttyBT" & port)
            radio = New StandIn("PCR1000", CStr(port))
            Check(radio.Printed("listening"), "the radio stand-in did not start")
            ' Closing the port ends socat's serial line, as unplugging a cable would: each save
            ' gets a new one.
            Dim plugIn As Action = Sub()
                                       If serialLine IsNot Nothing Then serialLine.Stop()
                                       ' The old link is deleted, so the wait below can succeed
                                       ' only on the new socat's path.
                                       File.Delete(tty)
                                       serialLine = New StandIn("socat", "pty,link=" & tty & ",raw,echo=0 tcp:127.0.0.1:" & port)
                                       Check(WaitFor(Function() File.Exists(tty)), "socat made no serial line")
                                   End Sub
            plugIn()
            ' COM5 is mapped to the socat line.
            Environment.SetEnvironmentVariable("SERIALNET_COM5", tty)
            StartProgram()
            Rcvr.mnuCom5.PerformClick()
            Rcvr.mnuBluetooth.PerformClick()
            Check(Rcvr.pnlBluetooth.Visible, "the Bluetooth panel did not open")
            ' Adapter type 1, with baud index 2, must send the name, a baud command for 38400 and
            ' a reset. The two OKs answer the dialogs Save raises, one of them the summary.
            Rcvr.cboBTType.SelectedIndex = 1
            Rcvr.txtBlueName.Text = "CTR1"
            Rcvr.cboBlueBaud.SelectedIndex = 2
            Answers.Enqueue("OK")
            Answers.Enqueue("OK")
            Rcvr.btnBlueSave.PerformClick()
            Check(radio.Printed("RX ATSN,CTR1"), "the name command")
            Check(radio.Printed("RX ATSW20,157,0,1,1"), "the 38400 baud command")
            Check(radio.Printed("RX ATURST"), "the reset command")
            Check(SawDialog("The unit will operate at 38400 baud"), "no summary")
            ' The reset ends the serial line, so a new one is plugged in before the next save.
            plugIn()
            Rcvr.mnuBluetooth.PerformClick()
            ' Type 2 is Roving Networks, and baud index 4 is 9600. The program also sets its own
            ' baud menu to match.
            Rcvr.cboBTType.SelectedIndex = 2
            Rcvr.cboBlueBaud.SelectedIndex = 4
            Answers.Enqueue("OK")
            Answers.Enqueue("OK")
            Rcvr.btnBlueSave.PerformClick()
            Check(radio.Printed("RX SU,96"), "the Roving Networks 9600 baud command")
            CheckEqual("Baud = 9600", Rcvr.mnuBaud.Text, "the baud menu")
            plugIn()
            ' Back to type 1 at 38400: going on-line must send the adapter's port rate before the
            ' radio's H1? query.
            Rcvr.cboBTType.SelectedIndex = 1
            radio.Clear()
            Rcvr.mnu38400.PerformClick()
            Rcvr.chkOnLine.Checked = True
            Check(radio.Printed("RX ATSW20,157,0,1,1", 15000), "the port rate was not set on the adapter: " & String.Join("|", radio.Lines()) & " notes " & Rcvr.lblNotes.Text & " bt " & Rcvr.cboBTType.SelectedIndex)
            Check(radio.Printed("RX H1?", 15000), "the radio was not initialised after the adapter")
        Finally
            Finish()
        End Try
    End Sub

    Private Sub DemoConnectionTime()
        Try
            OnLine("")
            ' Setting the on-line time to 5 minutes makes the demo limit fall due at once, without
            ' waiting 5 real minutes.
            SetField("tsOnLine", TimeSpan.FromMinutes(5))
            ' OK answers the demo message. No answers the power-off question that going off-line
            ' asks, as in HostModeOnLine.
            Answers.Enqueue("OK")
            Answers.Enqueue("No")
            Check(WaitFor(Function() Not Rcvr.chkOnLine.Checked), "still on-line after 5 minutes")
            Check(SawDialog("limited to 5 minutes of connection time"), "no demo message")
        Finally
            Finish()
        End Try
    End Sub

End Module
