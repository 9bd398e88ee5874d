' Handles the log tab of the main form: it builds log rows from the radio's current state, edits,
' cancels and deletes them through the edit panel, and starts a new log. AddEntry2Log fills a row
' in logList, which grdLog shows, and then calls EditLog. UpdateGrdLog writes the edit boxes back
' to the row the grid has selected. txtLogEditReturn holds a marker for how the edit started:
' SAVECTRL prefixes, SAVEDX_0/SAVEDX_1 or EDIT. The save, cancel and delete paths read it to
' choose the tab to return to. Every change sets boLogModified and shows lblLogModified.
Option Strict Off
Option Explicit On

Imports SerialNET
Imports Microsoft.Win32
Imports System.Net.Sockets


Partial Public Class CTR
	Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Copies every edit-panel field into the selected grid row, column by column in the log's
    ''' fixed order from 0 to 20, and marks the log as modified.
    ''' </summary>
    Private Sub UpdateGrdLog()
        Dim inRow As Integer
        Dim strReplace As String


        'This sub writes the edit boxes field values to the grd entry
        inRow = grdLog.CurrentRowIndex
        ' CurrentRowIndex is -1 when no row is selected, so the write falls back to the first row.
        If inRow < 0 Then inRow = 0

        With grdLog
            .Item(inRow, 0) = Trim(txtLogEditDate.Text)
            .Item(inRow, 1) = Trim(txtLogEditCall.Text)
            .Item(inRow, 2) = Trim(txtLogEditFreq.Text)
            .Item(inRow, 3) = cboLogEditMode.Text
            .Item(inRow, 4) = Trim(txtLogEditPwr.Text)
            ' The entered power is remembered so that AddEntry2Log can reuse it for the next new
            ' entry.
            stLastLogPower = Trim(txtLogEditPwr.Text)
            .Item(inRow, 5) = Trim(TxtLogEditRSTS.Text)
            .Item(inRow, 6) = Trim(txtLogEditRSTR.Text)
            .Item(inRow, 7) = Trim(txtLogEditName.Text)

            ' Each pass changes the first remaining comma to an underscore and writes the text
            ' back to the box, so the next InStr finds the next comma. The loop ends when none are
            ' left, so "Paris, TX" is stored as "Paris_ TX".
            Do While InStr(txtLogEditQTH.Text, ",") > 0
                strReplace = txtLogEditQTH.Text
                Mid(strReplace, InStr(txtLogEditQTH.Text, ","), 1) = "_"
                txtLogEditQTH.Text = strReplace
            Loop
            .Item(inRow, 8) = Trim(txtLogEditQTH.Text)

            Do While InStr(txtLogEditNotes.Text, ",") > 0
                strReplace = txtLogEditNotes.Text
                Mid(strReplace, InStr(txtLogEditNotes.Text, ","), 1) = "_"
                txtLogEditNotes.Text = strReplace
            Loop
            .Item(inRow, 9) = Trim(txtLogEditNotes.Text)

            ' The QSL sent and received flags are stored as the strings "Yes" and "No", not as
            ' booleans.
            If chkQSLS.Checked Then
                .Item(inRow, 10) = "Yes"
            Else
                .Item(inRow, 10) = "No"
            End If
            If chkQSLR.Checked Then
                .Item(inRow, 11) = "Yes"
            Else
                .Item(inRow, 11) = "No"
            End If
            .Item(inRow, 12) = Trim(cboLogEditBand.Text)
            .Item(inRow, 13) = Trim(txtLogEditOper.Text)
            .Item(inRow, 14) = Trim(txtLogEditCntstID.Text)
            .Item(inRow, 15) = Trim(txtLogEditSTX.Text)
            .Item(inRow, 16) = Trim(txtLogEditSRX.Text)
            .Item(inRow, 17) = Trim(txtLogEditResult1.Text)
            .Item(inRow, 18) = Trim(txtLogEditResult2.Text)
            .Item(inRow, 19) = Trim(txtLogEditResult3.Text)
            .Item(inRow, 20) = Trim(txtLogEditResult4.Text)
        End With
        lblLogModified.Visible = True
        boLogModified = True

        'Depending on source of Edit, bring appropriate tab to front
        If Mid(txtLogEditReturn.Text, 1, 8) = "SAVECTRL" Then
            tabCtrl.SelectedTab = tabControl
        ElseIf txtLogEditReturn.Text = "SAVEDX_0" Then
            tabCtrl.SelectedTab = tabDX
        ElseIf txtLogEditReturn.Text = "SAVEDX_1" Then
            tabCtrl.SelectedTab = tabDX
            mnuDXAutoCallLookup.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Starts a new log row from the radio's current state: call, frequency, mode, power, default
    ''' reports, band and operator. It then opens it in the edit panel through EditLog so the user
    ''' can finish it before saving.
    ''' </summary>
    Private Sub AddEntry2Log()
        Dim ModeEntry As String
        Dim comment As String
        Dim colIndex As Integer
        Dim boAddRow As Boolean

        'This sub writes the lbl values to a new entry
        tabCtrl.SelectedTab = tabLog
        ' When regKey is blank, adding stops once logList holds three rows, after the message is
        ' shown.
        If Trim(regKey) = "" And logList.Rows.Count >= 3 Then
            MsgBox("This program is not registered." & vbCr & "It is limited to 3 log entries." & _
                       vbCr & vbCr & "To register this program, visit" & vbCr & _
                       "www.radiovendor.example", MsgBoxStyle.OkOnly + MsgBoxStyle.DefaultButton1, _
                       "DEMO VERSION LIMIT")
            Exit Sub
        End If

        With grdLog
            'if the log is not empty, add a new row
            boAddRow = True
            ' A log that holds one row with every cell empty is the blank row left by a new log or
            ' by deleting the last entry. That row is filled in place so the log does not start
            ' with an empty line.
            If logList.Rows.Count = 1 Then
                boAddRow = False
                For colIndex = 0 To logList.Columns.Count - 1
                    If Convert.ToString(grdLog(0, colIndex)) <> "" Then
                        boAddRow = True
                        Exit For
                    End If
                Next
            End If
            If boAddRow Then
                newRow = logList.NewRow()
                logList.Rows.Add(newRow)
            End If

            ' The new or reused row is always the last one, and it becomes the grid's current row
            ' so that the writes below and the later UpdateGrdLog target it.
            .CurrentRowIndex = logList.Rows.Count - 1
            .Item(.CurrentRowIndex, 0) = Date.UtcNow
            ' The S-meter reading is added to the notes only while the meter shows a signal above
            ' zero.
            If prgSMtr.Value > 0 Then
                comment = lblSMtr.Text & " "
            Else
                comment = ""
            End If
            If Mid(UCase(lblName.Text), 1, 4) = "DX: " Then
                ' Strips the four-character "DX: " prefix, so "DX: K1ABC" gives the call "K1ABC".
                .Item(.CurrentRowIndex, 1) = Mid(lblName.Text, 5, lblName.Text.Length - 4)
                If pnlCallLookUp.Visible Then
                    Try
                        ' Errors from the name lookup label are swallowed, so a missing name
                        ' leaves the name cell unchanged.
                        .Item(.CurrentRowIndex, 7) = lblCallName.Text
                    Catch
                    End Try
                End If
                If Mid(UCase(lblNotes.Text), 1, 4) = "DX: " Then
                    .Item(.CurrentRowIndex, 9) = Mid(lblNotes.Text, 5, lblNotes.Text.Length - 4) _
                                                & " " & comment
                Else
                    .Item(.CurrentRowIndex, 9) = comment
                End If
            Else
                If btnCtrlScan.Text = "BECN" Then
                    ' In beacon mode the label holds the call, a space, then text. The call is the
                    ' part before the first space and the rest goes to the notes. For example,
                    ' "W6XYZ Grid CM97" gives call "W6XYZ" and notes "Grid CM97"; a label with no
                    ' space is all call.
                    .Item(.CurrentRowIndex, 1) = Trim(Mid(lblName.Text, 1, InStr(lblName.Text & " ", " ")))
                    .Item(.CurrentRowIndex, 9) = Trim(Mid(lblName.Text, InStr(lblName.Text & " ", " "), lblName.Text.Length))
                Else
                    ' When logging from the control tab, the stored DX call is used. This branch
                    ' leaves the notes cell as it was.
                    If Mid(txtLogEditReturn.Text, 1, 8) = "SAVECTRL" Then
                        .Item(.CurrentRowIndex, 1) = UCase(stDXCall)
                    Else
                        .Item(.CurrentRowIndex, 1) = ""
                        .Item(.CurrentRowIndex, 9) = comment
                    End If
                End If
            End If
            'Save the frequency
            If txtFreqScroll.Visible Then
                .Item(.CurrentRowIndex, 2) = Trim(txtFreqScroll.Text)
            Else
                .Item(.CurrentRowIndex, 2) = Trim(txtFreq.Text)
            End If
            'Save the mode
            GetLogMode(cboMode.Text, ModeEntry)
            .Item(.CurrentRowIndex, 3) = ModeEntry
            .Item(.CurrentRowIndex, 4) = stLastLogPower

            'Save the signal reports
            If Convert.ToString(.Item(.CurrentRowIndex, 5)) = "" Then
                If InStr(UCase(cboMode.Text), "CW") > 0 Then
                    .Item(.CurrentRowIndex, 5) = "599"
                Else
                    .Item(.CurrentRowIndex, 5) = "59"
                End If
            End If
            If Convert.ToString(.Item(.CurrentRowIndex, 6)) = "" Then
                If InStr(UCase(cboMode.Text), "CW") > 0 Then
                    .Item(.CurrentRowIndex, 6) = "599"
                Else
                    .Item(.CurrentRowIndex, 6) = "59"
                End If
            End If
            'Save the Name
            If pnlCallLookUp.Visible = False Then
                'if call lookup not visible, clear name and address
                .Item(.CurrentRowIndex, 7) = ""
                .Item(.CurrentRowIndex, 8) = ""
            End If

            'Save Confirmation
            .Item(.CurrentRowIndex, 10) = "No"
            .Item(.CurrentRowIndex, 11) = "No"
            .Item(.CurrentRowIndex, 12) = cboBand.Text

            .Item(.CurrentRowIndex, 13) = txtUser.Text

            ' Columns 14 to 20 are cleared first. Column 15 then starts at "1" for the first entry
            ' of a log.
            For colIndex = 14 To 20
                .Item(.CurrentRowIndex, colIndex) = ""
            Next
            .Item(.CurrentRowIndex, 15) = "1"

            'Re-Use the modified event fields in multi-event single session contest
            If logList.Rows.Count > 1 Then
                If Convert.ToString(.Item(logList.Rows.Count - 2, 13)) <> "" Then .Item(.CurrentRowIndex, 13) = .Item(logList.Rows.Count - 2, 13)
                If Convert.ToString(.Item(logList.Rows.Count - 2, 14)) <> "" Then .Item(.CurrentRowIndex, 14) = .Item(logList.Rows.Count - 2, 14)
                If Convert.ToString(.Item(logList.Rows.Count - 2, 15)) <> "" Then .Item(.CurrentRowIndex, 15) = Convert.ToString(Convert.ToInt32(.Item(logList.Rows.Count - 2, 15)) + 1)
            End If
            ' A new row is being added, so the edit panel hides its delete button. The cancel
            ' handler relies on this to remove the row.
            btnLogEditDelete.Visible = False
            EditLog()

            lblLogModified.Visible = True
            boLogModified = True
        End With
    End Sub
    ''' <summary>
    ''' An empty txtLogEditReturn means no edit is pending, so a new entry is added with the
    ''' SAVECTRLADD marker. Otherwise the pending edit is reopened with the SAVECTRLEDIT marker and
    ''' the delete button is shown.
    ''' </summary>
    Private Sub btnCtrlLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCtrlLog.Click
        'If a DX call is stored, use it.
        If Trim(stDXCall) <> "" Then txtLogEditCall.Text = stDXCall
        If txtLogEditReturn.Text = "" Then
            btnLogEditDelete.Visible = False
            txtLogEditReturn.Text = "SAVECTRLADD"
            AddEntry2Log()
        Else
            btnLogEditDelete.Visible = True
            txtLogEditReturn.Text = "SAVECTRLEDIT"
            EditLog()
        End If
    End Sub

    ''' <summary>
    ''' Closes the edit panel without saving. If the edit was for a newly added row, that row is
    ''' removed again.
    ''' </summary>
    Private Sub btnLogEditCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogEditCancel.Click
        Dim boErr As Boolean
        'Check for duplicate tab DataText field
        '   handle error if field does not exist
        Chk4DupUserTag(boErr)
        If boErr Then Exit Sub

        Try
            'Bring the appropriate tab to front
            If Mid(txtLogEditReturn.Text, 1, 8) = "SAVECTRL" Then
                tabCtrl.SelectedTab = tabControl
            ElseIf UCase(txtLogEditReturn.Text) = "SAVEDX_0" Then
                tabCtrl.SelectedTab = tabDX
            ElseIf UCase(txtLogEditReturn.Text) = "SAVEDX_1" Then
                tabCtrl.SelectedTab = tabDX
                mnuDXAutoCallLookup.Checked = True
            End If

            'If new entry, delete the empty new entry
            If txtLogEditReturn.Text <> "" And txtLogEditReturn.Text <> "EDIT" And txtLogEditReturn.Text <> "SAVECTRLEDIT" Or _
                    btnLogEditDelete.Visible = False Then
                If logList.Rows.Count > 1 Then
                    ' Delete marks the DataRow as deleted rather than removing it from the
                    ' collection at once.
                    logList.Rows(grdLog.CurrentRowIndex).Delete()
                Else
                    'If first and only line, clear entries
                    For intCntr As Integer = 0 To logList.Columns.Count - 1
                        ' The only row is blanked instead of deleted, so the grid always keeps one
                        ' row. AddEntry2Log later reuses that row.
                        grdLog.Item(0, intCntr) = ""
                    Next
                End If
            End If
        Catch
        End Try
        ' Any error in the steps above is swallowed, so the panel is always closed and the marker
        ' cleared. The next press of btnCtrlLog then adds a new entry.
        pnlEditLog.Visible = False
        txtLogEditReturn.Text = ""
        DisableKeyPad()
        inpPanel.Enabled = False

    End Sub

    ''' <summary>
    ''' Refreshes the call, notes, mode, frequency and band boxes from the radio's current display
    ''' without touching the grid row. The "DX: " prefixes are stripped as in AddEntry2Log.
    ''' </summary>
    Private Sub btnLogEditUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogEditUpdate.Click
        Dim mode As String
        If Mid(UCase(lblName.Text), 1, 4) = "DX: " Then
            txtLogEditCall.Text = Mid(lblName.Text, 5, lblName.Text.Length - 4)
            If Mid(UCase(lblNotes.Text), 1, 4) = "DX: " Then
                txtLogEditNotes.Text = Mid(lblNotes.Text, 5, lblNotes.Text.Length - 4)
            End If
        End If
        GetLogMode(cboMode.Text, mode)
        cboLogEditMode.Text = mode
        txtLogEditFreq.Text = txtFreq.Text
        cboLogEditBand.Text = cboBand.Text
    End Sub

    ''' <summary>
    ''' Maps the radio's mode to the log mode. Narrow and wide AM and FM are logged as AM and FM.
    ''' Anything not listed, including USB, LSB and an empty mode, is logged as SSB.
    ''' </summary>
    Private Sub GetLogMode(ByVal mode As String, ByRef logMode As String)
        'if multiple, choose the top printed
        '	AM	AM - Amplitude Modulation
        '	AMN	AM - Amplitude Modulation [Mono]
        '	FM	FM - Frequency Modulation
        '	FMN	FM - Frequency Modulation [Mono]
        '	
        '	PKT	PKT - Packet
        '	DIG	PKT - Packet
        '	
        '	RTTY	RTTY - Radioteletype
        '	RTTYR	RTTY - Radioteletype (Reverse)
        '	FSK	        Radioteletype (F-1)
        '	FSKR	    Radioteletype (F-1 Reverse)
        '	
        '	CW	CW or MCW - Morse Code
        '	CWR	CW or MCW - Morse Code (Reverse)
        '	CWN	CW or MCW - Morse Code (Narrow)
        '	
        '	SSB	SSB - Single Sideband
        '	USB	SSB - Single Sideband (Upper)
        '	LSB	SSB - Single Sideband (Lower
        Select Case UCase(mode)
            Case "AM", "FM"
                ' The text is returned as passed in, not uppercased.
                logMode = mode
            Case "AMN"
                logMode = "AM"
            Case "FMN", "FMW"
                logMode = "FM"
            Case "PKT", "DIG"
                logMode = "PKT"
            Case "RTTY", "RTTYR", "FSK", "FSKR"
                logMode = "RTTY"
            Case "CW", "CWR", "CWN"
                logMode = "CW"
            Case Else
                logMode = "SSB"
        End Select

    End Sub

    Private Sub btnLogEditNow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogEditNow.Click
        ' The current UTC time is written in the current culture's date format.
        txtLogEditDate.Text = Convert.ToString(Date.UtcNow)
    End Sub

    Private Sub txtLogEditDate_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLogEditDate.GotFocus
        ' Free-text fields hide the numeric keypad and enable inpPanel, and their text is selected
        ' so typing replaces it.
        DisableKeyPad()
        inpPanel.Enabled = True
        txtLogEditDate.SelectAll()
    End Sub

    Private Sub txtLogEditCall_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLogEditCall.GotFocus
        DisableKeyPad()
        inpPanel.Enabled = True
        txtLogEditCall.SelectAll()
    End Sub


    Private Sub txtLogEditFreq_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLogEditFreq.GotFocus
        ' Numeric fields use the keypad instead. txtKeyPadReturnType tells the keypad which box
        ' its result belongs to, txtFreqInput is preloaded with the current value, and lblKeyPad
        ' names the field.
        inpPanel.Enabled = False
        txtKeyPadReturnType.Text = "LOGEDITFREQ"
        txtFreqInput.Text = txtLogEditFreq.Text
        lblKeyPad.Text = "LOG: FREQUENCY"
        EnableKeyPad()
    End Sub
    Private Sub txtLogEditPwr_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLogEditPwr.GotFocus
        inpPanel.Enabled = False
        txtKeyPadReturnType.Text = "LOGEDITPWR"
        Try
            ' Val reads only the leading number, so "100W" preloads the keypad with "100". Errors
            ' are swallowed and leave the keypad input unchanged.
            txtFreqInput.Text = Convert.ToString(Val(txtLogEditPwr.Text))
        Catch
        End Try
        lblKeyPad.Text = "LOG: TX POWER"
        EnableKeyPad()
    End Sub
	Private Sub txtLogEditRSTS_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtLogEditRSTS.GotFocus
        inpPanel.Enabled = False
        txtKeyPadReturnType.Text = "LOGEDITRSTS"
        txtFreqInput.Text = TxtLogEditRSTS.Text
        lblKeyPad.Text = "LOG: RST - SENT"
        EnableKeyPad()
	End Sub
	Private Sub txtLogEditRSTR_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLogEditRSTR.GotFocus
        inpPanel.Enabled = False
        txtKeyPadReturnType.Text = "LOGEDITRSTR"
        txtFreqInput.Text = txtLogEditRSTR.Text
        lblKeyPad.Text = "LOG: RST - RCVD"
        EnableKeyPad()
	End Sub

    Private Sub txtLogEditName_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLogEditName.GotFocus
        DisableKeyPad()
        inpPanel.Enabled = True
        txtLogEditName.SelectAll()
    End Sub
    Private Sub txtLogEditQTH_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLogEditQTH.GotFocus
        DisableKeyPad()
        inpPanel.Enabled = True
        txtLogEditQTH.SelectAll()
    End Sub
    Private Sub txtLogEditNotes_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLogEditNotes.GotFocus
        DisableKeyPad()
        inpPanel.Enabled = True
        txtLogEditNotes.SelectAll()
    End Sub

    ''' <summary>
    ''' Runs the same duplicate check as cancel, and deletes only when it passes.
    ''' </summary>
    Private Sub btnLogEditDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogEditDelete.Click
        Dim boErr As Boolean
        'Check for duplicate tab DataText field
        Chk4DupUserTag(boErr)
        If boErr Then Exit Sub

        DeleteLogEntry()
    End Sub

    ''' <summary>
    ''' Asks for confirmation, naming the entry by its date cell, and then removes the current row.
    ''' When only one row is left, it blanks that row instead. The selection and the tab are then
    ''' restored to match how the edit began.
    ''' </summary>
    Private Sub DeleteLogEntry()
        Dim response As Microsoft.VisualBasic.MsgBoxResult
        'Get row to delete from

        Dim rowTmp As Integer = grdLog.CurrentRowIndex
        Dim rowColl As DataRowCollection

        response = MsgBox("Are you sure you want to delete the " & Convert.ToString(grdLog.Item(rowTmp, 0)) & " entry?", MsgBoxStyle.YesNo, "Delete Log Entry")
        If response = MsgBoxResult.Yes Then
            rowColl = logList.Rows
            If rowColl.Count > 1 Then
                ' Remove takes the row out of the collection at once, unlike the Delete used on
                ' cancel.
                rowColl.Remove(rowColl(grdLog.CurrentRowIndex))
            Else
                'If first and only line, clear entries
                For intCntr As Integer = 0 To logList.Columns.Count - 1
                    grdLog.Item(0, intCntr) = ""
                Next
            End If
            lblLogModified.Visible = True
            boLogModified = True
        End If

        ' Keeps the same row index when it still exists, otherwise the new last row. For example,
        ' deleting index 4 of five rows leaves four rows, so the selection moves to index 3.
        If rowTmp <= logList.Rows.Count - 1 Then
            grdLog.CurrentRowIndex = rowTmp
        Else
            grdLog.CurrentRowIndex = logList.Rows.Count - 1
        End If

        If Mid(txtLogEditReturn.Text, 1, 8) = "SAVECTRL" Then
            tabCtrl.SelectedTab = tabControl
            inpPanel.Enabled = False
        ElseIf UCase(txtLogEditReturn.Text) = "EDIT" Then
            inpPanel.Enabled = False
            DisableKeyPad()
            pnlEditLog.Visible = False
            grdLog.Focus()
        Else
            inpPanel.Enabled = False
            DisableKeyPad()
            grdLog.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Starts an empty log after ChkFilesModified, which can cancel the action through boCancel.
    ''' The log is left with a single blank row, no file name and the modified flag cleared.
    ''' </summary>
    Private Sub mnuNewLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuNewLog.Click
        Dim boCancel As Boolean

        ChkFilesModified(boCancel)
        If boCancel Then Exit Sub

        ' The grid is hidden while its rows are rebuilt and shown again at the end.
        grdLog.Visible = False
        logList.Clear()
        lblLogModified.Visible = False
        boLogModified = False
        newRow = logList.NewRow()
        With logList
            .Rows.Add(newRow)
        End With
        With grdLog
            For intCntr As Integer = 0 To logList.Columns.Count - 1
                ' The new row's cells are set to empty strings, so the blank-row check in
                ' AddEntry2Log treats it as reusable.
                .Item(0, intCntr) = ""
            Next
        End With

        lblLogName.Text = ""
        stLogFileName = ""
        grdLog.Visible = True
    End Sub

    Private Sub mnuOpenLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOpenLog.Click
        OpenLogFile(True)
    End Sub

    Private Sub mnuSaveLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSaveLog.Click
        SaveLogFile()
    End Sub


End Class
