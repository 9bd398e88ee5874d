' Scanning in all ten types, the pause, hold and stop rules and the band scope, against the
' PCR1000 stand-in with signals on its command line.
Imports System.Reflection

Public Module ScanTests

    Public Sub Run()
        Harness.Run("band scan steps the band and wraps at its top", AddressOf BandScan)
        Harness.Run("range edit checks the range, and range scan runs start to end and round again", AddressOf RangeScan)
        Harness.Run("history scan tunes the history entries in turn", AddressOf HistoryScan)
        Harness.Run("list scan tunes every list entry in turn", AddressOf ListScan)
        Harness.Run("priority scan tunes only the '* ' entries", AddressOf PriorityScan)
        Harness.Run("DX scan waits for the cluster and tunes to a spot", AddressOf DXScan)
        Harness.Run("beacon scan off-line shows the beacon on air and keeps to the beacon bands", AddressOf BeaconScan)
        Harness.Run("band scope paints, scales, holds peaks, tunes on a tap and restarts on a new step", AddressOf Scope)
        Harness.Run("seek moves on until the scope shows a peak, then tunes to it and pauses", AddressOf Seek)
        Harness.Run("unsquelch: pause moves on after Scan Pause, hold stays, stop ends the scan", AddressOf UnsquelchRules)
        Harness.Run("S-meter: a signal under the threshold is passed, one at it pauses or stops", AddressOf SMeterRules)
        Harness.Run("scan speed sets the step rate; a speed out of range is refused", AddressOf ScanSpeed)
        Harness.Run("save scan activity keeps a pause or stop on a signal, not a stop by the user", AddressOf SaveScanActivity)
        Harness.Run("a frequency kept 5 seconds goes into the history once", AddressOf HistoryTimer)
    End Sub

    Private Radio As StandIn

    ''' <summary>Starts the radio stand-in with the signals and takes the program on-line to it in host mode.</summary>
    Private Sub OnLine(ByVal signals As String)
        Dim port As Integer = FreePort()
        Radio = New StandIn("PCR1000", port & " " & signals)
        Check(Radio.Printed("listening"), "the radio stand-in did not start")
        StartProgram()
        HostOnLine(Radio, port)
        ' Only the attenuator-off command is awaited, since these cases expect start-up to end on
        ' J4700.
        Check(Radio.Printed("RX J4700", 15000), "the radio was not initialised")
    End Sub

    Private Sub Done()
        StopProgram()
        If Radio IsNot Nothing Then Radio.Stop()
        Radio = Nothing
    End Sub

    Private Sub Tune(ByVal mhz As String)
        ' The Control tab is selected first, because the list and DX cases leave other tabs open.
        Rcvr.tabCtrl.SelectedIndex = 0
        Rcvr.txtFreq.Focus()
        Pump(50)
        KeyPad(mhz)
    End Sub

    ''' <summary>Picks a scan type and presses Scan, the radio's printed lines cleared first.</summary>
    Private Sub StartScan(ByVal type As Integer)
        Rcvr.cboScanType.SelectedIndex = type
        ' Cleared before the button is pressed, so Tunes shows only the scan's own tune commands.
        Radio.Clear()
        Rcvr.btnCtrlScan.PerformClick()
    End Sub

    ''' <summary>The frequencies (Hz) of the tune commands the radio got, in order.</summary>
    Private Function Tunes() As List(Of Long)
        ' Each tune line is "RX K0" followed by the frequency. Substring(5, 10) takes the ten
        ' digits after that prefix, so "RX K000140720050100" gives 14072005 and drops the mode and
        ' filter digits.
        Return Radio.Lines().Where(Function(l) l.StartsWith("RX K0")).Select(Function(l) CLng(l.Substring(5, 10))).ToList()
    End Function

    Private Function TunedTo(ByVal hz As Long, Optional ByVal ms As Integer = 5000) As Boolean
        ' Waits up to ms, 5 s by default, for a tune to hz anywhere among the lines so far.
        Return WaitFor(Function() Tunes().Contains(hz), ms)
    End Function

    Private Function Hz(ByVal shown As String) As Long
        ' Turns a shown frequency into hertz: "  14.071.000" becomes 14071000.
        Return CLng(shown.Replace(".", "").Trim())
    End Function

    Private Sub Choose(ByVal item As MenuItem, ByVal value As String)
        ' Opens a menu's entry and types the value on the key pad, as for Scan Pause, S-Mtr Set
        ' and Scan Speed.
        item.PerformClick()
        KeyPad(value)
    End Sub

    Private Sub BandScan()
        OnLine("")
        Try
            Tune("14.2")
            ' Index 15 is the 100 kHz step. From 14.200 the scan goes to 14.300, wraps to the
            ' band's bottom at 14.000, then goes to 14.100.
            Rcvr.cboSliderRes.SelectedIndex = 15
            StartScan(Rcvr.inScanBand)
            Check(TunedTo(14300000) AndAlso TunedTo(14000000) AndAlso TunedTo(14100000), "the scan did not step 100 kHz and wrap: " & String.Join(",", Tunes()))
            Dim t As List(Of Long) = Tunes()
            CheckEqual(14300000L, t(0), "first step")
            ' The tune after 14.300 must be the band's bottom, not 14.400.
            CheckEqual(14000000L, t(t.IndexOf(14300000) + 1), "the step after the band's top")
            CheckEqual("SCAN", Rcvr.btnCtrlScan.Text, "button while scanning")
            Rcvr.btnCtrlScan.PerformClick()
            ' G300 is what the radio gets when the scan stops. After it, 600 ms must pass with no
            ' further tune.
            Check(Radio.Printed("RX G300"), "stopping did not end the radio's reporting")
            CheckEqual("Scan", Rcvr.btnCtrlScan.Text, "button after stopping")
            Dim n As Integer = Tunes().Count
            Pump(600)
            CheckEqual(n, Tunes().Count, "tunes after the scan stopped")
        Finally
            Done()
        End Try
    End Sub

    Private Sub RangeScan()
        OnLine("")
        Try
            Tune("14.2")
            ' Picking Range Edit opens the panel and switches the combo to Range, which the next
            ' checks confirm.
            Rcvr.cboScanType.SelectedIndex = Rcvr.inScanRangeEdit
            Pump(50)
            Check(Rcvr.pnlScanRange.Visible, "Range Edit did not open the range panel")
            CheckEqual(Rcvr.inScanRange, Rcvr.cboScanType.SelectedIndex, "scan type after Range Edit")
            Rcvr.txtScanStart.Focus()
            Pump(50)
            KeyPad("14.3")
            Rcvr.txtScanEnd.Focus()
            Pump(50)
            KeyPad("14.3")
            Rcvr.btnScanRangeOK.PerformClick()
            ' A range whose end equals its start is refused with a message, and the panel stays
            ' open.
            Check(WaitFor(Function() SawDialog("Start-Stop Error")), "OK took an end equal to the start")
            Check(Rcvr.pnlScanRange.Visible, "the panel closed on a wrong range")
            Rcvr.btnScanRangeCancel.PerformClick()
            Check(Not Rcvr.pnlScanRange.Visible, "Cancel left the panel open")
            ' Cancel discards the typed 14.3 values and keeps the range from before, 88 to 108
            ' MHz.
            CheckEqual("88.000.000|108.000.000", Rcvr.txtScanStart.Text.Trim() & "|" & Rcvr.txtScanEnd.Text.Trim(), "range after Cancel")

            Rcvr.cboScanType.SelectedIndex = Rcvr.inScanRangeEdit
            Rcvr.txtScanStart.Focus()
            Pump(50)
            KeyPad("14.3")
            Rcvr.txtScanEnd.Focus()
            Pump(50)
            ' 14.300 to 14.303 in 1 kHz steps is four channels, so six tunes cover one full round
            ' and the first two of the next.
            KeyPad("14.303")
            Rcvr.btnScanRangeOK.PerformClick()
            Check(Not Rcvr.pnlScanRange.Visible, "OK left the panel open on a good range")
            StartScan(Rcvr.inScanRange)
            Check(WaitFor(Function() Tunes().Count >= 6), "the range scan stalled: " & String.Join(",", Tunes()))
            Dim t As List(Of Long) = Tunes()
            CheckEqual("14300000,14301000,14302000,14303000,14300000,14301000", String.Join(",", t.Take(6)), "range scan steps")
        Finally
            Done()
        End Try
    End Sub

    Private Sub HistoryScan()
        OnLine("")
        Try
            ' A short history time, so three entries gather quickly; the history timer has its own test.
            Rcvr.inMaxHistoryTimer = 200
            For Each f As String In New String() {"7.01", "10.1", "14.2"}
                Tune(f)
                Dim n As Integer = Rcvr.cboHistory.Items.Count
                ' n is taken afresh for each tune, so each wait needs exactly one more entry than
                ' before that tune.
                Check(WaitFor(Function() Rcvr.cboHistory.Items.Count > n), f & " did not go into the history")
            Next
            StartScan(Rcvr.inScanHistory)
            Check(WaitFor(Function() Tunes().Count >= 6), "the history scan stalled: " & String.Join(",", Tunes()))
            Dim t As List(Of Long) = Tunes()
            For i As Integer = 3 To 5
                ' The fourth to sixth tunes repeat the first three, so every round tunes the
                ' entries in the same order.
                CheckEqual(t(i - 3), t(i), "history entry tuned each round")
            Next
            ' Sorted, because only which entries are tuned is checked here, not their order.
            CheckEqual("7010000,10100000,14200000", String.Join(",", t.Take(3).OrderBy(Function(x) x)), "entries tuned")
        Finally
            Done()
        End Try
    End Sub

    ''' <summary>Saves the tuned frequency to the list with the Control tab's Save, as a priority entry or not.</summary>
    Private Sub SaveToList(ByVal mhz As String, ByVal name As String, ByVal priority As Boolean)
        Tune(mhz)
        Rcvr.btnCtrlSave.PerformClick()
        Pump(50)
        Rcvr.txtListName.Text = name
        ' Priority marks the entry with "* ", which is what the priority scan picks up.
        Rcvr.chkListPriority.Checked = priority
        Rcvr.btnListEditOk.PerformClick()
        Rcvr.tabCtrl.SelectedIndex = 0
        Pump(50)
    End Sub

    Private Sub ListScan()
        OnLine("")
        Try
            SaveToList("7.04", "A", True)
            SaveToList("14.25", "B", False)
            StartScan(Rcvr.inScanList)
            Check(WaitFor(Function() Tunes().Count >= 6), "the list scan stalled: " & String.Join(",", Tunes()))
            Dim t As List(Of Long) = Tunes()
            ' The list already holds WWV-5 at 5 MHz, so one round tunes three entries.
            CheckEqual("5000000,7040000,14250000", String.Join(",", t.Take(3).OrderBy(Function(x) x)), "entries tuned in a round")
            CheckEqual(String.Join(",", t.Take(3)), String.Join(",", t.Skip(3).Take(3)), "the second round")
        Finally
            Done()
        End Try
    End Sub

    Private Sub PriorityScan()
        OnLine("")
        Try
            SaveToList("7.04", "A", True)
            SaveToList("14.25", "C", True)
            StartScan(Rcvr.inScanListPriority)
            Check(WaitFor(Function() Tunes().Count >= 6), "the priority scan stalled: " & String.Join(",", Tunes()))
            Dim t As List(Of Long) = Tunes()
            ' Distinct values sorted from high to low must be just the two starred entries.
            CheckEqual("14250000,7040000", String.Join(",", t.Distinct().OrderBy(Function(x) -x)), "entries tuned (WWV-5 has no '*')")
            ' The first two tunes must differ, so the scan moves between entries rather than
            ' staying on one.
            Check(t(0) <> t(1), "the scan did not alternate: " & String.Join(",", t))
        Finally
            Done()
        End Try
    End Sub

    Private Sub DXScan()
        Dim port As Integer = FreePort()
        Dim cluster As New StandIn("DXCluster", CStr(port))
        Try
            Check(cluster.Printed("listening"), "the cluster stand-in did not start")
            OnLine("")
            Tune("7.0")
            Rcvr.tabCtrl.SelectedIndex = 4
            Rcvr.chkDX20.Checked = True
            Rcvr.cboDXClstrAdrs.Items.Add("127.0.0.1:" & port)
            Rcvr.cboDXClstrAdrs.SelectedIndex = Rcvr.cboDXClstrAdrs.Items.Count - 1
            Rcvr.btnDXClstrConn.PerformClick()
            ' The cluster's login prompt appearing in the DX list shows the connection is up
            ' before the call is sent.
            Check(WaitFor(Function() Rcvr.lstLog.Items.Cast(Of Object)().Any(Function(o) CStr(o).Contains("login"))), "no login prompt from the cluster")
            Rcvr.txtDXClstrTxData.Text = "K1ABC"
            Rcvr.btnDXClstrTx.PerformClick()
            Check(cluster.Printed("(login): K1ABC"), "the call did not reach the cluster")

            Rcvr.tabCtrl.SelectedIndex = 0
            StartScan(Rcvr.inScanDXClstr)
            ' Until a spot comes, the DX scan waits, and the button and note say so.
            CheckEqual("DX", Rcvr.btnCtrlScan.Text, "button while waiting for spots")
            CheckEqual("Waiting for DX Cluster", Rcvr.lblNotes.Text, "note while waiting")
            Rcvr.tabCtrl.SelectedIndex = 4
            Rcvr.txtDXClstrTxData.Text = "DX 14025.0 K9XYZ loud"
            Rcvr.btnDXClstrTx.PerformClick()
            Check(TunedTo(14025000), "the spot did not tune the radio: " & String.Join("|", Radio.Lines()))
            CheckEqual("DX: K9XYZ", Rcvr.lblName.Text, "name shown")
        Finally
            ' Disconnect, as a user does before leaving; CloseProgram leaves the cluster timer running.
            Rcvr.tabCtrl.SelectedIndex = 4
            If Rcvr.btnDXClstrConn.Text = "Disconnect" Then Rcvr.btnDXClstrConn.PerformClick()
            Done()
            cluster.Stop()
        End Try
    End Sub

    ''' <summary>
    ''' The 18 beacon calls in the order they send on 14.100 MHz; BeaconAt counts into this order.
    ''' </summary>
    Private ReadOnly Beacons() As String = {"4U1UN", "VE8AT", "W6WX", "KH6WO", "ZL6B", "VK6RBP", "JA2IGY", "RR9O", "VR2B", "4S7B", "ZS6DN", "5Z4B", "4X6TU", "OH2B", "CS3B", "LU4AA", "OA4B", "YV4B"}

    ''' <summary>The NCDXF beacon on the band (0 = 14.100 ... 4 = 28.200) at that time: each sends
    ''' 10 s on 14.100, then moves up a band; the 18 take 3 minutes.</summary>
    Private Function BeaconAt(ByVal utc As Date, ByVal band As Integer) As String
        ' There are six 10-second slots per minute, so 18 slots in 3 minutes. Each band higher
        ' shifts back one place, and adding 18 keeps the index from going negative. At mm:ss 01:25
        ' the slot is 6*1+2 = 8, giving VR2B on band 0 and ZL6B on band 4. At 00:05 on band 4 it
        ' is (0-4+18) mod 18 = 14, CS3B.
        Return Beacons((6 * (utc.Minute Mod 3) + utc.Second \ 10 - band + 18) Mod 18)
    End Function

    Private Function ShowsBeacon(ByVal band As Integer) As Boolean
        Return WaitFor(Function()
                           Dim shown As String = Rcvr.lblName.Text.Split(" "c)(0)
                           ' The second before is accepted too, since the shown name can lag just
                           ' after a slot change.
                           Return shown = BeaconAt(Date.UtcNow, band) Or shown = BeaconAt(Date.UtcNow.AddSeconds(-1), band)
                       End Function, 2000)
    End Function

    Private Sub BeaconScan()
        StartProgram()
        Rcvr.cboScanType.SelectedIndex = Rcvr.inScanBeacon
        Rcvr.btnCtrlScan.PerformClick()
        CheckEqual("BECN", Rcvr.btnCtrlScan.Text, "button in beacon mode")
        ' From the default band, which lies below the beacon bands, beacon mode goes to 28.200 in
        ' CW, which is band 4.
        CheckEqual("28.200.000|CW", Rcvr.txtFreq.Text.Trim() & "|" & Rcvr.cboMode.Text, "beacon band from a band below them")
        Check(ShowsBeacon(4), "shows " & Rcvr.lblName.Text & " at " & Date.UtcNow.ToString("mm:ss"))
        Check(Rcvr.lblNotes.Text.StartsWith("NCDXF/IARU BEACON "), "note " & Rcvr.lblNotes.Text)
        ' Cleared so the next check proves the name is written again, not left over from before.
        Rcvr.lblName.Text = ""
        Check(ShowsBeacon(4), "the beacon shown is not kept up to date")

        ' In beacon mode the band combo moves only among beacon frequencies. Index 10 gives
        ' 18.110, index 14 (past 10 m) wraps to 14.100, and index 8 (below 20 m) wraps to 28.200.
        Rcvr.cboBand.SelectedIndex = 10
        CheckEqual("18.110.000", Rcvr.txtFreq.Text.Trim(), "beacon frequency on 17 m")
        Check(ShowsBeacon(1), "17 m shows " & Rcvr.lblName.Text)
        Rcvr.cboBand.SelectedIndex = 14
        CheckEqual("14.100.000", Rcvr.txtFreq.Text.Trim(), "up past 10 m")
        Check(ShowsBeacon(0), "20 m shows " & Rcvr.lblName.Text)
        Rcvr.cboBand.SelectedIndex = 8
        CheckEqual("28.200.000", Rcvr.txtFreq.Text.Trim(), "down past 20 m")

        Rcvr.btnCtrlScan.PerformClick()
        CheckEqual("Scan", Rcvr.btnCtrlScan.Text, "button after stopping")
        Rcvr.lblName.Text = ""
        Pump(500)
        ' After stopping, nothing rewrites the name during 500 ms.
        CheckEqual("", Rcvr.lblName.Text, "name after stopping")
    End Sub

    ''' <summary>The height of the scope's trace in the picture's column x.</summary>
    Private Function Trace(ByVal x As Integer) As Integer
        Dim pic As PictureBox = Rcvr.picScope
        Using bmp As New Drawing.Bitmap(pic.Width, pic.Height)
            ' The control is drawn into a bitmap so its pixels can be read.
            pic.DrawToBitmap(bmp, New Drawing.Rectangle(0, 0, bmp.Width, bmp.Height))
            For y As Integer = 0 To bmp.Height - 1
                ' The column is read from the top down, and the first lime pixel is the top of the
                ' trace. In a picture 100 high, a hit at y=78 gives 22; no lime at all gives 0.
                If bmp.GetPixel(x, y).ToArgb() = Drawing.Color.Lime.ToArgb() Then Return bmp.Height - y
            Next
        End Using
        Return 0
    End Function

    Private Sub Scope()
        OnLine("146500000:3 146540000:12")
        Try
            Tune("146.5")
            ' Index 4 is the 5 kHz step, and the scope is asked for 256 steps of it.
            Rcvr.cboSliderRes.SelectedIndex = 4
            StartScan(Rcvr.inScanScope)
            Check(Radio.Printed("RX ME0000100012800000000005000"), "the scope was not turned on with 256 steps of 5 kHz")
            Check(Rcvr.pnlScope.Visible, "the scope is not shown")
            CheckEqual("SCOPE", Rcvr.btnCtrlScan.Text, "button")
            ' The middle bin 128 holds the S3 carrier (level 3*16+8 = 56), bin 136 the S9+30 one (200).
            Check(WaitFor(Function() CInt(Rcvr.arPCRScope(136)) = 200 And CInt(Rcvr.arPCRScope(128)) = 56), "no sweep")
            Dim w As Integer = Rcvr.picScope.Width, h As Integer = Rcvr.picScope.Height
            ' Bin 136 is 8 bins above the middle, and 8 × 5 kHz puts it at the 146.540 carrier.
            ' Its column is its share of the picture's width.
            Dim x As Integer = (136 * w) \ 256
            ' At full range a level L is drawn L*h\256 high, so the S3 carrier is 56*h\256 and the
            ' strong one 200*h\256.
            CheckEqual((56 * h) \ 256 & " " & (200 * h) \ 256, Trace(w \ 2) & " " & Trace(x), "traces at full range")
            Rcvr.vscScopeSens.Value = 7
            ' Sensitivity 7 doubles the gain. 56 becomes 56*h\128, while 200 would pass the top,
            ' so it shows at the full height h.
            CheckEqual((56 * h) \ 128 & " " & h, Trace(w \ 2) & " " & Trace(x), "traces at twice the gain")

            ' A copy taken before Hold, to compare against later.
            Dim before() As Object = Rcvr.arPCRScope.ToArray()
            Rcvr.btnScopeHold.PerformClick()
            CheckEqual("^", Rcvr.btnScopeHold.Text, "hold button")
            Pump(1000)
            Dim held() As Object = Rcvr.arPCRScope.ToArray()
            ' While peaks are held, every bin stays at or above its value from before Hold.
            Check(Enumerable.Range(0, 256).All(Function(i) CInt(held(i)) >= CInt(before(i))), "a bin fell while peaks are held")
            Rcvr.btnScopeHold.PerformClick()
            CheckEqual("-", Rcvr.btnScopeHold.Text, "live button")
            Check(WaitFor(Function() Enumerable.Range(0, 256).Any(Function(i) CInt(Rcvr.arPCRScope(i)) < CInt(held(i)))), "no bin fell in live mode")

            ' A second with the program busy leaves more in the socket than one read takes.
            Threading.Thread.Sleep(1000)
            ' Zeroing the bin and waiting for 200 to return shows that sweeps are still being read
            ' after the pause.
            Rcvr.arPCRScope(136) = 0
            Check(WaitFor(Function() CInt(Rcvr.arPCRScope(136)) = 200), "the sweeps stopped after the program was busy")

            Radio.Clear()
            Dim pic As PictureBox = Rcvr.picScope
            ' OnClick is protected, so it is called through reflection, with a click in the
            ' carrier's column.
            GetType(Control).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(pic, New Object() {New MouseEventArgs(MouseButtons.Left, 1, x, 40, 0)})
            ' The tolerance is one bin's width, 5 kHz.
            Check(WaitFor(Function() Tunes().Any(Function(f) Math.Abs(f - 146540000) <= 5000)), "a tap on the carrier did not tune near 146.540: " & String.Join(",", Tunes()))

            Radio.Clear()
            ' Index 2, the 1 kHz step, must restart the scope with a new sweep command.
            Rcvr.cboSliderRes.SelectedIndex = 2
            Check(Radio.Printed("RX ME0000100002560000000001000"), "a new step did not restart the scope")
            CheckEqual("SCOPE", Rcvr.btnCtrlScan.Text, "button after the new step")
        Finally
            Done()
        End Try
    End Sub

    Private Sub Seek()
        OnLine("146700000:9")
        Try
            Tune("146.0")
            ' Steps of 1 kHz from 146.0 towards the S9 carrier at 146.7.
            Rcvr.cboSliderRes.SelectedIndex = 2
            StartScan(Rcvr.inScanSeek)
            Check(Radio.Printed("RX ME00001"), "the scope was not turned on")
            ' inScanning above zero marks the pause; 15 s allows for the many steps.
            Check(WaitFor(Function() Rcvr.inScanning > 0, 15000), "the seek did not stop on the carrier: " & String.Join(",", Tunes()))
            Dim f As Long = Hz(Rcvr.txtFreq.Text)
            Check(Math.Abs(f - 146700000) <= 7500, "paused at " & f & ", beside the carrier")
            Check(WaitFor(Function() Tunes().LastOrDefault() = f), "the radio is not on " & f)
            ' Every tune before the last was below the carrier, so the seek did not pass it and
            ' come back.
            Check(Tunes().Take(Tunes().Count - 1).All(Function(t) t < 146700000), "it passed the carrier: " & String.Join(",", Tunes()))
        Finally
            Done()
        End Try
    End Sub

    ''' <summary>Band scan from 14.200 in 1 kHz steps towards a carrier at 14.207.</summary>
    Private Sub ScanToCarrier()
        Tune("14.2")
        Rcvr.cboSliderRes.SelectedIndex = 2
        ' A report from the last frequency must not stop the new scan at once.
        Check(WaitFor(Function() Rcvr.prgSMtr.Value = 0), "the S-meter did not settle off the signals")
        StartScan(Rcvr.inScanBand)
    End Sub

    ''' <summary>Pumps until the radio is tuned to hz; the frequencies shown while the scan paused.</summary>
    Private Function PausesUntil(ByVal hz As Long) As List(Of String)
        Dim shown As New List(Of String)
        Check(WaitFor(Function()
                          ' Each frequency shown while the scan is paused is kept once.
                          If Rcvr.inScanning > 0 And Not shown.Contains(Rcvr.txtFreq.Text) Then shown.Add(Rcvr.txtFreq.Text)
                          Return Tunes().Contains(hz)
                      End Function, 8000), "the scan did not reach " & hz & ": " & String.Join(",", Tunes()))
        Return shown
    End Function

    Private Sub UnsquelchRules()
        OnLine("14207000:9")
        Try
            ' A 600 ms pause, so the scan moves on again quickly.
            Choose(Rcvr.mnuScanPause, "600")
            Rcvr.mnuUnSqPause.PerformClick()
            ScanToCarrier()
            Check(WaitFor(Function() Rcvr.inScanning > 0), "no pause on the carrier")
            Dim f As Long = Hz(Rcvr.txtFreq.Text)
            ' With 1 kHz steps, a pause within 1.4 kHz can only be at 14.206, 14.207 or 14.208.
            Check(Math.Abs(f - 14207000) <= 1400, "paused at " & f)
            ' The carrier is heard 1.4 kHz either side; the channel after it must not pause.
            Dim p As List(Of String) = PausesUntil(14210000)
            ' Every paused channel on the way to 14.210 must be one of those three.
            Check(p.All(Function(s) Math.Abs(Hz(s) - 14207000) <= 1400), "paused off the carrier: " & String.Join("|", p))
            ' This scan is stopped before the rule is switched.
            Rcvr.btnCtrlScan.PerformClick()

            Rcvr.mnuUnSqHold.PerformClick()
            ScanToCarrier()
            Check(WaitFor(Function() Rcvr.inScanning > 0), "no hold on the carrier")
            ' Hold keeps the scan on the carrier, so after 1.5 s it is still paused there.
            Pump(1500)
            Check(Rcvr.inScanning > 0 And Math.Abs(Hz(Rcvr.txtFreq.Text) - 14207000) <= 1400, "the hold did not stay on the carrier: " & String.Join(",", Tunes()))
            Rcvr.btnCtrlScan.PerformClick()

            Rcvr.mnuUnSqStop.PerformClick()
            ScanToCarrier()
            Check(WaitFor(Function() Rcvr.btnCtrlScan.Text = "Scan"), "no stop on the carrier")
            CheckEqual(0, Rcvr.inScanning, "scanning after the stop")
            CheckEqual("Stop on Unsquelch", Rcvr.lblNotes.Text, "note")
            Check(Math.Abs(Hz(Rcvr.txtFreq.Text) - 14207000) <= 1400, "stopped at " & Rcvr.txtFreq.Text)
        Finally
            Done()
        End Try
    End Sub

    Private Sub SMeterRules()
        OnLine("14203000:5 14207000:6")
        Try
            ' With the threshold at S6, the S5 carrier at 14.203 is passed and the S6 one at
            ' 14.207 pauses.
            Choose(Rcvr.mnuSMtrSet, "6")
            Rcvr.mnuSMtrPause.PerformClick()
            ScanToCarrier()
            Check(WaitFor(Function() Rcvr.inScanning > 0), "no pause at the threshold")
            Check(Math.Abs(Hz(Rcvr.txtFreq.Text) - 14207000) <= 1400, "paused at " & Rcvr.txtFreq.Text & " (S5 is under the threshold)")
            ' Stopped while the radio reports S6, the next scan from 14.200 must not stop on that report.
            Rcvr.btnCtrlScan.PerformClick()

            ' With the stop rule, the same carrier ends the scan instead of pausing it.
            Rcvr.mnuSMtrStop.PerformClick()
            ScanToCarrier()
            Check(WaitFor(Function() Rcvr.btnCtrlScan.Text = "Scan"), "no stop at the threshold")
            Check(Math.Abs(Hz(Rcvr.txtFreq.Text) - 14207000) <= 1400, "stopped at " & Rcvr.txtFreq.Text)
            ' The note names the threshold.
            CheckEqual("Stop on S-Mtr>=6", Rcvr.lblNotes.Text, "note")
        Finally
            Done()
        End Try
    End Sub

    Private Sub ScanSpeed()
        OnLine("")
        Try
            Choose(Rcvr.mnuScanSpeed, "50")
            ' 50 ms is refused, and the menu keeps its earlier 500 ms.
            Check(SawDialog("Invalid Scan Speed"), "a speed of 50 ms was taken")
            CheckEqual("Scan Speed=500 mS", Rcvr.mnuScanSpeed.Text, "menu after a refused speed")
            Tune("14.0")
            Choose(Rcvr.mnuScanSpeed, "4000")
            StartScan(Rcvr.inScanBand)
            Pump(1500)
            ' At 4000 ms, no more than one tune comes in 1.5 s.
            Check(Tunes().Count <= 1, "steps at 4000 ms: " & Tunes().Count)
            Choose(Rcvr.mnuScanSpeed, "200")
            Radio.Clear()
            Pump(1500)
            ' The new 200 ms speed applies to the scan already running, so 1.5 s must hold at
            ' least five tunes.
            Check(Tunes().Count >= 5, "steps at 200 ms: " & Tunes().Count)
        Finally
            Done()
        End Try
    End Sub

    Private Sub SaveScanActivity()
        OnLine("14207000:9 14250000:9 14280000:12")
        Try
            ' The program's list table, read through its private field. It starts with one row,
            ' WWV-5.
            Dim list As DataTable = CType(GetField("freqList"), DataTable)
            Rcvr.mnuSaveScanActivity.PerformClick()
            Check(Rcvr.mnuSaveScanActivity.Checked, "the menu is not checked")
            Rcvr.mnuUnSqStop.PerformClick()
            Tune("14.1")
            StartScan(Rcvr.inScanBand)
            Check(TunedTo(14102000), "no scan")
            Rcvr.btnCtrlScan.PerformClick()
            Pump(500)
            ' The user stops the scan at 14.102, before the carrier at 14.207, so no row is added.
            CheckEqual(1, list.Rows.Count, "list rows after a stop by the user")

            ' Pause on S-Mtr>=10 over an S9 and an S9+30 channel: only the strong one pauses and is kept.
            Choose(Rcvr.mnuScanPause, "600")
            ' S-Mtr 10 is above the S9 carriers, so only 14.280, at S9+30, pauses.
            Choose(Rcvr.mnuSMtrSet, "10")
            Rcvr.mnuSMtrPause.PerformClick()
            Tune("14.24")
            ' With this step, the scan from 14.240 lands on 14.250, 14.280 and 14.300.
            Rcvr.cboSliderRes.SelectedIndex = 8
            StartScan(Rcvr.inScanBand)
            CheckEqual("  14.280.000", String.Join("|", PausesUntil(14300000)), "channels paused")
            Rcvr.btnCtrlScan.PerformClick()
            ' Skip(1) passes over WWV-5; column 2 holds the shown frequency.
            CheckEqual("  14.280.000", String.Join("|", list.Rows.Cast(Of DataRow)().Skip(1).Select(Function(r) r(2))), "channels kept")

            Rcvr.mnuUnSqStop.PerformClick()
            ScanToCarrier()
            ' Stopping on the unsquelched carrier at 14.207 adds a third row.
            Check(WaitFor(Function() list.Rows.Count = 3), "the stop on the signal was not kept")
            Dim row As DataRow = list.Rows(2)
            CheckEqual(Rcvr.txtFreq.Text, CStr(row(2)), "frequency kept")
            ' Column 9 holds the note, which is "Scan - " followed by the date.
            Check(CStr(row(9)).StartsWith("Scan - " & Date.UtcNow.ToString("d")), "note " & CStr(row(9)))
        Finally
            Done()
        End Try
    End Sub

    Private Sub HistoryTimer()
        OnLine("")
        Try
            Tune("7.0")
            ' 7.0 is left after 500 ms, too soon to be kept in the history.
            Pump(500)
            Tune("14.2")
            Check(WaitFor(Function() Rcvr.cboHistory.Items.Count > 0, 15000), "nothing went into the history")
            Pump(1000)
            ' The extra second after the first entry shows that 14.200 is added only once, kept as
            ' its frequency and mode.
            CheckEqual("  14.200.000     USB", String.Join("|", Rcvr.cboHistory.Items.Cast(Of Object)()), "history")
        Finally
            Done()
        End Try
    End Sub

End Module
