' Restores the form's saved settings from a text file in which each line's position says what it
' holds, and loads a DX log file into a list box. OpenIniFile checks a header line, then gives
' each later line to one setting, filling combo boxes, menu captions, timers, the serial port and
' shared fields of the form. Some lines use values set by earlier lines, so the file's line order
' is its format. Only after the file is closed does it open the frequency list and log named in it
' and jump to the saved list row. OpenDXLogFile runs on its own, reading a file the user picks
' into lstLog.
Option Strict Off

Imports System
Imports System.IO
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.WindowsCE.Forms

Partial Public Class CTR : Inherits System.Windows.Forms.Form

#Region " Open ini & Log Files "

#Region " Open ini "
    ''' <summary>
    ''' Reads CTR-Rcvr_ini.txt from stRootPath and applies each line to the form by its position.
    ''' Any exception not caught inside a case ends parsing at once in the outer Catch, shows the
    ''' message box and skips opening the list and log. Settings already applied stay in place and
    ''' later lines keep their current values. oldBand is set at the end on every path.
    ''' </summary>
    Private Sub OpenIniFile()
        Dim inLinecntr As Integer
        Dim MyMsgBoxResult As Microsoft.VisualBasic.MsgBoxResult
        Dim boOpenList As Boolean = False
        Dim boOpenLog As Boolean
        Dim inLastListPos As Integer
        Dim InputFileStream As StreamReader
        Dim inputLine As String
        Dim stTemp As String
        Dim m As Integer

        Try 'Open Ini File
            ' stRootPath is joined straight to the file name, so it must already end with a path
            ' separator.
            InputFileStream = File.OpenText(stRootPath & "CTR-Rcvr_ini.txt")
            inputLine = InputFileStream.ReadLine()

            inLinecntr = 1
            ' The first line is a header only; it must contain CTR-RCVR_INI FILE in any letter
            ' case. If it does not, no setting is read, but the stream is still closed and the
            ' code after the loop still runs with nothing to open.
            If ((inputLine <> "") And (InStr(UCase(inputLine), "CTR-RCVR_INI FILE") > 0)) Then
                ' ReadLine returns Nothing at end of file, and VB compares Nothing as equal to "",
                ' so the loop stops at the end of the file and also at the first blank line. Every
                ' line after a blank line is ignored.
                Do While inputLine <> "" 'Read until EOF
                    inputLine = InputFileStream.ReadLine()
                    If inputLine <> "" Then
                        ' inLinecntr starts at 1 for the first line after the header, so the case
                        ' number is the line's position among the data lines. Example: the third
                        ' data line sets cboRadio.
                        Select Case inLinecntr
#Region " Operator Call "
                            Case 1 'Operator Call
                                txtUser.Text = UCase(inputLine)
#End Region
#Region " Reg Key "
                            Case 2 'Reg Key
                                regKey = inputLine
#End Region
#Region " CTRType "
                            Case 3 'CTRType
                                ' CInt on text that is not a number, or an index outside the
                                ' combo's items, throws and ends the whole read in the outer
                                ' Catch.
                                cboRadio.SelectedIndex = CInt(inputLine)
#End Region
#Region " DDS Band "
                            Case 4 'DDS Band
                                cboBand.SelectedIndex = CInt(inputLine)
#End Region
#Region " DDS Mode "
                            Case 5 'DDS Mode
                                cboMode.SelectedIndex = CInt(inputLine)
#End Region
#Region " Scan Type "
                            Case 6 'Scan Type
                                cboScanType.SelectedIndex = CInt(inputLine) 'forces event to handle parts of scan type
#End Region
#Region " Slider Res "
                            Case 7 'Slider Res
                                cboSliderRes.SelectedIndex = CInt(inputLine)
#End Region
#Region " List File Name "
                            Case 8 'List File Name
                                ' A blank name here would already have ended the loop, so the
                                ' check only matters for a line of spaces, which Trim turns into
                                ' "".
                                stListFileName = Trim(inputLine)
                                If stListFileName <> "" Then 'Scanner screen
                                    boOpenList = True   'Open List & make SCNR screen visible in form handle
                                End If
#End Region
#Region " Last List Pos "
                            Case 9 'Last List Pos
                                ' Only stored here; it is range-checked against the loaded list
                                ' after the loop.
                                inLastListPos = CInt(inputLine)
