' Sets up the form's starting state and starts the application. Main creates one CTR and runs it
' as the application's message loop. The constructor assigns the version text, serial port, lists,
' tables, counters, flags and code values. It then calls InitializeComponent and only after that
' creates the message window, passing it this form. Dispose passes the call on to the base form.
Option Strict On

Imports System
Imports System.Threading

Imports SerialNET

Partial Public Class CTR
    Inherits System.Windows.Forms.Form

    Public Shared Sub Main()
        ' Application.Run blocks here until this form closes, so the program ends when the form
        ' does.
        Application.Run(New CTR())
    End Sub

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()
        stVersion = "1.40.04"
        SerialPort = New SerialNET.Port()
        bandLow = New ArrayList()
        bandSpan = New ArrayList()
        vfoFreqA = New ArrayList()
        vfoFreqB = New ArrayList()
        vfoModeA = New ArrayList()
        vfoModeB = New ArrayList()
        beaconCall = New ArrayList()
        beaconLoc = New ArrayList()
        beaconFreq = New ArrayList()
        inBeaconPtr = 0
        btnBarFreq = New ArrayList()
        btnBarMode = New ArrayList()
        btnBarTone = New ArrayList()
        toneTbl847 = New ArrayList()
        freqList = New DataTable()
        logList = New DataTable()
        socDX = Nothing
        socRadio = Nothing
        stRxBuff = ""
        regKey = ""
        boTimeout = False
        boDelayTimeout = False
        stRxType = ""
        inExpectedRx = 0
        inScanning = 0
        inSliderRes = 1000
        inOldBand = 0
        stRadioModel = ""
        inTimeOutCntr = 0
        boInitialCall = True
        boLogModified = False
        boListModified = False
        inDemoCntr = 0
        inScanSpeed = 0
        inScanOnSignal = 0
        inScanPause = 0
        inSMtrThreshold = 0
        stEndTrigger = ""
        inPollSpeed = 0
        stScanNote = ""
        inIcomAdrs = 0
        stHostAdrs = ""
        stHostPort = ""
        boComMode = False
        stListFileName = ""
        stLogFileName = ""
        stDXLogFileName = ""
        stDXCall = ""
        inMaxHistoryTimer = 5000
        inHistoryTimer = 0
        inDTMFTimer = 0
        inUnsquelched = 0
        ' These three codes get the distinct values 0, 1 and 2, so each can be told apart from the
        ' others.
        inIcom = 0
        inKen = 1
        inYaesu = 2
        ' The scan codes run from 0 to 9 with no repeats, so each one names a single scan kind.
        inScanBand = 0
        inScanRange = 1
        inScanRangeEdit = 2
        inScanHistory = 3
        inScanList = 4
        inScanListPriority = 5
        inScanDXClstr = 6
        inScanBeacon = 7
        inScanScope = 8
        inScanSeek = 9
        stRootPath = ""
        stDefaultName = ""
        stDefaultNote = ""
        stLastLogPower = ""
        grdListStyle = New System.Windows.Forms.DataGridTableStyle()
        grdLogStyle = New System.Windows.Forms.DataGridTableStyle()
        stPCRReply = ""
        arPCRScope = New ArrayList()
        inPCRScopeSamples = 0
        inScopeCntr = 0
        boStreaming = False

        InitializeComponent()

        ' Created after InitializeComponent, so the form it receives already has its controls
        ' built.
        messageWindow = New CTR.myMessageWindow(Me)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The disposing flag is passed on unchanged.
        MyBase.Dispose(disposing)
    End Sub

#End Region

End Class
