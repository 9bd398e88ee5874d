' Keeps a telnet session to a DX cluster server, polls it on a timer, filters incoming spots by
' band, rewraps the text into short list items in lstLog and picks spot fields out of the selected
' item to tune, announce and look up the spotted station. DXClstrConn opens the session through
' DXSocConnect and turns on tmrSocDX; each tick then calls DXSocTxRx with no text, which reads
' whatever has arrived. tmrSocDX.Enabled doubles as the connected flag for the buttons and menus.
' lstLog.ValueMember carries a flag: it is non-empty while socket code changes the list and empty
' for a user's selection, and lstLog_SelectedIndexChanged acts differently on each. stDXCall is
' the call sign that the lookup, save and log editing handlers share.
Option Strict Off
Option Explicit On
Imports System

Imports System.Drawing
Imports System.Runtime
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D

Imports System.IO

Imports System.IO.Ports

Imports System.Net
Imports System.Net.Sockets
Imports System.Text


Partial Public Class CTR
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' DX spots received while unregistered; the demo allows 3.
    ''' </summary>
    Private cntDXSpots As Integer
    ''' <summary>
    ''' Re-entry guard for chkDXClstrScan4DX_CheckStateChanged; a CheckedChanged raised again while
    ''' that handler is still running returns at once.
    ''' </summary>
    Private blnScanChkBusy As Boolean
    ''' <summary>
    ''' The last DX call announced, so a repeated spot is not spoken again.
    ''' </summary>
    Private AnncCall As String = ""

