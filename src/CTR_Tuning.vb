' Handles tuning on the radio-control form: it maps a frequency in hertz to one of 35 band slots,
' keeps the coarse slider, band combo and VFO colours in step with it, and sends new frequencies
' and modes through TxFreq and SetMode. The tables built by SetBandRange (labels in cboBand,
' bandLow, bandSpan, vfoFreqA, vfoFreqB) share one index, so SelectBand's band numbers,
' cboBand.SelectedIndex and the VFO lists must stay aligned. Code that changes a combo first sets
' cboBand.ValueMember to a non-empty tag and clears it afterward, and the SelectedIndexChanged
' handlers skip their work while it is set, so changes made by code are not sent to the radio
' again. The step buttons, band stepper, mode and filter handlers act only while chkOnLine is
' checked.
Imports System.Threading.Thread
Imports System.Math
Imports System.Drawing.Text
Imports System.IO.Ports
Imports Microsoft.WindowsCE.Forms
Imports System.Runtime.InteropServices
Imports System.Media


Partial Public Class CTR
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' True from entry to exit of SetMode's body, and cleared at the end whether or not the radio
    ''' is online.
    ''' </summary>
    Private m_BusySetMode As Boolean
    ''' <summary>
    ''' Frequency text followed directly by the mode text, with no separator, as stored by the last
    ''' ChkCBOHistory call; a match means nothing changed and no announcement is made.
    ''' </summary>
    Private stLastFreqMode As String


