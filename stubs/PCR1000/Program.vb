' Stand-in for the Icom PCR1000 at the far end of the serial line or of Host Adrs:Port:
' a TCP server on 127.0.0.1 only, serving one client after another.
' Usage: mono PCR1000.exe <port> [<Hz>:<S> ...] [--dtmf <digits>]

Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Module Program
    Private Radio As New Radio()
    Private Stream As NetworkStream
    Private Alive As Boolean

    ''' <summary>Every printed line is flushed at once, so a tester sees it.</summary>
    Public Sub Log(ByVal text As String)
        Console.Out.WriteLine(text)
        Console.Out.Flush()
    End Sub

    Function Main(ByVal args() As String) As Integer
        Dim port As Integer
        If args.Length < 1 OrElse Not Integer.TryParse(args(0), port) OrElse port < 1 OrElse port > 65535 Then Return Usage("bad or missing port")
        Dim i As Integer = 1
        While i < args.Length
            If args(i) = "--dtmf" Then
                If i + 1 >= args.Length Then Return Usage("--dtmf needs digits")
                Dim codes As String = DtmfCodes(args(i + 1))
                If codes Is Nothing Then Return Usage("DTMF digits are 0-9, A-D, * and #")
                Radio.DtmfCodes = codes
                i += 2
            Else
                Dim k As Carrier = ParseCarrier(args(i))
                If k Is Nothing Then Return Usage("bad signal " & args(i) & " (want Hz:S, S 1..15)")
                Radio.Carriers.Add(k)
                i += 1
            End If
        End While

        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Log("PCR1000 stand-in listening on 127.0.0.1:" & port)
        Do
            Serve(listener.AcceptTcpClient())
        Loop
    End Function

    Private Function Usage(ByVal why As String) As Integer
        Console.Error.WriteLine("PCR1000: " & why)
        Console.Error.WriteLine("usage: mono PCR1000.exe <port> [<Hz>:<S> ...] [--dtmf <digits>]")
        Return 2
    End Function

    ''' <summary>Hz:S with S 1..15 (10..15 are S9+10..S9+60).</summary>
    Private Function ParseCarrier(ByVal arg As String) As Carrier
        Dim parts() As String = arg.Split(":"c)
        Dim hz As Long, s As Integer
        If parts.Length <> 2 OrElse Not Long.TryParse(parts(0), hz) OrElse Not Integer.TryParse(parts(1), s) Then Return Nothing
        If hz < 0 OrElse s < 1 OrElse s > 15 Then Return Nothing
        Dim k As New Carrier()
        k.Hz = hz
        k.SUnit = s
        Return k
    End Function

    ''' <summary>The radio codes * as E and # as F; Nothing for any other character.</summary>
    Private Function DtmfCodes(ByVal digits As String) As String
        Dim sb As New StringBuilder()
        For Each ch As Char In digits.ToUpperInvariant()
            Select Case ch
                Case "0"c To "9"c, "A"c To "D"c : sb.Append(ch)
                Case "*"c : sb.Append("E"c)
                Case "#"c : sb.Append("F"c)
                Case Else : Return Nothing
            End Select
        Next
        Return sb.ToString()
    End Function

    ''' <summary>One connection: lines end at CR or LF, whatever chunks the bytes arrive in.</summary>
    Private Sub Serve(ByVal client As TcpClient)
        Log("client connected " & client.Client.RemoteEndPoint.ToString())
        Radio.Reset()
        Stream = client.GetStream()
        Alive = True

        Dim buf(1023) As Byte
        Dim cmd As New StringBuilder()
        Dim ticks As Integer = 0, due As Integer = Environment.TickCount + 100
        Try
            Do While Alive
                ' Commands that have come in are handled before the next records go out, as the
                ' radio reads its input before it reports: records sent after a K0 are for the new
                ' channel.
                If client.Client.Poll(Math.Max(0, due - Environment.TickCount) * 1000, SelectMode.SelectRead) Then
                    Dim n As Integer = Stream.Read(buf, 0, buf.Length)
                    If n <= 0 Then Exit Do
                    For j As Integer = 0 To n - 1
                        Dim ch As Char = ChrW(buf(j))
                        If ch = ControlChars.Cr OrElse ch = ControlChars.Lf Then
                            If cmd.Length > 0 Then Command(cmd.ToString())
                            cmd.Clear()
                        Else
                            cmd.Append(ch)
                        End If
                    Next
                Else
                    ticks += 1
                    Tick(ticks)
                    due = Environment.TickCount + 100
                End If
            Loop
        Catch ex As IOException
        Catch ex As SocketException
        Catch ex As ObjectDisposedException
        End Try

        Alive = False
        client.Close()
        Log("client disconnected")
    End Sub

    Private Sub Command(ByVal cmd As String)
        Log("RX " & cmd)
        Send(Radio.Handle(cmd))
    End Sub

    ''' <summary>Every 100 ms: status records while reporting is on; every 200 ms: a scope sweep while the scope is on.</summary>
    Private Sub Tick(ByVal n As Integer)
        Dim text As String = ""
        If Radio.Reporting Then text = Radio.StatusRecords()
        If Radio.ScopeOn AndAlso n Mod 2 = 0 Then text &= Radio.Sweep()
        Send(text)
    End Sub

    ''' <summary>A failed write ends the connection.</summary>
    Private Sub Send(ByVal text As String)
        If text.Length = 0 OrElse Not Alive Then Return
        Dim bytes() As Byte = Encoding.ASCII.GetBytes(text)
        Try
            Stream.Write(bytes, 0, bytes.Length)
        Catch ex As Exception
            Alive = False
        End Try
    End Sub
End Module
