Partial Public Class CTR
    Inherits System.Windows.Forms.Form

    ' Kept between reads so a streamed record split across two reads survives; it is held here
    ' (stBuffer for the socket) until the next record start letter arrives.
    Private stPending As String = "", stBuffer As String = ""

    Private Sub SerialPort_OnRead(ByVal Data As String) Handles SerialPort.OnRead
        Dim bytData() As Byte, k As Integer
        Dim strData As String

        bytData = SerialNET.Port.StringToByteArray(Data)

        ' Bytes that arrive when no reply is expected and no stream is running are discarded.
        If (Data.Length > 0) And ((inExpectedRx > 0) Or boStreaming) Then

            Select Case cboRadio.SelectedIndex

                Case inYaesu
                    For k = 0 To bytData.Length - 1
                        ' Each Yaesu byte is stored as two hex digits, so the buffer holds twice
                        ' the number of bytes received.
                        strData = Hex(bytData(k))
                        If Len(strData) < 2 Then
                            strData = "0" & strData
                        End If
                        stRxBuff = stRxBuff & strData
                    Next k

                Case inKen, inIcom
                    If Not boStreaming Then
                        ''rem receiving a Ken response
                        For k = 0 To bytData.Length - 1
                            strData = CStr(Chr(bytData(k)))
                            ' The first two bytes must match the two StartTrigger characters.
                            ' Anything else is dropped, so noise before a frame is skipped. After
                            ' a wrong second byte the buffer stays at length 1 and the next byte
                            ' is tested again.
                            If stRxBuff.Length = 0 Then
                                '' first byte of message (needed for Ken) 
                                If strData = Mid(SerialPort.StartTrigger, 1, 1) Then
                                    stRxBuff = stRxBuff & strData
                                End If
                            ElseIf stRxBuff.Length = 1 Then
                                '' second byte of message (needed for Ken) 
                                If strData = Mid(SerialPort.StartTrigger, 2, 1) Then
                                    stRxBuff = stRxBuff & strData
                                End If
                            Else
                                stRxBuff = stRxBuff & strData
                                If strData = stEndTrigger Then
                                    ' A frame is accepted at the expected length or one byte
                                    ' short. An end byte at any other length discards the frame
                                    ' and framing starts over.
                                    If stRxBuff.Length = inExpectedRx Or stRxBuff.Length = inExpectedRx - 1 Then
                                        Exit For
                                    Else
                                        stRxBuff = ""
                                    End If
                                ElseIf strData = "?" And cboRadio.SelectedIndex = inKen Then
                                    ''rem we got a Ken error
                                    stRxBuff = ""
                                End If
                            End If
                        Next k
                    Else
                        ''rem receiving PC self-initiated data (PCR-1000)
                        ''rem The stream is separated into individual frequency/mode records
                        ''rem and each individual one is sent to DecodeRxData as its own thing
                        stRxBuff = stPending
                        stPending = ""

                        ''rem gathers individual records
                        For k = 0 To bytData.Length - 1
                            strData = CStr(Chr(bytData(k)))
                            Select Case strData
                                Case "G", "H", "I", "J", "M", "N"
                                    If stRxBuff.Length = 0 Then
                                        stRxBuff = strData
                                    Else
                                        ' A finished record gets CR LF and inExpectedRx is set to
                                        ' its length before decoding. Me.Invoke waits for
                                        ' DecodeRxData to finish, so the next line can reuse
                                        ' stRxBuff.
                                        stRxBuff = stRxBuff & vbCr & vbLf
                                        inExpectedRx = stRxBuff.Length
                                        Me.Invoke(New System.EventHandler(AddressOf DecodeRxData))
                                        stRxBuff = strData
                                    End If
                                    ' Cleared so the start letter, already placed in stRxBuff, is
                                    ' not appended a second time below.
                                    strData = ""
                                    stPending = ""
                            End Select
                            ' Bytes before the first start letter are dropped while the buffer is
                            ' empty.
                            If stRxBuff.Length > 0 Then
                                stRxBuff = stRxBuff & strData
                            End If
                        Next
                        ' The last record may still be incomplete, so it is parked in stPending
                        ' and decoded only when the next start letter shows it has ended. The GoTo
                        ' skips the length check below because finished streamed records were
                        ' already decoded in the loop.
                        stPending = stRxBuff
                        stRxBuff = ""
                        GoTo CheckRxType
                    End If

            End Select

            If ((stRxBuff.Length = inExpectedRx) Or (stRxBuff.Length = inExpectedRx - 1)) And inExpectedRx > 0 Then
                ' A buffer of the right length that does not end in the end trigger waits for more
                ' bytes.
                If (stEndTrigger <> "") And (Mid(stRxBuff, stRxBuff.Length, 1) <> stEndTrigger) Then
                    ''rem wait for full response
                    Exit Sub
                Else
                    ''rem Signal DecodeRxData to run
                    Me.Invoke(New System.EventHandler(AddressOf DecodeRxData))
                End If
            End If

