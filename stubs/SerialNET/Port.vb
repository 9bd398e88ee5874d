' Stands in for the commercial SerialNET serial library (Port, License, Parity, StopBits,
' Handshake): only the members CTR-Rcvr calls, over the native serial calls of Mono's
' System.IO.Ports (MonoPosixHelper). SerialPort.Open itself cannot be used: it always sets DTR,
' which a pty (the serial line socat makes) refuses, so Open fails on every pty.
Imports System.IO
Imports System.Text
Imports System.Threading

Public Enum Parity
    None
    Odd
    Even
End Enum

Public Enum StopBits
    One
    Two
End Enum

Public Enum Handshake
    None
    XOnXOff
    RtsCts
End Enum

''' <summary>Only keeps the key; nothing checks it.</summary>
Public Class License
    Public Property LicenseKey As String
End Class

Public Class Port

    ''' <summary>Raised on the receiving thread with the bytes read, one char per byte (Latin-1).</summary>
    Public Event OnRead(ByVal Data As String)

    ' The native calls System.IO.Ports.SerialPort makes on Mono; -1 or False is a failure.
    Private Declare Function open_serial Lib "MonoPosixHelper" (ByVal portName As String) As Integer
    Private Declare Function set_attributes Lib "MonoPosixHelper" (ByVal fd As Integer, ByVal baudRate As Integer, ByVal parity As Ports.Parity, ByVal dataBits As Integer, ByVal stopBits As Ports.StopBits, ByVal handshake As Ports.Handshake) As Boolean
    Private Declare Function set_signal Lib "MonoPosixHelper" (ByVal fd As Integer, ByVal signal As Integer, ByVal value As Boolean) As Integer
    Private Declare Function poll_serial Lib "MonoPosixHelper" (ByVal fd As Integer, ByRef err As Integer, ByVal timeout As Integer) As Boolean
    Private Declare Function read_serial Lib "MonoPosixHelper" (ByVal fd As Integer, ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer) As Integer
    Private Declare Function write_serial Lib "MonoPosixHelper" (ByVal fd As Integer, ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer, ByVal timeout As Integer) As Integer
    Private Declare Function discard_buffer Lib "MonoPosixHelper" (ByVal fd As Integer, ByVal inputBuffer As Boolean) As Integer
    Private Declare Function close_serial Lib "MonoPosixHelper" (ByVal fd As Integer) As Integer

    Private Const SignalDtr As Integer = 8
    Private Const SignalRts As Integer = 16

    Private Shared ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)

    ''' <summary>The open device, -1 while closed. Only the receiving thread closes it.</summary>
    Private fd As Integer = -1
    Private reader As Thread

    Private baud As Integer = 9600
    Private dataBits As Integer = 8
    Private par As Parity = Parity.None
    Private stops As StopBits = StopBits.One
    Private hand As Handshake = Handshake.None
    Private dtrOn As Boolean
    Private rtsOn As Boolean

    ''' <summary>1-based: COM n is the device in SERIALNET_COMn, else /dev/ttyS(n-1). Used at the next open.</summary>
    Public Property ComPort As Integer = 1
    ''' <summary>Only stored.</summary>
    Public Property BufferSize As Integer
    ''' <summary>Only stored; the caller matches replies itself.</summary>
    Public Property StartTrigger As String = ""
    ''' <summary>Only stored.</summary>
    Public Property EndTrigger As String = ""

    ' The line settings below take effect at once on an open port, and at the next open otherwise.

    Public Property BaudRate As Integer
        Get
            Return baud
        End Get
        Set(ByVal value As Integer)
            baud = value
            ApplyLine()
        End Set
    End Property

    ''' <summary>Data bits.</summary>
    Public Property ByteSize As Integer
        Get
            Return dataBits
        End Get
        Set(ByVal value As Integer)
            dataBits = value
            ApplyLine()
        End Set
    End Property

    Public Property Parity As Parity
        Get
            Return par
        End Get
        Set(ByVal value As Parity)
            par = value
            ApplyLine()
        End Set
    End Property

    Public Property StopBits As StopBits
        Get
            Return stops
        End Get
        Set(ByVal value As StopBits)
            stops = value
            ApplyLine()
        End Set
    End Property

    Public Property Handshake As Handshake
        Get
            Return hand
        End Get
        Set(ByVal value As Handshake)
            hand = value
            ApplyLine()
        End Set
    End Property

    Public Property DTR As Boolean
        Get
            Return dtrOn
        End Get
        Set(ByVal value As Boolean)
            dtrOn = value
            ApplyLine()
        End Set
    End Property

    Public Property RTS As Boolean
        Get
            Return rtsOn
        End Get
        Set(ByVal value As Boolean)
            rtsOn = value
            ApplyLine()
        End Set
    End Property

    ''' <summary>True opens the port (throws when it cannot), False closes it; reads True while open.</summary>
    Public Property Enabled As Boolean
        Get
            Return fd <> -1
        End Get
        Set(ByVal value As Boolean)
            If value Then
                If fd = -1 Then Open()
            Else
                ' The receiving thread sees this and closes the device after its current wait.
                fd = -1
            End If
        End Set
    End Property

    ''' <summary>Chars to bytes, one byte per char; a char above &amp;HFF becomes "?".</summary>
    Public Shared Function StringToByteArray(ByVal s As String) As Byte()
        Return Latin1.GetBytes(s)
    End Function

    ''' <summary>Writes the chars as bytes; throws when the port is not open.</summary>
    Public Sub Write(ByVal data As String)
        Dim bytes() As Byte = StringToByteArray(data)
        If write_serial(OpenFd(), bytes, 0, bytes.Length, -1) = -1 Then Throw Failure("Cannot write to")
    End Sub

    ''' <summary>Discards what the driver holds for input; throws when not open. Write returns only
    ''' when its bytes are sent, so there is no output left to discard.</summary>
    Public Sub Purge(ByVal rx As Boolean, ByVal tx As Boolean)
        Dim f As Integer = OpenFd()
        If rx Then discard_buffer(f, True)
    End Sub

    Public Sub Dispose()
        Enabled = False
    End Sub

    Private Function OpenFd() As Integer
        Dim f As Integer = fd
        If f = -1 Then Throw New InvalidOperationException("COM" & ComPort & " is not open.")
        Return f
    End Function

    Private Function DeviceName() As String
        Dim name As String = Environment.GetEnvironmentVariable("SERIALNET_COM" & ComPort)
        If String.IsNullOrEmpty(name) Then name = "/dev/ttyS" & (ComPort - 1)
        Return name
    End Function

    Private Function Failure(ByVal what As String) As IOException
        Return New IOException(what & " COM" & ComPort & " (" & DeviceName() & "): " & New ComponentModel.Win32Exception(Runtime.InteropServices.Marshal.GetLastWin32Error()).Message)
    End Function

    Private Sub Open()
        ' The receiving thread of an earlier open may still be in its last wait.
        If reader IsNot Nothing Then reader.Join(1000)
        Dim f As Integer = open_serial(DeviceName())
        If f = -1 Then Throw Failure("Cannot open")
        If Not SetLine(f) Then
            Dim ex As IOException = Failure("Cannot set up")
            close_serial(f)
            Throw ex
        End If
        fd = f
        reader = New Thread(AddressOf Receive)
        reader.IsBackground = True
        reader.Name = "SerialNET COM" & ComPort
        reader.Start(f)
    End Sub

    Private Sub ApplyLine()
        Dim f As Integer = fd
        If f <> -1 AndAlso Not SetLine(f) Then Throw Failure("Cannot set up")
    End Sub

    ''' <summary>Rate, framing and handshake, then DTR and RTS (RTS is left to an RTS handshake).
    ''' A device without modem lines, such as a pty, refuses DTR and RTS; that is not a failure.</summary>
    Private Function SetLine(ByVal f As Integer) As Boolean
        If Not set_attributes(f, baud, PortParity(par), dataBits, PortStopBits(stops), PortHandshake(hand)) Then Return False
        set_signal(f, SignalDtr, dtrOn)
        If hand <> Handshake.RtsCts Then set_signal(f, SignalRts, rtsOn)
        Return True
    End Function

    ''' <summary>Waits for input in steps of 100 ms and raises OnRead for each chunk, until the port is
    ''' closed or the device fails (then the port counts as closed); then closes the device.</summary>
    Private Sub Receive(ByVal state As Object)
        Dim f As Integer = CInt(state)
        Dim buffer(4095) As Byte
        Dim err, count As Integer
        Do While Volatile.Read(fd) = f
            If poll_serial(f, err, 100) Then
                count = read_serial(f, buffer, 0, buffer.Length)
                ' Readable but nothing to read is a hang-up.
                If count <= 0 Then Exit Do
                If Volatile.Read(fd) = f Then RaiseEvent OnRead(Latin1.GetString(buffer, 0, count))
            ElseIf err = -1 Then
                Exit Do
            End If
        Loop
        Interlocked.CompareExchange(fd, -1, f)
        close_serial(f)
    End Sub

    Private Shared Function PortParity(ByVal value As Parity) As Ports.Parity
        Select Case value
            Case Parity.Odd : Return Ports.Parity.Odd
            Case Parity.Even : Return Ports.Parity.Even
            Case Else : Return Ports.Parity.None
        End Select
    End Function

    Private Shared Function PortStopBits(ByVal value As StopBits) As Ports.StopBits
        If value = StopBits.Two Then Return Ports.StopBits.Two
        Return Ports.StopBits.One
    End Function

    Private Shared Function PortHandshake(ByVal value As Handshake) As Ports.Handshake
        Select Case value
            Case Handshake.XOnXOff : Return Ports.Handshake.XOnXOff
            Case Handshake.RtsCts : Return Ports.Handshake.RequestToSend
            Case Else : Return Ports.Handshake.None
        End Select
    End Function

End Class
