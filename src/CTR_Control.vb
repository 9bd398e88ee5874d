' Drives a receiver-control form: a setup panel that writes settings to a Bluetooth serial
' adapter, a log-edit stepper, a six-button frequency bar, a DX band filter panel, key and
' hardware-button dispatch, and the level sliders and on/off switches. The Bluetooth save opens
' SerialPort, sends one command per setting and closes the port again, pausing after each write.
' Focus handlers share inpPanel: text boxes enable it and combo boxes disable it. The button bar
' keeps two sets of six stored entries, and the VFO label picks which set a click reads. Sliders
' copy their value to a progress bar and then send it to the radio.
Option Strict Off
Option Explicit On

Imports System
Imports SerialNET
Imports System.io
Imports System.Convert
Imports System.Drawing.imaging

Partial Public Class CTR

    Inherits System.Windows.Forms.Form

#Region " Windows Form Controls "


#End Region

    ''' <summary>
    ''' Runs DisableKeyPad before enabling inpPanel, then selects the whole text so input replaces
    ''' the old result instead of adding to it.
    ''' </summary>
    Private Sub txtLogEditResult3_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLogEditResult3.GotFocus

        DisableKeyPad()
        inpPanel.Enabled = True
        txtLogEditResult3.SelectAll()

    End Sub

    Private Sub txtLogEditResult4_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLogEditResult4.GotFocus

        DisableKeyPad()
        inpPanel.Enabled = True
        txtLogEditResult4.SelectAll()

    End Sub

    ''' <summary>
    ''' Clears the name and sets every combo to index 0, which is exactly the state Save reports as
    ''' "Nothing to change". The input panel stays off until the name box takes focus.
    ''' </summary>
    Private Sub mnuBluetooth_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuBluetooth.Click

        txtBlueName.Text = ""
        cboBlueBaud.SelectedIndex = 0
        cboBlueTxPwr.SelectedIndex = 0
        cboBluePower.SelectedIndex = 0

        inpPanel.Enabled = False

        With pnlBluetooth
            .Top = 1
            .Left = 25
            .Visible = True
            .BringToFront()
        End With

    End Sub

    ''' <summary>
    ''' Locks every editable field and the Save button. optBlueLync_CheckedChanged below unlocks the
    ''' same set.
    ''' </summary>
    Private Sub optBlueAir_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        inpPanel.Enabled = False
        txtBlueName.Enabled = False
        cboBlueBaud.Enabled = False
        cboBlueTxPwr.Enabled = False
        cboBluePower.Enabled = False
        btnBlueSave.Enabled = False

    End Sub

    Private Sub optBlueLync_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        inpPanel.Enabled = False

        txtBlueName.Enabled = True
        cboBlueBaud.Enabled = True
        cboBlueTxPwr.Enabled = True
        cboBluePower.Enabled = True
        btnBlueSave.Enabled = True

    End Sub

    ''' <summary>
    ''' The name is the only typed field, so only its focus enables inpPanel. The three combo
    ''' handlers below turn it off again as soon as a selection changes.
    ''' </summary>
    Private Sub txtBlueName_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBlueName.GotFocus

        inpPanel.Enabled = True

    End Sub

    Private Sub cboBlueBaud_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboBlueBaud.SelectedIndexChanged

        inpPanel.Enabled = False

    End Sub
    Private Sub cboBlueTxPwr_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboBlueTxPwr.SelectedIndexChanged

        inpPanel.Enabled = False

    End Sub
    Private Sub cboBluePower_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboBluePower.SelectedIndexChanged

        inpPanel.Enabled = False

    End Sub

    ''' <summary>
    ''' Hides the setup panel and asks for confirmation. It then opens SerialPort and sends the
    ''' command set for the chosen adapter type, showing a progress panel, and reports a summary
    ''' built from the selections.
    ''' </summary>
    Private Sub btnBlueSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBlueSave.Click

        Dim blueName As String
        Dim blueBaud As String = ""
        Dim blueSave As MsgBoxResult

        Dim blueMsg As String
        Dim txPower As String = ""

        inpPanel.Enabled = False

        With pnlBluetooth
            .Visible = False
            .SendToBack()
        End With

        ' The test uses And, which evaluates every term, so all four fields must be at their
        ' defaults for the save to be skipped.
        If Trim(txtBlueName.Text) = "" And cboBlueBaud.SelectedIndex = 0 And cboBlueTxPwr.SelectedIndex = 0 And cboBluePower.SelectedIndex = 0 Then

            MsgBox("Nothing to change", , "No change")

        Else

            ' Style 1 gives OK and Cancel buttons. On Cancel the GoTo jumps to EndSub, skipping
            ' all serial work and the progress panel.
            blueSave = MsgBox("The selected properties will be saved to flash memory on the BlueSMiRF board and will be used at power-up." & vbCr & vbCr _
                    & "It will take about 6 seconds to complete this process." & vbCr & vbCr _
                    & "NOTE: This command only works on BlueSMiRF devices.", 1, "Save to Flash Memory")

            If blueSave = vbCancel Then
                GoTo EndSub
            End If


            With SerialPort

                Try
                    ' Setting Enabled opens the port. If that throws, the sub exits before the
                    ' progress panel is shown.
                    .Enabled = True
                Catch ex As Exception
                    MessageBox.Show("Unable to open COM" & .ComPort & ":" & vbCr & vbCr & "If this is a Bluetooth port, make sure the port is enabled.")

                    Exit Sub
                End Try

                If .Enabled Then

                    Try
                        lblBlueProgress.Text = "Opening Bluetooth port..."

                        ' The progress panel is placed over the frequency display so it covers the
                        ' main readout while commands are sent.
                        With pnlBlueProgress
                            .Top = txtFreq.Top
                            .Left = txtFreq.Left
                            .Visible = True
                            .BringToFront()
                        End With

                        Select Case cboBTType.SelectedIndex

                            ' Type 1 first sends "+++" to reach command mode. Every command that
                            ' follows is paced the same way: Write, then Purge(True, True) to
                            ' clear both buffers, then a 300 ms DelayTime.
                            Case 1 'BlueSmirf

                                .Write("+++" & vbCr)
                                .Purge(True, True)
                                DelayTime(300)

                                blueName = Trim(txtBlueName.Text)
                                ' A blank or whitespace-only name sends no naming command.
                                If blueName.Length > 0 Then
                                    lblBlueProgress.Text = "Saving unit name = " & blueName
                                    .Write("ATSN," & blueName & vbCr)
                                    .Purge(True, True)
                                    DelayTime(300)
                                End If

                                ' Index 0 leaves txPower empty, so no power command is sent. For
                                ' index 2 the string is "ATSPF," & ",12,+", which gives
                                ' "ATSPF,,12,+" with two commas.
                                Select Case cboBlueTxPwr.SelectedIndex
                                    Case 1
                                        txPower = ",15,+"
                                    Case 2
                                        txPower = ",12,+"
                                    Case 3
                                        txPower = ",4,+"
                                    Case 4
                                        txPower = ",0,+"
                                End Select

                                If Trim(txPower) <> "" Then
                                    lblBlueProgress.Text = "Saving Tx Pwr..."
                                    .Write("ATSPF," & txPower & vbCr)
                                    .Purge(True, True)
                                    DelayTime(300)
                                End If

                                ' The baud codes depend on the adapter type: index 1 sends 236
                                ' here but 57 in the AirCable branch. Index 0 sends no baud
                                ' command.
                                Select Case cboBlueBaud.SelectedIndex
                                    ' For example, index 3 sends "ATSW20,79,0,1,1".
                                    Case 1
                                        blueBaud = "236"
                                    Case 2
                                        blueBaud = "157"
                                    Case 3
                                        blueBaud = "79"
                                    Case 4
                                        blueBaud = "39"
                                    Case 5
                                        blueBaud = "20"
                                    Case 6
                                        blueBaud = "10"
                                    Case 7
                                        blueBaud = "5"
                                    Case Else
                                        blueBaud = ""
                                End Select

                                If Not blueBaud = "" Then
                                    lblBlueProgress.Text = "Saving Baud Rate =" & cboBlueBaud.Text
                                    .Write("ATSW20," & blueBaud & ",0,1,1" & vbCr)
                                    .Purge(True, True)
                                    DelayTime(300)
                                End If

                                ' This command is sent on every type 1 save, whatever the
                                ' selections are.
                                .Write("ATSW24,2,0,0,0" & vbCr)
                                .Purge(True, True)
                                DelayTime(300)

                                ' Power index 0 writes no ATSW21 command, but the purge and 300 ms
                                ' delay after this block still run.
                                If cboBluePower.SelectedIndex = 1 Then
                                    .Write("ATSW21,1024,512,1024,512" & vbCr)

                                ElseIf cboBluePower.SelectedIndex = 2 Then
                                    .Write("ATSW21,4096,18,4096,18" & vbCr)
                                End If

                                .Purge(True, True)
                                DelayTime(300)
                                ' The reset command goes last, and the port is closed at once. The
                                ' adapter is then left alone during the wait that follows.
                                .Write("ATURST" & vbCr)
                                .Purge(True, True)
                                DelayTime(300)
                                .Enabled = False

                                blueMsg = "Writing to flash."

                                Dim x As Integer

                                ' Five 1000 ms waits each add a dot to the label. Together with
                                ' the earlier 300 ms steps this comes to roughly the six seconds
                                ' the prompt mentions.
                                For x = 1 To 5
                                    DelayTime(1000)
                                    blueMsg = blueMsg & "."
                                    lblBlueProgress.Text = blueMsg
                                Next

                                ' Cleared so the completion summary built below starts from an
                                ' empty string.
                                blueMsg = ""

                            Case 2 'AirCable

                                ' The type 2 command-mode string is sent without a carriage
                                ' return, unlike every other command in this sub.
                                .Write("$$$")
                                .Purge(True, True)
                                DelayTime(300)

                                Select Case cboBlueBaud.SelectedIndex

                                    Case 1
                                        blueBaud = "57"
                                    Case 2
                                        blueBaud = "38"
                                    Case 3
                                        blueBaud = "19"
                                    Case 4
                                        blueBaud = "96"
                                    Case 5
                                        blueBaud = "48"
                                    Case 6
                                        blueBaud = "24"
                                    Case 7
                                        blueBaud = "12"
                                    ' Index 0 and any index past 7 send no baud command.
                                    Case Else
                                        blueBaud = ""

                                End Select

                                ' Sent on every type 2 save, before the name and baud commands.
                                .Write("ST,255" & vbCr)
                                .Purge(True, True)
                                DelayTime(300)

                                blueName = Trim(txtBlueName.Text)
                                If blueName.Length > 0 Then
                                    lblBlueProgress.Text = "Saving unit name = " & blueName
                                    .Write("SN," & blueName & vbCr)
                                    .Purge(True, True)
                                    DelayTime(300)
                                End If

                                If Not blueBaud = "" Then
                                    lblBlueProgress.Text = "Saving Baud Rate =" & cboBlueBaud.Text
                                    ' The baud command gets a 600 ms delay, twice the usual pause.
                                    .Write("SU," & blueBaud & vbCr)
                                    .Purge(True, True)
                                    DelayTime(600)

                                    'put live baud rate on top of barrel swipe menu
                                    With mnuBaud
                                        .Text = "Baud=" & cboBlueBaud.Text
                                        ' Convert.ToInt32 parses the combo text. Text that is not
                                        ' a whole number throws, and the outer Catch then closes
                                        ' the port without showing the summary.
                                        Call SetMnuBaudCheck(Convert.ToInt32(cboBlueBaud.Text))
                                    End With

                                End If

                                ' The final command has no purge or delay; the port is closed
                                ' straight after it.
                                .Write("R,1" & vbCr)

                                .Enabled = False

                            Case Else
                                ' A type with no commands closes the port it opened; on-line the
                                ' port stays with the radio.
                                If Not chkOnLine.Checked Then .Enabled = False

                        End Select


                        ' The summary is built from the panel's selections for every adapter type,
                        ' not from the commands that were actually sent. Each selected item adds
                        ' its own line.
                        If Trim(txtBlueName.Text) <> "" Then
                            blueMsg = "- The name change may not show up in the PPC's Bluetooth list until after the next connect/disconnect cycle." & vbCr & vbCr
                        End If

                        If cboBlueBaud.SelectedIndex > 0 Then
                            blueMsg = blueMsg & "- The unit will operate at " & Convert.ToString(cboBlueBaud.SelectedItem) & " baud when used with non-CTR programs." & vbCr & vbCr
                        End If

                        If cboBlueTxPwr.SelectedIndex > 0 Then
                            blueMsg = blueMsg & "- The unit's power has been set to " & Convert.ToString(cboBlueTxPwr.SelectedItem) & "." & vbCr & vbCr
                        End If

                        If cboBluePower.SelectedIndex = 1 Then
                            blueMsg = blueMsg & "- The unit will operate at normal current drain for AC operation (approx 48 mA idle)."
                        ElseIf cboBluePower.SelectedIndex = 2 Then
                            blueMsg = blueMsg & "- The unit will operate at low current drain for battery operation (approx 2 mA idle)."
                        End If

                        MessageBox.Show(blueMsg, "Property Update Complete")

                    Catch ex As Exception
                        ' Any failure during the sequence closes the port and skips the summary.
                        ' The progress panel is still hidden below, because that step sits outside
                        ' the Try.
                        .Enabled = False

                    End Try

                End If
            End With

            With pnlBlueProgress
                .Visible = False
                .SendToBack()
            End With


        End If

EndSub:

    End Sub


    ''' <summary>
    ''' Sets a BlueRadios adapter's serial rate to SerialPort.BaudRate with the commands the Save
    ''' button uses. A Roving Networks adapter (type 2) has a fixed rate.
    ''' </summary>
    Private Sub SetBlueBaud()

        ' A rate missing from the table leaves blueBaud empty, and then nothing is sent. For
        ' example, 19200 maps to "79", the same code that combo index 3 sends in
        ' btnBlueSave_Click. This sub neither opens nor closes SerialPort.
        Dim blueBaud As String = ""

        If cboBTType.SelectedIndex = 1 Then

            Select Case SerialPort.BaudRate
                Case 57600
                    blueBaud = "236"
                Case 38400
                    blueBaud = "157"
                Case 19200
                    blueBaud = "79"
                Case 9600
                    blueBaud = "39"
                Case 4800
                    blueBaud = "20"
                Case 2400
                    blueBaud = "10"
                Case 1200
                    blueBaud = "5"
            End Select

            If blueBaud <> "" Then
                With SerialPort
                    .Write("+++" & vbCr)
                    .Purge(True, True)
                    DelayTime(300)
                    ' Uses the same ATSW20 form and 300 ms pacing as the Save button, followed by
                    ' the reset command.
                    .Write("ATSW20," & blueBaud & ",0,1,1" & vbCr)
                    .Purge(True, True)
                    DelayTime(300)
                    .Write("ATURST" & vbCr)
                    .Purge(True, True)
                    DelayTime(300)
                End With
            End If

        End If

    End Sub

    ''' <summary>
    ''' Hides both the setup panel and the progress panel, so leaving mid-save does not leave the
    ''' progress panel on screen.
    ''' </summary>
    Private Sub btnBluetoothExit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBluetoothExit.Click

        inpPanel.Enabled = False

        With pnlBluetooth
            .Visible = False
            .SendToBack()
        End With

        With pnlBlueProgress
            .Visible = False
            .SendToBack()
        End With

    End Sub
    Private Sub hscLogEditSelect_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles hscLogEditSelect.ValueChanged

        ' The Static flag blocks re-entry. Resetting Value to 0 near the end raises ValueChanged
        ' again, and that nested call must return at once.
        Static busy As Boolean

        If busy Then Exit Sub
        busy = True
        ' A value of 1 steps forward one row and -1 steps back one row, wrapping at both ends.
        ' With 5 rows and row 4 current, +1 goes to row 0. With zero rows nothing moves, but the
        ' edit labels are still set.
        Select Case hscLogEditSelect.Value
            Case 1
                If grdLog.CurrentRowIndex < logList.Rows.Count - 1 Then
GetNextLogEntry:
                    grdLog.CurrentRowIndex += hscLogEditSelect.Value
                    EditLog()
                Else
                    If logList.Rows.Count > 0 Then
                        grdLog.CurrentRowIndex = 0
                        EditLog()
                    End If
                End If
            Case -1
                If grdLog.CurrentRowIndex > 0 Then
                    ' Jumps into the forward branch with Value still -1, so adding Value moves
                    ' back one row.
                    GoTo GetNextLogEntry
                Else
                    If logList.Rows.Count > 0 Then
                        grdLog.CurrentRowIndex = logList.Rows.Count - 1
                        EditLog()
                    End If
                End If
        End Select
        ' Returning to 0 makes each scroll click act as a single step.
        hscLogEditSelect.Value = 0
        txtLogEditReturn.Text = "EDIT"
        btnLogEditDelete.Visible = True
        busy = False
    End Sub
    Private Sub btnBtnBar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBtnBar.Click

        With picBtnBar

            ' The bar image matches the active VFO: image 0 for A and image 1 for B.
            If btnVFO.Text = "VFO-A" Then
                .Image = ImageList2.Images(0)
            Else
                .Image = ImageList2.Images(1)
            End If

            ' If Left differs from cboMode.Left, the bar is shown over the band combo with scan
            ' mode turned off. Otherwise it is parked at 400,15 and hidden.
            If .Left <> cboMode.Left Then
                SetScanMode(False)
                .Left = cboBand.Left
                .Top = cboBand.Top - 4
                .Visible = True
                .BringToFront()
                btnBtnBar.BackColor = Color.Blue
                btnBtnBar.ForeColor = Color.White
                btnBtnBar.Text = "BTN"
            Else
                .Left = 400
                .Top = 15
                .Visible = False
                .SendToBack()
                btnBtnBar.BackColor = Color.LightBlue
                btnBtnBar.ForeColor = Color.Black
                btnBtnBar.Text = "Btn"
            End If

        End With

    End Sub

    Private Sub picBtnBar_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles picBtnBar.MouseUp

        Dim btn As Integer = 0
        Dim setBtn As Integer = 0
        ' X picks one of six 37-pixel columns, and the last column has no right-hand limit. Inside
        ' a column, a top-left corner (Y < 10) gives setBtn 1, a bottom-right corner (Y > 22)
        ' gives 2, and anywhere else gives 0. For example, X=40, Y=5 is button 2 with setBtn 1,
        ' and X=70, Y=30 is button 2 with setBtn 2.
        Select Case e.X

            Case Is < 37        'btn 1
                btn = 1
                If e.Y < 10 And e.X < 10 Then
                    setBtn = 1
                ElseIf e.Y > 22 And e.X > 25 Then
                    setBtn = 2
                End If

            Case Is < 74        'btn 2
                btn = 2
                If e.Y < 10 And e.X < 47 Then
                    setBtn = 1
                ElseIf e.Y > 22 And e.X > 63 Then
                    setBtn = 2
                End If

            Case Is < 111       'btn 3
                btn = 3
                If e.Y < 10 And e.X < 84 Then
                    setBtn = 1
                ElseIf e.Y > 22 And e.X > 99 Then
                    setBtn = 2
                End If

            Case Is < 148       'btn 4
                btn = 4
                If e.Y < 10 And e.X < 121 Then
                    setBtn = 1
                ElseIf e.Y > 22 And e.X > 136 Then
                    setBtn = 2
                End If

            Case Is < 185       'btn 5
                btn = 5
                If e.Y < 10 And e.X < 158 Then
                    setBtn = 1
                ElseIf e.Y > 22 And e.X > 173 Then
                    setBtn = 2
                End If

            Case Else           'btn 6
                btn = 6
                If e.Y < 10 And e.X < 195 Then
                    setBtn = 1
                ElseIf e.Y > 22 And e.X > 209 Then
                    setBtn = 2
                End If

        End Select

        ' btn is set in every branch, so SetBtnFreq is called on every release.
        If btn > 0 Then SetBtnFreq(btn, setBtn)

    End Sub

    Private Sub SetBtnFreq(ByVal btn As Integer, ByVal setBtn As Integer)

        Try
            Dim newFreq As String
            Dim newMode As String
            Dim newTone As String
            Dim btnOffset As Integer

            'determine which vfo is active -
            If btnVFO.Text = "VFO-B" Then
                btnOffset = 6
            Else
                btnOffset = 0
            End If

            Select Case setBtn

                Case 0  'change the active frequency to what is in the button

                    newFreq = Convert.ToString(btnBarFreq.Item(btn + btnOffset - 1))
                    FormatFreq(newFreq)

                    ' Pressing the button whose frequency is already tuned swaps the VFO and reads
                    ' the same button from the other set. For example, VFO-A button 2 then tunes
                    ' index 7.
                    If newFreq = txtFreq.Text Then

                        Select Case btnVFO.Text

                            Case "VFO-A"
                                btnOffset = 6
                                btnVFO.Text = "VFO-B"
                                btnAB.Text = "A=B"
                                picBtnBar.Image = ImageList2.Images(1)

                            Case "VFO-B"
                                btnOffset = 0
                                btnVFO.Text = "VFO-A"
                                btnAB.Text = "B=A"
                                picBtnBar.Image = ImageList2.Images(0)

                        End Select

                        'get the new frequeny out of the button
                        newFreq = Convert.ToString(btnBarFreq.Item(btn + btnOffset - 1))
                        FormatFreq(newFreq)
                        picBtnBar.Refresh()

                    End If

                    ' The band is selected before the frequency is sent. The mode and tone then
                    ' follow, each after a 200 ms delay, and only when they differ from the
                    ' current value.
                    SelectBand(newFreq)

                    txtFreqScroll.Text = newFreq
                    txtFreqScroll.Visible = True
                    TxFreq(newFreq)

                    newMode = Convert.ToString(btnBarMode.Item(btn + btnOffset - 1))

                    If Not newMode = cboMode.Text Then
                        DelayTime(200)
                        cboMode.Text = newMode
                    End If

                    newTone = Convert.ToString(btnBarTone.Item(btn + btnOffset - 1))

                    If Not newTone = cboTone.Text Then
                        ' The tone is applied only while the tone combo is visible.
                        If cboTone.Visible Then
                            DelayTime(200)
                            cboTone.Text = newTone

                        End If
                    End If

                Case 1, 2

                    ' Corner 1 prefills the keypad with the current frequency, and corner 2 with
                    ' the button's stored frequency.
                    If setBtn = 1 Then
                        txtFreqInput.Text = txtFreq.Text

                    Else
                        txtFreqInput.Text = Convert.ToString(btnBarFreq.Item(btn + btnOffset - 1))

                    End If

                    ' Records the slot index and corner for the keypad's return. VFO-B button 3,
                    ' corner 2, gives "9-2". The label shows the unadjusted button number.
                    txtKeyPadReturnType.Text = (btn + btnOffset) & "-" & setBtn
                    lblKeyPad.Text = "SET " & btnVFO.Text & " BUTTON " & btn

                    EnableKeyPad()

            End Select

        Catch ex As Exception

        End Try

    End Sub

    Private Sub btnDXLookupCall_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDXLookupCall.Click

        LookupDXCall()

    End Sub


    Private Sub btnDXFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDXFilter.Click

        With pnlDXFilter
            ' The button toggles the panel. Closing it, here or with OK, saves the settings
            ' through SaveIniFile.
            If Not .Visible Then
                .Left = 1
                .Top = 1
                .Visible = True
                .BringToFront()
            Else
                .Visible = False
                Call SaveIniFile()
            End If
        End With

    End Sub

    Private Sub btnDXFilterOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDXFilterOk.Click

        pnlDXFilter.Visible = False
        Call SaveIniFile()

    End Sub

    Private Sub btnDXSelectAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDXSelectAll.Click

        DXFilterSelect(True)

    End Sub

    Private Sub btnDXClearAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDXClearAll.Click

        DXFilterSelect(False)

    End Sub

    ''' <summary>
    ''' Sets all fourteen band check boxes to the same state.
    ''' </summary>
    Private Sub DXFilterSelect(ByVal flag As Boolean)

        chkDX160.Checked = flag
        chkDX80.Checked = flag
        chkDX60.Checked = flag
        chkDX40.Checked = flag
        chkDX30.Checked = flag
        chkDX20.Checked = flag
        chkDX17.Checked = flag
        chkDX15.Checked = flag
        chkDX12.Checked = flag
        chkDX10.Checked = flag
        chkDX6.Checked = flag
        chkDX2.Checked = flag
        chkDX220.Checked = flag
        chkDX440.Checked = flag

    End Sub

    Public Sub ButtonPressed(ByVal button As Integer)

        ' While offline only Enter gets through, so scan mode can still be toggled.
        If chkOnLine.Checked = False And button <> Keys.Enter Then Exit Sub

        Select Case button

            Case Keys.Left

                ' Left and Right step by SmallChange, clamped to 0 and Maximum. For example, Value
                ' 3 with SmallChange 5 gives 0.
                If hscCoarse.Value > hscCoarse.SmallChange Then
                    hscCoarse.Value = hscCoarse.Value - hscCoarse.SmallChange
                Else
                    hscCoarse.Value = 0
                End If

            Case Keys.Right

                If hscCoarse.Value < hscCoarse.Maximum - hscCoarse.SmallChange Then
                    hscCoarse.Value = hscCoarse.Value + hscCoarse.SmallChange
                Else
                    hscCoarse.Value = hscCoarse.Maximum
                End If

            Case Keys.Up

                Select Case cboScanType.SelectedIndex

                    ' In these five scan types Up and Down move the coarse slider by LargeChange.
                    ' In any other type they set vscMem.Value, with Up giving -1 and Down giving
                    ' 1.
                    Case inScanBand, inScanRange, inScanBeacon, inScanScope, inScanDXClstr
                        if hscCoarse.Value < hscCoarse.Maximum - hscCoarse.LargeChange then
                            hscCoarse.Value += hscCoarse.LargeChange
                        Else
                            hscCoarse.Value = hscCoarse.Maximum
                        End if
                        
                    Case Else
                        vscMem.Value = -1

                End Select

            Case Keys.Down

                Select Case cboScanType.SelectedIndex
                
                    Case inScanBand, inScanRange, inScanBeacon, inScanScope, inScanDXClstr
                        If hscCoarse.Value > hscCoarse.LargeChange Then
                            hscCoarse.Value -= hscCoarse.LargeChange
                        Else
                            hscCoarse.Value = 0
                        End If
                    Case Else
                        vscMem.Value = 1
                End Select

            Case Keys.Enter
                ToggleScanMode()

            ' The two upper hardware buttons set vscBand.Value to 1 or -1.
            Case KeysHardware.hwBtn1  'up volume
                vscBand.Value = 1
            Case KeysHardware.hwBtn2  'dn volume
                vscBand.Value = -1
            Case KeysHardware.hwBtn3  'volume knob dn
                ' Volume steps by LargeChange and is clamped to 0 and Maximum. The new value then
                ' reaches the radio through tbrVolume_ValueChanged.
                If tbrVolume.Value > tbrVolume.LargeChange Then
                    tbrVolume.Value -= tbrVolume.LargeChange
                Else
                    tbrVolume.Value = 0
                End If

            Case KeysHardware.hwBtn4   'volume knob up
                If tbrVolume.Value < tbrVolume.Maximum - tbrVolume.LargeChange Then
                    tbrVolume.Value += tbrVolume.LargeChange
                Else
                    tbrVolume.Value = tbrVolume.Maximum
                End If

        End Select

    End Sub
    ''' <summary>
    ''' Each level slider shows its value on its bar and sends it to the radio.
    ''' </summary>
    Private Sub tbrVolume_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbrVolume.ValueChanged

        ' The progress bar takes the slider's value directly, so its range must cover the slider's
        ' range. Otherwise the assignment throws.
        prgVolume.Value = tbrVolume.Value
        SetVolume()

    End Sub

    Private Sub tbrSquelch_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbrSquelch.ValueChanged

        prgSquelch.Value = tbrSquelch.Value
        SetSquelch()

    End Sub

    Private Sub tbrIFShift_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbrIFShift.ValueChanged

        prgIFShift.Value = tbrIFShift.Value
        SetIFShift()

    End Sub

    ''' <summary>
    ''' The DSP noise reducer level is J82.
    ''' </summary>
    Private Sub tbrDSP_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbrDSP.ValueChanged

        prgDSP.Value = tbrDSP.Value
        TxPCRMsg("J82" & PCRHex(tbrDSP.Value))

    End Sub

    Private Sub btnCenterPCRCtrls_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCenterPCRCtrls.Click

        ' Setting the value raises ValueChanged, which sends the centered shift to the radio.
        tbrIFShift.Value = 128

    End Sub

    ''' <summary>
    ''' AGC J45, noise blanker J46, attenuator J47, DSP J81 and auto notch J83: 01 on, 00 off.
    ''' </summary>
    Private Sub chkAGC_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAGC.CheckedChanged

        ' CInt(True) is -1 in Visual Basic, and Math.Abs turns it into 1. False stays 0.
        TxPCRMsg("J45" & PCRHex(Math.Abs(CInt(chkAGC.Checked))))

    End Sub

    Private Sub chkNB_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkNB.CheckedChanged

        TxPCRMsg("J46" & PCRHex(Math.Abs(CInt(chkNB.Checked))))

    End Sub

    Private Sub chkATT_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkATT.CheckedChanged

        TxPCRMsg("J47" & PCRHex(Math.Abs(CInt(chkATT.Checked))))

    End Sub

    Private Sub chkDSPOn_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDSPOn.CheckedChanged

        TxPCRMsg("J81" & PCRHex(Math.Abs(CInt(chkDSPOn.Checked))))

    End Sub

    Private Sub chkDSPNotch_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDSPNotch.CheckedChanged

        TxPCRMsg("J83" & PCRHex(Math.Abs(CInt(chkDSPNotch.Checked))))

    End Sub

    ''' <summary>
    ''' DTMF digits are read into txtDTMF while checked, starting from an empty box.
    ''' </summary>
    Private Sub chkDTMF_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDTMF.CheckedChanged

        ' The digit box is cleared only when the switch is turned on, while the timer is reset on
        ' both on and off.
        If chkDTMF.Checked Then txtDTMF.Text = ""
        inDTMFTimer = 0

    End Sub

    Private Sub mnuEnableHdwareBtns_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEnableHdwareBtns.Click

        ' The handler only flips the menu's check mark.
        mnuEnableHdwareBtns.Checked = Not mnuEnableHdwareBtns.Checked

    End Sub

End Class