#Region " DX Cluster Routines "
    ''' <summary>
    ''' Resolves server, opens a blocking TCP connection and stores the socket in socDX only if it
    ''' connects, so a failed attempt leaves socDX as it was. Errors are written to lstLog rather
    ''' than raised, and a DX-cluster scan in progress is stopped.
    ''' </summary>
    Private Sub DXSocConnect(ByVal server As String, ByVal port As Int32)
        server = Trim(server) 'remove trailing spaces
        Dim Address As IPAddress
        Dim errMsg As String
        Try
            Try
                Address = IPAddress.Parse(server)
            Catch
                Try
                    ' This handles the case of passing in a host name
                    Dim hostAdd As IPHostEntry = Dns.GetHostByName(server)
                    ' Only the first resolved address is tried.
                    Address = hostAdd.AddressList(0)
                Catch
                    MsgBox("Unable to resolve address " & server & vbCr & vbCr & _
                        "Click and hold this entry on the list to edit it.", MsgBoxStyle.OKOnly, _
                        "Address Error")
                    ' Jumps past both outer handlers but still reaches the line that clears the
                    ' ValueMember flag.
                    GoTo ExitSub
                End Try
            End Try
            Dim RemoteEP As New IPEndPoint(Address, port)
            Dim newSocket As New Socket(RemoteEP.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
            ' While this flag is non-empty, the list changes below reach
            ' lstLog_SelectedIndexChanged as socket activity rather than as a user selection.
            lstLog.ValueMember = "DXSOCCONNECT" 'provide method reference to socket calls
            newSocket.Connect(RemoteEP)
            If newSocket.Connected Then
                socDX = newSocket
                lstLog.Items.Add(">> " & DateTime.UtcNow)
                lstLog.Items.Add(">> Telnet session connected")
            End If
        Catch e As Net.Sockets.SocketException
            lstLog.Items.Add("SocketException caught!!!")
            errMsg = e.Message
            ' The message is split into items of up to 30 characters for the narrow list; a
            ' 75-character message gives items for characters 1-30, 31-60 and 61-75.
            lstLog.Items.Add("->" & Mid$(errMsg, 1, 30))
            If errMsg.Length > 30 Then
                lstLog.Items.Add("->" & Mid(errMsg, 31, 30))
            End If
            If errMsg.Length > 60 Then
                lstLog.Items.Add("->" & Mid(errMsg, 61, errMsg.Length))
            End If
            ' Selecting the last item scrolls the list to show the error.
            lstLog.SelectedIndex = lstLog.Items.Count - 1
            lstLog.Refresh()
            If cboScanType.SelectedIndex = inScanDXClstr Then
                Call SetScanMode(False)
            End If
        Catch e As Exception
            lstLog.Items.Add("Exception caught!!!")
            errMsg = e.Message
            lstLog.Items.Add("->" & Mid$(errMsg, 1, 30))
            If errMsg.Length > 30 Then
                lstLog.Items.Add("->" & Mid(errMsg, 31, 30))
            End If
            If errMsg.Length > 60 Then
                lstLog.Items.Add("->" & Mid(errMsg, 61, errMsg.Length))
            End If
            lstLog.SelectedIndex = lstLog.Items.Count - 1
            lstLog.Refresh()
            If cboScanType.SelectedIndex = inScanDXClstr Then
                Call SetScanMode(False)
            End If
        End Try
ExitSub:
        lstLog.ValueMember = "" 'clear method reference flag
    End Sub
    ''' <summary>
    ''' Connects socDX to the cluster chosen in cboDXClstrAdrs ("host" or "host:port", telnet port
    ''' 23 by default) and reads it with tmrSocDX, or closes it.
    ''' </summary>
    Private Sub DXClstrConn(ByVal connect As Boolean)
        Dim stAdrs As String = Trim(cboDXClstrAdrs.Text)
        Dim inPort As Integer = 23

        If connect Then
            If InStr(stAdrs, ":") > 0 Then
                ' For "host:7300" the port becomes 7300 and the host "host"; Val turns a
                ' non-numeric port into 0.
                inPort = Convert.ToInt32(Val(Mid(stAdrs, InStr(stAdrs, ":") + 1)))
                stAdrs = Mid(stAdrs, 1, InStr(stAdrs, ":") - 1)
            End If
            DXSocConnect(stAdrs, inPort)
            ' Success is read from socDX after the call, because DXSocConnect reports failure only
            ' in the list.
            If Not socDX Is Nothing AndAlso socDX.Connected Then
                tmrSocDX.Enabled = True
                With btnDXClstrConn
                    .Text = "Disconnect"
                    .BackColor = Color.Red
                    .ForeColor = Color.White
                End With
                btnDXClstrTx.Enabled = True
            End If
        Else
            ' The timer is stopped first, so no tick reads the socket while it is being closed.
            tmrSocDX.Enabled = False
            Try
                ' Any error from Shutdown or Close, including socDX never having been set, is
                ' ignored and the buttons are still reset.
                socDX.Shutdown(SocketShutdown.Both)
                socDX.Close()
                lstLog.Items.Add(">> Telnet session closed")
            Catch
            End Try
            With btnDXClstrConn
                .Text = "Connect"
                .BackColor = Color.LightGreen
                .ForeColor = Color.Black
            End With
            btnDXClstrTx.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Sends txt (when not empty) followed by CR LF, then reads at most 256 bytes that have already
    ''' arrived and adds them to lstLog and the DX log as wrapped lines. Finally it selects the
    ''' newest "DX de" spot added since the last selection, which makes lstLog_SelectedIndexChanged
    ''' act on it. The timer calls this with "" just to poll; the Tx button and menus pass cluster
    ''' commands.
    ''' </summary>
    Private Sub DXSocTxRx(ByVal txt As String)
        Dim GoodLine As String

        Dim asen As Encoding = Encoding.ASCII
        Dim ByteSourceText() As Byte = asen.GetBytes(txt)
        ' Holds 256 bytes, so a longer burst arrives over several ticks and a line can be split
        ' between two reads.
        Dim ByteRxString(255) As Byte
        Dim strRxString As String = Nothing
        ' Greatest width of one list item; longer text is wrapped onto continuation items.
        Const DXMSGLEN As Integer = 31

        Dim bytEOM() As Byte = New Byte() {13, 10}  'CR LF
        Dim k, rxed, cnt, DXChkPnt As Integer
        Dim stChr, tstStr As String

        'chk registration
        If Trim(regKey) = "" And cntDXSpots >= 3 Then
            MsgBox("This program is not registered." & vbCr & _
                   "It is limited to 3 DX spots." & vbCr & vbCr & _
                   "To register this program, visit" & vbCr & _
                   "www.jalnovan.example" _
                   , MsgBoxStyle.OKOnly, _
                   "DEMO VERSION LIMIT")
            Call DXClstrConn(False)
            GoTo NoNcs
        End If

        lstLog.ValueMember = "DXSOCTXRX" 'provide method reference to socket calls

        If ByteSourceText.Length > 0 Then
            socDX.Send(ByteSourceText, ByteSourceText.Length, 0)
            socDX.Send(bytEOM, bytEOM.Length, 0)
            lstLog.Items.Add("Tx: " & txt)
            Call Save2DXLog("Tx: " & txt, True)
            Application.DoEvents()
        End If

        lstLog.ValueMember = "DXSOCTXRX" 'provide method reference to socket calls
        ' When nothing is waiting, the method ends here; any text was already sent above.
        If socDX.Available <= 0 Then GoTo SkipScan
        k = socDX.Receive(ByteRxString, ByteRxString.Length, 0)
        If k <= 0 Then GoTo SkipScan
        strRxString = asen.GetString(ByteRxString, 0, k)

        ' Only spot lines over 37 characters are band-filtered. Columns 17-19 are read as whole
        ' megahertz, so a right-aligned "14025.0" gives " 14", which is 14. Other lines pass
        ' through unfiltered, and so does a spot whose columns 17-19 hold no number.
        If strRxString.Length > 37 And InStr(UCase(strRxString), "DX DE") = 1 Then
            Try
                k = Convert.ToInt32(Trim(Mid(strRxString, 17, 3))) 'get frequency
            Catch
                GoTo NoFilter
            End Try
            ' The first band whose range holds k and whose box is ticked keeps the spot. A value
            ' of 2 or 4 matches no band. For example, k = 7 with chkDX40 unticked matches nothing
            ' and reaches the skip below.
            If k < 2 And chkDX160.Checked = True Then GoTo NoFilter
            If k > 2 And k < 4 And chkDX80.Checked = True Then GoTo NoFilter
            If k = 5 And chkDX60.Checked = True Then GoTo NoFilter
            If k = 7 And chkDX40.Checked = True Then GoTo NoFilter
            If k = 10 And chkDX30.Checked = True Then GoTo NoFilter
            If k = 14 And chkDX20.Checked = True Then GoTo NoFilter
            If k = 18 And chkDX17.Checked = True Then GoTo NoFilter
            If k = 21 And chkDX15.Checked = True Then GoTo NoFilter
            If k = 24 And chkDX12.Checked = True Then GoTo NoFilter
            If (k = 28 Or k = 29) And chkDX10.Checked = True Then GoTo NoFilter
            If k > 49 And k < 55 And chkDX6.Checked = True Then GoTo NoFilter
            If k > 143 And k < 148 And chkDX2.Checked = True Then GoTo NoFilter
            If k > 221 And k < 226 And chkDX220.Checked = True Then GoTo NoFilter
            If k > 419 And k < 451 And chkDX440.Checked = True Then GoTo NoFilter
            ' A dropped spot discards the whole chunk that was read, including any later lines it
            ' holds.
            GoTo NoNcs 'skip this spot
        End If
