' Handles on-screen keypad entry and the frequency display for the form. The keypad's digit, sign,
' dot, clear, escape and backspace buttons edit txtFreqInput at its caret. EnableKeyPad and
' DisableKeyPad show and hide pnlKeyPad around that editing: polling stops while the keypad is
' open and restarts through EnableTmrPoll when it closes. txtKeyPadReturnType records what the
' entry is for ("TXTFREQ" from the frequency box, "SETTIME" from the time menu) and shapes the
' keypad layout. FormatRxFreq puts a frequency into txtFreq, matches it to a grdList memory row
' for name, number and notes, stores it in the active VFO's per-band list, and then either sets
' the mode and tone controls or checks the band plan.
Partial Public Class CTR
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the display frequency and then updates the memory labels, VFO storage and mode
    ''' controls, and every path, including a failed parse, ends at ExitFormat. For an Icom PCR1000
    ''' the text already in txtFreq is reused, falling back to the first grid row's column 2 when it
    ''' is empty. Its mode is the mode combo's index as text, and control jumps straight to
    ''' AddZeros.
    ''' </summary>
    Public Sub FormatRxFreq(ByVal tempFreq As String)
        Dim tmpFreq, stFreqPart1, stFreqPart2, stFreqPart3, stMode As String
        Dim stFreq, stOldFreq, stOldMode As String
        Dim intCount As Integer
        ' The old frequency and mode are captured before anything changes, so the end of the
        ' method can tell whether either moved and reset the history timer or arm the
        ' auto-announce.
        stOldFreq = Me.txtFreq.Text
        stOldMode = Me.cboMode.Text
        Select Case Me.cboRadio.SelectedIndex()
            Case inYaesu
            Case inKen
            Case inIcom
                Select Case Me.cboModel.Text
                    Case "PCR1000"
                        stFreq = Me.txtFreq.Text
                        If stFreq.Length() = 0 Then stFreq = Convert.ToString(Me.grdList.Item(0, 2))
                        'mode
                        stMode = Convert.ToString(Me.cboMode.SelectedIndex)
                        GoTo AddZeros 'since we recieve string we do not have to format the string anymore
                End Select
            Case Else

        End Select

        ' The two leading characters lose leading zeros for display: "00" becomes two spaces and
        ' "07" becomes " 7".
        If tmpFreq = "00" Then
            tmpFreq = "  "
        Else
            If Mid(tmpFreq, 1, 1) = "0" Then
                Mid(tmpFreq, 1, 1) = " "
            End If
        End If
        ' The string is assembled as a space, the two prefix characters, part 1's first digit, a
        ' dot, part 1's second digit, part 2, a dot and part 3. With prefix " 1", part1 "45",
        ' part2 "67" and part3 "890", this gives "  14.567.890".
        stFreq = " " & tmpFreq & Mid(stFreqPart1, 1, 1) & "." & Mid(stFreqPart1, 2, 1) & stFreqPart2 & "." & stFreqPart3

        Try
            ' The first 6 characters must parse as a number. If they don't, every display and VFO
            ' update is skipped, and only boInitialCall is reset.
            Dim fq As Single = Convert.ToSingle(Mid(stFreq, 1, 6))
        Catch ex As Exception
            GoTo ExitFormat
        End Try
AddZeros:
        ' Short strings are padded on the right with zeros to 12 characters, so "145.5" becomes
        ' "145.50000000", and longer strings are left unchanged. The grid lookups below compare
        ' against this padded text after trimming.
        If stFreq.Length < 12 Then stFreq = stFreq.PadRight(12, "0")

        ' Save is shown and Edit hidden by default; the two swap only when the frequency matches a
        ' memory row.
        Me.btnCtrlSave.Visible = True
        Me.btnCtrlEdit.Visible = False
        '***** Update MHz and label
        If inScanning = 0 Or Me.btnCtrlScan.Text = "SCOPE" Then
            Dim stScanNote As String = ""
            ' With tracking on, the current grid row is tried first and then every row of freqList
            ' in order, stopping at the first whose trimmed column 2 equals the trimmed frequency.
            ' If the loop finds nothing, intCount ends equal to freqList.Rows.Count, which the
            ' NotFound block uses to clear the memory label.
            If Me.mnuTrackSelected.Checked = True Then
                '***** Get name for memory channel if it exists
                If Trim(stFreq) = Trim(Convert.ToString(Me.grdList.Item(Me.grdList.CurrentRowIndex, 2))) Then
                    intCount = Me.grdList.CurrentRowIndex
                    GoTo ShowCurrentMemory
                Else
                    For intCount = 0 To freqList.Rows.Count - 1
                        If Trim(stFreq) = Trim(Convert.ToString(Me.grdList.Item(intCount, 2))) Then
                            GoTo ShowCurrentMemory
                        End If
                    Next
                End If
            End If
            GoTo NotFound
ShowCurrentMemory:
            ' Column 1 holds the name (a blank falls back to stDefaultName) and column 9 the
            ' notes. The label shows a 1-based number, so row 0 becomes "M#1".
            Dim stName As String = Trim(Convert.ToString(Me.grdList.Item(intCount, 1)))
            If stName.Length > 0 Then
                Me.lblName.Text = stName
            Else
                Me.lblName.Text = stDefaultName
            End If
            Me.lblMem.Text = "M#" & Convert.ToString(intCount + 1)
            stScanNote = Trim(Convert.ToString(Me.grdList.Item(intCount, 9)))
            Me.grdList.CurrentRowIndex = (intCount)
            Me.btnCtrlEdit.Visible = True
            Me.btnCtrlSave.Visible = False
            '***** Display notes if it exists
NotFound:
            ' Notes come from the matched row's note first, then from the form's scan note in
            ' range-scan mode. Otherwise the note is cleared when the name is blank or default, or
            ' when a DX scan is running.
            If stScanNote.Length > 0 Then
                Me.lblNotes.Text = stScanNote
            Else
                If Me.cboScanType.SelectedIndex = inScanRange Then
                    Me.lblNotes.Text = Me.stScanNote
                ElseIf Me.lblName.Text = "" Or Me.lblName.Text = stDefaultName Or Me.btnCtrlScan.Text = "DX" Then
                    SetScanNote("")
                End If
                ' When tracking is off, intCount keeps its initial 0, so this clearing then
                ' happens only for an empty list. A name starting with "DX:" is kept.
                If intCount >= freqList.Rows.Count Then
                    Me.lblMem.Text = ""
                    If Mid(Me.lblName.Text, 1, 3) <> "DX:" Then Me.lblName.Text = stDefaultName
                End If
            End If
        Else
            Me.lblNotes.Text = Me.stScanNote
        End If

        ' A changed frequency restarts the history timer and ends a running beacon scan.
        If stOldFreq <> stFreq Then
            Me.inHistoryTimer = 0
            If inScanning <> 0 And Me.cboScanType.SelectedIndex = inScanBeacon Then SetScanMode(False)
        End If
        Me.txtFreq.Text = stFreq
        ' The scrolling copy is seeded when empty and hidden once it matches the main display.
        If Me.txtFreqScroll.Text.Length = 0 Then Me.txtFreqScroll.Text = Me.txtFreq.Text
        If Me.txtFreq.Text = Me.txtFreqScroll.Text Then Me.txtFreqScroll.Visible = False
        SelectBand(stFreq)
        ' The frequency is stored at the current band index of the active VFO's list, and that
        ' band is remembered. Yaesu modes are parsed as hex text (stMode "0C" gives 12), Kenwood
        ' stores the character code of the first mode character, and Icom stores no mode.
        Select Case Me.btnVFO.Text
            Case "VFO-A"
                vfoFreqA.Item(Me.cboBand.SelectedIndex) = (stFreq)
                Select Case Me.cboRadio.SelectedIndex()
                    Case inYaesu
                        vfoModeA.Item(Me.cboBand.SelectedIndex) = CInt("&h" & stMode)
                    Case inKen
                        If stMode <> "" Then vfoModeA.Item(Me.cboBand.SelectedIndex) = Asc(stMode)
                    Case inIcom
                End Select
                vfoBandA = Me.cboBand.SelectedIndex

            Case "VFO-B"
                vfoFreqB.Item(Me.cboBand.SelectedIndex) = (stFreq)
                Select Case Me.cboRadio.SelectedIndex()
                    Case inYaesu
                        vfoModeB.Item(Me.cboBand.SelectedIndex) = CInt("&h" & stMode)
                    Case inKen
                        If stMode <> "" Then vfoModeB.Item(Me.cboBand.SelectedIndex) = Asc(stMode)
                    Case inIcom
                End Select
                vfoBandB = Me.cboBand.SelectedIndex
        End Select
        ' The mode and tone controls are driven from the mode code only when chkUseCBOMode is
        ' checked or boInitialCall is set; otherwise the frequency goes to ChkBandPlan.
        ' ValueMember holds "FormatRxFreq" while these controls change and is reset to an empty
        ' string after both branches.
        If Me.chkUseCBOMode.Checked Or boInitialCall = True Then
            Me.cboBand.ValueMember = "FormatRxFreq"
            Select Case Me.cboRadio.SelectedIndex()
                Case inYaesu
                    Select Case Me.cboModel.SelectedIndex()
                        Case Else
                            Me.cboTone.Visible = False
                            Me.cboDCS.Visible = False
                            Me.cboToneType.Visible = False
                    End Select
                Case inKen
                    Me.cboTone.Visible = False
                    Me.cboDCS.Visible = False
                    Me.cboToneType.Visible = False
                Case inIcom
                    ' Icom codes "0" to "3" map to LSB, USB, AM and CW at the same combo index.
                    ' Code "4" is FM on the PCR1000 and RTTY otherwise, and "5" and "6" both
                    ' select index 5. Any other code leaves the controls unchanged.
                    Select Case stMode
                        Case "0"
                            Me.cboMode.Text = "LSB"
                            Me.cboMode.SelectedIndex = 0
                            Me.cboTone.Visible = False
                            Me.cboDCS.Visible = False
                            Me.cboToneType.Visible = False
                        Case "1"
                            Me.cboMode.Text = "USB"
                            Me.cboMode.SelectedIndex = 1
                            Me.cboTone.Visible = False
                            Me.cboDCS.Visible = False
                            Me.cboToneType.Visible = False
                        Case "2"
                            Me.cboMode.Text = "AM"
                            Me.cboMode.SelectedIndex = 2
                            Me.cboTone.Visible = False
                            Me.cboDCS.Visible = False
                            Me.cboToneType.Visible = False
                        Case "3"
                            Me.cboMode.Text = "CW"
                            Me.cboMode.SelectedIndex = 3
                            Me.cboTone.Visible = False
                            Me.cboDCS.Visible = False
                            Me.cboToneType.Visible = False
                        Case "4"
                            If Me.cboModel.Text = "PCR1000" Then
                                Me.cboMode.Text = "FM"
                                Me.cboMode.SelectedIndex = 4
                                ''**** figure out tone
                                Select Case Me.cboToneType.SelectedIndex
                                    Case 0
                                        Me.cboTone.Visible = False
                                        Me.cboDCS.Visible = False
                                    Case 1, 2
                                        Me.cboTone.Visible = True
                                        Me.cboDCS.Visible = False
                                    Case 3
                                        Me.cboTone.Visible = False
                                        Me.cboDCS.Visible = True
                                End Select
                            Else
                                Me.cboMode.Text = "RTTY"
                                Me.cboMode.SelectedIndex = 4
                                Me.cboTone.Visible = False
                                Me.cboDCS.Visible = False
                                Me.cboToneType.Visible = False
                            End If
                        Case "5", "6"
                            If Me.cboModel.Text = "PCR1000" Then
                                Me.cboMode.Text = "FMw"
                                Me.cboMode.SelectedIndex = 5
                            Else
                                Me.cboMode.Text = "FM"
                                Me.cboMode.SelectedIndex = 5
                                Me.cboToneType.Visible = True
                            End If
                            ''**** figure out tone
                            Select Case Me.cboToneType.SelectedIndex
                                Case 0
                                    Me.cboTone.Visible = False
                                    Me.cboDCS.Visible = False
                                Case 1, 2
                                    Me.cboTone.Visible = True
                                    Me.cboDCS.Visible = False
                                Case 3
                                    Me.cboTone.Visible = False
                                    Me.cboDCS.Visible = True
                            End Select
                    End Select
                Case Else
                    Me.cboTone.Visible = False
                    Me.cboDCS.Visible = False
                    Me.cboToneType.Visible = False
            End Select
        Else
            ChkBandPlan(stFreq)
        End If
        Me.cboBand.ValueMember = ""
        ' A mode change with auto-announce on sets the history timer to its maximum.
        If stOldMode <> Me.cboMode.Text And Me.mnuAutoAnnounce.Checked = True Then inHistoryTimer = inMaxHistoryTimer
ExitFormat:
        ' This line is reached on every path, including the parse failure, so a set boInitialCall
        ' affects only one call.
        boInitialCall = False
    End Sub
    ''' <summary>
    ''' Each digit key passes its digit to InsertChr, which places it at the caret of txtFreqInput.
    ''' </summary>
    Private Sub btn1_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        InsertChr("1")
    End Sub
    Private Sub btn2_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        InsertChr("2")
    End Sub
    Private Sub btn3_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        InsertChr("3")
    End Sub
    Private Sub btn4_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        InsertChr("4")
    End Sub
    Private Sub btn5_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        InsertChr("5")
    End Sub
    Private Sub btn6_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        InsertChr("6")
    End Sub
    Private Sub btn7_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        InsertChr("7")
    End Sub
    Private Sub btn8_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        InsertChr("8")
    End Sub
    Private Sub btn9_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        InsertChr("9")
    End Sub
    Private Sub btn0_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        InsertChr("0")
    End Sub
    Private Sub btnPlus_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPlus.Click
        InsertChr("+")
    End Sub
    Private Sub btnMinus_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMinus.Click
        InsertChr("-")
    End Sub
    ''' <summary>
    ''' Escape discards the entry and closes the keypad, while btnClr empties it but leaves the
    ''' keypad open.
    ''' </summary>
    Private Sub btnEsc_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.txtFreqInput.Text = ""
        DisableKeyPad()

    End Sub
    Private Sub btnClr_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.txtFreqInput.Text = ""

    End Sub
    ''' <summary>
    ''' Backspace at the caret removes a selection if there is one, otherwise the character before
    ''' the caret; at position 0 with no selection nothing is removed. With "145.5" and the caret at
    ''' 3, the result is "14" &amp; ".5" = "14.5" and the caret moves to 2.
    ''' </summary>
    Private Sub btnBack_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Any step that raises is skipped, and the following steps still run.
        On Error Resume Next
        Dim stOrigBuffer As String, st1 As String, st2 As String, st3 As String, inCursorPos As Integer, inSelect As Integer
        stOrigBuffer = Me.txtFreqInput.Text
        inCursorPos = Me.txtFreqInput.SelectionStart()
        inSelect = Me.txtFreqInput.SelectionLength()
        If inCursorPos = 0 And inSelect = 0 Then
            st1 = stOrigBuffer
            st2 = ""
        ElseIf inCursorPos = 0 Then
            st1 = ""
            If inSelect < Len(stOrigBuffer) Then
                st2 = Mid(stOrigBuffer, 1 + inSelect, Len(stOrigBuffer))
            Else
                st2 = ""
            End If
        ElseIf inCursorPos > 0 And inCursorPos < Len(stOrigBuffer) Then
            If inSelect > 0 Then
                st1 = Mid(stOrigBuffer, 1, inCursorPos) 'if text is highlighted
                st2 = Mid(stOrigBuffer, inCursorPos + inSelect + 1, Len(stOrigBuffer)) 'so you can delete text by just hitting backspace
            Else
                st1 = Mid(stOrigBuffer, 1, inCursorPos - 1)
                st2 = Mid(stOrigBuffer, inCursorPos + 1, Len(stOrigBuffer))
            End If

        Else
            ' A caret at or past the end removes the last character. Empty text never reaches this
            ' branch because position 0 is handled first.
            st1 = Mid(stOrigBuffer, 1, Len(stOrigBuffer) - 1)
            st2 = ""
        End If

        Me.txtFreqInput.Text = st1 & st2
        ' With a selection the caret stays where the selection began; otherwise it steps back one.
        If inSelect > 0 Then
            Me.txtFreqInput.SelectionStart = (inCursorPos)
        Else
            Me.txtFreqInput.SelectionStart = (inCursorPos - 1)
        End If
        Me.txtFreqInput.SelectionLength() = 0
        Me.txtFreqInput.Focus()
    End Sub
    Private Sub btnDot_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        InsertChr(Me.btnDot.Text)
    End Sub
    ''' <summary>
    ''' Inserts chr at the caret of txtFreqInput, replacing any selection, and leaves the caret just
    ''' after it. For "1455" with the caret at 3, inserting "." gives "145" &amp; "." &amp; "5" =
    ''' "145.5" with the caret at 4.
    ''' </summary>
    Public Sub InsertChr(ByVal chr As String)
        On Error Resume Next
        Dim stOrigBuffer As String, st1 As String, st2 As String, inCursorPos As Integer, inSelect As Integer
        '***** typically inselect is zero.
        stOrigBuffer = Me.txtFreqInput.Text
        inCursorPos = Me.txtFreqInput.SelectionStart()
        inSelect = Me.txtFreqInput.SelectionLength()
        If inCursorPos = 0 And inSelect = 0 Then
            Me.txtFreqInput.Text = chr & stOrigBuffer
        ElseIf inCursorPos = 0 Then
            st1 = chr
            If inSelect < Len(stOrigBuffer) Then
                st2 = Mid(stOrigBuffer, 1 + inSelect, Len(stOrigBuffer))
            Else
                st2 = ""
            End If
            Me.txtFreqInput.Text = st1 & st2
        ElseIf inCursorPos > 0 And inCursorPos < Len(stOrigBuffer) Then
            If inSelect > 0 Then
                st1 = Mid(stOrigBuffer, 1, inCursorPos)
                st2 = Mid(stOrigBuffer, inCursorPos + inSelect + 1, Len(stOrigBuffer))

            Else
                st1 = Mid(stOrigBuffer, 1, inCursorPos)
                st2 = Mid(stOrigBuffer, inCursorPos + 1, Len(stOrigBuffer))
            End If
            Me.txtFreqInput.Text = st1 & chr & st2
        Else
            ' A caret at or beyond the end of the text appends the character.
            Me.txtFreqInput.Text = Me.txtFreqInput.Text & chr
        End If

        Me.txtFreqInput.SelectionStart() = (inCursorPos + 1)
        Me.txtFreqInput.SelectionLength() = 0
        Me.txtFreqInput.Focus()
    End Sub
    Private Sub txtFreqInput_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' Chr(13) is the Enter key; all other keys are left to the text box.
        If e.KeyChar = Chr(13) Then
            btnOK_Click(sender, e)  'set frequency when pressing Enter-key
        End If
    End Sub
    Private Sub txtFreq_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFreq.GotFocus
        ' Editing starts from the trimmed displayed frequency, and the "TXTFREQ" tag selects the
        ' default keypad layout in EnableKeyPad.
        Me.txtFreqInput.Text = Trim(Me.txtFreq.Text)
        Me.txtKeyPadReturnType.Text = "TXTFREQ"
        Me.lblKeyPad.Text = "FREQUENCY"
        EnableKeyPad()
    End Sub
    Private Sub mnuSetTime_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSetTime.Click
        Dim st As SYSTEMTIME
        ' GetSystemTime fills the structure with UTC. The hour is unpadded while minutes and
        ' seconds are padded to two digits, so 9:05:07 appears as "9:05:07" and 14:30:00 as
        ' "14:30:00".
        GetSystemTime(st)
        Dim h As String = Convert.ToString(st.wHour)
        Dim m As String = Convert.ToString(st.wMinute)
        If m.Length < 2 Then m = "0" & m
        Dim s As String = Convert.ToString(st.wSecond)
        If s.Length < 2 Then s = "0" & s

        Me.txtFreqInput.Text = h & ":" & m & ":" & s
        Me.txtKeyPadReturnType.Text = "SETTIME"
        Me.lblKeyPad.Text = "SET UTC TIME"
        EnableKeyPad()
    End Sub
    Private Sub EnableKeyPad()
        ' Polling is stopped while the keypad is open, and DisableKeyPad restarts it through
        ' EnableTmrPoll. All input text is then selected, so the first key typed replaces it.
        DisablePolling()
        Me.txtFreqInput.SelectionStart() = 0 'enable that if text is highlighted
        Me.txtFreqInput.SelectionLength() = Len(Me.txtFreqInput.Text)
        With Me.pnlKeyPad
            ' Log-edit and offset entries get a shorter OK button (top 140, height 40). Offset
            ' entries use "," for the dot key when decimal comma is on, and time entry uses ":".
            ' DisableKeyPad puts the dot key back to ".".
            Select Case UCase(Me.txtKeyPadReturnType.Text)
                Case "LOGEDITRSTS", "LOGEDITRSTR", "TXOFFSET", "LISTOFFSET"
                    Me.btnOK.Top = 140
                    Me.btnOK.Height = 40
                    If (UCase(Me.txtKeyPadReturnType.Text) = "TXOFFSET" Or UCase(Me.txtKeyPadReturnType.Text) = "LISTOFFSET") And Me.mnuDecimalComma.Checked = True Then
                        Me.btnDot.Text = ","
                    End If
                Case "SETTIME"
                    Me.btnDot.Text = ":"
                    Me.btnOK.Top = 120
                    Me.btnOK.Height = 60
                Case Else
                    Me.btnOK.Top = 120
                    Me.btnOK.Height = 60
            End Select
            .Left = Me.txtFreq.Left
            ' On a 320-pixel screen the panel sits 20 above the frequency box; on any other screen
            ' it sits 45 above.
            If inScrnHeight = 320 Then
                .Top = Me.txtFreq.Top - 20
            Else
                .Top = Me.txtFreq.Top - 45
            End If
            .Visible = True
            .BringToFront()
        End With
        Me.txtFreqInput.Focus()
    End Sub
    Private Sub DisableKeyPad()
        Me.txtFreqInput.Multiline = True
        Me.txtFreqInput.TextAlign = HorizontalAlignment.Center
        Me.inpPanel.Enabled = False

        Me.pnlKeyPad.Visible = False
        ' Restoring the dot key here undoes the "," or ":" that EnableKeyPad may have set for the
        ' last entry.
        Me.btnDot.Text = "."
        EnableTmrPoll()

    End Sub
    Private Sub EnableTmrPoll()
        ' Polling restarts only when online is checked or the scan button shows "BECN", and the
        ' timeout timer is then stopped. Otherwise both timers keep their current state.
        If Me.chkOnLine.Checked = True Or Me.btnCtrlScan.Text = "BECN" Then
            Me.tmrTimeout.Enabled = False
            Me.tmrPoll.Enabled = True
        End If
    End Sub
End Class
