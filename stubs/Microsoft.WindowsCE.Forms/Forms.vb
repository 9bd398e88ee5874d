' Stands in for Microsoft.WindowsCE.Forms of the .NET Compact Framework: InputPanel (the soft
' keyboard), MessageWindow and Message, with only the members CTR-Rcvr uses.
Imports System.Windows.Forms

''' <summary>The soft keyboard. There is none here, so Enabled is only kept.</summary>
Public Class InputPanel
    Public Property Enabled As Boolean
End Class

''' <summary>A window message as MessageWindow.WndProc gets it.</summary>
Public Structure Message
    Public HWnd As IntPtr
    Public Msg As Integer
    Public WParam As IntPtr
    Public LParam As IntPtr
    ''' <summary>The window's answer to the message.</summary>
    Public Result As IntPtr

    Public Shared Function Create(ByVal hWnd As IntPtr, ByVal msg As Integer, ByVal wparam As IntPtr, ByVal lparam As IntPtr) As Message
        Dim m As Message
        m.HWnd = hWnd
        m.Msg = msg
        m.WParam = wparam
        m.LParam = lparam
        Return m
    End Function
End Structure

''' <summary>
''' A hidden window whose messages go to the overridable WndProc. A key registered as a hot key
''' for Hwnd with coredll's RegisterHotKey, pressed anywhere in the program, arrives as WM_HOTKEY
''' with WParam = the hot key's id (LParam's high word = the key), and the program does not see
''' the key press.
''' </summary>
Public Class MessageWindow

    Private Const WM_KEYDOWN As Integer = &H100
    Private Const WM_HOTKEY As Integer = &H312

    ''' <summary>From the coredll stand-in: the id of the hot key with this virtual-key code for
    ''' the window, -1 when none.</summary>
    Private Declare Function HotKeyId Lib "coredll.dll" (ByVal hwnd As IntPtr, ByVal vk As Integer) As Integer

    Private ReadOnly window As HiddenWindow

    Public Sub New()
        window = New HiddenWindow(Me)
        window.Create()
        Application.AddMessageFilter(New HotKeys(Me))
    End Sub

    Public ReadOnly Property Hwnd As IntPtr
        Get
            Return window.Handle
        End Get
    End Property

    ''' <summary>Gets each message of the window; what it leaves goes to the default handling.</summary>
    Protected Overridable Sub WndProc(ByRef m As Message)
        Dim wm As System.Windows.Forms.Message = System.Windows.Forms.Message.Create(m.HWnd, m.Msg, m.WParam, m.LParam)
        window.Default(wm)
        m.Result = wm.Result
    End Sub

    Private Sub Deliver(ByRef wm As System.Windows.Forms.Message)
        Dim m As Message = Message.Create(wm.HWnd, wm.Msg, wm.WParam, wm.LParam)
        WndProc(m)
        wm.Result = m.Result
    End Sub

    ''' <summary>The native window: created hidden (no WS_VISIBLE) and of no size.</summary>
    Private Class HiddenWindow
        Inherits NativeWindow

        Private ReadOnly owner As MessageWindow

        Public Sub New(ByVal owner As MessageWindow)
            Me.owner = owner
        End Sub

        ''' <summary>Messages arrive already while the handle is made, so the owner must hold this first.</summary>
        Public Sub Create()
            Dim cp As New CreateParams()
            cp.Caption = ""
            CreateHandle(cp)
        End Sub

        Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
            owner.Deliver(m)
        End Sub

        Public Sub [Default](ByRef m As System.Windows.Forms.Message)
            DefWndProc(m)
        End Sub
    End Class

    ''' <summary>Turns a key press whose key is a hot key of the window into WM_HOTKEY, and eats it.</summary>
    Private Class HotKeys
        Implements IMessageFilter

        Private ReadOnly owner As MessageWindow

        Public Sub New(ByVal owner As MessageWindow)
            Me.owner = owner
        End Sub

        Public Function PreFilterMessage(ByRef m As System.Windows.Forms.Message) As Boolean Implements IMessageFilter.PreFilterMessage
            If m.Msg <> WM_KEYDOWN Then Return False
            Dim vk As Integer = m.WParam.ToInt32() And &HFFFF
            Dim id As Integer = HotKeyId(owner.Hwnd, vk)
            If id < 0 Then Return False
            Dim hot As Message = Message.Create(owner.Hwnd, WM_HOTKEY, New IntPtr(id), New IntPtr(vk << 16))
            owner.WndProc(hot)
            Return True
        End Function
    End Class

End Class