NoFilter:
        ' Chunks longer than DXMSGLEN are split at CR/LF and wrapped at DXMSGLEN; shorter chunks
        ' use the simpler pass in the Else branch.
        If strRxString.Length > DXMSGLEN Then
            GoodLine = ""
            'alternate algorithm
            For DXChkPnt = 0 To strRxString.Length - 1
NextDXChkPnt:
                For rxed = 1 To DXMSGLEN
                    If DXChkPnt + rxed > strRxString.Length Then GoTo FlushLine
                    stChr = Mid(strRxString, DXChkPnt + rxed, 1)
                    ' A CR or LF ends the current item; blank items are not added, and with the
                    ' white-space option each CR also adds a " " item as a gap.
                    If stChr = vbCr OrElse stChr = vbLf Then
                        If GoodLine <> " " And Trim(GoodLine) <> "" Then
                            lstLog.Items.Add(GoodLine)
                            Call Save2DXLog(GoodLine, True)
                            If Mid(strRxString, DXChkPnt + rxed, 1) = vbCr And mnuDXClstrAddWhiteSpace.Checked Then
                                lstLog.Items.Add(" ")
                                Call Save2DXLog(" ", True)
                            End If
                        End If
                        GoodLine = ""
                        ' The terminator's position becomes the new offset, so the next read
                        ' starts just after it; a CR at rxed = 5 from offset 0 moves the offset to
                        ' 5, and reading resumes at character 6.
                        DXChkPnt = DXChkPnt + rxed
                        GoTo NextDXChkPnt
                    End If
                    ' A run of spaces is cut to two: a space is added only if the item does not
                    ' already end in two spaces. When the item is shorter than two characters, Mid
                    ' throws and the catch adds the space.
                    If stChr = " " Then
                        Try
                            If Mid(GoodLine, GoodLine.Length - 1, 2) <> "  " Then GoTo AddChr
                        Catch
                            GoTo AddChr
                        End Try

                        GoTo NextrxChk
                    End If
AddChr:
                    GoodLine = GoodLine & Mid(strRxString, DXChkPnt + rxed, 1)
                    ' A full item is written and the next one starts with a single space; later
                    ' code treats an item that begins with a space as the continuation of the spot
                    ' above it.
                    If GoodLine.Length >= DXMSGLEN Then
                        If GoodLine <> " " And Trim(GoodLine) <> "" Then
                            lstLog.Items.Add(GoodLine)
                            Call Save2DXLog(GoodLine, True)
                        End If
                        GoodLine = " "
                        DXChkPnt = DXChkPnt + rxed
                        GoTo NextDXChkPnt
                    End If
