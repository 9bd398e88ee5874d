' The DX cluster: connecting, spots, filters and logging from a spot.
Imports System.IO
Imports System.Net.Sockets

Public Module DXTests

    Private Cluster As StandIn
    Private ClusterPort As Integer

    Public Sub Run()
        Harness.Run("DX address and Tx-data lists are added, edited, deleted and kept in the ini file", AddressOf ListsKept)
        Harness.Run("DX cluster: a refused address, then connect, login from the Tx box, disconnect; a long spotter call", AddressOf ConnectLogIn)
        Harness.Run("DX spots are wrapped, band-filtered, spaced, and the previous ones fetched", AddressOf SpotsAndFilter)
        Harness.Run("a picked DX spot names, notes and tunes; Scan follows new spots; Save to Log", AddressOf PickScanSave)
        Harness.Run("DX list: Clear, Save DX to Log appending while on, Load DX Log", AddressOf ClearSaveLoad)
        Harness.Run("the demo takes 3 DX spots, then leaves the cluster", AddressOf DemoSpotLimit)
    End Sub

    Private Sub ListsKept()
        StartProgram()
        StopProgram()
        ' Empty lists are written as blank lines and must come back empty.
        StartProgram("<Cancel>", newInstall:=False)
        CheckEqual(0, Rcvr.cboDXClstrAdrs.Items.Count, "addresses after an empty list was saved")
        CheckEqual(0, Rcvr.cboDXClstrTxData.Items.Count, "Tx data after an empty list was saved")
        Rcvr.tabCtrl.SelectedIndex = 4
        Answers.Enqueue("dx.example.org")
        Rcvr.mnuDXClstrAddAdrs.PerformClick()
        Answers.Enqueue("127.0.0.1:7300")
        Rcvr.mnuDXClstrAddAdrs.PerformClick()
        Answers.Enqueue("127.0.0.1:7373")
        Rcvr.mnuDXClstrEditAdrs.PerformClick()
        Check(Rcvr.btnDXClstrConn.Enabled, "Connect is not offered for a chosen address")
        Rcvr.cboDXClstrAdrs.SelectedIndex = 0
        Answers.Enqueue("Yes")
        Rcvr.mnuDXClstrDelAdrs.PerformClick()
        Answers.Enqueue("k1abc")
        Rcvr.mnuDXClstrAddTxData.PerformClick()
        Answers.Enqueue("SH/DX")
        Rcvr.mnuDXClstrAddTxData.PerformClick()
        Answers.Enqueue("SHOW/FDX")
        Rcvr.mnuDXClstrEditTxData.PerformClick()
        CheckEqual("SHOW/FDX", Rcvr.txtDXClstrTxData.Text, "Tx box after the edit")
        Answers.Enqueue("BYE")
        Rcvr.mnuDXClstrAddTxData.PerformClick()
        Answers.Enqueue("Yes")
        Rcvr.mnuDXClstrDelTxData.PerformClick()
        CheckEqual("k1abc", Rcvr.txtDXClstrTxData.Text, "Tx box after deleting the last entry")
        Answers.Enqueue("No")
        Rcvr.mnuDXClstrDelTxData.PerformClick()
        Rcvr.btnDXSelectAll.PerformClick()
        Rcvr.btnDXFilterOk.PerformClick()
        StopProgram()

        StartProgram("<Cancel>", newInstall:=False)
        CheckEqual("127.0.0.1:7373", String.Join(",", Rcvr.cboDXClstrAdrs.Items.Cast(Of String)()), "addresses read back")
        CheckEqual("127.0.0.1:7373", Rcvr.cboDXClstrAdrs.Text, "chosen address read back")
        CheckEqual("k1abc,SHOW/FDX", String.Join(",", Rcvr.cboDXClstrTxData.Items.Cast(Of String)()), "Tx data read back")
        Check(Rcvr.chkDX440.Checked, "the settings after the address list were not read back")
    End Sub

    Private Sub ConnectLogIn()
        StartCluster()
        Try
            StartProgram()
            Rcvr.tabCtrl.SelectedIndex = 4
            Answers.Enqueue("127.0.0.1:" & FreePort())
            Rcvr.mnuDXClstrAddAdrs.PerformClick()
            Rcvr.btnDXClstrConn.PerformClick()
            Check(Shown("->Connection refused"), "no refusal shown: " & ListText())
            CheckEqual("Connect", Rcvr.btnDXClstrConn.Text, "button after a refused connect")
            Check(Not Rcvr.btnDXClstrTx.Enabled, "Tx is offered while not connected")

            Answers.Enqueue("127.0.0.1:" & ClusterPort)
            Rcvr.mnuDXClstrEditAdrs.PerformClick()
            LogIn()
            CheckEqual("Disconnect", Rcvr.btnDXClstrConn.Text, "button while connected")
            Check(Cluster.Printed("< (login): k1abc"), "the login did not reach the cluster")

            Rcvr.btnDXClstrConn.PerformClick()
            CheckEqual("Connect", Rcvr.btnDXClstrConn.Text, "button after disconnect")
            Check(Shown(">> Telnet session closed"), "no closing line")
            Check(Cluster.Printed("K1ABC disconnected"), "the cluster saw no disconnect")
            Check(Not Rcvr.btnDXClstrTx.Enabled, "Tx is still offered after disconnect")

            ' A cluster that gives a long spotter call moves the frequency out of columns 17-19.
            Dim other As New TcpListener(Net.IPAddress.Loopback, 0)
            other.Start()
            Answers.Enqueue("127.0.0.1:" & CType(other.LocalEndpoint, Net.IPEndPoint).Port)
            Rcvr.mnuDXClstrAddAdrs.PerformClick()
            Rcvr.btnDXClstrConn.PerformClick()
            Using client As TcpClient = other.AcceptTcpClient()
                Dim spot() As Byte = Text.Encoding.ASCII.GetBytes("DX de W1AW/MOBILE: 14025.0  JA1ZZZ  CQ" & vbCrLf)
                client.GetStream().Write(spot, 0, spot.Length)
                Check(Shown("DX de W1AW/MOBILE:"), "a spot with a long spotter call: " & ListText())
            End Using
            other.Stop()
        Finally
            Disconnect()
            Cluster.Stop()
        End Try
    End Sub

    Private Sub SpotsAndFilter()
        StartCluster()
        Try
            StartProgram()
            Rcvr.tabCtrl.SelectedIndex = 4
            Answers.Enqueue("127.0.0.1:" & ClusterPort)
            Rcvr.mnuDXClstrAddAdrs.PerformClick()
            LogIn()
            ' Only 20 m is shown.
            Rcvr.btnDXFilter.PerformClick()
            Check(Rcvr.pnlDXFilter.Visible, "the filter panel did not open")
            Rcvr.btnDXSelectAll.PerformClick()
            Rcvr.btnDXClearAll.PerformClick()
            Rcvr.chkDX20.Checked = True
            Rcvr.btnDXFilterOk.PerformClick()
            CheckEqual("20^", IniLine(20), "band filter in the ini file")
            Post("DX 7010.0 W9XYZ on 40")
            Check(Not ListText().Contains("7010.0"), "a 40 m spot passed the 20 m filter")
            Post("DX 14025.0 JA1ZZZ CQ up 2 listening strong")
            Dim i As Integer = Rcvr.lstLog.FindStringExact("DX de W9XYZ:  14025.0  JA1ZZZ  ")
            Check(i >= 0, "the spot's first 31 characters are not a line: " & ListText())
            Check(Item(i + 1).StartsWith("  CQ up 2 listening strong  "), "the wrapped note: " & ListText())
            CheckEqual(" ", Item(Rcvr.lstLog.Items.Count - 1), "white space after the spot")

            Rcvr.btnDXFilter.PerformClick()
            Rcvr.btnDXSelectAll.PerformClick()
            Rcvr.btnDXFilter.PerformClick()
            Check(IniLine(20).StartsWith("160^80^60^40^"), "all bands in the ini file: " & IniLine(20))
            Rcvr.mnuDXClstrAddWhiteSpace.PerformClick()
            CheckEqual("False", IniLine(24), "white space setting in the ini file")
            Post("DX 7010.0 W9XYZ on 40")
            Check(Item(Rcvr.lstLog.Items.Count - 1).Trim() <> "", "white space after the spot: " & ListText())

            Dim before As Integer = Rcvr.lstLog.Items.Count
            Rcvr.mnuGetPrevSpots.PerformClick()
            Check(Shown("Tx: SHOW/FDX"), "Get Previous Spots sent nothing")
            Check(WaitFor(Function() Rcvr.lstLog.FindStringExact("DX de W9XYZ:  14025.0  JA1ZZZ  ", before - 1) >= before), "the previous spots did not come: " & ListText())
        Finally
            Disconnect()
            Cluster.Stop()
        End Try
    End Sub

    Private Sub PickScanSave()
        Dim radioPort As Integer = FreePort()
        Dim radio As New StandIn("PCR1000", CStr(radioPort))
        StartCluster()
        Try
            Check(radio.Printed("listening"), "the radio stand-in did not start")
            StartProgram()
            HostOnLine(radio, radioPort)
            Check(radio.Printed("RX J4700", 15000), "the radio did not go on-line")
            ConnectAllBands()
            Post("DX 14025.0 JA1ZZZ CQ up 2 listening")
            CheckEqual("", Trim(Convert.ToString(GetField("stDXCall"))), "a spot was taken as picked before the user picked it")

            ' The user picks the spot.
            Dim i As Integer = Rcvr.lstLog.FindStringExact("DX de W9XYZ:  14025.0  JA1ZZZ  ")
            Check(i >= 0, "the spot is not shown: " & ListText())
            Rcvr.lstLog.SelectedIndex = i
            CheckEqual("DX: JA1ZZZ", Rcvr.lblName.Text, "name label")
            Check(Rcvr.lblNotes.Text Like "DX: *CQ up 2 listening*", "note: " & Rcvr.lblNotes.Text)
            Check(Rcvr.cboHistory.Items.Cast(Of Object)().Any(Function(h) h.ToString().Contains("14.025.000")), "the frequency is not in the history")
            ' The radio follows once the Ctrl tab, where the picked frequency waits, is shown.
            Rcvr.tabCtrl.SelectedIndex = 0
            Check(radio.Printed("RX K00014025000"), "the radio was not tuned to the spot")

            ' Scanning for DX tunes to each new spot.
            Rcvr.tabCtrl.SelectedIndex = 4
            Rcvr.chkDXClstrScan4DX.Checked = True
            CheckEqual("DX", Rcvr.btnCtrlScan.Text, "scan button while scanning for DX")
            Rcvr.tabCtrl.SelectedIndex = 0
            Post("DX 21074.0 W9XYZ FT8")
            Check(radio.Printed("RX K00021074000"), "the radio did not follow the new spot")
            CheckEqual("DX: W9XYZ", Rcvr.lblName.Text, "name label of the new spot")
            Rcvr.tabCtrl.SelectedIndex = 4

            ' Save to Log from the spot: the log editor opens with call and frequency.
            Rcvr.mnuDXClstrSave2Log.PerformClick()
            Check(Rcvr.pnlEditLog.Visible, "the log editor did not open")
            CheckEqual("W9XYZ", Rcvr.txtLogEditCall.Text, "call in the log editor")
            CheckEqual("21.074.000", Rcvr.txtLogEditFreq.Text, "frequency in the log editor")
            Check(Rcvr.txtLogEditNotes.Text.Trim().StartsWith("FT8"), "notes in the log editor: " & Rcvr.txtLogEditNotes.Text)
            Rcvr.btnLogEditOK.PerformClick()
            CheckEqual(4, Rcvr.tabCtrl.SelectedIndex, "the DX tab is not shown again after saving")
            Dim log As DataTable = CType(GetField("logList"), DataTable)
            CheckEqual("W9XYZ|21.074.000", log.Rows(log.Rows.Count - 1)(1).ToString() & "|" & log.Rows(log.Rows.Count - 1)(2).ToString(), "call and frequency in the log (" & log.Rows.Count & " rows)")
        Finally
            Disconnect()
            Cluster.Stop()
            StopProgram()
            radio.Stop()
        End Try
    End Sub

    Private Sub ClearSaveLoad()
        Dim dxLog As String = Path.Combine(Harness.Dir, "dx-test-log.txt")
        File.Delete(dxLog)
        StartCluster()
        Try
            StartProgram()
            ConnectAllBands()

            Answers.Enqueue(dxLog)
            Rcvr.mnuSaveDX2Log.PerformClick()
            Check(Rcvr.mnuSaveDX2Log.Checked, "Save DX to Log is not on after saving " & File.Exists(dxLog) & " [" & Rcvr.saveFileDialog.FileName & "]")
            CheckEqual(dxLog, IniLine(23), "DX log file in the ini file")
            Check(File.ReadAllLines(dxLog).Contains("K1ABC de DXSTUB >"), "the list was not saved")
            Rcvr.txtDXClstrTxData.Text = "SHOW/FDX"
            Rcvr.btnDXClstrTx.PerformClick()
            Post("DX 14025.0 JA1ZZZ CQ")
            Dim lines() As String = File.ReadAllLines(dxLog)
            Check(lines.Contains("Tx: SHOW/FDX") And lines.Contains("DX de W9XYZ:  14025.0  JA1ZZZ  "), "sent text and spot were not appended: " & String.Join("|", lines))

            Answers.Enqueue("No")
            Rcvr.btnDXClstrClr.PerformClick()
            Check(Rcvr.lstLog.Items.Count > 0, "No cleared the list")
            Answers.Enqueue("Yes")
            Rcvr.btnDXClstrClr.PerformClick()
            CheckEqual(0, Rcvr.lstLog.Items.Count, "lines after Clear")
            Rcvr.mnuSaveDX2Log.PerformClick()
            Check(Not Rcvr.mnuSaveDX2Log.Checked, "Save DX to Log did not go off")
            Post("DX 7010.0 W9XYZ QRP")
            Check(Not File.ReadAllText(dxLog).Contains("7010.0"), "a spot was appended while Save DX to Log was off")

            Disconnect()
            Answers.Enqueue(dxLog)
            Rcvr.mnuLoadDXLog.PerformClick()
            CheckEqual(File.ReadAllLines(dxLog).Length, Rcvr.lstLog.Items.Count, "lines loaded")
            Check(ListText().StartsWith(" |>> CTR-DX Cluster Log") And ListText().Contains("|DX de W9XYZ:  14025.0  JA1ZZZ  |"), "the loaded list: " & ListText())
        Finally
            Disconnect()
            Cluster.Stop()
        End Try
    End Sub

    Private Sub DemoSpotLimit()
        StartCluster()
        Try
            StartProgram()
            ConnectAllBands()
            Post("DX 14025.0 JA1ZZZ one")
            Post("DX 14026.0 JA1ZZZ two")
            Check(Not SawDialog("DEMO VERSION LIMIT"), "the limit came before the third spot")
            Post("DX 14027.0 JA1ZZZ three")
            Check(WaitFor(Function() SawDialog("limited to 3 DX spots")), "no demo limit message after 3 spots")
            Check(Cluster.Printed("K1ABC disconnected"), "the cluster was not left")
            CheckEqual("Connect", Rcvr.btnDXClstrConn.Text, "button after the limit")
            ' The limit holds for the rest of the session.
            Seen.Clear()
            Rcvr.btnDXClstrConn.PerformClick()
            Check(WaitFor(Function() SawDialog("limited to 3 DX spots")), "a new connection was not limited")
            Check(WaitFor(Function() Not Rcvr.tmrSocDX.Enabled), "the new connection was kept")
        Finally
            Disconnect()
            Cluster.Stop()
        End Try
    End Sub

    ''' <summary>The form's timers outlive it, so the socket timer is stopped before it closes.</summary>
    Private Sub Disconnect()
        If Not Rcvr.IsDisposed AndAlso Rcvr.tmrSocDX.Enabled Then Rcvr.btnDXClstrConn.PerformClick()
    End Sub

    ''' <summary>Starts the cluster stand-in on a free port.</summary>
    Private Sub StartCluster()
        ClusterPort = FreePort()
        Cluster = New StandIn("DXCluster", CStr(ClusterPort))
        Check(Cluster.Printed("listening"), "the cluster stand-in did not start")
    End Sub

    ''' <summary>On the DX tab, adds the cluster's address, logs in and shows the spots of every band.</summary>
    Private Sub ConnectAllBands()
        Rcvr.tabCtrl.SelectedIndex = 4
        Answers.Enqueue("127.0.0.1:" & ClusterPort)
        Rcvr.mnuDXClstrAddAdrs.PerformClick()
        LogIn()
        Rcvr.btnDXFilter.PerformClick()
        Rcvr.btnDXSelectAll.PerformClick()
        Rcvr.btnDXFilterOk.PerformClick()
    End Sub

    ''' <summary>Connects to the chosen address and answers the login from the Tx box.</summary>
    Private Sub LogIn()
        Rcvr.btnDXClstrConn.PerformClick()
        Check(WaitFor(Function() Shown("login:")), "no login prompt: " & ListText())
        Rcvr.txtDXClstrTxData.Text = "k1abc"
        Rcvr.btnDXClstrTx.PerformClick()
        Check(WaitFor(Function() Shown("K1ABC de DXSTUB >")), "no prompt after the login: " & ListText())
    End Sub

    ''' <summary>A second cluster user, W9XYZ, sends the lines; waits until the program has read
    ''' what the cluster sent it.</summary>
    Private Sub Post(ByVal ParamArray lines() As String)
        Cluster.Clear()
        Using client As New TcpClient("127.0.0.1", ClusterPort)
            Dim w As New StreamWriter(client.GetStream()) With {.AutoFlush = True, .NewLine = vbCrLf}
            w.WriteLine("w9xyz")
            For Each l As String In lines
                w.WriteLine(l)
            Next
            w.WriteLine("BYE")
            Check(Cluster.Printed("W9XYZ disconnected"), "the second user was not served")
        End Using
        Check(Cluster.Printed("> K1ABC: DX de"), "no spot was sent to the program")
        Dim soc As Socket = CType(GetField("socDX"), Socket)
        WaitFor(Function() soc.Available = 0)
    End Sub

    Private Function Item(ByVal i As Integer) As String
        Return Rcvr.lstLog.GetItemText(Rcvr.lstLog.Items(i))
    End Function

    Private Function Shown(ByVal text As String) As Boolean
        Return WaitFor(Function() ListText().Contains(text), 3000)
    End Function

    Private Function ListText() As String
        Return String.Join("|", Rcvr.lstLog.Items.Cast(Of Object)().Select(Function(o) Rcvr.lstLog.GetItemText(o)))
    End Function

End Module