CheckRxType:
            ' DecodeRxData1 always clears stRxType at its end, so this resets the receive state
            ' after every decode. In streaming mode boStreaming still lets later reads through
            ' even though inExpectedRx drops to 0.
            If stRxType = "" Then
                stRxBuff = ""
                inExpectedRx = 0
                boTimeout = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' EventHandler signature so Me.Invoke can run the decode on the form's thread, where the
    ''' controls live.
    ''' </summary>
    Private Sub DecodeRxData(ByVal sender As Object, ByVal e As System.EventArgs)
        DecodeRxData1()
    End Sub

    Private Sub DecodeRxData1()
        ''rem stRxBuff contains byte buffer
        ''rem parse it into discrete symbols and send it
        ''rem to variables that other subs can use

        Dim stData As String, stTemp As String
        Dim inIntan As Integer

        Dim inResult As Integer
        Dim j, m, n As Integer
        Dim lnPeakPos As Long
        Dim blStop As Boolean
        ' Works on a copy, since stRxBuff is cleared at the end.
        Dim stBuff As String = stRxBuff

        If stBuff.Length = 0 Then Exit Sub

        If cboRadio.SelectedIndex = inIcom Then
            ''rem Icom has a fixed address for each function
            Select Case cboModel.Text
                Case "PCR1000"
                    ''rem PCR-1000 model returns a text string
                    stTemp = UCase(Mid(stBuff, 1, 2))
                    Select Case stTemp
                        Case "I0" : stRxType = "SQUELCH"
                        Case "I1" : stRxType = "SMTR"
                        Case "I2" : stRxType = "CENTER"
                        Case "I3" : stRxType = "DTMF"
                        Case "NE" : stRxType = "SCOPE"
                    End Select
                Case Else
                    ''rem Other models return 0xNN while
                    ''rem the PCR-1000 returns the string
                    Select Case Asc(Mid(stBuff, 5, 1))
                        Case 3, 4, 5, 6
                            ''rem Frequency report (F5, F3, E3, E8)
                            stRxType = "FREQ"
                        Case 21
                            ''rem Level report (S, RF or SQ)
                            If Asc(Mid(stBuff, 6, 1)) = 1 Then
                                stRxType = "SQUELCH"
                            Else
                                stRxType = "SMTR"
                            End If
                        Case 25
                            ''rem Model report
                            stRxType = "MODEL"
                    End Select

            End Select
        End If

        If cboModel.Text = "PCR1000" Then Save2DXLog("Rx: " & stBuff & ": " & stRxType, False)

        If mnuRadioDiagnostics.Checked = True Then
            ''rem put the incoming message into the log file for diagnostics
            stTemp = "Rx " & stRxType & ": "
            Select Case cboRadio.SelectedIndex
                Case inYaesu, inKen
                    ' Pairs of characters match the two-digit hex form stored for Yaesu.
                    For j = 1 To stBuff.Length Step 2
                        stData = Mid(stBuff, j, 2)
                        stTemp = stTemp & stData & " "
                    Next j
                Case inIcom
                    For j = 1 To stBuff.Length
                        stData = Hex(Asc(Mid(stBuff, j, 1)))
                        If stData.Length = 1 Then stData = "0" & stData
                        stTemp = stTemp & stData & " "
                    Next j
            End Select
            Save2DXLog(stTemp, False)
        End If

        blStop = False
        stTemp = ""

        inResult = 0
        Select Case UCase(stRxType)

            Case "SMTR"
                Try
                    ''rem S-meter function ICOM Decoding is working *PCR1000)
                    Select Case cboRadio.SelectedIndex
                        Case inYaesu
                            ''rem Valid for FT-847, FT-817, FT-1000, maybe FT-100
                            inIntan = cboModel.SelectedIndex

                        Case inKen


                        Case inIcom
                            If (stBuff.Length > 5) And (cboModel.Text = "PCR1000") Then
                                ' The third character is one hex digit. 1 to 9 show S1 to S9, and
                                ' 10 to 15 show S9+10 to S9+60, so "A" displays S9+10. A value of
                                ' 0 hides the label.
                                inResult = CInt("&h" & Mid(stBuff, 3, 1))
                                prgSMtr.Value = inResult
                                ' Setting 255 sets bit &H80, so the unsquelch test below does not
                                ' act on S-meter replies. Open squelch is handled in the SQUELCH
                                ' case.
                                inResult = 255
                                Select Case prgSMtr.Value
                                    Case 1, 2, 3, 4, 5, 6, 7, 8, 9
                                        stData = Convert.ToString(prgSMtr.Value)
                                    Case 10
                                        stData = "9+10"
                                    Case 11
                                        stData = "9+20"
                                    Case 12
                                        stData = "9+30"
                                    Case 13
                                        stData = "9+40"
                                    Case 14
                                        stData = "9+50"
                                    Case 15
                                        stData = "9+60"
                                    Case Else
                                        lblSMtr.Visible = False
                                        GoTo CheckScan
                                End Select
                                lblSMtr.Visible = True
                                lblSMtr.Text = "S" & stData

