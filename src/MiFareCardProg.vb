Option Strict Off
Option Explicit On
''' <summary>
''' Station form that writes the pairing record to the tag page by page through PC/SC, reads the
''' address back, and ends the process with a pass or fail code. All commands share SendBuff,
''' SendLen and RecvLen. Each operation must set them itself before calling SendAPDU.
''' </summary>
Public Class MiFareCardProg
    ' Variables Used for APDU.
    Dim BT1 As String
    Dim BT2 As String
    Dim BT3 As String
    Dim BT4 As String
    Dim BT5 As String
    Dim BT6 As String
    ''' <summary>
    ''' Twelve hex digits read back from the tag, in scanned order. Only GetBtaddress builds it.
    ''' </summary>
    Dim BTAddress As String

    Dim loopcontrol As Boolean

    Dim BTbyte As String

    Dim retCode As Integer
    Dim Protocol As Integer
    Dim hContext As Integer
    Dim hCard As Integer
    Dim ReaderCount As Integer
    Dim RdrState As SCARD_READERSTATE
    Dim sReaderList As String
    Dim sReaderGroup As String
    Dim errString As String
    Dim SendLen, RecvLen, ReaderLen, ATRLen As Integer
    Dim dwState, dwActProtocol As Long
    Dim ATRVal(256) As Byte
    Dim connActive As Boolean = False
    ' Set by SendAPDU when a transmit fails or a reply does not end in the 90 00 status.
    Dim apduFailed As Boolean = False
    ''' <summary>
    ''' Both buffers have indices 0 to 262. RecvLen must not be set above 263.
    ''' </summary>
    Dim SendBuff(262) As Byte
    Dim RecvBuff(262) As Byte
    Public pioSendRequest As SCARD_IO_REQUEST
    Public pioRecvRequest As SCARD_IO_REQUEST


    Private Declare Function GetTickCount Lib "kernel32" () As UInteger
    Private Declare Sub Sleep Lib "kernel32" (ByVal dwmilliseconds As UInteger)

    '//////////////////////////////////////////////////////////////////////////////////////

    ' initializes user menu values and sets controls to default state
    Private Sub InitMenu()
        connActive = False
        cbReader.Text = ""
        mMsg.Text = ""
        mMsg.Clear()
        bInit.Enabled = True
        bConnect.Enabled = False
        bClear.Enabled = False
        gbBinOps.Enabled = False
        displayOut(0, 0, "Program ready")
    End Sub ' InitMenu
    Private Sub EnableButtons()
        bInit.Enabled = False
        bConnect.Enabled = True
        bClear.Enabled = True
    End Sub
    ' delays for the specified number of msecs
    Sub delay(ByVal msec As Long)
        Dim dwCount As Long
        dwCount = GetTickCount()
        ' DoEvents keeps the form responsive during the wait. It also lets other event handlers,
        ' including this form's own, run before delay returns.
        Do While (GetTickCount() - dwCount) < msec
            Sleep(10)
            System.Windows.Forms.Application.DoEvents()
        Loop

    End Sub
    ' displays errors and status messages
    Private Sub displayOut(ByVal errType As Integer, ByVal retVal As Integer, ByVal PrintText As String)
        ' 0 is a green status line and 1 a red error. 2 is outgoing data marked "<", 3 is incoming
        ' data marked ">", and 4 is incoming data in red. Any other value keeps the current colour
        ' and adds no marker.
        Select Case errType
            Case 0
                mMsg.SelectionColor = System.Drawing.Color.Green
            Case 1
                mMsg.SelectionColor = System.Drawing.Color.Red
                ' Type 1 discards PrintText and shows the text for retVal instead, so a caller's
                ' own message is not displayed with this type.
                PrintText = GetScardErrMsg(retVal)
            Case 2
                mMsg.SelectionColor = System.Drawing.Color.Black
                PrintText = "<" & PrintText
            Case 3
                mMsg.SelectionColor = System.Drawing.Color.Black
                PrintText = ">" & PrintText
            Case 4
                mMsg.SelectionColor = System.Drawing.Color.Red
                PrintText = ">" & PrintText
        End Select
        mMsg.SelectedText = PrintText & vbCrLf
        mMsg.SelectionColor = System.Drawing.Color.Black
        ' Moving the caret to the end makes the next call append rather than insert at the old
        ' selection.
        mMsg.SelectionStart = mMsg.TextLength
        mMsg.Focus()
    End Sub

    ' clears the receive buffer
    Private Sub ClearBuffers()
        ' Only RecvBuff is cleared, so header bytes in SendBuff carry over between commands. 262
        ' is the last index of the 263-byte buffer.
        Dim indx As Long
        For indx = 0 To 262
            RecvBuff(indx) = 0
        Next indx
    End Sub

    ' loads the reader list into the control
    Sub LoadListToControl(ByVal Ctrl As ComboBox, ByVal ReaderList As String)
        Dim i As Integer = 1
        Dim j As String = ""
        Ctrl.Items.Clear()
        ' The reader list is a run of NUL-terminated names ended by an empty name, so a second NUL
        ' in a row stops the outer loop. Mid past the end returns an empty string, not a NUL, so
        ' the list must contain its terminator.
        While Mid(ReaderList, i, 1) <> vbNullChar
            While Mid(ReaderList, i, 1) <> vbNullChar
                j &= Mid(ReaderList, i, 1)
                i += 1
            End While
            i += 1
            Ctrl.Items.Add(j)
            j = ""
        End While
    End Sub


    Private Sub bInit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles bInit.Click
        ' Initializes application and populates the reader list in the
        'reader list control
        Dim indx As Integer
        ' Fills sReaderList with NULs so LoadListToControl always finds a terminator.
        For indx = 0 To 255
            sReaderList = sReaderList & Chr(0)
        Next indx
        ' 255 is the buffer length passed to SCardListReaders. This local hides the ReaderCount
        ' field.
        Dim ReaderCount As Integer = 255


        ' Establish context, releasing the one that Load or an earlier click made
        retCode = SCardReleaseContext(hContext)
        retCode = SCardEstablishContext(SCARD_SCOPE_USER, 0, 0, hContext)
        If retCode <> SCARD_S_SUCCESS Then
            displayOut(1, retCode, vbNullString)
            Exit Sub
        End If

        ' Retrieve the list the readers.
        ' hContext was set by an earlier call to SCardEstablishContext.
        retCode = SCardListReaders(hContext, "", sReaderList, ReaderCount)
        If retCode <> SCARD_S_SUCCESS Then
            displayOut(1, retCode, vbNullString)
            Exit Sub
        End If

        LoadListToControl(cbReader, sReaderList)
        ' Index 0 picks the first reader. Every later connect uses cbReader.SelectedItem.
        cbReader.SelectedIndex = 0
        EnableButtons()
    End Sub


    ' Establishes connection with the card
    ' Input: None
    ' Output Sub
    Private Sub bConnect_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles bConnect.Click
        ' Any earlier card handle is dropped and the card powered down before reconnecting.
        If connActive Then
            retCode = SCardDisconnect(hCard, SCARD_UNPOWER_CARD)
        End If
        ' Protocol receives whichever of T0 or T1 was negotiated, and SendAPDU uses it for every
        ' transmit.
        retCode = SCardConnect(hContext, Convert.ToString(cbReader.SelectedItem), SCARD_SHARE_SHARED, SCARD_PROTOCOL_T0 Or SCARD_PROTOCOL_T1, hCard, Protocol)
        If retCode <> SCARD_S_SUCCESS Then
            Exit Sub
        End If

        displayOut(0, 0, "Successful connection to " & cbReader.Text)
        connActive = True
        gbBinOps.Enabled = True
    End Sub

    Private Sub MiFareCardProg_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' With BTN_start as AcceptButton, an Enter sent by the scanner after the address runs the
        ' programming sequence.
        Me.AcceptButton = BTN_start

        cbReader.Enabled = False
        mMsg.Enabled = True
        RichTextBox1.Enabled = False
        bInit.Enabled = False
        bReset.Enabled = False
        bConnect.Enabled = False
        bBinRead.Enabled = False
        bBinUpd.Enabled = False

        Dim indx As Integer
        For indx = 0 To 255
            sReaderList = sReaderList & Chr(0)
        Next indx
        Dim ReaderCount As Integer = 255


        ' Establish context
        retCode = SCardEstablishContext(SCARD_SCOPE_USER, 0, 0, hContext)
        If retCode <> SCARD_S_SUCCESS Then
            displayOut(1, retCode, vbNullString)
            Exit Sub
        End If

        ' Retrieve the list the readers.
        ' hContext was set by an earlier call to SCardEstablishContext.
        retCode = SCardListReaders(hContext, "", sReaderList, ReaderCount)
        If retCode <> SCARD_S_SUCCESS Then
            displayOut(1, retCode, vbNullString)
            Exit Sub
        End If
        LoadListToControl(cbReader, sReaderList)
        cbReader.SelectedIndex = 0
        EnableButtons()
        ' Focus goes to BTData so scanned input lands there.
        BTData.TabIndex = 0
        BTData.Select()
    End Sub


    Public Function SendAPDU()
        Dim indx As Integer

        ' Protocol is the one negotiated by the last SCardConnect. The same header is also passed
        ' as the receive PCI.
        pioSendRequest.dwProtocol = Protocol
        ' Len on the structure gives its size in bytes, as the PCI header expects.
        pioSendRequest.cbPciLength = Len(pioSendRequest)

        Dim sendPrint As String = ""
        For indx = 0 To (SendLen - 1)
            ' Each byte is padded to two hex digits plus a space, e.g. 5 becomes "05 ". The
            ' address parsing below slices this dump by position.
            sendPrint = sendPrint & Microsoft.VisualBasic.Right("00" & Hex(SendBuff(indx)), 2) & " "
        Next indx
        displayOut(2, 0, sendPrint)

        ' Send APDU
        retCode = SCardTransmit(hCard, pioSendRequest, SendBuff(0), SendLen, pioSendRequest, RecvBuff(0), RecvLen)
        ' SCardTransmit has replaced RecvLen with the count received. Callers set it again before
        ' each command that expects a different size.
        If retCode <> SCARD_S_SUCCESS Then
            displayOut(1, retCode, vbNullString)
            apduFailed = True
            Return retCode
        End If
        sendPrint = ""
        For indx = 0 To (RecvLen - 1)
            sendPrint = sendPrint & Microsoft.VisualBasic.Right("00" & Hex(RecvBuff(indx)), 2) & " "
        Next indx
        displayOut(3, 0, sendPrint)
        If Not sendPrint.EndsWith("90 00 ") Then apduFailed = True

        ' check and store sub-level status
        If SendBuff(3) = &HC Then
            ' In the reply dump each byte takes three characters ("XX "), so byte k starts at
            ' position 3k+1. A 16-byte read from page 0C covers pages 0C to 0F. Positions 37, 40,
            ' 43 and 46 are bytes 12 to 15, which is page 0F. That page holds the last four
            ' address bytes in reverse order, so BT6 gets the last scanned pair and BT3 the third.
            BT6 = Mid(sendPrint, 37, 2)
            BT5 = Mid(sendPrint, 40, 2)
            BT4 = Mid(sendPrint, 43, 2)
            BT3 = Mid(sendPrint, 46, 2)
        ElseIf SendBuff(3) = &H10 Then
            ' A read from page 10 begins with the first two address bytes, also reversed: byte 0
            ' is the second scanned pair and byte 1 the first. Writes to pages 0C and 10 also pass
            ' this check, with only a two-byte status reply. These fields therefore hold address
            ' bytes only after the reads in GetBtaddress.
            BT2 = Mid(sendPrint, 1, 2)
            BT1 = Mid(sendPrint, 4, 2)
        End If
        Return retCode
    End Function

    ' attempts to end the smart card context
    Private Sub bQuit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles bQuit.Click
        retCode = SCardReleaseContext(hContext)
        retCode = SCardDisconnect(hCard, SCARD_UNPOWER_CARD)
        End
    End Sub

    ' resets program values and controls to default value
    Private Sub bReset_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles bReset.Click
        If connActive Then
            retCode = SCardDisconnect(hCard, SCARD_UNPOWER_CARD)
        End If
        retCode = SCardReleaseContext(hContext)
        InitMenu()
    End Sub

    ' clears the display window
    Private Sub bClear_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles bClear.Click
        mMsg.Clear()
    End Sub
    '********************************Binary Block Functions***************************'
    ' Reads the block contents starting at the specified block location
    Private Sub bBinRead_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles bBinRead.Click
        ' set length and starting block
        SendLen = 5
        ' Read Binary, FF B0 00, page number, 10, asks for 16 bytes, which is four 4-byte pages.
        ' 18 leaves room for those plus the two status bytes.
        RecvLen = 18
        Dim indx As Integer
        Dim recvd As String = ""

        ' clear out above fields
        Call ClearBuffers()

        ' read from the block upto the specifie length
        SendBuff(0) = &HFF
        SendBuff(1) = &HB0
        SendBuff(2) = &H0
        SendBuff(4) = &H10

        ' Eight reads stepping by four pages cover pages 00 to 1F. The reads at 0C and 10 also
        ' refresh BT1 to BT6 through SendAPDU.
        SendBuff(3) = &H0
        retCode = SendAPDU()

        SendBuff(3) = &H4
        retCode = SendAPDU()

        SendBuff(3) = &H8
        retCode = SendAPDU()

        SendBuff(3) = &HC
        retCode = SendAPDU()

        SendBuff(3) = &H10
        retCode = SendAPDU()

        SendBuff(3) = &H14
        retCode = SendAPDU()

        SendBuff(3) = &H18
        retCode = SendAPDU()

        SendBuff(3) = &H1C
        retCode = SendAPDU()

        If retCode <> SCARD_S_SUCCESS Then
            Exit Sub
        End If

        ' extract ASCII string from recv buffer
        For indx = 0 To RecvLen - 3
            recvd = recvd & Chr(RecvBuff(indx))
        Next indx

    End Sub

    Private Sub bBinUpd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles bBinUpd.Click
    End Sub

    ' event handler when the length is changed
    Private Sub tBinLen_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tBinLen.TextChanged
        Dim bLen As Byte
        ' TryParse accepts only 0 to 255. A value below 12 would keep BTData from taking a full
        ' address.
        If Byte.TryParse(tBinLen.Text, bLen) Then
            BTData.MaxLength = bLen
        End If
    End Sub

    ' utility function to convert a Hex number to decimal number
    Private Function HexToDec(ByVal strHex As String) As Long
        On Error GoTo L0
        Dim strDec As String
        strDec = "&H " & strHex
        HexToDec = Val(strDec)
        Exit Function
L0:
        HexToDec = -1
    End Function

    Private Sub cbReader_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbReader.SelectedIndexChanged

    End Sub

    Private Sub BTN_start_Click(sender As Object, e As EventArgs) Handles BTN_start.Click
        Dim intI As Integer

        mMsg.Text = ""
        RichTextBox1.Text = "Testing ..."
        RichTextBox1.ForeColor = Color.Blue
        If connActive Then
            retCode = SCardDisconnect(hCard, SCARD_UNPOWER_CARD)
        End If
        retCode = SCardConnect(hContext, Convert.ToString(cbReader.SelectedItem), SCARD_SHARE_SHARED, SCARD_PROTOCOL_T0 Or SCARD_PROTOCOL_T1, hCard, Protocol)
        If retCode <> SCARD_S_SUCCESS Then
            displayOut(1, retCode, "Fail to connect with NFC tag, please plase tag on read and press ENTER again ")
            Exit Sub
        End If

        displayOut(0, 0, "Successful connection to " & cbReader.Text)
        connActive = True
        gbBinOps.Enabled = True

        ' This local hides the field of the same name. The "&H" strings are turned into bytes when
        ' assigned to SendBuff.
        Dim BTbyte As String = "&H42"
        Dim BTtype1, BTtype2, BTtype3 As String
        BTtype3 = "&H1F"
        BTtype2 = "&H1F"
        BTtype1 = "&H16"

        'Define the COMMAND
        SendBuff(0) = &HFF
        SendBuff(1) = &HD6
        SendBuff(2) = &H0

        SendBuff(4) = &H4

        ' Every write is FF D6 00, page number, 04, then four data bytes, so SendLen is 9. Bytes 0
        ' to 2 and 4 are set once and kept for all the writes, because ClearBuffers clears only
        ' RecvBuff. Per page, only SendBuff(3) and SendBuff(5) to (8) change.
        SendLen = 9
        ' A write returns only the two status bytes.
        RecvLen = 2
        ' Each pair must be two hex digits, or the conversion at page 0F would throw after pages
        ' 04 to 0E are already written, so the address is checked before any write.
        If Len(BTData.Text) <> 12 OrElse BTData.Text Like "*[!0-9A-Fa-f]*" Then
            MessageBox.Show("please Input Correct BT Address:XXXXXXXXXXXX")
            BTData.Text = ""
            BTData.Select()
            RichTextBox1.Text = ""
            Exit Sub
        End If
        Call ClearBuffers()
        apduFailed = False
        ' display the write APDU
        Dim sendPrint As String = ""

        ' Writing starts at page 04 and moves one 4-byte page at a time up to page 1B, 24 pages in
        ' all.
        SendBuff(3) = &H4
        '   Encode to hex from ASCII and write to the specified block location
        SendBuff(5) = &H1
        SendBuff(6) = &H3
        SendBuff(7) = &HA0
        SendBuff(8) = &H10
        retCode = SendAPDU()

        Call ClearBuffers()
        ' display the write APDU
        sendPrint = ""

        SendBuff(3) = &H5
        '   Encode to hex from ASCII and write to the specified block location
        SendBuff(5) = &H44
        SendBuff(6) = &H3
        SendBuff(7) = BTbyte
        SendBuff(8) = &HD2
        retCode = SendAPDU()

        Call ClearBuffers()
        ' display the write APDU
        sendPrint = ""

        SendBuff(3) = &H6
        '   Encode to hex from ASCII and write to the specified block location
        SendBuff(5) = &H20
        SendBuff(6) = BTtype3
        SendBuff(7) = &H61
        SendBuff(8) = &H70
        retCode = SendAPDU()

        Call ClearBuffers()
        ' display the write APDU
        sendPrint = ""

        SendBuff(3) = &H7
        '   Encode to hex from ASCII and write to the specified block location
        SendBuff(5) = &H70
        SendBuff(6) = &H6C
        SendBuff(7) = &H69
        SendBuff(8) = &H63
        retCode = SendAPDU()

        Call ClearBuffers()
        ' display the write APDU
        sendPrint = ""

        SendBuff(3) = &H8
        ' Encode to hex from ASCII and write to the specified block location
        SendBuff(5) = &H61
        SendBuff(6) = &H74
        SendBuff(7) = &H69
        SendBuff(8) = &H6F
        retCode = SendAPDU()

        Call ClearBuffers()
        ' display the write APDU
        sendPrint = ""

        SendBuff(3) = &H9
        '   Encode to hex from ASCII and write to the specified block location
        SendBuff(5) = &H6E
        SendBuff(6) = &H2F
        SendBuff(7) = &H76
        SendBuff(8) = &H6E
        retCode = SendAPDU()


        Call ClearBuffers()
        ' display the write APDU
        sendPrint = ""

        SendBuff(3) = &HA
        '   Encode to hex from ASCII and write to the specified block location
        SendBuff(5) = &H64
        SendBuff(6) = &H2E
        SendBuff(7) = &H62
        SendBuff(8) = &H6C
        retCode = SendAPDU()

        Call ClearBuffers()
        ' display the write APDU
        sendPrint = ""

        SendBuff(3) = &HB
        '   Encode to hex from ASCII and write to the specified block location
        SendBuff(5) = &H75
        SendBuff(6) = &H65
        SendBuff(7) = &H74
        SendBuff(8) = &H6F
        retCode = SendAPDU()


        Call ClearBuffers()
        ' display the write APDU
        sendPrint = ""
        SendBuff(3) = &HC
        '   Encode to hex from ASCII and write to the specified block location
        SendBuff(5) = &H6F
        SendBuff(6) = &H74
        SendBuff(7) = &H68
        SendBuff(8) = &H2E
        retCode = SendAPDU()


        Call ClearBuffers()
        ' display the write APDU
        sendPrint = ""
        SendBuff(3) = &HD
        '   Encode to hex from ASCII and write to the specified block location
        SendBuff(5) = &H65
        SendBuff(6) = &H70
        SendBuff(7) = &H2E
        SendBuff(8) = &H6F
        retCode = SendAPDU()

        Call ClearBuffers()
        ' display the write APDU
        sendPrint = ""

        SendBuff(3) = &HE
        '   Encode to hex from ASCII and write to the specified block location
        SendBuff(5) = &H6F
        SendBuff(6) = &H62
        SendBuff(7) = BTtype2
        SendBuff(8) = &H0
        retCode = SendAPDU()

        Call ClearBuffers()
        ' display the write APDU
        sendPrint = ""
        ' The scanned address is stored low byte first. For "001F20A1B2C3", page 0F receives C3 B2
        ' A1 20 and page 10 starts with 1F 00. Each "&H" string becomes a Byte by implicit
        ' conversion under Option Strict Off.
        SendBuff(3) = &HF
        '   Encode to hex from ASCII and write to the specified block location
        SendBuff(5) = "&H" & Mid(BTData.Text, 11, 2)
        SendBuff(6) = "&H" & Mid(BTData.Text, 9, 2)
        SendBuff(7) = "&H" & Mid(BTData.Text, 7, 2)
        SendBuff(8) = "&H" & Mid(BTData.Text, 5, 2)
        retCode = SendAPDU()


        Call ClearBuffers()
        ' display the write APDU
        sendPrint = ""

        SendBuff(3) = &H10
        '   Encode to hex from ASCII and write to the specified block location
        SendBuff(5) = "&H" & Mid(BTData.Text, 3, 2)
        SendBuff(6) = "&H" & Mid(BTData.Text, 1, 2)
        SendBuff(7) = BTtype1
        SendBuff(8) = &H9
        retCode = SendAPDU()

        Call ClearBuffers()
        ' display the write APDU
        sendPrint = ""
        SendBuff(3) = &H11
        '   Encode to hex from ASCII and write to the specified block location
        SendBuff(5) = &H43
        SendBuff(6) = &H6F
        SendBuff(7) = &H6E
        SendBuff(8) = &H66
        retCode = SendAPDU()


        Call ClearBuffers()
        ' display the write APDU
        sendPrint = ""
        SendBuff(3) = &H12
        '   Encode to hex from ASCII and write to the specified block location
        SendBuff(5) = &H65
        SendBuff(6) = &H72
        SendBuff(7) = &H65
        SendBuff(8) = &H6E
        retCode = SendAPDU()

        Call ClearBuffers()
        ' display the write APDU
        sendPrint = ""

        SendBuff(3) = &H13
        '   Encode to hex from ASCII and write to the specified block location
        SendBuff(5) = &H63
        SendBuff(6) = &H65
        SendBuff(7) = &H43
        SendBuff(8) = &H61
        retCode = SendAPDU()

        Call ClearBuffers()
        ' display the write APDU
        sendPrint = ""

        SendBuff(3) = &H14
        '   Encode to hex from ASCII and write to the specified block location
        SendBuff(5) = &H6D
        SendBuff(6) = &H20
        SendBuff(7) = &H43
        SendBuff(8) = &H43
        retCode = SendAPDU()

        Call ClearBuffers()
        ' display the write APDU
        sendPrint = ""

        SendBuff(3) = &H15
        '   Encode to hex from ASCII and write to the specified block location
        SendBuff(5) = &H33
        SendBuff(6) = &H30
        SendBuff(7) = &H30
        SendBuff(8) = &H30
        retCode = SendAPDU()

        Call ClearBuffers()
        ' display the write APDU
        sendPrint = ""

        SendBuff(3) = &H16
        '   Encode to hex from ASCII and write to the specified block location
        SendBuff(5) = &H65
        SendBuff(6) = &H0
        SendBuff(7) = &H0
        SendBuff(8) = &H0
        retCode = SendAPDU()

        Call ClearBuffers()
        ' display the write APDU
        sendPrint = ""

        ' Pages 17 to 1B are zero-filled. The data bytes are set once and reused for the remaining
        ' four writes.
        SendBuff(5) = &H0
        SendBuff(6) = &H0
        SendBuff(7) = &H0
        SendBuff(8) = &H0
        SendBuff(3) = &H17
        retCode = SendAPDU()


        SendBuff(3) = &H18
        retCode = SendAPDU()

        SendBuff(3) = &H19
        retCode = SendAPDU()

        SendBuff(3) = &H1A
        retCode = SendAPDU()

        SendBuff(3) = &H1B
        retCode = SendAPDU()

        If retCode <> SCARD_S_SUCCESS Then
            Exit Sub
        End If

        ' display the status

        sendPrint = ""
        ' After SCardTransmit, RecvLen is the number of bytes actually returned. These are
        ' therefore the two status bytes of the final write, to page 1B. 90 00 is the success
        ' status.
        For intI = RecvLen - 2 To (RecvLen - 1)
            sendPrint = sendPrint & Microsoft.VisualBasic.Right("00" & Hex(RecvBuff(intI)), 2) & " "
        Next intI
        If sendPrint.Trim = "90 00" And Not apduFailed Then
            Call GetBtaddress()
            BTData.Text = ""
            Dim btaddress1, btaddress2, btaddress3, btaddress4, btaddress5, btaddress6 As String
            btaddress1 = Mid(BTAddress, 1, 1)
            btaddress2 = Mid(BTAddress, 2, 1)
            btaddress3 = Mid(BTAddress, 3, 1)
            btaddress4 = Mid(BTAddress, 4, 1)
            btaddress5 = Mid(BTAddress, 5, 1)
            btaddress6 = Mid(BTAddress, 6, 1)
            ' The pass test looks only at the first six characters read back, which must be
            ' 001F20. Hex() yields upper-case digits, so the "F" comparison holds however the
            ' address was typed.
            If btaddress1 = "0" Then
                If btaddress2 = "0" Then
                    If btaddress3 = "1" Then
                        If btaddress4 = "F" Then
                            If btaddress5 = "2" Then
                                If btaddress6 = "0" Then
                                    RichTextBox1.ForeColor = Color.Green
                                    RichTextBox1.Text = "PASS"
                                    ' Exit code 2 is the pass result and 3 the fail result for the
                                    ' process that started this tool. Environment.Exit ends the
                                    ' process at once.
                                    System.Environment.ExitCode = 2
                                    System.Environment.Exit(2)
                                    retCode = SCardReleaseContext(hContext)
                                    retCode = SCardDisconnect(hCard, SCARD_UNPOWER_CARD)
                                Else
                                    RichTextBox1.ForeColor = Color.Red
                                    RichTextBox1.Text = "FAIL"
                                    System.Environment.ExitCode = 3
                                    System.Environment.Exit(3)
                                    retCode = SCardReleaseContext(hContext)
                                    retCode = SCardDisconnect(hCard, SCARD_UNPOWER_CARD)
                                End If
                            Else
                                RichTextBox1.ForeColor = Color.Red
                                RichTextBox1.Text = "FAIL"
                                System.Environment.ExitCode = 3
                                System.Environment.Exit(3)
                                retCode = SCardReleaseContext(hContext)
                                retCode = SCardDisconnect(hCard, SCARD_UNPOWER_CARD)
                            End If

                        Else
                            RichTextBox1.ForeColor = Color.Red
                            RichTextBox1.Text = "FAIL"
                            System.Environment.ExitCode = 3
                            System.Environment.Exit(3)
                            retCode = SCardReleaseContext(hContext)
                            retCode = SCardDisconnect(hCard, SCARD_UNPOWER_CARD)
                        End If
                    Else
                        RichTextBox1.ForeColor = Color.Red
                        RichTextBox1.Text = "FAIL"
                        System.Environment.ExitCode = 3
                        System.Environment.Exit(3)
                        retCode = SCardReleaseContext(hContext)
                        retCode = SCardDisconnect(hCard, SCARD_UNPOWER_CARD)
                    End If
                Else
                    RichTextBox1.ForeColor = Color.Red
                    RichTextBox1.Text = "FAIL"
                    System.Environment.ExitCode = 3
                    System.Environment.Exit(3)
                    retCode = SCardReleaseContext(hContext)
                    retCode = SCardDisconnect(hCard, SCARD_UNPOWER_CARD)
                End If
            Else
                RichTextBox1.ForeColor = Color.Red
                RichTextBox1.Text = "FAIL"
                System.Environment.ExitCode = 3
                System.Environment.Exit(3)
                retCode = SCardReleaseContext(hContext)
                retCode = SCardDisconnect(hCard, SCARD_UNPOWER_CARD)
            End If
        Else
            ' A failed write, or a status other than 90 00 on any write, counts as a fail without
            ' reading the address back.
            displayOut(2, 0, "")
            RichTextBox1.Text = "FAIL"
            RichTextBox1.ForeColor = Color.Red
            System.Environment.ExitCode = 3
            System.Environment.Exit(3)
            retCode = SCardReleaseContext(hContext)
            retCode = SCardDisconnect(hCard, SCARD_UNPOWER_CARD)
        End If

        Do
            retCode = SCardConnect(hContext, cbReader.SelectedItem.ToString, SCARD_SHARE_SHARED, SCARD_PROTOCOL_T0 Or SCARD_PROTOCOL_T1, hCard, Protocol)
            If retCode <> SCARD_S_SUCCESS Then
                Exit Do
            End If
            Call delay(1000)
            BTData.Select()
            System.Environment.ExitCode = 2
            System.Environment.Exit(2)
            retCode = SCardReleaseContext(hContext)
            retCode = SCardDisconnect(hCard, SCARD_UNPOWER_CARD)
        Loop

        RichTextBox1.Text = ""
        mMsg.Clear()
        BTData.Select()
        Call delay(100)
        BTData.Select()
    End Sub

    ''' <summary>
    ''' Re-enables the manual controls that Load and production mode turn off.
    ''' </summary>
    Private Sub DebugModeToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles DebugModeToolStripMenuItem1.Click
        tBinBlk.Enabled = True
        tBinLen.Enabled = True
        cbReader.Enabled = True
        mMsg.Enabled = True
        RichTextBox1.Enabled = True
        bInit.Enabled = True
        bReset.Enabled = True
        bConnect.Enabled = True
        bBinRead.Enabled = True
    End Sub

    ''' <summary>
    ''' Production mode disables the reader list, the log and the manual card buttons.
    ''' </summary>
    Private Sub MPModeToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles MPModeToolStripMenuItem1.Click
        cbReader.Enabled = False
        mMsg.Enabled = False
        RichTextBox1.Enabled = False
        bInit.Enabled = False
        bReset.Enabled = False
        bConnect.Enabled = False
        bBinRead.Enabled = False
        bBinUpd.Enabled = False
    End Sub

    ''' <summary>
    ''' Reads pages 0C and 10 back and rebuilds BTAddress from what SendAPDU stored. It overwrites
    ''' SendLen, RecvLen and the read header in SendBuff, so any later write must set them again.
    ''' </summary>
    Private Sub GetBtaddress()
        ' set length and starting block
        SendLen = 5
        RecvLen = 18
        Dim indx As Integer
        Dim recvd As String = ""

        ' clear out above fields
        Call ClearBuffers()

        ' read from the block upto the specifie length
        SendBuff(0) = &HFF
        SendBuff(1) = &HB0
        SendBuff(2) = &H0
        SendBuff(4) = &H10

        SendBuff(3) = &HC
        retCode = SendAPDU()
        SendBuff(3) = &H10
        retCode = SendAPDU()
        ' Joining BT1 to BT6 undoes the reversal and gives the twelve hex digits in scanned order,
        ' e.g. "001F20A1B2C3". This relies on both reads above having set the fields through
        ' SendAPDU. Page 0C must be read with a 16-byte length so that page 0F is included.
        BTAddress = BT1 & BT2 & BT3 & BT4 & BT5 & BT6

        If retCode <> SCARD_S_SUCCESS Then
            Exit Sub
        End If

        ' extract ASCII string from recv buffer
        For indx = 0 To RecvLen - 3
            recvd = recvd & Chr(RecvBuff(indx))
        Next indx


    End Sub

    ''' <summary>
    ''' This repeats the write-and-verify sequence of BTN_start_Click. The bytes written to pages 14
    ''' to 16 are not the same in the two, so a change to the record layout has to be made and
    ''' checked in both.
    ''' </summary>
    Private Sub BTData_TextChanged(sender As Object, e As EventArgs) Handles BTData.TextChanged
        Dim intI As Int32
        ' TextChanged fires on every character. The sequence therefore starts as soon as a twelfth
        ' character arrives, without Enter or the button. Clearing BTData.Text below raises this
        ' event again with length 0, which does nothing.
        If BTData.Text.Length > 11 Then
            Dim BTbyte, BTtype1, BTtype2, BTtype3 As String
            mMsg.Text = ""
            RichTextBox1.Text = "Testing ..."
            RichTextBox1.ForeColor = Color.Blue
            If connActive Then
                retCode = SCardDisconnect(hCard, SCARD_UNPOWER_CARD)
            End If
            retCode = SCardConnect(hContext, Convert.ToString(cbReader.SelectedItem), SCARD_SHARE_SHARED, SCARD_PROTOCOL_T0 Or SCARD_PROTOCOL_T1, hCard, Protocol)
            If retCode <> SCARD_S_SUCCESS Then
                displayOut(1, retCode, "Fail to connect with NFC tag, please plase tag on read and press ENTER again ")
                Exit Sub
            End If

            displayOut(0, 0, "Successful connection to " & cbReader.Text)
            connActive = True
            gbBinOps.Enabled = True

            BTbyte = "&H42"
            BTtype3 = "&H1F"
            BTtype2 = "&H1F"
            BTtype1 = "&H16"

            'Define the COMMAND
            SendBuff(0) = &HFF
            SendBuff(1) = &HD6
            SendBuff(2) = &H0

            SendBuff(4) = &H4

            SendLen = 9
            RecvLen = 2
            If Len(BTData.Text) <> 12 OrElse BTData.Text Like "*[!0-9A-Fa-f]*" Then
                MessageBox.Show("please Input Correct BT Address:XXXXXXXXXXXX")
                BTData.Text = ""
                BTData.Select()
                RichTextBox1.Text = ""
                Exit Sub
            End If
            Call ClearBuffers()
            apduFailed = False
            ' display the write APDU
            Dim sendPrint As String = ""

            SendBuff(3) = &H4
            '   Encode to hex from ASCII and write to the specified block location
            SendBuff(5) = &H1
            SendBuff(6) = &H3
            SendBuff(7) = &HA0
            SendBuff(8) = &H10
            retCode = SendAPDU()

            Call ClearBuffers()
            ' display the write APDU
            sendPrint = ""

            SendBuff(3) = &H5
            '   Encode to hex from ASCII and write to the specified block location
            SendBuff(5) = &H44
            SendBuff(6) = &H3
            SendBuff(7) = BTbyte
            SendBuff(8) = &HD2
            retCode = SendAPDU()

            Call ClearBuffers()
            ' display the write APDU
            sendPrint = ""

            SendBuff(3) = &H6
            '   Encode to hex from ASCII and write to the specified block location
            SendBuff(5) = &H20
            SendBuff(6) = BTtype3
            SendBuff(7) = &H61
            SendBuff(8) = &H70
            retCode = SendAPDU()

            Call ClearBuffers()
            ' display the write APDU
            sendPrint = ""

            SendBuff(3) = &H7
            '   Encode to hex from ASCII and write to the specified block location
            SendBuff(5) = &H70
            SendBuff(6) = &H6C
            SendBuff(7) = &H69
            SendBuff(8) = &H63
            retCode = SendAPDU()

            Call ClearBuffers()
            ' display the write APDU
            sendPrint = ""

            SendBuff(3) = &H8
            ' Encode to hex from ASCII and write to the specified block location
            SendBuff(5) = &H61
            SendBuff(6) = &H74
            SendBuff(7) = &H69
            SendBuff(8) = &H6F
            retCode = SendAPDU()

            Call ClearBuffers()
            ' display the write APDU
            sendPrint = ""

            SendBuff(3) = &H9
            '   Encode to hex from ASCII and write to the specified block location
            SendBuff(5) = &H6E
            SendBuff(6) = &H2F
            SendBuff(7) = &H76
            SendBuff(8) = &H6E
            retCode = SendAPDU()


            Call ClearBuffers()
            ' display the write APDU
            sendPrint = ""

            SendBuff(3) = &HA
            '   Encode to hex from ASCII and write to the specified block location
            SendBuff(5) = &H64
            SendBuff(6) = &H2E
            SendBuff(7) = &H62
            SendBuff(8) = &H6C
            retCode = SendAPDU()

            Call ClearBuffers()
            ' display the write APDU
            sendPrint = ""

            SendBuff(3) = &HB
            '   Encode to hex from ASCII and write to the specified block location
            SendBuff(5) = &H75
            SendBuff(6) = &H65
            SendBuff(7) = &H74
            SendBuff(8) = &H6F
            retCode = SendAPDU()


            Call ClearBuffers()
            ' display the write APDU
            sendPrint = ""
            SendBuff(3) = &HC
            '   Encode to hex from ASCII and write to the specified block location
            SendBuff(5) = &H6F
            SendBuff(6) = &H74
            SendBuff(7) = &H68
            SendBuff(8) = &H2E
            retCode = SendAPDU()


            Call ClearBuffers()
            ' display the write APDU
            sendPrint = ""
            SendBuff(3) = &HD
            '   Encode to hex from ASCII and write to the specified block location
            SendBuff(5) = &H65
            SendBuff(6) = &H70
            SendBuff(7) = &H2E
            SendBuff(8) = &H6F
            retCode = SendAPDU()

            Call ClearBuffers()
            ' display the write APDU
            sendPrint = ""

            SendBuff(3) = &HE
            '   Encode to hex from ASCII and write to the specified block location
            SendBuff(5) = &H6F
            SendBuff(6) = &H62
            SendBuff(7) = BTtype2
            SendBuff(8) = &H0
            retCode = SendAPDU()

            Call ClearBuffers()
            ' display the write APDU
            sendPrint = ""
            SendBuff(3) = &HF
            '   Encode to hex from ASCII and write to the specified block location
            SendBuff(5) = "&H" & Mid(BTData.Text, 11, 2)
            SendBuff(6) = "&H" & Mid(BTData.Text, 9, 2)
            SendBuff(7) = "&H" & Mid(BTData.Text, 7, 2)
            SendBuff(8) = "&H" & Mid(BTData.Text, 5, 2)
            retCode = SendAPDU()

            Call ClearBuffers()
            ' display the write APDU
            sendPrint = ""

            SendBuff(3) = &H10
            '   Encode to hex from ASCII and write to the specified block location
            SendBuff(5) = "&H" & Mid(BTData.Text, 3, 2)
            SendBuff(6) = "&H" & Mid(BTData.Text, 1, 2)
            SendBuff(7) = BTtype1
            SendBuff(8) = &H9
            retCode = SendAPDU()

            Call ClearBuffers()
            ' display the write APDU
            sendPrint = ""
            SendBuff(3) = &H11
            '   Encode to hex from ASCII and write to the specified block location
            SendBuff(5) = &H43
            SendBuff(6) = &H6F
            SendBuff(7) = &H6E
            SendBuff(8) = &H66
            retCode = SendAPDU()


            Call ClearBuffers()
            ' display the write APDU
            sendPrint = ""
            SendBuff(3) = &H12
            '   Encode to hex from ASCII and write to the specified block location
            SendBuff(5) = &H65
            SendBuff(6) = &H72
            SendBuff(7) = &H65
            SendBuff(8) = &H6E
            retCode = SendAPDU()

            Call ClearBuffers()
            ' display the write APDU
            sendPrint = ""

            SendBuff(3) = &H13
            '   Encode to hex from ASCII and write to the specified block location
            SendBuff(5) = &H63
            SendBuff(6) = &H65
            SendBuff(7) = &H43
            SendBuff(8) = &H61
            retCode = SendAPDU()

            Call ClearBuffers()
            ' display the write APDU
            sendPrint = ""

            SendBuff(3) = &H14
            '   Encode to hex from ASCII and write to the specified block location
            SendBuff(5) = &H6D
            SendBuff(6) = &H20
            SendBuff(7) = &H43
            SendBuff(8) = &H6F
            retCode = SendAPDU()

            Call ClearBuffers()
            ' display the write APDU
            sendPrint = ""

            SendBuff(3) = &H15
            '   Encode to hex from ASCII and write to the specified block location
            SendBuff(5) = &H6E
            SendBuff(6) = &H6E
            SendBuff(7) = &H65
            SendBuff(8) = &H63
            retCode = SendAPDU()

            Call ClearBuffers()
            ' display the write APDU
            sendPrint = ""

            SendBuff(3) = &H16
            '   Encode to hex from ASCII and write to the specified block location
            SendBuff(5) = &H74
            SendBuff(6) = &H0
            SendBuff(7) = &H0
            SendBuff(8) = &H0
            retCode = SendAPDU()

            Call ClearBuffers()
            ' display the write APDU
            sendPrint = ""

            SendBuff(5) = &H0
            SendBuff(6) = &H0
            SendBuff(7) = &H0
            SendBuff(8) = &H0
            SendBuff(3) = &H17
            retCode = SendAPDU()


            SendBuff(3) = &H18
            retCode = SendAPDU()

            SendBuff(3) = &H19
            retCode = SendAPDU()

            SendBuff(3) = &H1A
            retCode = SendAPDU()

            SendBuff(3) = &H1B
            retCode = SendAPDU()

            If retCode <> SCARD_S_SUCCESS Then
                Exit Sub
            End If

            ' display the status

            sendPrint = ""
            For intI = RecvLen - 2 To (RecvLen - 1)
                sendPrint = sendPrint & Microsoft.VisualBasic.Right("00" & Hex(RecvBuff(intI)), 2) & " "
            Next intI
            If sendPrint.Trim = "90 00" And Not apduFailed Then
                Call GetBtaddress()
                BTData.Text = ""
                Dim btaddress1, btaddress2, btaddress3, btaddress4, btaddress5, btaddress6 As String
                btaddress1 = Mid(BTAddress, 1, 1)
                btaddress2 = Mid(BTAddress, 2, 1)
                btaddress3 = Mid(BTAddress, 3, 1)
                btaddress4 = Mid(BTAddress, 4, 1)
                btaddress5 = Mid(BTAddress, 5, 1)
                btaddress6 = Mid(BTAddress, 6, 1)
                If btaddress1 = "0" Then
                    If btaddress2 = "0" Then
                        If btaddress3 = "1" Then
                            If btaddress4 = "F" Then
                                If btaddress5 = "2" Then
                                    If btaddress6 = "0" Then
                                        RichTextBox1.ForeColor = Color.Green
                                        RichTextBox1.Text = "PASS"
                                        System.Environment.ExitCode = 2
                                        System.Environment.Exit(2)
                                        retCode = SCardReleaseContext(hContext)
                                        retCode = SCardDisconnect(hCard, SCARD_UNPOWER_CARD)
                                    Else
                                        RichTextBox1.ForeColor = Color.Red
                                        RichTextBox1.Text = "FAIL"
                                        System.Environment.ExitCode = 3
                                        System.Environment.Exit(3)
                                        retCode = SCardReleaseContext(hContext)
                                        retCode = SCardDisconnect(hCard, SCARD_UNPOWER_CARD)
                                    End If
                                Else
                                    RichTextBox1.ForeColor = Color.Red
                                    RichTextBox1.Text = "FAIL"
                                    System.Environment.ExitCode = 3
                                    System.Environment.Exit(3)
                                    retCode = SCardReleaseContext(hContext)
                                    retCode = SCardDisconnect(hCard, SCARD_UNPOWER_CARD)
                                End If

                            Else
                                RichTextBox1.ForeColor = Color.Red
                                RichTextBox1.Text = "FAIL"
                                System.Environment.ExitCode = 3
                                System.Environment.Exit(3)
                                retCode = SCardReleaseContext(hContext)
                                retCode = SCardDisconnect(hCard, SCARD_UNPOWER_CARD)
                            End If
                        Else
                            RichTextBox1.ForeColor = Color.Red
                            RichTextBox1.Text = "FAIL"
                            System.Environment.ExitCode = 3
                            System.Environment.Exit(3)
                            retCode = SCardReleaseContext(hContext)
                            retCode = SCardDisconnect(hCard, SCARD_UNPOWER_CARD)
                        End If
                    Else
                        RichTextBox1.ForeColor = Color.Red
                        RichTextBox1.Text = "FAIL"
                        System.Environment.ExitCode = 3
                        System.Environment.Exit(3)
                        retCode = SCardReleaseContext(hContext)
                        retCode = SCardDisconnect(hCard, SCARD_UNPOWER_CARD)
                    End If
                Else
                    RichTextBox1.ForeColor = Color.Red
                    RichTextBox1.Text = "FAIL"
                    System.Environment.ExitCode = 3
                    System.Environment.Exit(3)
                    retCode = SCardReleaseContext(hContext)
                    retCode = SCardDisconnect(hCard, SCARD_UNPOWER_CARD)
                End If
            Else
                displayOut(2, 0, "")
                RichTextBox1.Text = "FAIL"
                RichTextBox1.ForeColor = Color.Red
                System.Environment.ExitCode = 3
                System.Environment.Exit(3)
                retCode = SCardReleaseContext(hContext)
                retCode = SCardDisconnect(hCard, SCARD_UNPOWER_CARD)
            End If

            Do
                retCode = SCardConnect(hContext, cbReader.SelectedItem.ToString, SCARD_SHARE_SHARED, SCARD_PROTOCOL_T0 Or SCARD_PROTOCOL_T1, hCard, Protocol)
                If retCode <> SCARD_S_SUCCESS Then
                    Exit Do
                End If
                Call delay(1000)
                BTData.Select()
                System.Environment.ExitCode = 2
                System.Environment.Exit(2)
                retCode = SCardReleaseContext(hContext)
                retCode = SCardDisconnect(hCard, SCARD_UNPOWER_CARD)
            Loop

            RichTextBox1.Text = ""
            mMsg.Clear()
            BTData.Select()
            Call delay(100)
            BTData.Select()
        End If

    End Sub

End Class
