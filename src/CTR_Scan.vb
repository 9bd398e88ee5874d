' Handles the scan controls, the frequency list editor and the spectrum scope of the CTR form.
' List edits are cleaned and written into grdList, whose rows are held in freqList. AddFreq2List
' appends rows and hands them to EditList, and UpdateGrdList returns to the control tab when
' txtEditReturn says SAVE or EDIT. vscMem works as a spin button that steps coarse tuning, history
' entries or list rows, depending on cboScanType. SetScanMode starts or stops scanning, using
' btnCtrlScan.Text and inScanning as shared state and the poll and timeout timers to pace radio
' traffic, and it finishes by re-enabling polling. The scope handlers draw arPCRScope, retune on a
' tap and repaint when the sensitivity changes.
Partial Public Class CTR
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies the list edit fields into the current grdList row, columns 1 to 9. Columns 4 and 5
    ''' are always blanked. The tone columns are filled only for the tone types checked below. It
    ''' then marks the list as changed.
    ''' </summary>
    Private Sub UpdateGrdList()
        Dim temp, currentMode, stToneType As String
        Dim row As Integer
        Dim fld As System.Windows.Forms.TextBox

        ' The row is read once, before any edits, so every column lands in the same row.
        row = grdList.CurrentRowIndex

        ' Each pass swaps the first comma left in the name for "_" and writes the result back to
        ' the text box, so the loop ends once none remain. For example, "a,b,c" takes two passes
        ' to become "a_b_c". The box itself is changed as well as the grid.
        Do While InStr(txtListName.Text, ",") > 0
            fld = txtListName
            temp = fld.Text
            Mid(temp, InStr(txtListName.Text, ","), 1) = "_"
            fld.Text = temp
        Loop

        grdList(row, 1) = txtListName.Text

        ' Same loop for the frequency, but commas become ".", so "145,500" is stored as "145.500".
        Do While InStr(txtListRxFreq.Text, ",") > 0
            fld = txtListRxFreq
            temp = fld.Text
            Mid(temp, InStr(txtListRxFreq.Text, ","), 1) = "."
            fld.Text = temp
        Loop

        grdList(row, 2) = txtListRxFreq.Text

        grdList(row, 3) = cboListRxMode.Text
        grdList(row, 4) = ""
        grdList(row, 5) = ""

        ' Compared in upper case, so "t-encode" matches. T-ENCODE and T-ENC/DEC take the tone from
        ' cboListTone, DCS takes its code from cboListDCS, and any other type clears columns 6 and
        ' 7.
        stToneType = UCase(cboListToneType.Text)
        If stToneType = "T-ENCODE" Or stToneType = "T-ENC/DEC" Then
            grdList(row, 6) = cboListToneType.Text
            grdList(row, 7) = cboListTone.Text
        Else
            If stToneType = "DCS" Then
                grdList(row, 6) = cboListToneType.Text
                grdList(row, 7) = cboListDCS.Text
            Else
                grdList(row, 6) = ""
                grdList(row, 7) = ""
            End If
        End If

        grdList(row, 8) = cboListFilter.Text

        ' Notes get the same comma-to-"_" cleanup as the name.
        Do While InStr(txtListNotes.Text, ",") > 0
            fld = txtListNotes
            temp = fld.Text
            Mid(temp, InStr(txtListNotes.Text, ","), 1) = "_"
            fld.Text = temp
        Loop

        grdList(row, 9) = txtListNotes.Text

        lblListModified.Visible = True
        boListModified = True

        ' txtEditReturn holds SAVE or EDIT when the edit began from the control side: AddFreq2List
        ' with a tuned frequency, or btnCtrlEdit. In those cases the user is taken back to the
        ' control tab. ADD leaves them on the list tab.
        currentMode = UCase(txtEditReturn.Text)
        If currentMode = "SAVE" Or currentMode = "EDIT" Then
            tabCtrl.SelectedTab = tabControl
        End If

    End Sub

    ''' <summary>
    ''' Steps only while on-line, choosing by cboScanType. Band, range, beacon, scope and DX cluster
    ''' scans step coarse tuning. History steps the history combo. List and priority list scans step
    ''' grid rows. Afterwards, polling is restarted unless a priority row was sent.
    ''' </summary>
    Private Sub vscMem_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles vscMem.ValueChanged
        ' boStepping stops this handler from running again while it changes the scroll bar, coarse
        ' tuning or selections itself, including the reset of vscMem.Value to 0 at the end.
        Static boStepping As Boolean

        If boStepping Then
        Else

            boStepping = True

            ' Set only when a priority row is found and sent. It decides at the end whether the
            ' timers are touched.
            Dim prioritySent As Boolean = False

            If chkOnLine.Checked Then

                Select Case cboScanType.SelectedIndex
                    Case inScanBand, inScanRange, inScanBeacon, inScanScope, inScanDXClstr
                        ' +1 lowers hscCoarse by one and -1 raises it, wrapping between 0 and
                        ' Maximum - 9. For example, +1 at 0 jumps to Maximum - 9. Any other value
                        ' leaves it alone.
                        Select Case vscMem.Value
                            Case 1
                                If hscCoarse.Value > 0 Then
                                    hscCoarse.Value -= 1
                                Else
                                    hscCoarse.Value = hscCoarse.Maximum - 9
                                End If
                            Case -1
                                If hscCoarse.Value < hscCoarse.Maximum - 9 Then
                                    hscCoarse.Value += 1
                                Else
                                    hscCoarse.Value = 0
                                End If
                            Case Else
                        End Select

                        ' Stepping while in beacon mode leaves beacon mode through
                        ' SetScanMode(False).
                        If btnCtrlScan.Text = "BECN" Then SetScanMode(False)

                    Case inScanHistory
                        '********************** VIEW HISTORY - START
                        Select Case vscMem.Value
                            ' -1 moves to the previous history entry, wrapping from the first to
                            ' the last. +1 moves forward, wrapping to the first, and does nothing
                            ' on an empty list.
                            Case -1
                                If cboHistory.SelectedIndex > 0 Then
                                    cboHistory.SelectedIndex -= 1
                                Else
                                    cboHistory.SelectedIndex = cboHistory.Items.Count - 1
                                End If
                            Case 1
                                If cboHistory.SelectedIndex < cboHistory.Items.Count - 1 Then
                                    cboHistory.SelectedIndex += 1
                                ElseIf cboHistory.Items.Count > 0 Then
                                    cboHistory.SelectedIndex = 0
                                End If
                        End Select

                    Case inScanList
                        ' Needs at least two rows. Polling is stopped before the move and
                        ' restarted by EnableTmrPoll at the end, since prioritySent stays False on
                        ' this path.
                        If freqList.Rows.Count > 1 Then
                            tmrPoll.Enabled = False
                            Select Case vscMem.Value
                                Case -1
                                    If grdList.CurrentRowIndex > 0 Then
                                        grdList.CurrentRowIndex -= 1
                                    Else
                                        grdList.CurrentRowIndex = freqList.Rows.Count - 1
                                    End If
                                Case 1
                                    ' Both directions wrap. With 5 rows, +1 from row 4 goes to row
                                    ' 0, and -1 from row 0 goes to row 4.
                                    If grdList.CurrentRowIndex + 1 >= freqList.Rows.Count Then
                                        grdList.CurrentRowIndex = 0
                                    Else
                                        grdList.CurrentRowIndex += 1
                                    End If
                            End Select

                            SendList2Radio("LIST")
                        End If
                    Case inScanListPriority

                        'If in the List results, there is a priority sel [designated with a "*" in col 1, then
                        'scan thru those, altho there are 0 to several.
                        Dim srchNum As Integer
                        Dim strMemo As String
                        Dim wrapSearch As Boolean = False
                        ' A row counts as priority when its Name column starts with "*". +1
                        ' searches forward from the row after the current one. If nothing is
                        ' found, the wrap search from row 0 runs below.
                        If freqList.Rows.Count > 1 Then
                            Select Case vscMem.Value
                                Case 1
                                    If grdList.CurrentRowIndex < freqList.Rows.Count - 1 Then                   'Not at the last row
                                        For srchNum = grdList.CurrentRowIndex + 1 To freqList.Rows.Count - 1    'Check curr sel thru last
                                            strMemo = Convert.ToString(grdList.Item(srchNum, 1))                 'If Name col starts with "*"
                                            If InStr(strMemo, "*") = 1 Then                                     'it is a priority
                                                grdList.CurrentRowIndex = srchNum
                                                SendList2Radio("LIST")
                                                prioritySent = True
                                                Exit For
                                            End If
                                        Next srchNum
                                    End If                                                                      'End fo check
                                    ' Also set when the current row is the last one, where the
                                    ' forward loop is skipped entirely.
                                    wrapSearch = Not prioritySent
                                Case -1
                                    ' Stepping back only searches down to row 1. From row 0 or 1,
                                    ' or when that finds none, the search wraps from the last row
                                    ' down to the current row.
                                    If grdList.CurrentRowIndex > 1 Then                                         'If not at top (allow first row being pri)
                                        For srchNum = grdList.CurrentRowIndex - 1 To 1 Step -1                  'Search in reverse
                                            strMemo = Convert.ToString(grdList.Item(srchNum, 1))                 'If Name col starts with "*"
                                            If InStr(strMemo, "*") = 1 Then                                     'it is a priority
                                                grdList.CurrentRowIndex = srchNum
                                                SendList2Radio("LIST")
                                                prioritySent = True
                                                Exit For
                                            End If
                                        Next srchNum
                                    End If
                                    If Not prioritySent Then                                                    'Wrap from the last row
                                        ' This pass includes the current row, so when it is the
                                        ' only priority row it is sent again. Example: 6 rows,
                                        ' current 2, -1 checks row 1, then rows 5, 4, 3 and 2.
                                        For srchNum = freqList.Rows.Count - 1 To grdList.CurrentRowIndex Step -1
                                            strMemo = Convert.ToString(grdList.Item(srchNum, 1))                 'If Name col starts with "*"
                                            If InStr(strMemo, "*") = 1 Then                                     'it is a priority
                                                grdList.CurrentRowIndex = srchNum
                                                SendList2Radio("LIST")
                                                prioritySent = True
                                                Exit For
                                            End If
                                        Next srchNum
                                    End If                                                                      'End fo check
                            End Select

                            ' The forward wrap search takes the lowest-numbered priority row from 0
                            ' up to and including the current row.
                            If wrapSearch Then                                                                  'Continue from the top
                                ' Example: 6 rows, current 4, with the only priority at row 2. The
                                ' forward pass checks row 5 and finds none, then this pass picks
                                ' row 2.
                                For srchNum = 0 To grdList.CurrentRowIndex
                                    strMemo = Convert.ToString(grdList.Item(srchNum, 1))
                                    If InStr(strMemo, "*") = 1 Then
                                        grdList.CurrentRowIndex = srchNum
                                        SendList2Radio("LIST")
                                        prioritySent = True
                                        Exit For
                                    End If
                                Next srchNum
                            End If
                        End If

                End Select
            End If

            ' After a priority row is sent, the timers are left as they are. Otherwise, when
            ' on-line, the timeout is stopped and marked as reached. Polling is then re-enabled,
            ' whether on-line or off-line.
            If prioritySent Then
            Else
                If chkOnLine.Checked Then
                    tmrTimeout.Enabled = False
                    boTimeout = True
                End If

                EnableTmrPoll()
            End If
            ' Putting the bar back to 0 makes it act as a spin control, so each click arrives as
            ' exactly +1 or -1. The change this raises is ignored because boStepping is still set.
            vscMem.Value = 0
            boStepping = False
        End If

    End Sub

    ''' <summary>
    ''' Enables only the options menu for the selected tab and blanks the other captions. Tabs 0 and
    ''' 1 share Scan-Options, tab 2 gets Log, tab 3 List and tab 4 DX. Any other index leaves all
    ''' four disabled.
    ''' </summary>
    Private Sub tabCtrl_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tabCtrl.SelectedIndexChanged
        mnuScanOptions.Enabled = False
        mnuListOptions.Enabled = False
        mnuLogOptions.Enabled = False
        mnuDXOptions.Enabled = False

        Select Case tabCtrl.SelectedIndex
            Case 0, 1
                With mnuScanOptions
                    .Text = "     Scan-Options"
                    .Enabled = True
                End With
                With mnuListOptions
                    .Text = " "
                End With
                With mnuLogOptions
                    .Text = " "
                End With
                With mnuDXOptions
                    .Text = " "
                End With
            Case 2
                With mnuScanOptions
                    .Text = "  "
                End With
                With mnuListOptions
                    .Text = " "
                End With
                With mnuLogOptions
                    .Text = "Log-Options"
                    .Enabled = True
                End With
                With mnuDXOptions
                    .Text = " "
                End With
            Case 3
                With mnuScanOptions
                    .Text = "    "
                End With
                With mnuListOptions
                    .Text = " List-Options"
                    .Enabled = True
                End With
                With mnuLogOptions
                    .Text = " "
                End With
                With grdList
                    Try
                        .Select(.CurrentRowIndex)
                    Catch
                        'Error e.g. if clicked on a list entry and then changed tab back to control & list 
                        'when the list is empty
                    End Try
                End With
                With mnuDXOptions
                    .Text = " "
                End With
            Case 4
                With mnuScanOptions
                    .Text = " "
                End With
                With mnuListOptions
                    .Text = " "
                End With
                With mnuLogOptions
                    .Text = " "
                End With
                With mnuDXOptions
                    .Text = "DX-Options"
                    .Enabled = True
                End With
        End Select

        ' Settings are saved on every tab change once at least one radio is listed.
        If cboRadio.Items.Count > 0 Then
            SaveIniFile()
        End If
    End Sub

    ''' <summary>
    ''' No Handles clause here. It passes 1, so the tuned frequency is saved and EditList opens.
    ''' </summary>
    Private Sub btnCtrlSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        AddFreq2List(1)

    End Sub

    ''' <summary>
    ''' saveCurrent 0 (or negative) adds a blank row for editing (ADD). 1 fills the row from the
    ''' tuned frequency, then edits (SAVE). 2 fills it the same way without switching tabs or
    ''' editing, and stamps Notes with "Scan - " and the current UTC time. Values above 2 fill the
    ''' row but neither edit nor stamp.
    ''' </summary>
    Private Sub AddFreq2List(ByVal saveCurrent As Integer)
        If saveCurrent <> 2 Then tabCtrl.SelectedTab = tabList

        ' With a blank regKey, a list that already has three rows gets no new row, only the
        ' message.
        If Trim(regKey) = "" And freqList.Rows.Count >= 3 Then
            MsgBox("This program is not registered." & vbCr & _
                   "It is limited to 3 frequencies on the Frequency List." & vbCr & vbCr & _
                   "To register this program, visit" & vbCr & _
                   "www.jalnovan.com", , "DEMO VERSION LIMIT")
        Else
            With grdList
                ' newRow is a form field, not a local. Column 0 holds the 1-based row number, so
                ' the fourth row gets 4.
                newRow = freqList.NewRow
                freqList.Rows.Add(newRow)
                .CurrentRowIndex = freqList.Rows.Count - 1
                .Item(.CurrentRowIndex, 0) = .CurrentRowIndex + 1
                If saveCurrent > 0 Then
                    txtEditReturn.Text = "SAVE"
                    If btnCtrlScan.Text = "BECN" Then
                        ' In beacon mode, lblName is split at its first space: the first word goes
                        ' to Name and the rest to Notes. "ABC rest of text" gives "ABC" and "rest
                        ' of text". A label without a space goes entirely to Name. With
                        ' saveCurrent 2, Notes is later overwritten by the scan stamp.
                        .Item(.CurrentRowIndex, 1) = Trim(Mid(lblName.Text, 1, InStr(lblName.Text & " ", " ")))
                        .Item(.CurrentRowIndex, 9) = Trim(Mid(lblName.Text, InStr(lblName.Text & " ", " "), lblName.Text.Length))
                    End If
                    ' Whichever frequency box is visible holds the displayed frequency.
                    If txtFreqScroll.Visible Then
                        .Item(.CurrentRowIndex, 2) = txtFreqScroll.Text
                    Else
                        .Item(.CurrentRowIndex, 2) = txtFreq.Text
                    End If

                    .Item(.CurrentRowIndex, 3) = cboMode.Text
                    .Item(.CurrentRowIndex, 4) = ""
                    .Item(.CurrentRowIndex, 5) = ""

                    .Item(.CurrentRowIndex, 6) = cboToneType.Text
                    ' Chosen by index, not text: 1 and 2 store the tone, 3 stores the DCS code,
                    ' and anything else leaves column 7 blank.
                    Select Case cboToneType.SelectedIndex
                        Case 1, 2
                            .Item(.CurrentRowIndex, 7) = cboTone.Text
                        Case 3
                            .Item(.CurrentRowIndex, 7) = cboDCS.Text
                        Case Else
                            .Item(.CurrentRowIndex, 7) = ""
                    End Select

                Else
                    txtEditReturn.Text = "ADD"
                End If

                ' Only the model named here carries a filter value. Every other model gets the
                ' fixed text "Name" in column 8.
                If cboModel.Text = "PCR1000" Then
                    .Item(.CurrentRowIndex, 8) = cboFilter.Text
                Else
                    .Item(.CurrentRowIndex, 8) = "Name"
                End If

                If saveCurrent < 2 Then
                    EditList()
                ElseIf saveCurrent = 2 Then
                    .Item(.CurrentRowIndex, 9) = "Scan - " & Date.UtcNow
                End If

                lblListModified.Visible = True
                boListModified = True
            End With
        End If
    End Sub

    ''' <summary>
    ''' Swaps only the first decimal separator, to the one selected by mnuDecimalComma. "145.500"
    ''' becomes "145,500" in comma mode, and the reverse otherwise. A second separator is left
    ''' unchanged. Any exception empties the caller's string, which is passed ByRef.
    ''' </summary>
    Private Sub ChkDecimalFormat(ByRef temp As String)
        Try
            If mnuDecimalComma.Checked Then                     'French/Deutsch - allowing both for translating between

                If InStr(temp, ".") > 0 Then Mid(temp, InStr(temp, "."), 1) = ","
            Else
                If InStr(temp, ",") > 0 Then Mid(temp, InStr(temp, ","), 1) = "."
            End If
        Catch
            temp = ""
        End Try

    End Sub

    Private Sub cboListRxMode_SelectedIndexChanged( _
    ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles cboListRxMode.SelectedIndexChanged

        ' The tone type controls show only for FM, compared trimmed and in upper case. Hiding them
        ' does not clear their value.
        Select Case UCase(Trim(cboListRxMode.Text))
            Case "FM"
                cboListToneType.Visible = True
                lblListTnType.Visible = True
            Case Else
                cboListToneType.Visible = False
                lblListTnType.Visible = False
        End Select

    End Sub

    ''' <summary>
    ''' Refresh draws the list tab before EditList runs.
    ''' </summary>
    Private Sub btnCtrlEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCtrlEdit.Click
        txtEditReturn.Text = "EDIT"
        tabCtrl.SelectedTab = tabList
        tabCtrl.Refresh()
        EditList()

    End Sub

    Private Sub btnEditSend2Radio_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEditSend2Radio.Click
        SendList2Radio("EDIT")
    End Sub

    ''' <summary>
    ''' Resets receive state: no reply expected, buffer emptied, timeout treated as already reached,
    ''' both timers stopped. Callers restart polling through EnableTmrPoll.
    ''' </summary>
    Private Sub DisablePolling()
        inExpectedRx = 0
        boTimeout = True
        stRxBuff = ""
        tmrPoll.Enabled = False
        tmrTimeout.Enabled = False
    End Sub

    Private Sub btnCtrlScan_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCtrlScan.Click
        ToggleScanMode()
    End Sub

    ''' <summary>
    ''' Beacon scanning is allowed off-line; every other type needs the on-line box checked. Setting
    ''' the text to "SCAN" makes SetScanMode take the scan-type path instead of staying in beacon
    ''' mode. So a press while a beacon scan runs (inScanning non-zero) stops it, and a press while
    ''' idle starts it.
    ''' </summary>
    Private Sub ToggleScanMode()
        If Not chkOnLine.Checked And cboScanType.SelectedIndex <> inScanBeacon Then
            MsgBox("You must be On-line to scan " & cboScanType.Text & ".", , "Off-line")
        Else
            If cboScanType.SelectedIndex = inScanBeacon Then btnCtrlScan.Text = "SCAN"
            SetScanMode(True)
            EnableTmrPoll()
        End If
    End Sub

    ''' <summary>
    ''' mode True starts a scan of the selected type, or stops one that is already running. mode
    ''' False always stops. btnCtrlScan.Text doubles as state: "BECN", "DX" and "SCAN" while
    ''' scanning, "Scan" when idle.
    ''' </summary>
    Private Sub SetScanMode(ByVal mode As Boolean)
        'Routine to UnSqHold or Un-Pause or SqStop or Scan
        'mode False for UnSq Head/Pause and Mtr Stop/Pause
        '     True  for Scan or Beacon (change .text use as flag within routine)

        Static WORKING As Boolean
        ' WORKING blocks nested calls, such as ones raised through DoEvents or control events
        ' below. A nested call returns without doing anything.
        If WORKING Then
        Else
            WORKING = True

            ' Every call starts from sequential mode with the scope hidden. Only the search-scan
            ' path switches back to streaming.
            SetPCRMode(False)                       'Set PCR in Sequential Mode

            pnlScope.Visible = False                'Disable Scope
            Dim currHzBeacon As String
            Dim band As Integer
            Dim beaconScan As Boolean = False
            Dim scanOn As Boolean = False


            ' Off-line with a non-beacon type skips ahead with scanOn False, so the stop block
            ' below runs.
            If Not chkOnLine.Checked And cboScanType.SelectedIndex <> inScanBeacon Then
            Else

                ' Polling and both timers are halted while the mode changes. EnableTmrPoll at the
                ' end restarts them.
                DisablePolling()
                If mode Then
                    If btnCtrlScan.Text = "BECN" Then
                        'Stay in Beacon Mode
                        beaconScan = True
                    Else
                        'Scan or Search Mode
                        btnCtrlScan.Text = "SCAN"

                        ' 0 means idle. Any other value means a scan is running, and this press
                        ' falls to Case Else, leaving scanOn False so the stop block runs.
                        Select Case inScanning
                            Case 0                          'Change to SCAN Mode (not in scan mode)

                                Select Case cboScanType.SelectedIndex

                                    Case inScanDXClstr      'DXCluster
                                        ' A running tmrSocDX is taken as a live cluster
                                        ' connection. Otherwise DXClstrConn(True) is tried, and
                                        ' the scan starts only if the timer runs afterwards; if it
                                        ' doesn't, the stop block runs.
                                        If tmrSocDX.Enabled Then
                                            btnCtrlScan.Text = "DX"         'Add flag for on scanning DX
                                            chkDXClstrScan4DX.Checked = True

                                            lblName.Text = stDefaultName
                                            SetScanNote("Waiting for DX Cluster")

                                            mnuUnSqHold.Checked = False
                                            mnuUnSqPause.Checked = False
                                            mnuUnSqStop.Checked = False
                                            mnuSMtrHold.Checked = False
                                            mnuSMtrPause.Checked = False
                                            mnuSMtrStop.Checked = False
                                            scanOn = True
                                        Else
                                            DXClstrConn(True)
                                            If tmrSocDX.Enabled Then
                                                btnCtrlScan.Text = "DX"         'Add flag for on scanning DX
                                                chkDXClstrScan4DX.Checked = True

                                                lblName.Text = stDefaultName
                                                SetScanNote("Waiting for DX Cluster")

                                                mnuUnSqHold.Checked = False
                                                mnuUnSqPause.Checked = False
                                                mnuUnSqStop.Checked = False
                                                mnuSMtrHold.Checked = False
                                                mnuSMtrPause.Checked = False
                                                mnuSMtrStop.Checked = False
                                                scanOn = True
                                            End If
                                        End If

                                    Case inScanBeacon       'Beacon
                                        beaconScan = True

                                    Case inScanScope, inScanSeek
                                        ' Set to 1 for the SetScope call, then replaced by -1 in
                                        ' the scanOn block below.
                                        inScanning = 1
                                        SetScope()
                                        scanOn = True

                                    Case Else           'Other Search type Scan
                                        If cboScanType.SelectedIndex = inScanRange Then
                                            ' The note shows the first nine characters of the
                                            ' start and end fields.
                                            SetScanNote("Scan: " & Trim(Mid(txtScanStart.Text, 1, 9)) & "-" & Trim(Mid(txtScanEnd.Text, 1, 9)))
                                        Else
                                            SetScanNote("")
                                        End If
                                        ' The poll interval is half the scan speed, by integer
                                        ' division: 300 gives 150. Beacon uses a fixed 200, and
                                        ' stopping uses inPollSpeed \ 2.
                                        tmrPoll.Interval = inScanSpeed \ 2
                                        chkDXClstrScan4DX.Checked = False

                                        'Display Screen Control
                                        If pnlCallLookUp.Visible Then
                                            mnuDXAutoCallLookup.Checked = False
                                            pnlCallLookUp.Visible = False
                                        End If

                                        SetPCRMode(True)            'Set to Streaming Mode
                                        scanOn = True
                                End Select

                            Case Else                                               'Already in scan mode: stop scanning

                        End Select

                    End If

                    If beaconScan Then
                        ' Wraps the band index into 9..13: below 9 goes to 13, above 13 goes to 9.
                        ' band is then 0..4 into beaconFreq; for example, index 5 becomes 13,
                        ' which gives band 4.
                        If cboBand.SelectedIndex < 9 Then cboBand.SelectedIndex = 13
                        If cboBand.SelectedIndex > 13 Then cboBand.SelectedIndex = 9
                        btnCtrlScan.Text = "BECN"
                        chkDXClstrScan4DX.Checked = False
                        tmrPoll.Interval = 200

                        band = cboBand.SelectedIndex - 9
                        ' Any failure inside this block is ignored, and the beacon scan is still
                        ' marked on.
                        Try
                            currHzBeacon = Convert.ToString(beaconFreq.Item(band))
                            SelectBand(currHzBeacon)

                            cboMode.Text = "CW"
                            txtFreqScroll.Text = currHzBeacon
                            txtFreq.Text = ""
                            txtFreqScroll.Visible = True
                            TxFreq(currHzBeacon)          'Display when txtFreqScroll is visible

                            CalcBeaconPtr()

                            mnuUnSqHold.Checked = False
                            mnuUnSqPause.Checked = False
                            mnuUnSqStop.Checked = False
                            mnuSMtrHold.Checked = False
                            mnuSMtrPause.Checked = False
                            mnuSMtrStop.Checked = False
                        Catch
                            'Best not to care at this moment....
                        End Try
                        scanOn = True
                    End If

                End If

                If scanOn Then
                    chkBandSpread.Checked = False

                    ' -1 marks a running scan for the rest of the form, replacing the 1 used for
                    ' the scope.
                    inScanning = -1                                     'Global - Change to SCAN Mode
                    btnCtrlScan.BackColor = System.Drawing.Color.Red
                    btnCtrlScan.ForeColor = System.Drawing.Color.White
                    lblNotes.Text = stScanNote

                    ' All three frequencies are unformatted to whole numbers. If the displayed one
                    ' lies outside start..end (both ends count as inside), the display switches to
                    ' txtFreq at the range start. Example: start 100000, end 200000, current
                    ' 250000 restarts at 100000.
                    If cboScanType.SelectedIndex = inScanRange Then     'Check on Status of Freq Display on being within range
                        Dim endHzRng As Double
                        Dim beginHzRng As Double
                        Dim currHzRng As Double
                        Dim stRng As String

                        stRng = txtScanEnd.Text
                        UnformatFreq(stRng)
                        endHzRng = Convert.ToInt64(stRng)
                        stRng = txtScanStart.Text            'Check on Current Freq Disp within Range
                        UnformatFreq(stRng)
                        beginHzRng = Convert.ToInt64(stRng)

                        If txtFreqScroll.Visible Then
                            stRng = txtFreqScroll.Text
                        Else
                            stRng = txtFreq.Text
                        End If
                        UnformatFreq(stRng)
                        currHzRng = Convert.ToInt64(stRng)

                        If currHzRng < beginHzRng Or currHzRng > endHzRng Then
                            txtFreqScroll.Visible = False       'Use Coarse to Move Freq
                            txtFreq.Text = txtScanStart.Text    'If seq. scanning,
                        End If                                  'lets start at bottom of range 
                    End If
                End If
            End If

            ' Returns everything to idle: scope reset, green "Scan" button, poll speed restored,
            ' note cleared.
            If Not scanOn Then

                'Scan seek mode
                inScanning = 0
                SetScope()
                btnCtrlScan.Text = "Scan"
                btnCtrlScan.BackColor = System.Drawing.Color.LightGreen
                btnCtrlScan.ForeColor = System.Drawing.Color.Black
                tmrPoll.Interval = inPollSpeed \ 2
                stScanNote = ""
                chkDXClstrScan4DX.Checked = False

            End If

            ' The timeout interval tracks the poll interval. DoEvents lets pending UI events run,
            ' while WORKING keeps them from re-entering this method.
            If chkOnLine.Checked Then
                Try
                    tmrTimeout.Interval = tmrPoll.Interval
                    Application.DoEvents()
                Catch
                End Try
            End If

            EnableTmrPoll()

            WORKING = False
        End If

    End Sub

    ''' <summary>
    ''' Sends one of two mode commands, records the choice in boStreaming, then calls DelayTime(100)
    ''' before anything else is sent.
    ''' </summary>
    Private Sub SetPCRMode(ByVal streamMode As Boolean)
        If streamMode Then
            TxPCRMsg("G301")                        'Streaming Mode for PCR1000
            boStreaming = True
        Else
            TxPCRMsg("G300")                        'Set PCR to SEQ (non-streaming) Mode
            boStreaming = False
        End If

        DelayTime(100)

    End Sub
    ''' <summary>
    ''' Draws the 256 scope bins across picScope, the tuned frequency in the middle; a column
    ''' narrower than its bins shows their highest. The bottom of vscScopeSens (8) shows the full
    ''' 0-255 range; each step up doubles the gain.
    ''' </summary>
    Private Sub picScope_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles picScope.Paint
        Dim x, inBin, inHeight As Integer
        ' The bin value that fills the full height: sensitivity 8 gives 256, and 7 gives 128.
        Dim inFull As Integer = 1 << vscScopeSens.Value
        Dim scopePen As New Pen(Color.Lime)

        With picScope
            For x = 0 To .Width - 1
                inHeight = 0
                ' Column x covers bins x*N\W through ((x+1)*N-1)\W. With N 256 and W 128, column 3
                ' covers bins 6 and 7. When W exceeds N, neighbouring columns share a bin. Heights
                ' are capped at .Height; for example, H 100, inFull 128 and a bin of 64 give 50.
                For inBin = (x * arPCRScope.Count) \ .Width To ((x + 1) * arPCRScope.Count - 1) \ .Width
                    inHeight = Math.Max(inHeight, Math.Min(.Height, (Convert.ToInt32(arPCRScope(inBin)) * .Height) \ inFull))
                Next
                e.Graphics.DrawLine(scopePen, x, .Height, x, .Height - inHeight)
            Next
            ' A 6-pixel red tick at the middle column marks the tuned frequency.
            e.Graphics.DrawLine(Pens.Red, .Width \ 2, 0, .Width \ 2, 6)
        End With
        ' Only the pen created here is disposed; the shared Pens.Red is not.
        scopePen.Dispose()
    End Sub

    ''' <summary>
    ''' A tap on the scope tunes to that point, its offset from the middle in half spans.
    ''' </summary>
    Private Sub picScope_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picScope.Click
        ' The click args are cast to MouseEventArgs for the position. With a width of 200, x 150
        ' gives 0.5, x 0 gives -1, and the right edge gives nearly +1.
        Dim inX As Integer = CType(e, MouseEventArgs).X
        SetScopeFreq(CSng(inX - picScope.Width \ 2) / (picScope.Width \ 2))
    End Sub

    ''' <summary>
    ''' "-" shows each sweep as it comes, "^" holds every bin's peak.
    ''' </summary>
    Private Sub btnScopeHold_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnScopeHold.Click
        ' The caption and colour are the only state this button toggles.
        If btnScopeHold.Text = "-" Then
            btnScopeHold.Text = "^"
            btnScopeHold.BackColor = Color.Yellow
        Else
            btnScopeHold.Text = "-"
            btnScopeHold.BackColor = Color.LightGreen
        End If
    End Sub

    Private Sub vscScopeSens_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles vscScopeSens.ValueChanged
        ' Invalidate repaints the scope so the new gain shows at once.
        picScope.Invalidate()
    End Sub


End Class
