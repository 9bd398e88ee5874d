Imports SerialNET                                           'To use SerialNET version 1.30Beta
Imports Microsoft.Win32                                     'Access Registry Key
Imports System.Threading                                    'Control Time-DateStamps & Interrupts
Imports System.Data.OleDb
Imports System.IO                                           'Enable File Writing

Partial Public Class CTR
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' True while the controls are usable; ProcessLock switches it.
    ''' </summary>
    Private blUnlocked As Boolean = True

#Region "UI Controls - Core"

    Private Sub SaveLogFile()
        Dim ndx, rowCnt, hourNum As Integer
        Dim strFieldData, strDate1, strTime As String

        Dim saveStr As System.IO.StreamWriter
        Dim yr, mo, dt As String 'used to store parsed components of date
        Dim delim1, delim2 As Integer
        Dim rowStr, hoursStr, minsStr As String

        With saveFileDialog
            .Filter = "Log Files (*.adi)|*.adi"
            .FileName = stLogFileName
            ' The directory is set only for a known earlier name, because Path.GetDirectoryName
            ' throws on an empty string.
            If stLogFileName.Length > 0 Then .InitialDirectory = Path.GetDirectoryName(stLogFileName)
            ' Cancel returns before any file is created, so the log-modified flag and the stored
            ' name stay as they were.
            If .ShowDialog() = DialogResult.Cancel Then Exit Sub
            If .FileName.Length > 0 Then
                ' A file that cannot be written leaves the log and its modified mark as they were.
                Try
                    saveStr = File.CreateText(.FileName)
                Catch
                    MsgBox("Failed to open " & .FileName, 0, "File Open Fail")
                    Exit Sub
                End Try
                saveStr.WriteLine(stDefaultName & " " & stVersion & " Log File (ADIF v1.00 Format)")
                saveStr.WriteLine("CTR is (C)2005 by Alex Example - X0EXA")
                If txtUser.Text.Length > 0 Then
                    saveStr.WriteLine("Log for Amateur Radio Station " & txtUser.Text)
                End If
                saveStr.WriteLine("Saved: " & DateTime.UtcNow)
                ' ADIF treats everything before <EOH> as free header text, so these lines need no
                ' tags.
                saveStr.WriteLine("<EOH>")
                saveStr.WriteLine(" ")
                'writes out data in ADIF format for compatibility with loggers
                For rowCnt = 0 To logList.Rows.Count - 1            'select line from CTR log table
                    rowStr = ""                                     'default blank output
                    For ndx = 0 To 20 'select cell from grid (0 to 20 selects all cells)
                        ' Convert.ToString turns a DBNull or Nothing cell into an empty string, so
                        ' it falls into the empty-field branch.
                        strFieldData = Trim(Convert.ToString(grdLog.Item(rowCnt, ndx))) 'assign data from grid
                        ' An empty cell writes no tag at all, rather than a tag with length 0.
                        If strFieldData = "" Then
                        Else
                            Select Case ndx
                                Case 0 'parse date and rewrite in required YYYYMMDD format
                                    rowStr = rowStr & "<QSO_DATE:"
                                    ' Slash is tried first, then dot, then dash. The first and
                                    ' last occurrence of the chosen character bound the middle
                                    ' field. Time uses colons, so it does not disturb this search.
                                    delim1 = InStr(strFieldData, "/")
                                    If delim1 > 0 Then
                                        delim2 = InStrRev(strFieldData, "/")
                                    Else
                                        delim1 = InStr(strFieldData, ".")
                                        If delim1 > 0 Then
                                            delim2 = InStrRev(strFieldData, ".")
                                        Else
                                            delim1 = InStr(strFieldData, "-")
                                            If delim1 > 0 Then
                                                delim2 = InStrRev(strFieldData, "-")
                                            Else
                                                MsgBox("Unknown Date Format - must use [/], [.], or [-] format." & Chr(13) & "Unable to save log file.", 0, "Date Format Error")
                                                ' The jump skips the rows that are left. Rows
                                                ' already written stay in the file, and the file is
                                                ' still closed, but the log stays marked modified.
                                                GoTo closeSaveFile
                                            End If
                                        End If
                                    End If
                                    If mnuMMDDYYYY.Checked Then         'parse data using MMDDYYYY format (default)
                                        ' In M/D/Y order the day sits between the two delimiters
                                        ' and the month before the first. "3/7/2005" gives delim1
                                        ' 2 and delim2 4, so dt "07", mo "03", yr "2005" and
                                        ' <QSO_DATE:8>20050307.
                                        dt = Mid(strFieldData, delim1 + 1, delim2 - 1 - delim1)
                                        If dt.Length = 1 Then
                                            dt = "0" & dt
                                        End If
                                        mo = Mid(strFieldData, 1, delim1 - 1)
                                        If mo.Length = 1 Then
                                            mo = "0" & mo
                                        End If
                                        ' The year is the four characters after the last
                                        ' delimiter, so the log must hold four-digit years.
                                        yr = Mid(strFieldData, delim2 + 1, 4)
                                    ElseIf mnuDDMMYYYY.Checked Then     'parse data with DDMMYYYY format
                                        mo = Mid(strFieldData, delim1 + 1, delim2 - 1 - delim1)
                                        If mo.Length = 1 Then
                                            mo = "0" & mo
                                        End If
                                        dt = Mid(strFieldData, 1, delim1 - 1)
                                        If dt.Length = 1 Then
                                            dt = "0" & dt
                                        End If
                                        yr = Mid(strFieldData, delim2 + 1, 4)
                                    ElseIf mnuYYYYMMDD.Checked Then     'parse data with YYYYMMDD format
                                        yr = Mid(strFieldData, 1, 4)
                                        mo = Mid(strFieldData, delim1 + 1, delim2 - 1 - delim1)
                                        If mo.Length = 1 Then
                                            mo = "0" & mo
                                        End If
                                        ' Trim is needed because a one-digit day is followed by
                                        ' the space before the time. "2005/3/7 2:05" reads "7 ",
                                        ' which becomes "07".
                                        dt = Trim(Mid(strFieldData, delim2 + 1, 2))
                                        If dt.Length = 1 Then
                                            dt = "0" & dt
                                        End If
                                    ElseIf mnuYYYYDDMM.Checked Then     'parse data in YYYYDDMM format
                                        yr = Mid(strFieldData, 1, 4)
                                        dt = Mid(strFieldData, delim1 + 1, delim2 - 1 - delim1)
                                        If dt.Length = 1 Then
                                            dt = "0" & dt
                                        End If
                                        mo = Trim(Mid(strFieldData, delim2 + 1, 2))
                                        If mo.Length = 1 Then
                                            mo = "0" & mo
                                        End If
                                    End If
                                    strDate1 = yr & mo & dt         'rewrite date to log file
                                    ' Every ADIF field is written as <TAG:length>data. The length
                                    ' is counted from the text actually written, so it always
                                    ' matches the data that follows.
                                    rowStr = rowStr & strDate1.Length & ">" & strDate1
                                    delim1 = InStr(strFieldData, ":") 'parse time and rewrite to log file in HHMMSS format
                                    delim2 = InStrRev(strFieldData, ":") 'parse time and rewrite to log file in HHMMSS format
                                    rowStr = rowStr & "<TIME_ON:"
                                    ' The hour is the text between the first space and the first
                                    ' colon, so date and time must be separated by one space. For
                                    ' "3/7/2005 2:05:09 PM" the space is at 9 and the colon at 11,
                                    ' giving "2".
                                    hoursStr = Mid(strFieldData, InStr(strFieldData, " ") + 1, delim1 - InStr(strFieldData, " ") - 1)
                                    ' Any P in the field means afternoon and any A means morning,
                                    ' so 2 PM gives 14 and 12 PM stays 12. 12 AM becomes 00, and
                                    ' an hour with neither letter is kept as a 24-hour value.
                                    If InStr(UCase(strFieldData), "P") > 0 Then 'use pm time scale to convert hours
                                        hourNum = Convert.ToInt32(hoursStr) + 12
                                        If hourNum = 24 Then 'if pm and noon time, keep as 12
                                            hoursStr = "12"
                                        Else
                                            hoursStr = Convert.ToString(hourNum)
                                        End If
                                    ElseIf InStr(UCase(strFieldData), "A") > 0 Then
                                        hourNum = Convert.ToInt32(hoursStr)
                                        If hourNum = 12 Then 'if am and midnight time, 12 converted to 00
                                            hoursStr = "00"
                                        End If
                                    End If 'condition hours format for leading zeroes
                                    If hoursStr.Length = 1 Then hoursStr = "0" & hoursStr
                                    minsStr = Mid(strFieldData, delim1 + 1, 2)
                                    ' Minutes follow the first colon and seconds follow the last,
                                    ' so the example above writes <TIME_ON:6>140509.
                                    strTime = hoursStr & minsStr & Mid(strFieldData, delim2 + 1, 2) 'seconds taken from list time
                                    rowStr = rowStr & strTime.Length & ">" & strTime
                                Case 1              'extract call sign from list
                                    rowStr = rowStr & "<CALL:" & strFieldData.Length & ">" & strFieldData
                                Case 2              'extract 11 digit Frequency from list and shorten to 7 digits
                                    If InStrRev(strFieldData, ".") > 4 Then
                                        ' The cut keeps all but the fourth character from the end,
                                        ' so it only removes the second dot when the field ends in
                                        ' a dot and three digits: 14.195.000 (length 10, last dot
                                        ' at 7) becomes 14.195000. The > 4 test leaves single-dot
                                        ' values such as 144.390 (dot at 4) unchanged.
                                        strFieldData = Mid(strFieldData, 1, strFieldData.Length - 4) & Mid(strFieldData, strFieldData.Length - 2, 3)
                                    End If
                                    rowStr = rowStr & "<FREQ:" & strFieldData.Length & ">" & strFieldData
                                Case 3              'extract Mode from list
                                    rowStr = rowStr & "<MODE:" & strFieldData.Length & ">" & strFieldData
                                Case 4              'extract Tx Power from list
                                    ' When the value contains a space after its first character,
                                    ' only the part before the first space is kept, so "100 W"
                                    ' becomes 100.
                                    If InStr(UCase(strFieldData), " ") > 1 Then 'bug bypass patch for older versions
                                        strFieldData = Trim(Mid(strFieldData, 1, InStr(strFieldData, " ")))
                                    End If
                                    rowStr = rowStr & "<TX_PWR:" & strFieldData.Length & ">" & strFieldData
                                Case 5 'extract RSTTo from list
                                    rowStr = rowStr & "<RST_SENT:" & strFieldData.Length & ">" & strFieldData
                                Case 6 'extract RSTFrom from list
                                    rowStr = rowStr & "<RST_RCVD:" & strFieldData.Length & ">" & strFieldData
                                Case 7 'extract Name from list
                                    rowStr = rowStr & "<NAME:" & strFieldData.Length & ">" & strFieldData
                                Case 8 'extract QTH from list
                                    rowStr = rowStr & "<QTH:" & strFieldData.Length & ">" & strFieldData
                                Case 9  'extract Comments
                                    rowStr = rowStr & "<COMMENTS:" & strFieldData.Length & ">" & strFieldData
                                Case 10 'extract QSL Sent Status
                                    ' QSL status is always one character. Only YES, in any case,
                                    ' writes Y, and any other non-empty text writes N.
                                    rowStr = rowStr & "<QSL_SENT:1>"
                                    If UCase(strFieldData) = "YES" Then
                                        rowStr = rowStr & "Y"
                                    Else
                                        rowStr = rowStr & "N"
                                    End If
                                Case 11 'extract QSL Rcvd Status
                                    rowStr = rowStr & "<QSL_RCVD:1>"
                                    If UCase(strFieldData) = "YES" Then
                                        rowStr = rowStr & "Y"
                                    Else
                                        rowStr = rowStr & "N"
                                    End If
                                Case 12 'extract Band
                                    rowStr = rowStr & "<BAND:" & strFieldData.Length & ">" & strFieldData
                                Case 13 'extract Operator
                                    rowStr = rowStr & "<OPERATOR:" & strFieldData.Length & ">" & strFieldData
                                Case 14 'extract Contest ID
                                    rowStr = rowStr & "<CONTEST_ID:" & strFieldData.Length & ">" & strFieldData
                                Case 15 'extract Serial #Sent
                                    rowStr = rowStr & "<STX:" & strFieldData.Length & ">" & strFieldData
                                Case 16 'extract Serial #Rcvd
                                    rowStr = rowStr & "<SRX:" & strFieldData.Length & ">" & strFieldData
                                Case 17
                                    ' A custom column is written only when its tag box has a name.
                                    ' Otherwise its data is dropped. The tag is trimmed and
                                    ' upper-cased, and the length comes from the cell data.
                                    If txtLogEditTag1.Text <> "" Then
                                        rowStr = rowStr & "<" & UCase(Trim(txtLogEditTag1.Text)) & ":" & strFieldData.Length & ">" & strFieldData
                                    End If
                                Case 18
                                    If txtLogEditTag2.Text <> "" Then
                                        rowStr = rowStr & "<" & UCase(Trim(txtLogEditTag2.Text)) & ":" & strFieldData.Length & ">" & strFieldData
                                    End If
                                Case 19
                                    If txtLogEditTag3.Text <> "" Then
                                        rowStr = rowStr & "<" & UCase(Trim(txtLogEditTag3.Text)) & ":" & strFieldData.Length & ">" & strFieldData
                                    End If
                                Case 20
                                    If txtLogEditTag4.Text <> "" Then
                                        rowStr = rowStr & "<" & UCase(Trim(txtLogEditTag4.Text)) & ":" & strFieldData.Length & ">" & strFieldData
                                    End If
                            End Select
                        End If 'to write complete line to save file on a single line
                    Next 'increments cell counter
                    ' A row whose cells are all empty writes no record and no <EOR>.
                    Select Case Trim(rowStr)
                        Case ""     'ignores empty lines
                        Case Else
                            saveStr.WriteLine(rowStr & "<EOR>")
                            saveStr.WriteLine(" ")
                    End Select
                Next 'increments row counter
            End If     'to print all data with column ID tag followed with a return
closeSaveFile:
            saveStr.Flush() 'assure last data output to file buffer
            saveStr.Close() 'close the file after flushing buffer
            ' A save cut short by a date error leaves the log's name and modified mark as they were.
            If rowCnt < logList.Rows.Count Then Exit Sub
            lblLogName.Text = .FileName 'post new file name
            lblLogModified.Visible = False
            boLogModified = False 'resets log flag to false
            ' The chosen path is stored and written by SaveIniFile, so the next save starts from
            ' it.
            stLogFileName = saveFileDialog.FileName
            SaveIniFile()
        End With
    End Sub

    Private Sub mnuMMDDYYYY_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMMDDYYYY.Click
        ' Exactly one date-format item stays checked. SaveLogFile parses dates by whichever one it
        ' finds, and SaveIniFile stores the choice.
        mnuMMDDYYYY.Checked = True
        mnuDDMMYYYY.Checked = False
        mnuYYYYMMDD.Checked = False
        mnuYYYYDDMM.Checked = False
        SaveIniFile()
    End Sub

    Private Sub mnuDDMMYYYY_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDDMMYYYY.Click
        mnuMMDDYYYY.Checked = False
        mnuDDMMYYYY.Checked = True
        mnuYYYYMMDD.Checked = False
        mnuYYYYDDMM.Checked = False
        SaveIniFile()
    End Sub

    Private Sub mnuYYYYMMDD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuYYYYMMDD.Click
        mnuMMDDYYYY.Checked = False
        mnuDDMMYYYY.Checked = False
        mnuYYYYMMDD.Checked = True
        mnuYYYYDDMM.Checked = False
        SaveIniFile()
    End Sub

    Private Sub mnuYYYYDDMM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuYYYYDDMM.Click
        mnuMMDDYYYY.Checked = False
        mnuDDMMYYYY.Checked = False
        mnuYYYYMMDD.Checked = False
        mnuYYYYDDMM.Checked = True
        SaveIniFile()
    End Sub

    ''' <summary>
    ''' One decimal separator stays checked; list offsets follow it.
    ''' </summary>
    Private Sub mnuDecimalPeriod_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDecimalPeriod.Click
        mnuDecimalPeriod.Checked = True
        mnuDecimalComma.Checked = False
        mnuDecimalEquals.Text = "Decimal = ."
        SaveIniFile()
    End Sub

    Private Sub mnuDecimalComma_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDecimalComma.Click
        mnuDecimalPeriod.Checked = False
        mnuDecimalComma.Checked = True
        mnuDecimalEquals.Text = "Decimal = ,"
        SaveIniFile()
    End Sub

    Private Sub cboHistory_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboHistory.SelectedIndexChanged
        Try
            ' The history item holds the frequency in its first 12 characters and the mode in
            ' characters 13 to 22. Nothing is applied while offline or for an empty item.
            If chkOnLine.Checked = True And Convert.ToString(cboHistory.Items(cboHistory.SelectedIndex)).Length > 0 Then
                txtFreqScroll.Text = Mid(Convert.ToString(cboHistory.Items(cboHistory.SelectedIndex)), 1, 12)
                txtFreqScroll.Visible = True
                inHistoryTimer = inMaxHistoryTimer
                Try 'select history mode 
                    Dim selMode As String = Trim(Mid(Convert.ToString(Me.cboHistory.Items(cboHistory.SelectedIndex)), 13, 10))
                    ' A mode of one character or less leaves cboMode unchanged.
                    If selMode.Length > 1 Then cboMode.Text = selMode
                Catch
                End Try
            End If
        Catch
        End Try
    End Sub

    Private Sub btnLock_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLock.Click
        ProcessLock()
    End Sub

    Private Sub ProcessLock()
        With btnLock
            ' The button text shows the action a click will take. Clicking "Lock" sets blUnlocked
            ' False, which disables every control below.
            If .Text = "Lock" Then
                blUnlocked = False
                .Text = "Unlock"
                .BackColor = Color.Red
                .ForeColor = Color.White
            Else
                blUnlocked = True
                .Text = "Lock"
                .BackColor = Color.LightGreen
                .ForeColor = Color.Black
            End If
        End With

        btnVFO.Enabled = blUnlocked                 'vfoA/vfoB button
        btnAB.Enabled = blUnlocked                  'A=>B button
        btnCtrlSave.Enabled = blUnlocked            'ctrl Save button
        btnCtrlEdit.Enabled = blUnlocked            'ctrl CB-Cnts button
        btnCtrlLog.Enabled = blUnlocked             'ctrl log button
        vscBand.Enabled = blUnlocked                'band up/dn
        txtFreq.Enabled = blUnlocked                'main freq box
        txtFreqScroll.Enabled = blUnlocked          'bandscope vfo data
        vscMem.Enabled = blUnlocked                 'mem up/dn
        cboBand.Enabled = blUnlocked                'band select
        hscCoarse.Enabled = blUnlocked              'coarse frequency
        chkBandSpread.Enabled = blUnlocked        'band spread switch
        vsc1m.Enabled = blUnlocked
        vsc100k.Enabled = blUnlocked
        vsc10k.Enabled = blUnlocked
        vsc1000.Enabled = blUnlocked
        vsc100.Enabled = blUnlocked
        vsc10.Enabled = blUnlocked
        ' cboMode is re-enabled only when chkUseCBOMode is checked, matching
        ' chkUseCBOMode_CheckStateChanged.
        If chkUseCBOMode.Checked = True Then
            cboMode.Enabled = blUnlocked                 'disable mode change
        End If
        chkUseCBOMode.Enabled = blUnlocked
        cboHistory.Enabled = blUnlocked                 'disable history changes
        cboScanType.Enabled = blUnlocked         'scan type selection
        cboSliderRes.Enabled = blUnlocked         'cursor speed selection
        cboToneType.Enabled = blUnlocked         'tone control
        cboTone.Enabled = blUnlocked         'tone control
        cboDCS.Enabled = blUnlocked         'tone control
        btnPlayWav.Enabled = blUnlocked           'play wav button
        tabList.Enabled = blUnlocked                'spot screen
        tabLog.Enabled = blUnlocked                    'log screen
        tabDX.Enabled = blUnlocked         'dx- screen
        chkOnLine.Enabled = blUnlocked           'Connect Button
        ' The port box is changed only while offline. While connected it is left as it is.
        If chkOnLine.Checked = False Then cboRadio.Enabled = blUnlocked                      'Port Select box
        cboFilter.Enabled = blUnlocked              'Filter Select
        prgVolume.Enabled = blUnlocked              'percent bars
        prgSquelch.Enabled = blUnlocked             'percent bars
        prgIFShift.Enabled = blUnlocked             'percent bars
        prgDSP.Enabled = blUnlocked                 'percent bars
        btnBtnBar.Enabled = blUnlocked              'tool bar button
        picBtnBar.Enabled = blUnlocked                 'tool bar button
    End Sub


