' Connects the form to a radio over TCP, exchanges command and reply bytes with it, and handles
' the menu, scan and log-edit events. RadioTCPIPConn is the entry point: it calls RadioSocConnect,
' which resolves the host and stores a connected socket in socRadio, then enables tmrSocRadio and
' sets the controls' on-line state. RadioSocTxRx sends a command and gathers reply bytes into the
' shared stRxBuff and stBuffer fields, passing each complete record to DecodeRxData1. When it
' finds the socket disconnected, it tears the link down through RadioTCPIPConn(False). ChkBandPlan
' picks a mode from the tuned frequency, and the log handlers load pnlEditLog from a grdLog row
' and step through the rows.
Imports System.Drawing.Color
Imports System.Net.Sockets
Imports System.Net

Partial Public Class CTR
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

#Region " Ethernet Socket communications "

    ''' <summary>
    ''' The server string is first tried as a literal IP and then as a host name, taking the first
    ''' resolved address. socRadio is set only after a successful connect, so on any failure it
    ''' keeps its earlier value and callers must check socRadio.Connected themselves.
    ''' </summary>
    Private Sub RadioSocConnect(ByVal server As String, ByVal port As Integer)
        Dim ipEntry As IPHostEntry = Nothing
        Dim ipAddr As IPAddress
        Dim stTmp As String
        Try
            ' determine the IPAddress of the server specified.
            Try
                'Find the IP address in the parameter string
                ipAddr = IPAddress.Parse(server)
            Catch
                Try
                    'Ask for the IP Address of a server based upon name
                    Dim myEntry As IPHostEntry = Dns.GetHostByName(server)
                    'Retrieve the first IP address from the array in myEntry
                    ipAddr = myEntry.AddressList(0)
                Catch
                    MsgBox("Unable to resolve address " & server & vbCr & vbCr & "Click and hold this entry on the list to edit it.", , "Address Error")
                    ' Leaving here skips socket creation entirely, so no exception is logged; the
                    ' message box is the only report.
                    Exit Sub
                End Try
            End Try
            ' create an IPEndPoint which encapsulates the
            ' combination of an IPAddress and a port number.
            Dim ipEndPoint As New IPEndPoint(ipAddr, port)

            ' create a socket in order to connect to a remote socket.
            Dim socket As New Socket(ipEndPoint.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
            ' connect to the remote socket located at the ipEndPoint.
            socket.Connect(ipEndPoint)

            ' If the connection is successful, keep the socket and log a message
            If socket.Connected Then
                ' Replaces whatever socket socRadio held before.
                socRadio = socket
                If mnuRadioDiagnostics.Checked = True Then
                    ' The timestamp and note are logged only while the diagnostics menu item is
                    ' checked.
                    lstLog.Items.Add(">> " & Date.UtcNow)
                    lstLog.Items.Add(">> Radio TCP/IP connected")
                End If
            End If

        Catch exp As SocketException
            ' The exception SocketException occurs when the remote socket can not
            ' be connected to or the connection is disconnected.  
            ' When an exception occurs, print out the message.
            lstLog.Items.Add("SocketException caught!!!")
            ' The message is split into 30-character lines for the narrow list: Mid is 1-based, so
            ' a 75-character message gives lines of 30, 30 and 15 characters. The third Mid asks
            ' for stTmp.Length characters, and Mid simply returns the rest.
            stTmp = exp.Message
            lstLog.Items.Add("->" & Mid(stTmp, 1, 30))
            If stTmp.Length > 30 Then lstLog.Items.Add("->" & Mid(stTmp, 31, 30))
            If stTmp.Length > 60 Then lstLog.Items.Add("->" & Mid(stTmp, 61, stTmp.Length))
            ' Selecting the last item scrolls the list to the newest entry.
            lstLog.SelectedIndex = lstLog.Items.Count - 1
            lstLog.Refresh()
        Catch exp As Exception
            ' When the general exception occurs, print out the message.
            lstLog.Items.Add("Exception caught!!!")
            stTmp = exp.Message
            lstLog.Items.Add("->" & Mid(stTmp, 1, 30))
            If stTmp.Length > 30 Then lstLog.Items.Add("->" & Mid(stTmp, 31, 30))
            If stTmp.Length > 60 Then lstLog.Items.Add("->" & Mid(stTmp, 61, stTmp.Length))
            lstLog.SelectedIndex = lstLog.Items.Count - 1
            lstLog.Refresh()
        End Try
    End Sub

    ''' <summary>
    ''' Optionally sends cmd, then reads what the socket has available and sorts it into records by
    ''' radio type. Bytes are kept only while inExpectedRx &gt; 0 or streaming is on; otherwise they
    ''' are read and dropped.
    ''' </summary>
    Private Sub RadioSocTxRx(ByVal cmd() As Byte, ByVal tx As Boolean)
        ' Static, so it survives between calls; a call made while another is in progress returns
        ' at once without sending or reading.
        Static boSockBusy As Boolean
        ' VB declares the upper bound, so b holds 1025 bytes.
        Dim b(1024) As Byte
        Dim stData As String
        Dim stTmp As String
        Dim inCount As Integer
        Dim inResult As Integer

        If boSockBusy = True Then Exit Sub
        boSockBusy = True

        If tx = True Then
            Try
                socRadio.Send(cmd)
            Catch
                ' A failed send skips the read and goes straight to clearing the busy flag.
                GoTo BuffErr
            End Try
        End If

        Try
            If socRadio.Available > 0 And socRadio.Connected = True Then
                ' One read takes at most what b holds; the rest waits for the next call.
                inResult = socRadio.Receive(b, Math.Min(socRadio.Available, b.Length), SocketFlags.None)
                If inResult > 0 And (inExpectedRx > 0 Or boStreaming = True) Then
                    Select Case cboRadio.SelectedIndex
                        ' Each byte becomes two hex digits, so 0x0A gives "A", padded to "0A".
                        ' stRxBuff grows by two characters per byte, and inExpectedRx is compared
                        ' against that hex length.
                        Case inYaesu
                            For inCount = 0 To inResult - 1
                                stTmp = Hex(b(inCount))
                                If Len(stTmp) < 2 Then stTmp = "0" & stTmp
                                stRxBuff = stRxBuff & stTmp
                            Next
                        Case inKen, inIcom
                            ' In streaming mode, stBuffer carries a partial record from one call
                            ' to the next. It is loaded here and saved back after the loop.
                            If boStreaming = True Then
                                stRxBuff = stBuffer
                                stBuffer = ""
                                For inCount = 0 To inResult - 1
                                    stData = Chr(b(inCount))
                                    Select Case stData
                                        ' Any of these letters starts a new record. With bH held
                                        ' over and bytes "23I4", "H123" is closed with CR LF and
                                        ' decoded with inExpectedRx = 6. stRxBuff then becomes
                                        ' "I", and "4" leaves "I4" for the next call.
                                        Case "G", "H", "I", "J", "M", "N"
                                            If stRxBuff.Length = 0 Then
                                                stRxBuff = stData
                                            Else
                                                stRxBuff = stRxBuff & vbCr & vbLf
                                                inExpectedRx = stRxBuff.Length
                                                DecodeRxData1()
                                                stRxBuff = stData
                                            End If
                                            ' Cleared so the append below does not add the start
                                            ' letter a second time.
                                            stData = ""
                                            stBuffer = ""
                                    End Select
                                    ' Bytes arriving before any start letter are discarded,
                                    ' because appending happens only once a record has begun.
                                    If stRxBuff.Length > 0 Then stRxBuff = stRxBuff & stData
                                Next
                                stBuffer = stRxBuff
                                stRxBuff = ""
                                ' Streamed records are decoded only when the next start letter
                                ' arrives, so the length check below is skipped.
                                GoTo ChkRxType
                            Else
                                ' A record held back from a stream that has ended is dropped, or
                                ' the next stream would decode it as news.
                                stBuffer = ""
                                ' Hunts for the first two characters of SerialPort.StartTrigger in
                                ' order; non-matching bytes are dropped until the record has
                                ' begun.
                                For inCount = 0 To inResult - 1
                                    stData = Chr(b(inCount))
                                    If stRxBuff.Length = 0 Then
                                        If stData = Mid(SerialPort.StartTrigger, 1, 1) Then
                                            stRxBuff = stRxBuff & stData
                                        End If
                                    ElseIf stRxBuff.Length = 1 Then
                                        If stData = Mid(SerialPort.StartTrigger, 2, 1) Then
                                            stRxBuff = stRxBuff & stData
                                        End If
                                    Else
                                        stRxBuff = stRxBuff & stData
                                        ' At the end trigger, a length equal to inExpectedRx or
                                        ' one less ends the loop (for inExpectedRx = 6, lengths 5
                                        ' or 6). Any other length throws the record away and the
                                        ' hunt restarts.
                                        If stData = stEndTrigger Then
                                            If stRxBuff.Length = inExpectedRx Or stRxBuff.Length = inExpectedRx - 1 Then
                                                Exit For
                                            Else
                                                stRxBuff = ""
                                            End If
                                        ElseIf stData = "?" And cboRadio.SelectedIndex = inKen Then
                                            stRxBuff = ""
                                        End If
                                    End If
                                Next
                            End If
                    End Select
                    ' Applies the same length-or-one-less rule. The last character must also be
                    ' stEndTrigger unless that is empty; on a mismatch the code jumps to BuffErr
                    ' without decoding and leaves stRxBuff as it is.
                    If (stRxBuff.Length = inExpectedRx Or stRxBuff.Length = inExpectedRx - 1) And inExpectedRx > 0 Then
                        If stEndTrigger = "" Or Mid(stRxBuff, stRxBuff.Length, 1) = stEndTrigger Then
                            ' The flag is cleared before decoding, so a call into RadioSocTxRx
                            ' made from DecodeRxData1 would not be turned away.
                            boSockBusy = False
                            DecodeRxData1()
                        Else
                            GoTo BuffErr
                        End If
                    End If
