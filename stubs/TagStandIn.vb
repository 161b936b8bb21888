''' <summary>
''' Stand-in for the NFC tag, not the device itself: it plays a tag of 4-byte pages 00 to 2C behind
''' vsmartcard's virtual reader (vpcd inside pcscd), which waits for a card on localhost port
''' 35963. The card is on the reader while this program is connected. Every message, both ways, is
''' a 2-byte big-endian length and that many bytes. The memory starts all zero and keeps what is
''' written for as long as the program runs.
''' </summary>
Module TagStandIn
    ' Pages 00 to 2C, or as many pages as the first argument says, so that a test can make a write
    ' fail at the end of the memory. A second argument names a locked page, whose writes fail.
    Dim PageCount As Integer = &H2D
    Dim LockedPage As Integer = -1
    Dim Memory() As Byte
    ' The PC/SC part 3 ATR of a contactless storage card.
    ReadOnly Atr As Byte() = {&H3B, &H8F, &H80, &H1, &H80, &H4F, &HC, &HA0, &H0, &H0, &H3, &H6, &H3, &H0, &H3, &H0, &H0, &H0, &H0, &H68}

    Sub Main(args As String())
        If args.Length > 0 Then PageCount = CInt(args(0))
        If args.Length > 1 Then LockedPage = CInt(args(1))
        ReDim Memory(PageCount * 4 - 1)
        Using client As New TcpClient("localhost", 35963)
            Dim stream = client.GetStream()
            Do
                Dim message = ReadExactly(stream, 2)
                If message IsNot Nothing Then message = ReadExactly(stream, message(0) * 256 + message(1))
                If message Is Nothing Then Exit Do
                ' A 1-byte message is a control: 0 power off, 1 power on, 2 reset, 4 asks for the ATR.
                If message.Length = 1 Then
                    If message(0) = 4 Then Send(stream, Atr)
                Else
                    Send(stream, Answer(message))
                End If
            Loop
        End Using
    End Sub

    ' FF B0 00 pp Le reads Le bytes from page pp; FF D6 00 pp 04 d1 d2 d3 d4 writes page pp.
    Function Answer(apdu As Byte()) As Byte()
        If apdu.Length < 5 OrElse apdu(0) <> &HFF OrElse apdu(2) <> 0 Then Return {&H6E, &H0}
        Dim start As Integer = apdu(3) * 4
        If apdu(1) = &HB0 AndAlso apdu.Length = 5 Then
            Dim count As Integer = apdu(4)
            If count = 0 OrElse start + count > Memory.Length Then Return {&H6A, &H82}
            Dim reply(count + 1) As Byte
            Array.Copy(Memory, start, reply, 0, count)
            reply(count) = &H90
            Return reply
        ElseIf apdu(1) = &HD6 AndAlso apdu(4) = 4 AndAlso apdu.Length = 9 Then
            If apdu(3) >= PageCount Then Return {&H6A, &H82}
            If apdu(3) = LockedPage Then Return {&H63, &H0}
            Array.Copy(apdu, 5, Memory, start, 4)
            Return {&H90, &H0}
        End If
        Return {&H6D, &H0}
    End Function

    Sub Send(stream As NetworkStream, data As Byte())
        stream.Write({CByte(data.Length \ 256), CByte(data.Length Mod 256)}, 0, 2)
        stream.Write(data, 0, data.Length)
    End Sub

    ' Nothing when the reader has closed the connection.
    Function ReadExactly(stream As NetworkStream, count As Integer) As Byte()
        Dim data(count - 1) As Byte
        Dim done As Integer = 0
        While done < count
            Dim n = stream.Read(data, done, count - done)
            If n = 0 Then Return Nothing
            done += n
        End While
        Return data
    End Function
End Module