#End Region
#Region " Baud "
                            Case 10 'Baud
                                SerialPort.BaudRate = CInt(inputLine)
#End Region
#Region " Com Port "
                            Case 11 'Com Port
                                SerialPort.ComPort = CInt(inputLine)
#End Region
#Region " Scan Speed "
                            Case 12 'Scan Speed
                                ' Only the value and the menu caption are set here; the scan
                                ' interval itself is not applied in this method.
                                inScanSpeed = CInt(inputLine)
                                mnuScanSpeed.Text = "Scan Speed=" & inScanSpeed & " mS"
#End Region
#Region " S-Mtr Set "
                            Case 13 'S-Mtr Set
                                inSMtrThreshold = CInt(inputLine)
                                mnuSMtrSet.Text = "S-Mtr>=" & inSMtrThreshold
#End Region
#Region " Scan Type (Version No) "
                            Case 14 'Scan On Signal
                                mnuSMtr.Text = "Ignore S-Mtr"
                                mnuUnSq.Text = "Ignore Unsquelch"
                                inScanOnSignal = CInt(inputLine)
                                lblNotes.Text = "Ignore Unsq && S-mtr"
                                Select Case inScanOnSignal
                                    Case 1
                                        mnuUnSqPause.Checked = True
                                        mnuUnSq.Text = "Pause on Unsquelch"
                                        lblNotes.Text = mnuUnSq.Text
                                    Case 2
                                        mnuUnSqHold.Checked = True
                                        mnuUnSq.Text = "Hold on Unsquelch"
                                        lblNotes.Text = mnuUnSq.Text
                                    Case 3
                                        mnuUnSqStop.Checked = True
                                        mnuUnSq.Text = "Stop on Unsquelch"
                                        lblNotes.Text = mnuUnSq.Text
                                    Case 4
                                        mnuSMtrPause.Checked = True
                                        mnuSMtr.Text = "Pause on S-Mtr>=" & inSMtrThreshold
                                        lblNotes.Text = mnuSMtr.Text
                                    Case 5
                                        mnuSMtrHold.Checked = True
                                        mnuSMtr.Text = "Hold on S-Mtr>=" & inSMtrThreshold
                                        lblNotes.Text = mnuSMtr.Text
                                    Case 6
                                        mnuSMtrStop.Checked = True
                                        mnuSMtr.Text = "Stop on S-Mtr>=" & inSMtrThreshold
                                        lblNotes.Text = mnuSMtr.Text
                                End Select
                                ' The chosen caption is copied to stScanNote, so the form holds
                                ' the note text apart from the label.
                                stScanNote = lblNotes.Text
#End Region
#Region " Scan Pause "
                            Case 15 'Scan Pause
                                inScanPause = CInt(inputLine)
                                mnuScanPause.Text = "Scan Pause=" & inScanPause & " mS"
#End Region
#Region " Poll Speed "
                            Case 16 'Poll Speed
                                ' A bad number here is caught locally, so inPollSpeed keeps its
                                ' earlier value instead of ending the read.
                                Try
                                    inPollSpeed = CInt(inputLine)
                                Catch
                                End Try
                                ' Values under 100 are replaced with 300. Example: "250" gives
                                ' poll and timeout intervals of 125 by integer division, while
                                ' "50" becomes 300 and gives 150.
                                If inPollSpeed < 100 Then inPollSpeed = 300
                                tmrPoll.Interval = inPollSpeed \ 2
                                tmrTimeout.Interval = tmrPoll.Interval
                                mnuPollSpeed.Text = "Poll Speed=" & inPollSpeed & " mS"