#Region "SetBandRange"

    ''' <summary>
    ''' Finds the band index for a frequency, updates the coarse slider range and position, colours
    ''' the VFO and frequency boxes, and selects the band in cboBand, remembering it in oldBand and
    ''' inOldBand for the next call.
    ''' </summary>
    Private Sub SelectBand(ByVal freq As String)
        Dim inNewBand As Integer
        Dim lnFreq As Long
        Dim inTune As Integer
        Dim stOrigFreq As String

        ' The non-empty tag makes cboBand_SelectedIndexChanged ignore the SelectedIndex change
        ' below, so selecting the band here does not retune the radio.
        cboBand.ValueMember = "AUTO"
        stOrigFreq = freq
        UnformatFreq(freq)

        ' Convert.ToInt64 throws on text that is not a whole number, so freq must be plain hertz
        ' digits once UnformatFreq has run.
        lnFreq = Convert.ToInt64(freq)

        ' Select Case takes the first matching Case, so the amateur and named ranges win over the
        ' overlapping generic ones listed later; for example 7,100,000 matches 40 m (7) before
        ' Gen1 (0).
        Select Case lnFreq
            ' Zero leaves the band unchanged.
            Case Is = 0     '//for Settings DLG

                inNewBand = inOldBand
            Case 500000 To 1799990
                inNewBand = 3
            Case 1800000 To 1999990
                inNewBand = 4
            Case 3500000 To 3999990
                inNewBand = 5
            Case 5330500 To 5403500
                inNewBand = 6
            Case 7000000 To 7299990
                inNewBand = 7
            Case 10100000 To 10149990
                inNewBand = 8
            Case 14000000 To 14349990
                inNewBand = 9
            Case 18068000 To 18167990
                inNewBand = 10
            Case 21000000 To 21449990
                inNewBand = 11
            Case 24890000 To 24989990
                inNewBand = 12
            Case 28000000 To 29699990
                inNewBand = 13
            Case 50000000 To 53999990
                inNewBand = 14
            Case 144000000 To 147999990
                inNewBand = 15
            Case 219000000 To 224999990
                inNewBand = 16
            Case 420000000 To 449999990
                inNewBand = 17
            Case 902000000 To 927999990
                inNewBand = 18
            ' This range comes before the 1200000000 range, so 1,250,000,000 gives band 19, and
            ' band 34 only catches 1,200,000,000 to 1,239,999,999.
            Case 1240000000 To 1299999990
                inNewBand = 19
            Case 76000000 To 107999990
                inNewBand = 20
            Case 108000000 To 135999990
                inNewBand = 21
            Case 136000000 To 153999990
                inNewBand = 22
            Case 154000000 To 199999990
                inNewBand = 23
            ' Reached only by frequencies outside every earlier range; for example 12,000,000
            ' falls here and gives Gen1 (0).
            Case 100000 To 14999990
                inNewBand = 0
            Case 15000000 To 32999990
                inNewBand = 1
            Case 33000000 To 75999990
                inNewBand = 2
            Case 200000000 To 299999990
                inNewBand = 24
            Case 300000000 To 399999990
                inNewBand = 25
            Case 400000000 To 499999990
                inNewBand = 26
            Case 500000000 To 599999990
                inNewBand = 27
            Case 600000000 To 699999990
                inNewBand = 28
            Case 700000000 To 799999990
                inNewBand = 29
            Case 800000000 To 899999990
                inNewBand = 30
            Case 900000000 To 999999990
                inNewBand = 31
            Case 1000000000 To 1099999990
                inNewBand = 32
            Case 1100000000 To 1199999990
                inNewBand = 33
            Case 1200000000 To 1299999990
                inNewBand = 34

            ' Frequencies in no listed range, such as above 1,299,999,990, keep the previous band.
            Case Else
                inNewBand = inOldBand
        End Select

        ' Moving to another band ends band spread; if it was checked, unchecking fires
        ' chkBandSpread_CheckStateChanged, which runs SelectBand again with txtFreq's text.
        If inOldBand <> inNewBand Then
            chkBandSpread.Checked = False
        End If

        ' The slider and VFO colours are updated only when btnLock reads "LOCK" in any letter
        ' case; any other text leaves them unchanged.
        Select Case UCase(btnLock.Text)
            Case Is <> "LOCK"
            Case Else
                If chkBandSpread.Checked = False Then
                    ' A scrollbar's highest value reachable by the user is Maximum − LargeChange +
                    ' 1, so adding 9 with LargeChange 10 lets it reach span\res; for 40 m,
                    ' 299990\1000 + 9 = 308 and the reachable top is 299.
                    hscCoarse.Maximum = Convert.ToInt32(bandSpan(inNewBand)) \ inSliderRes + 9
                    hscCoarse.Minimum = 0
                    hscCoarse.SmallChange = 1
                    hscCoarse.LargeChange = 10
                    ' The slider position is the offset from the band's low edge in steps;
                    ' 7,040,000 on 40 m at 1000 Hz gives (7040000 − 7000000)\1000 = 40.
                    inTune = Convert.ToInt32((lnFreq - Convert.ToInt64(bandLow(inNewBand))) \ inSliderRes)

                    hscCoarse.Value = inTune
                    ' Colours show which VFO is active; any other btnVFO text leaves the colours
                    ' unchanged.
                    Select Case btnVFO.Text
                        Case Is = "VFO-A"
                            btnVFO.BackColor = Color.LemonChiffon
                            btnAB.BackColor = Color.PaleTurquoise
                        Case Is = "VFO-B"
                            btnVFO.BackColor = Color.PaleTurquoise
                            btnAB.BackColor = Color.LemonChiffon
                    End Select
                Else
                    ' In band spread the slider covers 20 steps around the spread centre; at 1000
                    ' Hz the maximum is 20000.
                    hscCoarse.Maximum = (inSliderRes * 20)
                    ' chkBandSpread.Text holds the frequency stored when spread was switched on,
                    ' so only that frequency recentres the slider at half range (10000 in the
                    ' example above); other frequencies keep the current position.
                    If stOrigFreq = chkBandSpread.Text Then hscCoarse.Value = ((inSliderRes * 20) \ 2)
                    btnVFO.BackColor = Color.PaleGreen
                End If
        End Select

        ' The frequency boxes always take btnVFO's colour, including when the lock branch above
        ' left that colour alone.
        txtFreq.BackColor = btnVFO.BackColor
        txtFreqScroll.BackColor = btnVFO.BackColor
        txtFreqInput.BackColor = btnVFO.BackColor

        cboBand.SelectedIndex = inNewBand
        oldBand = cboBand.Text
        inOldBand = inNewBand
        cboBand.ValueMember = ""

    End Sub

#End Region

#Region "Process Freq"
    ''' <summary>
    ''' Shows and sends a new frequency while online: polling and the timeout timer stop, the scroll
    ''' box takes over the display, memory labels are cleared, TxFreq sends the value and polling
    ''' restarts.
    ''' </summary>
    Private Sub ProcessFreqChange(ByVal freq As String)

        If chkOnLine.Checked Then
            ' The timers are stopped first so a poll reply cannot overwrite the display while the
            ' new frequency is being sent.
            tmrTimeout.Enabled = False
            If tmrPoll.Enabled = False Then
                DisablePolling()
            End If
            tmrPoll.Enabled = False

            With txtFreqScroll

                ' txtFreqScroll is placed exactly over txtFreq, and other handlers read the
                ' frequency from it whenever it is visible.
                .Top = txtFreq.Top
                .Left = txtFreq.Left
                .Visible = True

            End With

            FormatFreq(freq)

            ' A tuned frequency no longer belongs to a stored memory, so the memory number and
            ' name are reset.
            lblMem.Text = ""
            lblName.Text = stDefaultName
            If cboScanType.SelectedIndex <> inScanRange Then SetScanNote(" ")

            ' Tags combo changes made while sending so the band and mode handlers do not send
            ' again.
            cboBand.ValueMember = "ProcessFreqChange"
            txtFreqScroll.Text = freq

            DisablePolling()
            TxFreq(freq)

            ' In scope mode the scope counter is set back to 6 and every stored scope sample is
            ' zeroed so the new frequency starts a fresh sweep.
            If btnCtrlScan.Text = "SCOPE" Then
                inScopeCntr = 6
                Dim inCntr As Integer
                For inCntr = 0 To arPCRScope.Count - 1
                    arPCRScope(inCntr) = 0
                Next
                FormatRxFreq(freq)
            End If
            cboBand.ValueMember = ""
            ' Polling is turned back on even though it was off before the call.
            tmrPoll.Enabled = True
        End If

    End Sub


