Imports System.Net.Sockets

Partial Public Class CTR
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' WithEvents lets Handles clauses attach to these controls. Assigning a new object to one of
    ''' these fields moves its handlers to the new object and detaches them from the old one.
    ''' </summary>
    Friend WithEvents vscScopeSens As VScrollBar
    ''' <summary>
    ''' TextBox.Text returns an empty string, not Nothing, when the box is blank. Assigning Text
    ''' from code raises TextChanged just as typing does, so any Handles handler on these boxes also
    ''' runs while the form fills them.
    ''' </summary>
    Friend WithEvents txtLogEditResult4 As TextBox
    ''' <summary>
    ''' Clicking a MenuItem does not flip its Checked mark. The check on any of these items changes
    ''' only when code sets Checked, so the handlers are what keep the marks in step with the
    ''' settings they show.
    ''' </summary>
    Friend WithEvents MenuItem19 As MenuItem
    Friend WithEvents MenuItem14 As MenuItem
    Friend WithEvents txtLogEditResult3 As TextBox
    Friend WithEvents txtLogEditResult2 As TextBox
    Friend WithEvents txtLogEditResult1 As TextBox
    Friend WithEvents mnuClearHistory As MenuItem
    Friend WithEvents mnuDXClstrSave2Log As MenuItem
    Friend WithEvents Label29 As Label
    Friend WithEvents MenuItem6 As MenuItem
    Friend WithEvents MenuItem16 As MenuItem
    Friend WithEvents mnuCallsignLookup As MenuItem
    Friend WithEvents mnuSaveScanActivity As MenuItem
    Friend WithEvents txtLogEditTag4 As TextBox
    Friend WithEvents txtLogEditTag3 As TextBox
    Friend WithEvents MenuItem11 As MenuItem
    Friend WithEvents mnuGetPrevSpots As MenuItem
    ''' <summary>
    ''' A DataGrid bound to a DataTable shows the table's DefaultView. Once that view is sorted,
    ''' grid row 2 is the third row in sorted order, which need not be Rows(2) of the table.
    ''' </summary>
    Friend WithEvents grdList As DataGrid
    Friend WithEvents mnuDXClstrEditAdrs As MenuItem
    Friend WithEvents lblListName As Label
    Friend WithEvents lblListModified As Label
    Friend WithEvents txtDXClstrTxData As TextBox
    Friend WithEvents mnuAbout As MenuItem
    Friend WithEvents btnDXClstrClr As Button
    ''' <summary>
    ''' Setting Checked from code raises CheckedChanged just as a tap does, so restoring a stored
    ''' state runs the same handler as a user toggle.
    ''' </summary>
    Friend WithEvents chkDXClstrScan4DX As CheckBox
    Friend WithEvents mnuHostPort As MenuItem
    Friend WithEvents btnDXClstrConn As Button
    Friend WithEvents btnDXClstrTx As Button
    Friend WithEvents MenuItem10 As MenuItem
    Friend WithEvents txtLogEditTag2 As TextBox
    ''' <summary>
    ''' SelectedIndex is -1 whenever no entry is selected, including right after the list is
    ''' emptied. Indexing Items with -1 throws ArgumentOutOfRangeException, so a read of the
    ''' selection needs that case handled first.
    ''' </summary>
    Friend WithEvents cboDXClstrAdrs As ComboBox
    Friend WithEvents txtLogEditCntstID As TextBox
    ''' <summary>
    ''' Windows Forms timers raise Tick on the UI thread, so their handlers may touch controls
    ''' directly. A slow handler freezes the display and delays every other timer on the form until
    ''' it returns.
    ''' </summary>
    Friend WithEvents tmrSocRadio As System.Windows.Forms.Timer
    Friend WithEvents Label5 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label28 As Label
    ''' <summary>
    ''' Interval is in milliseconds, so 500 asks for a Tick about twice a second. A Tick only runs
    ''' once the UI thread is free, so a busy handler stretches the real spacing.
    ''' </summary>
    Friend WithEvents tmrSocDX As System.Windows.Forms.Timer
    Friend WithEvents txtLogEditTag1 As TextBox
    Friend WithEvents cboDXClstrTxData As ComboBox
    Friend WithEvents MenuItem8 As MenuItem
    Friend WithEvents txtLogEditSRX As TextBox
    Friend WithEvents Label27 As Label
    Friend WithEvents txtLogEditSTX As TextBox
    ''' <summary>
    ''' Each of these four items, like the decimal items below, carries its own Checked flag.
    ''' Nothing in MenuItem makes them exclusive, so showing a single choice depends on code
    ''' clearing the other marks.
    ''' </summary>
    Friend WithEvents mnuYYYYDDMM As MenuItem
    Friend WithEvents mnuYYYYMMDD As MenuItem
    Friend WithEvents mnuDDMMYYYY As MenuItem
    Friend WithEvents mnuMMDDYYYY As MenuItem
    Friend WithEvents MenuItem18 As MenuItem
    Friend WithEvents MenuItem13 As MenuItem
    Friend WithEvents MenuItem3 As MenuItem
    Friend WithEvents lstLog As ListBox
    ''' <summary>
    ''' Text-to-number conversions such as CDbl follow the device's current culture. "7.05" reads as
    ''' seven point zero five where the decimal separator is a period, but not as 7.05 where it is a
    ''' comma.
    ''' </summary>
    Friend WithEvents mnuDecimalComma As MenuItem
    Friend WithEvents Label26 As Label
    Friend WithEvents Label36 As Label
    Friend WithEvents lblLogEditEntryNum As Label
    Friend WithEvents mnuDecimalPeriod As MenuItem
    Friend WithEvents Label2 As Label
    Friend WithEvents btnLogEditDelete As Button
    Friend WithEvents btnLogEditOK As Button
    Friend WithEvents mnuDecimalEquals As MenuItem
    Friend WithEvents btnLogEditCancel As Button
    ''' <summary>
    ''' Hiding a Panel hides every control inside it, but those controls keep their text and
    ''' selections. A panel shown again displays whatever it held before unless code resets it.
    ''' </summary>
    Friend WithEvents pnlEditLog As Panel
    Friend WithEvents txtLogEditReturn As TextBox
    Friend WithEvents mnuRadioDiagnostics As MenuItem
    Friend WithEvents pnlKeyPad As Panel
    Friend WithEvents btn0 As Button
    ''' <summary>
    ''' SelectedIndex follows the order of the TabPages collection, so page 0 is the first page
    ''' added. Setting it from code raises SelectedIndexChanged.
    ''' </summary>
    Friend WithEvents tabLogEdit As TabControl
    Friend WithEvents mnuLogDelete As MenuItem
    Friend WithEvents btn3 As Button
    Friend WithEvents mnuLogEdit As MenuItem
    ''' <summary>
    ''' Controls on a TabPage that is not selected still exist and keep their values, so code can
    ''' read and fill them without switching pages.
    ''' </summary>
    Friend WithEvents tabLogEditQSO As TabPage
    Friend WithEvents btn2 As Button
    Friend WithEvents btnClr As Button
    Friend WithEvents mnuLogAdd As MenuItem
    Friend WithEvents txtLogEditFreq As TextBox
    ''' <summary>
    ''' Setting Enabled to False stops further Ticks. Setting it to True starts a fresh wait of the
    ''' full Interval, not the remainder of the old one.
    ''' </summary>
    Friend WithEvents tmrDelay As System.Windows.Forms.Timer
    Friend WithEvents mnuDXClstrAddWhiteSpace As MenuItem
    Friend WithEvents txtLogEditPwr As TextBox
    Friend WithEvents chkQSLR As CheckBox
    Friend WithEvents chkQSLS As CheckBox
    Friend WithEvents mnuTrackSelected As MenuItem
    Friend WithEvents txtLogEditOper As TextBox
    Friend WithEvents Label13 As Label
    Friend WithEvents MenuItem1 As MenuItem
    Friend WithEvents txtLogEditRSTR As TextBox
    Friend WithEvents btn6 As Button
    Friend WithEvents mnuListDel As MenuItem
    Friend WithEvents btn5 As Button
    Friend WithEvents mnuListAdd As MenuItem
    Friend WithEvents TxtLogEditRSTS As TextBox
    Friend WithEvents mnuListEdit As MenuItem
    Friend WithEvents mnuListSortRxMode As MenuItem
    Friend WithEvents mnuListSortRxFreq As MenuItem
    Friend WithEvents mnuListSortName As MenuItem
    Friend WithEvents btnBack As Button
    Friend WithEvents Label30 As Label
    Friend WithEvents mnuListUnSel As MenuItem
    Friend WithEvents Label9 As Label
    Friend WithEvents btn9 As Button
    Friend WithEvents Label16 As Label
    Friend WithEvents mnuListSelAll As MenuItem
    Friend WithEvents btn8 As Button
    Friend WithEvents mnuListToggleSel As MenuItem
    Friend WithEvents MenuItem27 As MenuItem
    Friend WithEvents btnEsc As Button
    Friend WithEvents MenuItem17 As MenuItem
    Friend WithEvents btn1 As Button
    Friend WithEvents btnLogEditNow As Button
    Friend WithEvents btn4 As Button
    Friend WithEvents MenuItem12 As MenuItem
    Friend WithEvents btn7 As Button
    Friend WithEvents txtLogEditDate As TextBox
    Friend WithEvents btnOK As Button
    Friend WithEvents mnuScanOptions As MenuItem
    Friend WithEvents btnMinus As Button
    Friend WithEvents btnPlus As Button
    Friend WithEvents Label19 As Label
    Friend WithEvents mnuSMtrSet As MenuItem
    Friend WithEvents txtFreqInput As TextBox
    Friend WithEvents btnDot As Button
    Friend WithEvents mnuSMtrStop As MenuItem
    Friend WithEvents mnuSMtrHold As MenuItem
    Friend WithEvents lblKeyPad As Label
    ''' <summary>
    ''' SelectedIndexChanged fires on user picks and also when code sets SelectedIndex or
    ''' SelectedItem, so loading the box from a stored record runs its handler too.
    ''' </summary>
    Friend WithEvents cboLogEditMode As ComboBox
    Friend WithEvents mnuSMtrPause As MenuItem
    Friend WithEvents txtKeyPadReturnType As TextBox
    Friend WithEvents mnuUnSqStop As MenuItem
    Friend WithEvents mnuUnSqHold As MenuItem
    Friend WithEvents mnuUnSqPause As MenuItem
    Friend WithEvents mnuSMtr As MenuItem
    Friend WithEvents mnuUnSq As MenuItem
    Friend WithEvents mnuScanPause As MenuItem
    Friend WithEvents mnuScanSpeed As MenuItem
    Friend WithEvents mnuAutoAnnounce As MenuItem
    Friend WithEvents txtLogEditCall As TextBox
    Friend WithEvents MenuItem26 As MenuItem
    Friend WithEvents Label8 As Label
    ''' <summary>
    ''' Setting SelectedIndex in code raises SelectedIndexChanged on the TabControl, so switching
    ''' pages from code runs the same handler as a user tapping a tab.
    ''' </summary>
    Friend WithEvents tabCtrl As TabControl
    Friend WithEvents MenuItem25 As MenuItem
    Friend WithEvents MenuItem24 As MenuItem
    Friend WithEvents tabControl As TabPage
    Friend WithEvents Label11 As Label
    Friend WithEvents mnu1200 As MenuItem
    Friend WithEvents tabList As TabPage
    Friend WithEvents Label14 As Label
    Friend WithEvents pnlScanRange As Panel
    Friend WithEvents mnuComPort As MenuItem
    Friend WithEvents chkOnLine As CheckBox
    Friend WithEvents txtScanOldEnd As TextBox
    Friend WithEvents Label15 As Label
    Friend WithEvents mnu4800 As MenuItem
    Friend WithEvents tabLog As TabPage
    Friend WithEvents mnu9600 As MenuItem
    Friend WithEvents txtScanOldStart As TextBox
    Friend WithEvents mnuListOptions As MenuItem
    Friend WithEvents mnu19200 As MenuItem
    Friend WithEvents mnu38400 As MenuItem
    Friend WithEvents mnuBaud As MenuItem
    Friend WithEvents mnuSaveDX2Log As MenuItem
    Friend WithEvents mnuLoadDXLog As MenuItem
    Friend WithEvents MenuItem2 As MenuItem
    Friend WithEvents mnuSaveList As MenuItem
    Friend WithEvents mnuOpenList As MenuItem
    Friend WithEvents mnuNewList As MenuItem
    Friend WithEvents MenuItem7 As MenuItem
    Friend WithEvents MenuItem5 As MenuItem
    Friend WithEvents MenuItem9 As MenuItem
    Friend WithEvents mnuSaveLog As MenuItem
    Friend WithEvents mnuOpenLog As MenuItem
    Friend WithEvents mnuNewLog As MenuItem
    Friend WithEvents mnuIcomAdrs As MenuItem
    Friend WithEvents MenuItem4 As MenuItem
    Friend WithEvents mnuCtrlExit As MenuItem
    Friend WithEvents mnuDXClstrDelAdrs As MenuItem
    Friend WithEvents mnuDXClstrAddAdrs As MenuItem
    ''' <summary>
    ''' A ContextMenu appears only after it is assigned to a control's ContextMenu property. On
    ''' Windows CE the user opens it with tap-and-hold, and its Popup event runs just before it is
    ''' shown.
    ''' </summary>
    Friend WithEvents mnuDXClstrAdrs As ContextMenu
    Friend WithEvents mnuTxData As ContextMenu
    Friend WithEvents mnuDXClstrDelTxData As MenuItem
    Friend WithEvents Label22 As Label
    Friend WithEvents mnuDXClstrAddTxData As MenuItem
    Friend WithEvents txtScanEnd As TextBox
    Friend WithEvents mnuDXClstrEditTxData As MenuItem
    Friend WithEvents mnuPollSpeed As MenuItem
    ''' <summary>
    ''' ShowDialog returns DialogResult.OK only when the user confirms a name. On cancel, FileName
    ''' keeps its earlier value, so only the returned result tells whether a new file was chosen.
    ''' </summary>
    Friend WithEvents saveFileDialog As SaveFileDialog
    Friend WithEvents openFileDialog As OpenFileDialog
    ''' <summary>
    ''' A DataGridTextBoxColumn fills its cells only when its MappingName equals the ColumnName of a
    ''' column in the bound table. Its position in the style's GridColumnStyles, not in the table,
    ''' sets where it appears on screen.
    ''' </summary>
    Friend WithEvents grdCol4 As DataGridTextBoxColumn
    Friend WithEvents grdCol3 As DataGridTextBoxColumn
    Friend WithEvents grdCol2 As DataGridTextBoxColumn
    Friend WithEvents grdCol1 As DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumn33 As DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumn32 As DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumn31 As DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumn30 As DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumn29 As DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumn28 As DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumn27 As DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumn26 As DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumn25 As DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumn20 As DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumn19 As DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumn18 As DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumn17 As DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumn16 As DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumn15 As DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumn14 As DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumn13 As DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumn12 As DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumn11 As DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumn10 As DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumn9 As DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumn8 As DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumn7 As DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumn6 As DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumn5 As DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumn4 As DataGridTextBoxColumn
    Friend WithEvents mnuCom1 As MenuItem
    Friend WithEvents DataGridTextBoxColumn3 As DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumn2 As DataGridTextBoxColumn
    Friend WithEvents DataGridTextBoxColumn1 As DataGridTextBoxColumn
    Friend WithEvents grdDisplay As DataGridTextBoxColumn
    Friend WithEvents grdCode As DataGridTextBoxColumn
    Friend WithEvents grdCTCSS As DataGridTextBoxColumn
    Friend WithEvents grdTxMode As DataGridTextBoxColumn
    Friend WithEvents grdShift As DataGridTextBoxColumn
    ''' <summary>
    ''' A VScrollBar's top is Minimum, so pressing its up arrow lowers Value. Dragging reaches at
    ''' most Maximum - LargeChange + 1: with Minimum 0, Maximum 100 and LargeChange 10 the thumb
    ''' stops at 91, while code may still set 100.
    ''' </summary>
    Friend WithEvents vsc10k As VScrollBar
    Friend WithEvents grdRxMode As DataGridTextBoxColumn
    Friend WithEvents grdMem As DataGridTextBoxColumn
    Friend WithEvents txtScanStart As TextBox
    Friend WithEvents Label31 As Label
    Friend WithEvents grdRxFreq As DataGridTextBoxColumn
    Friend WithEvents chkATT As CheckBox
    ''' <summary>
    ''' ValueChanged fires when code assigns Value as well as when the user scrolls. A handler that
    ''' re-centres a bar by setting its Value therefore runs itself a second time.
    ''' </summary>
    Friend WithEvents vsc1000 As VScrollBar
    Friend WithEvents chkDSPNotch As CheckBox
    Friend WithEvents vsc100 As VScrollBar
    Friend WithEvents chkDSPOn As CheckBox
    Friend WithEvents lblLogName As Label
    Friend WithEvents grdLog As DataGrid
    Friend WithEvents lblLogModified As Label
    Friend WithEvents pnlEditList As Panel
    Friend WithEvents vsc100k As VScrollBar
    Friend WithEvents Label25 As Label
    Friend WithEvents txtFreq As TextBox
    Friend WithEvents grdTxShift As DataGridTextBoxColumn
    Friend WithEvents txtUser As TextBox
    Friend WithEvents lblName As Label
    ''' <summary>
    ''' ProgressBar Value must lie between Minimum and Maximum, which default to 0 and 100.
    ''' Assigning 120 throws ArgumentException rather than clipping, so a reading above the range
    ''' has to be clamped before it is shown.
    ''' </summary>
    Friend WithEvents prgVolume As ProgressBar
    Friend WithEvents cboBand As ComboBox
    Friend WithEvents prgSquelch As ProgressBar
    Friend WithEvents cboMode As ComboBox
    Friend WithEvents prgIFShift As ProgressBar
    Friend WithEvents cboModel As ComboBox
    Friend WithEvents prgDSP As ProgressBar
    Friend WithEvents cboRadio As ComboBox
    Friend WithEvents pnlPCRSettings As Panel
    Friend WithEvents vsc1m As VScrollBar
    Friend WithEvents grdName As DataGridTextBoxColumn
    Friend WithEvents lblListFilter As Label
    Friend WithEvents lblMem As Label
    Friend WithEvents cboListFilter As ComboBox
    Friend WithEvents chkUseCBOMode As CheckBox
    Friend WithEvents lblCenter As Label
    Friend WithEvents cboFilter As ComboBox
    Friend WithEvents cboScanType As ComboBox
    Friend WithEvents mnuSetTime As MenuItem
    ''' <summary>
    ''' Items.Clear empties the list and leaves SelectedIndex at -1. Items.Add appends at the end,
    ''' so the newest entry gets index Count - 1.
    ''' </summary>
    Friend WithEvents cboHistory As ComboBox
    Friend WithEvents mnuLogOptions As MenuItem
    Friend WithEvents lblBlueProgress As Label
    ''' <summary>
    ''' The timer keeps firing while a modal dialog opened from a handler is showing, because the
    ''' dialog pumps messages on the same thread. A Tick handler that opens one can therefore be
    ''' entered again before it returns.
    ''' </summary>
    Friend WithEvents tmrHouseKeeping As System.Windows.Forms.Timer
    Friend WithEvents btnDXFilterOk As Button
    Friend WithEvents lblNotes As Label
    Friend WithEvents mnuEnableHdwareBtns As MenuItem
    Friend WithEvents MenuItem15 As MenuItem
    Friend WithEvents cboToneType As ComboBox
    Friend WithEvents btnLogEditApply As Button
    Friend WithEvents cboDCS As ComboBox
    Friend WithEvents tabEditLogContest As TabPage
    Friend WithEvents cboTone As ComboBox
    ''' <summary>
    ''' InputPanel controls the Windows CE soft keyboard. Setting Enabled shows or hides it,
    ''' EnabledChanged fires when the user toggles it, and VisibleDesktop gives the screen area it
    ''' leaves uncovered.
    ''' </summary>
    Friend WithEvents inpPanel As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents lblSMtr As Label
    ''' <summary>
    ''' TrackBar Value must lie between Minimum and Maximum, or assigning it throws
    ''' ArgumentException. ValueChanged fires for code assignments as well as for drags.
    ''' </summary>
    Friend WithEvents TrackBar1 As TrackBar
    Friend WithEvents prgSMtr As ProgressBar
    Friend WithEvents pnlLev As Panel
    ''' <summary>
    ''' On a horizontal scroll bar the left end is Minimum and the right end is Maximum. The same
    ''' Maximum - LargeChange + 1 limit on user dragging applies as for the vertical bars.
    ''' </summary>
    Friend WithEvents hscCoarse As HScrollBar
    Friend WithEvents tabDX As TabPage
    Friend WithEvents mnuCom As MenuItem
    Friend WithEvents btnVFO As Button
    Friend WithEvents tabLev As TabPage
    Friend WithEvents btnAB As Button
    Friend WithEvents chkDTMF As CheckBox
    Friend WithEvents txtDTMF As TextBox
    Friend WithEvents btnCtrlSave As Button
    Friend WithEvents tbrVolume As TrackBar
    Friend WithEvents btnPlayWav As Button
    Friend WithEvents tbrSquelch As TrackBar
    Friend WithEvents btnCtrlLog As Button
    Friend WithEvents tbrIFShift As TrackBar
    Friend WithEvents chkBandSpread As CheckBox
    ''' <summary>
    ''' A MainMenu takes effect only once it is assigned to the form's Menu property. Until then
    ''' none of its items can be chosen.
    ''' </summary>
    Friend WithEvents mainMnu1 As MainMenu
    Friend WithEvents tbrDSP As TrackBar
    Friend WithEvents btnCtrlEdit As Button
    Friend WithEvents chkAGC As CheckBox
    Friend WithEvents btnLock As Button
    Friend WithEvents chkNB As CheckBox
    Friend WithEvents vscBand As VScrollBar
    Friend WithEvents btnCenterPCRCtrls As Button
    Friend WithEvents Label42 As Label
    Friend WithEvents Label43 As Label
    Friend WithEvents cboSliderRes As ComboBox
    Friend WithEvents mnuDXOptions As MenuItem
    Friend WithEvents btnCtrlScan As Button
    Friend WithEvents mnuFile As MenuItem
    Friend WithEvents mnuCom8 As MenuItem
    Friend WithEvents Label41 As Label
    Friend WithEvents mnuDXAutoCallLookup As MenuItem
    Friend WithEvents mnuAnnounceCall As MenuItem
    Friend WithEvents mnuBluetooth As MenuItem
    Friend WithEvents mnuHostAdrs As MenuItem
    Friend WithEvents pnlBlueProgress As Panel
    Friend WithEvents Label38 As Label
    Friend WithEvents Label37 As Label
    Friend WithEvents btnBlueSave As Button
    Friend WithEvents btnBluetoothExit As Button
    Friend WithEvents txtBlueName As TextBox
    ''' <summary>
    ''' All these timers share the single UI thread with each other and with control events. A Tick
    ''' never runs at the same moment as a button handler and needs no locking against one.
    ''' </summary>
    Friend WithEvents tmrTimeout As System.Windows.Forms.Timer
    Friend WithEvents cboBlueBaud As ComboBox
    Friend WithEvents mnuCom2 As MenuItem
    Friend WithEvents Label39 As Label
    Friend WithEvents cboBlueTxPwr As ComboBox
    Friend WithEvents Label40 As Label
    Friend WithEvents cboBluePower As ComboBox
    Friend WithEvents Label48 As Label
    Friend WithEvents pnlBluetooth As Panel
    Friend WithEvents chkDX160 As CheckBox
    Friend WithEvents Label49 As Label
    Friend WithEvents chkDX80 As CheckBox
    Friend WithEvents chkDX60 As CheckBox
    Friend WithEvents chkDX40 As CheckBox
    Friend WithEvents tmrPoll As System.Windows.Forms.Timer
    Friend WithEvents chkDX30 As CheckBox
    Friend WithEvents chkDX20 As CheckBox
    Friend WithEvents chkDX17 As CheckBox
    Friend WithEvents chkDX15 As CheckBox
    Friend WithEvents chkDX12 As CheckBox
    Friend WithEvents chkDX10 As CheckBox
    Friend WithEvents chkDX6 As CheckBox
    Friend WithEvents chkDX2 As CheckBox
    Friend WithEvents chkDX220 As CheckBox
    Friend WithEvents chkDX440 As CheckBox
    Friend WithEvents mnuCom3 As MenuItem
    Friend WithEvents btnDXSelectAll As Button
    Friend WithEvents Panel1 As Panel
    Friend WithEvents mnuCom7 As MenuItem
    Friend WithEvents btnScanRangeOK As Button
    Friend WithEvents mnuCom6 As MenuItem
    Friend WithEvents btnDXClearAll As Button
    Friend WithEvents vscMem As VScrollBar
    Friend WithEvents pnlDXFilter As Panel
    Friend WithEvents btnDXLookupCall As Button
    Friend WithEvents btnDXFilter As Button
    ''' <summary>
    ''' Assigning a new Image does not dispose the old one. Any bitmap that is replaced stays in
    ''' memory until it is disposed or collected.
    ''' </summary>
    Friend WithEvents picBtnBar As PictureBox
    Friend WithEvents btnBtnBar As Button
    ''' <summary>
    ''' Images in an ImageList are indexed from 0 in the order they were added and are drawn at its
    ''' ImageSize. In a 16 by 16 list, a 32 by 32 bitmap appears at half size.
    ''' </summary>
    Friend WithEvents ImageList2 As ImageList
    Friend WithEvents txtFreqScroll As TextBox
    Friend WithEvents lblCallName As Label
    Friend WithEvents btnCallLookupExit As Button
    Friend WithEvents pnlCallLookUp As Panel
    Friend WithEvents btnLogCallLookup As Button
    Friend WithEvents btnScanRangeCancel As Button
    Friend WithEvents mnuCom5 As MenuItem
    Friend WithEvents btnLogEditUpdate As Button
    Friend WithEvents cboListDCS As ComboBox
    Friend WithEvents lblListTnCode As Label
    Friend WithEvents Label18 As Label
    Friend WithEvents cboListTone As ComboBox
    Friend WithEvents cboLogEditBand As ComboBox
    Friend WithEvents tabLogEditQTH As TabPage
    Friend WithEvents txtEditReturn As TextBox
    Friend WithEvents txtLogEditName As TextBox
    Friend WithEvents Label20 As Label
    Friend WithEvents btnEditSend2Radio As Button
    Friend WithEvents txtLogEditQTH As TextBox
    Friend WithEvents Label12 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents txtLogEditNotes As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents Label21 As Label
    Friend WithEvents lblListEdit As Label
    Friend WithEvents Label35 As Label
    Friend WithEvents Label34 As Label
    Friend WithEvents Label24 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label33 As Label
    Friend WithEvents lblListTnType As Label
    Friend WithEvents Label17 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents txtListName As TextBox
    Friend WithEvents Label23 As Label
    Friend WithEvents mnuCom4 As MenuItem
    Friend WithEvents lblDSP As Label
    Friend WithEvents vsc10 As VScrollBar
    Friend WithEvents txtListNotes As TextBox
    Friend WithEvents cboListToneType As ComboBox
    Friend WithEvents Label32 As Label
    Friend WithEvents btnListEditCancel As Button
    Friend WithEvents btnListEditApply As Button
    Friend WithEvents txtListRxFreq As TextBox
    Friend WithEvents cboListRxMode As ComboBox
    Friend WithEvents cboEditListHeader As ComboBox
    Friend WithEvents btnListEditOk As Button
    Friend WithEvents chkListPriority As CheckBox
    Friend WithEvents Label53 As Label
    Friend WithEvents cboBTType As ComboBox
    Friend WithEvents picScope As PictureBox
    Friend WithEvents btnScopeHold As Button
    Friend WithEvents pnlScope As Panel
    Friend WithEvents hscLogEditSelect As HScrollBar
    Friend WithEvents chkAFC As CheckBox

    ' Form variables
    Private messageWindow As myMessageWindow

    ''' <summary>
    ''' Public fields on the form can be read and written by any code holding the form instance, so
    ''' their values can change outside this class's own methods.
    ''' </summary>
    Public stVersion As String
    ''' <summary>
    ''' The array is Nothing until it is assigned or ReDim'd, so reading Length before that throws.
    ''' </summary>
    Private port_list() As Byte

    ''' <summary>
    ''' Integer fields start at 0 until assigned, so code that reads them before setup gets 0 rather
    ''' than an error.
    ''' </summary>
    Private vfoBandA As Integer
    Private vfoBandB As Integer
    ''' <summary>
    ''' oldBand starts as Nothing. VB's = treats Nothing as "", so a first comparison of oldBand =
    ''' "" is True, while calling a method on it throws.
    ''' </summary>
    Private oldBand As String

    ''' <summary>
    ''' Declared without New, these reference fields hold Nothing until assigned. Reading Count or
    ''' an item before then raises NullReferenceException.
    ''' </summary>
    Private bandLow As ArrayList
    ''' <summary>
    ''' ArrayList stores Object, so each item read from these lists is converted where it is used. A
    ''' stored string that is not numeric raises InvalidCastException when treated as a number.
    ''' </summary>
    Private bandSpan As ArrayList

    ''' <summary>
    ''' Valid indexes run from 0 to Count - 1. With three items, index 3 throws
    ''' ArgumentOutOfRangeException rather than returning Nothing.
    ''' </summary>
    Private vfoFreqA As ArrayList
    Private vfoFreqB As ArrayList
    Private vfoModeA As ArrayList
    Private vfoModeB As ArrayList

    ''' <summary>
    ''' Nothing in ArrayList links these three lists. Code that reads index i from each relies on
    ''' all three being filled and cleared together so their Counts match.
    ''' </summary>
    Private beaconCall As ArrayList
    Private beaconLoc As ArrayList
    Private beaconFreq As ArrayList
    ''' <summary>
    ''' As an Integer it starts at 0. Wherever it is used as an index into lists, it must stay below
    ''' their Count.
    ''' </summary>
    Private inBeaconPtr As Integer

    ''' <summary>
    ''' As with the three lists above, reading one index from each of these relies on their Counts
    ''' staying equal.
    ''' </summary>
    Private btnBarFreq As ArrayList
    Private btnBarMode As ArrayList
    Private btnBarTone As ArrayList

    ''' <summary>
    ''' IndexOf and Contains compare with Object.Equals, so a boxed Integer 5 is not found among
    ''' boxed Double 5.0 values. A search value must have the same type as the stored items to
    ''' match.
    ''' </summary>
    Private toneTbl847 As ArrayList

    ''' <summary>
    ''' Both tables are Nothing until created. Binding a grid or adding rows before that raises
    ''' NullReferenceException.
    ''' </summary>
    Private freqList As DataTable
    ''' <summary>
    ''' A new table has Rows.Count 0, and Rows(0) on it throws IndexOutOfRangeException, so reading
    ''' a first row needs an empty check.
    ''' </summary>
    Private logList As DataTable

    ''' <summary>
    ''' These fields hold Nothing until a socket is assigned. A Socket cannot be connected again
    ''' after Close, so reconnecting needs a new instance stored here.
    ''' </summary>
    Private socDX As Socket
    ''' <summary>
    ''' Socket.Receive blocks until data arrives. Reading Available first returns the number of
    ''' bytes ready now, which lets a Tick take data without stalling the UI thread. Available
    ''' throws ObjectDisposedException once the socket is closed.
    ''' </summary>
    Private socRadio As Socket

    ''' <summary>
    ''' Public fields below start at their type defaults: 0 for numbers, False for Booleans, and
    ''' Nothing for strings. VB's &amp; and = treat a Nothing string as empty, but calling a member
    ''' such as Length on it throws.
    ''' </summary>
    Public stRxBuff As String
    Public regKey As String
    Public boTimeout As Boolean
    Public boDelayTimeout As Boolean
    Public stRxType As String
    Public inExpectedRx As Integer
    Public inScanning As Integer
    Public inSliderRes As Integer
    Public inOldBand As Integer
    Public stRadioModel As String
    Public inTimeOutCntr As Integer
    Public boInitialCall As Boolean
    Public boLogModified As Boolean
    Public boListModified As Boolean
    Public inDemoCntr As Integer
    Public inScanSpeed As Integer
    Public inScanOnSignal As Integer
    Public inScanPause As Integer
    Public inSMtrThreshold As Integer
    Public stEndTrigger As String
    Public inPollSpeed As Integer
    Public stScanNote As String
    ''' <summary>
    ''' Byte holds 0 to 255. Under VB's default overflow checking, assigning a larger Integer here
    ''' raises OverflowException instead of wrapping.
    ''' </summary>
    Public inIcomAdrs As Byte
    Public stHostAdrs As String
    ''' <summary>
    ''' Held as text, the port needs parsing before use. An IPEndPoint rejects any value outside 0
    ''' to 65535 with ArgumentOutOfRangeException, so "70000" converts to an Integer yet fails
    ''' there.
    ''' </summary>
    Public stHostPort As String
    Public boComMode As Boolean
    Public stListFileName As String
    Public stLogFileName As String
    Public stDXLogFileName As String
    Public stDXCall As String
    Public inMaxHistoryTimer As Integer
    Public inHistoryTimer As Integer
    Public inDTMFTimer As Integer
    Public inUnsquelched As Integer
    Public inIcom As Integer
    Public inKen As Integer
    Public inYaesu As Integer
    Public inScanBand As Integer
    Public inScanRange As Integer
    Public inScanRangeEdit As Integer
    Public inScanHistory As Integer
    Public inScanList As Integer
    Public inScanListPriority As Integer
    Public inScanDXClstr As Integer
    Public inScanBeacon As Integer
    Public inScanScope As Integer
    Public inScanSeek As Integer
    ''' <summary>
    ''' Windows CE has no current directory, so any path built for file access must be absolute
    ''' rather than relative.
    ''' </summary>
    Public stRootPath As String
    Public stDefaultName As String
    Public stDefaultNote As String
    Public stLastLogPower As String

    ''' <summary>
    ''' A DataGridTableStyle only takes effect when its MappingName equals the name of the table
    ''' bound as the grid's data source. If that table name changes and the style's does not, the
    ''' grid falls back to default columns.
    ''' </summary>
    Public grdListStyle As DataGridTableStyle
    Public grdLogStyle As DataGridTableStyle

    ''' <summary>
    ''' DataTable.NewRow returns a row with the table's columns that is not yet in Rows. It appears
    ''' in a bound grid only after Rows.Add, and adding the same row a second time throws
    ''' ArgumentException.
    ''' </summary>
    Public newRow As DataRow

    Public stPCRReply As String
    ''' <summary>
    ''' Like the private lists, this is Nothing until an ArrayList is assigned. Because it is
    ''' Public, other code can replace it, so a reference kept elsewhere may still point at the old
    ''' list.
    ''' </summary>
    Public arPCRScope As ArrayList
    Public inPCRScopeSamples As Integer
    Public inScopeCntr As Integer
    Public boStreaming As Boolean

    Public inScrnHeight As Integer

    ''' <summary>
    ''' On Windows CE these entry points live in coredll.dll. ByRef passes the structure's address,
    ''' so SYSTEMTIME must lay out its eight 16-bit fields in the native order: year, month, day of
    ''' week, day, hour, minute, second, milliseconds. GetSystemTime fills that structure with UTC,
    ''' not local time.
    ''' </summary>
    Public Declare Sub GetSystemTime Lib "coredll.dll" (ByRef lpSystemTime As SYSTEMTIME)
    ''' <summary>
    ''' SetSystemTime also takes UTC. A local time passed unconverted shifts the clock by the zone
    ''' offset: in a UTC+2 zone, setting 14:00 as-is makes the clock read 16:00 local afterwards.
    ''' The UInt32 result is the Win32 BOOL, so zero means the clock was left unchanged.
    ''' </summary>
    Public Declare Function SetSystemTime Lib "coredll.dll" (ByRef lpSystemTime As SYSTEMTIME) As UInt32


End Class