ChkRxType:
                    ' Reached by both the streaming and the non-streaming paths. An empty stRxType
                    ' clears the buffer and expected count and sets boTimeout.
                    If stRxType = "" Then
                        stRxBuff = ""
                        inExpectedRx = 0
                        boTimeout = True
                    End If
                End If
            End If

        Catch
        End Try
' Every path ends here: a normal finish, a failed send, a bad end trigger, or an exception
' swallowed by the empty Catch.
BuffErr:
        boSockBusy = False
        If socRadio.Connected = False Then RadioTCPIPConn(False)
    End Sub

    ''' <summary>
    ''' Host mode: connects socRadio to stHostAdrs:stHostPort and reads it with tmrSocRadio, or turns
    ''' the radio off and closes the socket.
    ''' </summary>
    Private Sub RadioTCPIPConn(ByVal connect As Boolean)
        ' Val reads the leading number of stHostPort, so "4532" gives 4532 and text with no
        ' leading digits gives 0. The result is rounded to an Integer.
        If connect Then
            RadioSocConnect(stHostAdrs, Convert.ToInt32(Val(stHostPort)))
            ' RadioSocConnect reports nothing back, so success is judged from socRadio itself,
            ' which may still be Nothing.
            If Not socRadio Is Nothing AndAlso socRadio.Connected Then
                tmrSocRadio.Enabled = True
                SetCtrlState(True)
                stDefaultNote = "On-line: " & stHostAdrs & ":" & stHostPort
                lblNotes.Text = stDefaultNote
            Else
                SetCtrlState(False)
            End If
        Else
            CloseRadio()
            tmrSocRadio.Enabled = False
            ' Errors here, including socRadio being Nothing or already closed, are ignored so the
            ' controls are still set off-line.
            Try
                socRadio.Shutdown(SocketShutdown.Both)
                socRadio.Close()
            Catch
            End Try
            SetCtrlState(False)
        End If
        ' Both paths clear stRxType and save the settings.
        stRxType = ""
        SaveIniFile()
    End Sub

    ''' <summary>
    ''' Nothing is changed while the user's own mode choice is in effect or the form is off-line.
    ''' </summary>
    Private Sub ChkBandPlan(ByVal freq As String)
        ' This sub updates the mode and FM tone box visibility to
        ' match the BAND PLAN.
        ' Also the modes will not match the computed defaults this program uses IF
        ' the USER specifies the mode.  The inline code deals with this.
        Dim dblFr As Double
        Dim stMode As String
        If chkUseCBOMode.Checked = True Or chkOnLine.Checked = False Then Exit Sub
        stMode = ""
        ' Keeps the text up to two places after the point: "14.2505" becomes "14.25", so 14.25.
        ' With no point, InStr is 0 and only the first two characters are read, so "145" becomes
        ' 14.
        dblFr = Val(Mid(freq, 1, InStr(freq, ".") + 2))
        ' The first matching Case wins. Two-decimal values between the listed ranges fall to the
        ' last two Cases: 2.5 gives AM, and 440.0 gives FM.
        Select Case dblFr
            Case 0.5 To 1.79
                stMode = "AM"
            Case 1.8 To 1.84
                stMode = "CW"
            Case 1.85 To 2.0
                stMode = "LSB"
            Case 3.5 To 3.74
                stMode = "CW"
            Case 3.75 To 4.0
                stMode = "LSB"
            Case 5.3 To 5.5
                stMode = "USB"
            Case 7.0 To 7.14
                stMode = "CW"
            Case 7.15 To 7.3
                stMode = "LSB"
            Case 10.1 To 10.15
                stMode = "CW"
            Case 14.0 To 14.14
                stMode = "CW"
            Case 14.15 To 14.35
                stMode = "USB"
            Case 18.06 To 18.1
                stMode = "CW"
            Case 18.11 To 18.16
                stMode = "USB"
            Case 21.0 To 21.19
                stMode = "CW"
            Case 21.2 To 21.45
                stMode = "USB"
            Case 24.89 To 24.92
                stMode = "CW"
            Case 24.93 To 24.99
                stMode = "USB"
            Case 28 To 28.29
                stMode = "CW"
            Case 28.3 To 29.59
                stMode = "USB"
            Case 29.6 To 29.7
                stMode = "FM"
            Case 50.0 To 50.09
                stMode = "CW"
            Case 50.1 To 50.29
                stMode = "USB"
            Case 50.3 To 50.59
                stMode = "AM"
            Case 50.6 To 51.09
                stMode = "USB"
            Case 51.1 To 53.99
                stMode = "FM"
            Case 76.0 To 107.99
                stMode = "FMw"
            Case 108.0 To 135.99
                stMode = "AM"
            Case 136.0 To 143.99
                stMode = "FM"
            Case 144.0 To 144.09
                stMode = "CW"
            Case 144.1 To 144.26
                stMode = "USB"
            Case Is < 30.0
                stMode = "AM"
            Case Is >= 30.0
                stMode = "FM"
        End Select
        ' The frequency boxes and cboMode are rewritten only when the computed mode differs from
        ' the current one.
        If stMode <> "" And stMode <> cboMode.Text Then
            txtFreqScroll.Text = freq
            txtFreq.Text = freq
            cboMode.Text = stMode
        End If
        ' Tone selection appears only for "FM", not "FMw". cboToneType stays hidden when the model
        ' is PCR1000.
        If cboMode.Text = "FM" Then
            cboTone.Visible = True
            If cboModel.Text <> "PCR1000" Then cboToneType.Visible = True
        Else
            cboTone.Visible = False
            cboDCS.Visible = False
            cboToneType.Visible = False
        End If

    End Sub

#End Region

#Region " Control and NAV Sub's "

    Private Sub txtUser_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtUser.GotFocus
        inpPanel.Enabled = True
    End Sub

    Private Sub txtDXClstrTxData_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDXClstrTxData.GotFocus
        inpPanel.Enabled = True
        ' Puts the caret after the existing text so typing appends.
        txtDXClstrTxData.SelectionStart = txtDXClstrTxData.TextLength
    End Sub

    Private Sub cboDXClstrTxData_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDXClstrTxData.SelectedIndexChanged
        ' Copies the picked item's text into the entry box for sending or editing.
        txtDXClstrTxData.Text = cboDXClstrTxData.GetItemText(cboDXClstrTxData.Items(cboDXClstrTxData.SelectedIndex))
        inpPanel.Enabled = True
    End Sub

    Private Sub mnuSaveDX2Log_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSaveDX2Log.Click
        ' When unchecked, the work goes to SaveDXLogFile. When checked, the item is unchecked and
        ' the log background returns to white.
        If mnuSaveDX2Log.Checked = False Then
            SaveDXLogFile()
        Else
            mnuSaveDX2Log.Checked = False
            lstLog.BackColor = White
        End If

    End Sub

    Private Sub mnuRadioDiagnostics_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuRadioDiagnostics.Click
        mnuRadioDiagnostics.Checked = Not mnuRadioDiagnostics.Checked
        If mnuRadioDiagnostics.Checked = True Then
            ' On switching diagnostics on with an empty log, runs the clear button's handler
            ' first.
            If lstLog.Items.Count = 0 Then btnDXClstrClr_Click(sender, e)
        End If
    End Sub

    Private Sub cboScanType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboScanType.SelectedIndexChanged
        Dim pnlChild As Panel
        ' Any scan type change turns off the DX scan check and stops scanning before acting on the
        ' new choice.
        chkDXClstrScan4DX.Checked = False
        SetScanMode(False)
        Select Case cboScanType.SelectedIndex
            Case inScanRangeEdit
                pnlChild = pnlScanRange
                ' Keeps copies of the current start and end in the txtScanOld boxes before the
                ' range panel opens over txtFreq.
                txtScanOldStart.Text = txtScanStart.Text
                txtScanOldEnd.Text = txtScanEnd.Text
                pnlChild.Top = txtFreq.Top
                pnlChild.Left = txtFreq.Left
                pnlChild.Visible = True
                pnlChild.BringToFront()
                pnlChild = Nothing
                ' Setting SelectedIndex raises this handler again. That run matches no Case, so it
                ' only clears the scan state again and leaves the panel open.
                cboScanType.SelectedIndex = inScanRange
        End Select
    End Sub

    Private Sub mnuCtrlExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCtrlExit.Click
        ' Exiting is refused while on-line.
        If chkOnLine.Checked = True Then
            MsgBox("You must go off-line before you can exit the program.", , "Comm On-Line")
            Exit Sub
        End If
        CloseProgram()
        ' The form is still open after a Cancel at a save prompt.
        If Not IsDisposed Then Exit Sub
        Application.Exit()
    End Sub

    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        MsgBox("CTR-Rcvr " & stVersion & vbCr & vbCr & "Icom PCR1000 receiver control" & vbCr & "for the Pocket PC.", , "About CTR-Rcvr")
    End Sub

    Private Sub mnuLoadDXLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLoadDXLog.Click
        OpenDXLogFile()
    End Sub

    Private Sub mnuIcomAdrs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuIcomAdrs.Click
        Dim stMsg As String
        Dim inAdrs As Integer
        Dim stAdrs As String
        ' Shows the current address as two hex digits, e.g. 4 becomes "04".
        stAdrs = Hex(inIcomAdrs)
        If stAdrs.Length < 2 Then stAdrs = "0" & stAdrs
        inpPanel.Enabled = True
        stMsg = InputBox("Enter the Icom Radio Address...", "Icom Address", stAdrs)
        If stMsg.Length > 0 Then
            Try
                ' "&h" makes CInt read the text as hex, so "5E" gives 94. Unparseable text becomes
                ' 0 and is rejected by the 1 to 255 check.
                inAdrs = CInt("&h" & stMsg)
            Catch
                inAdrs = 0
            End Try
            If inAdrs > 0 And inAdrs < 256 Then
                inIcomAdrs = Convert.ToByte(inAdrs)
                mnuIcomAdrs.Text = "Icom Adrs=" & UCase(stMsg)
                SaveIniFile()
            Else
                MsgBox("Icom Addresses must be in HEX between 1 and FF." & vbCr & "Icom Address not changed.", , "Address Error")
            End If
        End If
        ' Runs whether or not the address changed, including when the box is left empty.
        inpPanel.Enabled = False
    End Sub

    Private Sub mnuDXClstrAddWhiteSpace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDXClstrAddWhiteSpace.Click
        mnuDXClstrAddWhiteSpace.Checked = Not mnuDXClstrAddWhiteSpace.Checked
        SaveIniFile()
    End Sub

    Private Sub mnuLogAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLogAdd.Click
        txtLogEditReturn.Text = "ADD"
        AddEntry2Log()
    End Sub

    Private Sub mnuLogEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLogEdit.Click
        ' Does nothing while the edit panel is already open.
        If pnlEditLog.Visible = True Then
        Else
            txtLogEditReturn.Text = "EDIT"
            btnLogEditDelete.Visible = True
            EditLog()
        End If
    End Sub

    Private Sub mnuLogDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLogDelete.Click
        DeleteLogEntry()
    End Sub

    Private Sub EditLog()
        ' Static guard so a nested call, e.g. from a control event raised while the fields are
        ' filled, returns at once.
        Static boBusy As Boolean
        If boBusy = True Then Exit Sub
        boBusy = True
        Dim inRow As Integer
        ' A return text starting with "SAVECTRL" edits the last row of logList; anything else
        ' edits grdLog's current row.
        If Mid(txtLogEditReturn.Text, 1, 8) <> "SAVECTRL" Then
            inRow = grdLog.CurrentRowIndex
        Else
            inRow = logList.Rows.Count - 1
        End If
        With pnlEditLog
            .Top = 19
            .Left = 0
            .Visible = True
            .BringToFront()
        End With
        With tabLogEdit
            .SelectedIndex = 0
        End With
        ' Fills the 21 edit fields from columns 0 to 20. Any error, such as a row out of range,
        ' stops the filling but leaves the panel shown.
        Try

            With grdLog
                txtLogEditDate.Text = Convert.ToString(.Item(inRow, 0))
                txtLogEditCall.Text = Convert.ToString(.Item(inRow, 1))
                txtLogEditFreq.Text = Convert.ToString(.Item(inRow, 2))
                cboLogEditMode.Text = Convert.ToString(.Item(inRow, 3))
                txtLogEditPwr.Text = Convert.ToString(.Item(inRow, 4))
                TxtLogEditRSTS.Text = Convert.ToString(.Item(inRow, 5))
                txtLogEditRSTR.Text = Convert.ToString(.Item(inRow, 6))
                txtLogEditName.Text = Convert.ToString(.Item(inRow, 7))
                txtLogEditQTH.Text = Convert.ToString(.Item(inRow, 8))
                txtLogEditNotes.Text = Convert.ToString(.Item(inRow, 9))
                ' The QSL boxes are checked only for "YES" in any letter case.
                If UCase(Convert.ToString(.Item(inRow, 10))) = "YES" Then
                    chkQSLS.Checked = True
                Else
                    chkQSLS.Checked = False
                End If
                If UCase(Convert.ToString(.Item(inRow, 11))) = "YES" Then
                    chkQSLR.Checked = True
                Else
                    chkQSLR.Checked = False
                End If
                cboLogEditBand.Text = Convert.ToString(.Item(inRow, 12))
                txtLogEditOper.Text = Convert.ToString(.Item(inRow, 13))
                txtLogEditCntstID.Text = Convert.ToString(.Item(inRow, 14))
                txtLogEditSTX.Text = Convert.ToString(.Item(inRow, 15))
                txtLogEditSRX.Text = Convert.ToString(.Item(inRow, 16))
                txtLogEditResult1.Text = Convert.ToString(.Item(inRow, 17))
                txtLogEditResult2.Text = Convert.ToString(.Item(inRow, 18))
                txtLogEditResult3.Text = Convert.ToString(.Item(inRow, 19))
                txtLogEditResult4.Text = Convert.ToString(.Item(inRow, 20))
                lblLogEditEntryNum.Text = "Entry " & grdLog.CurrentRowIndex + 1 & "/" & logList.Rows.Count & "  "
                ' The row scroll bar is hidden for any return text starting with "SAVE".
                If Mid(txtLogEditReturn.Text, 1, 4) = "SAVE" Then
                    hscLogEditSelect.Visible = False
                Else
                    hscLogEditSelect.Visible = True
                End If
                txtLogEditCall.Focus()
            End With
        Catch
        End Try
        boBusy = False
    End Sub

    Private Sub btnLogEditApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogEditApply.Click
        Dim boErr As Boolean = False
        ' Chk4DupUserTag reports a problem through boErr; nothing is written back in that case.
        Chk4DupUserTag(boErr)
        If boErr = True Then Exit Sub
        UpdateGrdLog()
        ' On the last row, Apply starts a new entry with a blank call. Otherwise it moves to the
        ' next row and reloads the panel.
        If grdLog.CurrentRowIndex = logList.Rows.Count - 1 Then
            AddEntry2Log()
            txtLogEditReturn.Text = "ADD"
            txtLogEditCall.Text = ""
            stDXCall = ""
        Else
            grdLog.CurrentRowIndex = grdLog.CurrentRowIndex + 1
            EditLog()
        End If
    End Sub

    Private Sub btnLogEditOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogEditOK.Click
        Dim boErr As Boolean
        Chk4DupUserTag(boErr)
        If boErr = True Then Exit Sub
        UpdateGrdLog()
        ' Closes the panel after writing the row back, then hides the keypad and disables input.
        pnlEditLog.Visible = False
        ' The edit is over, so the Control tab's Log button adds the next entry.
        txtLogEditReturn.Text = ""
        DisableKeyPad()
        inpPanel.Enabled = False
    End Sub

#End Region

End Class
