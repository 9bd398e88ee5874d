Option Strict On
Option Explicit On 

Imports SerialNET
Imports System
Imports System.Windows.Forms

Partial Public Class CTR
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Builds the 240 x 320 form. The key pad and the Bluetooth panels sit on the form so they can
    ''' show over any tab; every other panel sits in the tab page from which the code shows it.
    ''' </summary>
    Private Sub InitializeComponent()
        Dim dcsCodes() As String = {"023", "025", "026", "031", "032", "036", "043", "047", "051", "053", "054", "065", "071", "072", "073", "074", _
            "114", "115", "116", "122", "125", "131", "132", "134", "143", "145", "152", "155", "156", "162", "165", "172", "174", "205", "212", "223", _
            "225", "226", "243", "244", "245", "246", "251", "252", "255", "261", "263", "265", "266", "271", "274", "306", "311", "315", "325", "331", _
            "332", "343", "346", "351", "356", "364", "365", "371", "411", "412", "413", "423", "431", "432", "445", "446", "452", "454", "455", "462", _
            "464", "465", "466", "503", "506", "516", "523", "526", "532", "546", "565", "606", "612", "624", "627", "631", "632", "654", "662", "664", _
            "703", "712", "723", "731", "732", "734", "743", "754"}
        Dim fntBig As New Font("Tahoma", 12.0!, FontStyle.Bold)
        Dim fntBold As New Font("Tahoma", 8.0!, FontStyle.Bold)
        Dim fntSmall As New Font("Tahoma", 7.0!)
        Me.components = New System.ComponentModel.Container()
        Me.mainMnu1 = New MainMenu()
        Me.mnuFile = New MenuItem()
        Me.mnuNewList = New MenuItem()
        Me.mnuOpenList = New MenuItem()
        Me.mnuSaveList = New MenuItem()
        Me.MenuItem1 = New MenuItem()
        Me.mnuNewLog = New MenuItem()
        Me.mnuOpenLog = New MenuItem()
        Me.mnuSaveLog = New MenuItem()
        Me.MenuItem2 = New MenuItem()
        Me.mnuCom = New MenuItem()
        Me.mnuComPort = New MenuItem()
        Me.mnuCom1 = New MenuItem()
        Me.mnuCom2 = New MenuItem()
        Me.mnuCom3 = New MenuItem()
        Me.mnuCom4 = New MenuItem()
        Me.mnuCom5 = New MenuItem()
        Me.mnuCom6 = New MenuItem()
        Me.mnuCom7 = New MenuItem()
        Me.mnuCom8 = New MenuItem()
        Me.MenuItem3 = New MenuItem()
        Me.mnuHostAdrs = New MenuItem()
        Me.mnuHostPort = New MenuItem()
        Me.mnuBaud = New MenuItem()
        Me.mnu38400 = New MenuItem()
        Me.mnu19200 = New MenuItem()
        Me.mnu9600 = New MenuItem()
        Me.mnu4800 = New MenuItem()
        Me.mnu1200 = New MenuItem()
        Me.mnuIcomAdrs = New MenuItem()
        Me.mnuPollSpeed = New MenuItem()
        Me.mnuBluetooth = New MenuItem()
        Me.mnuRadioDiagnostics = New MenuItem()
        Me.mnuEnableHdwareBtns = New MenuItem()
        Me.MenuItem4 = New MenuItem()
        Me.mnuMMDDYYYY = New MenuItem()
        Me.mnuDDMMYYYY = New MenuItem()
        Me.mnuYYYYMMDD = New MenuItem()
        Me.mnuYYYYDDMM = New MenuItem()
        Me.MenuItem5 = New MenuItem()
        Me.mnuDecimalEquals = New MenuItem()
        Me.mnuDecimalPeriod = New MenuItem()
        Me.mnuDecimalComma = New MenuItem()
        Me.mnuSetTime = New MenuItem()
        Me.mnuAbout = New MenuItem()
        Me.MenuItem6 = New MenuItem()
        Me.mnuCtrlExit = New MenuItem()
        Me.mnuScanOptions = New MenuItem()
        Me.mnuScanSpeed = New MenuItem()
        Me.mnuScanPause = New MenuItem()
        Me.mnuSMtrSet = New MenuItem()
        Me.MenuItem7 = New MenuItem()
        Me.mnuUnSq = New MenuItem()
        Me.mnuUnSqPause = New MenuItem()
        Me.mnuUnSqHold = New MenuItem()
        Me.mnuUnSqStop = New MenuItem()
        Me.mnuSMtr = New MenuItem()
        Me.mnuSMtrPause = New MenuItem()
        Me.mnuSMtrHold = New MenuItem()
        Me.mnuSMtrStop = New MenuItem()
        Me.MenuItem8 = New MenuItem()
        Me.mnuSaveScanActivity = New MenuItem()
        Me.mnuAutoAnnounce = New MenuItem()
        Me.mnuClearHistory = New MenuItem()
        Me.mnuListOptions = New MenuItem()
        Me.mnuListAdd = New MenuItem()
        Me.mnuListEdit = New MenuItem()
        Me.mnuListDel = New MenuItem()
        Me.MenuItem9 = New MenuItem()
        Me.mnuListToggleSel = New MenuItem()
        Me.mnuListSelAll = New MenuItem()
        Me.mnuListUnSel = New MenuItem()
        Me.MenuItem10 = New MenuItem()
        Me.MenuItem11 = New MenuItem()
        Me.mnuListSortName = New MenuItem()
        Me.mnuListSortRxFreq = New MenuItem()
        Me.mnuListSortRxMode = New MenuItem()
        Me.MenuItem12 = New MenuItem()
        Me.mnuTrackSelected = New MenuItem()
        Me.mnuLogOptions = New MenuItem()
        Me.mnuLogAdd = New MenuItem()
        Me.mnuLogEdit = New MenuItem()
        Me.mnuLogDelete = New MenuItem()
        Me.mnuDXOptions = New MenuItem()
        Me.mnuGetPrevSpots = New MenuItem()
        Me.mnuDXClstrAddWhiteSpace = New MenuItem()
        Me.mnuDXClstrSave2Log = New MenuItem()
        Me.MenuItem13 = New MenuItem()
        Me.mnuCallsignLookup = New MenuItem()
        Me.mnuDXAutoCallLookup = New MenuItem()
        Me.mnuAnnounceCall = New MenuItem()
        Me.MenuItem14 = New MenuItem()
        Me.mnuSaveDX2Log = New MenuItem()
        Me.mnuLoadDXLog = New MenuItem()
        Me.mnuDXClstrAdrs = New ContextMenu()
        Me.mnuDXClstrAddAdrs = New MenuItem()
        Me.mnuDXClstrEditAdrs = New MenuItem()
        Me.mnuDXClstrDelAdrs = New MenuItem()
        Me.mnuTxData = New ContextMenu()
        Me.mnuDXClstrAddTxData = New MenuItem()
        Me.mnuDXClstrEditTxData = New MenuItem()
        Me.mnuDXClstrDelTxData = New MenuItem()
        Me.tmrPoll = New Timer(Me.components)
        Me.tmrTimeout = New Timer(Me.components)
        Me.tmrDelay = New Timer(Me.components)
        Me.tmrHouseKeeping = New Timer(Me.components)
        Me.tmrSocRadio = New Timer(Me.components)
        Me.tmrSocDX = New Timer(Me.components)
        Me.ImageList2 = New ImageList(Me.components)
        Me.openFileDialog = New OpenFileDialog()
        Me.saveFileDialog = New SaveFileDialog()
        Me.inpPanel = New Microsoft.WindowsCE.Forms.InputPanel()
        Me.tabCtrl = New TabControl()
        Me.tabControl = New TabPage()
        Me.tabLev = New TabPage()
        Me.tabLog = New TabPage()
        Me.tabList = New TabPage()
        Me.tabDX = New TabPage()
        Me.chkOnLine = New CheckBox()
        Me.Panel1 = New Panel()
        Me.lblName = New Label()
        Me.lblMem = New Label()
        Me.lblSMtr = New Label()
        Me.prgSMtr = New ProgressBar()
        Me.lblCenter = New Label()
        Me.txtFreq = New TextBox()
        Me.txtFreqScroll = New TextBox()
        Me.vsc1m = New VScrollBar()
        Me.vsc100k = New VScrollBar()
        Me.vsc10k = New VScrollBar()
        Me.vsc1000 = New VScrollBar()
        Me.vsc100 = New VScrollBar()
        Me.vsc10 = New VScrollBar()
        Me.cboBand = New ComboBox()
        Me.vscBand = New VScrollBar()
        Me.cboMode = New ComboBox()
        Me.chkUseCBOMode = New CheckBox()
        Me.hscCoarse = New HScrollBar()
        Me.chkBandSpread = New CheckBox()
        Me.cboSliderRes = New ComboBox()
        Me.cboHistory = New ComboBox()
        Me.cboScanType = New ComboBox()
        Me.btnCtrlScan = New Button()
        Me.vscMem = New VScrollBar()
        Me.btnPlayWav = New Button()
        Me.cboFilter = New ComboBox()
        Me.cboToneType = New ComboBox()
        Me.pnlPCRSettings = New Panel()
        Me.cboTone = New ComboBox()
        Me.cboDCS = New ComboBox()
        Me.btnVFO = New Button()
        Me.btnAB = New Button()
        Me.btnLock = New Button()
        Me.btnBtnBar = New Button()
        Me.btnCtrlSave = New Button()
        Me.btnCtrlEdit = New Button()
        Me.btnCtrlLog = New Button()
        Me.cboModel = New ComboBox()
        Me.cboRadio = New ComboBox()
        Me.lblNotes = New Label()
        Me.picBtnBar = New PictureBox()
        Me.pnlScanRange = New Panel()
        Me.Label1 = New Label()
        Me.Label2 = New Label()
        Me.txtScanStart = New TextBox()
        Me.Label3 = New Label()
        Me.txtScanEnd = New TextBox()
        Me.btnScanRangeOK = New Button()
        Me.btnScanRangeCancel = New Button()
        Me.txtScanOldStart = New TextBox()
        Me.txtScanOldEnd = New TextBox()
        Me.pnlScope = New Panel()
        Me.picScope = New PictureBox()
        Me.vscScopeSens = New VScrollBar()
        Me.btnScopeHold = New Button()
        Me.pnlLev = New Panel()
        Me.Label5 = New Label()
        Me.prgVolume = New ProgressBar()
        Me.tbrVolume = New TrackBar()
        Me.Label6 = New Label()
        Me.prgSquelch = New ProgressBar()
        Me.tbrSquelch = New TrackBar()
        Me.Label7 = New Label()
        Me.prgIFShift = New ProgressBar()
        Me.btnCenterPCRCtrls = New Button()
        Me.tbrIFShift = New TrackBar()
        Me.lblDSP = New Label()
        Me.prgDSP = New ProgressBar()
        Me.chkDSPOn = New CheckBox()
        Me.chkDSPNotch = New CheckBox()
        Me.tbrDSP = New TrackBar()
        Me.chkAGC = New CheckBox()
        Me.chkNB = New CheckBox()
        Me.chkATT = New CheckBox()
        Me.chkAFC = New CheckBox()
        Me.chkDTMF = New CheckBox()
        Me.txtDTMF = New TextBox()
        Me.lblLogName = New Label()
        Me.lblLogModified = New Label()
        Me.Label8 = New Label()
        Me.txtUser = New TextBox()
        Me.grdLog = New DataGrid()
        Me.pnlEditLog = New Panel()
        Me.tabLogEdit = New TabControl()
        Me.tabLogEditQSO = New TabPage()
        Me.tabLogEditQTH = New TabPage()
        Me.tabEditLogContest = New TabPage()
        Me.Label9 = New Label()
        Me.txtLogEditDate = New TextBox()
        Me.btnLogEditNow = New Button()
        Me.Label10 = New Label()
        Me.txtLogEditCall = New TextBox()
        Me.btnLogCallLookup = New Button()
        Me.btnLogEditUpdate = New Button()
        Me.Label11 = New Label()
        Me.txtLogEditFreq = New TextBox()
        Me.Label12 = New Label()
        Me.cboLogEditBand = New ComboBox()
        Me.Label13 = New Label()
        Me.cboLogEditMode = New ComboBox()
        Me.Label14 = New Label()
        Me.txtLogEditPwr = New TextBox()
        Me.Label15 = New Label()
        Me.TxtLogEditRSTS = New TextBox()
        Me.Label16 = New Label()
        Me.txtLogEditRSTR = New TextBox()
        Me.chkQSLS = New CheckBox()
        Me.chkQSLR = New CheckBox()
        Me.Label17 = New Label()
        Me.txtLogEditName = New TextBox()
        Me.Label18 = New Label()
        Me.txtLogEditQTH = New TextBox()
        Me.Label19 = New Label()
        Me.txtLogEditNotes = New TextBox()
        Me.Label20 = New Label()
        Me.txtLogEditOper = New TextBox()
        Me.Label21 = New Label()
        Me.txtLogEditCntstID = New TextBox()
        Me.Label22 = New Label()
        Me.txtLogEditSTX = New TextBox()
        Me.Label23 = New Label()
        Me.txtLogEditSRX = New TextBox()
        Me.Label24 = New Label()
        Me.txtLogEditTag1 = New TextBox()
        Me.txtLogEditTag2 = New TextBox()
        Me.txtLogEditTag3 = New TextBox()
        Me.txtLogEditTag4 = New TextBox()
        Me.txtLogEditResult1 = New TextBox()
        Me.txtLogEditResult2 = New TextBox()
        Me.txtLogEditResult3 = New TextBox()
        Me.txtLogEditResult4 = New TextBox()
        Me.lblLogEditEntryNum = New Label()
        Me.hscLogEditSelect = New HScrollBar()
        Me.btnLogEditOK = New Button()
        Me.btnLogEditApply = New Button()
        Me.btnLogEditCancel = New Button()
        Me.btnLogEditDelete = New Button()
        Me.txtLogEditReturn = New TextBox()
        Me.lblListName = New Label()
        Me.lblListModified = New Label()
        Me.grdList = New DataGrid()
        Me.pnlEditList = New Panel()
        Me.lblListEdit = New Label()
        Me.cboEditListHeader = New ComboBox()
        Me.chkListPriority = New CheckBox()
        Me.btnEditSend2Radio = New Button()
        Me.Label25 = New Label()
        Me.txtListName = New TextBox()
        Me.Label26 = New Label()
        Me.txtListRxFreq = New TextBox()
        Me.Label27 = New Label()
        Me.cboListRxMode = New ComboBox()
        Me.lblListFilter = New Label()
        Me.cboListFilter = New ComboBox()
        Me.lblListTnType = New Label()
        Me.cboListToneType = New ComboBox()
        Me.lblListTnCode = New Label()
        Me.cboListTone = New ComboBox()
        Me.cboListDCS = New ComboBox()
        Me.Label28 = New Label()
        Me.txtListNotes = New TextBox()
        Me.btnListEditOk = New Button()
        Me.btnListEditApply = New Button()
        Me.btnListEditCancel = New Button()
        Me.txtEditReturn = New TextBox()
        Me.cboDXClstrAdrs = New ComboBox()
        Me.btnDXClstrConn = New Button()
        Me.txtDXClstrTxData = New TextBox()
        Me.cboDXClstrTxData = New ComboBox()
        Me.btnDXClstrTx = New Button()
        Me.btnDXClstrClr = New Button()
        Me.chkDXClstrScan4DX = New CheckBox()
        Me.btnDXLookupCall = New Button()
        Me.btnDXFilter = New Button()
        Me.lstLog = New ListBox()
        Me.pnlDXFilter = New Panel()
        Me.Label29 = New Label()
        Me.chkDX160 = New CheckBox()
        Me.chkDX80 = New CheckBox()
        Me.chkDX60 = New CheckBox()
        Me.chkDX40 = New CheckBox()
        Me.chkDX30 = New CheckBox()
        Me.chkDX20 = New CheckBox()
        Me.chkDX17 = New CheckBox()
        Me.chkDX15 = New CheckBox()
        Me.chkDX12 = New CheckBox()
        Me.chkDX10 = New CheckBox()
        Me.chkDX6 = New CheckBox()
        Me.chkDX2 = New CheckBox()
        Me.chkDX220 = New CheckBox()
        Me.chkDX440 = New CheckBox()
        Me.btnDXSelectAll = New Button()
        Me.btnDXClearAll = New Button()
        Me.btnDXFilterOk = New Button()
        Me.pnlCallLookUp = New Panel()
        Me.lblCallName = New Label()
        Me.btnCallLookupExit = New Button()
        Me.pnlKeyPad = New Panel()
        Me.lblKeyPad = New Label()
        Me.txtFreqInput = New TextBox()
        Me.btn0 = New Button()
        Me.btn1 = New Button()
        Me.btn2 = New Button()
        Me.btn3 = New Button()
        Me.btn4 = New Button()
        Me.btn5 = New Button()
        Me.btn6 = New Button()
        Me.btn7 = New Button()
        Me.btn8 = New Button()
        Me.btn9 = New Button()
        Me.btnDot = New Button()
        Me.btnPlus = New Button()
        Me.btnMinus = New Button()
        Me.btnEsc = New Button()
        Me.btnClr = New Button()
        Me.btnBack = New Button()
        Me.btnOK = New Button()
        Me.txtKeyPadReturnType = New TextBox()
        Me.pnlBluetooth = New Panel()
        Me.Label30 = New Label()
        Me.Label31 = New Label()
        Me.cboBTType = New ComboBox()
        Me.Label32 = New Label()
        Me.txtBlueName = New TextBox()
        Me.Label33 = New Label()
        Me.cboBlueBaud = New ComboBox()
        Me.Label34 = New Label()
        Me.cboBlueTxPwr = New ComboBox()
        Me.Label35 = New Label()
        Me.cboBluePower = New ComboBox()
        Me.btnBlueSave = New Button()
        Me.btnBluetoothExit = New Button()
        Me.pnlBlueProgress = New Panel()
        Me.lblBlueProgress = New Label()
        Me.SuspendLayout()
        '
        'mainMnu1: File and the four option menus whose text tabCtrl_SelectedIndexChanged swaps
        '
        Me.mainMnu1.MenuItems.AddRange(New MenuItem() {Me.mnuFile, Me.mnuScanOptions, Me.mnuListOptions, Me.mnuLogOptions, Me.mnuDXOptions})
        Me.mnuFile.Text = "File"
        Me.mnuFile.MenuItems.AddRange(New MenuItem() {Me.mnuNewList, Me.mnuOpenList, Me.mnuSaveList, Me.MenuItem1, Me.mnuNewLog, Me.mnuOpenLog, Me.mnuSaveLog, _
            Me.MenuItem2, Me.mnuCom, Me.MenuItem4, Me.mnuSetTime, Me.mnuAbout, Me.MenuItem6, Me.mnuCtrlExit})
        Me.mnuNewList.Text = "New List"
        Me.mnuOpenList.Text = "Open List..."
        Me.mnuSaveList.Text = "Save List..."
        Me.MenuItem1.Text = "-"
        Me.mnuNewLog.Text = "New Log"
        Me.mnuOpenLog.Text = "Open Log..."
        Me.mnuSaveLog.Text = "Save Log..."
        Me.MenuItem2.Text = "-"
        Me.mnuCom.Text = "Radio Link"
        Me.mnuCom.MenuItems.AddRange(New MenuItem() {Me.mnuComPort, Me.mnuBaud, Me.mnuIcomAdrs, Me.mnuPollSpeed, Me.mnuBluetooth, Me.mnuRadioDiagnostics, Me.mnuEnableHdwareBtns})
        Me.mnuComPort.Text = "Com Properties (COM1)"
        Me.mnuComPort.MenuItems.AddRange(New MenuItem() {Me.mnuCom1, Me.mnuCom2, Me.mnuCom3, Me.mnuCom4, Me.mnuCom5, Me.mnuCom6, Me.mnuCom7, Me.mnuCom8, _
            Me.MenuItem3, Me.mnuHostAdrs, Me.mnuHostPort})
        Me.mnuCom1.Text = "COM1"
        Me.mnuCom2.Text = "COM2"
        Me.mnuCom3.Text = "COM3"
        Me.mnuCom4.Text = "COM4"
        Me.mnuCom5.Text = "COM5"
        Me.mnuCom6.Text = "COM6"
        Me.mnuCom7.Text = "COM7"
        Me.mnuCom8.Text = "COM8"
        Me.MenuItem3.Text = "-"
        Me.mnuHostAdrs.Text = "Host Adrs..."
        Me.mnuHostPort.Text = "Host Port..."
        Me.mnuBaud.Text = "Baud=38400"
        Me.mnuBaud.MenuItems.AddRange(New MenuItem() {Me.mnu38400, Me.mnu19200, Me.mnu9600, Me.mnu4800, Me.mnu1200})
        Me.mnu38400.Text = "38400"
        Me.mnu19200.Text = "19200"
        Me.mnu9600.Text = "9600"
        Me.mnu4800.Text = "4800"
        Me.mnu1200.Text = "1200"
        Me.mnuIcomAdrs.Text = "Icom Adrs=04"
        Me.mnuPollSpeed.Text = "Poll Speed=350 mS"
        Me.mnuBluetooth.Text = "Bluetooth..."
        Me.mnuRadioDiagnostics.Text = "Radio Diagnostics"
        Me.mnuEnableHdwareBtns.Text = "Enable Hardware Buttons"
        Me.MenuItem4.Text = "Options"
        Me.MenuItem4.MenuItems.AddRange(New MenuItem() {Me.mnuMMDDYYYY, Me.mnuDDMMYYYY, Me.mnuYYYYMMDD, Me.mnuYYYYDDMM, Me.MenuItem5, Me.mnuDecimalEquals})
        Me.mnuMMDDYYYY.Text = "MM/DD/YYYY"
        Me.mnuDDMMYYYY.Text = "DD/MM/YYYY"
        Me.mnuYYYYMMDD.Text = "YYYY/MM/DD"
        Me.mnuYYYYDDMM.Text = "YYYY/DD/MM"
        Me.MenuItem5.Text = "-"
        Me.mnuDecimalEquals.Text = "Decimal = ."
        Me.mnuDecimalEquals.MenuItems.AddRange(New MenuItem() {Me.mnuDecimalPeriod, Me.mnuDecimalComma})
        Me.mnuDecimalPeriod.Text = "Period ."
        Me.mnuDecimalComma.Text = "Comma ,"
        Me.mnuSetTime.Text = "Set UTC Time..."
        Me.mnuAbout.Text = "About..."
        Me.MenuItem6.Text = "-"
        Me.mnuCtrlExit.Text = "Exit"
        Me.mnuScanOptions.Text = "     Scan-Options"
        Me.mnuScanOptions.MenuItems.AddRange(New MenuItem() {Me.mnuScanSpeed, Me.mnuScanPause, Me.mnuSMtrSet, Me.MenuItem7, Me.mnuUnSq, Me.mnuSMtr, Me.MenuItem8, _
            Me.mnuSaveScanActivity, Me.mnuAutoAnnounce, Me.mnuClearHistory})
        Me.mnuScanSpeed.Text = "Scan Speed=500 mS"
        Me.mnuScanPause.Text = "Scan Pause=5000 mS"
        Me.mnuSMtrSet.Text = "S-Mtr>=6"
        Me.MenuItem7.Text = "-"
        Me.mnuUnSq.Text = "Ignore Unsquelch"
        Me.mnuUnSq.MenuItems.AddRange(New MenuItem() {Me.mnuUnSqPause, Me.mnuUnSqHold, Me.mnuUnSqStop})
        Me.mnuUnSqPause.Text = "Pause on Unsquelch"
        Me.mnuUnSqHold.Text = "Hold on Unsquelch"
        Me.mnuUnSqStop.Text = "Stop on Unsquelch"
        Me.mnuSMtr.Text = "Ignore S-Mtr"
        Me.mnuSMtr.MenuItems.AddRange(New MenuItem() {Me.mnuSMtrPause, Me.mnuSMtrHold, Me.mnuSMtrStop})
        Me.mnuSMtrPause.Text = "Pause on S-Mtr"
        Me.mnuSMtrHold.Text = "Hold on S-Mtr"
        Me.mnuSMtrStop.Text = "Stop on S-Mtr"
        Me.MenuItem8.Text = "-"
        Me.mnuSaveScanActivity.Text = "Save Scan Activity"
        Me.mnuAutoAnnounce.Text = "Auto Announce"
        Me.mnuClearHistory.Text = "Clear History"
        Me.mnuListOptions.Text = " "
        Me.mnuListOptions.Enabled = False
        Me.mnuListOptions.MenuItems.AddRange(New MenuItem() {Me.mnuListAdd, Me.mnuListEdit, Me.mnuListDel, Me.MenuItem9, Me.mnuListToggleSel, Me.mnuListSelAll, _
            Me.mnuListUnSel, Me.MenuItem10, Me.MenuItem11, Me.MenuItem12, Me.mnuTrackSelected})
        Me.mnuListAdd.Text = "Add"
        Me.mnuListEdit.Text = "Edit"
        Me.mnuListDel.Text = "Delete"
        Me.MenuItem9.Text = "-"
        Me.mnuListToggleSel.Text = "Toggle * Select"
        Me.mnuListSelAll.Text = "Select All"
        Me.mnuListUnSel.Text = "Unselect All"
        Me.MenuItem10.Text = "-"
        Me.MenuItem11.Text = "Sort"
        Me.MenuItem11.MenuItems.AddRange(New MenuItem() {Me.mnuListSortName, Me.mnuListSortRxFreq, Me.mnuListSortRxMode})
        Me.mnuListSortName.Text = "by Name"
        Me.mnuListSortRxFreq.Text = "by Frequency"
        Me.mnuListSortRxMode.Text = "by Mode"
        Me.MenuItem12.Text = "-"
        Me.mnuTrackSelected.Text = "Track Selected"
        Me.mnuLogOptions.Text = " "
        Me.mnuLogOptions.Enabled = False
        Me.mnuLogOptions.MenuItems.AddRange(New MenuItem() {Me.mnuLogAdd, Me.mnuLogEdit, Me.mnuLogDelete})
        Me.mnuLogAdd.Text = "Add"
        Me.mnuLogEdit.Text = "Edit"
        Me.mnuLogDelete.Text = "Delete"
        Me.mnuDXOptions.Text = " "
        Me.mnuDXOptions.Enabled = False
        Me.mnuDXOptions.MenuItems.AddRange(New MenuItem() {Me.mnuGetPrevSpots, Me.mnuDXClstrAddWhiteSpace, Me.mnuDXClstrSave2Log, Me.MenuItem13, Me.mnuCallsignLookup, _
            Me.mnuDXAutoCallLookup, Me.mnuAnnounceCall, Me.MenuItem14, Me.mnuSaveDX2Log, Me.mnuLoadDXLog})
        Me.mnuGetPrevSpots.Text = "Get Previous Spots"
        Me.mnuDXClstrAddWhiteSpace.Text = "Add White Space"
        Me.mnuDXClstrSave2Log.Text = "Save Spot to Log"
        Me.mnuDXClstrSave2Log.Enabled = False
        Me.MenuItem13.Text = "-"
        Me.mnuCallsignLookup.Text = "Callsign Lookup..."
        Me.mnuDXAutoCallLookup.Text = "DX Auto Call Lookup"
        Me.mnuDXAutoCallLookup.Enabled = False
        Me.mnuAnnounceCall.Text = "Announce Call"
        Me.MenuItem14.Text = "-"
        Me.mnuSaveDX2Log.Text = "Save DX to Log..."
        Me.mnuLoadDXLog.Text = "Load DX Log..."
        '
        'The two context menus of the DX tab, opened by tap-and-hold
        '
        Me.mnuDXClstrAdrs.MenuItems.AddRange(New MenuItem() {Me.mnuDXClstrAddAdrs, Me.mnuDXClstrEditAdrs, Me.mnuDXClstrDelAdrs})
        Me.mnuDXClstrAddAdrs.Text = "Add Address"
        Me.mnuDXClstrEditAdrs.Text = "Edit Address"
        Me.mnuDXClstrDelAdrs.Text = "Delete Address"
        Me.mnuTxData.MenuItems.AddRange(New MenuItem() {Me.mnuDXClstrAddTxData, Me.mnuDXClstrEditTxData, Me.mnuDXClstrDelTxData})
        Me.mnuDXClstrAddTxData.Text = "Add Tx Data"
        Me.mnuDXClstrEditTxData.Text = "Edit Tx Data"
        Me.mnuDXClstrDelTxData.Text = "Delete Tx Data"
        '
        'Timers: polling, reply time-out, DelayTime, house keeping (always running), the two sockets
        '
        Me.tmrPoll.Interval = 175
        Me.tmrTimeout.Interval = 175
        Me.tmrDelay.Interval = 100
        Me.tmrHouseKeeping.Interval = 500
        Me.tmrHouseKeeping.Enabled = True
        Me.tmrSocRadio.Interval = 25
        Me.tmrSocDX.Interval = 500
        With Me.ImageList2
            .ColorDepth = ColorDepth.Depth24Bit
            .ImageSize = New Size(222, 32)
            .Images.Add(Image.FromFile(System.IO.Path.Combine(Application.StartupPath, "BtnBarA.png")))
            .Images.Add(Image.FromFile(System.IO.Path.Combine(Application.StartupPath, "BtnBarB.png")))
        End With
        '
        'tabCtrl: the pages in the order of the indexes tabCtrl_SelectedIndexChanged uses
        '
        With Me.tabCtrl
            .Alignment = TabAlignment.Bottom
            .SizeMode = TabSizeMode.Fixed
            .ItemSize = New Size(34, 18)
            .Bounds = New Rectangle(0, 0, 240, 272)
            .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
            .Controls.AddRange(New Control() {Me.tabControl, Me.tabLev, Me.tabLog, Me.tabList, Me.tabDX})
        End With
        Me.tabControl.Text = "Ctrl"
        Me.tabLev.Text = "Lev"
        Me.tabLog.Text = "Log"
        Me.tabList.Text = "List"
        Me.tabDX.Text = "DX"
        With Me.chkOnLine
            .Bounds = New Rectangle(175, 249, 65, 20)
            .Text = "Online"
            .Visible = False
        End With
        '
        'Control tab
        '
        Me.tabControl.Controls.Add(Me.Panel1)
        With Me.Panel1
            .Dock = DockStyle.Fill
            .BackColor = Color.Linen
            .Controls.AddRange(New Control() {Me.pnlScanRange, Me.pnlScope, Me.picBtnBar, Me.lblName, Me.lblMem, Me.lblSMtr, Me.prgSMtr, Me.lblCenter, _
                Me.txtFreqScroll, Me.txtFreq, Me.vsc1m, Me.vsc100k, Me.vsc10k, Me.vsc1000, Me.vsc100, Me.vsc10, Me.cboBand, Me.vscBand, Me.cboMode, _
                Me.chkUseCBOMode, Me.hscCoarse, Me.chkBandSpread, Me.cboSliderRes, Me.cboHistory, Me.cboScanType, Me.btnCtrlScan, Me.vscMem, _
                Me.btnPlayWav, Me.cboFilter, Me.pnlPCRSettings, Me.cboToneType, Me.cboDCS, Me.cboTone, Me.btnVFO, Me.btnAB, Me.btnLock, Me.btnBtnBar, _
                Me.btnCtrlEdit, Me.btnCtrlSave, Me.btnCtrlLog, Me.cboModel, Me.cboRadio, Me.lblNotes})
        End With
        With Me.lblName
            .Bounds = New Rectangle(2, 2, 110, 16)
            .Font = New Font("Tahoma", 8.0!)
        End With
        Me.lblMem.Bounds = New Rectangle(192, 2, 40, 16)
        Me.lblSMtr.Bounds = New Rectangle(2, 20, 44, 16)
        With Me.prgSMtr
            .Bounds = New Rectangle(48, 22, 128, 12)
            .Maximum = 15
        End With
        Me.lblCenter.Bounds = New Rectangle(180, 20, 50, 16)
        With Me.txtFreq
            .Bounds = New Rectangle(2, 36, 136, 26)
            .Font = fntBig
        End With
        With Me.txtFreqScroll
            .Bounds = New Rectangle(2, 36, 136, 26)
            .Font = fntBig
        End With
        ' The six digit spinners, 1 MHz down to 10 Hz, beside the frequency.
        Me.vsc1m.Bounds = New Rectangle(140, 36, 14, 26)
        Me.vsc100k.Bounds = New Rectangle(155, 36, 14, 26)
        Me.vsc10k.Bounds = New Rectangle(170, 36, 14, 26)
        Me.vsc1000.Bounds = New Rectangle(185, 36, 14, 26)
        Me.vsc100.Bounds = New Rectangle(200, 36, 14, 26)
        Me.vsc10.Bounds = New Rectangle(215, 36, 14, 26)
        ' The spin bars have three positions, -1, 0 and 1, so one page is one step.
        For Each vsc As VScrollBar In New VScrollBar() {Me.vsc1m, Me.vsc100k, Me.vsc10k, Me.vsc1000, Me.vsc100, Me.vsc10, Me.vscBand, Me.vscMem}
            vsc.LargeChange = 1
        Next
        With Me.cboBand
            .Bounds = New Rectangle(2, 64, 70, 21)
            .DropDownStyle = ComboBoxStyle.DropDownList
        End With
        Me.vscBand.Bounds = New Rectangle(73, 64, 14, 21)
        With Me.cboMode
            .Bounds = New Rectangle(2, 104, 70, 21)
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Items.AddRange(New Object() {"LSB", "USB", "AM", "CW", "FM", "FMw"})
            .Enabled = False
        End With
        With Me.chkUseCBOMode
            .Bounds = New Rectangle(74, 104, 86, 20)
            .Text = "Use Mode"
        End With
        Me.hscCoarse.Bounds = New Rectangle(2, 86, 210, 17)
        Me.chkBandSpread.Bounds = New Rectangle(216, 85, 16, 18)
        With Me.cboSliderRes
            .Bounds = New Rectangle(162, 104, 70, 21)
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Items.AddRange(New Object() {"10 Hz", "100 Hz", "1 kHz", "2 kHz", "5 kHz", "6.25 kHz", "8.33 kHz", "9 kHz", "10 kHz", "12.5 kHz", "15 kHz", _
                "20 kHz", "25 kHz", "30 kHz", "50 kHz", "100 kHz", "200 kHz", "500 kHz", "1 MHz"})
        End With
        With Me.cboHistory
            .Bounds = New Rectangle(90, 64, 142, 21)
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Visible = False
        End With
        With Me.cboScanType
            .Bounds = New Rectangle(2, 126, 82, 21)
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Items.AddRange(New Object() {"Band", "Range", "Range Edit", "History", "List", "Priority", "DX Clstr", "Beacon", "Scope", "Seek"})
        End With
        With Me.btnCtrlScan
            .Bounds = New Rectangle(86, 126, 44, 21)
            .Text = "Scan"
        End With
        Me.vscMem.Bounds = New Rectangle(132, 126, 14, 21)
        With Me.btnPlayWav
            .Bounds = New Rectangle(148, 126, 40, 21)
            .Text = "Play"
        End With
        With Me.cboFilter
            .Bounds = New Rectangle(190, 126, 42, 21)
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Items.AddRange(New Object() {"2.8", "6", "15", "50", "230"})
        End With
        With Me.cboToneType
            .Bounds = New Rectangle(2, 148, 82, 21)
            .DropDownStyle = ComboBoxStyle.DropDownList
        End With
        Me.pnlPCRSettings.Bounds = New Rectangle(2, 148, 82, 21)
        With Me.cboTone
            .Bounds = New Rectangle(86, 148, 60, 21)
            .DropDownStyle = ComboBoxStyle.DropDownList
        End With
        With Me.cboDCS
            .Bounds = New Rectangle(86, 148, 60, 21)
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Items.AddRange(dcsCodes)
        End With
        Me.btnVFO.Bounds = New Rectangle(148, 148, 44, 21)
        Me.btnAB.Bounds = New Rectangle(194, 148, 38, 21)
        With Me.btnLock
            .Bounds = New Rectangle(10, 190, 41, 20)
            .Font = fntSmall
        End With
        With Me.btnBtnBar
            .Bounds = New Rectangle(52, 190, 34, 20)
            .Text = "Btn"
        End With
        With Me.btnCtrlSave
            .Bounds = New Rectangle(114, 0, 38, 20)
            .Text = "Save"
        End With
        With Me.btnCtrlEdit
            .Bounds = New Rectangle(114, 0, 38, 20)
            .Text = "Edit"
        End With
        With Me.btnCtrlLog
            .Bounds = New Rectangle(154, 0, 36, 20)
            .Text = "Log"
        End With
        With Me.cboModel
            .Bounds = New Rectangle(164, 190, 68, 21)
            .DropDownStyle = ComboBoxStyle.DropDownList
        End With
        With Me.cboRadio
            .Bounds = New Rectangle(164, 212, 68, 21)
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Items.AddRange(New Object() {"Icom", "Kenwood", "Yaesu"})
        End With
        Me.lblNotes.Bounds = New Rectangle(7, 216, 155, 24)
        With Me.picBtnBar
            .Bounds = New Rectangle(400, 15, 222, 32)
            .Visible = False
        End With
        '
        'pnlScanRange: shown over the frequency by the Range Edit scan type
        '
        With Me.pnlScanRange
            .Bounds = New Rectangle(2, 36, 228, 112)
            .BorderStyle = BorderStyle.FixedSingle
            .BackColor = Color.LightYellow
            .Visible = False
            .Controls.AddRange(New Control() {Me.Label1, Me.Label2, Me.txtScanStart, Me.Label3, Me.txtScanEnd, Me.btnScanRangeOK, Me.btnScanRangeCancel, _
                Me.txtScanOldStart, Me.txtScanOldEnd})
        End With
        With Me.Label1
            .Bounds = New Rectangle(4, 4, 200, 16)
            .Font = fntBold
            .Text = "Scan Range"
        End With
        With Me.Label2
            .Bounds = New Rectangle(4, 30, 44, 16)
            .Text = "Start"
        End With
        Me.txtScanStart.Bounds = New Rectangle(50, 28, 120, 20)
        With Me.Label3
            .Bounds = New Rectangle(4, 56, 44, 16)
            .Text = "End"
        End With
        Me.txtScanEnd.Bounds = New Rectangle(50, 54, 120, 20)
        With Me.btnScanRangeOK
            .Bounds = New Rectangle(50, 82, 56, 22)
            .Text = "OK"
        End With
        With Me.btnScanRangeCancel
            .Bounds = New Rectangle(112, 82, 58, 22)
            .Text = "Cancel"
        End With
        Me.txtScanOldStart.Visible = False
        Me.txtScanOldEnd.Visible = False
        '
        'pnlScope: the band scope, shown while scanning with type Scope or Seek
        '
        With Me.pnlScope
            .Bounds = New Rectangle(0, 170, 233, 78)
            .Visible = False
            .Controls.AddRange(New Control() {Me.picScope, Me.vscScopeSens, Me.btnScopeHold})
        End With
        With Me.picScope
            .Bounds = New Rectangle(0, 0, 204, 78)
            .BackColor = Color.Black
        End With
        With Me.vscScopeSens
            .Bounds = New Rectangle(208, 24, 16, 54)
            .LargeChange = 1
        End With
        Me.btnScopeHold.Bounds = New Rectangle(206, 0, 26, 22)
        '
        'Levels tab
        '
        Me.tabLev.Controls.Add(Me.pnlLev)
        With Me.pnlLev
            .Bounds = New Rectangle(0, 0, 240, 248)
            .Controls.AddRange(New Control() {Me.Label5, Me.prgVolume, Me.tbrVolume, Me.Label6, Me.prgSquelch, Me.tbrSquelch, Me.Label7, Me.prgIFShift, _
                Me.btnCenterPCRCtrls, Me.tbrIFShift, Me.lblDSP, Me.prgDSP, Me.chkDSPOn, Me.chkDSPNotch, Me.tbrDSP, Me.chkAGC, Me.chkNB, Me.chkATT, _
                Me.chkAFC, Me.chkDTMF, Me.txtDTMF})
        End With
        ' A slider keeps its own height unless AutoSize is off before it is placed.
        For Each tbr As TrackBar In New TrackBar() {Me.tbrVolume, Me.tbrSquelch, Me.tbrIFShift, Me.tbrDSP}
            tbr.AutoSize = False
            tbr.TickStyle = TickStyle.None
            tbr.Maximum = 255
        Next
        With Me.Label5
            .Bounds = New Rectangle(4, 2, 60, 14)
            .Text = "Volume"
        End With
        Me.prgVolume.Bounds = New Rectangle(66, 4, 160, 10)
        Me.tbrVolume.Bounds = New Rectangle(0, 16, 232, 28)
        With Me.Label6
            .Bounds = New Rectangle(4, 46, 60, 14)
            .Text = "Squelch"
        End With
        Me.prgSquelch.Bounds = New Rectangle(66, 48, 160, 10)
        Me.tbrSquelch.Bounds = New Rectangle(0, 60, 232, 28)
        With Me.Label7
            .Bounds = New Rectangle(4, 92, 60, 14)
            .Text = "IF Shift"
        End With
        Me.prgIFShift.Bounds = New Rectangle(66, 94, 110, 10)
        With Me.btnCenterPCRCtrls
            .Bounds = New Rectangle(180, 89, 50, 18)
            .Text = "Center"
        End With
        Me.tbrIFShift.Bounds = New Rectangle(0, 106, 232, 28)
        With Me.lblDSP
            .Bounds = New Rectangle(4, 138, 60, 14)
            .Text = "DSP NR"
        End With
        Me.prgDSP.Bounds = New Rectangle(66, 140, 60, 10)
        With Me.chkDSPOn
            .Bounds = New Rectangle(128, 135, 46, 18)
            .Text = "DSP"
        End With
        With Me.chkDSPNotch
            .Bounds = New Rectangle(174, 135, 58, 18)
            .Text = "Notch"
        End With
        Me.tbrDSP.Bounds = New Rectangle(0, 152, 232, 28)
        For Each prg As ProgressBar In New ProgressBar() {Me.prgVolume, Me.prgSquelch, Me.prgIFShift, Me.prgDSP}
            prg.Maximum = 255
        Next
        ' AGC and ATT end where SetDisplayMode puts NB and AFC in landscape.
        With Me.chkAGC
            .Bounds = New Rectangle(16, 192, 39, 20)
            .Text = "AGC"
        End With
        With Me.chkNB
            .Bounds = New Rectangle(72, 192, 46, 20)
            .Text = "NB"
        End With
        With Me.chkATT
            .Bounds = New Rectangle(121, 192, 39, 20)
            .Text = "ATT"
        End With
        With Me.chkAFC
            .Bounds = New Rectangle(176, 192, 50, 20)
            .Text = "AFC"
        End With
        With Me.chkDTMF
            .Bounds = New Rectangle(16, 216, 56, 16)
            .Text = "DTMF"
        End With
        Me.txtDTMF.Bounds = New Rectangle(72, 214, 160, 20)
        '
        'Log tab
        '
        ' The log and list editors fill their pages (the log's below the Op row) and scroll where a page is
        ' shorter than they are (landscape).
        Me.tabLog.Padding = New Padding(0, 19, 0, 0)
        Me.tabLog.Controls.AddRange(New Control() {Me.pnlEditLog, Me.lblLogName, Me.lblLogModified, Me.Label8, Me.txtUser, Me.grdLog})
        With Me.lblLogName
            .Bounds = New Rectangle(0, 2, 120, 15)
            .Font = fntSmall
        End With
        With Me.lblLogModified
            .Bounds = New Rectangle(122, 2, 30, 15)
            .ForeColor = Color.Red
            .Text = "Mod"
            .Visible = False
        End With
        With Me.Label8
            .Bounds = New Rectangle(152, 2, 22, 15)
            .Text = "Op"
        End With
        Me.txtUser.Bounds = New Rectangle(174, 0, 58, 19)
        With Me.grdLog
            .Bounds = New Rectangle(0, 19, 242, 222)
            .CaptionVisible = False
            ' The small font shows a whole Date-Time ("12/16/2026 01:18:45") in its 112 wide column.
            .Font = fntSmall
        End With
        ' The device's grid takes no typing and has no new row. A read-only DataGrid under Mono hides
        ' the new row but then loses its rows when the program deletes or reloads entries, so the
        ' style takes no typing and a tap on the new row goes back to the last entry. With no entry
        ' (Mono's grid hangs on row -1) the grid's new row is dropped, or the next Add keeps it blank.
        Me.grdLogStyle.ReadOnly = True
        AddHandler Me.grdLog.CurrentCellChanged, Sub() If Me.grdLog.CurrentRowIndex = logList.Rows.Count Then Me.BeginInvoke(New MethodInvoker(Sub() If logList.Rows.Count > 0 Then Me.grdLog.CurrentRowIndex = logList.Rows.Count - 1 Else Me.BindingContext(logList).CancelCurrentEdit()))
        ' The device's grid has no edit box, so a tapped cell shows the table's value after any change.
        AddHandler Me.grdLog.ControlAdded, Sub(s, e) If TypeOf e.Control Is TextBox Then AddHandler e.Control.VisibleChanged, Sub() e.Control.Hide()
        With Me.pnlEditLog
            .Dock = DockStyle.Fill
            .AutoScroll = True
            .Visible = False
            .Controls.AddRange(New Control() {Me.tabLogEdit, Me.lblLogEditEntryNum, Me.hscLogEditSelect, Me.btnLogEditOK, Me.btnLogEditApply, _
                Me.btnLogEditCancel, Me.btnLogEditDelete, Me.txtLogEditReturn})
        End With
        With Me.tabLogEdit
            .Bounds = New Rectangle(0, 0, 233, 180)
            .Controls.AddRange(New Control() {Me.tabLogEditQSO, Me.tabLogEditQTH, Me.tabEditLogContest})
        End With
        Me.tabLogEditQSO.Text = "QSO"
        Me.tabLogEditQSO.Controls.AddRange(New Control() {Me.Label9, Me.txtLogEditDate, Me.btnLogEditNow, Me.Label10, Me.txtLogEditCall, Me.btnLogCallLookup, _
            Me.btnLogEditUpdate, Me.Label11, Me.txtLogEditFreq, Me.Label12, Me.cboLogEditBand, Me.Label13, Me.cboLogEditMode, Me.Label14, Me.txtLogEditPwr, _
            Me.Label15, Me.TxtLogEditRSTS, Me.Label16, Me.txtLogEditRSTR, Me.chkQSLS, Me.chkQSLR})
        With Me.Label9
            .Bounds = New Rectangle(2, 4, 34, 14)
            .Text = "Date"
        End With
        Me.txtLogEditDate.Bounds = New Rectangle(38, 2, 138, 20)
        With Me.btnLogEditNow
            .Bounds = New Rectangle(180, 2, 42, 20)
            .Text = "Now"
        End With
        With Me.Label10
            .Bounds = New Rectangle(2, 28, 34, 14)
            .Text = "Call"
        End With
        Me.txtLogEditCall.Bounds = New Rectangle(38, 26, 86, 20)
        With Me.btnLogCallLookup
            .Bounds = New Rectangle(126, 26, 52, 20)
            .Text = "Lookup"
            .Enabled = False
        End With
        With Me.btnLogEditUpdate
            .Bounds = New Rectangle(180, 26, 42, 20)
            .Text = "Upd"
        End With
        With Me.Label11
            .Bounds = New Rectangle(2, 52, 34, 14)
            .Text = "Freq"
        End With
        Me.txtLogEditFreq.Bounds = New Rectangle(38, 50, 86, 20)
        With Me.Label12
            .Bounds = New Rectangle(126, 52, 32, 14)
            .Text = "Band"
        End With
        With Me.cboLogEditBand
            .Bounds = New Rectangle(158, 50, 64, 21)
            .Items.AddRange(New Object() {"160 m", "80 m", "60 m", "40 m", "30 m", "20 m", "17 m", "15 m", "12 m", "10 m", "6 m", "2 m", "1.2 m", _
                "70 cm", "33 cm", "23 cm"})
        End With
        With Me.Label13
            .Bounds = New Rectangle(2, 76, 34, 14)
            .Text = "Mode"
        End With
        With Me.cboLogEditMode
            .Bounds = New Rectangle(38, 74, 60, 21)
            .Items.AddRange(New Object() {"SSB", "CW", "AM", "FM", "RTTY", "PKT"})
        End With
        With Me.Label14
            .Bounds = New Rectangle(102, 76, 26, 14)
            .Text = "Pwr"
        End With
        Me.txtLogEditPwr.Bounds = New Rectangle(128, 74, 94, 20)
        With Me.Label15
            .Bounds = New Rectangle(2, 100, 36, 14)
            .Text = "RST-S"
        End With
        Me.TxtLogEditRSTS.Bounds = New Rectangle(38, 98, 44, 20)
        With Me.Label16
            .Bounds = New Rectangle(90, 100, 36, 14)
            .Text = "RST-R"
        End With
        Me.txtLogEditRSTR.Bounds = New Rectangle(128, 98, 44, 20)
        With Me.chkQSLS
            .Bounds = New Rectangle(2, 124, 90, 20)
            .Text = "QSL Sent"
        End With
        With Me.chkQSLR
            .Bounds = New Rectangle(96, 124, 90, 20)
            .Text = "QSL Rcvd"
        End With
        Me.tabLogEditQTH.Text = "QTH"
        Me.tabLogEditQTH.Controls.AddRange(New Control() {Me.Label17, Me.txtLogEditName, Me.Label18, Me.txtLogEditQTH, Me.Label19, Me.txtLogEditNotes})
        With Me.Label17
            .Bounds = New Rectangle(2, 4, 40, 14)
            .Text = "Name"
        End With
        Me.txtLogEditName.Bounds = New Rectangle(44, 2, 178, 20)
        With Me.Label18
            .Bounds = New Rectangle(2, 28, 40, 14)
            .Text = "QTH"
        End With
        With Me.txtLogEditQTH
            .Bounds = New Rectangle(44, 26, 178, 44)
            .Multiline = True
        End With
        With Me.Label19
            .Bounds = New Rectangle(2, 76, 40, 14)
            .Text = "Notes"
        End With
        With Me.txtLogEditNotes
            .Bounds = New Rectangle(44, 74, 178, 70)
            .Multiline = True
        End With
        Me.tabEditLogContest.Text = "Contest"
        Me.tabEditLogContest.Controls.AddRange(New Control() {Me.Label20, Me.txtLogEditOper, Me.Label21, Me.txtLogEditCntstID, Me.Label22, Me.txtLogEditSTX, _
            Me.Label23, Me.txtLogEditSRX, Me.Label24, Me.txtLogEditTag1, Me.txtLogEditResult1, Me.txtLogEditTag2, Me.txtLogEditResult2, Me.txtLogEditTag3, _
            Me.txtLogEditResult3, Me.txtLogEditTag4, Me.txtLogEditResult4})
        With Me.Label20
            .Bounds = New Rectangle(2, 4, 36, 14)
            .Text = "Oper"
        End With
        Me.txtLogEditOper.Bounds = New Rectangle(40, 2, 70, 20)
        With Me.Label21
            .Bounds = New Rectangle(114, 4, 18, 14)
            .Text = "ID"
        End With
        Me.txtLogEditCntstID.Bounds = New Rectangle(132, 2, 90, 20)
        With Me.Label22
            .Bounds = New Rectangle(2, 28, 38, 14)
            .Text = "Tx SN"
        End With
        Me.txtLogEditSTX.Bounds = New Rectangle(40, 26, 70, 20)
        With Me.Label23
            .Bounds = New Rectangle(114, 28, 38, 14)
            .Text = "Rx SN"
        End With
        Me.txtLogEditSRX.Bounds = New Rectangle(152, 26, 70, 20)
        With Me.Label24
            .Bounds = New Rectangle(2, 50, 200, 14)
            .Text = "User tag          Value"
        End With
        Me.txtLogEditTag1.Bounds = New Rectangle(2, 66, 90, 20)
        Me.txtLogEditResult1.Bounds = New Rectangle(96, 66, 126, 20)
        Me.txtLogEditTag2.Bounds = New Rectangle(2, 88, 90, 20)
        Me.txtLogEditResult2.Bounds = New Rectangle(96, 88, 126, 20)
        Me.txtLogEditTag3.Bounds = New Rectangle(2, 110, 90, 20)
        Me.txtLogEditResult3.Bounds = New Rectangle(96, 110, 126, 20)
        Me.txtLogEditTag4.Bounds = New Rectangle(2, 132, 90, 20)
        Me.txtLogEditResult4.Bounds = New Rectangle(96, 132, 126, 20)
        Me.lblLogEditEntryNum.Bounds = New Rectangle(2, 184, 96, 16)
        With Me.hscLogEditSelect
            .Bounds = New Rectangle(100, 182, 60, 18)
            .LargeChange = 1
            .Minimum = -1
            .Maximum = 1
        End With
        With Me.btnLogEditOK
            .Bounds = New Rectangle(2, 204, 52, 22)
            .Text = "OK"
        End With
        With Me.btnLogEditApply
            .Bounds = New Rectangle(58, 204, 52, 22)
            .Text = "Apply"
        End With
        With Me.btnLogEditCancel
            .Bounds = New Rectangle(114, 204, 56, 22)
            .Text = "Cancel"
        End With
        With Me.btnLogEditDelete
            .Bounds = New Rectangle(174, 204, 56, 22)
            .Text = "Delete"
        End With
        Me.txtLogEditReturn.Visible = False
        '
        'List tab
        '
        Me.tabList.Controls.AddRange(New Control() {Me.pnlEditList, Me.lblListName, Me.lblListModified, Me.grdList})
        With Me.lblListName
            .Bounds = New Rectangle(0, 2, 170, 15)
            .Font = fntSmall
        End With
        With Me.lblListModified
            .Bounds = New Rectangle(172, 2, 60, 15)
            .ForeColor = Color.Red
            .Text = "Modified"
            .Visible = False
        End With
        With Me.grdList
            .Bounds = New Rectangle(0, 19, 242, 222)
            .CaptionVisible = False
            ' The small font shows a whole frequency above 100 MHz (" 146.520.000") in the RxFreq column.
            .Font = fntSmall
        End With
        ' As grdLog: no typing, and no stay on the new row.
        Me.grdListStyle.ReadOnly = True
        AddHandler Me.grdList.CurrentCellChanged, Sub() If Me.grdList.CurrentRowIndex = freqList.Rows.Count Then Me.BeginInvoke(New MethodInvoker(Sub() If freqList.Rows.Count > 0 Then Me.grdList.CurrentRowIndex = freqList.Rows.Count - 1 Else Me.BindingContext(freqList).CancelCurrentEdit()))
        AddHandler Me.grdList.ControlAdded, Sub(s, e) If TypeOf e.Control Is TextBox Then AddHandler e.Control.VisibleChanged, Sub() e.Control.Hide()
        With Me.pnlEditList
            .Dock = DockStyle.Fill
            .AutoScroll = True
            .Visible = False
            .Controls.AddRange(New Control() {Me.lblListEdit, Me.cboEditListHeader, Me.chkListPriority, Me.btnEditSend2Radio, Me.Label25, Me.txtListName, _
                Me.Label26, Me.txtListRxFreq, Me.Label27, Me.cboListRxMode, Me.lblListFilter, Me.cboListFilter, Me.lblListTnType, Me.cboListToneType, _
                Me.lblListTnCode, Me.cboListDCS, Me.cboListTone, Me.Label28, Me.txtListNotes, Me.btnListEditOk, Me.btnListEditApply, Me.btnListEditCancel, _
                Me.txtEditReturn})
        End With
        With Me.lblListEdit
            .Bounds = New Rectangle(2, 3, 80, 16)
            .Font = fntBold
            .Text = "List Edit"
        End With
        With Me.cboEditListHeader
            .Bounds = New Rectangle(84, 0, 148, 21)
            .DropDownStyle = ComboBoxStyle.DropDownList
        End With
        With Me.chkListPriority
            .Bounds = New Rectangle(2, 24, 90, 20)
            .Text = "Priority *"
        End With
        With Me.btnEditSend2Radio
            .Bounds = New Rectangle(140, 24, 92, 20)
            .Text = "Send to Radio"
        End With
        With Me.Label25
            .Bounds = New Rectangle(2, 50, 40, 14)
            .Text = "Name"
        End With
        Me.txtListName.Bounds = New Rectangle(44, 48, 188, 20)
        With Me.Label26
            .Bounds = New Rectangle(2, 74, 40, 14)
            .Text = "Freq"
        End With
        Me.txtListRxFreq.Bounds = New Rectangle(44, 72, 100, 20)
        With Me.Label27
            .Bounds = New Rectangle(2, 98, 40, 14)
            .Text = "Mode"
        End With
        With Me.cboListRxMode
            .Bounds = New Rectangle(44, 96, 70, 21)
            .DropDownStyle = ComboBoxStyle.DropDownList
        End With
        With Me.lblListFilter
            .Bounds = New Rectangle(120, 98, 36, 14)
            .Text = "Filter"
        End With
        With Me.cboListFilter
            .Bounds = New Rectangle(158, 96, 74, 21)
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Items.AddRange(New Object() {"2.8", "6", "15", "50", "230"})
        End With
        With Me.lblListTnType
            .Bounds = New Rectangle(2, 122, 40, 14)
            .Text = "Tone"
        End With
        With Me.cboListToneType
            .Bounds = New Rectangle(44, 120, 88, 21)
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Items.AddRange(New Object() {"No Tone", "T-Encode", "T-Enc/Dec", "DCS"})
        End With
        With Me.lblListTnCode
            .Bounds = New Rectangle(136, 122, 38, 14)
            .Text = "Tone:"
        End With
        With Me.cboListTone
            .Bounds = New Rectangle(174, 120, 58, 21)
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Items.AddRange(New Object() {"67.0", "69.3", "71.9", "74.4", "77.0", "79.7", "82.5", "85.4", "88.5", "91.5", "94.8", "97.4", "100.0", "103.5", _
                "107.2", "110.9", "114.8", "118.8", "123.0", "127.3", "131.8", "136.5", "141.3", "146.2", "151.4", "156.7", "159.8", "162.2", "165.5", "167.9", _
                "171.3", "173.8", "177.3", "179.9", "183.5", "186.2", "189.9", "192.8", "196.6", "199.5", "203.5", "206.5", "210.7", "218.1", "225.7", "229.1", _
                "233.6", "241.8", "250.3", "254.1"})
        End With
        With Me.cboListDCS
            .Bounds = New Rectangle(174, 120, 58, 21)
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Items.AddRange(dcsCodes)
        End With
        With Me.Label28
            .Bounds = New Rectangle(2, 146, 40, 14)
            .Text = "Notes"
        End With
        With Me.txtListNotes
            .Bounds = New Rectangle(44, 144, 188, 44)
            .Multiline = True
        End With
        With Me.btnListEditOk
            .Bounds = New Rectangle(2, 200, 70, 24)
            .Text = "OK"
        End With
        With Me.btnListEditApply
            .Bounds = New Rectangle(80, 200, 70, 24)
            .Text = "Apply"
        End With
        With Me.btnListEditCancel
            .Bounds = New Rectangle(158, 200, 74, 24)
            .Text = "Cancel"
        End With
        Me.txtEditReturn.Visible = False
        '
        'DX tab
        '
        ' The spot list fills the page below the buttons, so its newest line stays on the page in landscape too.
        Me.tabDX.Padding = New Padding(0, 72, 0, 7)
        Me.tabDX.Controls.AddRange(New Control() {Me.pnlCallLookUp, Me.pnlDXFilter, Me.cboDXClstrAdrs, Me.btnDXClstrConn, Me.txtDXClstrTxData, Me.cboDXClstrTxData, _
            Me.btnDXClstrTx, Me.btnDXClstrClr, Me.chkDXClstrScan4DX, Me.btnDXLookupCall, Me.btnDXFilter, Me.lstLog})
        With Me.cboDXClstrAdrs
            .Bounds = New Rectangle(0, 0, 150, 21)
            .DropDownStyle = ComboBoxStyle.DropDownList
            .ContextMenu = Me.mnuDXClstrAdrs
        End With
        Me.btnDXClstrConn.Bounds = New Rectangle(152, 0, 80, 21)
        Me.txtDXClstrTxData.Bounds = New Rectangle(0, 24, 150, 20)
        With Me.cboDXClstrTxData
            .Bounds = New Rectangle(152, 24, 22, 21)
            .DropDownStyle = ComboBoxStyle.DropDownList
            .DropDownWidth = 160
            .ContextMenu = Me.mnuTxData
        End With
        With Me.btnDXClstrTx
            .Bounds = New Rectangle(176, 24, 56, 20)
            .Text = "Tx"
        End With
        With Me.btnDXClstrClr
            .Bounds = New Rectangle(0, 48, 40, 20)
            .Text = "Clr"
        End With
        With Me.chkDXClstrScan4DX
            .Bounds = New Rectangle(44, 48, 58, 20)
            .Text = "Scan"
        End With
        With Me.btnDXLookupCall
            .Bounds = New Rectangle(104, 48, 60, 20)
            .Text = "Lookup"
        End With
        With Me.btnDXFilter
            .Bounds = New Rectangle(168, 48, 64, 20)
            .Text = "Filter"
        End With
        With Me.lstLog
            .Dock = DockStyle.Fill
            .Font = fntSmall
        End With
        With Me.pnlDXFilter
            .Bounds = New Rectangle(1, 1, 230, 170)
            .BorderStyle = BorderStyle.FixedSingle
            .BackColor = Color.LightYellow
            .Visible = False
            .Controls.AddRange(New Control() {Me.Label29, Me.chkDX160, Me.chkDX80, Me.chkDX60, Me.chkDX40, Me.chkDX30, Me.chkDX20, Me.chkDX17, Me.chkDX15, _
                Me.chkDX12, Me.chkDX10, Me.chkDX6, Me.chkDX2, Me.chkDX220, Me.chkDX440, Me.btnDXSelectAll, Me.btnDXClearAll, Me.btnDXFilterOk})
        End With
        With Me.Label29
            .Bounds = New Rectangle(4, 2, 200, 16)
            .Font = fntBold
            .Text = "Show spots on"
        End With
        Dim chkDX() As CheckBox = {Me.chkDX160, Me.chkDX80, Me.chkDX60, Me.chkDX40, Me.chkDX30, Me.chkDX20, Me.chkDX17, Me.chkDX15, Me.chkDX12, Me.chkDX10, _
            Me.chkDX6, Me.chkDX2, Me.chkDX220, Me.chkDX440}
        Dim dxBands() As String = {"160 m", "80 m", "60 m", "40 m", "30 m", "20 m", "17 m", "15 m", "12 m", "10 m", "6 m", "2 m", "1.2 m", "70 cm"}
        For i As Integer = 0 To chkDX.Length - 1
            chkDX(i).Bounds = New Rectangle(4 + 76 * (i \ 5), 22 + 22 * (i Mod 5), 72, 20)
            chkDX(i).Text = dxBands(i)
        Next
        With Me.btnDXSelectAll
            .Bounds = New Rectangle(4, 138, 70, 24)
            .Text = "All"
        End With
        With Me.btnDXClearAll
            .Bounds = New Rectangle(80, 138, 70, 24)
            .Text = "None"
        End With
        With Me.btnDXFilterOk
            .Bounds = New Rectangle(156, 138, 68, 24)
            .Text = "OK"
        End With
        With Me.pnlCallLookUp
            .Bounds = New Rectangle(0, 0, 240, 80)
            .BackColor = Color.LightYellow
            .Visible = False
            .Controls.AddRange(New Control() {Me.btnCallLookupExit, Me.lblCallName})
        End With
        With Me.lblCallName
            .Bounds = New Rectangle(0, 0, 212, 80)
            .Font = fntSmall
        End With
        With Me.btnCallLookupExit
            .Bounds = New Rectangle(215, 0, 25, 20)
            .Text = "X"
        End With
        '
        'pnlKeyPad: the number pad for every numeric entry, on the form so it shows over any tab
        '
        With Me.pnlKeyPad
            .Bounds = New Rectangle(2, 25, 204, 184)
            .BorderStyle = BorderStyle.FixedSingle
            .BackColor = Color.LightSteelBlue
            .Visible = False
            .Controls.AddRange(New Control() {Me.lblKeyPad, Me.txtFreqInput, Me.btn7, Me.btn8, Me.btn9, Me.btnEsc, Me.btnClr, Me.btn4, Me.btn5, Me.btn6, _
                Me.btnBack, Me.btnPlus, Me.btn1, Me.btn2, Me.btn3, Me.btnMinus, Me.btnOK, Me.btn0, Me.btnDot, Me.txtKeyPadReturnType})
        End With
        ' In landscape EnableKeyPad puts the pad's top 9 px above the form, so the title sits low in its bar.
        With Me.lblKeyPad
            .Bounds = New Rectangle(0, 0, 202, 22)
            .TextAlign = ContentAlignment.BottomCenter
        End With
        With Me.txtFreqInput
            .Bounds = New Rectangle(2, 23, 198, 24)
            .Font = fntBig
            .Multiline = True
            .TextAlign = HorizontalAlignment.Center
        End With
        Dim keyButtons() As Button = {Me.btn7, Me.btn8, Me.btn9, Me.btnEsc, Me.btnClr, Me.btn4, Me.btn5, Me.btn6, Me.btnBack, Me.btnPlus, Me.btn1, Me.btn2, Me.btn3, Me.btnMinus}
        Dim keyText() As String = {"7", "8", "9", "Esc", "Clr", "4", "5", "6", "Back", "+", "1", "2", "3", "-"}
        For i As Integer = 0 To keyButtons.Length - 1
            keyButtons(i).Bounds = New Rectangle(2 + 40 * (i Mod 5), 48 + 32 * (i \ 5), 38, 30)
            keyButtons(i).Text = keyText(i)
        Next
        With Me.btn0
            .Bounds = New Rectangle(2, 144, 78, 30)
            .Text = "0"
        End With
        With Me.btnDot
            .Bounds = New Rectangle(82, 144, 38, 30)
            .Text = "."
        End With
        With Me.btnOK
            .Bounds = New Rectangle(162, 120, 38, 60)
            .Text = "OK"
        End With
        Me.txtKeyPadReturnType.Visible = False
        '
        'pnlBluetooth: the adapter settings, opened from the Radio Link menu
        '
        With Me.pnlBluetooth
            .Bounds = New Rectangle(25, 1, 213, 178)
            .BorderStyle = BorderStyle.FixedSingle
            .BackColor = Color.LightYellow
            .Visible = False
            .Controls.AddRange(New Control() {Me.Label30, Me.Label31, Me.cboBTType, Me.Label32, Me.txtBlueName, Me.Label33, Me.cboBlueBaud, Me.Label34, _
                Me.cboBlueTxPwr, Me.Label35, Me.cboBluePower, Me.btnBlueSave, Me.btnBluetoothExit})
        End With
        With Me.Label30
            .Bounds = New Rectangle(2, 2, 200, 16)
            .Font = fntBold
            .Text = "Bluetooth Adapter"
        End With
        With Me.Label31
            .Bounds = New Rectangle(2, 24, 50, 14)
            .Text = "Type"
        End With
        With Me.cboBTType
            .Bounds = New Rectangle(54, 22, 154, 21)
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Items.AddRange(New Object() {"Standard", "BlueRadios", "Roving Networks"})
        End With
        With Me.Label32
            .Bounds = New Rectangle(2, 48, 50, 14)
            .Text = "Name"
        End With
        Me.txtBlueName.Bounds = New Rectangle(54, 46, 154, 20)
        With Me.Label33
            .Bounds = New Rectangle(2, 72, 50, 14)
            .Text = "Baud"
        End With
        With Me.cboBlueBaud
            .Bounds = New Rectangle(54, 70, 154, 21)
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Items.AddRange(New Object() {"No change", "57600", "38400", "19200", "9600", "4800", "2400", "1200"})
        End With
        With Me.Label34
            .Bounds = New Rectangle(2, 96, 50, 14)
            .Text = "Tx Pwr"
        End With
        With Me.cboBlueTxPwr
            .Bounds = New Rectangle(54, 94, 154, 21)
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Items.AddRange(New Object() {"No change", "15 dBm", "12 dBm", "4 dBm", "0 dBm"})
        End With
        With Me.Label35
            .Bounds = New Rectangle(2, 120, 50, 14)
            .Text = "Power"
        End With
        With Me.cboBluePower
            .Bounds = New Rectangle(54, 118, 154, 21)
            .DropDownStyle = ComboBoxStyle.DropDownList
            .Items.AddRange(New Object() {"No change", "Normal (AC)", "Low (battery)"})
        End With
        With Me.btnBlueSave
            .Bounds = New Rectangle(54, 146, 70, 24)
            .Text = "Save"
        End With
        With Me.btnBluetoothExit
            .Bounds = New Rectangle(130, 146, 78, 24)
            .Text = "Exit"
        End With
        With Me.pnlBlueProgress
            .Bounds = New Rectangle(2, 39, 228, 40)
            .BorderStyle = BorderStyle.FixedSingle
            .BackColor = Color.LightYellow
            .Visible = False
            .Controls.Add(Me.lblBlueProgress)
        End With
        Me.lblBlueProgress.Bounds = New Rectangle(2, 2, 222, 34)
        '
        'The handlers that have no Handles clause
        '
        AddHandler Me.btn0.Click, AddressOf Me.btn0_Click
        AddHandler Me.btn1.Click, AddressOf Me.btn1_Click
        AddHandler Me.btn2.Click, AddressOf Me.btn2_Click
        AddHandler Me.btn3.Click, AddressOf Me.btn3_Click
        AddHandler Me.btn4.Click, AddressOf Me.btn4_Click
        AddHandler Me.btn5.Click, AddressOf Me.btn5_Click
        AddHandler Me.btn6.Click, AddressOf Me.btn6_Click
        AddHandler Me.btn7.Click, AddressOf Me.btn7_Click
        AddHandler Me.btn8.Click, AddressOf Me.btn8_Click
        AddHandler Me.btn9.Click, AddressOf Me.btn9_Click
        AddHandler Me.btnDot.Click, AddressOf Me.btnDot_Click
        AddHandler Me.btnEsc.Click, AddressOf Me.btnEsc_Click
        AddHandler Me.btnClr.Click, AddressOf Me.btnClr_Click
        AddHandler Me.btnBack.Click, AddressOf Me.btnBack_Click
        AddHandler Me.btnOK.Click, AddressOf Me.btnOK_Click
        AddHandler Me.txtFreqInput.KeyPress, AddressOf Me.txtFreqInput_KeyPress
        AddHandler Me.cboTone.SelectedIndexChanged, AddressOf Me.cboTone_SelectedIndexChanged
        AddHandler Me.btnCtrlSave.Click, AddressOf Me.btnCtrlSave_Click
        '
        'CTR
        '
        Me.FormBorderStyle = FormBorderStyle.None
        Me.Font = New Font("Tahoma", 8.0!)
        Me.Size = New Size(240, 320)
        Me.Menu = Me.mainMnu1
        Me.Name = "CTR"
        Me.Text = "CTR-Rcvr"
        Me.Controls.AddRange(New Control() {Me.pnlKeyPad, Me.pnlBlueProgress, Me.pnlBluetooth, Me.chkOnLine, Me.tabCtrl})
        ' Mono makes a control's window only when its tab is first shown, and a DataGrid takes no
        ' current row before it has one, so the two grids get their windows here.
        Dim grdWindows() As IntPtr = {Me.grdList.Handle, Me.grdLog.Handle}
        Me.ResumeLayout(False)
    End Sub

#End Region

    ''' <summary>The device's grids take no keys: the Delete key removes no entry from either.</summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        ' Masking with Keys.KeyCode drops the modifier bits, so Shift+Delete and Ctrl+Delete are
        ' caught too; ContainsFocus also covers a grid's own child boxes, and returning True marks
        ' the key handled before the grid sees it.
        If (keyData And Keys.KeyCode) = Keys.Delete AndAlso (Me.grdList.ContainsFocus OrElse Me.grdLog.ContainsFocus) Then Return True
        ' Every other key, and Delete elsewhere, takes the form's usual path.
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

End Class
