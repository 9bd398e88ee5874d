' Loads and saves the frequency list as comma-separated text, writes the program's settings file,
' and records DX cluster and radio diagnostic text to a log. OpenListFile splits each list row
' into grid columns 1–9 in the order of the header that SaveListFile writes. Both list routines,
' like SaveDXLogFile, end by calling SaveIniFile so the chosen file name is kept with the other
' settings. Save2DXLog shows diagnostic text in lstLog, and while mnuSaveDX2Log is checked it
' appends to the file that SaveDXLogFile chose. Three Boolean flags make a routine return at once
' if it is entered again while still running.
Option Strict Off
Option Explicit On
Imports SerialNET
Imports System.Runtime.InteropServices
Imports System.IO

Imports System.Convert
Imports System.Net.Sockets


Partial Public Class CTR
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Set while OpenListFile runs; a second call in that time returns at once without doing
    ''' anything.
    ''' </summary>
    Private m_BusyOpenListFile As Boolean

    ''' <summary>
    ''' Set while SaveIniFile runs, so a nested call returns without writing.
    ''' </summary>
    Private m_BusySaveIniFile As Boolean

    ''' <summary>
    ''' Set only around the log file append in Save2DXLog; any call that arrives while it is set is
    ''' dropped whole, including its lstLog display.
    ''' </summary>
    Private m_BusySave2DXLog As Boolean



    ''' <summary>
    ''' Replaces the frequency list with the rows of a .csv file. With ask False it loads
    ''' stListFileName directly; with ask True the file dialog is shown first, and Cancel ends the
    ''' call with nothing changed. The list is cleared only after the first line passes the header
    ''' check, so a file that fails the check leaves the current list in place.
    ''' </summary>
    Private Sub OpenListFile(ByVal ask As Boolean)
        If m_BusyOpenListFile Then Exit Sub
        m_BusyOpenListFile = True

        Dim boCancel As Boolean
        ' When ChkFilesModified sets boCancel, the load is abandoned before any file is touched.
        ChkFilesModified(boCancel)
        If boCancel Then
            GoTo JustExit
        End If

        ' inItem is the grid column being filled (1–9); column 0 holds the row number.
        Dim inItem As Integer
        Dim stField As String
        Dim inCommaPos As Integer
        Dim inFieldStart As Integer


        With openFileDialog
            .FileName = stListFileName
            If ask Then
                .InitialDirectory = "\My Documents\CTR\"
                .Filter = "List Files (*.csv)|*.csv"
                If .ShowDialog = Windows.Forms.DialogResult.Cancel Then
                    GoTo JustExit
                End If
            End If


            ' An empty file name skips loading, but the grid is still shown and refreshed below.
            If .FileName.Length > 0 Then
                Dim reader As StreamReader
                Try
                    reader = File.OpenText(.FileName)
                    Dim row As String
                    row = reader.ReadLine

                    ' The header is accepted when "NAME" starts at position 1, 2 or 3, in any
                    ' case, so both Name,RxFreq,... and a quoted "Name",... pass; a header where
                    ' it comes later or is absent is rejected.
                    If row <> "" And InStr(UCase(row), "NAME") > 0 And InStr(UCase(row), "NAME") < 4 Then
                        grdList.Visible = False
                        freqList.Clear()
                        lblListModified.Visible = False
                        ' Freshly loaded data counts as unmodified, so the modified label is
                        ' hidden.
                        boListModified = False

                        lblListName.Text = .FileName

                        Dim rowcnt As Integer

                        rowcnt = 0
                        ' row holds the header on the first pass and the previous data row
                        ' afterwards, so the loop runs until a blank row jumps out below; at end
                        ' of file ReadLine returns Nothing, which Trim turns into "", so that also
                        ' ends the load.
                        Do While Trim(row) <> ""
                            ' Without a registration key, loading stops after three rows, and the
                            ' rows read so far are kept.
                            If Trim(regKey) = "" And rowcnt >= 3 Then
                                MsgBox("This program is not registered." + Chr(13) + _
                                    "It is limited to 3 frequencies on the Frequency List." + Chr(13) + Chr(13) + _
                                    "To register this program, visit" + Chr(13) + _
                                    "www.registration.example", MsgBoxStyle.OkOnly, "DEMO VERSION LIMIT")
                                Exit Do
                            End If


                            stField = reader.ReadLine
                            row = ""
                            Dim inPos As Integer
                            ' Every double quote in the line is dropped, not only those around
                            ' fields; a line with no quotes is used as read.
                            If InStr(stField, ControlChars.Quote) > 0 Then
                                For inPos = 1 To stField.Length
                                    Dim stChar As String = Mid(stField, inPos, 1)
                                    If stChar <> ControlChars.Quote Then
                                        row += stChar
                                    End If
                                Next
                            Else
                                row = stField
                            End If


                            If Trim(row) = "" Then
                                GoTo ExitForNow
                            End If

                            ' A new row is added to freqList before the grid cells at index rowcnt
                            ' are written, one row per data line.
                            newRow = freqList.NewRow()
                            With freqList
                                .Rows.Add(newRow)
                            End With

                            inItem = 1
                            With grdList
                                .Item(rowcnt, 0) = rowcnt + 1

                                ' Splits row into up to nine comma-separated fields. Example
                                ' "Home,146.520,FM": the first comma is at 5, giving "Home"; the
                                ' next is at 13, giving "146.520"; there are no more commas, so
                                ' the end is taken as 16 and "FM" is read; the remaining six
                                ' fields start past the end and are empty. Two adjacent commas
                                ' give an empty field because inFieldStart equals inCommaPos.
                                inFieldStart = 1
                                For inPos = 1 To 9
                                    inCommaPos = InStr(inFieldStart, row, ",")
                                    If inCommaPos < 1 Then
                                        inCommaPos = row.Length + 1
                                    End If
                                    If inFieldStart < inCommaPos Then
                                        stField = Trim(Mid(row, inFieldStart, inCommaPos - inFieldStart))
                                        If stField = "," Then
                                            stField = ""
                                        End If
                                    Else
                                        stField = ""
                                    End If

                                    ' Column 2 (RxFreq) goes through FormatFreq and column 5
                                    ' (Offset) through ChkDecimalFormat before it is stored; the
                                    ' other columns are stored as trimmed text.
                                    Select Case inItem
                                        Case 2
                                            FormatFreq(stField)

                                        Case 5
                                            ChkDecimalFormat(stField)

                                    End Select


                                    .Item(rowcnt, inItem) = stField
                                    inItem = inItem + 1
                                    inFieldStart = inCommaPos + 1
                                Next
                            End With

                            rowcnt = rowcnt + 1
                        Loop
' Reached from the blank-row jump, the demo limit or the end of the file; only on this path is the
' new file name recorded and the settings file saved.
ExitForNow:
                        reader.Close()
                        stListFileName = openFileDialog.FileName
                        SaveIniFile()
                    Else
                        MsgBox(.FileName + " is not a valid CTR List file.", , "Invalid List File")
                        reader.Close()
                    End If


                Catch exc As Exception
                    ' A row that cannot be read ends the load there with a message, and the file
                    ' is released.
                    If Not reader Is Nothing Then reader.Close()
                    ' Rows added before the failure stay in the list, and stListFileName and the
                    ' settings file keep their previous values.
                    MsgBox(.FileName + " is not a valid CTR List file.", , "Invalid List File")
                End Try
            End If

        End With

        ' The grid is shown and moved to its first row on every path except the early exits to
        ' JustExit, including after an invalid file.
        grdList.Visible = True
        grdList.CurrentRowIndex = 0
        grdList.Refresh()
' Both early exits land here, so the busy flag is cleared on those paths too.
JustExit:
        m_BusyOpenListFile = False

    End Sub

    Private Sub mnuSaveList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSaveList.Click
        SaveListFile()
    End Sub

    ''' <summary>
    ''' Writes every setting to CTR-Rcvr_ini.txt under stRootPath, one value per line with no
    ''' labels, so each value is known only by its line position; adding or removing a line shifts
    ''' all that follow. Nothing is written unless a radio is selected in cboRadio, and the file is
    ''' recreated on each call.
    ''' </summary>
    Private Sub SaveIniFile()
        If m_BusySaveIniFile Then Exit Sub
        m_BusySaveIniFile = True

        Dim response As MsgBoxResult

        Dim writer As StreamWriter


        Try

            If cboRadio.SelectedIndex > -1 Then


                Try
                    writer = File.CreateText(stRootPath + "CTR-Rcvr_ini.txt")
                    ' The title line comes first; the user name follows in upper case, or DEMO
                    ' when none is entered.
                    writer.WriteLine("CTR-RCVR_INI FILE")

                    If txtUser.Text <> "" Then
                        writer.WriteLine(UCase(Trim(txtUser.Text)))
                    Else
                        writer.WriteLine("DEMO")
                    End If
                    writer.WriteLine(regKey)
                    ' Selections are stored as list indexes, so -1 is written for a combo with
                    ' nothing selected.
                    writer.WriteLine(Convert.ToString(cboRadio.SelectedIndex))
                    writer.WriteLine(Convert.ToString(cboBand.SelectedIndex))
                    writer.WriteLine(Convert.ToString(cboMode.SelectedIndex))

                    writer.WriteLine(Convert.ToString(cboScanType.SelectedIndex))

                    writer.WriteLine(Convert.ToString(cboSliderRes.SelectedIndex))

                    ' Empty text values are written as a single space here and below, keeping each
                    ' later value on its own line.
                    If Trim(stListFileName) <> "" Then
                        writer.WriteLine(stListFileName)
                    Else
                        writer.WriteLine(" ")
                    End If
                    writer.WriteLine(Convert.ToString(grdList.CurrentRowIndex))

                    writer.WriteLine(Convert.ToString(SerialPort.BaudRate))
                    writer.WriteLine(Convert.ToString(SerialPort.ComPort))

                    writer.WriteLine(Convert.ToString(inScanSpeed))
                    writer.WriteLine(Convert.ToString(inSMtrThreshold))
                    writer.WriteLine(Convert.ToString(inScanOnSignal))
                    writer.WriteLine(Convert.ToString(inScanPause))
                    writer.WriteLine(Convert.ToString(inPollSpeed))

                    Dim inPntr As Integer
                    Dim stTemp As String
                    stTemp = ""
                    ' Cluster addresses are joined with spaces, each followed by one; two items A
                    ' and B give "A B ".
                    For inPntr = 0 To cboDXClstrAdrs.Items.Count - 1
                        stTemp += cboDXClstrAdrs.GetItemText(cboDXClstrAdrs.Items(inPntr)) + " "
                    Next
                    ' An empty line would end the reading of the file, so an empty list is a space.
                    If stTemp = "" Then stTemp = " "
                    writer.WriteLine(stTemp)
                    writer.WriteLine(Convert.ToString(cboDXClstrAdrs.SelectedIndex))

                    stTemp = ""
                    ' Transmit strings are joined with "^" instead, each followed by one, so the
                    ' text itself may contain spaces.
                    For inPntr = 0 To cboDXClstrTxData.Items.Count - 1
                        stTemp += cboDXClstrTxData.GetItemText(cboDXClstrTxData.Items(inPntr)) + "^"
                    Next
                    If stTemp = "" Then stTemp = " "
                    writer.WriteLine(stTemp)

                    ' Checked DX band filters are written as their band numbers, each ended by
                    ' "^"; with 20 and 6 checked the line is "20^6^".
                    stTemp = ""
                    If chkDX160.Checked Then stTemp += "160^"
                    If chkDX80.Checked Then stTemp += "80^"
                    If chkDX60.Checked Then stTemp += "60^"
                    If chkDX40.Checked Then stTemp += "40^"
                    If chkDX30.Checked Then stTemp += "30^"
                    If chkDX20.Checked Then stTemp += "20^"
                    If chkDX17.Checked Then stTemp += "17^"
                    If chkDX15.Checked Then stTemp += "15^"
                    If chkDX12.Checked Then stTemp += "12^"
                    If chkDX10.Checked Then stTemp += "10^"
                    If chkDX6.Checked Then stTemp += "6^"
                    If chkDX2.Checked Then stTemp += "2^"
                    If chkDX220.Checked Then stTemp += "220^"
                    If chkDX440.Checked Then stTemp += "440^"
                    If stTemp = "" Then stTemp = " "
                    writer.WriteLine(stTemp)

                    writer.WriteLine(Convert.ToString(inIcomAdrs))

                    If Trim(stLogFileName) = "" Then
                        writer.WriteLine(" ")
                    Else
                        writer.WriteLine(stLogFileName)
                    End If
                    If Trim(stDXLogFileName) = "" Then
                        writer.WriteLine(" ")
                    Else
                        writer.WriteLine(stDXLogFileName)
                    End If

                    writer.WriteLine(Convert.ToString(mnuDXClstrAddWhiteSpace.Checked))

                    ' The date format menu is stored as a code: 2 for DDMMYYYY, 3 for YYYYMMDD, 4
                    ' for YYYYDDMM, and 1 when none of these is checked.
                    If mnuDDMMYYYY.Checked Then
                        writer.WriteLine("2")
                    ElseIf mnuYYYYMMDD.Checked Then
                        writer.WriteLine("3")
                    ElseIf mnuYYYYDDMM.Checked Then
                        writer.WriteLine("4")
                    Else
                        writer.WriteLine("1")
                    End If
                    writer.WriteLine(Convert.ToString(chkUseCBOMode.Checked))

                    writer.WriteLine(Convert.ToString(mnuAutoAnnounce.Checked))

                    writer.WriteLine(txtScanStart.Text)
                    writer.WriteLine(txtScanEnd.Text)

                    writer.WriteLine(Convert.ToString(mnuTrackSelected.Checked))

                    writer.WriteLine(Convert.ToString(cboModel.SelectedIndex))

                    writer.WriteLine(Convert.ToString(mnuDecimalComma.Checked))

                    If stHostAdrs.Length > 0 Then
                        writer.WriteLine(stHostAdrs)
                    Else
                        writer.WriteLine("127.0.0.1")
                    End If

                    If stHostPort.Length > 0 Then
                        writer.WriteLine(stHostPort)
                    Else
                        writer.WriteLine("50000")
                    End If

                    writer.WriteLine(Convert.ToString(boComMode))

                    ' A placeholder line keeps the positions of the values after it.
                    writer.WriteLine(" ")

                    If Trim(txtFreq.Text) <> "" Then
                        writer.WriteLine(txtFreq.Text)
                    Else
                        writer.WriteLine(" ")
                    End If

                    writer.WriteLine(Convert.ToString(tbrVolume.Value))
                    writer.WriteLine(Convert.ToString(tbrSquelch.Value))

                    Dim data As String
                    data = ""
                    For inPntr = 0 To cboHistory.Items.Count - 1
                        data += Convert.ToString(cboHistory.Items(inPntr)) + "^"
                    Next
                    ' History entries are joined with "^"; an empty history, or a lone "^" from a
                    ' single empty entry, is written as a space.
                    If data.Length > 1 Then
                        writer.WriteLine(data)
                    Else
                        writer.WriteLine(" ")
                    End If

                    writer.WriteLine(Convert.ToString(inDemoCntr))
                    ' The adapter type is written as a name for indexes 1 and 2 and as a space
                    ' otherwise.
                    Select Case cboBTType.SelectedIndex
                        Case 2
                            writer.WriteLine("Roving Networks")
                        Case 1
                            writer.WriteLine("BlueRadios")
                        Case Else
                            writer.WriteLine(" ")
                    End Select
                    ' The trailing numbers count the lines of this block: '15 to '24 are spaces
                    ' held as placeholders, and the later numbers give the position of each value.
                    writer.WriteLine(" ") '15
                    writer.WriteLine(" ")
                    writer.WriteLine(" ")
                    writer.WriteLine(" ")
                    writer.WriteLine(" ")
                    writer.WriteLine(" ")
                    writer.WriteLine(" ")
                    writer.WriteLine(" ")
                    writer.WriteLine(" ")
                    writer.WriteLine(" ")
                    writer.WriteLine(Convert.ToString(tbrIFShift.Value)) '25
                    writer.WriteLine(" ")
                    writer.WriteLine(Convert.ToString(chkAGC.Checked)) '27
                    writer.WriteLine(Convert.ToString(chkNB.Checked)) '28
                    writer.WriteLine(Convert.ToString(chkATT.Checked)) '29
                    writer.WriteLine(Convert.ToString(chkAFC.Checked)) '30
                    writer.WriteLine(Convert.ToString(cboFilter.SelectedIndex)) '31

                    writer.WriteLine(Convert.ToString(chkDTMF.Checked)) '32

                    writer.WriteLine(Convert.ToString(vscScopeSens.Value)) '33

                    data = ""
                    ' Each button bar array is written as one line of values, each ended by "^".
                    For inPntr = 0 To btnBarFreq.Count - 1
                        data += Convert.ToString(btnBarFreq(inPntr)) + "^"
                    Next
                    writer.WriteLine(data) '34

                    data = ""
                    For inPntr = 0 To btnBarMode.Count - 1
                        data += Convert.ToString(btnBarMode(inPntr)) + "^"
                    Next
                    writer.WriteLine(data) '35
                    data = ""
                    For inPntr = 0 To btnBarTone.Count - 1
                        data += Convert.ToString(btnBarTone(inPntr)) + "^"
                    Next
                    writer.WriteLine(data) '36
                    writer.WriteLine(Convert.ToString(mnuAnnounceCall.Checked)) '37
                    writer.WriteLine(Convert.ToString(mnuEnableHdwareBtns.Checked)) '38

                    writer.Flush()
                    writer.Close()

                Catch ex As Exception
                    ' After a failed write the user is told to close the file elsewhere; the
                    ' writer is then closed if it was opened, and any error from that is ignored.
                    response = MsgBox("The CTR-Rcvr_ini file failed to save. Make sure that it is not opened in another program.", 0, "Save Error")
                    Try
                        writer.Flush()
                        writer.Close()

                    Catch ex2 As Exception

                    End Try

                End Try

            End If
        Catch ex As Exception

        End Try
        ' Reached after both Try blocks, because every exception inside them is caught.
        m_BusySaveIniFile = False

    End Sub

    ''' <summary>
    ''' Asks for a file name and writes a fresh log: a blank line, a title with stVersion, the
    ''' current UTC time, another blank line, then every line now in lstLog. On success it turns
    ''' logging on (mnuSaveDX2Log checked, lstLog tinted wheat) and stores the name so Save2DXLog
    ''' appends to this same file; on failure logging is turned off and lstLog goes back to white.
    ''' </summary>
    Private Sub SaveDXLogFile()
        Dim svCat As Integer
        Dim response As MsgBoxResult

        Dim writer As StreamWriter

        With saveFileDialog
            .Filter = "DX Log Files (*.txt)|*.txt"
            .FileName = stDXLogFileName
            .InitialDirectory = "\My Documents\CTR\"
            If .ShowDialog = Windows.Forms.DialogResult.Cancel Then
                GoTo ExitNow
            End If

            If .FileName.Length > 0 Then
                Try
                    writer = File.CreateText(.FileName)
                    writer.WriteLine(" ")
                    writer.WriteLine(">> CTR-DX Cluster Log " + stVersion)
                    writer.WriteLine(">> " + System.DateTime.UtcNow)
                    writer.WriteLine(" ")
                    For svCat = 0 To lstLog.Items.Count - 1
                        writer.WriteLine(Convert.ToString(lstLog.Items(svCat)))
                    Next
                    writer.Flush()
                    writer.Close()

                    mnuSaveDX2Log.Checked = True
                    lstLog.BackColor = Color.Wheat

                    ' The name is written to the settings file straight away so the log file is
                    ' remembered.
                    stDXLogFileName = .FileName
                    SaveIniFile()


                Catch exc As Exception
                    response = MsgBox("Failed to open " + .FileName, 0, "File Open Fail")
                    mnuSaveDX2Log.Checked = False
                    lstLog.BackColor = Color.White
                    Try
                        writer.Flush()
                        writer.Close()
                    Catch ex2 As Exception

                    End Try
                End Try
            End If

        End With


ExitNow:

    End Sub


    ''' <summary>
    ''' Writes the frequency list to a .csv file picked in the dialog, which opens in the folder of
    ''' the last list file when one is known. The first line is the header that OpenListFile checks,
    ''' followed by one line per freqList row with grid columns 1–9.
    ''' </summary>
    Private Sub SaveListFile()
        Dim inItem As Integer
        Dim rowCnt As Integer
        Dim writer As StreamWriter
        Dim stLine As String
        Dim stField As String


        With saveFileDialog
            .Filter = "List Files (*.csv)|*.csv"
            .FileName = stListFileName
            If stListFileName.Length > 0 Then
                .InitialDirectory = System.IO.Path.GetDirectoryName(stListFileName)
            End If
            If .ShowDialog = Windows.Forms.DialogResult.Cancel Then
                GoTo SkipIt
            End If


            If .FileName.Length > 0 Then
                ' A file that cannot be written leaves the list and its modified mark as they were.
                Try
                    writer = File.CreateText(.FileName)
                Catch
                    MsgBox("Failed to open " + .FileName, 0, "File Open Fail")
                    GoTo SkipIt
                End Try
                writer.WriteLine("Name,RxFreq,RxMode,Shift,Offset,TnType,TnCode,Show,Notes")
                For rowCnt = 0 To freqList.Rows.Count - 1
                    stLine = ""
                    ' Columns 1–8 are each followed by a comma, and column 9 (Notes) ends the line
                    ' unchanged; a cell that cannot be read is written as empty.
                    For inItem = 1 To 8

                        Try
                            stField = Convert.ToString(grdList(rowCnt, inItem))
                            ' The first comma in a field becomes a period, since a comma would
                            ' shift later fields by one when OpenListFile splits the line; "7,5"
                            ' is written as "7.5".
                            If InStr(stField, ",") > 0 Then
                                Mid(stField, InStr(stField, ","), 1) = "."
                            End If
                        Catch ex As Exception
                            stField = ""
                        End Try

                        stLine += stField + ","
                    Next
                    stLine += Convert.ToString(grdList(rowCnt, 9))
                    writer.WriteLine(stLine)

                Next
            End If
            writer.Flush()
            writer.Close()
            ' Once written, the list counts as saved: its name is shown, the modified mark is
            ' cleared, and the name is kept in the settings file.
            lblListName.Text = .FileName
            lblListModified.Visible = False
            boListModified = False

            stListFileName = saveFileDialog.FileName
            SaveIniFile()