#End Region

#Region "Call History"

    Private Sub chkUseCBOMode_CheckStateChanged(sender As Object, e As EventArgs) Handles chkUseCBOMode.CheckedChanged
        cboMode.Enabled = chkUseCBOMode.Checked
    End Sub

#End Region

#Region "Spot Alert & Wav File Support"

    Private Sub mnuClearHistory_Click(sender As Object, e As EventArgs) Handles mnuClearHistory.Click
        ' Clearing is refused only while scanning with the history scan type, because that scan
        ' reads this list.
        If inScanning = 0 Or cboScanType.SelectedIndex <> inScanHistory Then
            cboHistory.Items.Clear()
            cboHistory.Visible = False
        Else
            MsgBox("Cannot clear the history list while scanning.", 0, "Clear Previous")
        End If
    End Sub

    Private Sub mnuAutoAnnounce_Click(sender As Object, e As EventArgs) Handles mnuAutoAnnounce.Click
        mnuAutoAnnounce.Checked = Not (mnuAutoAnnounce.Checked)
    End Sub

#End Region

#Region "Spot-Scan Submenus"

    Private Sub txtScanStart_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtScanStart.GotFocus
        txtFreqInput.Text = Trim(txtScanStart.Text) 'assign input variable with scan start value
        ' This text names the box the keypad entry belongs to.
        txtKeyPadReturnType.Text = "TXTSCANSTART"
        lblKeyPad.Text = "RANGE: START FREQ"
        EnableKeyPad()
    End Sub

    Private Sub txtScanEnd_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtScanEnd.GotFocus
        txtFreqInput.Text = Trim(txtScanEnd.Text)
        txtKeyPadReturnType.Text = "TXTSCANEND"
        lblKeyPad.Text = "RANGE: END FREQ"
        EnableKeyPad()
    End Sub

    Private Sub btnScanRangeCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnScanRangeCancel.Click
        txtScanStart.Text = txtScanOldStart.Text
        txtScanEnd.Text = txtScanOldEnd.Text
        ' The old values are restored and then run through the same check as OK. If the old pair
        ' is not start < end, the panel stays open.
        btnScanRangeOK_Click(sender, e)
    End Sub

    Private Sub btnScanRangeOK_Click(sender As Object, e As EventArgs) Handles btnScanRangeOK.Click
        Dim inScanStart, inScanStop As Double
        Dim stFreq As String
        stFreq = txtScanStart.Text
        UnformatFreq(stFreq)
        inScanStart = Convert.ToInt64(stFreq)
        stFreq = txtScanEnd.Text
        UnformatFreq(stFreq)
        inScanStop = Convert.ToInt64(stFreq)
        ' An end equal to the start is rejected. Convert.ToInt64 throws if the unformatted text is
        ' not numeric.
        If inScanStart < inScanStop Then
            With pnlScanRange
                .Visible = False
                .Left = 365
            End With
            ' The scan note shows at most nine characters of each frequency.
            SetScanNote("Scan: " & Trim(Mid(txtScanStart.Text, 1, 9)) & "-" & Trim(Mid(txtScanEnd.Text, 1, 9)))   'adjusts panel
        Else
            MsgBox("The Scan End freq must be greater than the Scan Start freq.", 0, "Start-Stop Error")
        End If
    End Sub

