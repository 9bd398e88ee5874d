' Loads a tag-formatted log file into logList and the grid grdLog, one row per record. A static
' flag blocks reentry, and ChkFilesModified can cancel the load. The open dialog is shown only
' when asked. The whole file is read into one string and scanned for tags of the form
' <NAME:length>value, which fill fixed grid columns until an EOR tag starts the next row. Up to
' four extra tag names are learned into txtLogEditTag1 to txtLogEditTag4 and fill columns 17 to
' 20. After a parse that gets past the first-line check, the chosen name is kept in stLogFileName
' and saved with SaveIniFile.
Option Strict On
Imports System.Data
Imports Microsoft.WindowsCE.Forms

Partial Public Class CTR
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' When ask is False, the file already named in stLogFileName is reloaded with no dialog. The
    ''' grid is shown and refreshed on each path that gets past the cancel checks.
    ''' </summary>
    Private Sub OpenLogFile(ByVal ask As Boolean)

        ' STATIC VARIABLES FOR INTRA-PROCEDURE LOGIC
        Static boNoRecurse As Boolean

        Dim boCancel As Boolean

        If boNoRecurse Then Exit Sub
        boNoRecurse = True


        ' ChkFilesModified sets boCancel. When it comes back True the load is abandoned and
        ' nothing is changed.
        Call ChkFilesModified(boCancel)
        If boCancel Then
            boNoRecurse = False
            Exit Sub
        End If


        ' ptr points one past a tag's '<', at its first name character; ptr1 is the '>' that
        ' closes it, and the search for the next '<' starts from there.
        Dim ptr As Integer
        Dim ptr1 As Integer
        ' Holds the file's first line first, then the text being built for column 0.
        Dim QSO_DATE_FMTD As String

        ' PTR IS A LOCATION POINTER WITHIN THE LOG DATA STRING (CURRENT LOCATION IN THE LOG FILE)

        Dim stTag As String
        Dim LogValue As String
        Dim stTagName As String
        Dim strRead As String
        Dim QSO_DATE As String
        ' Index of the row being filled; -1 means no row yet.
        Dim NdxMax As Integer

        With openFileDialog

            .FileName = stLogFileName
            .InitialDirectory = "\My Documents\CTR\"
            .Filter = "Log Files (*.adi)|*.adi"

            If ask Then
                If .ShowDialog() = DialogResult.Cancel Then
                    boNoRecurse = False
                    Exit Sub
                End If
            End If

            If .FileName.Length > 0 Then

                ' *** OPEN THE FILE SELECTED -- WRITE resulting file handle to reader
                Try
                    Dim reader As System.IO.StreamReader
                    reader = System.IO.File.OpenText(.FileName)

                    ' TRY TO READ FIRST RECORD OF DATA FILE
                    QSO_DATE_FMTD = reader.ReadLine

                    ' The first line is tested to be not empty, then kept with the rest, as records
                    ' may start on it. An empty file fails here, because ReadLine returns Nothing
                    ' and VB compares Nothing as "".
                    If QSO_DATE_FMTD <> "" Then      ' VALID START

                        ' Hidden while rebuilt and shown again after End With. The tag boxes are
                        ' cleared so that the extra tag names are learned from this file alone.
                        grdLog.Visible = False
                        txtLogEditTag1.Text = ""
                        txtLogEditTag2.Text = ""
                        txtLogEditTag3.Text = ""
                        txtLogEditTag4.Text = ""
                        txtLogEditCntstID.Text = ""
                        logList.Clear()
                        lblLogModified.Visible = False
                        boLogModified = False
                        lblLogName.Text = .FileName


                        NdxMax = -1

                        ' FORCE INITIAL READ
                        strRead = QSO_DATE_FMTD & vbCrLf & reader.ReadToEnd
                        ' ReadLine consumed the first line's terminator, so vbCrLf puts it back
                        ' and the first line can still hold tags.
                        reader.Close()
                        ' InStr and Mid are 1-based, so scanning starts at position 1, or just
                        ' inside the <EOH> that ends a header, whose text holds no record.
                        ptr = 1
                        ' With no <EOH>, InStr gives 0 and ptr1 is 1. With <EOH> at position 40,
                        ' ptr1 is 41 (the E), so the next '<' found lies past the header.
                        ptr1 = InStr(1, strRead, "<EOH>", CompareMethod.Text) + 1

                        'GET TOKEN
                        If InStr(ptr1, strRead, "<") > 0 Then