#End Region
#Region " DX Clstr Adrs "
                            Case 17 'DX Clstr Adrs
                                ' A line of spaces leaves the current address list as it is; any
                                ' other text replaces it.
                                If Trim(inputLine).Length > 0 Then
                                    cboDXClstrAdrs.Items.Clear()
                                    ' Addresses are separated by spaces, and a token is kept only
                                    ' if it contains a dot. A token is added only when a space
                                    ' follows it, so the last address is kept only if the line
                                    ' ends with a space. Example: "a.b x c.d " keeps a.b and c.d
                                    ' and drops x.
                                    If InStr(inputLine, ".") > 0 Then 'if list of items, read contents to separate names
                                        stTemp = ""
                                        For m = 1 To inputLine.Length  'Get length of station names
                                            If Mid(inputLine, m, 1) <> " " Then
                                                stTemp = stTemp & Mid(inputLine, m, 1)
                                            Else
                                                'Check for valid address
                                                If InStr(stTemp, ".") > 0 Then
                                                    cboDXClstrAdrs.Items.Add(Trim(stTemp))
                                                End If
                                                stTemp = "" 'reset temp string
                                            End If
                                        Next
                                    Else 'otherwise, load file name into first list
                                        ' With no dot anywhere, the whole trimmed line becomes the
                                        ' only item.
                                        cboDXClstrAdrs.Items.Add(Trim(inputLine))
                                    End If
                                End If
#End Region
#Region " Last DX Clstr Adrs "
                            Case 18 'Last DX Clstr Adrs
                                If cboDXClstrAdrs.Items.Count > 0 Then
                                    ' Val reads a leading number and gives 0 for text that is not
                                    ' numeric, so a value that is not numeric, or 0, selects the
                                    ' first address. An index past the end raises an error that
                                    ' ends the read.
                                    If Val(inputLine) > 0 Then
                                        cboDXClstrAdrs.SelectedIndex = CInt(inputLine)
                                    Else
                                        cboDXClstrAdrs.SelectedIndex = 0
                                    End If
                                End If
#End Region
#Region " DX Clstr TxData "
                            Case 19 'DX Clstr TxData
                                If Trim(inputLine).Length > 0 Then
                                    cboDXClstrTxData.Items.Clear()
                                    ' Entries are separated by carets. An entry is added only when
                                    ' a caret follows it, so text after the last caret is dropped.
                                    ' Example: "a^b^c" gives a and b.
                                    If InStr(inputLine, "^") > 0 Then 'if list of items, read contents to separate names
                                        stTemp = ""
                                        For m = 1 To inputLine.Length  'Get length of station names
                                            If Mid(inputLine, m, 1) <> "^" Then
                                                stTemp = stTemp & Mid(inputLine, m, 1)
                                            Else 'get station name & add to cboStations list
                                                cboDXClstrTxData.Items.Add(Trim(stTemp))
                                                stTemp = "" 'reset temp frequency string
                                            End If 'need to handle end of loop
                                        Next
                                    Else 'otherwise, load file name into first list
                                        ' With no caret, the whole trimmed line is the single
                                        ' entry.
                                        cboDXClstrTxData.Items.Add(Trim(inputLine))
                                    End If
                                End If
#End Region
#Region " DX Filter "
                            Case 20 'DX Filter
                                If inputLine.Length > 0 Then
                                    ' Each caret-ended token is compared as exact text with the
                                    ' band names below. Tokens that match nothing are ignored, and
                                    ' boxes are only ever checked, never cleared, so a box checked
                                    ' before this read stays checked. Example: "20^40^" checks the
                                    ' 20 and 40 boxes.
                                    If InStr(inputLine, "^") > 0 Then 'if list of items, read contents to separate names
                                        stTemp = ""
                                        For m = 1 To inputLine.Length  'Get length of station names
                                            If Mid(inputLine, m, 1) <> "^" Then
                                                stTemp = stTemp & Mid(inputLine, m, 1)
                                            Else 'get station name & add to cboStations list
                                                Select Case stTemp
                                                    Case "160"
                                                        chkDX160.Checked = True
                                                    Case "80"
                                                        chkDX80.Checked = True
                                                    Case "60"
                                                        chkDX60.Checked = True
                                                    Case "40"
                                                        chkDX40.Checked = True
                                                    Case "30"
                                                        chkDX30.Checked = True
                                                    Case "20"
                                                        chkDX20.Checked = True
                                                    Case "17"
                                                        chkDX17.Checked = True
                                                    Case "15"
                                                        chkDX15.Checked = True
                                                    Case "12"
                                                        chkDX12.Checked = True
                                                    Case "10"
                                                        chkDX10.Checked = True
                                                    Case "6"
                                                        chkDX6.Checked = True
                                                    Case "2"
                                                        chkDX2.Checked = True
                                                    Case "220"
                                                        chkDX220.Checked = True
                                                    Case "440"
                                                        chkDX440.Checked = True
                                                End Select
                                                stTemp = "" 'reset temp frequency string
                                            End If 'need to handle end of loop
                                        Next
                                    Else 'otherwise, load file name into first list
                                        ' A line with no caret loads no bands and shows the filter
                                        ' panel at the left edge instead.
                                        pnlDXFilter.Visible = True
                                        pnlDXFilter.Left = 1
                                    End If
                                End If
