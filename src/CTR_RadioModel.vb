' Handles the choice of radio make and model on the CTR form, runs the PCR1000 start-up command
' sequence and looks up a callsign on QRZ.com. cboRadio_SelectedIndexChanged clears and refills
' the model, tone-type and tone lists for the chosen make, resets the per-band VFO mode arrays and
' then calls SetBandRange and SetVFOModeArray. cboModel_SelectedIndexChanged then adjusts the
' lists and labels for the chosen model, so a make must be picked before its model.
' InitializeRadio sends the PCR1000 command sequence and stops as soon as chkOnLine is cleared.
' LookupDXCall downloads the callsign page and cuts the name and address out of its HTML.
#Region " Option Statements "
Option Strict On
Option Explicit On 
#End Region

#Region " Availiable VFO Modes, for now Icom/Yaesu only "
'Receiver Name   Mode#      Updated by CTR?
'AM              00         Yes
'CW(1)           01         Yes
'Ralt(2)         02         No
'FM              03         Yes
'SSB(0)          04         Yes
'Palt(3)         05         No
'FSK(4)          06         No
'FMw             07         No
'PCR2500         08         No

'VFO Modes:
'VFO              00
'Memory           02
'AutoMemory       10

'Tones Freq as Frequency in Hz
'67.0  'display "6700"  *08*
'69.3  'display "6930"  **09**
'71.9  'display "7190"  *10*
'74.4  'display "7440"  *11*
'77.0  'display "7700"  *12*
'79.7  'display "7970"  *13*
'82.5  'display "8250"  *14*
'85.4  'display "8540"  *15*
'88.5  'display "8850"  *16*
'91.5  'display "9150"  *17*
'94.8  'display "9480"  *18*
'97.4  'display "9740"  *19*
'100.0  'display "0000"  *20*
'103.5  'display "0350"  *21*
'107.2  'display "0720"  *22*
'110.9  'display "1090"  *23*
'114.8  'display "1480"  *24*
'118.8  'display "1880"  *25*
'123.0  'display "2300"  *26*
'127.3  'display "2730"  *27*
'131.8  'display "3180"  *28*
'136.5  'display "3650"  *29*
'141.3  'display "4130"  *30*
'146.2  'display "4620"  *31*
'151.4  'display "5140"  *32*
'156.7  'display "5670"  *33*
'159.8  'display "5980"  **37**
'162.2  'display "6220"  *34*
'165.5  'display "6550"  **38**
'167.9  'display "6790"  *35*
'171.3  'display "7130"  **39**
'173.8  'display "7380"  *36*
'177.3  'display "7730"  **40**
'179.9  'display "7990"  *44*
'183.5  'display "8350"  **41**
'186.2  'display "8620"  *45*
'189.9  'display "8990"  **42**
'192.8  'display "9280"  *46*
'196.6  'display "9660"  **43**
'199.5  'display "9950"  *47*
'203.5  'display "0350"  **B1**
'206.5  'display "0650"  *48*
'210.7  'display "1070"  **B2**
'218.1  'display "1810"  *49*
'225.7  'display "2570"  *50*
'229.1  'display "2910"  **B3**
'233.6  'display "3360"  *51*
'241.8  'display "4180"  *52*
'250.3  'display "5030"  *53*
'254.1  'display "5410"  **B4**
#End Region