' The EOR case jumps back here to start each following record.
Top:
                            ' Rows 0, 1 and 2 load normally; with a blank regKey, reaching a
                            ' fourth record shows the message and ends the load, keeping three
                            ' rows.
                            If (Trim(regKey) = "") And (NdxMax >= 2) Then
                                MsgBox("This program is not registered." & Chr(13) _
                                & "It is limited to 3 entries in the log." & Chr(13) & Chr(13) _
                                & "To register this program, visit" & Chr(13) _
                                & "www.registration.example", , _
                                "DEMO VERSION LIMIT")
                            Else

                                ' NdxMax is kept in step with the rows added to logList, and every
                                ' grid write below uses NdxMax as its row.
                                newRow = logList.NewRow()
                                With logList
                                    .Rows.Add(newRow)
                                End With

                                NdxMax = NdxMax + 1

                                ' Column 0 is cleared so the QSO_DATE and TIME_ON cases, which
                                ' read it back, can tell whether the other half is already there.
                                grdLog.Item(NdxMax, 0) = ""

                                Do
                                    ' InStr gives 0 when no '<' remains, so ptr becomes 1 and the
                                    ' loop ends.
                                    ptr = InStr(ptr1, strRead, "<") + 1
                                    If ptr = 1 Then Exit Do

                                    ptr1 = InStr(ptr, strRead, ">")

                                    ' Text between '<' and '>', upper-cased, such as "CALL:5" or
                                    ' "QSO_DATE:8:D".
                                    stTag = UCase(Mid(strRead, ptr, ptr1 - ptr))
                                    If (InStr(stTag, ":") > 0) Then
                                        stTagName = Mid(stTag, 1, InStr(stTag, ":") - 1)
                                        ' Val reads up to five characters after the first colon
                                        ' and stops at a non-digit, so "8:D" gives 8.
                                        ' "<CALL:5>K1ABC" gives the name CALL and the value K1ABC,
                                        ' taken from strRead in its original case.
                                        LogValue = Mid(strRead, ptr1 + 1, CInt(Val(Mid(stTag, InStr(stTag, ":") + 1, 5))))
                                    Else
                                        stTagName = stTag
                                    End If

                                    Select Case stTagName
                                        Case "QSO_DATE"
                                            '=============================
                                            ' Prepares and formats the combination of QSO_DATE and TIME_ON
                                            QSO_DATE = Convert.ToString(grdLog.Item(NdxMax, 0))
                                            'change dates here
                                            If mnuDDMMYYYY.Checked Then
                                                ' The value is read as four year digits, then two
                                                ' month digits, then two day digits; this branch
                                                ' writes day/month/year.
                                                QSO_DATE_FMTD = Mid(LogValue, 7, 2) & "/" & Mid(LogValue, 5, 2) & "/" & Mid(LogValue, 1, 4)
                                            ElseIf mnuYYYYMMDD.Checked Then
                                                QSO_DATE_FMTD = Mid(LogValue, 1, 4) & "/" & Mid(LogValue, 5, 2) & "/" & Mid(LogValue, 7, 2)
                                            ElseIf mnuYYYYDDMM.Checked Then
                                                QSO_DATE_FMTD = Mid(LogValue, 1, 4) & "/" & Mid(LogValue, 7, 2) & "/" & Mid(LogValue, 5, 2)
                                            Else
                                                QSO_DATE_FMTD = Mid(LogValue, 5, 2) & "/" & Mid(LogValue, 7, 2) & "/" & Mid(LogValue, 1, 4)
                                            End If
                                            ' If TIME_ON came first, column 0 already holds the
                                            ' time, so the result is "date time" whatever the tag
                                            ' order.
                                            If QSO_DATE.Length > 0 Then QSO_DATE_FMTD = QSO_DATE_FMTD & " " & QSO_DATE
                                            grdLog.Item(NdxMax, 0) = QSO_DATE_FMTD
                                        Case "TIME_ON"
                                            QSO_DATE_FMTD = Convert.ToString(grdLog.Item(NdxMax, 0))
                                            If QSO_DATE_FMTD.Length = 0 Then
                                                ' Six digits HHMMSS become HH:MM:SS; a four-digit
                                                ' "1432" gives "14:32:", because Mid past the end
                                                ' returns "".
                                                QSO_DATE_FMTD = Mid(LogValue, 1, 2) & ":" & Mid(LogValue, 3, 2) & ":" & Mid(LogValue, 5, 2)
                                            Else
                                                QSO_DATE_FMTD = QSO_DATE_FMTD & " " & Mid(LogValue, 1, 2) & ":" & Mid(LogValue, 3, 2) & ":" & Mid(LogValue, 5, 2)
                                            End If
                                            grdLog.Item(NdxMax, 0) = QSO_DATE_FMTD
                                        Case "CALL"
                                            grdLog.Item(NdxMax, 1) = LogValue
                                        Case "FREQ"
                                            grdLog.Item(NdxMax, 2) = LogValue
                                        Case "MODE"
                                            grdLog.Item(NdxMax, 3) = LogValue
                                        Case "TX_PWR"
                                            grdLog.Item(NdxMax, 4) = LogValue
                                        Case "RST_SENT"
                                            grdLog.Item(NdxMax, 5) = LogValue
                                        Case "RST_RCVD"
                                            grdLog.Item(NdxMax, 6) = LogValue
                                        Case "NAME"
                                            grdLog.Item(NdxMax, 7) = LogValue
                                        Case "QTH"
                                            grdLog.Item(NdxMax, 8) = LogValue
                                        Case "COMMENTS"
                                            grdLog.Item(NdxMax, 9) = LogValue
                                        Case "QSL_SENT"
                                            ' A Y anywhere counts as Yes, so "y" and "YES" give
                                            ' Yes, while "N" or "R" give No.
                                            If InStr(UCase(LogValue), "Y") > 0 Then
                                                grdLog.Item(NdxMax, 10) = "Yes"
                                            Else
                                                grdLog.Item(NdxMax, 10) = "No"
                                            End If
                                        Case "QSL_RCVD"
                                            If InStr(UCase(LogValue), "Y") > 0 Then
                                                grdLog.Item(NdxMax, 11) = "Yes"
                                            Else
                                                grdLog.Item(NdxMax, 11) = "No"
                                            End If

                                        Case "BAND"
                                            grdLog.Item(NdxMax, 12) = LogValue
                                        Case "OPERATOR"
                                            grdLog.Item(NdxMax, 13) = LogValue
                                        Case "CONTEST_ID"
                                            grdLog.Item(NdxMax, 14) = LogValue
                                        Case "STX"
                                            grdLog.Item(NdxMax, 15) = LogValue
                                        Case "SRX"
                                            grdLog.Item(NdxMax, 16) = LogValue
                                        ' GoTo Top leaves the Do loop to add a new row when
                                        ' another '<' follows; otherwise the test at the loop's
                                        ' end stops it.
                                        Case "EOR"

                                            If InStr(ptr1, strRead, "<") > 0 Then
                                                GoTo Top
                                            End If
                                        Case "EOH"
                                            ' This skips the end-of-data test, but the next pass
                                            ' still stops when InStr finds no '<'.
                                            Continue Do


                                        Case Else

                                            ' A name already in a box is left alone; otherwise it
                                            ' takes the first empty box. Boxes fill in order of
                                            ' first appearance, and a fifth distinct name fits
                                            ' none, so its value is not stored.
                                            If stTagName = txtLogEditTag1.Text Or stTagName = txtLogEditTag2.Text Or stTagName = txtLogEditTag3.Text Or stTagName = txtLogEditTag4.Text Then
                                            ElseIf txtLogEditTag1.Text = "" Then
                                                txtLogEditTag1.Text = stTagName
                                            ElseIf txtLogEditTag2.Text = "" Then
                                                txtLogEditTag2.Text = stTagName
                                            ElseIf txtLogEditTag3.Text = "" Then
                                                txtLogEditTag3.Text = stTagName
                                            ElseIf txtLogEditTag4.Text = "" Then
                                                txtLogEditTag4.Text = stTagName
                                            End If

                                            If stTagName = txtLogEditTag1.Text Then
                                                grdLog.Item(NdxMax, 17) = LogValue
                                            ElseIf stTagName = txtLogEditTag2.Text Then
                                                grdLog.Item(NdxMax, 18) = LogValue
                                            ElseIf stTagName = txtLogEditTag3.Text Then
                                                grdLog.Item(NdxMax, 19) = LogValue
                                            ElseIf stTagName = txtLogEditTag4.Text Then
                                                grdLog.Item(NdxMax, 20) = LogValue
                                            End If


                                    End Select
                                    ' Stops after the last tag when it isn't an EOR.
                                    If InStr(ptr1, strRead, "<") <= 0 Then Exit Do
                                Loop
                            End If

                        End If

                        ' Have SaveAs switch to the new log file name; otherwise after SaveAs, subsequent File/Save saves to the log file name originally opened on startup
                        stLogFileName = openFileDialog.FileName
                        ' Reached only when the first line was not empty, even if the header held
                        ' no tags.
                        SaveIniFile()

                    Else                                                ' INVALID FILE TYPE
                        ' Nothing above was cleared, so the grid and logList keep the previous
                        ' log.
                        MsgBox(.FileName & " is not a valid CTR Log file.", , "Invalid Log File")
                        reader.Close()


                    End If

                Catch ex As Exception
                    ' Any open or read error ends the load with a message. The grid is still shown
                    ' and the guard is still cleared below.
                    MsgBox(.FileName & " is not a valid CTR Log file.", , "Invalid Log File")
                    Exit Try
                End Try
            End If
        End With
        ' Reached after a load, a bad first line, an exception, or an empty file name.
        grdLog.Visible = True
        grdLog.CurrentRowIndex = 0
        grdLog.Refresh()


        ' Cleared last, so a call made during the refresh above still returns at once.
        boNoRecurse = False

    End Sub

End Class
