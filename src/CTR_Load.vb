' Sets up the main form when it loads: it finds the program folder, builds two DataTables (a
' memory list and a log) with matching DataGrid table styles and one starter row each, configures
' the SerialNET serial port but leaves it disabled, and gives the buttons, sliders, menus and
' panels their starting colours, positions, ranges and visibility. Fixed defaults are set first
' and OpenIniFile is called after them, so the settings it loads can replace those defaults. A
' registration loop then asks for a user name and key and passes the key to ChkLicense; a failed
' or skipped key leads to the demo branch, which counts sessions and calls SaveIniFile.
' SetBandRange and SetVFOModeArray run last, once settings and registration are settled.
Imports SerialNET

Partial Public Class CTR
    Inherits System.Windows.Forms.Form

#Region " Variables "

#End Region

#Region " Windows/GUI Events "
    ''' <summary>
    ''' Runs once, when the form first loads. Everything that later handlers read, such as the
    ''' grids, the beacon and button-bar lists, the timers and the menu texts, gets its first value
    ''' here.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim strPath As String
        ' The SerialNET License object gets its key before the SerialPort component is configured
        ' further down.
        Dim testLic As New License()
        Dim lMNum As New DataGridTextBoxColumn
        Dim lName As New DataGridTextBoxColumn
        Dim lRxFreq As New DataGridTextBoxColumn
        Dim lRxMode As New DataGridTextBoxColumn
        Dim lTxShift As New DataGridTextBoxColumn
        Dim lOffset As New DataGridTextBoxColumn
        Dim lTnType As New DataGridTextBoxColumn
        Dim lTnCode As New DataGridTextBoxColumn
        Dim lFltr As New DataGridTextBoxColumn
        Dim lNotes As New DataGridTextBoxColumn
        Dim i As Integer
        ' The window title is the program name followed by the version string held in stVersion.
        Me.Text = "CTR-Rcvr " & stVersion
        testLic.LicenseKey = "YOUR-SERIALNET-LICENSE-KEY"

        ' CodeBase gives the running program's location as a URL, and its local path is the file
        ' path. For example, "\Program Files\CTR\CTR.exe" gives stRootPath "\Program Files\CTR\",
        ' with the trailing backslash ready for file names to be appended.
        strPath = New Uri(System.Reflection.Assembly.GetExecutingAssembly.GetName.CodeBase()).LocalPath
        stRootPath = System.IO.Path.GetDirectoryName(strPath) & "\"

        '-Setup GridList TableStyle
        With grdListStyle
            ' Each column style binds to a DataTable column only when its MappingName equals that
            ' column's name exactly. HeaderText is only the caption. The order of the
            ' GridColumnStyles.Add calls sets the order in which the columns are shown.
            With lMNum
                .HeaderText = "M#"
                .MappingName = "M#"
                .Width = 25
            End With
            .GridColumnStyles.Add(lMNum)
            With lName
                .HeaderText = "Name"
                .MappingName = "Name"
                .NullText = ""
                .Width = 90
            End With
            .GridColumnStyles.Add(lName)
            With lRxFreq
                .HeaderText = "RxFreq"
                .MappingName = "RxFreq"
                .NullText = ""
                .Width = 70
            End With
            .GridColumnStyles.Add(lRxFreq)
            With lRxMode
                .HeaderText = "RxMode"
                .MappingName = "RxMode"
                .NullText = ""
                .Width = 50
            End With
            .GridColumnStyles.Add(lRxMode)
            With lTxShift
                .HeaderText = "TxShift"
                .MappingName = "TxShift"
                .NullText = ""
                .Width = 50
            End With
            .GridColumnStyles.Add(lTxShift)
            With lOffset
                .HeaderText = "Offset"
                .MappingName = "Offset"
                .NullText = ""
                .Width = 50
            End With
            .GridColumnStyles.Add(lOffset)
            With lTnType
                .HeaderText = "TnType"
                .MappingName = "TnType"
                .NullText = ""
                .Width = 55
            End With
            .GridColumnStyles.Add(lTnType)
            With lTnCode
                .HeaderText = "TnCode"
                .MappingName = "TnCode"
                .NullText = ""
                .Width = 45
            End With
            .GridColumnStyles.Add(lTnCode)
            With lFltr
                .HeaderText = "Fltr"
                .MappingName = "Fltr"
                .NullText = ""
                .Width = 31
            End With
            .GridColumnStyles.Add(lFltr)
            With lNotes
                .HeaderText = "Notes"
                .MappingName = "Notes"
                .NullText = ""
                .Width = 200
            End With
            .GridColumnStyles.Add(lNotes)
        End With
        ' These column names must match the MappingName strings above character for character, or
        ' the styled grid cannot show the column. The single NewRow is added so that row 0 exists
        ' before the grid writes into it.
        With freqList
            .Columns.Add("M#")
            .Columns.Add("Name")
            .Columns.Add("RxFreq")
            .Columns.Add("RxMode")
            .Columns.Add("TxShift")
            .Columns.Add("Offset")
            .Columns.Add("TnType")
            .Columns.Add("TnCode")
            .Columns.Add("Fltr")
            .Columns.Add("Notes")
            newRow = freqList.NewRow
            .Rows.Add(newRow)
        End With
        With grdList
            ' The grid stays hidden while its style, source and first row are set, and is shown
            ' once they are.
            .Visible = False
            ' Clearing first leaves grdListStyle as the only style, so loading the form again
            ' cannot stack a second style on the grid.
            .TableStyles.Clear()
            .TableStyles.Add(grdListStyle)
            .DataSource = freqList
            .ColumnHeadersVisible = True
            .RowHeadersVisible = False
            ' Item(row, column) writes by column position, and the positions follow the order
            ' above. Position 8 is therefore Fltr, which gets "Freq". The frequency string is
            ' padded to 12 characters with dot-separated groups, the same layout as the beacon and
            ' button-bar lists further down.
            .Item(0, 0) = "1"
            .Item(0, 1) = "WWV-5"
            .Item(0, 2) = "   5.000.000"
            .Item(0, 3) = "AM"
            .Item(0, 4) = ""
            .Item(0, 5) = ""
            .Item(0, 6) = ""
            .Item(0, 7) = ""
            .Item(0, 8) = "Freq"
            .Item(0, 9) = ""
            .Visible = True
        End With
        '-Setup GridLog TableStyle
        Dim fName As New DataGridTextBoxColumn
        ' The Dim order here does not set the column order. The log grid shows its columns in the
        ' order the styles are added below, starting with Date-Time.
        Dim fCall As New DataGridTextBoxColumn
        Dim fFreq As New DataGridTextBoxColumn
        Dim fMode As New DataGridTextBoxColumn
        Dim fQTH As New DataGridTextBoxColumn
        Dim fRSTR As New DataGridTextBoxColumn
        Dim fPwr As New DataGridTextBoxColumn
        Dim fComments As New DataGridTextBoxColumn
        Dim fDateTime As New DataGridTextBoxColumn
        Dim fQSLR As New DataGridTextBoxColumn
        Dim fRSTS As New DataGridTextBoxColumn
        Dim fQSLS As New DataGridTextBoxColumn
        Dim fBand As New DataGridTextBoxColumn
        Dim fOper As New DataGridTextBoxColumn
        Dim fCntstID As New DataGridTextBoxColumn
        Dim fTxSSN As New DataGridTextBoxColumn
        Dim fRxSSN As New DataGridTextBoxColumn
        Dim fUser1 As New DataGridTextBoxColumn
        Dim fUser2 As New DataGridTextBoxColumn
        Dim fUser3 As New DataGridTextBoxColumn
        Dim fUser4 As New DataGridTextBoxColumn
        ' The styles are added in the same order as the logList columns at the lines that follow.
        ' Because of that, the Item indexes used on grdLog refer to the same field in both the
        ' grid and the table.
        With grdLogStyle
            With fDateTime
                .HeaderText = "Date-Time"
                .MappingName = "Date-Time"
                .Width = 112
            End With
            ' Date-Time is the one log column with no NullText set, so a null in it shows the
            ' DataGrid's default null text instead of a blank.
            .GridColumnStyles.Add(fDateTime)
            With fCall
                .HeaderText = "Call"
                .MappingName = "Call"
                .NullText = ""
                .Width = 60
            End With
            .GridColumnStyles.Add(fCall)
            With fFreq
                .HeaderText = "Freq"
                .MappingName = "Freq"
                .NullText = ""
                .Width = 72
            End With
            .GridColumnStyles.Add(fFreq)
            With fMode
                .HeaderText = "Mode"
                .MappingName = "Mode"
                .NullText = ""
                .Width = 40
            End With
            .GridColumnStyles.Add(fMode)
            With fPwr
                .HeaderText = "Pwr"
                .MappingName = "Pwr"
                .NullText = ""
                .Width = 45
            End With
            .GridColumnStyles.Add(fPwr)
            With fRSTS
                .HeaderText = "RST-S"
                .MappingName = "RST-S"
                .NullText = ""
                .Width = 50
            End With
            .GridColumnStyles.Add(fRSTS)
            With fRSTR
                .HeaderText = "RST-R"
                .MappingName = "RST-R"
                .NullText = ""
                .Width = 50
            End With
            .GridColumnStyles.Add(fRSTR)
            With fName
                .HeaderText = "Name"
                .MappingName = "Name"
                .NullText = ""
                .Width = 80
            End With
            .GridColumnStyles.Add(fName)
            With fQTH
                .HeaderText = "QTH"
                .MappingName = "QTH"
                .NullText = ""
                .Width = 200
            End With
            .GridColumnStyles.Add(fQTH)
            With fComments
                .HeaderText = "Comments"
                .MappingName = "Comments"
                .NullText = ""
                .Width = 200
            End With
            .GridColumnStyles.Add(fComments)
            With fQSLS
                .HeaderText = "QSL-S"
                .MappingName = "QSL-S"
                .NullText = ""
                .Width = 40
            End With
            .GridColumnStyles.Add(fQSLS)
            With fQSLR
                .HeaderText = "QSL-R"
                .MappingName = "QSL-R"
                .NullText = ""
                .Width = 40
            End With
            .GridColumnStyles.Add(fQSLR)
            With fBand
                .HeaderText = "Band"
                .MappingName = "Band"
                .NullText = ""
                .Width = 40
            End With
            .GridColumnStyles.Add(fBand)
            With fOper
                .HeaderText = "Oper"
                .MappingName = "Oper"
                .NullText = ""
                .Width = 60
            End With
            .GridColumnStyles.Add(fOper)
            With fCntstID
                .HeaderText = "Cntst ID"
                .MappingName = "Cntst ID"
                .NullText = ""
                .Width = 60
            End With
            .GridColumnStyles.Add(fCntstID)
            With fTxSSN
                .HeaderText = "Tx SN"
                .MappingName = "Tx SN"
                .NullText = ""
                .Width = 60
            End With
            .GridColumnStyles.Add(fTxSSN)
            With fRxSSN
                .HeaderText = "Rx SN"
                .MappingName = "Rx SN"
                .NullText = ""
                .Width = 60
            End With
            .GridColumnStyles.Add(fRxSSN)
            With fUser1
                .HeaderText = "User 1"
                .MappingName = "User 1"
                .NullText = ""
                .Width = 120
            End With
            .GridColumnStyles.Add(fUser1)
            With fUser2
                .HeaderText = "User 2"
                .MappingName = "User 2"
                .NullText = ""
                .Width = 120
            End With
            .GridColumnStyles.Add(fUser2)
            With fUser3
                .HeaderText = "User 3"
                .MappingName = "User 3"
                .NullText = ""
                .Width = 120
            End With
            .GridColumnStyles.Add(fUser3)
            With fUser4
                .HeaderText = "User 4"
                .MappingName = "User 4"
                .NullText = ""
                .Width = 120
            End With
            .GridColumnStyles.Add(fUser4)
        End With
        ' Column names include spaces and hyphens, as in "Cntst ID" and "RST-S". Any code that
        ' looks up these columns by name must use the same spelling.
        With logList
            .Columns.Add("Date-Time")
            .Columns.Add("Call")
            .Columns.Add("Freq")
            .Columns.Add("Mode")
            .Columns.Add("Pwr")
            .Columns.Add("RST-S")
            .Columns.Add("RST-R")
            .Columns.Add("Name")
            .Columns.Add("QTH")
            .Columns.Add("Comments")
            .Columns.Add("QSL-S")
            .Columns.Add("QSL-R")
            .Columns.Add("Band")
            .Columns.Add("Oper")
            .Columns.Add("Cntst ID")
            .Columns.Add("Tx SN")
            .Columns.Add("Rx SN")
            .Columns.Add("User 1")
            .Columns.Add("User 2")
            .Columns.Add("User 3")
            .Columns.Add("User 4")
            newRow = logList.NewRow
            .Rows.Add(newRow)
        End With
        With grdLog
            ' Like grdList, the log grid is hidden while its style, source and starter row are
            ' set, and is shown again at the end of this block.
            .Visible = False
            .TableStyles.Clear()
            .TableStyles.Add(grdLogStyle)
            .DataSource = logList
            .ColumnHeadersVisible = True
            .RowHeadersVisible = False
            .Item(0, 0) = ""
            .Item(0, 1) = ""
            .Item(0, 2) = ""
            .Item(0, 3) = ""
            .Item(0, 4) = ""
            .Item(0, 5) = ""
            .Item(0, 6) = ""
            .Item(0, 7) = ""
            .Item(0, 8) = ""
            .Item(0, 9) = ""
            ' Positions 10 and 11 are QSL-S and QSL-R, so the starter log row begins with both set
            ' to "No". Every other field starts empty.
            .Item(0, 10) = "No"
            .Item(0, 11) = "No"
            .Item(0, 12) = ""
            .Item(0, 13) = ""
            .Item(0, 14) = ""
            .Item(0, 15) = ""
            .Item(0, 16) = ""
            .Item(0, 17) = ""
            .Item(0, 18) = ""
            .Item(0, 19) = ""
            .Item(0, 20) = ""
            .Visible = True
        End With

        ' The port defaults to COM1 at 38400 baud, 8 data bits, no parity, two stop bits, no
        ' handshaking, with DTR and RTS raised. It is left disabled here, so nothing is sent or
        ' received during load.
        With SerialPort
            .ComPort = 1
            .BaudRate = 38400
            .ByteSize = 8
            .Parity = Parity.None
            .StopBits = StopBits.Two
            .BufferSize = 0
            .Enabled = False
            .DTR = True
            .RTS = True
            .Handshake = Handshake.None
            .StartTrigger = ""
            .EndTrigger = ""
        End With
        '-Setup Menus 
        With mnuScanOptions
            .Text = "     Scan-Options"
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
        ' Exactly one date-format item and one decimal-separator item start checked:
        ' month-day-year and the period. These act as the defaults until the ini file is read.
        mnuMMDDYYYY.Checked = True
        mnuDDMMYYYY.Checked = False
        mnuYYYYMMDD.Checked = False
        mnuYYYYDDMM.Checked = False
        mnuDecimalPeriod.Checked = True
        mnuDecimalComma.Checked = False
        mnuTrackSelected.Checked = True
        mnuDXClstrAddWhiteSpace.Checked = True
        ' btnVFO's LemonChiffon colour is copied to txtFreqScroll and txtFreqInput below. Changing
        ' the colour here therefore changes all three.
        With btnVFO
            .Text = "VFO-A"
            .BackColor = Color.LemonChiffon
            .Visible = False
        End With
        With btnAB
            .Text = "B=A"
            .BackColor = Color.PaleTurquoise
            .Visible = False
        End With
        With txtFreqScroll
            .BackColor = btnVFO.BackColor
            ' txtFreqScroll is placed exactly over txtFreq and hidden. It shares that spot instead
            ' of having a layout position of its own.
            .Left = txtFreq.Left
            .Top = txtFreq.Top
            .Visible = False
        End With
        txtFreqInput.BackColor = btnVFO.BackColor
        With btnCtrlSave
            .BackColor = Color.DeepSkyBlue
            .ForeColor = Color.Black
            .Visible = False
        End With
        With btnCtrlEdit
            .BackColor = Color.Blue
            .ForeColor = Color.White
            .Visible = False
            ' btnCtrlEdit takes btnCtrlSave's position, so the two hidden buttons occupy the same
            ' spot on the form.
            .Left = btnCtrlSave.Left
            .Top = btnCtrlSave.Top
        End With
        With btnCtrlScan
            .BackColor = Color.LightGreen
            .ForeColor = Color.Black
        End With
        With btnPlayWav
            .BackColor = Color.Yellow
            .ForeColor = Color.Black
        End With
        With btnCtrlLog
            .BackColor = Color.SpringGreen
            .ForeColor = Color.Black
            .Visible = False
        End With
        With btnLogEditUpdate
            .BackColor = Color.Yellow
        End With
        With btnLogCallLookup
            .BackColor = Color.Yellow
        End With
        With btnLock
            .Text = "Lock"
            .BackColor = Color.LightGreen
            .ForeColor = Color.Black
        End With
        With btnLogEditNow
            .BackColor = Color.Yellow
        End With
        With btnDXClstrConn
            .BackColor = Color.LightGreen
            .ForeColor = Color.Black
            .Text = "Connect"
            ' The DX cluster Connect, Tx and call-lookup buttons start disabled. Other code has to
            ' enable them before they respond.
            .Enabled = False
        End With
        With btnDXClstrTx
            .BackColor = Color.Red
            .ForeColor = Color.White
            .Enabled = False
        End With
        With btnDXClstrClr
            .BackColor = Color.Linen
        End With
        With btnDXLookupCall
            .BackColor = Color.LightGreen
            .ForeColor = Color.Black
            .Enabled = False
        End With
        With btnDXFilter
            .BackColor = Color.LightBlue
        End With
        chkBandSpread.BackColor = Color.LightGray
        With lblCenter
            .Visible = False
            .Text = ""
        End With
        With cboFilter
            .SelectedIndex = 0
            ' cboFilter is lined up vertically with btnPlayWav. Setting SelectedIndex to 0 needs
            ' the combo to already hold at least one item.
            .Top = btnPlayWav.Top
        End With
        With pnlPCRSettings
            ' pnlPCRSettings is hidden at cboToneType's position, so the two overlap. cboToneType
            ' is itself hidden further down.
            .Left = cboToneType.Left
            .Top = cboToneType.Top
            .Visible = False
        End With
        '-Setup sliders
        With tbrVolume
            ' Maximum is raised to 255 before Value is set. A TrackBar rejects a value outside its
            ' current range, and its default maximum is below the values used here, such as 60 and
            ' 128.
            .Maximum = 255
            .Minimum = 0
            .LargeChange = 4
            .SmallChange = 1
            .Value = 60
            .Text = Convert.ToString(tbrVolume.Value)
        End With
        With prgVolume
            ' For the same reason, each progress bar copies its slider's Maximum before taking its
            ' Value. Otherwise a slider value of 128 would exceed a ProgressBar's default maximum
            ' of 100.
            .Maximum = tbrVolume.Maximum
            .Value = tbrVolume.Value
        End With
        With tbrSquelch
            .Maximum = 255
            .Minimum = 0
            .LargeChange = 1
            .SmallChange = 1
            .Value = 30
            .Text = Convert.ToString(tbrSquelch.Value)
        End With
        With prgSquelch
            .Maximum = tbrSquelch.Maximum
            .Value = tbrSquelch.Value
        End With
        With tbrIFShift
            .Maximum = 255
            .Minimum = 0
            .LargeChange = 1
            .SmallChange = 1
            .Value = 128
            .Text = Convert.ToString(tbrIFShift.Value)
        End With
        With prgIFShift
            .Maximum = tbrIFShift.Maximum
            .Value = tbrIFShift.Value
        End With
        With tbrDSP
            .Maximum = 255
            .Minimum = 0
            .LargeChange = 1
            .SmallChange = 1
            .Value = 0
            .Text = Convert.ToString(tbrDSP.Value)
        End With
        With prgDSP
            .Maximum = tbrDSP.Maximum
            .Value = tbrDSP.Value
        End With
        chkDSPOn.Checked = False
        chkAGC.Checked = True
        chkNB.Checked = False
        chkATT.Checked = False
        chkAFC.Checked = False
        With arPCRScope
            ' Filling the scope list with 256 zeros means indexes 0 to 255 exist before any scope
            ' data arrives.
            For i = 0 To 255
                .Add(0)
            Next
        End With
        inPCRScopeSamples = 7
        With vscScopeSens
            ' The scope sensitivity scrollbar runs from 0 to 8 and starts at its top value, 8.
            .Maximum = 8
            .Minimum = 0
            .Value = 8
        End With
        With btnScopeHold
            .Text = "-"
            .BackColor = Color.LightGreen
        End With
        txtBlueName.Enabled = False
        cboBlueBaud.Enabled = False
        cboBlueTxPwr.Enabled = False
        cboBluePower.Enabled = False
        btnBlueSave.Enabled = False
        tabCtrl.BackColor = Color.Linen
        ' Each tab copies the colour down the chain from tabCtrl, so changing tabCtrl's colour
        ' recolours all of them.
        tabControl.BackColor = tabCtrl.BackColor
        tabLev.BackColor = tabControl.BackColor
        tabList.BackColor = tabControl.BackColor
        tabLog.BackColor = tabControl.BackColor
        tabDX.BackColor = tabControl.BackColor
        ' All five editing, keypad, scan-range and Bluetooth panels start hidden. The Bluetooth
        ' fields above are also disabled until something else turns them on.
        pnlKeyPad.Visible = False
        pnlEditList.Visible = False
        pnlEditLog.Visible = False
        pnlScanRange.Visible = False
        pnlBluetooth.Visible = False

        lblKeyPad.BackColor = Color.Blue
        lblKeyPad.ForeColor = Color.White
        lblSMtr.Text = ""
        lblMem.Text = ""
        inScanSpeed = 500
        inIcomAdrs = 4
        ' The menu text is written to match inIcomAdrs as two digits: 4 gives "Icom Adrs=04". If
        ' one of the two changes, the other must be changed with it.
        mnuIcomAdrs.Text = "Icom Adrs=04"
        stHostAdrs = "127.0.0.1"
        stHostPort = "50000"
        boComMode = False
        ' Menu captions are built from the variables just set: 500 gives "Scan Speed=500 mS", 5000
        ' gives "Scan Pause=5000 mS", and 6 gives "S-Mtr>=6".
        mnuScanSpeed.Text = "Scan Speed=" & CStr(inScanSpeed) & " mS"
        inScanPause = 5000
        mnuScanPause.Text = "Scan Pause=" & CStr(inScanPause) & " mS"
        inSMtrThreshold = 6
        mnuSMtrSet.Text = "S-Mtr>=" & CStr(inSMtrThreshold)
        inPollSpeed = 350
        ' The backslash is integer division, so a poll speed of 350 gives a timer interval of 175
        ' ms. The timeout timer then copies that same 175 ms.
        tmrPoll.Interval = inPollSpeed \ 2
        tmrTimeout.Interval = tmrPoll.Interval
        txtUser.Text = "Demo"
        txtScanStart.Text = "88.000.000"
        txtScanEnd.Text = "108.000.000"
        ' The radio and scan-type selections come from inIcom and inScanBand rather than literal
        ' indexes. Each combo must hold enough items for those values.
        cboRadio.SelectedIndex = inIcom
        mnuIcomAdrs.Enabled = False
        cboScanType.SelectedIndex = inScanBand
        cboBand.SelectedIndex = 0
        cboSliderRes.SelectedIndex = 2
        cboToneType.SelectedIndex = 0
        With hscCoarse
            ' The coarse scrollbar starts at its minimum, 0.
            .Maximum = 14899990
            .Minimum = 0
            .Value = 0
        End With
        With vscBand
            ' This scrollbar and the digit scrollbars after it each have the range -1 to 1 and
            ' rest at 0. A click moves the value above or below 0, and the sign of that change
            ' gives the step direction.
            .Maximum = 1
            .Minimum = -1
            .Value = 0
        End With
        With vsc1m
            .Maximum = 1
            .Minimum = -1
            .Value = 0
        End With
        With vsc100k
            .Maximum = 1
            .Minimum = -1
            .Value = 0
        End With
        With vsc10k
            .Maximum = 1
            .Minimum = -1
            .Value = 0
        End With
        With vsc1000
            .Maximum = 1
            .Minimum = -1
            .Value = 0
        End With
        With vsc100
            .Maximum = 1
            .Minimum = -1
            .Value = 0
        End With
        With vsc10
            .Maximum = 1
            .Minimum = -1
            .Value = 0
        End With
        With vscMem
            .Maximum = 1
            .Minimum = -1
            .Value = 0
        End With
        cboToneType.Visible = False
        cboTone.Visible = False
        cboDCS.Visible = False
        ' cboDCS is moved onto cboTone's position, so the two hidden tone selectors share one
        ' spot.
        cboDCS.Left = cboTone.Left
        cboDCS.Top = cboTone.Top
        With beaconCall
            ' beaconCall and beaconLoc each hold 18 entries and are paired by index. For example,
            ' entry 0 is "4U1UN" with "U Nations" and entry 17 is "YV4B" with "Venezuela". Adding
            ' to one list without the other breaks the pairing.
            .Add("4U1UN")
            .Add("VE8AT")
            .Add("W6WX")
            .Add("KH6WO")
            .Add("ZL6B")
            .Add("VK6RBP")
            .Add("JA2IGY")
            .Add("RR9O")
            .Add("VR2B")
            .Add("4S7B")
            .Add("ZS6DN")
            .Add("5Z4B")
            .Add("4X6TU")
            .Add("OH2B")
            .Add("CS3B")
            .Add("LU4AA")
            .Add("OA4B")
            .Add("YV4B")
        End With
        With beaconLoc
            .Add("U Nations")
            .Add("Canada")
            .Add("USA")
            .Add("Hawaii")
            .Add("N Zealand")
            .Add("Australia")
            .Add("Japan")
            .Add("Russia")
            .Add("Hong Kong")
            .Add("Sri Lanka")
            .Add("S Africa")
            .Add("Kenya")
            .Add("Israel")
            .Add("Finland")
            .Add("Madeira")
            .Add("Argentina")
            .Add("Peru")
            .Add("Venezuela")
        End With
        With beaconFreq
            ' Five beacon frequencies, written in the same padded, dot-grouped form as the grid's
            ' RxFreq values.
            .Add("  14.100.000")
            .Add("  18.110.000")
            .Add("  21.150.000")
            .Add("  24.930.000")
            .Add("  28.200.000")
        End With
        With btnBarFreq
            ' btnBarFreq, btnBarMode and btnBarTone each hold 12 entries, matched by index.
            ' Entries 0 to 5 are frequencies in AM and entries 6 to 11 are frequencies in CW. Each
            ' tone is a single space.
            .Add("   2.500.000")
            .Add("   5.000.000")
            .Add("  10.000.000")
            .Add("  15.000.000")
            .Add("  20.000.000")
            .Add("  25.000.000")
            .Add("   1.801.000")
            .Add("   3.501.000")
            .Add("   7.001.000")
            .Add("  14.001.000")
            .Add("  21.001.000")
            .Add("  28.001.000")
        End With
        With btnBarMode
            .Add("AM")
            .Add("AM")
            .Add("AM")
            .Add("AM")
            .Add("AM")
            .Add("AM")
            .Add("CW")
            .Add("CW")
            .Add("CW")
            .Add("CW")
            .Add("CW")
            .Add("CW")
        End With
        With btnBarTone
            .Add(" ")
            .Add(" ")
            .Add(" ")
            .Add(" ")
            .Add(" ")
            .Add(" ")
            .Add(" ")
            .Add(" ")
            .Add(" ")
            .Add(" ")
            .Add(" ")
            .Add(" ")
        End With
        With btnBtnBar
            .BackColor = Color.LightBlue
            .ForeColor = Color.Black
            .Visible = False
        End With

        ' regKey and inDemoCntr get starting values before OpenIniFile runs. The registration
        ' checks below read whatever values they hold after that call.
        regKey = " "
        inDemoCntr = 0
        Call OpenIniFile()
        Call SayTxt("WELCOME")
        ' The COM and baud menu checks are synced only when boComMode is False, which is set above
        ' and may then be replaced by the ini load.
        If boComMode = False Then
            Call SetMnuComCheck(SerialPort.ComPort)
            Call SetMnuBaudCheck(SerialPort.BaudRate)
        End If
        ' boLicErr starts True and is only looked at after ChkLicense has written it.
        Dim boLicErr As Boolean = True
        ' A user named Demo in any letter case, or a blank key, sends the user through the name
        ' prompt. An empty or cancelled answer jumps straight to DemoMode. Otherwise the name is
        ' stored in upper case, so "demo2" becomes "DEMO2".
        If (UCase(txtUser.Text) = "DEMO") Or (Trim(regKey) = "") Then