NextrxChk:
                Next rxed
                ' After a segment completes without a restart, rxed is DXMSGLEN + 1 = 32. The
                ' offset moves by 30 here and the For step adds 1, so reading resumes at the first
                ' character not yet examined: offset 0 becomes 31.
                DXChkPnt = DXChkPnt + rxed - 2
            Next DXChkPnt
FlushLine:
            ' Text left without a terminator at the end of the chunk becomes its own item, so a
            ' line that arrives over two reads shows as two items.
            If Trim(GoodLine) <> "" Then
                lstLog.Items.Add(GoodLine)
                Call Save2DXLog(GoodLine, True)
            End If
        Else
            GoodLine = ""
            'original algorithm
            For k = 1 To strRxString.Length
                tstStr = Mid(strRxString, k, 1)
                If tstStr = vbCr OrElse tstStr = vbLf Then
                    If Mid(strRxString, k, 1) = vbCr And mnuDXClstrAddWhiteSpace.Checked Then
                        lstLog.Items.Add(" ")
                        Call Save2DXLog(" ", True)
                    End If
                ElseIf tstStr = " " Then
                    ' OrElse binds looser than AndAlso, so a space is added after a single
                    ' character, or after a longer item not ending in two spaces; leading spaces
                    ' are dropped.
                    If GoodLine.Length = 1 OrElse GoodLine.Length > 1 AndAlso Not Mid(GoodLine, GoodLine.Length - 1, 2) = "  " Then
                        GoodLine = GoodLine & " "
                    End If
                Else
                    GoodLine = GoodLine & Mid(strRxString, k, 1)
                End If
            Next k
            If GoodLine <> "" Then
                lstLog.Items.Add(GoodLine)
                Call Save2DXLog(GoodLine, True)
            End If
        End If

        Try
            ' Only the items added after the current selection are searched, newest first, for a
            ' spot line longer than 20 characters; the first one found is taken. Any error in this
            ' search is ignored.
            For cnt = lstLog.Items.Count - 1 To lstLog.SelectedIndex + 1 Step -1
                GoodLine = UCase$(lstLog.GetItemText(lstLog.Items(cnt)))

                If GoodLine.Length > 20 Then
                    If Mid(GoodLine, 1, 5) = "DX DE" Then
                        mnuDXClstrSave2Log.Enabled = True
                        mnuDXAutoCallLookup.Enabled = True

                        If Trim(regKey) = "" Then
                            ' Spots are counted toward the 3-spot limit only while regKey is
                            ' blank; a key resets the count.
                            cntDXSpots = cntDXSpots + 1
                        Else
                            cntDXSpots = 0
                        End If

                        lstLog.SelectedIndex = cnt

                        ' When at least two more items follow and the next one is a continuation,
                        ' selecting it and then the spot again scrolls the continuation into view
                        ' and raises SelectedIndexChanged on the spot once more.
                        If lstLog.SelectedIndex < lstLog.Items.Count - 2 AndAlso (Mid(lstLog.GetItemText(lstLog.Items(lstLog.SelectedIndex + 1)), 1, 1) = " ") Then
                            lstLog.SelectedIndex = cnt + 1
                            lstLog.SelectedIndex = cnt
                        End If
                        ' The same is done for a second continuation two items down, when at least
                        ' three items follow.
                        If lstLog.SelectedIndex < lstLog.Items.Count - 3 AndAlso (Mid(lstLog.GetItemText(lstLog.Items(lstLog.SelectedIndex + 2)), 1, 1) = " ") Then
                            lstLog.SelectedIndex = cnt + 2
                            lstLog.SelectedIndex = cnt
                        End If

                        Exit For
                    End If
                End If

            Next cnt
        Catch
        End Try

        ' The list is scrolled to its last item; in scan-for-DX mode the spot (or the earlier
        ' selection, if no spot was found) is then selected again so the tuning follows it.
        k = lstLog.SelectedIndex

        lstLog.SelectedIndex = lstLog.Items.Count - 1

        If chkDXClstrScan4DX.Checked Then
            lstLog.SelectedIndex = k
        End If

' Target for a dropped spot or the demo limit: the list is only refreshed. SkipScan, when nothing
' was read, only clears the flag.
NoNcs:
        lstLog.Refresh()