Partial Public Class CTR
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Runs after cboRadio_SelectedIndexChanged has filled cboModel, and rebuilds the
	''' model-specific controls. stDefaultName and stRadioModel end up holding the label text built
	''' here.
	''' </summary>
	Private Sub cboModel_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboModel.SelectedIndexChanged
		Dim stMsg As String
		Dim bIcomAdrs As Byte
		Dim inModel As Integer

		' These controls start hidden or disabled for every model; the PCR1000 branch below shows
		' cboFilter again.
		cboFilter.Visible = False
		pnlPCRSettings.Visible = False
		lblCenter.Visible = False

		chkAFC.Enabled = False

		Select Case cboRadio.SelectedIndex
			Case inYaesu
				inModel = cboModel.SelectedIndex
				lblName.Text = "CTR: Yaesu " & Trim(cboModel.Text)
				stDefaultName = lblName.Text
				Try
					' For Yaesu, cboRadio_SelectedIndexChanged leaves cboToneType with no items,
					' so setting index 0 throws, and the empty Catch absorbs that.
					cboToneType.SelectedIndex = 0
				Catch
				End Try
			Case inIcom
				Select Case cboModel.Text
					Case "PCR1000"  'Find radios address being used by name
						' bIcomAdrs is only ever 0 in this method, so the Case Else branch below
						' always works with address 0.
						bIcomAdrs = 0
						cboFilter.Visible = True
						' A filter choice the user already made is kept; one is forced only when
						' nothing is selected.
						If cboFilter.SelectedIndex < 0 Then
							cboFilter.SelectedIndex = 0
						End If
						' The PCR1000 mode list replaces the make-level list, and its index order
						' is what cboMode.SelectedIndex refers to elsewhere.
						With cboMode
							.Items.Clear()
							.Items.Add("LSB")
							.Items.Add("USB")
							.Items.Add("AM")
							.Items.Add("CW")
							.Items.Add("FM")
							.Items.Add("FMw")
							.SelectedIndex = 0
						End With
						'Per Icom manual
						With cboToneType
							.Items.Clear()
							.Items.Add("No Tone")
							.Items.Add("Tone")
							.SelectedIndex = 0
						End With
						' Index 0 is the no-tone "Squelch" entry, so tone index n maps to the n-th
						' frequency in this list.
						With cboTone.Items
							.Clear()
							.Add("Squelch")
							.Add("67.0") '*08*
							.Add("69.3") '**09**
							.Add("71.0")
							.Add("71.9") '*10*
							.Add("74.4") '*11*
							.Add("77.0") '*12*
							.Add("79.7") '*13*
							.Add("82.5") '*14*
							.Add("85.4") '*15*
							.Add("88.5") '*16*
							.Add("91.5") '*17*
							.Add("94.8") '*18*
							.Add("97.4") '*19*
							.Add("100.0") '*20*
							.Add("103.5") '*21*
							.Add("107.2") '*22*
							.Add("110.9") '*23*
							.Add("114.8") '*24*
							.Add("118.8") '*25*
							.Add("123.0") '*26*
							.Add("127.3") '*27*
							.Add("131.8") '*28*
							.Add("136.5") '*29*
							.Add("141.3") '*30*
							.Add("146.2") '*31*
							.Add("151.4") '*32*
							.Add("156.7") '*33*
							.Add("159.8") '**37**
							.Add("162.2") '*34*
							.Add("165.5") '**38**
							.Add("167.9") '*35*
						End With
						cboTone.SelectedIndex = 0
					Case Else
						' Worked example: Hex(0) gives "0", which is padded to "00", so the menu
						' reads "Icom Adrs=00"; a value of 10 would give "A" and then "0A".
						inIcomAdrs = bIcomAdrs
						stMsg = Hex(bIcomAdrs)
						If stMsg.Length = 1 Then
							stMsg = "0" & stMsg
						End If
						mnuIcomAdrs.Text = "Icom Adrs=" & stMsg
				End Select
				lblName.Text = "CTR: Icom " & Trim(cboModel.Text)
				stDefaultName = lblName.Text
				stRadioModel = Trim(cboModel.Text)
		End Select

		SetBandRange()
		lblName.Text = stDefaultName

	End Sub

	''' <summary>
	''' Resets every make-dependent control, then fills in the lists for Kenwood or Icom. Yaesu gets
	''' no lists here, which leaves cboModel, cboToneType and cboTone empty.
	''' </summary>
	Private Sub cboRadio_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboRadio.SelectedIndexChanged
		Dim inBand As Integer

		' The Add calls below append, so the lists are cleared first to stop entries from the
		' previous make from piling up.
		cboModel.Items.Clear()
		cboModel.Text = ""
		cboToneType.Items.Clear()
		cboTone.Items.Clear()
		mnuIcomAdrs.Enabled = False
		cboFilter.Visible = False
		lblCenter.Visible = False
		chkAFC.Enabled = False

		Select Case cboRadio.SelectedIndex
			' This case is empty, so Yaesu skips all of the setup below and goes straight to
			' SetBandRange and SetVFOModeArray.
			Case inYaesu
			Case inKen
				'Disable model selection since only 1 model available
				With cboModel
					.Visible = False
				End With

				With cboToneType
					.Items.Add("No Tone")
					.Items.Add("Tone")
				End With

				If cboRadio.SelectedIndex = inKen Then
					lblName.Text = "CTR: Kenwood"
				End If
				stDefaultName = lblName.Text
				' The S-meter bar is limited to 0..15 for both Kenwood and Icom.
				prgSMtr.Maximum = 15
				prgSMtr.Minimum = 0

				' Kenwood disables the unsquelch menu and unchecks its three sub-options, while
				' Icom enables it again further down.
				mnuUnSq.Text = "Ignore Unsquelch"
				mnuUnSq.Enabled = False
				mnuUnSqPause.Checked = False
				mnuUnSqHold.Checked = False
				mnuUnSqStop.Checked = False

				' Kenwood offers a shorter tone list than Icom (for example, there is no 69.3), so
				' a tone index means different frequencies for the two makes.
				With cboTone.Items
					.Add("Sqlch")
					.Add("67.0") '*08*
					.Add("71.9") '*10*
					.Add("74.4") '*11*
					.Add("77.0") '*12*
					.Add("79.7") '*13*
					.Add("82.5") '*14*
					.Add("85.4") '*15*
					.Add("88.5") '*16*
					.Add("91.5") '*17*
					.Add("94.8") '*18*
					.Add("97.4") '*19*
					.Add("100.0") '*20*
					.Add("103.5") '*21*
					.Add("107.2") '*22*
					.Add("110.9") '*23*
					.Add("114.8") '*24*
					.Add("118.8") '*25*
					.Add("123.0") '*26*
					.Add("127.3") '*27*
					.Add("131.8") '*28*
					.Add("136.5") '*29*
					.Add("141.3") '*30*
					.Add("146.2") '*31*
					.Add("151.4") '*32*
					.Add("156.7") '*33*
					.Add("162.2") '*34*
					.Add("167.9") '*35*
					.Add("173.8") '*36*
					.Add("179.9") '*44*
					.Add("186.2") '*45*
					.Add("192.8") '*46*
					.Add("203.5") '**B1**
					.Add("210.7") '**B2**
					.Add("218.1") '*49*
					.Add("225.7") '*50*
					.Add("233.6") '*51*
					.Add("241.8") '*52*
					.Add("250.3") '*53*
				End With
				cboToneType.SelectedIndex = 0
				' Every band slot of both VFO mode arrays is set to 49 for Kenwood (0 for Icom
				' below) before SetVFOModeArray runs at the end of this method.
				For inBand = 0 To vfoModeA.Count - 1
					vfoModeA(inBand) = 49
					vfoModeB(inBand) = 49
				Next inBand
			' Icom is the only make whose model combo is filled and shown, with the single entry
			' PCR1000.
			Case inIcom
				With cboModel
					.Items.Add("PCR1000")
					.Visible = True
				End With

				lblName.Text = "CTR: Icom"
				stDefaultName = lblName.Text
				prgSMtr.Maximum = 15
				prgSMtr.Minimum = 0

				mnuUnSq.Enabled = True
				mnuIcomAdrs.Enabled = True

				'Per Icom manual
				With cboToneType
					.Items.Add("No Tone")
					.Items.Add("T-Encode")
					.Items.Add("T-Enc/Dec")
					.Items.Add("DCS")
				End With
				With cboTone.Items
					.Add("Sqlch")
					.Add("67.0") '*08*
					.Add("69.3") '**09**
					.Add("71.9") '*10*
					.Add("74.4") '*11*
					.Add("77.0") '*12*
					.Add("79.7") '*13*
					.Add("82.5") '*14*
					.Add("85.4") '*15*
					.Add("88.5") '*16*
					.Add("91.5") '*17*
					.Add("94.8") '*18*
					.Add("97.4") '*19*
					.Add("100.0") '*20*
					.Add("103.5") '*21*
					.Add("107.2") '*22*
					.Add("110.9") '*23*
					.Add("114.8") '*24*
					.Add("118.8") '*25*
					.Add("123.0") '*26*
					.Add("127.3") '*27*
					.Add("131.8") '*28*
					.Add("136.5") '*29*
					.Add("141.3") '*30*
					.Add("146.2") '*31*
					.Add("151.4") '*32*
					.Add("156.7") '*33*
					.Add("159.8") '**37**
					.Add("162.2") '*34*
					.Add("165.5") '**38**
					.Add("167.9") '*35*
					.Add("171.3") '**39**
					.Add("173.8") '*36*
					.Add("177.3") '**40**
					.Add("179.9") '*44*
					.Add("183.5") '**41**
					.Add("186.2") '*45*
					.Add("189.9") '**42**
					.Add("192.8") '*46*
					.Add("196.6") '**43**
					.Add("199.5") '*47*
					.Add("203.5") '**B1**
					.Add("206.5") '*48*
					.Add("210.7") '**B2**
					.Add("218.1") '*49*
					.Add("225.7") '*50*
					.Add("229.1") '**B3**
					.Add("233.6") '*51*
					.Add("241.8") '*52*
					.Add("250.3") '*53*
					.Add("254.1") '**B4**
				End With
				cboToneType.SelectedIndex = 0
				For inBand = 0 To vfoModeA.Count - 1
					vfoModeA(inBand) = 0
					vfoModeB(inBand) = 0
				Next inBand
		End Select

		' SetVFOModeArray runs after vfoModeA and vfoModeB have been filled above, so it sees the
		' new make's values.
		SetBandRange()
		SetVFOModeArray()

		stRadioModel = lblName.Text
		' The timeout counter restarts at 0 so a count left over from the previous radio does not
		' carry over.
		inTimeOutCntr = 0

	End Sub

	''' <summary>
	''' Sends the start-up command sequence for the selected radio. The Static bInProgress flag
	''' makes a call that arrives while a run is still going return at once, and every GoTo exit_sub
	''' path clears the flag again.
	''' </summary>
	Private Sub InitializeRadio()
		Static bInProgress As Boolean
		Dim inModel As Integer

		If bInProgress Then
			Exit Sub
		End If
		bInProgress = True

		Select Case cboRadio.SelectedIndex
			Case inYaesu
				inModel = cboModel.SelectedIndex
			Case inKen
			Case inIcom
				Select Case cboModel.Text
					Case "PCR1000"
						' A 750 ms pause comes before the first query sent to the PCR1000.
						DelayTime(750)

						TxPCRMsg("H1?")

						' After each command the sequence checks chkOnLine and stops as soon as it
						' is unchecked, so a radio that goes offline does not receive the rest of
						' the commands.
						If Not chkOnLine.Checked Then GoTo exit_sub

						TxPCRMsg("H101")  'unlock scan buttons for remote
						TxPCRMsg("I0?")
						If Not chkOnLine.Checked Then GoTo exit_sub
						TxPCRMsg("H1?")
						If Not chkOnLine.Checked Then GoTo exit_sub
						TxPCRMsg("G300")

						If Not chkOnLine.Checked Then GoTo exit_sub
						TxPCRMsg("G4?")

						If Not chkOnLine.Checked Then GoTo exit_sub
						TxPCRMsg("GE?")
						If Not chkOnLine.Checked Then GoTo exit_sub
						TxPCRMsg("GD?")
						If Not chkOnLine.Checked Then GoTo exit_sub
						' AGC, NB and ATT are first sent as off and are set again further down
						' from their checkboxes, after the frequency, volume, squelch and IF
						' shift.
						TxPCRMsg("J4500")   'set AGC
						If Not chkOnLine.Checked Then GoTo exit_sub
						TxPCRMsg("J4600")   'set NB
						If Not chkOnLine.Checked Then GoTo exit_sub
						TxPCRMsg("J4700")   'set ATT
						If Not chkOnLine.Checked Then GoTo exit_sub
						TxPCRMsg("J8001")
						If Not chkOnLine.Checked Then GoTo exit_sub
						TxPCRMsg("J8100")
						If Not chkOnLine.Checked Then GoTo exit_sub
						TxPCRMsg("J8200")
						If Not chkOnLine.Checked Then GoTo exit_sub
						TxPCRMsg("J8300")

						' If no frequency is entered, the first grid row is selected and the list
						' is sent instead, so the radio always gets a starting channel.
						If txtFreq.Text = "" Then
							grdList.CurrentRowIndex = 0
							SendList2Radio("LIST")
						Else
							TxFreq(txtFreq.Text)
						End If
						SetVolume()
						If Not chkOnLine.Checked Then GoTo exit_sub
						SetSquelch()
						If Not chkOnLine.Checked Then GoTo exit_sub
						SetIFShift()
						If Not chkOnLine.Checked Then GoTo exit_sub
						If chkAGC.Checked Then
							TxPCRMsg("J4501")   'set AGC=ON
						Else
							TxPCRMsg("J4500")   'set AGC
						End If
						If Not chkOnLine.Checked Then GoTo exit_sub
						If chkNB.Checked Then
							TxPCRMsg("J4601")   'set NB=ON
						Else
							TxPCRMsg("J4600")   'set NB
						End If
						If Not chkOnLine.Checked Then GoTo exit_sub
						If chkATT.Checked Then
							TxPCRMsg("J4701")   'set ATT=ON
						Else
							TxPCRMsg("J4700")   'set ATT
						End If
						If Not chkOnLine.Checked Then GoTo exit_sub
						' stRadioModel gets the full model name only when the whole sequence
						' finishes while online.
						stRadioModel = "CTR: Icom PCR1000"
				End Select
				' Every Icom path leaves here, so only Yaesu and Kenwood reach the "MODEL" wait
				' below.
				GoTo exit_sub
			Case Else
				GoTo exit_sub
		End Select

		stRxType = "MODEL"
		Wait4Rx()
		' Keeps pumping window messages until tmrTimeout turns itself off, which keeps the form
		' responsive while the reply is awaited.
		Do While tmrTimeout.Enabled
			Application.DoEvents()
		Loop
