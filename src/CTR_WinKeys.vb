' Handles the form's hardware keys, screen layout and Bluetooth settings, and plays sounds.
' RegisterHKeys registers the KeysHardware keys as system hot keys for a window handle.
' myMessageWindow receives the resulting WM_HOTKEY messages and passes the key code to the form's
' ButtonPressed. UnRegisterRecordKey only acts after RegisterRecordKey has stored a handle in the
' shared field. A housekeeping timer compares the form height with inScrnHeight and calls
' SetDisplayMode, which lays the controls out for landscape or portrait and records the new
' height. Sound plays a wave file through the PlaySound declaration it inherits from Helpers.
Imports System.Drawing.Color
Imports SerialNet
Imports System.data
Imports System.Data.SqlClient
Imports Microsoft.WindowsCE.Forms
Imports SerialNet.SerialCommSelect

Partial Public Class CTR
    Inherits System.Windows.Forms.Form

#Region " Win Keys "

    ''' <summary>
    ''' Receives messages for the handle given to RegisterRecordKey; a hot key's WParam carries the
    ''' id it was registered with, which is the KeysHardware code itself.
    ''' </summary>
    Public Class myMessageWindow
        Inherits MessageWindow
        Private mainForm As CTR
        Public Sub New(ByVal mainForm As CTR)
            Me.mainForm = mainForm
        End Sub
        Public Const WM_HOTKEY As Integer = &H312
        ''' <summary>
        ''' Only WM_HOTKEY is consumed here; every other message goes on to the base handler so
        ''' normal processing continues.
        ''' </summary>
        Protected Overrides Sub WndProc(ByRef msg As Microsoft.WindowsCE.Forms.Message)

            Select Case msg.Msg
                Case WM_HOTKEY
                    'Determine which key changed
                    mainForm.ButtonPressed(msg.WParam.ToInt32)
                Case Else
                    MyBase.WndProc(msg)
            End Select

        End Sub
    End Class

    ''' <summary>
    ''' Sequential layout keeps the eight 16-bit fields in their declared order, the shape a native
    ''' SYSTEMTIME has when marshalled.
    ''' </summary>
    <System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential)> _
    Public Structure SYSTEMTIME
        Public wYear As UInt16
        Public wMonth As UInt16
        Public wDayOfWeek As UInt16
        Public wDay As UInt16
        Public wHour As UInt16
        Public wMinute As UInt16
        Public wSecond As UInt16
        Public wMilliseconds As UInt16
    End Structure


    ''' <summary>
    ''' Registers the KeysHardware keys as hot keys of the message window, with the key code as the
    ''' id, so the OS sends WM_HOTKEY for them; the hardware buttons are first freed from the shell.
    ''' </summary>
    Public Class RegisterHKeys
        Private Declare Function RegisterHotKey Lib "coredll.dll" (ByVal hWnd As IntPtr, ByVal id As Integer, ByVal fsModifiers As Integer, ByVal vk As Integer) As Integer
        Private Declare Function UnregisterHotKey Lib "coredll.dll" (ByVal hWnd As IntPtr, ByVal id As Integer) As Integer
        Private Declare Function UnregisterFunc1 Lib "coredll.dll" (ByVal fsModifiers As Integer, ByVal id As Integer) As Integer
        ''' <summary>
        ''' Handle from the last registration; IntPtr.Zero means no keys are currently registered.
        ''' </summary>
        Private Shared hWndKeys As IntPtr

        ''' <summary>
        ''' The hardware buttons 1-4 come with the Windows modifier; "windows" and "none" are no keys.
        ''' </summary>
        Public Shared Sub RegisterRecordKey(ByVal hWnd As IntPtr)
            Dim inModifier As Integer
            hWndKeys = hWnd
            ' Example: hwBtn2 (194) is at least hwBtn1 (193), so it is registered with modifier 8
            ' (windows), while upBtn (38) gets modifier 0.
            For Each key As KeysHardware In [Enum].GetValues(GetType(KeysHardware))
                If key <> KeysHardware.windows And key <> KeysHardware.none Then
                    inModifier = 0
                    If key >= KeysHardware.hwBtn1 Then inModifier = KeysHardware.windows
                    UnregisterFunc1(inModifier, key)
                    RegisterHotKey(hWnd, key, inModifier, key)
                End If
            Next
        End Sub

        Public Shared Sub UnRegisterRecordKey()
            ' A call before any registration, or a second call, returns here without touching the
            ' OS.
            If hWndKeys = IntPtr.Zero Then Exit Sub
            For Each key As KeysHardware In [Enum].GetValues(GetType(KeysHardware))
                If key <> KeysHardware.windows And key <> KeysHardware.none Then UnregisterHotKey(hWndKeys, key)
            Next
            ' Cleared so that a repeated call is a no-op.
            hWndKeys = IntPtr.Zero
        End Sub
    End Class