DoitAghain:
            inpPanel.Enabled = True
            Dim response As String = InputBox("Enter your User Name:", "User", "")
            ' Resetting regKey to a single space makes Trim(regKey) blank. This guarantees the key
            ' prompt follows every name prompt, including each retry made through DoitAghain.
            regKey = " "
            If response <> "" Then txtUser.Text = UCase(response) Else GoTo DemoMode
        End If
        If Trim(regKey) = "" Then
            inpPanel.Enabled = True
            Dim response As String = InputBox("Enter your Registration Key", "Registration", "")
            inpPanel.Enabled = False
            ' A cancelled or empty answer has length 0, so regKey stays a single space. The check
            ' below then takes the Else branch into DemoMode.
            If response.Length > 0 Then regKey = Trim(response)
        End If
        If Trim(regKey) <> "" Then
            ' ChkLicense only runs when a non-blank key was entered or loaded.
            Call ChkLicense(boLicErr)
            If boLicErr = True Then
                MsgBox("Invalid registration key for " & txtUser.Text & vbCr _
                & vbCr & "Please re-enter your user name and registation key, or press [Cancel] when asked for a registration key to run Demo mode.", MsgBoxStyle.OkOnly, "Invalid Key")
                ' This jump restarts the name-and-key prompts. The loop ends only when ChkLicense
                ' clears boLicErr, or when the user cancels a prompt and lands in DemoMode.
                GoTo DoitAghain
            End If
        Else