#End Region

#Region "SetCBOS"

    ''' <summary>
    ''' Optionally announces a changed frequency or mode, then adds the frequency with its mode to
    ''' the top of cboHistory unless it is already listed.
    ''' </summary>
    Private Sub ChkCBOHistory(ByVal freq As String)
        Dim stOldHistory(18) As String
        ' Announcing only happens when the frequency or mode differs from the previous call.
        ' stLastFreqMode is updated even when announcing is off.
        If Not freq & cboMode.Text = stLastFreqMode And mnuAutoAnnounce.Checked Then

            ChkBandPlan(freq)
            PlayFreqMode()

        End If
        stLastFreqMode = freq & cboMode.Text

        Dim inCntr1 As Integer
        ' The check is a substring match, so any entry containing the frequency text counts as
        ' present and the list is left as it is.
        For inCntr1 = 0 To cboHistory.Items.Count - 1
            If InStr(Convert.ToString(cboHistory.Items.Item(inCntr1)), freq) > 0 Then
                Exit Sub
            End If
        Next

        ' Up to 19 old entries are saved; reading past the last item throws and the Catch ends the
        ' copy.
        For inCntr1 = 0 To UBound(stOldHistory) Step 1
            Try
                stOldHistory(inCntr1) = Convert.ToString(cboHistory.Items.Item(inCntr1))
            Catch
                Exit For
            End Try
        Next

        ' The list is rebuilt newest first, so it holds at most 20 entries and the oldest one
        ' drops off when it is full.
        cboHistory.Items.Clear()

        cboHistory.Items.Add(freq & "     " & cboMode.Text)

        For inCntr1 = 0 To UBound(stOldHistory) Step 1
            ' Copying stops at the first empty slot, which marks the end of the saved entries.
            If stOldHistory(inCntr1) <> "" Then
                cboHistory.Items.Add(stOldHistory(inCntr1))
            Else
                Exit For
            End If
        Next
        cboHistory.Visible = True
    End Sub

    'Have to add the sender and the event arguments in order to override. else this would have built fine and you would not know why the 
    'txtfocus is not being called when entered from the history box.
    Private Sub txtFreqScroll_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFreqScroll.GotFocus
        txtFreq_GotFocus(sender, e)
    End Sub

    ''' <summary>
    ''' The scrollbar acts as an up/down button: up (value −1) raises the frequency by 10 Hz and
    ''' down (value 1) lowers it.
    ''' </summary>
    Private Sub vsc10_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles vsc10.ValueChanged
        If chkOnLine.Checked Then
            Select Case vsc10.Value
                Case -1
                    ProcessFreqStep(10)
                Case 1
                    ProcessFreqStep(-10)
            End Select
        End If
        ' Resetting to 0 lets the next click register again; the ValueChanged event this raises
        ' matches neither case.
        vsc10.Value = 0
    End Sub

    ''' <summary>
    ''' Same pattern as vsc10, stepping ±100 Hz.
    ''' </summary>
    Private Sub vsc100_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles vsc100.ValueChanged
        If chkOnLine.Checked Then
            Select Case vsc100.Value
                Case -1
                    ProcessFreqStep(100)
                Case 1
                    ProcessFreqStep(-100)
            End Select
        End If
        vsc100.Value = 0
    End Sub


    ''' <summary>
    ''' Same pattern, stepping ±1000 Hz.
    ''' </summary>
    Private Sub vsc1000_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles vsc1000.ValueChanged
        If chkOnLine.Checked Then
            Select Case vsc1000.Value
                Case -1
                    ProcessFreqStep(1000)
                Case 1
                    ProcessFreqStep(-1000)
            End Select
        End If
        vsc1000.Value = 0
    End Sub


    ''' <summary>
    ''' Same pattern, stepping ±10,000 Hz.
    ''' </summary>
    Private Sub vsc10k_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles vsc10k.ValueChanged
        If chkOnLine.Checked Then
            Select Case vsc10k.Value
                Case -1
                    ProcessFreqStep(10000)
                Case 1
                    ProcessFreqStep(-10000)
            End Select
        End If
        vsc10k.Value = 0
    End Sub


    ''' <summary>
    ''' Same pattern, stepping ±100,000 Hz.
    ''' </summary>
    Private Sub vsc100k_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles vsc100k.ValueChanged
        If chkOnLine.Checked Then
            Select Case vsc100k.Value
                Case -1
                    ProcessFreqStep(100000)
                Case 1
                    ProcessFreqStep(-100000)
            End Select
        End If
        vsc100k.Value = 0
    End Sub


    ''' <summary>
    ''' Same pattern, stepping ±1,000,000 Hz.
    ''' </summary>
    Private Sub vsc1m_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles vsc1m.ValueChanged

        If chkOnLine.Checked Then
            Select Case vsc1m.Value
                Case -1
                    ProcessFreqStep(1000000)
                Case 1
                    ProcessFreqStep(-1000000)
            End Select
        End If
        vsc1m.Value = 0
    End Sub


    ''' <summary>
    ''' Steps through the bands with wrap-around: up from the last band (34) goes to 0, and down
    ''' from 0 goes to 34; the selection change then retunes through cboBand_SelectedIndexChanged.
    ''' </summary>
    Private Sub vscBand_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles vscBand.ValueChanged
        If chkOnLine.Checked Then
            Select Case vscBand.Value
                Case -1
                    If cboBand.SelectedIndex < cboBand.Items.Count - 1 Then
                        cboBand.SelectedIndex = cboBand.SelectedIndex + 1
                    Else
                        cboBand.SelectedIndex = 0
                    End If
                Case 1
                    If cboBand.SelectedIndex > 0 Then
                        cboBand.SelectedIndex = cboBand.SelectedIndex - 1
                    Else
                        cboBand.SelectedIndex = cboBand.Items.Count - 1
                    End If
            End Select
        End If
        vscBand.Value = 0
    End Sub


    ''' <summary>
    ''' A mode picked by the user is sent to the radio together with the current frequency; changes
    ''' made by SetCBOMode are ignored through the ValueMember tag.
    ''' </summary>
    Private Sub cboMode_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboMode.SelectedIndexChanged
        Dim bytMode As Byte
        Dim stFreq As String

        If cboBand.ValueMember = "" And chkOnLine.Checked Then

            ' Only the Icom branch sets bytMode from the list index; for Yaesu and Kenwood it
            ' stays 0.
            Select Case cboRadio.SelectedIndex
                Case inYaesu
                Case inKen
                Case inIcom
                    bytMode = Convert.ToByte(cboMode.SelectedIndex)
                    ' On the PCR1000 each mode chooses its filter; IF shift is disabled and the
                    ' note shown unless the mode is LSB, USB or CW, which also leave scope mode.
                    If cboModel.Text = "PCR1000" Then
                        tbrIFShift.Enabled = False
                        cboToneType.SelectedIndex = 0
                        txtDTMF.Text = "No IF Shft above 2.8k"
                        Select Case bytMode
                            Case 0, 1, 3    'LSB, USB, CW
                                If btnCtrlScan.Text = "SCOPE" Then SetScanMode(False)
                                cboFilter.SelectedIndex = 0
                                tbrIFShift.Enabled = True
                                txtDTMF.Text = ""
                            Case 2  'AM
                                cboFilter.SelectedIndex = 1
                            Case 4  'FM
                                cboFilter.SelectedIndex = 2
                                cboToneType.SelectedIndex = 1
                            Case 5  'wFM
                                cboFilter.SelectedIndex = 4
                        End Select

                    End If
            End Select

            ' A frequency still waiting in the visible scroll box is the one sent.
            If txtFreqScroll.Visible = True Then
                stFreq = txtFreqScroll.Text
            Else
                stFreq = txtFreq.Text
            End If


            Format(stFreq, "")

            ' SetMode calls SetCBOMode, which sets cboMode.SelectedIndex under the "SETCBOMODE"
            ' tag, so this handler does not run a second time.
            SetMode(bytMode, stFreq)
            TxFreq(stFreq)
            ' A mode change sets the history timer straight to its maximum.
            inHistoryTimer = inMaxHistoryTimer
            EnableTmrPoll()

        End If
    End Sub


    ''' <summary>
    ''' Puts the mode into cboMode while online; the guard below keeps a call made during a running
    ''' call from doing anything.
    ''' </summary>
    Private Sub SetMode(ByVal mode As Byte, ByVal freq As String)

        Dim bytCommand() As Byte
        Dim stBand As String

        Dim inPrevBand As Integer

        Dim bytModeCmdPCR() As Byte
        Dim bytModeRSP() As Byte

        bytCommand = New Byte() {&H0, &H0, &H0, &H0, &H7}
        bytModeCmdPCR = New Byte() {&H4D, &H44, &H30, &H3B}
        bytModeRSP = New Byte() {&HFE, &HFE, inIcomAdrs, &HE0, &H6, &H0, &HFD}
        ' m_BusySetMode blocks nested calls of SetMode while one is already running.
        If m_BusySetMode = True Then
            Exit Sub
        End If
        m_BusySetMode = True

        If chkOnLine.Checked Then
            DisablePolling()
            Try
                ' With no "." in freq the length passed to Mid is −1, Mid throws, and the empty
                ' Catch leaves stBand unset.
                stBand = Trim(Mid(freq, 1, InStr(freq, ".") - 1))
            Catch
            End Try

            SetCBOMode(mode)

            Select Case cboRadio.SelectedIndex
                Case inYaesu
                    inPrevBand = cboModel.SelectedIndex
                Case inKen

                Case inIcom

            End Select
        End If
        m_BusySetMode = False

    End Sub

    ''' <summary>
    ''' Fills cboBand and the parallel lists bandLow, bandSpan, vfoFreqA and vfoFreqB with 35
    ''' entries each; index n in every list describes the same band.
    ''' </summary>
    Private Sub SetBandRange()
        Dim inCntr As Integer
        Dim arTemp As ArrayList

        With cboBand.Items
            .Clear()
            'put in general band descriptions
            'These are the band label in the CBOBand, NOT the title of the BandPlan sheets
            'the first 3 (generic) bands put as id 0 - 2, all others private

            .Add("Gen1")
            .Add("Gen2")
            .Add("Gen3")
            .Add("AM")
            .Add("160 m")
            .Add("80 m")
            .Add("60 m")
            .Add("40 m")
            .Add("30 m")
            .Add("20 m")
            .Add("17 m")
            .Add("15 m")
            .Add("12 m")
            .Add("10 m")
            .Add("6 m")
            .Add("2 m")
            .Add("1.2 m")
            .Add("70 cm")
            .Add("33 cm")
            .Add("23 cm")
            .Add("WBFM")
            .Add("VHF1")
            .Add("VHF2")
            .Add("VHF3")

            'Broadcast bands ID 24 - 34
            .Add("200")
            .Add("300")
            .Add("400")
            .Add("500")
            .Add("600")
            .Add("700")
            .Add("800")
            .Add("900")
            .Add("1000")
            .Add("1100")
            .Add("1200")
        End With

        'the BANDLOW array should start on band 0
        'the key is that band name and band low match
        arTemp = bandLow
        ' arTemp refers to the same list object as bandLow, so Clear and Add fill bandLow itself.
        With arTemp

            .Clear()
            .Add(100000)    'GEN1(0)
            .Add(15000000)  'Gen2(1)
            .Add(33000000)  'Gen3(2)
            .Add(500000)    'AM
            .Add(1800000)   '160 m(4)
            .Add(3500000)   '80
            .Add(5330500)   '60
            .Add(7000000)   '40
            .Add(10100000)   '30
            .Add(14000000)   '20
            .Add(18068000)  '17
            .Add(21000000)  '15
            .Add(24890000)  '12
            .Add(28000000)  '10
            .Add(50000000)  '6
            .Add(144000000)   '2
            .Add(219000000)   '1.2m
            .Add(420000000)   '70 cm
            .Add(902000000)   '33cm
            .Add(1240000000)   '23 cm
            .Add(76000000)  'WBFM
            .Add(108000000)     'VHF1
            .Add(136000000)     'VHF2
            .Add(154000000)     'VHF3
            'broadcast bands
            .Add(200000000)
            .Add(300000000)
            .Add(400000000)
            .Add(500000000)
            .Add(600000000)
            .Add(700000000)
            .Add(800000000)
            .Add(900000000)
            .Add(1000000000)
            .Add(1100000000)
            .Add(1200000000)

        End With

        ' Each span is the band's top edge minus its low edge, giving the upper bounds used in
        ' SelectBand; 40 m has 7,000,000 + 299,990 = 7,299,990.
        arTemp = bandSpan
        With arTemp

            .Clear()
            .Add(14899990)        'GEN1
            .Add(17999990)        'Gen2    17MHZ
            .Add(42999990)        'Gen3      43MHz
            .Add(1299990)         'AM
            .Add(199990)         '160m
            .Add(499990)         '80     
            .Add(72990)          '60
            .Add(299990)         '40
            .Add(49990)          '30
            .Add(349990)         '20
            .Add(99990)          '17
            .Add(449990)         '15
            .Add(99990)          '12
            .Add(1699990)        '10
            .Add(3999990)        '6m
            .Add(3999990)           '2m
            .Add(5999990)           '1.2

            .Add(29999990)
            .Add(25999990)
            .Add(59999990)
            .Add(31999990)
            .Add(27999990)
            .Add(17999990)
            .Add(45999990)
            .Add(99999990)
            'broadcast bands
            .Add(99999990)
            .Add(99999990)
            .Add(99999990)
            .Add(99999990)
            .Add(99999990)
            .Add(99999990)
            .Add(99999990)
            .Add(99999990)
            .Add(99999990)
            .Add(99999990)
        End With


        ' Starting frequency for each band on VFO-A, later replaced as the user tunes.
        arTemp = vfoFreqA
        With arTemp

            .Clear()
            .Add(5000000)      'GEN1
            .Add(20000000)      'Gen2
            .Add(45000000)       'Gen3
            .Add(510000)     'AM
            .Add(1810000)      '160 m
            .Add(3510000)      '80 m
            .Add(5330500)
            .Add(7040000)      '40
            .Add(10110000)      '30
            .Add(14060000)      '20
            .Add(18069000)       '17
            .Add(21010000)       '15
            .Add(24900000)      '12
            .Add(28010000)      '10
            .Add(50010000)      '6 m
            .Add(144010000)      '2 m
            .Add(220000000)     '1.2
            .Add(420010000)     '70cm
            .Add(903000000)     '33
            .Add(1248000000)     '23cm
            .Add(76010000)      'WBFM
            .Add(108010000)    'VHF1
            .Add(136010000)    'VHF2
            .Add(154010000)    'VHF3
            'Broadcast bands
            .Add(200010000)
            .Add(300010000)
            .Add(400010000)
            .Add(500010000)
            .Add(600010000)
            .Add(700010000)
            .Add(800010000)
            .Add(900010000)
            .Add(1000010000)
            .Add(1100010000)
            .Add(1200010000)
        End With

        ' VFO-B starts with the same per-band frequencies as VFO-A.
        arTemp = vfoFreqB
        arTemp.Clear()
        For inCntr = 0 To vfoFreqA.Count - 1
            arTemp.Add(vfoFreqA(inCntr))
        Next

        ' Selecting band 0 raises cboBand_SelectedIndexChanged, which tunes Gen1 only if
        ' ValueMember is empty and the radio is online with an open link.
        cboBand.SelectedIndex = 0

    End Sub

    ''' <summary>
    ''' Shows a mode byte in cboMode; only the Icom branch maps the byte to a list index, so the
    ''' other radios select index 0.
    ''' </summary>
    Private Sub SetCBOMode(ByVal mode As Byte)
        Dim inNewMode As Integer
        Dim inPrevBand As Integer
        Select Case cboRadio.SelectedIndex
            Case inYaesu
                inPrevBand = cboModel.SelectedIndex
            Case inKen

            Case inIcom
                inNewMode = Convert.ToInt32(mode)
        End Select
        ' An index outside cboMode's item list throws, and the empty Catch leaves the current
        ' selection in place.
        Try
            cboBand.ValueMember = "SETCBOMODE"
            cboMode.SelectedIndex = inNewMode
        Catch
        End Try
        cboBand.ValueMember = ""
    End Sub
#End Region

    ''' <summary>
    ''' A band picked by the user tunes that band's last frequency on the active VFO once the radio
    ''' link is open; in beacon mode it tunes that band's beacon instead. Changes made by the code
    ''' (ValueMember set) are ignored.
    ''' </summary>
    Private Sub cboBand_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboBand.SelectedIndexChanged
        Dim stFreq As String

        ' Skips changes made by code (tag set) and the −1 index a cleared list reports.
        If cboBand.ValueMember <> "" Or cboBand.SelectedIndex < 0 Then Exit Sub
        If btnCtrlScan.Text = "BECN" Then
            SetScanMode(True)
        ElseIf chkOnLine.Checked And RadioLinkOpen() Then
            If btnVFO.Text = "VFO-B" Then
                ' The VFO lists are indexed by band, so the band's remembered frequency on the
                ' active VFO is tuned.
                stFreq = Convert.ToString(vfoFreqB(cboBand.SelectedIndex))
            Else
                stFreq = Convert.ToString(vfoFreqA(cboBand.SelectedIndex))
            End If
            FormatFreq(stFreq)
            SelectBand(stFreq)
            txtFreqScroll.Text = stFreq
            txtFreqScroll.Visible = True
            TxFreq(stFreq)
        End If
    End Sub

    ''' <summary>
    ''' Switches between VFO-A and VFO-B and tunes the other VFO's last frequency.
    ''' </summary>
    Private Sub btnVFO_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnVFO.Click
        Dim stFreq As String

        If btnVFO.Text = "VFO-A" Then
            btnVFO.Text = "VFO-B"
            btnAB.Text = "A=B"
            ' vfoBandB holds the band index last used on VFO-B.
            stFreq = Convert.ToString(vfoFreqB(vfoBandB))
        Else
            btnVFO.Text = "VFO-A"
            btnAB.Text = "B=A"
            stFreq = Convert.ToString(vfoFreqA(vfoBandA))
        End If
        FormatFreq(stFreq)
        ' SelectBand recolours the boxes for the newly active VFO.
        SelectBand(stFreq)
        txtFreqScroll.Text = stFreq
        txtFreqScroll.Visible = True
        TxFreq(stFreq)
    End Sub

    ''' <summary>
    ''' Copies the active VFO's band and frequency to the other VFO ("B=A" on VFO-A).
    ''' </summary>
    Private Sub btnAB_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAB.Click
        ' Only the entry for the active band is copied; the other band's stored frequencies on
        ' either VFO stay as they were.
        If btnVFO.Text = "VFO-A" Then
            vfoBandB = vfoBandA
            vfoFreqB(vfoBandA) = vfoFreqA(vfoBandA)
            vfoModeB(vfoBandA) = vfoModeA(vfoBandA)
        Else
            vfoBandA = vfoBandB
            vfoFreqA(vfoBandB) = vfoFreqB(vfoBandB)
            vfoModeA(vfoBandB) = vfoModeB(vfoBandB)
        End If
    End Sub

    ''' <summary>
    ''' A new filter is sent with the frequency.
    ''' </summary>
    Private Sub cboFilter_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboFilter.SelectedIndexChanged
        If cboBand.ValueMember = "" And chkOnLine.Checked And txtFreq.Text <> "" Then
            ' A frequency still waiting in txtFreqScroll, as after a history pick, is the one sent.
            If txtFreqScroll.Visible Then TxFreq(txtFreqScroll.Text) Else TxFreq(txtFreq.Text)
        End If
    End Sub

    ''' <summary>
    ''' Sets the slider step in hertz from the chosen list index (for example index 5 gives 6250
    ''' Hz), then rescales the coarse slider for the current frequency.
    ''' </summary>
    Private Sub cboSliderRes_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboSliderRes.SelectedIndexChanged
        Dim stFreq As String

        Select Case cboSliderRes.SelectedIndex
            Case 0
                inSliderRes = 10
            Case 1
                inSliderRes = 100
            Case 2
                inSliderRes = 1000
            Case 3
                inSliderRes = 2000
            Case 4
                inSliderRes = 5000
            Case 5
                inSliderRes = 6250
            Case 6
                inSliderRes = 8333
            Case 7
                inSliderRes = 9000
            Case 8
                inSliderRes = 10000
            Case 9
                inSliderRes = 12500
            Case 10
                inSliderRes = 15000
            Case 11
                inSliderRes = 20000
            Case 12
                inSliderRes = 25000
            Case 13
                inSliderRes = 30000
            Case 14
                inSliderRes = 50000
            Case 15
                inSliderRes = 100000
            Case 16
                inSliderRes = 200000
            Case 17
                inSliderRes = 500000
            Case 18
                inSliderRes = 1000000
        End Select

        ' Band spread is switched off first so SelectBand rebuilds the full-band scale at the new
        ' step.
        chkBandSpread.Checked = False
        stFreq = txtFreq.Text
        If stFreq.Length > 0 Then
            SelectBand(stFreq)
        End If

        ' While scanning in scope or seek mode, the scope is redrawn at the new step with
        ' inScanning set to 2, and inScanning is left at −1 afterward.
        If inScanning <> 0 And (cboScanType.SelectedIndex = inScanScope Or cboScanType.SelectedIndex = inScanSeek) Then
            DisablePolling()
            inScanning = 2
            SetScope()
            inScanning = -1
        End If

    End Sub

#Region "OnLine Cntrls"

    ''' <summary>
    ''' Going offline stops the scope and polling, closes the serial port or TCP link and hides the
    ''' button bar; going online resets the call and timeout state, then opens the serial port or
    ''' the TCP link.
    ''' </summary>
    Private Sub chkOnLine_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkOnLine.CheckedChanged
        Select Case chkOnLine.Checked
            Case False
                inScanning = 0
                SetScope()

                DisablePolling()

                ' boComMode chooses the link type: False uses the COM port, True uses TCP/IP.
                If boComMode = False Then
                    CloseComPort()
                Else
                    RadioTCPIPConn(False)
                End If

                btnBtnBar.BackColor = Color.LightBlue
                btnBtnBar.ForeColor = Color.Black
                btnBtnBar.Text = "Btn"
                btnBtnBar.Visible = False
                picBtnBar.Visible = False
                Call RegisterHKeys.UnRegisterRecordKey()

            Case True
                Select Case cboRadio.SelectedIndex

                    Case inYaesu
                        stRadioModel = "CTR: Yaseu"

                    Case inKen
                        stRadioModel = "CTR: Kenwood"

                    Case inIcom
                        stRadioModel = "CTR: Icom"

                End Select

                boInitialCall = True
                inTimeOutCntr = 0

                ' Polls run at half of inPollSpeed, so 500 gives 250 ms, and the timeout timer
                ' uses the same interval.
                tmrPoll.Interval = inPollSpeed \ 2
                tmrTimeout.Interval = tmrPoll.Interval

                If cboHistory.Items.Count > 0 Then cboHistory.Visible = True
                If cboModel.SelectedIndex < 0 Then cboModel.SelectedIndex = 0

                If boComMode = False Then
                    OpenComPort()
                Else
                    RadioTCPIPConn(True)
                End If

                ' The hardware record key is registered against the message window only when the
                ' menu option is checked.
                If mnuEnableHdwareBtns.Checked Then Call RegisterHKeys.RegisterRecordKey(messageWindow.Hwnd)

        End Select
        ' The button bar is moved to x = 400 whichever way the box was switched.
        picBtnBar.Left = 400

    End Sub

    ''' <summary>
    ''' Band spread is only allowed with a frequency shown; checking stores that frequency as the
    ''' centre mark SelectBand compares against.
    ''' </summary>
    Private Sub chkBandSpread_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkBandSpread.CheckedChanged
        Dim stFreq As String

        stFreq = txtFreq.Text
        If stFreq.Length > 0 Then
            If chkBandSpread.Checked Then
                chkBandSpread.Text = stFreq
            Else
                chkBandSpread.Text = ""
            End If
            SelectBand(stFreq)
        Else
            ' With no frequency the box is forced off, which raises this event again with an empty
            ' frequency and sets the box to False once more, causing no further change.
            chkBandSpread.Checked = False

        End If
    End Sub

#End Region

End Class
