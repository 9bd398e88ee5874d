' Handles the radio's memory list: sending a list row, or the editor's current values, out to the
' radio, and the overlay panel that edits one grid row at a time. Grid rows are read by column
' position: 0 holds the 1-based memory number, 1 the name, 2 the frequency, 3 the mode, 6 the tone
' type, 7 the tone or DCS code, 8 the filter and 9 the notes. EditList opens the editor and fills
' it from the current grid row. OK and Apply write back by calling UpdateGrdList, while Cancel
' reads the mode word in txtEditReturn (ADD, SAVE, EDIT or empty) to decide whether the last row
' is dropped. A leading asterisk on a name marks the row as selected; both the selection menus and
' the editor's priority box rely on this mark.
Option Strict Off
Option Explicit On 
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Data

Partial Public Class CTR
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' True while EditList runs, so the editor is not reloaded from inside itself.
    ''' </summary>
    Private m_BusyEditList As Boolean

    ''' <summary>
    ''' source picks where the values come from: "LIST" reads the grid's current row and "EDIT"
    ''' reads the editor controls. Nothing happens unless the radio is online. Once polling has been
    ''' stopped, every path ends at Send2TxrEnd, which restarts it, including the early jumps taken
    ''' for a zero or unreadable frequency.
    ''' </summary>
    Private Sub SendList2Radio(ByVal source As String)
        '*****************************************************************************************************
        ' SendList2Radio: Transfers a list item to the radio.
        '
        '   Calls:     DelayTime      
        '              DisablePolling
        '              EnableTmrPoll
        '              FormatFreq
        '              SelectBand
        '              SetMode
        '              SetScanMode
        '              TxFreq
        '              TxTone
        '******************************************************************************************************
        '
        Dim selRow As Integer
        Dim bytMode As Byte
        Dim stFreq As String
        Dim stMode As String
        Dim stTone As String

        Dim stName As String
        Dim stCTStat As String
        Dim stDCS As String
        Dim stFilter As String
        Dim stNotes As String
        '
        If Not chkOnLine.Checked Then Exit Sub
        '
        DisablePolling()
        ' Scanning is switched off before the transfer whenever the scan button reads BECN, and
        ' this method does not turn it back on.
        If btnCtrlScan.Text = "BECN" Then SetScanMode(False)
        '
        With grdList
            ' CurrentRowIndex is -1 when the grid has no current row; then nothing is sent, but
            ' polling is still re-enabled. In EDIT mode the row number only feeds the M# label at
            ' the end.
            selRow = .CurrentRowIndex
            If selRow > -1 Then
                Select Case source
                    Case "LIST"
                        stName = Trim(Convert.ToString(.Item(selRow, 1)))
                        stFreq = Convert.ToString(.Item(selRow, 2))
                        stMode = UCase(Convert.ToString(.Item(selRow, 3)))
                        stCTStat = UCase(Trim(Convert.ToString(grdList.Item(selRow, 6))))
                        stTone = Trim(Convert.ToString(grdList.Item(selRow, 7)))
                        ' stDCS keeps the raw column 7 text, because that one column holds either
                        ' a tone or a DCS code, depending on column 6.
                        stDCS = stTone
                        ' Short whole tone values gain a decimal: "100" becomes "100.0" and "67"
                        ' becomes "67.0". "88.5" already has a dot and "1000" has four characters,
                        ' so both are left as they are.
                        If stTone.Length > 0 And stTone.Length < 4 And InStr(stTone, ".") = 0 Then stTone = stTone & ".0"
                        stFilter = Trim(Convert.ToString(grdList.Item(selRow, 8)))
                        stNotes = Convert.ToString(grdList.Item(selRow, 9))
                    Case "EDIT"
                        stName = Trim(txtListName.Text)
                        stFreq = Trim(txtListRxFreq.Text)
                        stMode = UCase(Trim(cboListRxMode.Text))
                        stCTStat = UCase(Trim(cboListToneType.Text))
                        stTone = Trim(cboListTone.Text)
                        stDCS = Trim(cboListDCS.Text)
                        stFilter = Trim(cboListFilter.Text)
                        stNotes = Trim(txtListNotes.Text)
                End Select
                '
                Try
                    ' Only the first four characters are tested. "146.520" gives "146.", which is
                    ' 146, so the transfer goes on. "0000.000" gives 0 and "abc" throws, and both
                    ' jump straight to re-enabling polling.
                    If CSng(Mid(Trim(stFreq), 1, 4)) = 0 Then
                        GoTo Send2TxrEnd
                    End If
                Catch
                    GoTo Send2TxrEnd
                End Try

                ' The frequency is formatted and its band selected before any mode or frequency
                ' command is sent, and the form is repainted so the change shows at once.
                FormatFreq(stFreq)
                SelectBand(stFreq)
                Me.Refresh()

                ' The target frequency is shown in txtFreqScroll while the commands go out; it is
                ' hidden again after TxFreq.
                txtFreqScroll.Text = stFreq
                txtFreqScroll.Visible = True
                If stMode <> "" Then
                    bytMode = &HFF ' Set to bogus value.
                    ' &HFF stays as a sentinel unless a radio branch maps the mode name. Only the
                    ' Icom PCR1000 branch does so, mapping LSB=0 through FMW=5. For other radios,
                    ' or for mode names not listed, SetMode is skipped and only the frequency is
                    ' sent.
                    Select Case cboRadio.SelectedIndex
                        Case inYaesu
                            Select Case cboModel.SelectedIndex
                                    '
                                    ' *** Insert Yaesu Code here. ***
                                    '
                            End Select
                        Case inKen
                            '
                            ' *** Insert Ken Code here. ***
                            '
                        Case inIcom
                            If cboModel.Text = "PCR1000" Then
                                ' Set the mode.
                                Select Case stMode
                                    Case "LSB"
                                        bytMode = 0
                                    Case "USB"
                                        bytMode = 1
                                    Case "AM"
                                        bytMode = 2
                                    Case "CW"
                                        bytMode = 3
                                    Case "FM"
                                        bytMode = 4
                                    Case "FMW"
                                        bytMode = 5
                                End Select
                                ' The list's filter is applied to the main filter box only for the
                                ' PCR1000; EditList likewise shows the filter field only for that
                                ' model.
                                cboFilter.Text = stFilter
                            End If
                    End Select
                    ' &HFF is the largest Byte value, so this test is true only when a mode was
                    ' actually mapped.
                    If bytMode < &HFF Then
                        Dim stTempFreq As String
                        Try
                            stTempFreq = Trim(Mid(stFreq, 1, InStr(stFreq, ".") - 1))
                        Catch
                        End Try
                        ' A delay of 50 separates the mode command from the frequency command that
                        ' follows.
                        SetMode(bytMode, stFreq)
                        DelayTime(50)
                    End If
                End If
                ' The frequency is sent after the mode and then copied into the main frequency
                ' display.
                TxFreq(stFreq)
                txtFreq.Text = stFreq
                txtFreqScroll.Text = stFreq
                txtFreqScroll.Visible = False

                Try
                    ' Tone settings are applied only when the main mode box reads FM. An exception
                    ' inside this block ends it quietly, and TxTone is then not called.
                    If cboMode.Text = "FM" Then
                        ' ValueMember holds the marker SENDLIST2RADIO only while this method
                        ' changes the tone controls, and it is reset to empty right afterwards.
                        cboToneType.ValueMember = "SENDLIST2RADIO"
                        ' T-ENCODE always selects index 1 with the tone. T-ENC/DEC and TONE select
                        ' index 1 for inKen and for the Icom PCR1000, but leave the index
                        ' unchanged for inYaesu. DCS and any other text select index 0.
                        Select Case UCase(stCTStat)
                            Case "T-ENCODE"
                                cboToneType.SelectedIndex = 1
                                cboTone.Text = stTone
                            Case "T-ENC/DEC", "TONE"
                                Select Case cboRadio.SelectedIndex
                                    Case inYaesu
                                        Select Case cboModel.SelectedIndex
                                                '
                                                ' *** Insert Yaesu Code here. ***
                                                '
                                        End Select
                                    Case inKen
                                        cboToneType.SelectedIndex = 1
                                    Case inIcom
                                        If cboModel.Text = "PCR1000" Then
                                            cboToneType.SelectedIndex = 1
                                        End If
                                End Select
                                cboTone.Text = stTone
                            ' For DCS the DCS box is given empty text and index 0 is chosen, so
                            ' the code from column 7 is not placed in cboDCS.
                            Case "DCS"
                                cboToneType.SelectedIndex = 0
                                stDCS = ""
                                stTone = ""
                                cboDCS.Text = stDCS
                            Case Else
                                cboToneType.SelectedIndex = 0
                                cboTone.Text = ""
                        End Select
                        cboToneType.ValueMember = ""
                        ' A delay of 50 follows the tone control changes before TxTone sends them.
                        DelayTime(50)
                        TxTone()
                    End If
                Catch
                End Try
                '
                If stName.Length > 0 Then
                    lblName.Text = stName
                Else
                    lblName.Text = stDefaultName
                End If
                If stNotes.Length > 0 Then
                    lblNotes.Text = stNotes
                Else
                    lblNotes.Text = ""
                End If
                With lblMem
                    .Visible = True
                    ' The memory label is 1-based, so grid row 0 shows "M#1".
                    .Text = "M#" & Convert.ToString(selRow + 1)
                End With
            End If
        End With

Send2TxrEnd:
        EnableTmrPoll()
    End Sub
    ''' <summary>
    ''' Opens the edit panel over the form and loads it from the grid's current row. editRow must be
    ''' a valid row index, since it indexes the header list directly; the Edit menu checks that
    ''' freqList has rows before calling. Every field is first reset to a default and then
    ''' overwritten from the row, so nothing from a previously edited row is left behind.
    ''' </summary>
    Private Sub EditList()
        '******************************************************************************************************
        ' EditList:
        '******************************************************************************************************
        '
        Dim X As Integer
        Dim editRow As Integer
        '
        editRow = grdList.CurrentRowIndex
        ' cboEditListHeader_SelectedIndexChanged calls EditList, and changing the header combo
        ' below can raise that event. This check turns the nested call into a no-op. editRow is
        ' read before the check.
        If m_BusyEditList Then Exit Sub
        m_BusyEditList = True
        '
        With pnlEditList
            ' The panel is pinned to the top-left corner and brought to the front so it covers the
            ' form.
            .Top = 0
            .Left = 0
            .Visible = True
            .BringToFront()
        End With
        '
        ' Load the RxMode drop down list box.
        '
        With cboListRxMode
            ' The mode choices are copied from the main mode box each time, so the editor always
            ' offers the same modes as the radio controls.
            .Items.Clear()
            For X = 0 To cboMode.Items.Count - 1
                .Items.Add(cboMode.Items(X))
            Next
        End With
        '
        ' Load the Header drop down list.
        '
        cboEditListHeader.Items.Clear()
        ' Header entries read like "M#3: name" for row index 2. The count comes from freqList
        ' while the names come from grdList, so the grid must show freqList's rows in the same
        ' order.
        For X = 0 To freqList.Rows.Count - 1
            cboEditListHeader.Items.Add("M#" & X + 1 & ": " & Trim(Convert.ToString(grdList.Item(X, 1))))
        Next
        '
        cboEditListHeader.Text = Convert.ToString(cboEditListHeader.Items(editRow))
        '
        cboListDCS.Left = cboListTone.Left
        cboListDCS.Top = cboListTone.Top
        '
        ' Update the screen.
        '
        txtListName.Text = ""
        chkListPriority.Checked = False
        txtListRxFreq.Text = ""
        cboListRxMode.SelectedIndex = 0
        cboListToneType.SelectedIndex = 0
        cboListTone.SelectedIndex = 0
        cboListDCS.SelectedIndex = 0
        cboListFilter.Text = ""
        txtListNotes.Text = ""
        ' The filter field and its label are shown only for the PCR1000.
        If cboModel.Text <> "PCR1000" Then
            cboListFilter.Visible = False
            lblListFilter.Visible = False
        Else
            cboListFilter.Visible = True
            lblListFilter.Visible = True
        End If
        '
        ' Assign value from the list to screen display.
        '
        With grdList
            txtListName.Text = Convert.ToString(.Item(editRow, 1))
            ' A trimmed name starting with "*" ticks the priority box; this is the same mark that
            ' SetListSel adds and removes.
            If InStr(Trim(txtListName.Text), "*") = 1 Then
                chkListPriority.Checked = True
            Else
                chkListPriority.Checked = False
            End If
            txtListRxFreq.Text = Convert.ToString(.Item(editRow, 2))
            cboListRxMode.Text = Convert.ToString(.Item(editRow, 3))
            '
            If cboListRxMode.Text.Length = 0 Then cboListRxMode.Text = "LSB"

            ' Modes beginning with FM, such as FM and FMW, show the tone type controls; every
            ' other mode hides all tone controls.
            If InStr(UCase(cboListRxMode.Text), "FM") = 1 Then
                cboListToneType.Visible = True
                lblListTnType.Visible = True
                cboListToneType.Text = Convert.ToString(.Item(editRow, 6))
                ' Type text containing ENC (T-ENCODE, T-ENC/DEC) or equal to TONE shows column 7
                ' as a tone. DCS shows it as a code. Any other type clears and hides both boxes.
                If InStr(UCase(cboListToneType.Text), "ENC") > 0 Or UCase(cboListToneType.Text) = "TONE" Then
                    cboListTone.Text = Convert.ToString(.Item(editRow, 7))
                    cboListTone.Visible = True
                    cboListDCS.Visible = False
                    lblListTnCode.Visible = True
                    lblListTnCode.Text = "Tone:"
                ElseIf UCase(cboListToneType.Text) = "DCS" Then
                    cboListDCS.Text = Convert.ToString(.Item(editRow, 7))
                    cboListTone.Visible = False
                    cboListDCS.Visible = True
                    lblListTnCode.Visible = True
                    lblListTnCode.Text = "Code:"
                Else
                    cboListTone.Text = ""
                    cboListDCS.Text = ""
                    cboListTone.Visible = False
                    cboListDCS.Visible = False
                    lblListTnCode.Visible = False
                End If
            Else
                cboListToneType.Visible = False
                lblListTnType.Visible = False
                lblListTnCode.Visible = False
                cboListDCS.Visible = False
                cboListTone.Visible = False
            End If
            cboListFilter.Text = Convert.ToString(.Item(editRow, 8))
            ' An empty filter defaults to "2.8".
            If cboListFilter.Text.Length = 0 Then
                cboListFilter.Text = "2.8"
            End If
            txtListNotes.Text = Convert.ToString(.Item(editRow, 9))
            '
            txtListName.Focus()
        End With
        ' The flag is cleared only here, at the end of a full reload.
        m_BusyEditList = False
    End Sub
    Private Sub pnlEditList_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlEditList.GotFocus
        ' Disable the keyboard.
        inpPanel.Enabled = False
    End Sub
    ''' <summary>
    ''' Name and notes take free text, so they turn the on-screen keyboard on and the numeric keypad
    ''' off. The other fields either switch to the keypad or turn both off.
    ''' </summary>
    Private Sub txtListName_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtListName.GotFocus
        DisableKeyPad()
        inpPanel.Enabled = True
    End Sub
    Private Sub txtListRxFreq_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtListRxFreq.GotFocus
        ' Disable the keyboard.
        inpPanel.Enabled = False

        ' The keypad starts from the current frequency text and is tagged with LISTRXFREQ and a
        ' caption before EnableKeyPad shows it.
        txtFreqInput.Text = txtListRxFreq.Text
        txtKeyPadReturnType.Text = "LISTRXFREQ"
        lblKeyPad.Text = "LIST: FREQUENCY"
        EnableKeyPad()
    End Sub
    Private Sub cboListRxMode_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboListRxMode.GotFocus
        DisableKeyPad()
        inpPanel.Enabled = False
    End Sub
    Private Sub cboListToneType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboListToneType.SelectedIndexChanged
        DisableKeyPad()
        inpPanel.Enabled = False
        ' The item order is assumed to be 0 for none, 1 and 2 for tone types and 3 for DCS,
        ' matching the text checks in EditList.
        Select Case cboListToneType.SelectedIndex
            Case 0
                cboListTone.Visible = False
                cboListDCS.Visible = False
                lblListTnCode.Visible = False
            Case 1, 2
                cboListTone.Visible = True
                cboListDCS.Visible = False
                lblListTnCode.Visible = True
                lblListTnCode.Text = "Tone:"
            Case 3
                cboListTone.Visible = False
                cboListDCS.Visible = True
                lblListTnCode.Visible = True
                lblListTnCode.Text = "Code:"
        End Select
    End Sub
    Private Sub cboListToneType_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboListToneType.GotFocus
        DisableKeyPad()
        inpPanel.Enabled = False
    End Sub
    Private Sub cboListTone_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboListTone.GotFocus
        DisableKeyPad()
        inpPanel.Enabled = False
    End Sub
    Private Sub cboListDCS_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboListDCS.GotFocus
        DisableKeyPad()
        inpPanel.Enabled = False
    End Sub
    Private Sub cboListFilter_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboListFilter.SelectedIndexChanged
        DisableKeyPad()
        inpPanel.Enabled = False
    End Sub
    Private Sub txtListNotes_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtListNotes.GotFocus
        DisableKeyPad()
        inpPanel.Enabled = True
    End Sub
    Private Sub btnListEditCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnListEditCancel.Click
        '******************************************************************************************************
        ' btnListEditCancel_Click: Closes the editor.
        '******************************************************************************************************
        '
        Select Case UCase(txtEditReturn.Text)
            ' For ADD and SAVE the new entry, always the last row, is deleted on cancel, even after
            ' the header list moved to another entry. For EDIT the row stays as it was.
            Case "ADD"
                Call freqList.Rows(freqList.Rows.Count - 1).Delete()
                grdList.CurrentRowIndex = freqList.Rows.Count - 1
            Case "SAVE"
                ' SAVE and EDIT return to the control tab, while ADD stays on the current tab. An
                ' empty mode, as set by the Edit menu, only hides the panel.
                tabCtrl.SelectedTab = tabControl
                Call freqList.Rows(freqList.Rows.Count - 1).Delete()
                grdList.CurrentRowIndex = freqList.Rows.Count - 1
            Case "EDIT"
                tabCtrl.SelectedTab = tabControl
        End Select
        pnlEditList.Visible = False
        DisableKeyPad()
        inpPanel.Enabled = False
    End Sub
    Private Sub mnuListAdd_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuListAdd.Click
        '******************************************************************************************************
        ' mnuListAdd_Click: Adds a line to the scan list.
        '
        '   Calls:     AddFreq2List
        '******************************************************************************************************
        '
        Call AddFreq2List(0)
    End Sub
    Private Sub mnuListDel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuListDel.Click
        '******************************************************************************************************
        ' mnuListDel_Click: Delete currently selected row from the memory list.
        '******************************************************************************************************
        '
        Dim msgRtn As MsgBoxResult
        Dim tempRow As DataRow
        Dim X As Integer
        Dim inRow As Integer
        '
        If freqList.Rows.Count < 2 Then
            MsgBox("The list must contain at least one entry.", MsgBoxStyle.OKOnly, "List")
            Exit Sub
        End If
        '
        X = grdList.CurrentRowIndex
        '
        Try
            msgRtn = MsgBox("Are you sure you want to delete Memory #" & (grdList.CurrentRowIndex + 1) & "?", MsgBoxStyle.YesNo, "Delete Row")
            If msgRtn = vbYes Then
                With freqList.Rows
                    tempRow = .Item(grdList.CurrentRowIndex)
                    ' Rows.Remove takes the row out of the table immediately, so the count and the
                    ' later indices shift at once.
                    .Remove(tempRow)
                    ' The grid is hidden while column 0 is rewritten with 1-based numbers from the
                    ' top down.
                    grdList.Visible = False
                    '
                    ' Renumber the list.
                    For inRow = 0 To freqList.Rows.Count - 1
                        grdList.Item(inRow, 0) = inRow + 1
                    Next
                    '
                    grdList.Visible = True
                End With
                lblListModified.Visible = True
                boListModified = True
            End If
            ' The selection is restored even when the answer was No. Example: with 5 rows,
            ' deleting index 4 leaves 4 rows, so X=4 is out of range and the last row, index 3, is
            ' chosen.
            If X <= freqList.Rows.Count - 1 Then
                grdList.CurrentRowIndex = X
            Else
                grdList.CurrentRowIndex = freqList.Rows.Count - 1
            End If
        Catch
        End Try
        grdList.Focus()
    End Sub
    Private Sub mnuListEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuListEdit.Click
        '******************************************************************************************************
        ' mnuListEdit_Click: Initiates the list edit menu.
        '******************************************************************************************************
        '
        If freqList.Rows.Count > 0 Then
            ' With an empty return mode, Cancel only hides the panel and OK does not switch tabs.
            txtEditReturn.Text = ""
            EditList()
        Else
            MsgBox("There are not List entries to edit.", MsgBoxStyle.OKOnly, "List Empty")
        End If
    End Sub
    Private Sub mnuListToggleSel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuListToggleSel.Click
        '******************************************************************************************************
        ' mnuListToggleSel_Click:
        '******************************************************************************************************
        '
        SetListSel(1, grdList.CurrentRowIndex)
        lblListModified.Visible = True
        boListModified = True
    End Sub
    Private Sub mnuListSelAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuListSelAll.Click
        '******************************************************************************************************
        ' mnuListSelAll_Click: Sets all list items as "selected".
        '******************************************************************************************************
        '
        Dim X As Integer
        Dim savRow As Integer
        '
        savRow = Math.Max(grdList.CurrentRowIndex, 0)
        grdList.Visible = False
        For X = 0 To freqList.Rows.Count - 1
            ' Action -1 only adds the mark, so rows that are already marked are left as they are.
            SetListSel(-1, X)
        Next
        lblListModified.Visible = True
        boListModified = True
        grdList.CurrentRowIndex = savRow
        grdList.Visible = True
    End Sub
    Private Sub mnuListUnSel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuListUnSel.Click
        '******************************************************************************************************
        ' mnuListUnSel_Click: Sets all list items as "unselected".
        '******************************************************************************************************
        '
        Dim X As Integer
        Dim savRow As Integer
        '
        savRow = Math.Max(grdList.CurrentRowIndex, 0)
        grdList.Visible = False
        For X = 0 To freqList.Rows.Count - 1
            ' Action 0 only removes the mark, so unmarked rows are not rewritten.
            SetListSel(0, X)
        Next
        grdList.CurrentRowIndex = savRow
        grdList.Visible = True
        lblListModified.Visible = True
        boListModified = True
    End Sub
    Private Sub mnuTrackSelected_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuTrackSelected.Click
        ' The grid background shows the check state: light blue when checked and linen when not.
        mnuTrackSelected.Checked = Not mnuTrackSelected.Checked
        If Not mnuTrackSelected.Checked Then
            grdList.BackColor = System.Drawing.Color.Linen
        Else
            grdList.BackColor = System.Drawing.Color.LightBlue
        End If
    End Sub
    Private Sub mnuSaveScanActivity_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSaveScanActivity.Click
        ' Only the check mark is toggled here.
        mnuSaveScanActivity.Checked = Not mnuSaveScanActivity.Checked
    End Sub
    ''' <summary>
    ''' Adds, removes or toggles the leading "*" selection mark in the name column of one grid row.
    ''' Action 1 toggles, -1 marks and 0 unmarks; -1 and 0 return without writing when the row is
    ''' already in the wanted state. Only an asterisk in the very first character counts as a mark.
    ''' </summary>
    Private Sub SetListSel(ByVal action As Integer, ByVal selRow As Integer)
        '******************************************************************************************************
        ' SetListSel:
        '******************************************************************************************************
        '
        Dim stMem As String
        '
        With grdList
            stMem = Convert.ToString(.Item(selRow, 1))
            Select Case action
                Case 1
                    If InStr(stMem, "*") = 1 Then
                        ' Removing works like this: "* Tower" is read from position 2, giving "
                        ' Tower", and Trim then leaves "Tower". Adding puts "* " in front of the
                        ' name, so a round trip gives back the name trimmed.
                        stMem = Trim(Mid(stMem, 2, stMem.Length - 1))
                    Else
                        stMem = "* " & stMem
                    End If
                Case -1
                    If Not InStr(stMem, "*") = 1 Then
                        stMem = "* " & stMem
                    Else
                        Exit Sub
                    End If
                Case 0
                    If InStr(stMem, "*") = 1 Then
                        stMem = Trim(Mid(stMem, 2, stMem.Length - 1))
                    Else
                        Exit Sub
                    End If
            End Select
            ' Any action value other than 1, -1 or 0 writes the name back unchanged.
            .Item(selRow, 1) = stMem
        End With
    End Sub
    Private Sub cboEditListHeader_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboEditListHeader.SelectedIndexChanged
        ' Picking another entry in the header moves the grid row and reloads the editor from it.
        ' Any edits not yet applied are replaced by that row's stored values.
        grdList.CurrentRowIndex = cboEditListHeader.SelectedIndex
        EditList()
    End Sub
    Private Sub btnListEditApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnListEditApply.Click
        Dim stEditReturn As String
        '
        stEditReturn = txtEditReturn.Text
        txtEditReturn.Text = ""
        UpdateGrdList()
        txtEditReturn.Text = stEditReturn
    End Sub
    Private Sub btnListEditOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnListEditOk.Click
        '******************************************************************************************************
        ' btnListEditOk_Click: Accepts data entry from edit screen and closes edit screen.
        '******************************************************************************************************
        '
        Dim errFlag As Boolean
        '
        Chk4DupUserTag(errFlag)
        '
        If errFlag Then Exit Sub
        UpdateGrdList()
        pnlEditList.Visible = False
        '
        If txtEditReturn.Text = "EDIT" Then
            tabCtrl.SelectedTab = tabControl
            tabCtrl.Refresh()
        End If
        DisableKeyPad()
        inpPanel.Enabled = False
    End Sub
    ''' <summary>
    ''' Forces the four txtLogEditTag boxes to upper case in place. It then sets errFlag when any
    ''' tag's text is found inside the other three joined by spaces. The test is substring
    ''' containment, so tag1 "NET" and tag2 "NETWORK" count as duplicates, and so do "net" and
    ''' "NET". Blank or all-space tags are never tested themselves. The tags are checked in order
    ''' from 1 to 4, and the first hit shows the message.
    ''' </summary>
    Private Sub Chk4DupUserTag(ByRef errFlag As Boolean)
        '******************************************************************************************************
        ' Chk4DupUserTag:
        '******************************************************************************************************
        '
        Dim stTemp As String
        '
        errFlag = False
        txtLogEditTag1.Text = UCase(txtLogEditTag1.Text)
        txtLogEditTag2.Text = UCase(txtLogEditTag2.Text)
        txtLogEditTag3.Text = UCase(txtLogEditTag3.Text)
        txtLogEditTag4.Text = UCase(txtLogEditTag4.Text)
        stTemp = txtLogEditTag2.Text & " " & txtLogEditTag3.Text & " " & txtLogEditTag4.Text
        If (InStr(stTemp, txtLogEditTag1.Text) > 0 And Not Trim(txtLogEditTag1.Text) = "") Then
            '
            ' Duplicate labels.
Errexit:
            ' Errexit is reached by falling through for tag 1 and by GoTo for tags 2 to 4, so all
            ' four share this message and the errFlag setting.
            MsgBox("There are duplicate user tags in this entry." & Chr(13) & _
                   "Tags must be unique.", MsgBoxStyle.OKOnly, "Duplicate User Tag")
            errFlag = True
        Else
            stTemp = txtLogEditTag1.Text & " " & txtLogEditTag3.Text & " " & txtLogEditTag4.Text
            If (InStr(stTemp, txtLogEditTag2.Text) > 0 And Not Trim(txtLogEditTag2.Text) = "") Then
                GoTo Errexit
            Else
                stTemp = txtLogEditTag1.Text & " " & txtLogEditTag2.Text & " " & txtLogEditTag4.Text
                If (InStr(stTemp, txtLogEditTag3.Text) > 0 And Not Trim(txtLogEditTag3.Text) = "") Then
                    GoTo Errexit
                Else
                    stTemp = txtLogEditTag1.Text & " " & txtLogEditTag2.Text & " " & txtLogEditTag3.Text
                    If (InStr(stTemp, txtLogEditTag4.Text) > 0 And Not Trim(txtLogEditTag4.Text) = "") Then
                        GoTo Errexit
                    End If
                    '
                    ' No Duplicates.
                End If
            End If
        End If
    End Sub
End Class
