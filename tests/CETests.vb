' Spoken frequencies, the UTC clock, the hardware buttons and the screen layouts: the jobs that end
' in the Windows CE stand-ins (coredll, Microsoft.WindowsCE.Forms).
Imports System.IO

Public Module CETests

    ''' <summary>Where the coredll stand-in writes each line it prints (COREDLL_LOG).</summary>
    Private ReadOnly LogPath As String = Path.Combine(Dir, "coredll.log")

    Public Sub Run()
        Environment.SetEnvironmentVariable("COREDLL_LOG", LogPath)
        Harness.Run("WELCOME at start, Announce Call on a beacon, and Play speak through PlaySound", AddressOf SpokenClips)
        Harness.Run("Auto Announce speaks a new frequency once, and a new mode at once", AddressOf AutoAnnounce)
        Harness.Run("Announce Call speaks a new DX spot's call once, a stroke as Stroke", AddressOf AnnounceDXCall)
        Harness.Run("Set UTC Time shows the UTC time and sets H:MM:SS through SetSystemTime", AddressOf SetUtcTime)
        Harness.Run("Set UTC Time takes H:MM as seconds 0 and refuses bad entries", AddressOf SetUtcTimeEntries)
        Harness.Run("hardware buttons: registered on-line, keys reach ButtonPressed, released off-line", AddressOf HardwareButtons)
        Harness.Run("hardware buttons: none unless enabled; Up/Down step the history by scan type", AddressOf HardwareButtonsByScanType)
        Harness.Run("SetDisplayMode lays out landscape at 320 wide and portrait at 240 x 320; landscape editors reach OK", AddressOf ScreenLayouts)
        Harness.Run("SetDisplayMode forces other sizes to portrait, and 320 wide to 240 high", AddressOf ScreenSizesForced)
    End Sub

    ''' <summary>The stand-in's lines since the log was cleared, those starting with the text.</summary>
    Private Function Calls(ByVal what As String) As List(Of String)
        ' A deleted log with nothing written since gives an empty list, so a check expecting no
        ' calls sees "" or a count of 0, not an exception.
        If Not File.Exists(LogPath) Then Return New List(Of String)
        Return File.ReadAllLines(LogPath).Where(Function(l) l.StartsWith(what)).ToList()
    End Function

    ''' <summary>The clips played, by name, e.g. "1 4 Point 2 5 Pause USB".</summary>
    Private Function Clips() As String
        ' Substring(10) drops "PlaySound " (10 characters); the first word left is the clip's
        ' path, so "PlaySound /w/Point.wav ..." gives "Point".
        Return String.Join(" ", Calls("PlaySound ").Select(Function(l) Path.GetFileNameWithoutExtension(l.Substring(10).Split(" "c)(0))))
    End Function

    ''' <summary>Goes on-line in host mode to the radio stand-in on the port; InitializeRadio ends
    ''' with its second J4700.</summary>
    Private Sub GoOnLine(ByVal radio As StandIn, ByVal port As Integer)
        HostOnLine(radio, port)
        ' Waits up to 15 s for two "RX J4700" lines from the radio; on failure the message carries
        ' the radio's lines, the On-line box and the notes label.
        Check(WaitFor(Function() radio.Lines().Where(Function(l) l.Contains("RX J4700")).Count() = 2, 15000), "the radio was not initialised: " & String.Join("|", radio.Lines()) & " on-line " & Rcvr.chkOnLine.Checked & ", " & Rcvr.lblNotes.Text)
    End Sub

    Private Sub SpokenClips()
        ' Cleared before start so that only the start-up clips are compared.
        File.Delete(LogPath)
        StartProgram()
        CheckEqual("WELCOME", Clips(), "clips at start")
        File.Delete(LogPath)
        Rcvr.mnuAnnounceCall.PerformClick()
        Rcvr.cboScanType.SelectedIndex = Rcvr.inScanBeacon
        Rcvr.btnCtrlScan.PerformClick()
        Dim beacon As String = Rcvr.lblName.Text.Split(" "c)(0)
        ' The beacon's call, the first word of its name, is expected spoken one character per
        ' clip, so "AB1" gives "A B 1".
        CheckEqual(String.Join(" ", beacon.Select(Function(c) c.ToString())), Clips(), "clips of the beacon " & Rcvr.lblName.Text)
        CheckEqual("BECN", Rcvr.btnCtrlScan.Text, "scan button")
        Rcvr.btnCtrlScan.PerformClick()
        File.Delete(LogPath)
        Rcvr.btnPlayWav.PerformClick()
        ' The clips read as the digits, "Point", a Pause and the mode name.
        CheckEqual("2 8 Point 2 Pause CW", Clips(), "clips of Play on the 10 m beacon " & Rcvr.txtFreqScroll.Text)
    End Sub

    Private Sub AutoAnnounce()
        Dim port As Integer = FreePort()
        Dim radio As New StandIn("PCR1000", port & " 14250000:9")
        Try
            Check(radio.Printed("listening"), "the radio stand-in did not start")
            StartProgram()
            Rcvr.mnuAutoAnnounce.PerformClick()
            GoOnLine(radio, port)
            Rcvr.txtFreq.Focus()
            KeyPad("14.25")
            File.Delete(LogPath)
            Check(WaitFor(Function() Clips().EndsWith("USB"), 15000), "the new frequency was not announced: " & Clips())
            ' After the first announcement, another second is pumped, so that a repeated
            ' announcement would show up in the exact comparison below.
            Pump(1000)
            CheckEqual("1 4 Point 2 5 Pause USB", Clips(), "clips of the new frequency, once")
            File.Delete(LogPath)
            Rcvr.chkUseCBOMode.Checked = True
            Rcvr.cboMode.SelectedIndex = 3
            ' The tune command is K0, the 10-digit frequency 0014250000, mode 03 for CW, then the
            ' filter; only this prefix is matched.
            Check(radio.Printed("RX K00014250000030", 3000), "CW was not sent")
            Check(WaitFor(Function() Clips().EndsWith("CW"), 2000), "the new mode was not announced: " & Clips())
            CheckEqual("1 4 Point 2 5 Pause CW", Clips(), "clips of the new mode")
        Finally
            StopProgram()
            radio.Stop()
        End Try
    End Sub

    Private Sub AnnounceDXCall()
        Dim port As Integer = FreePort()
        Dim cluster As New StandIn("DXCluster", CStr(port))
        Try
            Check(cluster.Printed("listening"), "the cluster stand-in did not start")
            StartProgram()
            Rcvr.mnuAnnounceCall.PerformClick()
            Rcvr.chkDX20.Checked = True
            Rcvr.tabCtrl.SelectedIndex = 4
            ' A queued answer for a dialog that the next menu item raises; here it is the
            ' cluster's address.
            Answers.Enqueue("127.0.0.1:" & port)
            Rcvr.mnuDXClstrAddAdrs.PerformClick()
            Rcvr.btnDXClstrConn.PerformClick()
            Check(WaitFor(Function() Rcvr.lstLog.Items.Cast(Of Object).Any(Function(i) CStr(i).Contains("login"))), "no login prompt")
            Rcvr.txtDXClstrTxData.Text = "k1abc"
            Rcvr.btnDXClstrTx.PerformClick()
            Check(cluster.Printed("(login): k1abc"), "the cluster did not get the login")
            ' Both spots name the same call, and only the first ("cq") is expected to be spoken;
            ' the second expects no clips, and the "/" is spoken as Stroke.
            For Each spot As String In New String() {"14025.0 W1AW/4 cq", "14026.0 W1AW/4 qsy"}
                File.Delete(LogPath)
                Rcvr.txtDXClstrTxData.Text = "DX " & spot
                Rcvr.btnDXClstrTx.PerformClick()
                ' The list shows the spot's first 7 characters, the frequency "14025.0", then two
                ' spaces and the call.
                Dim shown As String = spot.Substring(0, 7) & "  W1AW/4"
                Check(WaitFor(Function() Rcvr.lstLog.Items.Cast(Of Object).Any(Function(i) CStr(i).Contains(shown))), "no spot " & spot)
                CheckEqual(If(spot.EndsWith("cq"), "Pause W 1 A W Stroke 4 Pause", ""), Clips(), "clips of the spot " & spot)
            Next
        Finally
            ' Disconnects only while the cluster timer still runs, so a test that failed early
            ' does not try to close a connection it never made.
            If Rcvr.tmrSocDX.Enabled Then Rcvr.btnDXClstrConn.PerformClick()
            StopProgram()
            cluster.Stop()
        End Try
    End Sub

    ''' <summary>Sets the stand-in's clock back to the machine's UTC time through the key pad.</summary>
    Private Sub RestoreTime()
        If Rcvr Is Nothing OrElse Rcvr.IsDisposed Then Return
        Rcvr.mnuSetTime.PerformClick()
        ' Key pad entries use dots for the colons, so 1:02:03 is keyed as "1.02.03".
        KeyPad(DateTime.UtcNow.ToString("H.mm.ss"))
    End Sub

    Private Sub SetUtcTime()
        StartProgram()
        Try
            Rcvr.mnuSetTime.PerformClick()
            CheckEqual("SET UTC TIME", Rcvr.lblKeyPad.Text, "key pad title")
            Dim gap As Double = Math.Abs(DateTime.UtcNow.TimeOfDay.Subtract(TimeSpan.Parse(Rcvr.txtFreqInput.Text)).TotalSeconds)
            ' Allows 3 s of drift, or more than 86397 s when midnight falls between the two
            ' readings: a key pad reading of 23:59:59 against UTC 00:00:01 gives 86398.
            Check(gap < 3 Or gap > 86397, "the key pad shows " & Rcvr.txtFreqInput.Text & " at " & DateTime.UtcNow.ToString("T"))
            File.Delete(LogPath)
            KeyPad("1.23.45")
            CheckEqual("SetSystemTime " & DateTime.UtcNow.ToString("yyyy-MM-dd") & " 01:23:45 UTC", String.Join("|", Calls("SetSystemTime")), "the stand-in's line")
            Rcvr.mnuSetTime.PerformClick()
            ' The seconds may have moved on since they were set, so any 1:23:4 followed by one
            ' digit is accepted.
            Check(Rcvr.txtFreqInput.Text Like "1:23:4#", "the key pad shows " & Rcvr.txtFreqInput.Text & " after setting 1:23:45")
            Rcvr.btnEsc.PerformClick()
        Finally
            RestoreTime()
        End Try
    End Sub

    Private Sub SetUtcTimeEntries()
        StartProgram()
        Try
            File.Delete(LogPath)
            Rcvr.mnuSetTime.PerformClick()
            KeyPad("2.05")
            ' Single also checks that an H:MM entry made exactly one SetSystemTime call.
            Check(Calls("SetSystemTime").Single().EndsWith(" 02:05:00 UTC"), "H:MM set " & String.Join("|", Calls("SetSystemTime")))
            ' Entries with no separator, a one-digit minute or a negative hour; each must show the
            ' error, and the count check after the loop proves none of them reached SetSystemTime.
            For Each entry As String In New String() {"1234", "1.5", "-1.00"}
                Rcvr.mnuSetTime.PerformClick()
                KeyPad(entry)
                Check(SawDialog("Time Error: Unable to set the time to " & entry.Replace(".", ":")), "no error for " & entry)
            Next
            CheckEqual(1, Calls("SetSystemTime").Count, "SetSystemTime calls")
        Finally
            RestoreTime()
        End Try
    End Sub

    Private Sub HardwareButtons()
        Dim port As Integer = FreePort()
        Dim radio As New StandIn("PCR1000", port & " 14250000:9")
        Try
            Check(radio.Printed("listening"), "the radio stand-in did not start")
            StartProgram()
            Rcvr.mnuEnableHdwareBtns.PerformClick()
            File.Delete(LogPath)
            GoOnLine(radio, port)
            ' Nine hot keys go on-line with the program: 13 (Enter), 37-40 (the arrow keys) with
            ' no modifier, and 193-196 with modifier 8, each with its id equal to its key code.
            CheckEqual("RegisterHotKey id=13 vk=13 mod=0|RegisterHotKey id=37 vk=37 mod=0|RegisterHotKey id=38 vk=38 mod=0|" & _
                       "RegisterHotKey id=39 vk=39 mod=0|RegisterHotKey id=40 vk=40 mod=0|RegisterHotKey id=193 vk=193 mod=8|" & _
                       "RegisterHotKey id=194 vk=194 mod=8|RegisterHotKey id=195 vk=195 mod=8|RegisterHotKey id=196 vk=196 mod=8", _
                       String.Join("|", Calls("RegisterHotKey")), "hot keys registered")
            Dim coarse As Integer = Rcvr.hscCoarse.Value
            Press("Right")
            CheckEqual(coarse + Rcvr.hscCoarse.SmallChange, Rcvr.hscCoarse.Value, "coarse slider after Right")
            Press("Up")
            ' In Band scan, Up moves the coarse slider by LargeChange, and Right moves it by
            ' SmallChange; Down and Left undo both.
            CheckEqual(coarse + Rcvr.hscCoarse.SmallChange + Rcvr.hscCoarse.LargeChange, Rcvr.hscCoarse.Value, "coarse slider after Up in Band")
            Press("Down")
            Press("Left")
            CheckEqual(coarse, Rcvr.hscCoarse.Value, "coarse slider after Down and Left")
            Press("Return")
            ' -1 is Visual Basic's True, so the first Enter starts scanning and the second stops
            ' it.
            CheckEqual(-1, GetField("inScanning"), "scanning after Enter")
            Press("Return")
            CheckEqual(0, GetField("inScanning"), "scanning after a second Enter")
            File.Delete(LogPath)
            Answers.Enqueue("No")
            Rcvr.chkOnLine.Checked = False
            CheckEqual("UnregisterHotKey id=13|UnregisterHotKey id=37|UnregisterHotKey id=38|UnregisterHotKey id=39|UnregisterHotKey id=40|" & _
                       "UnregisterHotKey id=193|UnregisterHotKey id=194|UnregisterHotKey id=195|UnregisterHotKey id=196", _
                       String.Join("|", Calls("UnregisterHotKey")), "hot keys released off-line")
        Finally
            StopProgram()
            radio.Stop()
        End Try
    End Sub

    Private Sub HardwareButtonsByScanType()
        Dim port As Integer = FreePort()
        Dim radio As New StandIn("PCR1000", port & " 14250000:9")
        Try
            Check(radio.Printed("listening"), "the radio stand-in did not start")
            StartProgram()
            File.Delete(LogPath)
            GoOnLine(radio, port)
            ' Without Enable Hardware Buttons, going on-line registers nothing.
            CheckEqual(0, Calls("RegisterHotKey").Count, "hot keys registered without Enable Hardware Buttons")
            Answers.Enqueue("No")
            Rcvr.chkOnLine.Checked = False
            Rcvr.mnuEnableHdwareBtns.PerformClick()
            ' Two history entries: Down tunes the first (K0 + 0009500000), and Up then wraps
            ' around to the last (0006000000).
            Rcvr.cboHistory.Items.AddRange(New Object() {"   9.500.000     AM", "   6.000.000     AM"})
            GoOnLine(radio, port)
            Rcvr.cboScanType.SelectedIndex = Rcvr.inScanHistory
            Press("Down")
            Check(radio.Printed("RX K00009500000", 3000), "Down in History did not tune the first entry")
            Press("Up")
            Check(radio.Printed("RX K00006000000", 3000), "Up in History did not wrap to the last entry")
        Finally
            StopProgram()
            radio.Stop()
        End Try
    End Sub

    Private Sub ScreenLayouts()
        StartProgram()
        Rcvr.Size = New Drawing.Size(320, 240)
        ' The On-line box at x = 243 marks that the landscape layout has been applied; the checks
        ' after this rely on it.
        Check(WaitFor(Function() Rcvr.chkOnLine.Left = 243, 2000), "no landscape layout")
        CheckEqual(New Drawing.Rectangle(233, 52, 70, 57), Rcvr.lblNotes.Bounds, "landscape notes")
        CheckEqual(New Drawing.Point(230, Rcvr.btnCtrlLog.Top), Rcvr.btnLock.Location, "landscape Lock button")
        CheckEqual(New Drawing.Size(322, 142), Rcvr.grdList.Size, "landscape list grid")
        CheckEqual(New Drawing.Size(320, 184), Rcvr.pnlLev.Size, "landscape levels panel")
        CheckEqual(New Drawing.Size(320, 192), Rcvr.tabCtrl.Size, "landscape tabs")
        ' The Levels check boxes and the DTMF box are compared pairwise, and no two of them may
        ' overlap.
        Dim boxes As List(Of Control) = Rcvr.pnlLev.Controls.OfType(Of CheckBox)().Cast(Of Control)().Concat({Rcvr.txtDTMF}).ToList()
        For Each box As Control In boxes
            Check(Not boxes.Exists(Function(c) c IsNot box AndAlso c.Bounds.IntersectsWith(box.Bounds)), box.Text & " covers another Levels control")
        Next
        Rcvr.tabCtrl.SelectedIndex = 2
        Rcvr.mnuLogAdd.PerformClick()
        ' In landscape each editor must let its OK button be scrolled fully onto the tab page.
        CheckOnPage(Rcvr.pnlEditLog, Rcvr.btnLogEditOK)
        Rcvr.btnLogEditCancel.PerformClick()
        Rcvr.tabCtrl.SelectedIndex = 3
        Rcvr.mnuListAdd.PerformClick()
        CheckOnPage(Rcvr.pnlEditList, Rcvr.btnListEditOk)
        Rcvr.btnListEditCancel.PerformClick()
        Rcvr.Size = New Drawing.Size(240, 320)
        ' At 175 the On-line box marks the portrait layout, which the checks after this rely on.
        Check(WaitFor(Function() Rcvr.chkOnLine.Left = 175, 2000), "no portrait layout")
        CheckEqual(New Drawing.Rectangle(7, 216, 155, 24), Rcvr.lblNotes.Bounds, "portrait notes")
        CheckEqual(240 - Rcvr.btnCallLookupExit.Width, Rcvr.btnCallLookupExit.Left, "portrait look-up exit button")
        CheckEqual(New Drawing.Size(242, 222), Rcvr.grdList.Size, "portrait list grid")
        CheckEqual(New Drawing.Size(240, 272), Rcvr.tabCtrl.Size, "portrait tabs")
    End Sub

    ''' <summary>Scrolls the editor to its button, which must then lie whole on the editor's tab page.</summary>
    Private Sub CheckOnPage(ByVal editor As Panel, ByVal button As Button)
        Pump(200)
        editor.ScrollControlIntoView(button)
        Dim page As Control = editor.Parent
        ' Both rectangles are taken in screen coordinates, since the button and the page have
        ' different parents.
        Check(page.RectangleToScreen(page.ClientRectangle).Contains(button.RectangleToScreen(button.ClientRectangle)), button.Text & " is off its page at " & button.Top)
    End Sub

    Private Sub ScreenSizesForced()
        StartProgram()
        Rcvr.Size = New Drawing.Size(300, 280)
        ' A size that is neither layout falls back to portrait at 240 x 320.
        Check(WaitFor(Function() Rcvr.Size = New Drawing.Size(240, 320), 2000), "300 x 280 became " & Rcvr.Size.ToString())
        CheckEqual(175, Rcvr.chkOnLine.Left, "portrait On-line box")
        Rcvr.Size = New Drawing.Size(320, 300)
        ' A width of 320 keeps landscape, and the height is forced to 240.
        Check(WaitFor(Function() Rcvr.Size = New Drawing.Size(320, 240), 2000), "320 x 300 became " & Rcvr.Size.ToString())
        CheckEqual(243, Rcvr.chkOnLine.Left, "landscape On-line box")
    End Sub

End Module
