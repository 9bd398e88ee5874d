' Stand-in for the Icom PCR1000 receiver: its command set, tuned state, status records and band scope.
' The only signals it "hears" are those given on the command line.

Imports System.Collections.Generic
Imports System.Text

''' <summary>A carrier given on the command line as Hz:S.</summary>
Public Class Carrier
    Public Hz As Long
    Public SUnit As Integer

    ''' <summary>The byte level of S-unit s is s*16+8, at most 255, so its high hex digit is s.</summary>
    Public ReadOnly Property Level As Integer
        Get
            Return Math.Min(SUnit * 16 + 8, 255)
        End Get
    End Property
End Class

Public Class Radio
    ''' <summary>Valid two-digit modes: LSB, USB, AM, CW, FM, WFM.</summary>
    Private Shared ReadOnly Modes() As String = {"00", "01", "02", "03", "05", "06"}
    ''' <summary>Half the bandwidth of filters 00-04 (2.8k, 6k, 15k, 50k, 230k), in Hz.</summary>
    Private Shared ReadOnly HalfWidth() As Long = {1400, 3000, 7500, 25000, 115000}
    ''' <summary>Level registers a J command may set.</summary>
    Private Shared ReadOnly Registers() As String = {"40", "41", "43", "45", "46", "47", "51", "80", "81", "82", "83"}

    Public Carriers As New List(Of Carrier)
    ''' <summary>DTMF digits as the radio codes them (0-9, A-D, E for *, F for #).</summary>
    Public DtmfCodes As String = ""

    ' The tuned state is kept across connections.
    Public FreqHz As Long = 0
    Public Mode As String = "05"
    Public Filter As Integer = 2

    ' The rest is reset for each new connection.
    Public PowerOn As Boolean
    Public Reporting As Boolean
    Public ScopeOn As Boolean
    Public ScopeStep As Long
    Private Levels As New Dictionary(Of String, Integer)
    Private Dtmf As New Queue(Of Char)
    Private Rnd As New Random()

    Public Sub Reset()
        PowerOn = False
        Reporting = False
        ScopeOn = False
        ScopeStep = 0
        Levels.Clear()
        For Each r As String In Registers
            Levels(r) = 0
        Next
        Levels("43") = &H80
        Dtmf.Clear()
        For Each c As Char In DtmfCodes
            Dtmf.Enqueue(c)
        Next
    End Sub

    ''' <summary>Answers one command line; returns the reply lines with CR LF, or "" for none.</summary>
    Public Function Handle(ByVal cmd As String) As String
        Dim c As String = cmd.ToUpperInvariant()
        Select Case c
            Case "H101"
                PowerOn = True
                Return Ack(True)
            Case "H100"
                PowerOn = False
                Return Ack(True)
            Case "H1?"
                Return Line(If(PowerOn, "H101", "H100"))
            Case "G300"
                Reporting = False
                Return Ack(True)
            Case "G301"
                ' G301 itself is not answered.
                Reporting = True
                Return ""
            Case "G4?"
                Return Line("G410")
            Case "GE?"
                Return Line("GE09")
            Case "GD?"
                Return Line("GD01")
            Case "I0?"
                Return Line(Squelch())
            Case "I1?"
                Return Line(SignalRecord())
            Case "I2?"
                Return Line(Centre())
            Case "I3?"
                Return Line(DtmfRecord())
        End Select
        If c.StartsWith("K0") Then Return Ack(Tune(c))
        If c.StartsWith("J") Then Return Ack(SetLevel(c))
        If c.StartsWith("ME0000") Then Return Ack(SetScope(c))
        Return Ack(False)
    End Function

    ''' <summary>Set commands get G000/G001, but nothing while status reporting is on.</summary>
    Private Function Ack(ByVal ok As Boolean) As String
        If Reporting Then Return ""
        Return Line(If(ok, "G000", "G001"))
    End Function

    Private Shared Function Line(ByVal text As String) As String
        Return text & vbCrLf
    End Function

    Private Shared Function Hex2(ByVal n As Integer) As String
        Return n.ToString("X2")
    End Function

    Private Shared Function AllDigits(ByVal s As String) As Boolean
        If s.Length = 0 Then Return False
        For Each ch As Char In s
            If ch < "0"c OrElse ch > "9"c Then Return False
        Next
        Return True
    End Function

    Private Shared Function IsHex2(ByVal s As String) As Boolean
        Return s.Length = 2 AndAlso Uri.IsHexDigit(s(0)) AndAlso Uri.IsHexDigit(s(1))
    End Function

    ''' <summary>K0 + 10-digit Hz + mode + filter + 00, 18 characters in all.</summary>
    Private Function Tune(ByVal c As String) As Boolean
        If c.Length <> 18 OrElse Not AllDigits(c.Substring(2)) Then Return False
        Dim m As String = c.Substring(12, 2)
        Dim f As Integer = CInt(c.Substring(14, 2))
        If Array.IndexOf(Modes, m) < 0 OrElse f > 4 OrElse c.Substring(16, 2) <> "00" Then Return False
        FreqHz = CLng(c.Substring(2, 10))
        Mode = m
        Filter = f
        Return True
    End Function

    ''' <summary>J + register + two hex digits.</summary>
    Private Function SetLevel(ByVal c As String) As Boolean
        If c.Length <> 5 Then Return False
        Dim r As String = c.Substring(1, 2)
        If Array.IndexOf(Registers, r) < 0 OrElse Not IsHex2(c.Substring(3, 2)) Then Return False
        Levels(r) = Convert.ToInt32(c.Substring(3, 2), 16)
        Return True
    End Function

    ''' <summary>ME0000 + 1 + span (10 digits) + step (10 digits) turns the scope on; ME0000 + 0 turns it off.</summary>
    Private Function SetScope(ByVal c As String) As Boolean
        If c.Length >= 7 AndAlso c(6) = "0"c Then
            If ScopeOn Then Program.Log("scope off")
            ScopeOn = False
            Return True
        End If
        If c.Length <> 27 OrElse c(6) <> "1"c OrElse Not AllDigits(c.Substring(7)) Then Return False
        Dim span As Long = CLng(c.Substring(7, 10))
        Dim stepHz As Long = CLng(c.Substring(17, 10))
        If stepHz <= 0 Then Return False
        If Not ScopeOn Then Program.Log("scope on span=" & span & " step=" & stepHz)
        ScopeOn = True
        ScopeStep = stepHz
        Return True
    End Function

    ''' <summary>The strongest carrier within half the filter bandwidth of the tuned frequency, or Nothing.</summary>
    Private Function OnCarrier() As Carrier
        Dim best As Carrier = Nothing
        For Each k As Carrier In Carriers
            If Math.Abs(k.Hz - FreqHz) <= HalfWidth(Filter) Then
                If best Is Nothing OrElse k.Level > best.Level Then best = k
            End If
        Next
        Return best
    End Function

    ''' <summary>Squelch is open on a carrier whose level is above the J41 setting.</summary>
    Private Function SquelchOpen() As Boolean
        Dim k As Carrier = OnCarrier()
        Return k IsNot Nothing AndAlso k.Level > Levels("41")
    End Function

    Private Function Squelch() As String
        Return "I0" & If(SquelchOpen(), "07", "04")
    End Function

    ''' <summary>Off any carrier the signal is noise 00-08 (high hex digit 0).</summary>
    Private Function SignalRecord() As String
        Dim k As Carrier = OnCarrier()
        Return "I1" & Hex2(If(k Is Nothing, Rnd.Next(0, 9), k.Level))
    End Function

    ''' <summary>80 centred (or no carrier), 70 carrier below the tuned frequency, 90 above.</summary>
    Private Function Centre() As String
        Dim k As Carrier = OnCarrier()
        If k Is Nothing OrElse k.Hz = FreqHz Then Return "I280"
        Return If(k.Hz < FreqHz, "I270", "I290")
    End Function

    ''' <summary>One pending DTMF digit per record, only while the squelch is open.</summary>
    Private Function DtmfRecord() As String
        If Dtmf.Count > 0 AndAlso SquelchOpen() Then Return "I31" & Dtmf.Dequeue()
        Return "I300"
    End Function

    ''' <summary>The records sent every 100 ms while reporting is on: I0, I1, I2 in FM, I3 when a digit is due.</summary>
    Public Function StatusRecords() As String
        Dim sb As New StringBuilder()
        sb.Append(Line(Squelch()))
        sb.Append(Line(SignalRecord()))
        If Mode = "05" Then sb.Append(Line(Centre()))
        If Dtmf.Count > 0 AndAlso SquelchOpen() Then sb.Append(Line(DtmfRecord()))
        Return sb.ToString()
    End Function

    ''' <summary>One sweep: 16 NE1 records of 16 samples; bin i covers tuned - 128*step + i*step.</summary>
    Public Function Sweep() As String
        Dim sb As New StringBuilder()
        For r As Integer = 0 To 15
            sb.Append("NE1").Append(Hex2(r * 16))
            For j As Integer = 0 To 15
                Dim binHz As Long = FreqHz + (r * 16 + j - 128) * ScopeStep
                sb.Append(Hex2(Sample(binHz)))
            Next
            sb.Append(vbCrLf)
        Next
        Return sb.ToString()
    End Function

    ''' <summary>A bin within step/2 of a carrier shows its level; other bins a noise floor of 02-08.</summary>
    Private Function Sample(ByVal binHz As Long) As Integer
        Dim v As Integer = Rnd.Next(2, 9)
        For Each k As Carrier In Carriers
            If Math.Abs(k.Hz - binHz) * 2 <= ScopeStep Then v = Math.Max(v, k.Level)
        Next
        Return v
    End Function
End Class