CheckScan:
                                ''rem verify audio level if it's been assigned
                                Try
                                    ' Scope and seek scans are excluded. Pause only applies while
                                    ' inScanning is -1, while hold applies at any nonzero value.
                                    If (inScanning <> 0) And (cboScanType.SelectedIndex <> inScanScope) And (cboScanType.SelectedIndex <> inScanSeek) Then
                                        Try
                                            If prgSMtr.Value >= inSMtrThreshold Then
                                                If mnuSMtrStop.Checked Then
                                                    blStop = True
                                                    Save2DXLog("Scan=Off - S-mtr>=" & inSMtrThreshold, False)
                                                    stTemp = mnuSMtr.Text
                                                ElseIf (mnuSMtrPause.Checked And (inScanning = -1)) Or mnuSMtrHold.Checked Then
                                                    inScanning = inScanPause
                                                    If mnuSMtrPause.Checked Then
                                                        Save2DXLog("Scan-Pause=" & inScanning & " S-mtr>=" & inSMtrThreshold, False)
                                                    Else
                                                        Save2DXLog("Scan-Hold S-mtr>=" & inSMtrThreshold, False)
                                                    End If
                                                End If
                                            End If
                                        Catch
                                        End Try

                                        If (inResult And &H80) = 0 Then
                                            If mnuUnSqStop.Checked Then
                                                blStop = True
                                                Save2DXLog("Scan=Off - Unsq", False)
                                                stTemp = mnuUnSq.Text
                                            ElseIf (mnuUnSqPause.Checked And (inScanning = -1)) Or mnuUnSqHold.Checked Then
                                                inScanning = inScanPause
                                                If mnuUnSqPause.Checked Then
                                                    Save2DXLog("Scan-Pause=" & inScanning & " Unsq", False)
                                                Else
                                                    Save2DXLog("Scan-Hold", False)
                                                End If
                                            End If
                                        End If
                                    End If
                                Catch
                                End Try
                            End If
                    End Select

                    If blStop = True Then
                        inScanning = 0
                        btnCtrlScan.Text = "Scan"
                        btnCtrlScan.BackColor = Color.LightGreen
                        btnCtrlScan.ForeColor = Color.Black
                        lblNotes.Text = stTemp
                    End If
                    prgSMtr.Refresh()
                Catch
                    Save2DXLog("->Error in S-meter decode routine", False)
                End Try

            Case "SQUELCH"
                ' Reset first, so replies from other models count as squelched.
                inUnsquelched = 0
                ''rem PCR-1000 requires alteration of Yaesu/Ken/Icom sequence
                If (stBuff.Length > 5) And (cboModel.Text = "PCR1000") Then

                    ' The fourth character is a hex digit, and either of its low two bits means
                    ' open squelch. For example 7 gives 7 And 3 = 3, so unsquelched.
                    inUnsquelched = CInt("&H" & Mid(stBuff, 4, 1))
                    If (inUnsquelched And &H3) > 0 Then
                        inUnsquelched = 1 ''unsquelched
                        If cboMode.SelectedIndex = 4 Then lblCenter.Visible = True
                    Else
                        inUnsquelched = 0
                        lblCenter.Visible = False
                    End If
                End If

                If inScanning <> 0 And inUnsquelched = 1 And (cboScanType.SelectedIndex <> inScanScope) And (cboScanType.SelectedIndex <> inScanSeek) Then
                    If mnuUnSqStop.Checked Then
                        inScanning = 0
                        btnCtrlScan.Text = "Scan"
                        btnCtrlScan.BackColor = Color.LightGreen
                        btnCtrlScan.ForeColor = Color.Black
                        lblNotes.Text = mnuUnSq.Text
                    ElseIf (mnuUnSqPause.Checked And (inScanning = -1)) Or mnuUnSqHold.Checked Then
                        inScanning = inScanPause
                    End If
                End If

            Case "DTMF"
                ''rem DTMF buffer. The IC-706 returns a response each time the key is pressed
                stTemp = ""
                ' A third character of "1" marks a key press. E is shown as * and F as #. A gap
                ' over 5000 on inDTMFTimer inserts a space between digit groups.
                stData = Mid(stBuff, 3, 1)
                If stData = "1" Then
                    stData = Mid(stBuff, 4, 1)
                    Select Case stData
                        Case "0", "1", "2", "3", "4", "5", "6", "7", "8", "9", "A", "B", "C", "D"