#End Region
#Region " Icom Adrs "
                            Case 21 'Icom Adrs
                                ' CByte throws for values outside 0 to 255, which ends the read.
                                inIcomAdrs = CByte(inputLine)
                                stTemp = Hex(inIcomAdrs)
                                ' Hex gives no leading zero, so the caption is padded to two
                                ' digits. Example: 10 becomes "A" and is shown as "0A".
                                If stTemp.Length = 1 Then stTemp = "0" & stTemp
                                mnuIcomAdrs.Text = "Icom Adrs=" & stTemp
#End Region
#Region " Log File Name "
                            Case 22 'LogFileName
                                stLogFileName = Trim(inputLine)
                                If stLogFileName <> "" Then
                                    boOpenLog = True   'Open Log & make LOG screen visible in form handle
                                End If
#End Region
#Region " DX Log File Name "
                            Case 23 'DXLogFileName
                                stDXLogFileName = Trim(inputLine)
#End Region
#Region " DX Clstr Add White Space "
                            Case 24 'DX Clstr Add White Space
                                mnuDXClstrAddWhiteSpace.Checked = CBool(inputLine)
#End Region
#Region " Date Formats "
                            Case 25 'Date Formats
                                ' Only the month-first item is unchecked when another format is
                                ' chosen. The other format items are not cleared, so their earlier
                                ' checked state stays. Any value other than 2, 3 or 4 picks
                                ' month-first.
                                Select Case Trim(inputLine)
                                    Case "2"
                                        mnuDDMMYYYY.Checked = True
                                        mnuMMDDYYYY.Checked = False
                                    Case "3"
                                        mnuYYYYMMDD.Checked = True
                                        mnuMMDDYYYY.Checked = False
                                    Case "4"
                                        mnuYYYYDDMM.Checked = True
                                        mnuMMDDYYYY.Checked = False
                                    Case Else
                                        mnuMMDDYYYY.Checked = True
                                End Select
#End Region
#Region " Use CBO Mode "
                            Case 26 'Use CBOMode
                                chkUseCBOMode.Checked = CBool(inputLine)
#End Region
#Region " Announce Frequencies "
                            Case 27 'Announce Frequencies
                                mnuAutoAnnounce.Checked = CBool(inputLine)
#End Region
#Region " Scan Start "
                            Case 28 'Scan Start
                                txtScanStart.Text = inputLine
#End Region
#Region " Scan End "
                            Case 29 'Scan End
                                txtScanEnd.Text = inputLine
#End Region
#Region " TRACK SELECTED "
                            Case 30 'TrackSelected
                                mnuTrackSelected.Checked = CBool(inputLine)
                                ' The grid background shows the tracking state: light blue when
                                ' tracking, linen when not.
                                If Not mnuTrackSelected.Checked Then 'change grid bkgrnd to match
                                    grdList.BackColor = Color.Linen
                                Else
                                    grdList.BackColor = Color.LightBlue
                                End If
#End Region
#Region " Clock Model "
                            Case 31 'cboModel
                                ' A bad model index is ignored here, so the model combo keeps its
                                ' selection and reading goes on.
                                Try
                                    cboModel.SelectedIndex = CInt(inputLine)
                                Catch 'ignore error loading Model data
                                End Try
#End Region
#Region " Decimal "
                            Case 32 'decimal
                                ' True selects a comma as the decimal sign and False a period, and
                                ' both menu items and the caption are set so they always agree.
                                If CBool(inputLine) Then
                                    mnuDecimalComma.Checked = True
                                    mnuDecimalPeriod.Checked = False
                                    mnuDecimalEquals.Text = "Decimal = ,"
                                Else
                                    mnuDecimalComma.Checked = False
                                    mnuDecimalPeriod.Checked = True
                                    mnuDecimalEquals.Text = "Decimal = ."
                                End If