exit_sub:
		bInProgress = False
	End Sub

	Private Sub mnuOpenList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOpenList.Click
		OpenListFile(True)
	End Sub

	''' <summary>
	''' Fetches the QRZ.com page for stDXCall, reads the whole reply in upper case and then either
	''' shows the details in a message box (and optionally copies them into the log editor) or
	''' writes them to lblCallName. The Static flag drops calls that arrive while a lookup is still
	''' running.
	''' </summary>
	Private Sub LookupDXCall()
		Dim strTemp As String
		Dim strMsg As String

		Dim blnConnectError As Boolean
		Static bInProgress As Boolean

		Dim strName As String
		Dim strAddress() As String
		Dim inLine As Integer
		Dim callsign As String
		Dim startPoint As Integer
		Dim endPoint As Integer
		Dim TrashEnd As String
		Dim strStartMark As String
		Dim Recording As String
		ReDim strAddress(3)

		callsign = UCase(stDXCall)
		strStartMark = "MAILING("
		Recording = "<TR><TD>"
		TrashEnd = "</TD></TR>"

		If bInProgress Then Exit Sub
		bInProgress = True
		' A portable suffix is removed before the lookup: "AB1CD/P" becomes "AB1CD". A leading
		' slash would leave an empty callsign.
		If InStr(callsign, "/") > 0 Then
			callsign = Mid(callsign, 1, InStr(callsign, "/") - 1)
		End If
		strTemp = "http://www.qrz.com/db/" & callsign
		' lstLog.ValueMember holds "SOCLOOKUPCALL" during the lookup and is set back to "" at
		' exit_sub.
		lstLog.ValueMember = "SOCLOOKUPCALL"
		Try
			Dim webRequest As System.Net.WebRequest
			Dim responseStream As System.IO.Stream
			Dim webResponse As System.Net.HttpWebResponse
			Dim strCallInfo As String

			webRequest = System.Net.WebRequest.Create(strTemp)
			' The request carries a browser-style User-Agent string.
			CType(webRequest, Net.HttpWebRequest).UserAgent = "Mozilla/4.0 (compatible; MSIE 5.0; Windows NT 5.1)"
			webResponse = CType(webRequest.GetResponse, Net.HttpWebResponse)
			responseStream = webResponse.GetResponseStream

			'read the response stream in blocks
			Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("utf-8")
			Dim streamReader As New System.IO.StreamReader(responseStream, enc)
			Dim charBuffer(256) As Char
			Dim bytesRead As Integer = streamReader.Read(charBuffer, 0, 256)
			Do While bytesRead > 0
				' Every block is upper-cased as it is appended, so all the marker strings searched
				' for below are written in upper case.
				strMsg = strMsg & Microsoft.VisualBasic.UCase(New String(charBuffer, 0, bytesRead))
				bytesRead = streamReader.Read(charBuffer, 0, 256)
			Loop

			streamReader.Close()
			webResponse.Close()
			blnConnectError = False
			' blnConnectError = True reports a connection error; False reports that the call
			' was not found.
			If strMsg = "" Then blnConnectError = True : GoTo error_404
			If InStr(strMsg, callsign) = 0 Then
				GoTo error_404
			ElseIf InStr(strMsg, "NOT IN OUR DATABASE") > 0 Then
				GoTo error_404
			ElseIf InStr(strMsg, "PRODUCED NO RESULTS") > 0 Then
				GoTo error_404
			Else
				If InStr(strMsg, strStartMark) > 0 Then
					startPoint = InStr(strMsg, strStartMark)
					endPoint = InStr(startPoint, strMsg, "<P STYLE=")
					' If no "<P STYLE=" follows, control leaves this If and falls into
					' error_404 with blnConnectError False, reported as not found.
					If endPoint > 0 Then
						' Takes the text from the "MAILING(" marker up to two characters before
						' "<P STYLE=". For example, with the marker at 100 and "<P STYLE=" at 150,
						' 49 characters are kept (100..148).
						strMsg = Mid(strMsg, startPoint, endPoint - 1 - startPoint)
						' Drops everything up to and including the first ">", which removes the
						' marker's own tag text.
						strMsg = Mid(strMsg, InStr(strMsg, ">") + 1, strMsg.Length)
						' Each loop deletes every copy of one tag, <P>, </P> or </B>; other tags
						' are left in the text.
						Do While InStr(strMsg, "<P>") > 0
							strMsg = Mid(strMsg, 1, InStr(strMsg, "<P>") - 1) & Mid(strMsg, InStr(strMsg, "<P>") + 3, strMsg.Length)
						Loop
						Do While InStr(strMsg, "</P>") > 0
							strMsg = Mid(strMsg, 1, InStr(strMsg, "</P>") - 1) & Mid(strMsg, InStr(strMsg, "</P>") + 4, strMsg.Length)
						Loop
						Do While InStr(strMsg, "</B>") > 0
							strMsg = Mid(strMsg, 1, InStr(strMsg, "</B>") - 1) & Mid(strMsg, InStr(strMsg, "</B>") + 4, strMsg.Length)
						Loop
						strCallInfo = strMsg
						' The text before the first LF is skipped. The next LF-separated
						' segment becomes strName and the following ones fill strAddress(1..3);
						' strAddress(0) is never used. The loop stops after three address lines
						' or at the last segment.
						startPoint = InStr(strMsg, vbLf) + 1
						inLine = 0
						Do
							endPoint = InStr(startPoint + 1, strMsg, vbLf)
							If endPoint > startPoint Then
								If inLine = 0 Then
									strName = Trim(Mid(strMsg, startPoint, endPoint - startPoint))

								Else
									strAddress(inLine) = Trim(Mid(strMsg, startPoint, endPoint - startPoint))
								End If
							Else
								If inLine = 0 Then
									strName = Trim(Mid(strMsg, startPoint, strMsg.Length))
								Else
									strAddress(inLine) = Trim(Mid(strMsg, startPoint, strMsg.Length))
								End If
								Exit Do
							End If
							startPoint = endPoint + 1
							inLine = inLine + 1
						Loop While inLine <= 3
						For inLine = 1 To 3
							strTemp = ""
							If strAddress(inLine) <> "" Then
								For startPoint = 1 To strAddress(inLine).Length
									' Keeps carriage returns and any character with a code above
									' 31, so line feeds, tabs and other control characters are
									' removed from each address line.
									If Mid(strAddress(inLine), startPoint, 1) = vbCr Or Asc(Mid(strAddress(inLine), startPoint, 1)) > 31 Then
										strTemp = strTemp & Mid(strAddress(inLine), startPoint, 1)
									End If
								Next startPoint
								strAddress(inLine) = Trim(strTemp)
							End If
						Next inLine

						' A message box is shown when auto lookup is off or when the log editor is
						' open; otherwise the result only goes to lblCallName.
						If mnuDXAutoCallLookup.Checked = False Or pnlEditLog.Visible Then
							strTemp = strCallInfo & vbCr & "<<<Provided by QRZ.com>>>"
							MsgBox(strTemp, , "Lookup " & callsign)
							If pnlEditLog.Visible Then
								Dim msgRtn As MsgBoxResult
								msgRtn = MsgBoxResult.Yes
								' The user is asked before overwriting only if Name or QTH already
								' holds non-blank text; if both are blank, the fields are filled
								' without asking.
								If Not (Trim(txtLogEditName.Text) = "") Or Not (Trim(txtLogEditQTH.Text) = "") Then
									msgRtn = MsgBox("Overwrite existing Name and QTH data in the Log Edit window?", MsgBoxStyle.YesNo, "Save to Log")
								End If
								If msgRtn = MsgBoxResult.Yes Then
									txtLogEditName.Text = strName
									strTemp = ""
									' The three address lines are joined with two spaces and then
									' trimmed, so empty lines leave no trailing gap.
									For inLine = 1 To 3
										strTemp = strTemp & strAddress(inLine) & "  "
									Next inLine
									strTemp = Trim(strTemp)
									txtLogEditQTH.Text = strTemp
									' The QTH tab is shown for 500 ms and then the QSO tab is
									' selected again.
									tabLogEdit.SelectedTab = tabLogEditQTH
									DelayTime(500)
									tabLogEdit.SelectedTab = tabLogEditQSO
								End If
							End If
						Else
							lblCallName.Text = strCallInfo & " [via QRZ.com]"
						End If
						GoTo exit_sub
					End If
				Else
					' A page with the callsign but no "MAILING(" section is reported as a
					' connection error, not as call not found.
					blnConnectError = True
					GoTo error_404
				End If

			End If
		Catch
			' Any exception from the request, the reading or the parsing is reported as a
			' connection error.
			blnConnectError = True
			GoTo error_404
		End Try


error_404:
		' Picks one of four messages, based on whether auto lookup is on or the editor is open and
		' on whether the failure was a connection error or the call was not found.
		If mnuDXAutoCallLookup.Checked = False Or pnlEditLog.Visible Then
			If blnConnectError = False Then
				MsgBox("Unable to find " & callsign & " on QRZ.com", , "Not found")
			Else
				MsgBox("Error connecting to QRZ.com to lookup " & callsign & "." & vbCr & vbCr & _
				 "Please check your network connection.", , "Connect error")
			End If
		ElseIf blnConnectError = False Then
			lblCallName.Text = "Unable to find " & callsign
		Else
			lblCallName.Text = "Unable to connect to QRZ.com. Please check your network connection."
		End If
exit_sub:
		' Both the success path and every error path end here, so the ValueMember marker and the
		' in-progress flag are always reset.
		lstLog.ValueMember = ""
		bInProgress = False
	End Sub
End Class