#End Region

    Private Sub SetDisplayMode()
        ' The static flag makes a nested call return at once while this call is still resizing the
        ' form and moving controls.
        Static the_guard As Boolean
        If the_guard = True Then Exit Sub
        the_guard = True
        With Me
            ' Only a width of exactly 320 counts as landscape; any other width, such as 480, falls
            ' to the portrait branch, which forces the form to 240 by 320.
            Select Case Me.Width
                Case 320 'Landscape
                    Me.Height = 240
                    btnLock.Left = 230
                    btnLock.Top = btnCtrlLog.Top
                    btnBtnBar.Left = 268
                    btnBtnBar.Top = btnLock.Top
                    cboModel.Left = 235
                    cboModel.Top = 125
                    cboRadio.Left = 235
                    cboRadio.Top = 145
                    lblNotes.Left = 233
                    lblNotes.Top = 52
                    lblNotes.Width = 70
                    lblNotes.Height = 57
                    grdLog.Width = 322
                    grdLog.Height = 142
                    grdList.Width = grdLog.Width
                    grdList.Height = grdLog.Height
                    pnlCallLookUp.Width = grdLog.Width
                    btnCallLookupExit.Left = 295
                    lstLog.Width = 310
                    lstLog.Height = 120
                    chkOnLine.Left = 243
                    chkOnLine.Top = 170
                    pnlLev.Width = 320
                    pnlLev.Height = 184
                    chkAGC.Left = 229
                    chkAGC.Top = 16
                    chkNB.Left = 268
                    chkNB.Top = 16
                    chkATT.Left = 229
                    chkATT.Top = 40
                    chkAFC.Left = 268
                    chkAFC.Top = 40
                    chkDTMF.Left = 229
                    chkDTMF.Top = 64
                    txtDTMF.Left = 229
                    txtDTMF.Top = 80
                    txtDTMF.Width = 76
                    txtDTMF.Height = 88

                Case Else

                    Me.Width = 240
                    Me.Height = 320

                    btnLock.Left = 10
                    btnLock.Top = 190
                    btnBtnBar.Left = 52
                    btnBtnBar.Top = 190
                    cboModel.Left = 164
                    cboModel.Top = 190
                    cboRadio.Left = 164
                    cboRadio.Top = 210
                    lblNotes.Left = 7
                    lblNotes.Top = 216
                    lblNotes.Width = 155
                    lblNotes.Height = 24
                    grdLog.Width = 242
                    grdLog.Height = 222
                    grdList.Width = 242
                    grdList.Height = 222
                    pnlCallLookUp.Width = 240
                    btnCallLookupExit.Left = pnlCallLookUp.Width - btnCallLookupExit.Width
                    lstLog.Width = 236
                    lstLog.Height = 170
                    chkOnLine.Left = 175
                    chkOnLine.Top = 249
                    pnlLev.Width = 240
                    pnlLev.Height = 248

                    chkAGC.Left = 16
                    chkAGC.Top = 192
                    chkNB.Left = 72
                    chkNB.Top = 192
                    chkATT.Left = 121
                    chkATT.Top = 192
                    chkAFC.Left = 176
                    chkAFC.Top = 192
                    chkDTMF.Left = 16
                    chkDTMF.Top = 216
                    txtDTMF.Left = 72
                    txtDTMF.Top = 214
                    txtDTMF.Width = 160
                    txtDTMF.Height = 20

            End Select

            ' Stored so the housekeeping timer can tell when the height no longer matches this
            ' layout.
            inScrnHeight = .Height
        End With

        Refresh()

        the_guard = False
    End Sub

    ''' <summary>
    ''' Polls for rotation or resizing; the static flag stops a tick that arrives while the previous
    ''' one is still running from re-entering.
    ''' </summary>
    Private Sub tmrHouseKeeping_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrHouseKeeping.Tick
        Static the_Guard As Boolean
        If the_Guard = True Then Exit Sub
        the_Guard = True

        ' HAS THE SCREEN SIZE BEEN CHANGED
        If inScrnHeight <> Me.Height Then SetDisplayMode()

        the_Guard = False

    End Sub

    Private Sub cboBTType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboBTType.SelectedIndexChanged

        With Me
            ' Re-enabled first so that leaving choice 2, which disables it, restores the menu; an
            ' index outside 0 to 2 changes nothing else.
            .mnuBaud.Enabled = True
            Select Case .cboBTType.SelectedIndex

                ' Choice 0 disables every Bluetooth setting, choice 1 enables them all, and choice
                ' 2 enables only the name, baud and save controls.
                Case 0
                    .txtBlueName.Enabled = False
                    .cboBlueBaud.Enabled = False
                    .cboBluePower.Enabled = False
                    .cboBlueTxPwr.Enabled = False
                    .btnBlueSave.Enabled = False

                Case 1
                    .txtBlueName.Enabled = True
                    .cboBlueBaud.Enabled = True
                    .cboBluePower.Enabled = True
                    .cboBlueTxPwr.Enabled = True
                    .btnBlueSave.Enabled = True

                Case 2
                    .txtBlueName.Enabled = True
                    .cboBlueBaud.Enabled = True
                    .cboBluePower.Enabled = False
                    .cboBlueTxPwr.Enabled = False
                    .btnBlueSave.Enabled = True
                    .mnuBaud.Enabled = False


            End Select

        End With

    End Sub

End Class


Public Class Sound

    Inherits Helpers

    Public Sub Play(ByVal strFileName As String)

        ' SND_FILENAME alone leaves SND_ASYNC unset, so the call waits until the sound has
        ' finished playing.
        PlaySound(strFileName, IntPtr.Zero, PlaySoundFlags.SND_FILENAME)

    End Sub

End Class

Public Class Helpers

    ''' <summary>
    ''' Values are combined with Or, for example SND_FILENAME Or SND_ASYNC.
    ''' </summary>
    <Flags()> Public Enum PlaySoundFlags
        SND_SYNC = 0
        SND_ASYNC = &H1
        SND_NODEFAULT = &H2
        SND_MEMORY = &H4
        SND_LOOP = &H8
        SND_NOSTOP = &H10
        SND_NOWAIT = &H2000
        SND_ALIAS = &H10000
        SND_ALIAS_ID = &H110000
        SND_FILENAME = &H20000
        SND_RESOURCE = &H40004
    End Enum

    ''' <summary>
    ''' Declared Public, so subclasses such as Sound can call it directly.
    ''' </summary>
    Public Declare Function PlaySound Lib "coredll.dll" (ByVal szSound As String, ByVal hMod As IntPtr, ByVal flags As PlaySoundFlags) As Integer

End Class
