' Handles the form's key pad entry, frequency text formatting, serial and host link menus, program
' shutdown and slider or step tuning. A menu handler puts the target name in txtKeyPadReturnType
' and opens the key pad, and btnOK_Click then sends the typed text to that target. Frequencies
' move as digit strings: FormatFreq builds the padded "MMMM.kkk.hhh" display form, and
' UnformatFreq strips it back to digits. Tuning paths end in ProcessFreqChange or TxFreq and drop
' a beacon scan through SetScanMode(False). Closing asks about unsaved files, saves settings and
' releases the ports before the form is disposed.
Imports System.IO
Imports System.Runtime.InteropServices
Imports SerialNET
Imports System.Math

Partial Public Class CTR : Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Chooses what to do with the key pad text by the target name in txtKeyPadReturnType,
    ''' case-insensitively. A name that matches no case does nothing, but the key pad is closed
    ''' either way, even after a rejected value.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim stEntry As String
        Dim TimeValue As SYSTEMTIME = New SYSTEMTIME
        Dim inpPos, inpRevPos As Integer
        Dim inpValue As Integer

        stEntry = txtFreqInput.Text
        Select Case UCase(txtKeyPadReturnType.Text)
            Case "TXTFREQ"
                FormatFreq(stEntry)
                txtFreqScroll.Text = stEntry
                txtFreqScroll.Visible = True
                chkBandSpread.Checked = False
                SelectBand(stEntry)
                TxFreq(stEntry)
                If btnCtrlScan.Text = "BECN" Then SetScanMode(False)
            Case "LISTRXFREQ" ' Receive Freq on List Page
                FormatFreq(stEntry)
                txtListRxFreq.Text = stEntry
            Case "LOGEDITFREQ" ' Receive Freq on Log Page
                FormatFreq(stEntry)
                txtLogEditFreq.Text = Trim(stEntry)
            Case "LOGEDITPWR" ' Power on Log Page
                If stEntry <> "" Then
                    txtLogEditPwr.Text = stEntry & " w"
                Else
                    txtLogEditPwr.Text = ""
                End If
            Case "LOGEDITRSTS" ' RSTs on Log Page
                txtLogEditRSTS.Text = stEntry
            Case "LOGEDITRSTR" ' RSTr on Log Page
                txtLogEditRSTR.Text = stEntry
            Case "TXTSCANSTART" ' Scan Start Freq
                FormatFreq(stEntry)
                txtScanStart.Text = stEntry
            Case "TXTSCANEND" ' Scan End Freq
                FormatFreq(stEntry)
                txtScanEnd.Text = stEntry
            Case "HOSTADRS" ' Enter Host Address
                stHostAdrs = stEntry
                mnuComPort.Text = "Host Adrs=" & stHostAdrs
                mnuBaud.Text = "Host Port=" & stHostPort
                mnuBaud.Enabled = True
                boComMode = True
            Case "HOSTPORT" ' Enter Host Port
                stHostPort = stEntry
                mnuComPort.Text = "Host Adrs=" & stHostAdrs
                mnuBaud.Text = "Host Port=" & stHostPort
                mnuBaud.Enabled = True
                boComMode = True
            Case "MNUSCANSPEED"
                ' Val gives 0 for non-numeric text, so such text fails the 100 to 32000 range
                ' check and shows the message.
                inpValue = Val(stEntry)
                If inpValue > 99 And inpValue < 32001 Then
                    mnuScanSpeed.Text = "Scan Speed=" & inpValue & " mS"
                    inScanSpeed = inpValue
                    If inScanning Then
                        ' The timers run at half the entered speed, e.g. 500 gives a 250 ms poll
                        ' and timeout interval. The timers change only while scanning, so a new
                        ' speed set while idle is only stored.
                        tmrPoll.Interval = inpValue \ 2
                        tmrTimeout.Interval = tmrPoll.Interval
                    End If
                Else
                    MsgBox("You must enter a scan speed between 100 and 32000 milliseconds." & vbCr & vbCr & _
                           "NOTE: Scan speeds below 400 mS may not work on all radios.", , "Invalid Scan Speed")
                End If
            Case "MNUSCANPAUSE"
                inpValue = Val(stEntry)
                If inpValue > 99 And inpValue < 32001 Then
                    inScanPause = inpValue
                    mnuScanPause.Text = "Scan Pause=" & inpValue & " mS"
                Else
                    MsgBox("You must enter pause value between 100 and 32000 milliseconds.", , "Scan Pause")
                End If
            Case "MNUPOLLSPEED"
                inpValue = Val(stEntry)
                If inpValue > 99 And inpValue < 32001 Then
                    mnuPollSpeed.Text = "Poll Speed=" & inpValue & " mS"
                    inPollSpeed = inpValue
                    tmrPoll.Interval = inpValue \ 2
                    tmrTimeout.Interval = tmrPoll.Interval
                Else
                    MsgBox("You must enter a poll speed between 100 and 32000 milliseconds." & vbCr & vbCr & _
                           "NOTE: Poll speeds below 400 mS may not work on all radios.", , "Invalid Poll Speed")
                End If
            Case "SETTIME"
                Try
                    ' Accepts "H:MM" or "H:MM:SS" and keeps the date from GetSystemTime. For
                    ' "14:30", both colons are at 3 and 3+2 equals the length 5, so the minute is
                    ' "30" and the second is 0. For "14:30:15", the second colon is at 6 = 3+3 and
                    ' 6+2 = 8 is the length, so the second is "15". "14:5" fails both tests.
                    inpPos = InStr(stEntry, ":")
                    inpRevPos = InStrRev(stEntry, ":")
                    GetSystemTime(TimeValue)
                    If inpPos > 1 Then
                        TimeValue.wHour = Convert.ToUInt16(Mid(stEntry, 1, inpPos - 1))
                        If inpRevPos = inpPos + 3 Or (inpPos = inpRevPos And inpPos + 2 = stEntry.Length) Then
                            TimeValue.wMinute = Convert.ToUInt16(Mid(stEntry, inpPos + 1, 2))
                        Else
                            GoTo InLineProblem
                        End If
                        If inpPos <> inpRevPos And inpRevPos + 2 = stEntry.Length Then
                            TimeValue.wSecond = Convert.ToUInt16(Mid(stEntry, inpRevPos + 1, 2))
                        Else
                            TimeValue.wSecond = Convert.ToUInt16(0)
                        End If
                        SetSystemTime(TimeValue)
                    Else
                        GoTo InLineProblem
                    End If
                Catch
                    ' Conversion errors, e.g. a non-numeric hour, join the format failures at the
                    ' single message below.
                    GoTo InLineProblem
                End Try
                ' Leaves the Select on success so the InLineProblem message only runs after a
                ' GoTo.
                Exit Select
