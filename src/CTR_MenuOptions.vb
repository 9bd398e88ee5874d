' Handles menu actions and helpers for the CTR form. It works out which NCDXF/IARU beacon is on
' air from UTC time and the selected band, switches the scan-on-signal mode, opens the keypad for
' numeric settings, starts or sorts the frequency list, and speaks text by playing one WAV file
' per character or per mode word. The six scan-mode handlers share inScanOnSignal and the checked
' state of six menu items, so at most one stays checked, and each saves the ini file afterwards.
' SayTxt serves both the beacon announcement in CalcBeaconPtr and PlayFreqMode.
Option Strict Off
Option Explicit On

Partial Public Class CTR
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' The last beacon call spoken.
	''' </summary>
	Private stLastBeaconCall As String = ""

#Region "Main Form Specific Code"

	''' <summary>
	''' Works out the beacon index inBeaconPtr and fills lblName and lblNotes from it. Example: at
	''' UTC 12:04:37 with band index 11, bankStart is 1 and secs is 3, so the pointer is 6*1 + 3 - 2
	''' = 7. At minute 0, second 5 and band index 12, it is 0 + 0 - 3 = -3, which wraps to 15.
	''' </summary>
	Private Sub CalcBeaconPtr()
		Dim bankStart As Integer
		Dim utcDate As Date
		Dim secs As Integer
		Dim ubMin As Integer
		Dim ubSec As Integer
		Dim bandOffset As Integer
		Dim uSec10 As String
		Dim utName As String
		utcDate = Date.UtcNow
		ubMin = utcDate.Minute
		ubSec = utcDate.Second
		' Minute modulo 3 picks one of three blocks of six 10-second slots, giving bankStart 0, 1
		' or 2.
		Select Case ubMin
			Case 0, 3, 6, 9, 12, 15, 18, 21, 24, 27, 30, 33, 36, 39, 42, 45, 48, 51, 54, 57
				bankStart = 0
			Case 1, 4, 7, 10, 13, 16, 19, 22, 25, 28, 31, 34, 37, 40, 43, 46, 49, 52, 55, 58
				bankStart = 1
			Case 2, 5, 8, 11, 14, 17, 20, 23, 26, 29, 32, 35, 38, 41, 44, 47, 50, 53, 56, 59
				bankStart = 2
		End Select

		' Gives the 10-second slot (0 to 5) within the current minute.
		Select Case ubSec
			Case 0, 1, 2, 3, 4, 5, 6, 7, 8, 9
				secs = 0
			Case 10, 11, 12, 13, 14, 15, 16, 17, 18, 19
				secs = 1
			Case 20, 21, 22, 23, 24, 25, 26, 27, 28, 29
				secs = 2
			Case 30, 31, 32, 33, 34, 35, 36, 37, 38, 39
				secs = 3
			Case 40, 41, 42, 43, 44, 45, 46, 47, 48, 49
				secs = 4
			Case Else
				secs = 5
		End Select

		' Band index 9 gives no shift. Each step of the band index above 9 moves the pointer back
		' one slot.
		bandOffset = cboBand.SelectedIndex - 9
		inBeaconPtr = 6 * bankStart + secs - bandOffset
		' A negative pointer wraps by adding 18, so indexes below zero cycle back to the end of
		' the 18 slots.
		If inBeaconPtr < 0 Then inBeaconPtr = 18 + inBeaconPtr
		lblName.Text = beaconCall(inBeaconPtr) & " " & beaconLoc(inBeaconPtr) & " "

		' Picks the power suffix from the second within the 10-second slot. Seconds 0 to 4 give
		' "100 w", 5 to 6 give "10 w", 7 to 8 give "1 w" and 9 gives ".1 w". For example, second
		' 37 gives "1 w".
		Select Case ubSec
			Case 5, 6, 15, 16, 25, 26, 35, 36, 45, 46, 55, 56
				lblName.Text = lblName.Text & "10 w"
			Case 7, 8, 17, 18, 27, 28, 37, 38, 47, 48, 57, 58
				lblName.Text = lblName.Text & "1 w"
			Case 9, 19, 29, 39, 49, 59
				lblName.Text = lblName.Text & ".1 w"
			Case Else
				lblName.Text = lblName.Text & "100 w"
		End Select


		' uSec10 is the slot's start second, padded to two digits. For example, secs 0 gives "00"
		' and secs 3 gives "30".
		uSec10 = Convert.ToString((secs) * 10)
		If uSec10.Length < 2 Then uSec10 = "0" & uSec10
		' Processes pending window messages so the updated label can paint before any speech
		' starts.
		Application.DoEvents()

		' The label starts with the beacon call followed by a space, so the text before the first
		' space is the call.
		utName = Mid(lblName.Text, 1, InStr(lblName.Text, " ") - 1)
		' stLastBeaconCall holds the last call spoken, so each beacon is announced once per slot rather
		' than on every call.
		If mnuAnnounceCall.Checked And utName <> stLastBeaconCall Then
			Call SayTxt(utName)
			stLastBeaconCall = utName
		End If

		' For example, this shows "NCDXF/IARU BEACON 1:30". The same text is kept in stScanNote.
		lblNotes.Text = "NCDXF/IARU BEACON " & bankStart & ":" & uSec10
		stScanNote = lblNotes.Text

	End Sub

	''' <summary>
	''' Keeps a "* " prefix on the list name in step with the priority box. Unchecking removes a
	''' leading star and trims the rest. Checking adds "* " only when the name contains no star
	''' anywhere.
	''' </summary>
	Private Sub chkListPriority_CheckStateChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles chkListPriority.CheckedChanged
		If chkListPriority.Checked = False Then
			If InStr(txtListName.Text, "*") = 1 Then
				txtListName.Text = Trim(Mid(txtListName.Text, 2, Len(txtListName.Text) - 1))
			End If
		Else
			If InStr(txtListName.Text, "*") = 0 Then
				txtListName.Text = "* " & txtListName.Text
			End If
		End If
	End Sub

#End Region

#Region "Menu-Generate FREQ List"



#End Region

#Region "Menu Options"

	''' <summary>
	''' Keypad pattern: load the current value into txtFreqInput and set a return-type tag in
	''' txtKeyPadReturnType, then show the keypad so the entered value can be routed by that tag.
	''' </summary>
	Private Sub mnuScanSpeed_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuScanSpeed.Click
		txtFreqInput.Text = Trim(Convert.ToString(inScanSpeed))
		txtKeyPadReturnType.Text = "MNUSCANSPEED"
		lblKeyPad.Text = "SCAN SPEED (mSEC)"
		EnableKeyPad()
	End Sub

	''' <summary>
	''' This threshold also appears in the S-meter menu text when an S-meter mode is chosen.
	''' </summary>
	Private Sub mnuSMtrSet_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuSMtrSet.Click
		txtFreqInput.Text = Trim(Convert.ToString(inSMtrThreshold))
		txtKeyPadReturnType.Text = "MNUSMTRSET"
		lblKeyPad.Text = "S-METER THRESHOLD"
		EnableKeyPad()
	End Sub


	Private Sub mnuScanPause_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuScanPause.Click


		txtFreqInput.Text = Trim(Convert.ToString(inScanPause))
		txtKeyPadReturnType.Text = "MNUSCANPAUSE"
		lblKeyPad.Text = "SCAN PAUSE (mSEC)"
		EnableKeyPad()
	End Sub

	''' <summary>
	''' inScanOnSignal codes: 0 ignores signals, 1 to 3 mean pause, hold or stop on unsquelch, and 4
	''' to 6 mean pause, hold or stop on S-meter. Clicking an item that is already checked returns
	''' to 0. Every handler unchecks the other five items and resets the other header text.
	''' </summary>
	Private Sub mnuUnSqPause_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuUnSqPause.Click
		lblNotes.Text = ""
		If mnuUnSqPause.Checked = False Then
			inScanOnSignal = 1
			mnuUnSqPause.Checked = True
			mnuUnSq.Text = "Pause on Unsquelch"
			SetScanNote(mnuUnSq.Text)
		Else
			inScanOnSignal = 0
			mnuUnSqPause.Checked = False
			mnuUnSq.Text = "Ignore Unsquelch"
			' "&&" shows a single ampersand in the label, because a lone "&" would be read as a
			' mnemonic marker.
			SetScanNote("Ignore Unsq && S-mtr")
		End If
		mnuSMtr.Text = "Ignore S-Mtr"
		mnuUnSqHold.Checked = False
		mnuUnSqStop.Checked = False
		mnuSMtrPause.Checked = False
		mnuSMtrHold.Checked = False
		mnuSMtrStop.Checked = False
		SaveIniFile()
	End Sub

	Private Sub mnuUnSqHold_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuUnSqHold.Click
		lblNotes.Text = ""
		If mnuUnSqHold.Checked = False Then
			inScanOnSignal = 2
			mnuUnSqHold.Checked = True
			mnuUnSq.Text = "Hold on Unsquelch"
			SetScanNote(mnuUnSq.Text)
		Else
			inScanOnSignal = 0
			mnuUnSqHold.Checked = False
			mnuUnSq.Text = "Ignore Unsquelch"
			SetScanNote("Ignore Unsq && S-mtr")
		End If
		mnuSMtr.Text = "Ignore S-Mtr"
		mnuUnSqPause.Checked = False
		mnuUnSqStop.Checked = False
		mnuSMtrPause.Checked = False
		mnuSMtrHold.Checked = False
		mnuSMtrStop.Checked = False
		SaveIniFile()
	End Sub

	Private Sub mnuUnSqStop_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuUnSqStop.Click
		lblNotes.Text = ""
		If mnuUnSqStop.Checked = False Then
			inScanOnSignal = 3
			mnuUnSqStop.Checked = True
			mnuUnSq.Text = "Stop on Unsquelch"
			SetScanNote(mnuUnSq.Text)
		Else
			inScanOnSignal = 0
			mnuUnSqStop.Checked = False
			mnuUnSq.Text = "Ignore Unsquelch"
			SetScanNote("Ignore Unsq && S-mtr")
		End If
		mnuSMtr.Text = "Ignore S-Mtr"
		mnuUnSqPause.Checked = False
		mnuUnSqHold.Checked = False
		mnuSMtrPause.Checked = False
		mnuSMtrHold.Checked = False
		mnuSMtrStop.Checked = False
		SaveIniFile()
	End Sub

	Private Sub mnuSMtrPause_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuSMtrPause.Click
		lblNotes.Text = ""
		If mnuSMtrPause.Checked = False Then
			inScanOnSignal = 4
			mnuSMtrPause.Checked = True
			' The text holds the threshold value as it stands at this click.
			mnuSMtr.Text = "Pause on S-Mtr>=" & inSMtrThreshold
			SetScanNote(mnuSMtr.Text)
		Else
			inScanOnSignal = 0
			mnuSMtrPause.Checked = False
			mnuSMtr.Text = "Ignore S-Mtr"
			SetScanNote("Ignore Unsq && S-mtr")
		End If
		mnuUnSq.Text = "Ignore Unsquelch"
		mnuSMtrHold.Checked = False
		mnuSMtrStop.Checked = False
		mnuUnSqPause.Checked = False
		mnuUnSqHold.Checked = False
		mnuUnSqStop.Checked = False
		SaveIniFile()
	End Sub

	Private Sub mnuSMtrHold_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuSMtrHold.Click
		lblNotes.Text = ""
		If mnuSMtrHold.Checked = False Then
			inScanOnSignal = 5
			mnuSMtrHold.Checked = True
			mnuSMtr.Text = "Hold on S-Mtr>=" & inSMtrThreshold
			SetScanNote(mnuSMtr.Text)
		Else
			inScanOnSignal = 0
			mnuSMtrHold.Checked = False
			mnuSMtr.Text = "Ignore S-Mtr"
			SetScanNote("Ignore Unsq && S-mtr")
		End If
		mnuUnSq.Text = "Ignore Unsquelch"
		mnuSMtrPause.Checked = False
		mnuSMtrStop.Checked = False
		mnuUnSqPause.Checked = False
		mnuUnSqHold.Checked = False
		mnuUnSqStop.Checked = False
		SaveIniFile()
	End Sub

	Private Sub mnuSMtrStop_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuSMtrStop.Click
		lblNotes.Text = ""
		If mnuSMtrStop.Checked = False Then
			inScanOnSignal = 6
			mnuSMtrStop.Checked = True
			mnuSMtr.Text = "Stop on S-Mtr>=" & inSMtrThreshold
			SetScanNote(mnuSMtr.Text)
		Else
			inScanOnSignal = 0
			mnuSMtrStop.Checked = False
			mnuSMtr.Text = "Ignore S-Mtr"
			SetScanNote("Ignore Unsq && S-mtr")
		End If
		mnuUnSq.Text = "Ignore Unsquelch"
		mnuSMtrPause.Checked = False
		mnuSMtrHold.Checked = False
		mnuUnSqPause.Checked = False
		mnuUnSqHold.Checked = False
		mnuUnSqStop.Checked = False
		SaveIniFile()
	End Sub

	''' <summary>
	''' Stores the note in stScanNote. When that note is blank and the radio is online, the label
	''' shows stDefaultNote instead, while stScanNote stays blank.
	''' </summary>
	Private Sub SetScanNote(ByVal txt As String)
		lblNotes.Text = txt
		stScanNote = txt
		If Trim(stScanNote) = "" And chkOnLine.Checked Then
			lblNotes.Text = stDefaultNote
		End If
	End Sub

	''' <summary>
	''' ChkFilesModified may set boCancel, which leaves the current list untouched.
	''' </summary>
	Private Sub mnuNewList_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuNewList.Click
		Dim boCancel As Boolean
		Call ChkFilesModified(boCancel)
		If boCancel Then Exit Sub

		' The grid stays hidden while the table is cleared and refilled, then is shown again at
		' the end.
		grdList.Visible = False

		' Leaves exactly one empty row, which is then filled through the grid with a default WWV
		' entry.
		With freqList
			.Clear()
			newRow = .NewRow
			.Rows.Add(newRow)
		End With

		With grdList
			.Item(0, 0) = "1"
			.Item(0, 1) = "WWV-5"
			.Item(0, 2) = "   5.000.000"
			.Item(0, 3) = "AM"
			.Item(0, 4) = ""
			.Item(0, 5) = ""
			.Item(0, 6) = ""
			.Item(0, 7) = ""
			.Item(0, 8) = "Display"
			.Item(0, 9) = ""
		End With

		' Clearing the file name and modified flag means the new list is unsaved and has no file
		' name yet.
		lblListModified.Visible = False
		boListModified = False
		lblListName.Text = ""
		stListFileName = ""
		grdList.Visible = True
	End Sub

	''' <summary>
	''' After a Yes, the log is emptied and restarted with a header line (form title, radio and
	''' model) and a blank line.
	''' </summary>
	Private Sub btnDXClstrClr_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDXClstrClr.Click
		Dim response As MsgBoxResult = MsgBox("Clear the DX Cluster Log?", MsgBoxStyle.YesNo, "Verify Clear Log")

		If response = MsgBoxResult.No Then Exit Sub

		lstLog.Visible = False

		With lstLog.Items
			.Clear()
			Call Save2DXLog(Me.Text & "   " & cboRadio.Text & " " & stRadioModel, True)
			Call Save2DXLog(" ", True)
		End With

		lstLog.Visible = True

	End Sub


	Private Sub mnuPollSpeed_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPollSpeed.Click
		txtFreqInput.Text = Trim(Convert.ToString(inPollSpeed))
		txtKeyPadReturnType.Text = "MNUPOLLSPEED"
		lblKeyPad.Text = "POLL SPEED (mSEC)"
		EnableKeyPad()
	End Sub

#End Region

#Region "SORTS"

	Private Sub mnuListSortName_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuListSortName.Click
		Call SortFreqList(1)
	End Sub

	Private Sub mnuListSortRxFreq_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuListSortRxFreq.Click
		Call SortFreqList(2)
	End Sub

	Private Sub mnuListSortRxMode_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuListSortRxMode.Click
		Call SortFreqList(3)
	End Sub

	''' <summary>
	''' Sorts freqList in place by comparing column col as strings, so "10" sorts before "9". After
	''' each swap it starts again from the top until a full pass makes no swap. Only columns 1 and
	''' up are swapped, so column 0 keeps its position in each row.
	''' </summary>
	Private Sub SortFreqList(ByVal col As Integer)
		Dim r1 As String
		Dim r2 As String
		Dim Cnt As Integer
		Dim Cnt3 As Integer
		Dim temp As String
		Dim Done As Boolean = False

		grdList.Visible = False

		Do Until Done
			Done = True
			' With zero or one row this loop does not run, Done stays True and the list is still
			' flagged as modified.
			For Cnt = 0 To (freqList.Rows.Count - 2)
				r1 = Convert.ToString(freqList.Rows(Cnt).Item(col))
				r2 = Convert.ToString(freqList.Rows(Cnt + 1).Item(col))
				If r1 > r2 Then
					For Cnt3 = 1 To freqList.Columns.Count - 1
						temp = Convert.ToString(freqList.Rows(Cnt).Item(Cnt3))
						freqList.Rows(Cnt).Item(Cnt3) = freqList.Rows(Cnt + 1).Item(Cnt3)
						freqList.Rows(Cnt + 1).Item(Cnt3) = temp
					Next Cnt3
					Done = False
					Exit For
				End If
			Next Cnt
		Loop

		grdList.Visible = True
		' Any sort marks the list modified, even when no rows moved.
		lblListModified.Visible = True
		boListModified = True
	End Sub

	''' <summary>
	''' Speaks txt by playing WAV files found under stRootPath.
	''' </summary>
	Private Sub SayTxt(ByVal txt As String)
		Dim objSound As Sound
		objSound = New Sound
		Dim utChar As String


		Dim Cnt As Integer
		txt = Trim(txt)

		' Strips trailing zeros and dots while a dot remains. Example: "5.000.000" is spoken as
		' "5" and "7.025000" as "7.025"; "10" keeps its zero.
		Cnt = txt.Length
		Do Until Cnt < 1 Or InStr(txt, ".") = 0
			If Mid(txt, Cnt, 1) = "0" Or Mid(txt, Cnt, 1) = "." Then
				txt = Mid(txt, 1, txt.Length - 1)
				If InStr(txt, ".") = 0 Then
					Exit Do
				End If
			Else
				Exit Do
			End If
			Cnt = Cnt - 1
		Loop

		' Digits, ".", "-" and "/" each play their own file, character by character.
		For Cnt = 1 To txt.Length
			utChar = UCase(Mid(txt, Cnt, 1))
			Select Case utChar
				Case "0"
					objSound.Play(stRootPath & "0.wav")
				Case "1"
					objSound.Play(stRootPath & "1.wav")
				Case "2"
					objSound.Play(stRootPath & "2.wav")
				Case "3"
					objSound.Play(stRootPath & "3.wav")
				Case "4"
					objSound.Play(stRootPath & "4.wav")
				Case "5"
					objSound.Play(stRootPath & "5.wav")
				Case "6"
					objSound.Play(stRootPath & "6.wav")
				Case "7"
					objSound.Play(stRootPath & "7.wav")
				Case "8"
					objSound.Play(stRootPath & "8.wav")
				Case "9"
					objSound.Play(stRootPath & "9.wav")
				Case "."
					objSound.Play(stRootPath & "Point.wav")
				Case "-"
					objSound.Play(stRootPath & "Dash.wav")
				Case "/"
					objSound.Play(stRootPath & "Stroke.wav")
				' At the first other character, the whole text is checked against the known mode
				' words. A match plays that one file, and Exit For ends the method. For example,
				' "USB" plays only USB.wav.
				Case Else
					Select Case UCase(txt)
						Case "LSB"
							objSound.Play(stRootPath & "LSB.wav")
							Exit For
						Case "USB"
							objSound.Play(stRootPath & "USB.wav")
							Exit For
						Case "CW"
							objSound.Play(stRootPath & "CW.wav")
							Exit For
						Case "CWN"
							objSound.Play(stRootPath & "CW-N.wav")
							Exit For
						Case "CWR"
							objSound.Play(stRootPath & "CW-R.wav")
							Exit For
						Case "CWRN"
							objSound.Play(stRootPath & "CW-RN.wav")
							Exit For
						Case "AM"
							objSound.Play(stRootPath & "AM.wav")
							Exit For
						Case "FM"
							objSound.Play(stRootPath & "FM.wav")
							Exit For
						Case "PKT"
							objSound.Play(stRootPath & "PACKET.wav")
							Exit For
						Case "DIG"
							objSound.Play(stRootPath & "DIGITAL.wav")
							Exit For
						Case "RTTY"
							objSound.Play(stRootPath & "RTTY.wav")
							Exit For
						Case "RTTYR"
							objSound.Play(stRootPath & "RTTY-R.wav")
							Exit For
						Case "FSK"
							objSound.Play(stRootPath & "FSK.wav")
							Exit For
						Case "WELCOME"
							objSound.Play(stRootPath & "WELCOME.wav")
							Exit For
						Case "PAUSE"
							objSound.Play(stRootPath & "Pause.wav")
							Exit For
						Case Else
							' Otherwise a letter plays its own file and anything else, such as a
							' space, plays Pause.wav. For example, "W1AW" plays W, 1, A and W in
							' turn.
							Select Case utChar
								Case "A", "B", "C", "D", "E", "F", "G", "H", "I", "J", "K", "L", "M", "N", "O", "P", "Q", "R", "S", "T", "U", "V", "W", "X", "Y", "Z"
									objSound.Play(stRootPath & utChar & ".wav")
								Case Else
									objSound.Play(stRootPath & "Pause.wav")
							End Select
					End Select
			End Select

		Next Cnt

	End Sub

#End Region

	Private Sub btnPlayWav_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnPlayWav.Click
		Call PlayFreqMode()
	End Sub

	''' <summary>
	''' Refresh repaints the red "PLAY" state before speaking the frequency, a pause and the mode.
	''' Afterwards the button returns to yellow.
	''' </summary>
	Public Sub PlayFreqMode()
		With btnPlayWav
			.Text = "PLAY"
			.BackColor = Color.Red
			.ForeColor = Color.White
			.Refresh()
		End With

		' When the scrolling frequency box is visible, its text is spoken in place of txtFreq.
		If txtFreqScroll.Visible Then
			Call SayTxt(txtFreqScroll.Text)
		Else
			Call SayTxt(txtFreq.Text)
		End If
		Call SayTxt("PAUSE")
		Call SayTxt(cboMode.Text)

		With btnPlayWav
			.Text = "Play"
			.BackColor = Color.Yellow
			.ForeColor = Color.Black
			.Refresh()
		End With
	End Sub


End Class
