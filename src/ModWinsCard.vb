''' <summary>
''' The PC/SC calls, structures and constants that the form uses. The calls are winscard.dll's;
''' under Mono, App.config maps winscard.dll to pcsc-lite (libpcsclite.so.1). pcsc-lite's DWORD,
''' LONG, SCARDCONTEXT and SCARDHANDLE are 8 bytes on 64-bit Linux, so parameters are Long. The
''' result is taken as a 32-bit Integer, which keeps error codes equal to the values below.
''' </summary>
Public Module ModWinsCard
    Public Const SCARD_S_SUCCESS As Integer = 0
    Public Const SCARD_SCOPE_USER As Integer = 0
    Public Const SCARD_SHARE_SHARED As Integer = 2
    Public Const SCARD_PROTOCOL_T0 As Integer = 1
    Public Const SCARD_PROTOCOL_T1 As Integer = 2
    Public Const SCARD_UNPOWER_CARD As Integer = 2

    ' Protocol control information that heads every transmit; Len gives its 16 bytes.
    Public Structure SCARD_IO_REQUEST
        Dim dwProtocol As Long
        Dim cbPciLength As Long
    End Structure

    ' State of one reader as SCardGetStatusChange reports it; rgbAtr holds up to 33 ATR bytes.
    Public Structure SCARD_READERSTATE
        Dim szReader As String
        Dim pvUserData As IntPtr
        Dim dwCurrentState As Long
        Dim dwEventState As Long
        Dim cbAtr As Long
        Dim rgbAtr() As Byte
    End Structure

    Public Declare Function SCardEstablishContext Lib "winscard.dll" (ByVal dwScope As Long, ByVal pvReserved1 As Long, ByVal pvReserved2 As Long, ByRef phContext As Long) As Integer
    Public Declare Function SCardReleaseContext Lib "winscard.dll" (ByVal hContext As Long) As Integer
    ' mszReaders comes back filled with the reader names, each ended by a NUL.
    Public Declare Function SCardListReaders Lib "winscard.dll" (ByVal hContext As Long, ByVal mszGroups As String, ByVal mszReaders As String, ByRef pcchReaders As Long) As Integer
    Public Declare Function SCardConnect Lib "winscard.dll" (ByVal hContext As Long, ByVal szReader As String, ByVal dwShareMode As Long, ByVal dwPreferredProtocols As Long, ByRef phCard As Long, ByRef pdwActiveProtocol As Long) As Integer
    Public Declare Function SCardDisconnect Lib "winscard.dll" (ByVal hCard As Long, ByVal dwDisposition As Long) As Integer
    ' The buffers are passed by their first byte, so the call reads and fills the whole array.
    Public Declare Function SCardTransmit Lib "winscard.dll" (ByVal hCard As Long, ByRef pioSendPci As SCARD_IO_REQUEST, ByRef pbSendBuffer As Byte, ByVal cbSendLength As Long, ByRef pioRecvPci As SCARD_IO_REQUEST, ByRef pbRecvBuffer As Byte, ByRef pcbRecvLength As Long) As Integer

    ' Text for a PC/SC result code.
    Public Function GetScardErrMsg(ByVal ReturnCode As Integer) As String
        Select Case ReturnCode
            Case SCARD_S_SUCCESS : Return "The operation succeeded."
            Case &H80100001 : Return "An internal check of the PC/SC service failed."
            Case &H80100003 : Return "The context or card handle is not valid."
            Case &H80100004 : Return "A parameter of the call is not valid."
            Case &H80100006 : Return "There is not enough memory for the operation."
            Case &H80100008 : Return "The buffer is too small for the data."
            Case &H80100009 : Return "The reader name is not known."
            Case &H8010000B : Return "Another program holds the card, so it cannot be shared."
            Case &H8010000C : Return "There is no card on the reader."
            Case &H8010000F : Return "The card does not support the requested protocol."
            Case &H80100010 : Return "The reader or card is not ready."
            Case &H80100011 : Return "A value passed to the call is not valid."
            Case &H80100013 : Return "Communication with the reader or card failed."
            Case &H80100016 : Return "The command to the card was not carried out."
            Case &H80100017 : Return "The reader is not available."
            Case &H8010001D : Return "The PC/SC service is not running."
            Case &H8010001E : Return "The PC/SC service has stopped."
            Case &H80100022 : Return "The reader does not support this feature."
            Case &H8010002E : Return "No reader is connected."
            Case &H80100066 : Return "The card does not answer."
            Case &H80100067 : Return "The card has no power."
            Case &H80100068 : Return "The card was reset."
            Case &H80100069 : Return "The card was taken off the reader."
            Case Else : Return "PC/SC error &H" & Hex(ReturnCode)
        End Select
    End Function
End Module
