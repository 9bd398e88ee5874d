' Stand-in for the DX cluster (a telnet server) that CTR-Rcvr connects to from the DX tab.
' Usage: mono DXCluster.exe <port>    (listens on 127.0.0.1:<port> only)
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module DXCluster

    Const NodeCall As String = "DXSTUB"
    ''' <summary>SHOW/FDX lists at most this many spots.</summary>
    Const MaxHistory As Integer = 10

    ReadOnly Clients As New List(Of Client)
    ReadOnly History As New List(Of String)
    ReadOnly Gate As New Object

    ''' <summary>One connected telnet user. Send may be called from any thread.</summary>
    Class Client
        Public Conn As TcpClient
        Public Stream As NetworkStream
        Public LoginCall As String = ""

        Public Sub Send(text As String)
            Dim bytes() As Byte = Encoding.ASCII.GetBytes(text)
            SyncLock Me
                Stream.Write(bytes, 0, bytes.Length)
            End SyncLock
        End Sub
    End Class

    Function Main(args() As String) As Integer
        Dim port As Integer
        If args.Length <> 1 OrElse Not Integer.TryParse(args(0), port) Then
            Console.Error.WriteLine("usage: mono DXCluster.exe <port>")
            Return 2
        End If
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Log("DXCluster stand-in listening on 127.0.0.1:" & port)
        Do
            Dim c As New Client
            c.Conn = listener.AcceptTcpClient()
            c.Stream = c.Conn.GetStream()
            Dim t As New Thread(Sub() Serve(c))
            t.IsBackground = True
            t.Start()
        Loop
    End Function

    ''' <summary>Prints a line to stdout at once.</summary>
    Sub Log(text As String)
        Console.WriteLine(text)
        Console.Out.Flush()
    End Sub

    ''' <summary>Login, then one command per line until BYE or the client goes.</summary>
    Sub Serve(c As Client)
        Try
            Dim reader As New StreamReader(c.Stream, Encoding.ASCII)
            c.Send("Welcome to " & NodeCall & ", a stand-in DX cluster" & vbCrLf & "login: ")
            Do
                Dim line As String = reader.ReadLine()
                If line Is Nothing Then Exit Do
                line = Clean(line)
                Log("< " & If(c.LoginCall = "", "(login)", c.LoginCall) & ": " & line)
                If c.LoginCall = "" Then
                    ' The first non-empty line is the login call.
                    If line = "" Then
                        c.Send("login: ")
                        Continue Do
                    End If
                    c.LoginCall = line.Split(" "c)(0).ToUpperInvariant()
                    SyncLock Gate
                        Clients.Add(c)
                    End SyncLock
                    c.Send("Hello " & c.LoginCall & ", this is " & NodeCall & vbCrLf)
                ElseIf Not Command(c, line) Then
                    Exit Do
                End If
                c.Send(c.LoginCall & " de " & NodeCall & " >" & vbCrLf)
            Loop
        Catch ex As Exception
            Log("- " & c.LoginCall & ": " & ex.Message)
        End Try
        SyncLock Gate
            Clients.Remove(c)
        End SyncLock
        c.Conn.Close()
        Log("- " & If(c.LoginCall = "", "(login)", c.LoginCall) & " disconnected")
    End Sub

    ''' <summary>Drops control characters (telnet noise) and outer spaces.</summary>
    Function Clean(line As String) As String
        Dim sb As New StringBuilder
        For Each ch As Char In line
            If AscW(ch) >= 32 AndAlso AscW(ch) < 127 Then sb.Append(ch)
        Next
        Return sb.ToString().Trim()
    End Function

    ''' <summary>Runs one command line; False means the client said BYE.</summary>
    Function Command(c As Client, line As String) As Boolean
        Dim words() As String = line.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        If words.Length = 0 Then Return True
        Select Case words(0).ToUpperInvariant()
            Case "DX"
                PostSpot(c, words)
            Case "SHOW/FDX"
                SyncLock Gate
                    For Each spot As String In History
                        c.Send(spot)
                    Next
                End SyncLock
            Case "BYE"
                c.Send("73 de " & NodeCall & vbCrLf)
                Return False
            Case Else
                c.Send("Unknown command: " & words(0) & vbCrLf)
        End Select
        Return True
    End Function

    ''' <summary>DX freq(kHz) call [note...]: sends the spot line to every logged-in client.</summary>
    Sub PostSpot(c As Client, words() As String)
        Dim kHz As Double
        If words.Length < 3 OrElse Not Double.TryParse(words(1), NumberStyles.Float, CultureInfo.InvariantCulture, kHz) Then
            c.Send("Usage: DX <freq kHz> <call> <note>" & vbCrLf)
            Return
        End If
        ' The program reads columns 17-19 as whole MHz: 1000.0 to 999999.9 kHz fit.
        kHz = Math.Round(kHz, 1)
        If kHz < 1000 OrElse kHz >= 1000000 Then
            c.Send("Frequency out of range (1000.0 to 999999.9 kHz)" & vbCrLf)
            Return
        End If
        Dim note As String = String.Join(" ", words, 3, words.Length - 3)
        Dim spot As String = SpotLine(c.LoginCall, kHz, words(2).ToUpperInvariant(), note, DateTime.UtcNow)
        SyncLock Gate
            History.Add(spot)
            If History.Count > MaxHistory Then History.RemoveAt(0)
            For Each other As Client In Clients.ToArray()
                Try
                    other.Send(spot)
                    Log("> " & other.LoginCall & ": " & spot.TrimEnd())
                Catch ex As Exception
                    Log("- send to " & other.LoginCall & " failed: " & ex.Message)
                End Try
            Next
        End SyncLock
    End Sub

    ''' <summary>
    ''' Columns (1-based): 1-16 "DX de SPOTTER:" padded (spotter cut to 8 so a space is left
    ''' before the frequency), 17-24 kHz with one decimal right-aligned (17-19 = whole MHz),
    ''' 25-26 two spaces, 27-38 DX call padded, two spaces, 41-70 note (cut to 30), two spaces,
    ''' 73-77 time HHMMZ, then CR LF.
    ''' </summary>
    Function SpotLine(spotter As String, kHz As Double, dxCall As String, note As String, utc As DateTime) As String
        If spotter.Length > 8 Then spotter = spotter.Substring(0, 8)
        If note.Length > 30 Then note = note.Substring(0, 30)
        Return ("DX de " & spotter & ":").PadRight(16) &
            kHz.ToString("0.0", CultureInfo.InvariantCulture).PadLeft(8) & "  " &
            dxCall.PadRight(12) & "  " &
            note.PadRight(30) & "  " &
            utc.ToString("HHmm", CultureInfo.InvariantCulture) & "Z" & vbCrLf
    End Function

End Module