AddDigit:
                            If inDTMFTimer > 5000 Then stData = " " & stData
                            txtDTMF.Text = txtDTMF.Text & stData
                            inDTMFTimer = 0
                        Case "E"
                            stData = "*"
                            GoTo AddDigit
                        Case "F"
                            stData = "#"
                            GoTo AddDigit
                    End Select
                End If

            Case "CENTER"
                ''rem CW offset
                Try
                    ''rem CW center function only available in IC-706 series
                    ''rem displayed as two adjacent bars, where the left one
                    ''rem dances around indicating that you're off frequency
                    chkAFC.Enabled = True
                    ' Two hex characters. &H80 is centred, and lower values put the bar on the
                    ' left.
                    inResult = CInt("&H" & Mid(stBuff, 3, 2))
                    Select Case inResult
                        Case Is < &H80
                            lblCenter.Text = ">|....<"
                        Case &H80
                            lblCenter.Text = ">..|..<"
                        Case Else
                            lblCenter.Text = ">....|<"
                    End Select
                Catch
                End Try

            Case "SCOPE"
                Try
                    ' Chars 4-5 give the starting bin and each of the 16 samples is two hex
                    ' characters from char 6; the record may end in one CR LF or, with the one the
                    ' stream splitter adds, in two. An index outside arPCRScope is swallowed by the
                    ' Catch.
                    n = CInt("&h" & Mid(stBuff, 4, 2))
                    For m = 0 To 15
                        inResult = CInt("&h" & Mid(stBuff, m * 2 + 6, 2))
                        ' In hold mode each bin keeps its peak.
                        If btnScopeHold.Text = "^" Then
                            If Convert.ToInt32(arPCRScope(n + m)) < inResult Then
                                arPCRScope(n + m) = inResult
                            End If
                        Else
                            arPCRScope(n + m) = inResult
                        End If
                    Next m

                    ' The first matching Case wins, so a redraw count is never reset. With
                    ' inPCRScopeSamples = 3 the counter runs 5 to 12, redraws at 5, 8 and 11, and
                    ' returns to 5 at 12.
                    inScopeCntr += 1
                    Select Case inScopeCntr
                        Case 2, 5, 8, 11, 14
                            picScope.Invalidate()
                        Case Is > 7 + inPCRScopeSamples
                            inScopeCntr = 8 - inPCRScopeSamples
                    End Select

                    ' A sweep is judged once every bin is in since the seek retuned (a bin not yet
                    ' swept holds -1), so a sweep half in shows no false peak.
                    If (cboScanType.SelectedIndex = inScanSeek) And (inScanning < 0) And Not arPCRScope.Contains(-1) Then
                        Dim deAverage As Single, deMost As Long, inAvgAdjust As Integer
                        deAverage = 0
                        deMost = 0
                        Select Case inPCRScopeSamples
                            Case 7
                                m = 10 : n = 230 : inAvgAdjust = 1
                            Case 3
                                m = 64 : n = 176 : inAvgAdjust = 2
                            Case 2
                                m = 96 : n = 144 : inAvgAdjust = 4
                            Case 1
                                m = 104 : n = 136 : inAvgAdjust = 7
                        End Select
                        For j = m To 240 - m
                            deAverage = deAverage + Convert.ToInt32(arPCRScope(j))
                            If Convert.ToInt32(arPCRScope(j)) > deMost Then
                                deMost = Convert.ToInt32(arPCRScope(j))
                                lnPeakPos = (j * 220) \ n
                            End If
                        Next
                        ' After the loop j is 240-m+1. With 7 samples, 221 bins are summed and
                        ' divided by 231-10-1 = 220.
                        deAverage = deAverage / (j - m - inAvgAdjust)
                        ' The peak must beat the average by more than 5. An lnPeakPos of 118 to 122
                        ' counts as centred. Otherwise the offset (lnPeakPos-120)/120 retunes, e.g.
                        ' lnPeakPos = 60 gives -0.5.
                        If deMost > deAverage + 5 Then
                            If lnPeakPos < 118 Or lnPeakPos > 122 Then
                                ''rem there's information in the scope, so stop scanning
                                SetScopeFreq((CSng(lnPeakPos) - 120) / 120)
                                inScanning = inScanPause
                            End If
                        End If
                    End If
                Catch
                End Try

            Case "FREQ"
                FormatRxFreq(stBuff)

            Case "MODEL"
                ''PCR-1000 needs an indicator to determine when the model message is recieved
                Select Case cboRadio.SelectedIndex
                    Case inKen
                        ''rem Ken has a different address for each model
                    Case inIcom
                        ''rem Maybe return with the model number?
                End Select

        End Select

        ' Polling restarts after every decoded reply, whatever its type; a streamed record leaves
        ' the running timer alone, or records coming faster than a tick would keep it from firing.
        If Not boStreaming Then DisablePolling()
        stRxType = ""
        EnableTmrPoll()

        stRxBuff = ""
    End Sub

    ''' <summary>
    ''' Only Icom fills the list. SSB is code 4 on the PCR1000 and 5 otherwise, and CW is one above
    ''' SSB. vfoModeB is always an exact copy of vfoModeA.
    ''' </summary>
    Sub SetVFOModeArray()
        Dim k, modeSSB As Integer
        modeSSB = 5
        vfoModeA.Clear()
        vfoModeB.Clear()
        Select Case cboRadio.SelectedIndex
            Case inKen

            Case inIcom
                If cboModel.Text = "PCR1000" Then
                    modeSSB = 4
                End If

                With vfoModeA
                    .Add(2)
                    .Add(2)
                    .Add(modeSSB)
                    .Add(2)
                    .Add(0)
                    .Add(0)
                    .Add(1)
                    .Add(0)
                    .Add(3)
                    .Add(1)
                    .Add(1)
                    .Add(1)
                    .Add(1)
                    .Add(1)
                    .Add(1)

                    .Add(modeSSB) 'SSB
                    .Add(modeSSB) 'SSB
                    .Add(modeSSB) 'SSB
                    .Add(modeSSB) 'SSB
                    .Add(modeSSB) 'SSB
                    .Add(modeSSB + 1) 'CW
                    .Add(modeSSB)
                    .Add(modeSSB)
                    .Add(modeSSB)
                    .Add(modeSSB)
                    .Add(modeSSB)
                    .Add(modeSSB)
                    .Add(modeSSB)
                    .Add(modeSSB)
                    .Add(modeSSB)
                    .Add(modeSSB)
                    .Add(modeSSB)
                    .Add(modeSSB)
                    .Add(modeSSB)
                    .Add(modeSSB)
                End With

            Case inYaesu

        End Select
        For k = 0 To vfoModeA.Count - 1
            vfoModeB.Add(vfoModeA(k))
        Next
    End Sub

    Private Sub OpenComPort()
        With SerialPort
            If Not .Enabled Then
                Try
                    .Enabled = True
                Catch e As Exception
                    ' On failure the port stays disabled and the branch below turns the controls
                    ' off.
                    MessageBox.Show("Unable to open COM" & .ComPort & ":" & ControlChars.Cr & ControlChars.Cr & _
                    "If this is a Bluetooth port, make sure the port is enabled.")
                End Try
            End If

            If (.Enabled) Then
                ' A Bluetooth type above index 0 sets the baud rate after opening.
                If cboBTType.SelectedIndex > 0 Then SetBlueBaud()
                SetCtrlState(True)
                stDefaultNote = "On-line: COM" & .ComPort & " at " & .BaudRate & " baud"
                lblNotes.Text = stDefaultNote
            Else
                SetCtrlState(False)
            End If
        End With

        ' Cleared whether or not the port opened, so no stale reply type survives reconnecting.
        stRxType = ""
        tmrTimeout.Enabled = False
        SaveIniFile()
    End Sub

    Private Sub CloseComPort()
        Try
            If SerialPort.Enabled Then
                ' Purged before CloseRadio so stale input is not mixed with power-off traffic.
                ' Polling stops before the port is disabled.
                SerialPort.Purge(True, True)
                CloseRadio()
                DisablePolling()
                SerialPort.Enabled = False
            End If
        Catch
        End Try
        ' Runs even if closing threw, so the controls always end up in the off-line state.
        SetCtrlState(False)
        SaveIniFile()
    End Sub

    Private Sub CloseRadio()
        Dim stMsg(4) As Byte, response As MsgBoxResult, k As Integer
        stMsg(0) = &H3
        stMsg(1) = &H3
        stMsg(2) = &H3
        stMsg(3) = &H3
        stMsg(4) = &H80
        ' Zero so that replies to the power-off messages are discarded by SerialPort_OnRead.
        inExpectedRx = 0
        Select Case cboRadio.SelectedIndex
            Case inYaesu
                k = cboModel.SelectedIndex
            Case inIcom
                ''rem no specification in manual, but a follow-up $H100 doesn't hurt
                Try
                    If cboModel.Text = "PCR1000" Then
                        If SerialPort.Enabled Then
                            response = MsgBox("Turn off PCR1000?", MsgBoxStyle.YesNo, "PCR1000")
                            If response = MsgBoxResult.Yes Then
                                ' J4000 is sent first, then after a 50 delay H100.
                                TxPCRMsg("J4000")
                                DelayTime(50)
                                TxPCRMsg("H100")
                            End If
                        Else
                            ' With the serial port disabled, the question is asked only when
                            ' socRadio is connected.
                            If socRadio.Connected Then
                                response = MsgBox("Turn off PCR1000?", MsgBoxStyle.YesNo, "PCR1000")
                                If response = MsgBoxResult.Yes Then
                                    TxPCRMsg("J4000")
                                    DelayTime(50)
                                    TxPCRMsg("H100")
                                End If
                            End If
                        End If
                    End If
                Catch
                End Try
            Case inKen

        End Select

    End Sub

    ''' <summary>
    ''' Sends one PCR1000 command, CR LF ended, over the serial port or in host mode over socRadio,
    ''' and waits for its reply: a query ("?") is answered with its own two letters, a set command
    ''' with G000. While the radio reports by itself (boStreaming) set commands get no reply and
    ''' nothing is waited for. With no port or socket open, or another radio, nothing is sent.
    ''' </summary>
    Private Sub TxPCRMsg(ByVal msg As String)
        If cboModel.Text <> "PCR1000" Or Not RadioLinkOpen() Then Exit Sub

        DisablePolling()
        stEndTrigger = vbLf
        If Mid(msg, msg.Length, 1) = "?" Then
            SerialPort.StartTrigger = Mid(msg, 1, 2)
            inExpectedRx = 6
        Else
            SerialPort.StartTrigger = "G0"
            If Not boStreaming Then inExpectedRx = 6
        End If
        If mnuRadioDiagnostics.Checked Then Save2DXLog("Tx: " & msg, False)

        Try
            ' Records that came in before a retune, the one held back too, were sent for the channel
            ' being left: they are dropped, so they cannot pause, hold or stop a scan on the next.
            If boStreaming And Mid(msg, 1, 2) = "K0" Then
                stBuffer = ""
                stPending = ""
                If boComMode AndAlso socRadio.Available > 0 Then socRadio.Receive(New Byte(socRadio.Available - 1) {})
                If Not boComMode Then SerialPort.Purge(True, False)
            End If
            ' In host mode the command goes straight to the socket, so one sent while a reply is
            ' being read (a seek retuning from a scope record) still goes out.
            If boComMode Then
                socRadio.Send(System.Text.Encoding.ASCII.GetBytes(msg & vbCrLf))
                RadioSocTxRx(Nothing, False)
            Else
                SerialPort.Write(msg & vbCrLf)
            End If
        Catch
            inExpectedRx = 0
        End Try
        Wait4Rx()
    End Sub

    ''' <summary>
    ''' True while the serial port, or in host mode the socket, is open.
    ''' </summary>
    Private Function RadioLinkOpen() As Boolean
        If boComMode Then Return socRadio IsNot Nothing AndAlso socRadio.Connected
        Return SerialPort.Enabled
    End Function

    ''' <summary>
    ''' Two hex digits, the form of every PCR1000 level and tone value.
    ''' </summary>
    Private Function PCRHex(ByVal value As Integer) As String
        PCRHex = Hex(value)
        If PCRHex.Length < 2 Then PCRHex = "0" & PCRHex
    End Function

    ''' <summary>
    ''' Tunes the radio (K0: 10 digits of Hz, the mode of cboMode, the filter of cboFilter), shows
    ''' the frequency in txtFreq and lets FormatRxFreq update the name, memory, band and VFO.
    ''' </summary>
    Private Sub TxFreq(ByVal freq As String)
        Dim stHz As String
        Dim stMode As String

        ' With no frequency there is nothing to tune; InitializeRadio then sends the list's first entry.
        If Trim(freq) = "" Then Exit Sub
        FormatFreq(freq)
        stHz = freq
        UnformatFreq(stHz)
        Select Case cboRadio.SelectedIndex
            Case inIcom
                If cboModel.Text = "PCR1000" Then
                    ' PCR1000 modes: LSB 00, USB 01, AM 02, CW 03, FM 05, wide FM 06.
                    Select Case cboMode.SelectedIndex
                        Case 4
                            stMode = "05"
                        Case 5
                            stMode = "06"
                        Case Is > 0
                            stMode = "0" & cboMode.SelectedIndex
                        Case Else
                            stMode = "00"
                    End Select
                    TxPCRMsg("K0" & stHz.PadLeft(10, "0"c) & stMode & "0" & Math.Max(cboFilter.SelectedIndex, 0) & "00")
                End If
        End Select
        txtFreq.Text = freq
        FormatRxFreq(freq)
    End Sub

    ''' <summary>
    ''' Tone squelch: J51 with the tone's number in the PCR1000 list, 00 for no tone.
    ''' </summary>
    Private Sub TxTone()
        Dim inTone As Integer = 0
        If cboToneType.SelectedIndex > 0 And cboTone.SelectedIndex > 0 Then inTone = cboTone.SelectedIndex
        TxPCRMsg("J51" & PCRHex(inTone))
    End Sub

    Private Sub SetVolume()
        TxPCRMsg("J40" & PCRHex(tbrVolume.Value))
    End Sub

    Private Sub SetSquelch()
        TxPCRMsg("J41" & PCRHex(tbrSquelch.Value))
    End Sub

    ''' <summary>
    ''' IF shift 128 (hex 80) is the middle.
    ''' </summary>
    Private Sub SetIFShift()
        TxPCRMsg("J43" & PCRHex(tbrIFShift.Value))
    End Sub

    ''' <summary>
    ''' The band scope runs while a Scope or Seek scan runs: pnlScope shows, the radio reports by
    ''' itself and sweeps 256 bins of one slider step each around the tuned frequency (ME0000, 1,
    ''' span and step in Hz, 10 digits each). Otherwise the scope is turned off.
    ''' </summary>
    Private Sub SetScope()
        Dim inCntr As Integer
        Dim stStep As String = Convert.ToString(inSliderRes).PadLeft(10, "0"c)
        Dim stSpan As String = Convert.ToString(256L * inSliderRes).PadLeft(10, "0"c)

        If inScanning <> 0 And (cboScanType.SelectedIndex = inScanScope Or cboScanType.SelectedIndex = inScanSeek) Then
            ' A bin not yet swept holds -1.
            For inCntr = 0 To arPCRScope.Count - 1
                arPCRScope(inCntr) = -1
            Next
            With pnlScope
                .Visible = True
                .BringToFront()
            End With
            SetPCRMode(True)
            TxPCRMsg("ME00001" & stSpan & stStep)
            btnCtrlScan.Text = "SCOPE"
        Else
            pnlScope.Visible = False
            TxPCRMsg("ME00000" & stSpan & stStep)
        End If
        picScope.Invalidate()
    End Sub

    ''' <summary>
    ''' Retunes by offset times half the scope's span, so -1 and 1 are its edges; the bins wait
    ''' (-1) for the new stretch's sweep.
    ''' </summary>
    Private Sub SetScopeFreq(ByVal offset As Single)
        Dim stHz As String = txtFreq.Text
        Dim lnHz As Long

        UnformatFreq(stHz)
        If stHz = "" Then Exit Sub
        lnHz = Convert.ToInt64(stHz) + Convert.ToInt64(offset * 128 * inSliderRes)
        lnHz = Convert.ToInt64(Math.Round(lnHz / inSliderRes)) * inSliderRes
        If lnHz < 10000 Then Exit Sub
        ProcessFreqChange(Convert.ToString(lnHz).PadLeft(7, "0"c))
        For inCntr As Integer = 0 To arPCRScope.Count - 1
            arPCRScope(inCntr) = -1
        Next
    End Sub

    ''' <summary>
    ''' On-line the radio and model stay fixed, the VFO, A=B, Log and Btn buttons show and the radio
    ''' is initialised. Off-line they hide again, and chkOnLine is cleared if it is still checked,
    ''' as when the port or socket did not open.
    ''' </summary>
    Private Sub SetCtrlState(ByVal onLine As Boolean)
        cboRadio.Enabled = Not onLine
        cboModel.Enabled = Not onLine
        btnVFO.Visible = onLine
        btnAB.Visible = onLine
        btnCtrlLog.Visible = onLine
        btnBtnBar.Visible = onLine
        If onLine Then
            dtOnLine = DateTime.UtcNow
            InitializeRadio()
        Else
            If dtOnLine > Date.MinValue Then tsOnLine = tsOnLine.Add(DateTime.UtcNow.Subtract(dtOnLine))
            dtOnLine = Date.MinValue
            stDefaultNote = "Off-line"
            lblNotes.Text = stDefaultNote
            lblSMtr.Text = ""
            prgSMtr.Value = 0
            If chkOnLine.Checked Then chkOnLine.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' When the radio went on-line, and the time on-line before; an unregistered copy has 5
    ''' minutes of connection time.
    ''' </summary>
    Private dtOnLine As Date
    Private tsOnLine As TimeSpan

    ''' <summary>
    ''' Each tick: the demo's connection time, the history and DTMF timers, a frequency waiting in
    ''' txtFreqScroll sent to the radio, one scan step (or a pause or hold counted down, in ms),
    ''' and the status queries unless the radio reports by itself.
    ''' </summary>
    Private Sub tmrPoll_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrPoll.Tick
        Static boBusy As Boolean
        Static stHistoryFreq As String = ""
        Static inLastScanning As Integer
        Dim stHz, stStart, stEnd As String

        If boBusy Then Exit Sub
        boBusy = True

        If dtOnLine > Date.MinValue And Trim(regKey) = "" And tsOnLine.Add(DateTime.UtcNow.Subtract(dtOnLine)).TotalMinutes >= 5 Then
            DisablePolling()
            MsgBox("This program is not registered." & vbCr & _
                   "It is limited to 5 minutes of connection time." & vbCr & vbCr & _
                   "To register this program, visit" & vbCr & _
                   "www.shareware-radio.example", MsgBoxStyle.OkOnly, "DEMO VERSION LIMIT")
            chkOnLine.Checked = False
            boBusy = False
            Exit Sub
        End If

        inDTMFTimer += tmrPoll.Interval
        ' A frequency kept for inMaxHistoryTimer, or with the timer set there, goes into the history
        ' once; one past it, the timer waits for the next frequency.
        If txtFreq.Text <> stHistoryFreq Then
            stHistoryFreq = txtFreq.Text
            inHistoryTimer = 0
        ElseIf inHistoryTimer < inMaxHistoryTimer Then
            inHistoryTimer = Math.Min(inHistoryTimer + tmrPoll.Interval, inMaxHistoryTimer)
        End If
        If inHistoryTimer = inMaxHistoryTimer And Trim(txtFreq.Text) <> "" Then
            ChkCBOHistory(txtFreq.Text)
            inHistoryTimer += 1
        End If

        If inScanning > 0 Then
            ' A pause or hold runs out, and the scan moves on in the same tick, before the signal
            ' it paused on can pause it again.
            inScanning -= tmrPoll.Interval
            If inScanning <= 0 Then inScanning = -1
        End If
        If inScanning = -1 Then
            Select Case cboScanType.SelectedIndex
                Case inScanBeacon
                    CalcBeaconPtr()
                Case inScanRange
                    stHz = txtFreq.Text
                    stStart = txtScanStart.Text
                    stEnd = txtScanEnd.Text
                    UnformatFreq(stHz)
                    UnformatFreq(stStart)
                    UnformatFreq(stEnd)
                    ' Below the start, on or past the end, or on a start only shown when the scan
                    ' began, the scan (re)starts at the start.
                    If Val(stHz) < Val(stStart) Or Val(stHz) >= Val(stEnd) Or (Val(stHz) = Val(stStart) And inLastScanning = 0) Then
                        SelectBand(txtScanStart.Text)
                        ProcessFreqChange(txtScanStart.Text)
                    Else
                        vscMem.Value = -1
                    End If
                Case inScanBand
                    vscMem.Value = -1
                Case inScanHistory, inScanList, inScanListPriority
                    vscMem.Value = 1
                Case inScanSeek
                    ' Seek moves on once a whole sweep of this stretch has come in.
                    If Not arPCRScope.Contains(-1) Then SetScopeFreq(1)
            End Select
        End If
        ' A frequency picked from the history or a DX spot waits in txtFreqScroll until sent here.
        ' Off the Control tab the box reads as hidden, so there its different text tells.
        If chkOnLine.Checked And txtFreqScroll.Text <> txtFreq.Text And txtFreqScroll.Text <> "" And (txtFreqScroll.Visible Or tabCtrl.SelectedTab IsNot tabControl) Then
            SelectBand(txtFreqScroll.Text)
            TxFreq(txtFreqScroll.Text)
        End If
        ' A scan that stopped on a signal is kept in the list.
        If inLastScanning = -1 And inScanning <> -1 And (inScanning > 0 Or boStreaming) And mnuSaveScanActivity.Checked Then AddFreq2List(2)
        inLastScanning = inScanning

        If chkOnLine.Checked And Not boStreaming And cboRadio.SelectedIndex = inIcom And cboModel.Text = "PCR1000" Then
            TxPCRMsg("I1?")
            TxPCRMsg("I0?")
            If cboMode.SelectedIndex = 4 Then TxPCRMsg("I2?")
            If chkDTMF.Checked Then TxPCRMsg("I3?")
        End If
        boBusy = False
    End Sub

    ''' <summary>
    ''' A wait for a reply ends.
    ''' </summary>
    Private Sub tmrTimeout_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrTimeout.Tick
        tmrTimeout.Enabled = False
        inTimeOutCntr += 1
        boTimeout = True
    End Sub

    Private Sub tmrSocRadio_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrSocRadio.Tick
        RadioSocTxRx(Nothing, False)
    End Sub


End Class