DemoMode:
            ' Each demo session adds 1 to the counter. A counter going from 2 to 3 shows "You have
            ' 3 demo session(s) left.", while 6 or more shows the no-sessions text.
            inDemoCntr = inDemoCntr + 1
            Dim response As String
            If inDemoCntr < 6 Then
                response = "You have " & CStr(6 - inDemoCntr) & " demo session(s) left."
            Else
                response = "You have no more demo sessions available."
            End If
            inpPanel.Enabled = False
            MsgBox("CTR-Rcvr is shareware." & vbCr _
            & response _
            & vbCr & vbCr & "Please visit www.shareware-radio.example " & vbCr & "to obtain a registration key." _
            & vbCr & vbCr & "Unregistered versions are limited to 5 sessions with 3 log and list entries and 5 minutes of connection time." _
            & vbCr & vbCr & "Thank you for trying CTR-Rcvr.", MsgBoxStyle.OkOnly, "Registration Required")
            ' On the demo path only, regKey is set back to a single space and SaveIniFile is
            ' called after the counter has been raised.
            regKey = " "
            Call SaveIniFile()
        End If

        ' chkOnLine is shown whenever the counter is below 6. On the registered path the counter
        ' is not incremented, so whatever value it already held decides the outcome.
        If inDemoCntr < 6 Then
            With chkOnLine
                .BackColor = Panel1.BackColor
                .Visible = True
                .BringToFront()
            End With
        End If

        ' These two run after the ini load and the registration choice, so they see the settings
        ' in their final state for this session.
        Call SetBandRange()
        Call SetVFOModeArray()
        ' inpPanel is disabled on every way out of the registration logic, whichever prompts were
        ' shown.
        inpPanel.Enabled = False
    End Sub

    ''' <summary>
    ''' The registration check. The key algorithm is not part of this source, so no key is
    ''' accepted and the program runs as the demo, with all its limits.
    ''' </summary>
    Private Sub ChkLicense(ByRef boLicErr As Boolean)
        ' Setting the flag to True on every call means that, in frmMain_Load, any non-blank key
        ' leads to the Invalid Key message and back to DoitAghain. Cancelling into DemoMode is the
        ' only way past the registration prompts.
        boLicErr = True
    End Sub

#End Region


End Class