SkipIt:
        End With

    End Sub

    ''' <summary>
    ''' Shows and logs one line of text. With DXLogData False the text is radio diagnostics: it is
    ''' shown in lstLog only while mnuRadioDiagnostics is checked, and it is also appended to the
    ''' log file if mnuSaveDX2Log is checked. With DXLogData True nothing is shown here, and the
    ''' text is appended only when mnuSaveDX2Log is checked.
    ''' </summary>
    Private Sub Save2DXLog(ByRef txt As String, ByVal DXLogData As Boolean)
        If m_BusySave2DXLog Then Exit Sub
        Dim writer As StreamWriter

        If Not DXLogData Then
            If Not mnuRadioDiagnostics.Checked Then Exit Sub
            ' Text under 32 characters goes in as one item; longer text is cut into 30-character
            ' pieces, so 65 characters give pieces of 30, 30 and 5.
            If txt.Length < 32 Then
                lstLog.Items.Add(txt)
            Else
                Dim inData As Integer

                For inData = 1 To txt.Length Step 30
                    lstLog.Items.Add(Mid(txt, inData, 30))
                Next
            End If
            ' Selecting the last item scrolls the list to the newest line.
            lstLog.SelectedIndex = lstLog.Items.Count - 1
            If mnuDXClstrAddWhiteSpace.Checked Then
                lstLog.Items.Add(" ")
            End If

            If Not mnuSaveDX2Log.Checked Then Exit Sub
        Else
            ' Within this branch DXLogData is True, so only the menu check decides.
            If Not mnuSaveDX2Log.Checked And DXLogData Then
                Exit Sub
            End If
        End If
        m_BusySave2DXLog = True

        Try
            ' The file is opened, written and closed for each line, so nothing stays open between
            ' calls.
            writer = File.AppendText(stDXLogFileName)
            writer.WriteLine(txt)
            writer.Flush()
            writer.Close()
        Catch exc As Exception
            ' A failed append turns off both diagnostics and log saving and sets lstLog back to
            ' white, so later calls neither show diagnostics nor write to the file until the user
            ' turns them back on.
            MsgBox("Error saving data to " + stDXLogFileName + " file." + vbCr + _
                "Save Log option turned off.", , "Error")
            Try
                writer.Close()
            Catch

            End Try
            mnuRadioDiagnostics.Checked = False
            mnuSaveDX2Log.Checked = False
            lstLog.BackColor = Color.White
        End Try
        m_BusySave2DXLog = False
    End Sub

    ''' <summary>
    ''' When mnuTrackSelected is checked, a click on the list sends the chosen entry to the radio
    ''' with the "LIST" argument; the current row is then selected in the grid.
    ''' </summary>
    Private Sub grdList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdList.Click
        If mnuTrackSelected.Checked Then
            SendList2Radio("LIST")
        End If
        grdList.Select(grdList.CurrentRowIndex)

    End Sub

End Class
