' Call-sign look-up through the QRZ stand-in.
Imports System.IO

Public Module QRZTests

    Private Qrz As StandIn

    Public Sub Run()
        ' The program reaches QRZ.com through http_proxy, which is read at the first request.
        Dim port As Integer = FreePort()
        Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" & port & "/")
        Qrz = New StandIn("QRZ", port & " """ & Path.Combine(Harness.Dir, "..", "..", "..", "..", "stubs", "QRZ", "calls.txt") & """")
        Try
            Harness.Run("Callsign Lookup shows name and address provided by QRZ.com", AddressOf MenuLookup)
            Harness.Run("the log editor's look-up fills name and QTH, asking before it overwrites", AddressOf LogEditLookup)
            Harness.Run("a DX spot is looked up with Lookup and by DX Auto Call Lookup", AddressOf SpotLookup)
            Harness.Run("an unknown call is not found; with no server the network is blamed", AddressOf LookupErrors)
        Finally
            ' Stopped in Finally, so the port is not left held when a case throws.
            Qrz.Stop()
        End Try
    End Sub

    Private Sub MenuLookup()
        Check(Qrz.Printed("listening"), "the QRZ stand-in did not start")
        StartProgram()
        Rcvr.tabCtrl.SelectedIndex = 4
        ' The call is typed in lower case, and the check below expects it upper-cased both in the
        ' request URL and in the message.
        Answers.Enqueue("k1abc")
        Rcvr.mnuCallsignLookup.PerformClick()
        Check(Qrz.Printed("GET http://www.qrz.com/db/K1ABC"), "the request did not reach the stand-in")
        Check(SawDialog("Lookup K1ABC: ") And SawDialog("ALICE B. CARTER") And SawDialog("12 ELM STREET") And SawDialog("<<<Provided by QRZ.com>>>"), "look-up message: " & String.Join("|", Seen))
    End Sub

    Private Sub LogEditLookup()
        StartProgram()
        Rcvr.tabCtrl.SelectedIndex = 2
        Rcvr.mnuLogAdd.PerformClick()
        Check(Rcvr.pnlEditLog.Visible, "the log editor did not open")
        Rcvr.txtLogEditCall.Text = "W9XYZ"
        Rcvr.btnLogCallLookup.PerformClick()
        Check(SawDialog("WALTER Y. ZIMMER"), "no look-up message")
        CheckEqual("WALTER Y. ZIMMER", Rcvr.txtLogEditName.Text, "name")
        CheckEqual("400 LAKE ROAD  MADISON, WI 53703  USA", Rcvr.txtLogEditQTH.Text, "QTH")
        ' Name and QTH were empty, so the look-up must fill them without asking the overwrite
        ' question.
        Check(Not SawDialog("Overwrite"), "asked before filling empty fields")

        Rcvr.txtLogEditCall.Text = "JA1ZZZ"
        ' JA1ZZZ finds a record while the fields still hold W9XYZ's details. OK answers the
        ' found-call message and No answers the overwrite question, so the QTH must keep W9XYZ's
        ' value.
        Answers.Enqueue("OK")
        Answers.Enqueue("No")
        Rcvr.btnLogCallLookup.PerformClick()
        Check(SawDialog("Overwrite existing Name and QTH"), "did not ask before overwriting")
        CheckEqual("400 LAKE ROAD  MADISON, WI 53703  USA", Rcvr.txtLogEditQTH.Text, "QTH after No")
        Answers.Enqueue("OK")
        Answers.Enqueue("Yes")
        Rcvr.btnLogCallLookup.PerformClick()
        CheckEqual("JUN SATO", Rcvr.txtLogEditName.Text, "name after Yes")
        CheckEqual("TOKYO  JAPAN", Rcvr.txtLogEditQTH.Text, "QTH after Yes")
        Rcvr.btnLogEditOK.PerformClick()
        Dim adif As String = Path.Combine(Path.GetTempPath(), "ctr-lookup.adi")
        ' Deleted first, so the read below sees only this save; the path is queued as the answer
        ' to the save dialog.
        File.Delete(adif)
        Answers.Enqueue(adif)
        Rcvr.mnuSaveLog.PerformClick()
        ' ADIF writes each field as <NAME:length>value, and 8 is the length of "JUN SATO".
        Check(File.ReadAllText(adif).Contains("<NAME:8>JUN SATO<"), "the saved name: " & File.ReadAllText(adif))
    End Sub

    Private Sub SpotLookup()
        Dim clusterPort As Integer = FreePort()
        Dim cluster As New StandIn("DXCluster", CStr(clusterPort))
        Try
            Check(cluster.Printed("listening"), "the cluster stand-in did not start")
            StartProgram()
            Rcvr.tabCtrl.SelectedIndex = 4
            Answers.Enqueue("127.0.0.1:" & clusterPort)
            Rcvr.mnuDXClstrAddAdrs.PerformClick()
            Rcvr.btnDXClstrConn.PerformClick()
            Rcvr.txtDXClstrTxData.Text = "k1abc"
            Rcvr.btnDXClstrTx.PerformClick()
            Rcvr.btnDXFilter.PerformClick()
            Rcvr.btnDXSelectAll.PerformClick()
            Rcvr.btnDXFilterOk.PerformClick()
            Check(cluster.Printed("< (login): k1abc"), "no login")

            Rcvr.txtDXClstrTxData.Text = "DX 14025.0 JA1ZZZ CQ"
            Rcvr.btnDXClstrTx.PerformClick()
            Dim i As Integer
            Check(WaitFor(Function()
                              ' The index is kept in i from inside the lambda, so the spot's line
                              ' can be selected once it arrives.
                              i = Rcvr.lstLog.FindString("DX de K1ABC:  14025.0  JA1ZZZ")
                              Return i >= 0
                          End Function), "the spot did not come")
            Rcvr.lstLog.SelectedIndex = i
            Check(Rcvr.btnDXLookupCall.Enabled, "Lookup is not offered for a picked spot")
            Rcvr.btnDXLookupCall.PerformClick()
            Check(SawDialog("Lookup JA1ZZZ: ") And SawDialog("JUN SATO"), "look-up message: " & String.Join("|", Seen))

            Rcvr.mnuDXAutoCallLookup.PerformClick()
            Check(Rcvr.pnlCallLookUp.Visible, "the look-up panel did not open")
            Rcvr.txtDXClstrTxData.Text = "DX 7010.0 W9XYZ QRP"
            Rcvr.btnDXClstrTx.PerformClick()
            Check(WaitFor(Function() Rcvr.lblCallName.Text.Contains("WALTER Y. ZIMMER")), "look-up panel: " & Rcvr.lblCallName.Text)
            Check(Rcvr.lblCallName.Text.EndsWith(" [via QRZ.com]"), "no credit in the panel")
            Rcvr.btnCallLookupExit.PerformClick()
            Check(Not Rcvr.pnlCallLookUp.Visible And Not Rcvr.mnuDXAutoCallLookup.Checked, "the look-up panel did not close")
        Finally
            ' The disconnect runs only when the form still exists and the cluster timer is
            ' running, so a case that failed before connecting, or after the program closed, does
            ' not throw again inside Finally.
            If Not Rcvr.IsDisposed AndAlso Rcvr.tmrSocDX.Enabled Then Rcvr.btnDXClstrConn.PerformClick()
            cluster.Stop()
        End Try
    End Sub

    Private Sub LookupErrors()
        StartProgram()
        Answers.Enqueue("zz9zzz")
        Rcvr.mnuCallsignLookup.PerformClick()
        Check(SawDialog("Unable to find ZZ9ZZZ on QRZ.com"), "unknown call: " & String.Join("|", Seen))
        Qrz.Stop()
        Answers.Enqueue("k1abc")
        Rcvr.mnuCallsignLookup.PerformClick()
        Check(SawDialog("Error connecting to QRZ.com to lookup K1ABC") And SawDialog("check your network connection"), "no server: " & String.Join("|", Seen))
    End Sub

End Module
