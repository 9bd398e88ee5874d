Partial Public Class CTR
    Inherits System.Windows.Forms.Form

    Private Sub SerialPort_OnRead(ByVal Data As String) Handles SerialPort.OnRead
        ' Static so a streamed record split across two reads survives; it is held here until the
        ' next record start letter arrives.
        Static stPending As String = ""
        Dim bytData() As Byte, k As Integer
        Dim strData As String
        Dim strTemp As String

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
                            strTemp = strData
                            Select Case strTemp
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

        Dim inResult, inTemp As Integer
        Dim j, m, n As Integer
        Dim ss As Long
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
                            inTemp = Asc(Mid(stBuff, 6, 1))
                            If inTemp = 1 Then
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
                                            If Convert.ToInt32(prgSMtr.Value) >= inSMtrThreshold Then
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
                    ' Chars 4-5 give the starting bin and each sample is two hex characters from
                    ' char 6. A 39-character record (with CR LF) gives (39-9)\2 = 15, so 16
                    ' samples. An index outside arPCRScope is swallowed by the Catch.
                    n = CInt("&h" & Mid(stBuff, 4, 2))
                    For m = 0 To ((stBuff.Length - 9) \ 2)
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

                    If (cboScanType.SelectedIndex = inScanSeek) And (inScanning < 0) Then
                        Dim deAverage As Single, deMost As Long, m3 As Integer
                        deAverage = 0
                        deMost = 0
                        Select Case inPCRScopeSamples
                            Case 7
                                m = 10 : n = 230 : m3 = 1
                            Case 3
                                m = 64 : n = 176 : m3 = 2
                            Case 2
                                m = 96 : n = 144 : m3 = 4
                            Case 1
                                m = 104 : n = 136 : m3 = 7
                        End Select
                        For j = m To 240 - m
                            deAverage = deAverage + Convert.ToInt32(arPCRScope(j))
                            If Convert.ToInt32(arPCRScope(j)) > deMost Then
                                deMost = Convert.ToInt32(arPCRScope(j))
                                ss = (j * 220) \ n
                            End If
                        Next
                        ' After the loop j is 240-m+1. With 7 samples, 221 bins are summed and
                        ' divided by 231-10-1 = 220.
                        deAverage = deAverage / (j - m - m3)
                        ' The peak must beat the average by more than 5. An ss of 118 to 122
                        ' counts as centred. Otherwise the offset (ss-120)/120 retunes, e.g. ss =
                        ' 60 gives -0.5.
                        If deMost > deAverage + 5 Then
                            If ss < 118 Or ss > 122 Then
                                ''rem there's information in the scope, so stop scanning
                                SetScopeFreq((CSng(ss) - 120) / 120)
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

        ' Polling restarts after every decoded reply, whatever its type.
        DisablePolling()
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
        Dim stMsg(4) As Byte, aa As MsgBoxResult, k As Integer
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
                            aa = MsgBox("Turn off PCR1000?", MsgBoxStyle.YesNo, "PCR1000")
                            If aa = MsgBoxResult.Yes Then
                                ' J4000 is sent first, then after a 50 delay H100.
                                TxPCRMsg("J4000")
                                DelayTime(50)
                                TxPCRMsg("H100")
                            End If
                        Else
                            ' With the serial port disabled, the question is asked only when
                            ' socRadio is connected.
                            If socRadio.Connected Then
                                aa = MsgBox("Turn off PCR1000?", MsgBoxStyle.YesNo, "PCR1000")
                                If aa = MsgBoxResult.Yes Then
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

End Class