#End Region
#Region " Host Adrs "
                            Case 33
                                stHostAdrs = inputLine
#End Region
#Region " Host Port "
                            Case 34
                                stHostPort = inputLine
#End Region
#Region " ComMode "
                            Case 35
                                boComMode = CBool(inputLine)
                                If boComMode Then
                                    mnuComPort.Text = "Host Adrs=" & stHostAdrs
                                    mnuBaud.Text = "Host Port=" & stHostPort
                                    mnuBaud.Enabled = True
                                End If
#End Region
#Region " ComType "
                            Case 36
#End Region
#Region " Last Frequency "
                            Case 37 'DDS Freq
                                ' A value of one character clears the frequency box instead of
                                ' being shown.
                                If inputLine.Length > 1 Then
                                    txtFreq.Text = inputLine
                                Else
                                    txtFreq.Text = ""
                                End If
#End Region
#Region " Volume "
                            Case 38
                                ' A single space in the file stands for no saved value, because an
                                ' empty line would end the loop.
                                If inputLine <> " " Then tbrVolume.Value = CInt(inputLine)
#End Region
#Region " Squelch "
                            Case 39
                                If inputLine <> " " Then tbrSquelch.Value = CInt(inputLine)
#End Region
#Region " History "
                            Case 40 'History
                                ' History entries are split on carets like the lines above but are
                                ' not trimmed. A line of a single character leaves the existing
                                ' history unchanged.
                                If inputLine.Length > 1 Then 'get at least 2 fields
                                    cboHistory.Items.Clear()
                                    If InStr(inputLine, "^") > 0 Then 'if list of items, read contents to separate names
                                        stTemp = ""
                                        For m = 1 To inputLine.Length  'Get length of station names
                                            If Mid(inputLine, m, 1) <> "^" Then
                                                stTemp = stTemp & Mid(inputLine, m, 1)
                                            Else 'get station name & add to cboStations list
                                                cboHistory.Items.Add(stTemp)
                                                stTemp = "" 'reset temp string
                                            End If 'need to handle end of loop
                                        Next
                                    Else 'just read saved station names
                                        cboHistory.Items.Add(inputLine)
                                    End If
                                End If
#End Region
#Region " DemoCntr "
                            Case 41 'DemoCntr
                                If Trim(regKey) <> "" Then
                                    inDemoCntr = 0
                                Else
                                    inDemoCntr = CInt(inputLine)
                                End If
#End Region
#Region " BlueTooth "
                            Case 42 'BlueTooth
                                Select Case inputLine
                                    Case "Roving Networks"
                                        cboBTType.SelectedIndex = 2
                                        If Not boComMode Then mnuBaud.Enabled = False
                                    Case "BlueLync", "BlueRadios"
                                        cboBTType.SelectedIndex = 1
                                    Case Else
                                        cboBTType.SelectedIndex = 0
                                End Select
#End Region
#Region " Hi/Low Sweep "
                            Case 43 'Hi Sweep
#End Region
#Region " Sidetone "
                            Case 44
#End Region
#Region " Memory/Read "
                            Case 45 'Reminisences
#End Region
#Region " AGC/Gain "
                            Case 46
#End Region
#Region " Noise Blanker "
                            Case 47
#End Region
#Region " Attenuator "
                            Case 48
#End Region
#Region " AutoTuning "
                            Case 49
#End Region
#Region " Filter "
                            Case 50
#End Region
#Region " DTMF "
                            Case 51 'DTMF
#End Region
#Region " Scope Bar Pos "
                            Case 52 'Scope Bar Pos
#End Region
#Region " IFShift "
                            Case 53 'IFShift
                                If inputLine <> " " Then tbrIFShift.Value = CInt(inputLine)
#End Region
#Region " Min/Max "
                            Case 54
#End Region
#Region " AGC "
                            Case 55
                                If inputLine.Length > 1 Then chkAGC.Checked = CBool(inputLine)
#End Region
#Region " NB "
                            Case 56
                                If inputLine.Length > 1 Then chkNB.Checked = CBool(inputLine)
#End Region
#Region " ATT "
                            Case 57
                                If inputLine.Length > 1 Then chkATT.Checked = CBool(inputLine)