InLineProblem:
                MsgBox("Unable to set the time to " & stEntry, , "Time Error")
            Case "MNUSMTRSET" ' Set Meter Threshold
                inpValue = Val(stEntry)
                ' A valid threshold updates the scan-on-signal menu label only for modes 4, 5 and
                ' 6. Other modes keep their label and only store the value.
                If inpValue < 1 Or inpValue > 255 Then
                    MsgBox("You must enter an S-Meter value between 1 and 255. Actual S-Meter range depends on the radio type.", , "Invalid S-Meter Threshold")
                Else
                    inSMtrThreshold = inpValue
                    mnuSMtrSet.Text = "S-Mtr>=" & inSMtrThreshold
                    Select Case inScanOnSignal
                        Case 4
                            mnuSMtr.Text = "Pause on S-Mtr>=" & inSMtrThreshold
                            Call SetScanNote(mnuSMtr.Text)
                        Case 5
                            mnuSMtr.Text = "Hold on S-Mtr>=" & inSMtrThreshold
                            Call SetScanNote(mnuSMtr.Text)
                        Case 6
                            mnuSMtr.Text = "Stop on S-Mtr>=" & inSMtrThreshold
                            Call SetScanNote(mnuSMtr.Text)
                    End Select
                End If
            Case "LOGEDITSTX"
                txtLogEditSTX.Text = stEntry
            Case "LOGEDITSRX"
                txtLogEditSRX.Text = stEntry
            Case "1-1", "2-1", "3-1", "4-1", "5-1", "6-1", "7-1", "8-1", "9-1", _
                 "10-1", "11-1", "12-1", "1-2", "2-2", "3-2", "4-2", "5-2", "6-2", _
                 "7-2", "8-2", "9-2", "10-2", "11-2", "12-2"
                ' The number before the dash picks one of 12 bar buttons, stored zero-based, so
                ' "10-2" writes index 9. Only "-1" names also tune the radio. "-2" names store the
                ' frequency, the current mode and the tone without tuning.
                FormatFreq(stEntry)
                If InStr(txtKeyPadReturnType.Text, "-1") > 0 Then
                    txtFreqScroll.Text = stEntry
                    txtFreqScroll.Visible = True
                    chkBandSpread.Checked = False
                    SelectBand(stEntry)
                    TxFreq(stEntry)
                    If btnCtrlScan.Text = "BECN" Then SetScanMode(False)
                End If
                btnBarFreq(Convert.ToInt32(Mid(txtKeyPadReturnType.Text, 1, InStr(txtKeyPadReturnType.Text, "-") - 1)) - 1) = stEntry
                btnBarMode(Convert.ToInt32(Mid(txtKeyPadReturnType.Text, 1, InStr(txtKeyPadReturnType.Text, "-") - 1)) - 1) = cboMode.Text
                ' Stores a single space when no tone is shown or the first tone entry is selected.
                If cboTone.Visible And cboTone.SelectedIndex > 0 Then
                    btnBarTone(Convert.ToInt32(Mid(txtKeyPadReturnType.Text, 1, InStr(txtKeyPadReturnType.Text, "-") - 1)) - 1) = cboTone.Text
                Else
                    btnBarTone(Convert.ToInt32(Mid(txtKeyPadReturnType.Text, 1, InStr(txtKeyPadReturnType.Text, "-") - 1)) - 1) = " "
                End If
        End Select
        DisableKeyPad()
        inpPanel.Enabled = False
    End Sub

    ''' <summary>
    ''' Keeps only the digits 0 to 9 in order, e.g. "  14.250.000" becomes "14250000". With no
    ''' digits the result is Nothing, not "".
    ''' </summary>
    Private Sub UnformatFreq(ByRef freq As String)
        Dim stChr As String
        Dim temp As String
        Dim i As Integer

        For i = 1 To freq.Length
            stChr = Mid(freq, i, 1)
            Select Case stChr
                Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9"
                    temp = temp & Mid(freq, i, 1)
            End Select
        Next
        freq = temp

    End Sub

    ''' <summary>
    ''' Puts a frequency in the 12-character display form, e.g. "  14.250.000". Digits alone are Hz
    ''' from 7 digits up ("14250000") and MHz below that ("146"); with a point or comma the text is
    ''' MHz ("146.520", "146,52"), and a second point ends the kHz ("14.025.0" is 14.025.000).
    ''' </summary>
    Private Sub FormatFreq(ByRef freq As String)
        Dim stMHz, stKHz As String
        Dim inDot As Integer

        stMHz = Trim(freq).Replace(",", ".")
        stKHz = ""
        inDot = InStr(stMHz, ".")
        If inDot > 0 Then
            stKHz = Mid(stMHz, inDot + 1)
            stMHz = Mid(stMHz, 1, inDot - 1)
            inDot = InStr(stKHz, ".")
            ' Digits before a second point are left-padded to three kHz digits, so "14.25.5" gives
            ' kHz "025" plus "5" and shows "  14.025.500".
            If inDot > 0 Then stKHz = Mid(stKHz, 1, inDot - 1).PadLeft(3, "0"c) & Mid(stKHz, inDot + 1)
        ElseIf stMHz.Length >= 7 Then
            stKHz = Mid(stMHz, stMHz.Length - 5)
            stMHz = Mid(stMHz, 1, stMHz.Length - 6)
        End If
        ' Only digits count, so a stray character cannot stop the display.
        UnformatFreq(stMHz)
        UnformatFreq(stKHz)
        ' Pads or cuts the fraction to exactly six digits, three for kHz and three for Hz. Any
        ' digits past the sixth are dropped.
        stKHz = Mid(stKHz & "000000", 1, 6)
        ' Appending "" turns a Nothing left by UnformatFreq into an empty string, and Val of that
        ' is 0. So ".5" shows as "   0.500.000".
        freq = Convert.ToString(CLng(Val(stMHz & ""))).PadLeft(4) & "." & Mid(stKHz, 1, 3) & "." & Mid(stKHz, 4, 3)
    End Sub

    ''' <summary>
    ''' Stops polling and runs a message loop until boTimeout is set. It re-enables the timeout
    ''' timer if it stops early, then polling resumes. The wait is skipped when no reply is expected
    ''' (inExpectedRx not above 0).
    ''' </summary>
    Public Sub Wait4Rx()
        If cboBand.ValueMember = "" And inExpectedRx > 0 Then
            tmrPoll.Enabled = False
            boTimeout = False
            tmrTimeout.Enabled = True
            Do
                Application.DoEvents()
                If Not tmrTimeout.Enabled And Not boTimeout Then tmrTimeout.Enabled = True
            Loop Until boTimeout
        End If
        EnableTmrPoll()
    End Sub

    ''' <summary>
    ''' CloseProgram disposes the form only after the save prompts pass. The IsDisposed check
    ''' therefore tells a completed shutdown from a cancelled one.
    ''' </summary>
    Private Sub frmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If chkOnLine.Checked Then
            MsgBox("You must go off-line before you can exit the program.", , "Comm On-Line")
            e.Cancel = True
        Else
            CloseProgram()
            ' A Cancel at a save prompt keeps the form open with its edits.
            e.Cancel = Not IsDisposed
            If Not e.Cancel Then Application.Exit()
        End If
    End Sub

    ''' <summary>
    ''' Runs the steps in order: unsaved-file prompts first, then settings, then ports. Each release
    ''' step has its own Try, so a failure in one still lets the rest run.
    ''' </summary>
    Private Sub CloseProgram()
        Dim fail As Boolean

        ChkFilesModified(fail)
        ' A Cancel keeps the program running with its edits.
        If fail Then Exit Sub
        SaveIniFile()
        Try
            SerialPort.Dispose()
        Catch
        End Try
        Try
            socDX.Close()
        Catch
        End Try
        Try
            Me.Dispose()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' A Cancel on the list prompt returns at once, so the log is not asked about. A file with no
    ''' name is offered under the user name plus " List" or " Log", and that name stays set.
    ''' </summary>
    Private Sub ChkFilesModified(ByRef fail As Boolean)
        Dim msgRtn As MsgBoxResult

        fail = False
        If boListModified Then
            If stListFileName = "" Then
                stListFileName = txtUser.Text & " List"
            End If
            msgRtn = MsgBox(stListFileName & " has been modified. Do you want to save it?", MsgBoxStyle.YesNoCancel, "Save List File")
            If msgRtn = MsgBoxResult.Cancel Then
                fail = True
                Exit Sub
            ElseIf msgRtn = MsgBoxResult.Yes Then
                SaveListFile()
            End If
        End If
        If boLogModified Then
            If stLogFileName = "" Then
                stLogFileName = txtUser.Text & " Log"
            End If
            msgRtn = MsgBox(stLogFileName & " has been modified. Do you want to save it?", MsgBoxStyle.YesNoCancel, "Save Log File")
            If msgRtn = MsgBoxResult.Cancel Then
                fail = True
            ElseIf msgRtn = MsgBoxResult.Yes Then
                SaveLogFile()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Picking a COM port leaves host mode (boComMode False). Baud selection is disabled when the
    ''' second-index entry of cboBTType is selected.
    ''' </summary>
    Public Sub SetMnuComCheck(ByVal newSel As Integer)
        With SerialPort
            .ComPort = newSel
        End With
        mnuComPort.Text = "Com Properties (COM" & newSel & ")"
        mnuBaud.Text = "Baud=" & SerialPort.BaudRate
        If cboBTType.SelectedIndex = 2 Then
            mnuBaud.Enabled = False
        Else
            mnuBaud.Enabled = True
        End If
        boComMode = False
    End Sub

    Private Sub mnuCom1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCom1.Click
        SetMnuComCheck(1)
    End Sub

    Private Sub mnuCom2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCom2.Click
        SetMnuComCheck(2)
    End Sub

    Private Sub mnuCom3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCom3.Click
        SetMnuComCheck(3)
    End Sub

    Private Sub mnuCom4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCom4.Click
        SetMnuComCheck(4)
    End Sub

    Private Sub mnuCom5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCom5.Click
        SetMnuComCheck(5)
    End Sub

    Private Sub mnuCom6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCom6.Click
        SetMnuComCheck(6)
    End Sub

    Private Sub mnuCom7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCom7.Click
        SetMnuComCheck(7)
    End Sub

    Private Sub mnuCom8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCom8.Click
        SetMnuComCheck(8)
    End Sub

    ''' <summary>
    ''' The host address and port are typed on the key pad; btnOK_Click takes them as host mode.
    ''' </summary>
    Private Sub mnuHostAdrs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHostAdrs.Click
        txtFreqInput.Text = stHostAdrs
        txtKeyPadReturnType.Text = "HOSTADRS"
        lblKeyPad.Text = "HOST ADDRESS"
        EnableKeyPad()
    End Sub

    Private Sub mnuHostPort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuHostPort.Click
        txtFreqInput.Text = stHostPort
        txtKeyPadReturnType.Text = "HOSTPORT"
        lblKeyPad.Text = "HOST PORT"
        EnableKeyPad()
    End Sub

    Private Sub mnu38400_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu38400.Click
        SetMnuBaudCheck(38400)
    End Sub

    Private Sub mnu19200_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu19200.Click
        SetMnuBaudCheck(19200)
    End Sub

    Private Sub mnu9600_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu9600.Click
        SetMnuBaudCheck(9600)
    End Sub

    Private Sub mnu4800_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu4800.Click
        SetMnuBaudCheck(4800)
    End Sub

    Private Sub mnu1200_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu1200.Click
        SetMnuBaudCheck(1200)
    End Sub

    ''' <summary>
    ''' Clears every baud check, then checks the one that matches. A rate not in the list leaves all
    ''' unchecked and the port rate unchanged, but the label still shows that rate.
    ''' </summary>
    Private Sub SetMnuBaudCheck(ByVal baudRate As Integer)
        mnu38400.Checked = False
        mnu19200.Checked = False
        mnu9600.Checked = False
        mnu4800.Checked = False
        mnu1200.Checked = False
        With SerialPort
            Select Case baudRate
                Case 38400
                    .BaudRate = 38400
                    mnu38400.Checked = True
                Case 19200
                    .BaudRate = 19200
                    mnu19200.Checked = True
                Case 9600
                    .BaudRate = 9600
                    mnu9600.Checked = True
                Case 4800
                    .BaudRate = 4800
                    mnu4800.Checked = True
                Case 1200
                    .BaudRate = 1200
                    mnu1200.Checked = True
            End Select
            mnuBaud.Text = "Baud = " & baudRate
        End With
    End Sub

    ''' <summary>
    ''' Sets the tuning frequency from the slider while on-line, with the same cboBand.ValueMember
    ''' condition as Wait4Rx. Any error quietly ends the handler.
    ''' </summary>
    Private Sub hscCoarse_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles hscCoarse.ValueChanged
        Dim BaseFreq As Double
        Dim newModFreq, temp, tbFreq As String
        Dim FreqChange As Double

        Try
            If cboBand.ValueMember = "" And chkOnLine.Checked = True Then
                ' Normal mode counts slider steps up from the band's low edge. Band-spread mode
                ' counts single hertz from the frequency in chkBandSpread's text, centered on the
                ' slider midpoint. For example, a maximum of 1000 and a value of 600 give +100 Hz.
                If chkBandSpread.Checked = False Then
                    BaseFreq = Convert.ToDouble(bandLow(cboBand.SelectedIndex))
                    ' An 8333 resolution uses 8333.3334 Hz per step. Three steps round 25000.0002
                    ' to 25000, where 3×8333 would give 24999.
                    If inSliderRes = 8333 Then
                        FreqChange = Math.Round(hscCoarse.Value * (inSliderRes + 0.3334))
                    Else
                        FreqChange = Math.Round(hscCoarse.Value * inSliderRes)
                    End If
                Else
                    temp = chkBandSpread.Text
                    UnformatFreq(temp)
                    BaseFreq = Convert.ToDouble(temp)
                    FreqChange = (hscCoarse.Value - (hscCoarse.Maximum \ 2))
                End If
                newModFreq = Convert.ToString(BaseFreq + FreqChange)
                ' Pads to at least seven digits, so a value below 1 MHz still has a full Hz
                ' string.
                newModFreq = newModFreq.PadLeft(7, "0"c)
                ' Only the band-plan check gets the formatted copy. ProcessFreqChange still gets
                ' the plain Hz digits.
                If inScanning Then
                    tbFreq = newModFreq
                    FormatFreq(tbFreq)
                    ChkBandPlan(tbFreq)
                End If
                ProcessFreqChange(newModFreq)
                If btnCtrlScan.Text = "BECN" Then SetScanMode(False)
            End If
        Catch
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Moves the shown frequency by hz, which may be negative. It reads from the scroll display
    ''' when that is visible and from txtFreq otherwise.
    ''' </summary>
    Private Sub ProcessFreqStep(ByVal hz As Long)
        Dim newFreq As String
        Dim temp As String
        Dim newFreqHz As String
        Dim start, tfreq, bandTop, newFreqValue As Long

        If txtFreqScroll.Visible = False Then
            ' Joins the three fields at positions 1-4, 6-8 and 10-12 of the display form. Trim
            ' drops the padding, so " 146.520.000" becomes "146520000".
            temp = Trim(Mid(txtFreq.Text, 1, 4)) & Trim(Mid(txtFreq.Text, 6, 3)) & Trim(Mid(txtFreq.Text, 10, 3))
        Else
            temp = Trim(Mid(txtFreqScroll.Text, 1, 4)) & Trim(Mid(txtFreqScroll.Text, 6, 3)) & Trim(Mid(txtFreqScroll.Text, 10, 3))
        End If
        tfreq = Convert.ToInt64(temp)
        newFreqValue = tfreq + hz
        ' Steps below 10 kHz or outside the band's low edge to low plus span are ignored, so the
        ' frequency stays put.
        If newFreqValue < 10000 Then Exit Sub
        start = Convert.ToInt64(bandLow(cboBand.SelectedIndex))
        bandTop = Convert.ToInt64(bandLow(cboBand.SelectedIndex)) + Convert.ToInt64(bandSpan(cboBand.SelectedIndex))
        If newFreqValue < start Or newFreqValue > bandTop Then Exit Sub
        newFreqHz = Convert.ToString(newFreqValue)
        ' Rebuilds the dotted form without padding, for 5 to 10 digits. For example, 12345 gives
        ' "0.012.345" and 14250100 gives "14.250.100".
        Select Case newFreqHz.Length
            Case 5
                newFreq = "0.0" & Mid(newFreqHz, 1, 2) & "." & Mid(newFreqHz, 3, 3)
            Case 6
                newFreq = "0." & Mid(newFreqHz, 1, 3) & "." & Mid(newFreqHz, 4, 3)
            Case 7
                newFreq = Mid(newFreqHz, 1, 1) & "." & Mid(newFreqHz, 2, 3) & "." & Mid(newFreqHz, 5, 3)
            Case 8
                newFreq = Mid(newFreqHz, 1, 2) & "." & Mid(newFreqHz, 3, 3) & "." & Mid(newFreqHz, 6, 3)
            Case 9
                newFreq = Mid(newFreqHz, 1, 3) & "." & Mid(newFreqHz, 4, 3) & "." & Mid(newFreqHz, 7, 3)
            Case 10
                newFreq = Mid(newFreqHz, 1, 4) & "." & Mid(newFreqHz, 5, 3) & "." & Mid(newFreqHz, 8, 3)
        End Select
        ProcessFreqChange(newFreq)
        If btnCtrlScan.Text = "BECN" Then SetScanMode(False)
    End Sub

End Class