SkipScan:
        lstLog.ValueMember = "" 'clear method reference flag
        End Sub

    Private Sub mnuGetPrevSpots_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuGetPrevSpots.Click
        mnuGetPrevSpots.Checked = Not mnuGetPrevSpots.Checked
        ' The command goes out only when the menu is being switched on and a session is open.
        If mnuGetPrevSpots.Checked And tmrSocDX.Enabled Then Call DXSocTxRx("SHOW/FDX")
    End Sub
    Private Sub chkDXClstrScan4DX_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDXClstrScan4DX.CheckedChanged
        If blnScanChkBusy Then Exit Sub
        blnScanChkBusy = True
        inpPanel.Enabled = False
        ' Either change of the box stops a running scan, sets the scan type to the DX-cluster
        ' entry and starts scanning.
        If inScanning Then Call SetScanMode(False)
        cboScanType.SelectedIndex = inScanDXClstr
        Call SetScanMode(True)
        blnScanChkBusy = False
        Exit Sub
    End Sub

    Private Sub mnuDXClstrAddAdrs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDXClstrAddAdrs.Click
        Dim stTxt As String
        ' inpPanel is on only while the prompt is open. InputBox returns "" on cancel, so nothing
        ' is added then.
        inpPanel.Enabled = True
        stTxt = InputBox("Add a new DX Cluster address...", "New Address")
        If stTxt.Length > 0 Then
            Try
                cboDXClstrAdrs.Items.Add(stTxt)
                ' Selecting the new entry raises cboDXClstrAdrs_SelectedIndexChanged, which
                ' enables the Connect button.
                cboDXClstrAdrs.SelectedIndex = cboDXClstrAdrs.Items.Count - 1
            Catch
            End Try
        End If
        inpPanel.Enabled = False
    End Sub
    Private Sub mnuDXClstrEditAdrs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDXClstrEditAdrs.Click
        Dim selIdx As Integer
        Dim stTxt As String
        inpPanel.Enabled = True

        selIdx = cboDXClstrAdrs.SelectedIndex
        stTxt = InputBox("Edit DX Cluster address...", "Edit Address", Convert.ToString(cboDXClstrAdrs.SelectedItem))
        If stTxt.Length > 0 Then
            Try
                ' With no entry selected the index is -1, the assignment throws and the catch
                ' leaves the list unchanged.
                cboDXClstrAdrs.Items.Item(cboDXClstrAdrs.SelectedIndex) = stTxt
                cboDXClstrAdrs.SelectedIndex = selIdx
            Catch
            End Try
        End If
        inpPanel.Enabled = False
    End Sub
    Private Sub mnuDXClstrDelAdrs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDXClstrDelAdrs.Click
        Dim selIdx As Integer
        Dim yn As MsgBoxResult
        selIdx = cboDXClstrAdrs.SelectedIndex
        If selIdx > -1 Then
            yn = MsgBox("Delete " + cboDXClstrAdrs.Text + "?", MsgBoxStyle.YesNo, "Delete Address Entry")
            If yn = MsgBoxResult.Yes Then
                cboDXClstrAdrs.Items.Remove(cboDXClstrAdrs.Items.Item(cboDXClstrAdrs.SelectedIndex))
                ' The entry that moved into the deleted slot is selected; after the last entry is
                ' deleted the first one is selected, so deleting index 2 of 3 selects index 0.
                ' Deleting the only entry leaves none selected.
                If selIdx <= cboDXClstrAdrs.Items.Count - 1 Then
                    cboDXClstrAdrs.SelectedIndex = selIdx
                ElseIf cboDXClstrAdrs.Items.Count > 0 Then
                    cboDXClstrAdrs.SelectedIndex = 0
                End If
            End If
        End If
    End Sub
    Private Sub mnuDXClstrAddTxData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDXClstrAddTxData.Click
        Dim stTxt As String
        inpPanel.Enabled = True
        stTxt = InputBox("Add new DX Cluster Tx data...", "New Tx Data")
        If stTxt.Length > 0 Then
            cboDXClstrTxData.Items.Add(stTxt)
            cboDXClstrTxData.SelectedIndex = cboDXClstrTxData.Items.Count - 1
        End If
        inpPanel.Enabled = False
    End Sub
    Private Sub mnuDXClstrEditTxData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDXClstrEditTxData.Click
        Dim selIdx As Integer = cboDXClstrTxData.SelectedIndex
        Dim stTxt As String
        ' With no entry selected there is nothing to edit.
        If selIdx < 0 Then Exit Sub
        inpPanel.Enabled = True
        stTxt = InputBox("Edit DX Cluster Tx data...", "Edit Tx Data", Convert.ToString(cboDXClstrTxData.SelectedItem))
        If stTxt.Length > 0 Then
            cboDXClstrTxData.Items.Item(selIdx) = stTxt
            cboDXClstrTxData.SelectedIndex = selIdx
            ' The index is unchanged, so the Tx box is given the new text here.
            txtDXClstrTxData.Text = stTxt
        End If
        inpPanel.Enabled = False
    End Sub
    Private Sub mnuDXClstrDelTxData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDXClstrDelTxData.Click
        Dim selIdx As Integer = cboDXClstrTxData.SelectedIndex
        If selIdx > -1 Then
            If MsgBox("Delete " + cboDXClstrTxData.Text + "?", MsgBoxStyle.YesNo, "Delete Tx Data Entry") = MsgBoxResult.Yes Then
                ' Removing the chosen entry leaves none chosen, which the SelectedIndexChanged
                ' handler cannot read, so it is not called meanwhile.
                RemoveHandler cboDXClstrTxData.SelectedIndexChanged, AddressOf cboDXClstrTxData_SelectedIndexChanged
                cboDXClstrTxData.Items.RemoveAt(selIdx)
                AddHandler cboDXClstrTxData.SelectedIndexChanged, AddressOf cboDXClstrTxData_SelectedIndexChanged
                ' Same rule as for addresses: keep the index if it is still valid, otherwise
                ' select entry 0, or nothing if the list is now empty.
                If selIdx <= cboDXClstrTxData.Items.Count - 1 Then
                    cboDXClstrTxData.SelectedIndex = selIdx
                ElseIf cboDXClstrTxData.Items.Count > 0 Then
                    cboDXClstrTxData.SelectedIndex = 0
                End If
            End If
        End If
    End Sub
    Private Sub cboDXClstrAdrs_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboDXClstrAdrs.SelectedIndexChanged
        ' A chosen address can be connected to.
        btnDXClstrConn.Enabled = Trim(cboDXClstrAdrs.Text) <> "" Or tmrSocDX.Enabled
    End Sub
    Private Sub cboDXClstrTxData_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDXClstrTxData.GotFocus
        inpPanel.Enabled = True
    End Sub
    Private Sub btnDXClstrConn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDXClstrConn.Click
        ' The timer's state picks the action: connect when it is off, disconnect when it is on.
        DXClstrConn(Not tmrSocDX.Enabled)
    End Sub
    Private Sub btnDXClstrTx_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDXClstrTx.Click
        ' With an empty Tx box nothing is sent, and the call only reads what has arrived.
        If tmrSocDX.Enabled Then DXSocTxRx(txtDXClstrTxData.Text)
    End Sub
    Private Sub tmrSocDX_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrSocDX.Tick
        ' A tick that comes while a message of the last read is open waits for it.
        Static boBusy As Boolean
        ' DXSocTxRx calls DoEvents and can show message boxes, which let timer ticks be handled
        ' before it returns.
        If boBusy Then Exit Sub
        boBusy = True
        DXSocTxRx("")
        boBusy = False
    End Sub
    Private Sub lstLog_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstLog.SelectedIndexChanged
        Dim DXFreq, DXCall, DXNote As String
        Dim findSpc, findSpcCmp As Integer
        ' With the socket flag set and the timer on, nothing happens unless scan-for-DX, auto
        ' lookup, announce or auto announce is on. A user selection (flag empty) or a closed
        ' session is always handled.
        If chkDXClstrScan4DX.Checked Or Not tmrSocDX.Enabled Or lstLog.ValueMember = "" Or mnuDXAutoCallLookup.Checked Or mnuAnnounceCall.Checked Or mnuAutoAnnounce.Checked Then
            Try

                btnDXLookupCall.Enabled = False
                ' An item index of -1 or any parsing error throws here or below and is ignored by
                ' the catch.
                Dim scanText As String = lstLog.GetItemText(lstLog.Items(lstLog.SelectedIndex))

                If Mid(scanText, 1, 2) = "DX" Then
                    'get freq
                    findSpc = InStr(scanText, ": ") + 2
                    findSpcCmp = InStr(findSpc + 1, scanText, " ")
                    If findSpc > 3 And findSpcCmp > findSpc Then DXFreq = Trim(Mid(scanText, findSpc, findSpcCmp - findSpc))
                    'get call sign
                    findSpc = findSpcCmp + 2
                    findSpcCmp = InStr(findSpc, scanText, " ")
                    If findSpcCmp = 0 Then findSpcCmp = scanText.Length + 1
                    If findSpcCmp > findSpc Then DXCall = Mid(scanText, findSpc, findSpcCmp - findSpc)
                    'get spot note
                    findSpc = findSpcCmp + 2
                    findSpcCmp = scanText.Length + 1
                    If findSpcCmp > findSpc Then DXNote = Mid(scanText, findSpc, findSpcCmp - findSpc)


                    ' A following item that is not a spot is the wrapped rest of this note; its
                    ' leading space is dropped before it is appended.
                    If lstLog.SelectedIndex < lstLog.Items.Count - 1 Then
                        scanText = lstLog.GetItemText(lstLog.Items(lstLog.SelectedIndex + 1))
                        If Mid(scanText, 1, 2) <> "DX" Then
                            DXNote = DXNote & Mid(scanText, 2, scanText.Length)
                        End If
                    End If

                    If Trim(DXCall) <> "" Then
                        mnuDXClstrSave2Log.Enabled = True
                        btnDXLookupCall.Enabled = True
                        lblName.Text = "DX: " & DXCall
                        lblName.Refresh()
                        Application.DoEvents()
                        stDXCall = UCase$(DXCall)

                        ' The call is spoken only when it differs from the last one spoken, or
                        ' when the user chose the item.
                        If mnuAnnounceCall.Checked AndAlso (AnncCall <> stDXCall Or lstLog.ValueMember = "") Then
                            Call SayTxt("PAUSE")
                            Call SayTxt(stDXCall)
                            Call SayTxt("PAUSE")
                            AnncCall = stDXCall
                        End If

                        ' An automatic lookup runs only when the tab at index 4 is showing and the
                        ' log edit panel is hidden.
                        If mnuDXAutoCallLookup.Checked And tabCtrl.SelectedIndex = 4 And Not pnlEditLog.Visible Then
                            Call LookupDXCall()
                        End If
                    Else
                        mnuDXClstrSave2Log.Enabled = False
                        stDXCall = ""
                    End If

                    ' Tuning happens in scan-for-DX mode, or with auto announce on while chkOnLine
                    ' is off, or on a user selection.
                    If Trim(DXFreq) <> "" AndAlso (chkDXClstrScan4DX.Checked Or (Not chkOnLine.Checked And mnuAutoAnnounce.Checked) Or lstLog.ValueMember = "") Then
                        'set frequency
                        findSpcCmp = InStr(DXFreq, ".")
                        If findSpcCmp > 4 Then
                            Try
                                DXFreq = Mid(DXFreq, 1, findSpcCmp - 4) & "." & Mid(DXFreq, findSpcCmp - 3, DXFreq.Length)
                                If InStr(DXFreq, ".") <= 5 Then
                                    Call FormatFreq(DXFreq)
                                    Call SelectBand(DXFreq)
                                    txtFreqScroll.Text = DXFreq
                                    txtFreqScroll.Visible = True
                                    txtFreqScroll.Refresh()
                                    Call ChkCBOHistory(DXFreq)
                                End If
                            Catch
                                ' A failed conversion is reported in the list instead of being
                                ' raised.
                                lstLog.Items.Add(">>ERROR: Freq=" & DXFreq)
                            End Try
                        End If
                    End If

                    If Trim(DXNote) <> "" Then
                        Call SetScanNote("DX: " & DXNote)
                    End If
                Else
                    mnuDXClstrSave2Log.Enabled = False
                    stDXCall = ""
                End If
            Catch
            End Try
        End If
    End Sub

    Private Sub mnuDXClstrSave2Log_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDXClstrSave2Log.Click
        ' Clearing the flag and reselecting the current item makes lstLog_SelectedIndexChanged
        ' treat it as a user selection, so stDXCall (and the tuning) come from that item. The flag
        ' is then put back.
        Dim stValueMember As String = lstLog.ValueMember

        lstLog.ValueMember = "" 'turn off pending frequency rotation

        lstLog.SelectedIndex = lstLog.SelectedIndex - 1
        lstLog.SelectedIndex = lstLog.SelectedIndex + 1

        lstLog.ValueMember = stValueMember 'turn on pending frequency rotation

        If Trim(stDXCall) <> "" Then
            If mnuDXAutoCallLookup.Checked Then
                ' The return tag tells AddEntry2Log whether auto lookup was on; it is turned off
                ' here while the entry is added.
                txtLogEditReturn.Text = "SAVEDX_1"
                mnuDXAutoCallLookup.Checked = False
            Else
                txtLogEditReturn.Text = "SAVEDX_0"
            End If
            lblName.Text = "DX: " & stDXCall
            Call AddEntry2Log()
        End If


    End Sub
    Private Sub mnuDXAutoCallLookup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDXAutoCallLookup.Click
        mnuDXAutoCallLookup.Checked = Not mnuDXAutoCallLookup.Checked
        With pnlCallLookUp
            ' The lookup panel is shown over the top-left corner while auto lookup is on.
            If mnuDXAutoCallLookup.Checked Then
                .Left = 0
                .Top = 0
                .Visible = True
                .BringToFront()
            Else
                .Visible = False
            End If
        End With
    End Sub
    Private Sub mnuCallsignLookup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCallsignLookup.Click
        Dim CallID As String = stDXCall
        inpPanel.Enabled = True
        ' The prompt starts with the current stDXCall; a cancelled or blank reply leaves stDXCall
        ' unchanged and does no lookup.
        CallID = InputBox("Enter call to lookup:", "Lookup Call", CallID)
        inpPanel.Enabled = False
        CallID = Trim(UCase$(CallID))
        If CallID <> "" Then
            stDXCall = CallID
            Call LookupDXCall()
        End If
    End Sub

    Private Sub mnuAnnounceCall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAnnounceCall.Click
        mnuAnnounceCall.Checked = Not mnuAnnounceCall.Checked
    End Sub

    Private Sub btnLogCallLookup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogCallLookup.Click
        stDXCall = txtLogEditCall.Text
        Call LookupDXCall()
    End Sub
    Private Sub btnCallLookupExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCallLookupExit.Click
        mnuDXAutoCallLookup.Checked = False
        pnlCallLookUp.Visible = False
    End Sub

