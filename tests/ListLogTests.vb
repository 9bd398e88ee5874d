' The frequency list, the station log and the settings.
Imports System.Data
Imports System.Drawing
Imports System.IO

Public Module ListLogTests

    ''' <summary>
    ''' Each case pairs a description with one of the Subs below and is handed to Harness.Run in
    ''' this order. Every case calls StartProgram itself. Files that cases write share one temp
    ''' folder, but each case uses its own file names.
    ''' </summary>
    Public Sub Run()
        Harness.Run("list: open a CSV, Add, Save the tuning, a file it cannot write, save as CSV and open it again", AddressOf ListJob)
        Harness.Run("list editor: Apply, commas, the header list, Cancel after Add and Save, Edit", AddressOf ListEditor)
        Harness.Run("list menus: demo limit, sorts, * marks, Track Selected, delete keeping one", AddressOf ListMenus)
        Harness.Run("list open: the header check, a list with no entry, the offset decimal, the demo limit", AddressOf ListOpen)
        Harness.Run("log: the Log button, Log-Options Add, wide FM, save as ADIF, New Log, open it again", AddressOf LogJob)
        Harness.Run("log editor: the bar, Apply, Now, QSL, user tags, Cancel, demo limit, delete, a tapped cell on open", AddressOf LogEditor)
        Harness.Run("ADIF: the four date formats, a date it cannot save, a log with no entry, records on the first line, header fields, unknown tags, the demo limit on open", AddressOf LogAdif)
        Harness.Run("settings: options, About, Lock, Use Mode, key pad, Icom, COM, baud, kept at restart", AddressOf SettingsJob)
        Harness.Run("key pad settings out of range are refused", AddressOf SettingsRanges)
        Harness.Run("history: tunes enter it, a pick tunes the radio, it is kept, Clear History, a step through none", AddressOf History)
        Harness.Run("Exit asks to save list and log; Cancel keeps the program and its edits", AddressOf ExitPrompts)
    End Sub

    ''' <summary>A new file in the temp folder.</summary>
    Private Function TempFile(ByVal name As String) As String
        ' All files go into one fixed folder under the system temp path. CreateDirectory does
        ' nothing when the folder already exists, so repeated calls are harmless.
        Dim folder As String = Path.Combine(Path.GetTempPath(), "ctr-listlog")
        Directory.CreateDirectory(folder)
        TempFile = Path.Combine(folder, name)
        ' File.Delete does not throw for a missing file. Callers always get a path with no file
        ' behind it, so a later File.Exists or read can only see what the program itself wrote.
        File.Delete(TempFile)
    End Function

    ''' <summary>Picks a file menu and answers its file dialog with the path.</summary>
    Private Sub FileMenu(ByVal menu As MenuItem, ByVal file As String)
        ' The path is queued before the click because the file dialog opens inside PerformClick
        ' and takes its answer from the queue. Anything a caller queued earlier, such as a No to a
        ' save question, is consumed first.
        Answers.Enqueue(file)
        menu.PerformClick()
        Pump(50)
    End Sub

    ''' <summary>A tap on a box that opens the key pad.</summary>
    Private Sub Tap(ByVal box As Control)
        ' Only focus is moved, with no click. Each caller follows this with KeyPad to type the
        ' digits.
        box.Focus()
        Pump(50)
    End Sub

    ''' <summary>The rows of "freqList" or "logList", cells joined with "|".</summary>
    Private Function Rows(ByVal table As String) As List(Of String)
        Rows = New List(Of String)
        ' Convert.ToString turns DBNull into an empty string, so empty cells leave nothing between
        ' the bars. An added entry with no shift or tone therefore reads "2|Net_ local|
        ' 7.100.000|LSB|||||2.8|".
        For Each r As DataRow In CType(GetField(table), DataTable).Rows
            Rows.Add(String.Join("|", r.ItemArray.Select(Function(o) Convert.ToString(o))))
        Next
    End Function

    ''' <summary>One column of the list or log, top to bottom.</summary>
    Private Function Column(ByVal table As String, ByVal col As Integer) As String
        ' The rows are re-read on every call, so the result reflects the table at that moment. An
        ' empty table yields "", which is also what one row with an empty cell yields. Row 1,
        ' column 1 gives "WWV-5" for the default list.
        Return String.Join(",", Rows(table).Select(Function(r) r.Split("|"c)(col)))
    End Function

    ''' <summary>Types into a grid as a user would, over a cell and where a new row would be, and
    ''' presses Delete on a row picked by its header, with the focus in the grid as a tap on its tab
    ''' leaves it: the device's grid takes no keys, so neither row nor cell changes.</summary>
    Private Sub TypeIntoGrid(ByVal grid As DataGrid, ByVal table As String)
        ' This snapshot of every row is compared with the table at the end. The typing, the
        ' new-row attempt and the Delete must all leave it unchanged.
        Dim before As String = String.Join(";", Rows(table))
        Dim cell As Rectangle = grid.GetCellBounds(0, 1)
        Press("S n e a k y Return", grid, cell.X + 5, cell.Y + 5)
        ' This aims one row below the last row. With 3 rows of height h starting at Y, row 0 ends
        ' at Y+h, and Y+h+2h+5 lands 5 pixels into the new-row line.
        Press("Z Z Return", grid, cell.X + 5, cell.Bottom + cell.Height * (Rows(table).Count - 1) + 5)
        ' A current row index below the row count means the grid never moved onto a new row.
        Check(grid.CurrentRowIndex < Rows(table).Count, "the new row was taken")
        ' The bounds of row 1, column 0 are used with X-5 below, which falls left of the first
        ' column on row 1's header.
        Dim header As Rectangle = grid.GetCellBounds(1, 0)
        ' Focus is set first so that the Delete key goes to the grid, as after a tap on its tab.
        grid.Focus()
        Press("Delete", grid, header.X - 5, header.Y + 5)
        CheckEqual(before, String.Join(";", Rows(table)), "typing or Delete in the grid")
    End Sub

    Private Sub GoOnLine(ByVal radio As StandIn, ByVal port As Integer)
        Check(radio.Printed("listening"), "no radio")
        HostOnLine(radio, port)
        Check(radio.Printed("RX J4700", 15000), "not on-line")
    End Sub

    Private Sub ListJob()
        StartProgram()
        Rcvr.cboModel.SelectedIndex = 0
        Dim csv As String = TempFile("club.csv")
        ' The header and fields are quoted here, while ListOpen uses an unquoted header. The
        ' frequency 146.52 is expected back padded to 12 characters with dotted groups, "
        ' 146.520.000", after the row number 1.
        File.WriteAllLines(csv, {"""Name"",""RxFreq"",""RxMode"",""Shift"",""Offset"",""TnType"",""TnCode"",""Fltr"",""Notes""",
                                 """Repeater"",""146.52"",""FM"",""+"",""0.600"",""T-Encode"",""100.0"",""15"",""club net"""})
        FileMenu(Rcvr.mnuOpenList, csv)
        CheckEqual("1|Repeater| 146.520.000|FM|+|0.600|T-Encode|100.0|15|club net", Rows("freqList")(0), "the opened entry")

        Rcvr.tabCtrl.SelectedTab = Rcvr.tabList
        Rcvr.mnuListAdd.PerformClick()
        ' The list is kept as CSV, so commas in the name are stored as "_", giving "Net_ local".
        Rcvr.txtListName.Text = "Net, local"
        Tap(Rcvr.txtListRxFreq)
        ' The key pad entry "7.1" is formatted to "   7.100.000". Mode LSB and filter 2.8 come
        ' from the program, since this case sets neither.
        KeyPad("7.1")
        Rcvr.btnListEditOk.PerformClick()
        CheckEqual("2|Net_ local|   7.100.000|LSB|||||2.8|", Rows("freqList")(1), "the added entry")

        Rcvr.tabCtrl.SelectedTab = Rcvr.tabControl
        Tap(Rcvr.txtFreq)
        KeyPad("14.25")
        ' Save on the Control tab opens the list editor with the tuned frequency filled in. The
        ' entry is added only on OK, which then returns to tab 0.
        Rcvr.btnCtrlSave.PerformClick()
        CheckEqual("  14.250.000", Rcvr.txtListRxFreq.Text, "Save: the editor")
        Rcvr.txtListName.Text = "Twenty"
        Rcvr.btnListEditOk.PerformClick()
        CheckEqual(0, Rcvr.tabCtrl.SelectedIndex, "tab after Save")
        CheckEqual("3|Twenty|  14.250.000|LSB|||||2.8|", Rows("freqList")(2), "the saved tuning")

        ' The program cannot write this path. It must show "Failed to open" and keep the list
        ' marked modified.
        FileMenu(Rcvr.mnuSaveList, "/proc/version")
        Check(SawDialog("Failed to open") And Rcvr.boListModified, "a list file that cannot be written")
        ' The rows are taken before the save, so the list opened back from the file can be
        ' compared cell for cell.
        Dim before As String = String.Join(";", Rows("freqList"))
        Dim saved As String = TempFile("saved.csv")
        FileMenu(Rcvr.mnuSaveList, saved)
        ' A successful save hides the modified label.
        Check(File.Exists(saved) And Not Rcvr.lblListModified.Visible, "the list was not saved")
        Rcvr.mnuNewList.PerformClick()
        ' New List leaves exactly one default entry.
        CheckEqual("1|WWV-5|   5.000.000|AM|||||Display|", String.Join(";", Rows("freqList")), "New List")
        FileMenu(Rcvr.mnuOpenList, saved)
        CheckEqual(before, String.Join(";", Rows("freqList")), "the list read back")
    End Sub

    Private Sub ListEditor()
        StartProgram()
        Rcvr.cboModel.SelectedIndex = 0
        Rcvr.tabCtrl.SelectedTab = Rcvr.tabList
        Rcvr.mnuListAdd.PerformClick()
        Rcvr.txtListName.Text = "B,c,d"
        ' The frequency is set directly here, not through the key pad. The expected row keeps it
        ' unpadded as "7.1", while commas in the name and notes become "_".
        Rcvr.txtListRxFreq.Text = "7,1"
        Rcvr.txtListNotes.Text = "n,o"
        Rcvr.btnListEditApply.PerformClick()
        ' Apply stores the entry but, unlike OK, leaves the editor open.
        Check(Rcvr.pnlEditList.Visible, "Apply closed the editor")
        CheckEqual("2|B_c_d|7.1|LSB|||||2.8|n_o", Rows("freqList")(1), "Apply, with the commas replaced")

        ' Another entry picked in the header list; Cancel still drops only the new entry.
        Rcvr.cboEditListHeader.SelectedIndex = 0
        CheckEqual("WWV-5", Rcvr.txtListName.Text, "header list")
        Rcvr.btnListEditCancel.PerformClick()
        ' Only WWV-5 is left, so Cancel removed the entry that Add and Apply had put in, even
        ' though another entry was shown.
        CheckEqual("WWV-5", Column("freqList", 1), "Cancel after Add")

        Rcvr.tabCtrl.SelectedTab = Rcvr.tabControl
        Tap(Rcvr.txtFreq)
        ' The value 5 matches WWV-5's 5.000.000. The Control tab then shows the entry's name and
        ' offers Edit.
        KeyPad("5")
        Check(Rcvr.btnCtrlEdit.Visible And Rcvr.lblName.Text = "WWV-5", "a listed frequency: name and Edit")
        Rcvr.btnCtrlEdit.PerformClick()
        ' Edit opens the list editor on tab index 3, the same tab the list editor uses for Add.
        Check(Rcvr.pnlEditList.Visible And Rcvr.tabCtrl.SelectedIndex = 3, "Edit did not open the editor")
        Rcvr.txtListNotes.Text = "time"
        Rcvr.btnListEditOk.PerformClick()
        CheckEqual(0, Rcvr.tabCtrl.SelectedIndex, "tab after Edit")
        CheckEqual("1|WWV-5|   5.000.000|AM|||||2.8|time", Rows("freqList")(0), "the edited entry")

        Tap(Rcvr.txtFreq)
        KeyPad("14.25")
        Rcvr.btnCtrlSave.PerformClick()
        ' Save opens the editor without adding a row. The count stays at the two rows present
        ' before Save.
        CheckEqual(2, Rows("freqList").Count, "Save added no entry")
        Rcvr.btnListEditCancel.PerformClick()
        CheckEqual("WWV-5", Column("freqList", 1), "Cancel after Save")
        CheckEqual(0, Rcvr.tabCtrl.SelectedIndex, "tab after Cancel")
    End Sub

    Private Sub ListMenus()
        StartProgram()
        Rcvr.cboModel.SelectedIndex = 0
        Rcvr.tabCtrl.SelectedTab = Rcvr.tabList
        ' Two entries are added to the default one, filling the three entries the list allows. The
        ' last field is a mode index.
        For Each entry As String() In {New String() {"Alpha", "  14.250.000", "3"}, New String() {"Mike", "   7.100.000", "1"}}
            Rcvr.mnuListAdd.PerformClick()
            Rcvr.txtListName.Text = entry(0)
            Rcvr.txtListRxFreq.Text = entry(1)
            Rcvr.cboListRxMode.SelectedIndex = CInt(entry(2))
            Rcvr.btnListEditOk.PerformClick()
        Next
        Rcvr.mnuListAdd.PerformClick()
        ' The fourth Add is refused with the notice, and the editor stays closed.
        Check(SawDialog("limited to 3 frequencies") And Not Rcvr.pnlEditList.Visible, "a 4th entry was not refused")
        CheckEqual(3, Rows("freqList").Count, "entries")
        TypeIntoGrid(Rcvr.grdList, "freqList")

        Rcvr.mnuListSortName.PerformClick()
        CheckEqual("Alpha,Mike,WWV-5", Column("freqList", 1), "sorted by name")
        ' The number column is rewritten by position after a sort, so it reads 1,2,3 whatever the
        ' order of the names.
        CheckEqual("1,2,3", Column("freqList", 0), "the numbers stay in place")
        Rcvr.mnuListSortRxFreq.PerformClick()
        ' The expected order follows the frequency values 5, 7.1 and 14.25.
        CheckEqual("WWV-5,Mike,Alpha", Column("freqList", 1), "sorted by frequency")
        Rcvr.mnuListSortRxMode.PerformClick()
        CheckEqual("WWV-5,Alpha,Mike", Column("freqList", 1), "sorted by mode")

        ' After the mode sort, row 1 is Alpha. Toggle acts on the current row only.
        Rcvr.grdList.CurrentRowIndex = 1
        Rcvr.mnuListToggleSel.PerformClick()
        CheckEqual("WWV-5,* Alpha,Mike", Column("freqList", 1), "toggled on")
        Rcvr.mnuListSelAll.PerformClick()
        ' Select All marks every row with "* ", and the mark is part of the stored name.
        CheckEqual("* WWV-5,* Alpha,* Mike", Column("freqList", 1), "all selected")
        Rcvr.mnuListToggleSel.PerformClick()
        CheckEqual("* WWV-5,Alpha,* Mike", Column("freqList", 1), "toggled off")
        Rcvr.mnuListUnSel.PerformClick()
        CheckEqual("WWV-5,Alpha,Mike", Column("freqList", 1), "all unselected")

        ' Track Selected starts checked, so the first click turns it off. The grid colour follows
        ' it: Linen when off, LightBlue when on.
        Rcvr.mnuTrackSelected.PerformClick()
        Check(Not Rcvr.mnuTrackSelected.Checked And Rcvr.grdList.BackColor = Color.Linen, "Track Selected off")
        Rcvr.mnuTrackSelected.PerformClick()
        Check(Rcvr.mnuTrackSelected.Checked And Rcvr.grdList.BackColor = Color.LightBlue, "Track Selected on")

        ' No at the confirmation keeps the row.
        Answers.Enqueue("No")
        Rcvr.mnuListDel.PerformClick()
        CheckEqual(3, Rows("freqList").Count, "No deleted the entry")
        Answers.Enqueue("Yes")
        ' Yes deletes the current row, still row 1 (Alpha). The remaining rows are renumbered 1,2.
        Rcvr.mnuListDel.PerformClick()
        CheckEqual("WWV-5,Mike", Column("freqList", 1), "deleted")
        CheckEqual("1,2", Column("freqList", 0), "renumbered")
        ' One Yes is queued for two clicks. The first deletes down to one row. The second is
        ' expected to give the "at least one entry" notice in place of a question and keep that
        ' row.
        Answers.Enqueue("Yes")
        Rcvr.mnuListDel.PerformClick()
        Rcvr.mnuListDel.PerformClick()
        Check(SawDialog("at least one entry"), "the last entry was not kept")
        CheckEqual(1, Rows("freqList").Count, "entries left")
    End Sub

    Private Sub ListOpen()
        StartProgram()
        Dim bad As String = TempFile("bad.csv")
        ' This header has Name only in its second column. The file is refused and the list keeps
        ' WWV-5.
        File.WriteAllLines(bad, {"Freq,Name", "146.52,Repeater"})
        FileMenu(Rcvr.mnuOpenList, bad)
        Check(SawDialog("is not a valid CTR List file"), "no Name header")
        CheckEqual("WWV-5", Column("freqList", 1), "list after a refused file")
        Dim empty As String = TempFile("empty.csv")
        ' The header alone, with "Show" as the eighth column, is accepted and gives a list with
        ' zero rows.
        File.WriteAllLines(empty, {"Name,RxFreq,RxMode,Shift,Offset,TnType,TnCode,Show,Notes"})
        FileMenu(Rcvr.mnuOpenList, empty)
        Pump(300)
        CheckEqual(0, Rows("freqList").Count, "entries of a list with none")
        Rcvr.tabCtrl.SelectedTab = Rcvr.tabList
        ' Add still opens the editor on an empty list, and OK makes it a one-row list.
        Rcvr.mnuListAdd.PerformClick()
        Check(Rcvr.pnlEditList.Visible, "Add after a list with none")
        Rcvr.btnListEditOk.PerformClick()
        CheckEqual(1, Rows("freqList").Count, "entries after Add to a list with none")
        ' This No is queued ahead of the next Open List, which follows the unsaved Add.
        Answers.Enqueue("No")

        ' The decimal comma is chosen before opening. The offsets 0.600 and 7.6 are then shown as
        ' "0,600" and "7,6", and C, having no offset, shows "".
        Rcvr.mnuDecimalComma.PerformClick()
        Dim csv As String = TempFile("four.csv")
        File.WriteAllLines(csv, {"Name,RxFreq,RxMode,Shift,Offset", "A,145.6,FM,-,0.600", "B,438.5,FM,-,7.6", "C,10,AM", "D,15,AM"})
        FileMenu(Rcvr.mnuOpenList, csv)
        CheckEqual("0,600|7,6|", String.Join("|", Rows("freqList").Select(Function(r) r.Split("|"c)(5))), "offsets with a decimal comma")
        ' Only the first three rows, A, B and C, are read. D brings the limit notice.
        Check(SawDialog("limited to 3 frequencies"), "no demo notice for the 4th entry")
        CheckEqual("A,B,C", Column("freqList", 1), "entries read in the demo")
        Dim saved As String = TempFile("comma.csv")
        FileMenu(Rcvr.mnuSaveList, saved)
        ' The second line of the saved file keeps the offset with a point despite the comma
        ' setting. The frequency is written padded, " 145.600.000", with the four empty trailing
        ' fields kept.
        CheckEqual("A, 145.600.000,FM,-,0.600,,,,", File.ReadAllLines(saved)(1), "the saved offset")
        Rcvr.mnuDecimalPeriod.PerformClick()
        FileMenu(Rcvr.mnuOpenList, saved)
        ' With the point chosen again, the offset reopens as "0.600".
        CheckEqual("0.600", Rows("freqList")(0).Split("|"c)(5), "offset with a decimal point")
    End Sub

    Private Sub LogJob()
        Dim port As Integer = FreePort()
        Dim radio As New StandIn("PCR1000", CStr(port))
        Try
            StartProgram()
            GoOnLine(radio, port)
            Tap(Rcvr.txtFreq)
            KeyPad("14.25")
            ' Use Mode lets cboMode set the mode. Index 3 is expected to log as CW.
            Rcvr.chkUseCBOMode.Checked = True
            Rcvr.cboMode.SelectedIndex = 3
            Rcvr.btnCtrlLog.PerformClick()
            Check(Rcvr.pnlEditLog.Visible And Rcvr.tabCtrl.SelectedIndex = 2, "Log: no editor")
            ' The Log button fills the editor from the tuning: 14.250.000 unpadded, band "20 m",
            ' three-digit reports 599 for CW, the operator K1ABC and serial 1.
            CheckEqual("14.250.000|20 m|CW|599|599|K1ABC|1", String.Join("|", Rcvr.txtLogEditFreq.Text, Rcvr.cboLogEditBand.Text,
                       Rcvr.cboLogEditMode.Text, Rcvr.TxtLogEditRSTS.Text, Rcvr.txtLogEditRSTR.Text, Rcvr.txtLogEditOper.Text, Rcvr.txtLogEditSTX.Text), "the new entry")
            ' The date must lie within two minutes of UTC now, so it is taken in UTC.
            Check(Math.Abs(Date.UtcNow.Subtract(CDate(Rcvr.txtLogEditDate.Text)).TotalMinutes) < 2, "date: " & Rcvr.txtLogEditDate.Text)
            Rcvr.txtLogEditCall.Text = "W1AW"
            Rcvr.txtLogEditCntstID.Text = "CQWW"
            Rcvr.btnLogEditOK.PerformClick()
            CheckEqual(0, Rcvr.tabCtrl.SelectedIndex, "tab after Log")

            Rcvr.cboMode.SelectedIndex = 1
            Rcvr.tabCtrl.SelectedTab = Rcvr.tabLog
            Rcvr.mnuLogAdd.PerformClick()
            ' With index 1 the mode logs as SSB with two-digit reports 59. The serial steps to 2,
            ' and the contest ID CQWW carries over from the previous entry.
            CheckEqual("SSB|59|59|2|CQWW", String.Join("|", Rcvr.cboLogEditMode.Text, Rcvr.TxtLogEditRSTS.Text, Rcvr.txtLogEditRSTR.Text,
                       Rcvr.txtLogEditSTX.Text, Rcvr.txtLogEditCntstID.Text), "the second entry")
            Rcvr.cboMode.SelectedIndex = 5
            ' Update reads the tuning again. cboMode index 5 is expected to log simply as "FM".
            Rcvr.btnLogEditUpdate.PerformClick()
            CheckEqual("FM", Rcvr.cboLogEditMode.Text, "the log mode of wide FM")
            Rcvr.txtLogEditCall.Text = "K2BB"
            Rcvr.btnLogEditOK.PerformClick()
            ' The log starts with one blank row, which is why the call column begins with an empty
            ' cell.
            CheckEqual(",W1AW,K2BB", Column("logList", 1), "calls")

            Dim adi As String = TempFile("log.adi")
            FileMenu(Rcvr.mnuSaveLog, adi)
            Dim text As String = File.ReadAllText(adi)
            ' Each ADIF field is written as <NAME:length>value. FREQ is in MHz with six decimals,
            ' 14.250000, so its length is 9. STX is expected to be the last field before <EOR>.
            Check(text.Contains("<CALL:4>W1AW<FREQ:9>14.250000<MODE:2>CW<RST_SENT:3>599") And text.Contains("<CALL:4>K2BB") And text.Contains("<STX:1>2<EOR>"), "the ADIF file: " & text)
            Rcvr.mnuNewLog.PerformClick()
            CheckEqual("", Column("logList", 1), "New Log")
            FileMenu(Rcvr.mnuOpenLog, adi)
            CheckEqual(",W1AW,K2BB", Column("logList", 1), "calls read back")
            ' Column 15 holds the serial numbers. They are read back as 1 and 2 after the blank
            ' first row.
            CheckEqual(",1,2", Column("logList", 15), "serial numbers read back")
        Finally
            StopProgram()
            radio.Stop()
        End Try
    End Sub

    Private Sub LogEditor()
        StartProgram()
        Rcvr.tabCtrl.SelectedTab = Rcvr.tabLog
        Rcvr.mnuLogAdd.PerformClick()
        Rcvr.txtLogEditCall.Text = "W1AW"
        Rcvr.btnLogEditOK.PerformClick()

        Rcvr.grdLog.CurrentRowIndex = 0
        Rcvr.mnuLogEdit.PerformClick()
        ' Two entries exist: the blank first row and W1AW.
        CheckEqual("Entry 1/2", Trim(Rcvr.lblLogEditEntryNum.Text), "Edit")
        Rcvr.hscLogEditSelect.Value = 1
        CheckEqual("Entry 2/2 W1AW", Trim(Rcvr.lblLogEditEntryNum.Text) & " " & Rcvr.txtLogEditCall.Text, "the bar forward")
        ' The same Value is set again and counts as another step forward. The label is expected to
        ' wrap from entry 2 back to entry 1.
        Rcvr.hscLogEditSelect.Value = 1
        CheckEqual("Entry 1/2", Trim(Rcvr.lblLogEditEntryNum.Text), "the bar past the end")
        Rcvr.txtLogEditName.Text = "Hiram"
        ' Apply writes the shown entry, entry 1, and moves to the next one. The name column then
        ' reads "Hiram," with row 2 empty.
        Rcvr.btnLogEditApply.PerformClick()
        CheckEqual("Entry 2/2 W1AW", Trim(Rcvr.lblLogEditEntryNum.Text) & " " & Rcvr.txtLogEditCall.Text, "Apply opens the next entry")
        CheckEqual("Hiram,", Column("logList", 7), "Apply wrote the name")

        Rcvr.txtLogEditDate.Text = ""
        Rcvr.btnLogEditNow.PerformClick()
        Check(Math.Abs(Date.UtcNow.Subtract(CDate(Rcvr.txtLogEditDate.Text)).TotalMinutes) < 2, "Now: " & Rcvr.txtLogEditDate.Text)
        Rcvr.chkQSLS.Checked = True
        Rcvr.txtLogEditTag1.Text = "grid"
        ' "grid" and "GRID" count as the same tag. Apply is refused with the duplicate notice and
        ' nothing in the entry is written, so QSL sent stays "No".
        Rcvr.txtLogEditTag2.Text = "GRID"
        Rcvr.txtLogEditResult1.Text = "FN31"
        Rcvr.btnLogEditApply.PerformClick()
        Check(SawDialog("duplicate user tags"), "a duplicate tag was taken")
        CheckEqual("No", Rows("logList")(1).Split("|"c)(10), "the entry after a refused tag")
        Rcvr.txtLogEditTag2.Text = "IOTA"
        Rcvr.btnLogEditApply.PerformClick()
        ' Columns 10 and 11 hold QSL sent and received. Only the sent box was checked.
        CheckEqual("Yes|No", String.Join("|", Rows("logList")(1).Split("|"c).Skip(10).Take(2)), "QSL flags")
        ' Column 17 holds the value of the first user tag.
        CheckEqual("FN31", Rows("logList")(1).Split("|"c)(17), "user tag value")
        ' Apply on the last of two entries opens a new third one.
        CheckEqual("Entry 3/3", Trim(Rcvr.lblLogEditEntryNum.Text), "Apply on the last entry")
        Rcvr.btnLogEditCancel.PerformClick()
        Check(Not Rcvr.pnlEditLog.Visible, "Cancel left the editor open")
        ' Cancel drops only that new third entry. The two applied entries stay.
        CheckEqual(",W1AW", Column("logList", 1), "Cancel of a new entry")

        ' Add with OK makes three entries, and the next Add is refused.
        Rcvr.mnuLogAdd.PerformClick()
        Rcvr.btnLogEditOK.PerformClick()
        Rcvr.mnuLogAdd.PerformClick()
        Check(SawDialog("limited to 3 log entries") And Not Rcvr.pnlEditLog.Visible, "a 4th entry was not refused")
        CheckEqual(3, Rows("logList").Count, "entries")
        TypeIntoGrid(Rcvr.grdLog, "logList")

        Rcvr.grdLog.CurrentRowIndex = 0
        Answers.Enqueue("No")
        Rcvr.mnuLogDelete.PerformClick()
        CheckEqual(3, Rows("logList").Count, "No deleted the entry")
        For i As Integer = 1 To 3
            Answers.Enqueue("Yes")
            Rcvr.mnuLogDelete.PerformClick()
        Next
        ' From three rows, the first two Yes answers delete rows. The third blanks the last row
        ' instead of removing it, leaving 20 bars, which is 21 empty cells.
        CheckEqual(New String("|"c, 20), String.Join(";", Rows("logList")), "the only entry is blanked")

        Dim adi As String = TempFile("a1a.adi")
        ' The header ends with a lowercase <eoh>, followed by one record.
        File.WriteAllText(adi, "<eoh>" & vbCrLf & "<CALL:3>A1A<EOR>")
        Dim cell As Rectangle = Rcvr.grdLog.GetCellBounds(0, 1)
        ' A tap on row 1's Call cell, then Open Log.
        Press("shift", Rcvr.grdLog, cell.X + 5, cell.Y + 5)
        ' The log holds the blanked entry, so No is queued for the question that Open Log raises
        ' before its file dialog.
        Answers.Enqueue("No")
        FileMenu(Rcvr.mnuOpenLog, adi)
        CheckEqual("A1A", Rcvr.grdLog(0, 1), "the opened call")
        ' Every edit box still visible in the grid must show the text of the cell now beneath it,
        ' not text from before the file was opened.
        For Each box As TextBox In Rcvr.grdLog.Controls.OfType(Of TextBox)().Where(Function(b) b.Visible)
            Dim under As DataGrid.HitTestInfo = Rcvr.grdLog.HitTest(box.Left + 2, box.Top + 2)
            CheckEqual(Rcvr.grdLog(under.Row, under.Column), box.Text, "a tapped cell after Open Log")
        Next
    End Sub

    Private Sub LogAdif()
        StartProgram()
        Rcvr.tabCtrl.SelectedTab = Rcvr.tabLog
        Dim formats() As MenuItem = {Rcvr.mnuMMDDYYYY, Rcvr.mnuDDMMYYYY, Rcvr.mnuYYYYMMDD, Rcvr.mnuYYYYDDMM}
        ' Each string gives 7 March 2005 14:05:09 in the order of one format. "3/7/2005 2:05:09
        ' PM" is month 3, day 7 with a 12-hour time, and "2005/07/03" is year, day 07, month 03.
        Dim typed() As String = {"3/7/2005 2:05:09 PM", "07/03/2005 14:05:09", "2005/3/7 14:05:09", "2005/07/03 14:05:09"}
        Dim shown() As String = {"03/07/2005 14:05:09", "07/03/2005 14:05:09", "2005/03/07 14:05:09", "2005/07/03 14:05:09"}
        For i As Integer = 0 To 3
            formats(i).PerformClick()
            Rcvr.grdLog.CurrentRowIndex = 0
            Rcvr.mnuLogEdit.PerformClick()
            Rcvr.txtLogEditDate.Text = typed(i)
            Rcvr.txtLogEditCall.Text = "G4ABC"
            Rcvr.btnLogEditOK.PerformClick()
            Dim adi As String = TempFile("date" & i & ".adi")
            FileMenu(Rcvr.mnuSaveLog, adi)
            ' Every format saves the same ADIF date and time, 20050307 and 140509, followed
            ' directly by the call.
            Check(File.ReadAllText(adi).Contains("<QSO_DATE:8>20050307<TIME_ON:6>140509<CALL:5>G4ABC"), formats(i).Text & " saved " & File.ReadAllText(adi))
            FileMenu(Rcvr.mnuOpenLog, adi)
            ' The log read back has one row. Its date is shown with two-digit fields in the chosen
            ' format's order.
            CheckEqual(shown(i), Column("logList", 0), formats(i).Text & " read back")
        Next
        Rcvr.mnuLogEdit.PerformClick()
        ' This text fits none of the chosen format's orders. The save stops at the "Unknown Date
        ' Format" notice and the log stays marked modified.
        Rcvr.txtLogEditDate.Text = "20050307 14:05:09"
        Rcvr.btnLogEditOK.PerformClick()
        FileMenu(Rcvr.mnuSaveLog, TempFile("nodate.adi"))
        Check(SawDialog("Unknown Date Format") And Rcvr.lblLogModified.Visible, "a save cut short by a date is not marked saved")

        Dim empty As String = TempFile("empty.adi")
        File.WriteAllText(empty, "header only")
        ' The log is still modified, so the first question comes before any file dialog. Cancel
        ' there ends Open Log, and No on the next try lets the file dialog take the path.
        Answers.Enqueue("Cancel")
        Rcvr.mnuOpenLog.PerformClick()
        Answers.Enqueue("No")
        FileMenu(Rcvr.mnuOpenLog, empty)
        Pump(300)
        CheckEqual(0, Rows("logList").Count, "entries of a log with none")
        ' The opened name is kept even for a file with no records, so Save Log starts from it.
        CheckEqual(empty, GetField("stLogFileName"), "the name that Save Log starts from")
        ' There is no header and no <eoh>. The records start on the first line, one per line.
        File.WriteAllText(empty, "<CALL:4>K5EE<EOR>" & vbCrLf & "<CALL:4>K6FF<EOR>")
        FileMenu(Rcvr.mnuOpenLog, empty)
        CheckEqual("K5EE,K6FF", Column("logList", 1), "a log with no header, records from its first line")
        Dim other As String = TempFile("other.adi")
        ' The tags are lowercase and come after a header line with text. Fields the log has no
        ' column for become user tags, named in upper case in the order first met: GRIDSQUARE,
        ' IOTA, SIG, A. B would be a fifth and has no tag box. Several records share the last
        ' line.
        File.WriteAllText(other, "another logger" & vbCrLf & "<adif_ver:5>3.1.0 <eoh>" & vbCrLf & "<call:4>K1AA<gridsquare:4>FN31<qsl_rcvd:1>Y<iota:6>NA-001<eor>" & vbCrLf &
                          "<CALL:4>K2BB<IOTA:6>NA-002<SIG:3>WWF<A:1>1<B:1>2<EOR><CALL:4>K3CC<EOR><CALL:4>K4DD<EOR>")
        FileMenu(Rcvr.mnuOpenLog, other)
        CheckEqual("GRIDSQUARE,IOTA,SIG,A", String.Join(",", Rcvr.txtLogEditTag1.Text, Rcvr.txtLogEditTag2.Text, Rcvr.txtLogEditTag3.Text, Rcvr.txtLogEditTag4.Text), "user tags")
        Dim first() As String = Rows("logList")(0).Split("|"c)
        ' Column 11 reads "Yes" from qsl_rcvd Y. Columns 17 and 18 hold the first two user tags.
        CheckEqual("K1AA|Yes|FN31|NA-001", String.Join("|", first(1), first(11), first(17), first(18)), "first entry")
        ' The second row's columns 18 to 20 are IOTA, SIG and A. Rows end at column 20.
        CheckEqual("NA-002|WWF|1", String.Join("|", Rows("logList")(1).Split("|"c).Skip(18)), "second entry's user tags")
        ' K4DD is the fourth record, so it is left out with the limit notice.
        CheckEqual("K1AA,K2BB,K3CC", Column("logList", 1), "entries read in the demo")
        Check(SawDialog("limited to 3 entries in the log"), "no demo notice for the 4th entry")
    End Sub

    Private Sub SettingsJob()
        StartProgram()
        Rcvr.mnuYYYYDDMM.PerformClick()
        Rcvr.mnuDecimalComma.PerformClick()
        CheckEqual("Decimal = ,", Rcvr.mnuDecimalEquals.Text, "the decimal choice")
        Rcvr.mnuAbout.PerformClick()
        Pump(50)
        Check(SawDialog("CTR-Rcvr " & Rcvr.stVersion), "About")
        Rcvr.btnLock.PerformClick()
        ' Lock disables the frequency box, the log tab and the on-line box, and relabels the
        ' button to Unlock.
        Check(Rcvr.btnLock.Text = "Unlock" And Not Rcvr.txtFreq.Enabled And Not Rcvr.tabLog.Enabled And Not Rcvr.chkOnLine.Enabled, "Lock")
        Rcvr.btnLock.PerformClick()
        Check(Rcvr.btnLock.Text = "Lock" And Rcvr.txtFreq.Enabled And Rcvr.tabLog.Enabled And Rcvr.chkOnLine.Enabled, "Unlock")
        Check(Not Rcvr.cboMode.Enabled, "mode list without Use Mode")
        Rcvr.chkUseCBOMode.Checked = True
        Check(Rcvr.cboMode.Enabled, "Use Mode")
        Rcvr.mnuScanSpeed.PerformClick()
        KeyPad("700")
        Rcvr.mnuScanPause.PerformClick()
        KeyPad("2500")
        Rcvr.mnuSMtrSet.PerformClick()
        KeyPad("9")
        Rcvr.mnuPollSpeed.PerformClick()
        KeyPad("400")
        ' A poll speed of 400 gives a timer interval of 200.
        CheckEqual(200, Rcvr.tmrPoll.Interval, "poll timer")
        ' The address menu is offered once Icom is picked as the radio; it takes 1 to FF in hex.
        Rcvr.cboRadio.SelectedIndex = Rcvr.inKen
        Rcvr.cboRadio.SelectedIndex = Rcvr.inIcom
        Check(Rcvr.mnuIcomAdrs.Enabled, "Icom Adrs is not offered")
        ' "zz" is not hex and "100" is 256, above FF, so both are refused. "1f" is taken and shown
        ' as "1F", which is 31.
        For Each value As String In {"zz", "100", "1f"}
            Answers.Enqueue(value)
            Rcvr.mnuIcomAdrs.PerformClick()
        Next
        CheckEqual(2, Seen.FindAll(Function(d) d.Contains("must be in HEX between 1 and FF")).Count, "Icom addresses refused")
        Rcvr.mnuCom3.PerformClick()
        Rcvr.mnu9600.PerformClick()
        ' This is a function, so the texts are read when it is called. After the restart they come
        ' from the new form.
        Dim menus As Func(Of String) = Function() String.Join("|", Rcvr.mnuScanSpeed.Text, Rcvr.mnuScanPause.Text, Rcvr.mnuSMtrSet.Text,
                                                               Rcvr.mnuPollSpeed.Text, Rcvr.mnuIcomAdrs.Text, Rcvr.mnuComPort.Text)
        Const shown As String = "Scan Speed=700 mS|Scan Pause=2500 mS|S-Mtr>=9|Poll Speed=400 mS|Icom Adrs=1F|Com Properties (COM3)"
        CheckEqual(shown, menus(), "the menus")

        StopProgram()
        ' newInstall:=False restarts with the settings kept by the first run.
        StartProgram("<Cancel>", newInstall:=False)
        CheckEqual(shown, menus(), "the menus after a restart")
        ' The baud rate has no menu text, so it is checked on the port itself.
        CheckEqual(9600, Rcvr.SerialPort.BaudRate, "baud after a restart")
        CheckEqual(&H1F, CInt(Rcvr.inIcomAdrs), "Icom address after a restart")
        Check(Rcvr.mnuYYYYDDMM.Checked And Not Rcvr.mnuMMDDYYYY.Checked, "date format after a restart")
        Check(Rcvr.mnuDecimalComma.Checked And Rcvr.mnuDecimalEquals.Text = "Decimal = ,", "decimal after a restart")
        Check(Rcvr.chkUseCBOMode.Checked And Rcvr.cboMode.Enabled, "Use Mode after a restart")
    End Sub

    Private Sub SettingsRanges()
        StartProgram()
        ' For each setting, one value just outside each end is tried: 99 and 32001 for the three
        ' timings, and 0 and 256 for the S-meter. Each entry also holds the text its refusal must
        ' contain.
        For Each entry As Object() In {New Object() {Rcvr.mnuScanSpeed, "99", "32001", "Invalid Scan Speed"}, New Object() {Rcvr.mnuScanPause, "99", "32001", "Scan Pause:"},
                                      New Object() {Rcvr.mnuSMtrSet, "0", "256", "Invalid S-Meter"}, New Object() {Rcvr.mnuPollSpeed, "99", "32001", "Invalid Poll Speed"}}
            Dim menu As MenuItem = CType(entry(0), MenuItem)
            Dim before As String = menu.Text
            For Each value As String In {CStr(entry(1)), CStr(entry(2))}
                ' Seen is emptied before each try, so only the dialogs of this value remain in it.
                Seen.Clear()
                menu.PerformClick()
                KeyPad(value)
                Check(SawDialog(CStr(entry(3))), before & ": no refusal of " & value)
                ' A refused value must leave the menu text, and so the setting, unchanged.
                CheckEqual(before, menu.Text, "the setting after " & value)
            Next
        Next
        Seen.Clear()
        Rcvr.mnuScanSpeed.PerformClick()
        KeyPad("")
        Check(SawDialog("Invalid Scan Speed"), "an empty entry was not refused")
        ' An empty entry is refused too, and the scan speed stays at its starting 500.
        CheckEqual(500, Rcvr.inScanSpeed, "scan speed kept")
    End Sub

    Private Sub History()
        Dim port As Integer = FreePort()
        Dim radio As New StandIn("PCR1000", CStr(port))
        Try
            StartProgram()
            GoOnLine(radio, port)
            ' A frequency kept this long (5 s in the program) enters the history.
            Rcvr.inMaxHistoryTimer = 300
            For Each f As String In {"5", "7.1"}
                Tap(Rcvr.txtFreq)
                KeyPad(f)
                ' Each value must become the first history item, starting with the shown
                ' frequency, within 3000.
                Check(WaitFor(Function() Rcvr.cboHistory.Items.Count > 0 AndAlso CStr(Rcvr.cboHistory.Items(0)).StartsWith(Rcvr.txtFreq.Text), 3000), f & " did not enter the history")
            Next
            ' Each item holds a 12-character frequency followed by the mode. The items read "
            ' 7.100.000 CW" and then "   5.000.000 AM", newest first.
            CheckEqual("   7.100.000 CW|   5.000.000 AM", String.Join("|", Rcvr.cboHistory.Items.Cast(Of String)().Select(Function(s) s.Substring(0, 12) & " " & Trim(s.Substring(12)))), "the history, newest first")
            ' A pick in another mode than the tuned one.
            radio.Clear()
            Rcvr.cboHistory.SelectedIndex = 1
            Check(radio.Printed("RX K00005000000"), "the pick did not tune the radio: " & String.Join("|", radio.Lines()))
            Check(WaitFor(Function() Rcvr.txtFreq.Text = "   5.000.000"), "the pick is not shown: " & Rcvr.txtFreq.Text)

            StopProgram()
            StartProgram("<Cancel>", newInstall:=False)
            ' Both history items survive the restart.
            CheckEqual(2, Rcvr.cboHistory.Items.Count, "history after a restart")
            ' On-line again on a frequency kept past the history time, cleared, it stays cleared.
            Rcvr.inMaxHistoryTimer = 300
            ' The output is cleared again, so the on-line line checked next comes from this run.
            radio.Clear()
            Rcvr.chkOnLine.Checked = True
            Check(radio.Printed("RX J4700", 15000), "not on-line again")
            ' 1000 is past the 300 history time, so the current frequency may enter the history
            ' before it is cleared.
            Pump(1000)
            Rcvr.mnuClearHistory.PerformClick()
            ' A further 600 passes the history time again. The history must stay empty and the
            ' list must be hidden.
            Pump(600)
            Check(Rcvr.cboHistory.Items.Count = 0 And Not Rcvr.cboHistory.Visible, "Clear History: " & String.Join("|", Rcvr.cboHistory.Items.Cast(Of String)()))
            Rcvr.cboScanType.SelectedIndex = Rcvr.inScanHistory
            ' Stepping forward through an empty history sets the bar back to 0.
            Rcvr.vscMem.Value = 1
            CheckEqual(0, Rcvr.vscMem.Value, "a step forward through the empty history")
        Finally
            StopProgram()
            radio.Stop()
        End Try
    End Sub

    ''' <summary>Leaves through the Exit menu and the window's close box with a Cancel, then as StopProgram does.</summary>
    Private Sub ExitPrompts()
        StartProgram()
        Rcvr.tabCtrl.SelectedTab = Rcvr.tabList
        ' Toggling the first entry marks the list modified, and the new W1AW entry marks the log
        ' modified, so Exit has two things to ask about.
        Rcvr.mnuListToggleSel.PerformClick()
        Rcvr.tabCtrl.SelectedTab = Rcvr.tabLog
        Rcvr.mnuLogAdd.PerformClick()
        Rcvr.txtLogEditCall.Text = "W1AW"
        Rcvr.btnLogEditOK.PerformClick()

        ' Cancel at the list question stops Exit. The form stays, still marked modified, with the
        ' "* " mark kept.
        Answers.Enqueue("Cancel")
        Rcvr.mnuCtrlExit.PerformClick()
        Pump(50)
        Check(SawDialog("Save List File"), "no prompt to save the list")
        Check(Not Rcvr.IsDisposed AndAlso Rcvr.boListModified, "Cancel at the list prompt")
        CheckEqual("* WWV-5", Column("freqList", 1), "the list edit after Cancel")

        ' Close asks about the list first (No) and then the log (Cancel). The Cancel keeps the
        ' window open with its W1AW entry.
        Answers.Enqueue("No")
        Answers.Enqueue("Cancel")
        Rcvr.Close()
        Pump(50)
        Check(SawDialog("Save Log File"), "no prompt to save the log")
        Check(Not Rcvr.IsDisposed AndAlso Rcvr.Visible, "Cancel at the log prompt")
        CheckEqual(",W1AW", Column("logList", 1), "the log edit after Cancel")

        ' These two No answers let StopProgram pass both questions and dispose the form.
        Answers.Enqueue("No")
        Answers.Enqueue("No")
        StopProgram()
        Check(Rcvr.IsDisposed, "No at both prompts")
    End Sub

End Module