#End Region
#Region " AFC "
                            Case 58
                                If inputLine.Length > 1 Then chkAFC.Checked = CBool(inputLine)
#End Region
#Region " Modes "
                            Case 59
                                cboFilter.SelectedIndex = CInt(inputLine)
#End Region
#Region " DTMF "
                            Case 60
                                If inputLine.Length > 1 Then chkDTMF.Checked = CBool(inputLine)
#End Region
#Region " Scope Sens "
                            Case 61
                                ' Any non-empty value is applied. A value outside the scroll bar's
                                ' range raises an error that ends the read.
                                If inputLine.Length > 0 Then vscScopeSens.Value = CInt(inputLine)
#End Region
#Region " Bar Freq "
                            Case 62
                                If inputLine.Length > 0 Then
                                    ' The collection is cleared before the caret check, so a line
                                    ' with no caret leaves it empty and does not pad it. With
                                    ' carets, entries end at each caret and the collection is
                                    ' padded to twelve. Example: three entries get nine "
                                    ' 1.000.000" defaults.
                                    btnBarFreq.Clear()
                                    If InStr(inputLine, "^") > 0 Then 'if list of items, read contents to separate names
                                        stTemp = ""
                                        For m = 1 To inputLine.Length  'Get length of station names
                                            If Mid(inputLine, m, 1) <> "^" Then
                                                stTemp = stTemp & Mid(inputLine, m, 1)
                                            Else 'get station name & add to cboStations list
                                                btnBarFreq.Add(stTemp)
                                                stTemp = "" 'reset temp frequency string
                                            End If 'need to handle end of loop
                                        Next
                                        If btnBarFreq.Count < 12 Then
                                            For m = btnBarFreq.Count + 1 To 12
                                                btnBarFreq.Add("   1.000.000")
                                            Next
                                        End If
                                    End If
                                End If
#End Region
#Region " Bar Mode "
                            Case 63
                                If inputLine.Length > 0 Then
                                    btnBarMode.Clear()
                                    If InStr(inputLine, "^") > 0 Then 'if list of items, read contents to separate names
                                        stTemp = ""
                                        For m = 1 To inputLine.Length  'Get length of station names
                                            If Mid(inputLine, m, 1) <> "^" Then
                                                stTemp = stTemp & Mid(inputLine, m, 1)
                                            Else 'get station name & add to cboStations list
                                                btnBarMode.Add(Trim(stTemp))
                                                stTemp = "" 'reset temp frequency string
                                            End If 'need to handle end of loop
                                        Next
                                        If btnBarMode.Count < 12 Then
                                            For m = btnBarMode.Count + 1 To 12
                                                btnBarMode.Add("AM")
                                            Next
                                        End If
                                    End If
                                End If
#End Region
#Region " Bar Tone "
                            Case 64
                                If inputLine.Length > 0 Then
                                    ' Same pattern for tones, with trimmed entries and a single
                                    ' space as the default for each missing slot up to twelve.
                                    btnBarTone.Clear()
                                    If InStr(inputLine, "^") > 0 Then 'if list of items, read contents to separate names
                                        stTemp = ""
                                        For m = 1 To inputLine.Length  'Get length of station names
                                            If Mid(inputLine, m, 1) <> "^" Then
                                                stTemp = stTemp & Mid(inputLine, m, 1)
                                            Else 'get station name & add to cboStations list
                                                btnBarTone.Add(Trim(stTemp))
                                                stTemp = "" 'reset temp frequency string
                                            End If 'need to handle end of loop
                                        Next
                                        If btnBarTone.Count < 12 Then
                                            For m = btnBarTone.Count + 1 To 12
                                                btnBarTone.Add(" ")
                                            Next
                                        End If
                                    End If
                                End If
#End Region
#Region " Announce Call "
                            Case 65
                                mnuAnnounceCall.Checked = CBool(inputLine)
#End Region
#Region " Hdware Button Enable "
                            Case 66
                                mnuEnableHdwareBtns.Checked = CBool(inputLine)