#End Region

    Private Sub grdLog_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles grdLog.Click
        ' Column 1 of the clicked log row becomes the shared call sign, upper-cased.
        stDXCall = UCase$(System.Convert.ToString(grdLog(grdLog.CurrentRowIndex, 1)))
    End Sub
    Private Sub txtLogEditCall_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLogEditCall.TextChanged
        ' Typing in the log's call box also replaces stDXCall, so later lookups use this text
        ' instead of the last spot.
        stDXCall = txtLogEditCall.Text
        If txtLogEditCall.Text <> "" Then
            btnLogCallLookup.Enabled = True
        Else
            btnLogCallLookup.Enabled = False
        End If
    End Sub

    Private Sub txtLogEditOper_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLogEditOper.GotFocus
        ' Free-text log fields use inpPanel and hide the numeric keypad.
        Call DisableKeyPad()
        inpPanel.Enabled = True
        txtLogEditOper.SelectAll()
    End Sub
    Private Sub txtLogEditCntstID_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLogEditCntstID.GotFocus
        Call DisableKeyPad()
        inpPanel.Enabled = True
        txtLogEditCntstID.SelectAll()
    End Sub
    Private Sub txtLogEditSTX_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLogEditSTX.GotFocus
        inpPanel.Enabled = False
        ' Serial-number fields use the keypad instead: the return type records which field it is
        ' for, and the keypad starts with the field's current value.
        txtKeyPadReturnType.Text = "LOGEDITSTX"
        txtFreqInput.Text = txtLogEditSTX.Text
        lblKeyPad.Text = "LOG: TX SERIAL #"
        Call EnableKeyPad()
    End Sub
    Private Sub txtLogEditSRX_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLogEditSRX.GotFocus
        inpPanel.Enabled = False
        txtKeyPadReturnType.Text = "LOGEDITSRX"
        txtFreqInput.Text = txtLogEditSRX.Text
        lblKeyPad.Text = "LOG: RX SERIAL #"
        Call EnableKeyPad()
    End Sub
    Private Sub txtLogEditTag1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLogEditTag1.GotFocus
        Call DisableKeyPad()
        inpPanel.Enabled = True
        txtLogEditTag1.SelectAll()
    End Sub
    Private Sub txtLogEditTag2_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLogEditTag2.GotFocus
        Call DisableKeyPad()
        inpPanel.Enabled = True
        txtLogEditTag2.SelectAll()
    End Sub
    Private Sub txtLogEditTag3_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLogEditTag3.GotFocus
        Call DisableKeyPad()
        inpPanel.Enabled = True
        txtLogEditTag3.SelectAll()
    End Sub
    Private Sub txtLogEditTag4_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLogEditTag4.GotFocus
        Call DisableKeyPad()
        inpPanel.Enabled = True
        txtLogEditTag4.SelectAll()
    End Sub
    Private Sub txtLogEditResult1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLogEditResult1.GotFocus
        Call DisableKeyPad()
        inpPanel.Enabled = True
        txtLogEditResult1.SelectAll()
    End Sub
    Private Sub txtLogEditResult2_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLogEditResult2.GotFocus
        Call DisableKeyPad()
        inpPanel.Enabled = True
        txtLogEditResult2.SelectAll()
    End Sub

End Class