#End Region

#Region "Tone & DCTCSS Sub"

    Private Sub cboToneType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboToneType.SelectedIndexChanged

        SendTone()

    End Sub

    Private Sub cboTone_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        SendTone()

    End Sub

    Private Sub cboDCS_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDCS.SelectedIndexChanged

        SendTone()

    End Sub

    Private Sub SendTone()
        Try
            Select Case cboRadio.SelectedIndex
                Case inYaesu, inIcom
                    Select Case cboToneType.SelectedIndex

                        Case 0 'off
                            cboTone.Visible = False
                            cboDCS.Visible = False
                        Case 1, 2 'tone / tsql
                            cboTone.Visible = True
                            cboDCS.Visible = False

                        Case 3 'dcs
                            cboTone.Visible = False
                            cboDCS.Visible = True

                    End Select
                Case inKen
                    ' Kenwood has only off and tone. Any other index leaves the boxes as they
                    ' were.
                    Select Case cboToneType.SelectedIndex
                        Case 0
                            cboTone.Visible = False
                            cboDCS.Visible = False
                        Case 1
                            cboTone.Visible = True
                            cboDCS.Visible = False
                    End Select
            End Select
            ' TxTone runs for every radio type. Any exception from it or from the code above is
            ' ignored.
            TxTone()
        Catch
        End Try

    End Sub

    Private Sub DelayTime(ByVal delayMs As Integer)
        'use: DelayTime(delayMs as integer)
        'timer is stopped by event handler after a specified number of 
        'milliseconds.  Be sure to set the number to be used to set 
        'time before calling this routine.  Form timer control parameters
        'are: name=tmrDelay, Interval=100, Enabled=False.
        'THIS LOOP REQUIRES THE SYSTEM CLOCK TO BE RUNNING.
        With tmrDelay
            ' Disabling first restarts the count, so a timer still running from an earlier call
            ' cannot end this wait early.
            .Enabled = False
            .Interval = delayMs    'set delay in milliseconds
            .Enabled = True
            ' Clearing the flag after enabling is safe. Tick runs on this thread and only inside
            ' DoEvents, so it cannot fire before the loop starts.
            boDelayTimeout = False    'set boolean default
            Do Until boDelayTimeout
                ' DoEvents keeps the form responsive, but other event handlers, including another
                ' DelayTime call, can run during the wait.
                Application.DoEvents()
            Loop
            .Enabled = False

        End With
    End Sub

    Private Sub tmrDelay_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrDelay.Tick

        ' The timer is stopped on its first tick, so each DelayTime call ends after one interval.
        tmrDelay.Enabled = False              'clears timer
        boDelayTimeout = True

    End Sub

#End Region

End Class
