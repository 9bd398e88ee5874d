' The start as a user sees it: registration prompts, demo notice, settings kept.
Imports System.IO

Public Module StartTests

    Public Sub Run()
        ' Both starts run as one case because the second start reads the settings file the first
        ' one wrote.
        Harness.Run("a new user starts as the demo, and the next start reads the settings back", AddressOf NewUserThenRestart)
    End Sub

    Private Sub NewUserThenRestart()
        ' The name is typed in lower case so the later check can show it is stored upper-cased.
        StartProgram("k1abc")
        Check(SawDialog("Unable of open"), "no first-start notice about the missing settings file")
        Check(SawDialog("You have 5 demo session(s) left."), "no demo notice with 5 sessions left")
        Check(File.Exists(IniPath), "CTR-Rcvr_ini.txt was not written beside the exe")
        CheckEqual("K1ABC", IniLine(1), "user in the settings file")
        ' The 41st settings line counts demo sessions used, so one of the 5 is spent and the next
        ' start should report 4 left.
        CheckEqual("1", IniLine(41), "demo sessions used")

        ' These settings are changed here and checked again after the restart.
        Rcvr.cboSliderRes.SelectedIndex = 5
        Rcvr.mnuDDMMYYYY.PerformClick()
        Rcvr.mnuScanSpeed.PerformClick()
        KeyPad("800")
        StopProgram()

        ' Cancel at the name keeps the saved one and goes straight to the demo notice.
        StartProgram("<Cancel>", newInstall:=False)
        ' One of 5 sessions was used, so the notice must now say 4.
        Check(SawDialog("You have 4 demo session(s) left."), "the demo count did not go up")
        CheckEqual("K1ABC", Rcvr.txtUser.Text, "user read back")
        CheckEqual(5, Rcvr.cboSliderRes.SelectedIndex, "slider step read back")
        CheckEqual(800, Rcvr.inScanSpeed, "scan speed read back")
        Check(Rcvr.mnuDDMMYYYY.Checked And Not Rcvr.mnuMMDDYYYY.Checked, "date format read back")
        Check(Rcvr.chkOnLine.Visible, "On-line is offered while demo sessions are left")
    End Sub

End Module
