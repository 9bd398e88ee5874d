' Stand-in for the QRZ.com call pages (http://www.qrz.com/db/<CALL>) that LookupDXCall reads.
' Usage: mono QRZ.exe <port> <datafile>    (an HTTP proxy on 127.0.0.1:<port> only)
' The program reaches it with the environment variable http_proxy=http://127.0.0.1:<port>/
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module QRZ

    ''' <summary>Call (upper case) to its lines: name, then up to three address lines.</summary>
    ReadOnly Calls As New Dictionary(Of String, List(Of String))

    Function Main(args() As String) As Integer
        Dim port As Integer
        If args.Length <> 2 OrElse Not Integer.TryParse(args(0), port) Then
            Console.Error.WriteLine("usage: mono QRZ.exe <port> <datafile>")
            Return 2
        End If
        LoadCalls(args(1))
        Dim listener As New TcpListener(IPAddress.Loopback, port)
        listener.Start()
        Log("QRZ stand-in listening on 127.0.0.1:" & port & " with " & Calls.Count & " calls")
        Do
            Dim conn As TcpClient = listener.AcceptTcpClient()
            Dim t As New Thread(Sub() Serve(conn))
            t.IsBackground = True
            t.Start()
        Loop
    End Function

    Sub Log(text As String)
        Console.WriteLine(text)
        Console.Out.Flush()
    End Sub

    ''' <summary>
    ''' Records are separated by blank lines: the call, the name, then up to three address
    ''' lines (more are ignored). Lines starting with # are comments.
    ''' </summary>
    Sub LoadCalls(path As String)
        Dim record As New List(Of String)
        For Each raw As String In File.ReadAllLines(path).Concat({""})
            Dim line As String = raw.Trim()
            If line.StartsWith("#") Then Continue For
            If line <> "" Then
                record.Add(line)
            ElseIf record.Count > 0 Then
                Calls(record(0).ToUpperInvariant()) = record.Skip(1).Take(4).ToList()
                record = New List(Of String)
            End If
        Next
    End Sub

    ''' <summary>One request per connection: read it, answer, close.</summary>
    Sub Serve(conn As TcpClient)
        Try
            Dim stream As NetworkStream = conn.GetStream()
            stream.ReadTimeout = 10000
            Dim reader As New StreamReader(stream, Encoding.ASCII)
            Dim requestLine As String = reader.ReadLine()
            If requestLine Is Nothing Then Return
            Log(requestLine)
            Do
                Dim header As String = reader.ReadLine()
                If String.IsNullOrEmpty(header) Then Exit Do
            Loop
            Dim parts() As String = requestLine.Split(" "c)
            Dim callsign As String = If(parts.Length >= 2, CallFromTarget(parts(1)), "")
            If callsign = "" Then
                Answer(stream, "404 Not Found", "<HTML><BODY>Not found</BODY></HTML>" & vbLf)
            Else
                Answer(stream, "200 OK", Page(callsign))
            End If
        Catch ex As Exception
            Log("error: " & ex.Message)
        Finally
            conn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The call from "http://www.qrz.com/db/CALL" (proxy form) or "/db/CALL"; "" for any
    ''' other host or path.
    ''' </summary>
    Function CallFromTarget(target As String) As String
        Dim path As String = target
        If target.StartsWith("http://", StringComparison.OrdinalIgnoreCase) Then
            Dim uri As Uri = Nothing
            If Not Uri.TryCreate(target, UriKind.Absolute, uri) Then Return ""
            If uri.Host.ToLowerInvariant() <> "www.qrz.com" OrElse uri.Port <> 80 Then Return ""
            path = uri.AbsolutePath
        End If
        If Not path.StartsWith("/db/", StringComparison.OrdinalIgnoreCase) Then Return ""
        Dim callsign As String = path.Substring(4)
        If callsign = "" OrElse callsign.Contains("/") Then Return ""
        Return callsign.ToUpperInvariant()
    End Function

    ''' <summary>
    ''' The page LookupDXCall parses, lines ended by LF: the call, then "MAILING(" whose text after
    ''' the next "&gt;" is a skipped line, the name and the address lines, ended by "&lt;P STYLE=".
    ''' A call not in the data file gets a page saying it is "not in our database".
    ''' </summary>
    Function Page(callsign As String) As String
        Dim sb As New StringBuilder
        sb.Append("<HTML>" & vbLf & "<HEAD><TITLE>" & callsign & " - QRZ stand-in</TITLE></HEAD>" & vbLf & "<BODY>" & vbLf)
        If Calls.ContainsKey(callsign) Then
            sb.Append("<H1>" & callsign & "</H1>" & vbLf)
            sb.Append("<P><B>MAILING(ADDRESS)</B> for " & callsign & vbLf)
            For Each line As String In Calls(callsign)
                sb.Append(line & vbLf)
            Next
            sb.Append("</P>" & vbLf)
            sb.Append("<P STYLE=""font-size:small"">Made-up data of the QRZ stand-in.</P>" & vbLf)
        Else
            sb.Append("<P>" & callsign & " is not in our database.</P>" & vbLf)
        End If
        sb.Append("</BODY>" & vbLf & "</HTML>" & vbLf)
        Return sb.ToString()
    End Function

    ''' <summary>Sends the status, Content-Length and Connection: close, then the body.</summary>
    Sub Answer(stream As NetworkStream, status As String, body As String)
        Dim content() As Byte = Encoding.UTF8.GetBytes(body)
        Dim head As String = "HTTP/1.1 " & status & vbCrLf &
            "Content-Type: text/html; charset=utf-8" & vbCrLf &
            "Content-Length: " & content.Length & vbCrLf &
            "Connection: close" & vbCrLf & vbCrLf
        Dim headBytes() As Byte = Encoding.ASCII.GetBytes(head)
        stream.Write(headBytes, 0, headBytes.Length)
        stream.Write(content, 0, content.Length)
        stream.Flush()
    End Sub

End Module