#End Region
                        End Select
                    End If
                    ' The counter rises once per loop pass, keeping each line tied to its
                    ' position. Blank lines never reach this point because they end the loop.
                    inLinecntr = inLinecntr + 1 'Increment counter after each line
                Loop

            End If
            ' The stream is closed before the list and log are opened, on both the header-match
            ' and no-match paths.
            InputFileStream.Close()

            'Finish init after reading ini file
            If boOpenList Then
                Try
                    ' Errors from opening the list or restoring the row are ignored, so a missing
                    ' list file leaves the other settings in place.
                    OpenListFile(False) 'false = don't prompt for filename
                    'Read last list position & auto-jump after opening list file
                    If inLastListPos <= freqList.Rows.Count - 1 Then 'Range(0 to list items-1)
                        grdList.CurrentRowIndex = inLastListPos
                        lblName.Text = Trim(CStr(grdList(inLastListPos, 1)))
                        txtFreq.Text = CStr(grdList(inLastListPos, 2))
                        cboMode.Text = UCase(CStr(grdList(inLastListPos, 3)))
                        cboTone.Text = Trim(CStr(grdList(inLastListPos, 7)))
                        cboFilter.Text = Trim(CStr(grdList(inLastListPos, 8)))
                        ' SelectBand runs after txtFreq holds the restored frequency, so the band
                        ' comes from that frequency.
                        SelectBand(txtFreq.Text)
                    End If
                Catch
                End Try
            End If

            If boOpenLog Then
                Try
                    OpenLogFile(False)
                Catch 'ignore error if file can't be found
                End Try
            End If

        Catch 'Region Prop Err
            ' Shown for any error in the read, not only a missing file. Parsing has stopped by
            ' then, and the list and log are not opened.
            MyMsgBoxResult = MsgBox("Unable of open " & stRootPath & _
            "CTR-Rcvr_ini.txt." & vbCr & _
            vbCr & "Please select your LOCAL TIME FORMAT and " & _
            "DECIMAL type in the FILE->OPTIONS menu.", vbOKOnly, "Region Properties")
            ' If File.OpenText failed, the stream was never assigned. The error from closing it is
            ' caught and ignored here.
            Try
                InputFileStream.Close()
            Catch ex As Exception
            End Try
        End Try 'end of region prop err
        ' Runs on every path, so oldBand always holds the band shown once loading ends, even after
        ' an error.
        oldBand = cboBand.Text
    End Sub
#End Region

#Region " OpenDXLogFile "
    ''' <summary>
    ''' Lets the user choose a DX log file, starting from the saved name and folder, and loads its
    ''' lines into lstLog. Cancel leaves the list and its settings untouched except that the list is
    ''' made visible.
    ''' </summary>
    Private Sub OpenDXLogFile()
        Dim stTemp As String = Nothing
        Dim inputFileStream As StreamReader
        With openFileDialog
            .FileName = stDXLogFileName
            ' The folder is a fixed absolute path on the device, not one built from stRootPath.
            .InitialDirectory = "\My Documents\CTR\"
            .Filter = "DX Log Files (*.txt)|*.txt"
            If .ShowDialog() <> DialogResult.Cancel Then
                If .FileName.Length > 0 Then
                    lstLog.ValueMember = "OPENDXLOGFILE"
                    ' The list is hidden while lines are added and shown again at the end in every
                    ' case.
                    lstLog.Visible = False  'if list is visible, display is slow
                    lstLog.Items.Clear()
                    Try
                        inputFileStream = File.OpenText(.FileName)
                        ' The loop has no exit condition. It ends only when reading or adding a
                        ' line throws, and the Catch then closes the file if it was opened.
                        Do
                            stTemp = inputFileStream.ReadLine()
                            lstLog.Items.Add(stTemp)
                        Loop
                    Catch
                        ' The stream is Nothing if opening the file failed, so it is closed only
                        ' when it was opened.
                        If Not inputFileStream Is Nothing Then inputFileStream.Close()
                    End Try
                    ' ValueMember holds "OPENDXLOGFILE" only while lines are being added and is
                    ' cleared once loading ends.
                    lstLog.ValueMember = ""
                End If
                ' These resets run after any choice other than Cancel, even when the chosen name
                ' is empty and nothing was loaded.
                mnuSaveDX2Log.Checked = False
                lstLog.BackColor = Color.White
            End If
        End With
        lstLog.Visible = True
    End Sub
#End Region

#End Region

End Class
