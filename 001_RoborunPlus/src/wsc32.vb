''' <summary>
''' Declares the entry points of WSC32.DLL together with the numeric codes they take and return:
''' zero-based port numbers, parity, stop-bit, word-length and baud codes, error bit flags, command
''' codes and negative error results. Nothing here runs on its own. Callers pick a port constant,
''' pass codes into the Sio functions and compare the Integer results with these constants. No
''' Declare has an Ansi or Unicode modifier, so VB marshals their String arguments as ANSI.
''' </summary>
Module wsc32

    ''' <summary>
    ''' Port numbers are zero-based, so COM1 is 0 and COM16 is 15; a port named "COM5" maps to 4.
    ''' </summary>
    Public Const COM1 As Short = 0
    Public Const COM2 As Short = 1
    Public Const COM3 As Short = 2
    Public Const COM4 As Short = 3
    Public Const COM5 As Short = 4
    Public Const COM6 As Short = 5
    Public Const COM7 As Short = 6
    Public Const COM8 As Short = 7
    Public Const COM9 As Short = 8
    Public Const COM10 As Short = 9
    Public Const COM11 As Short = 10
    Public Const COM12 As Short = 11
    Public Const COM13 As Short = 12
    Public Const COM14 As Short = 13
    Public Const COM15 As Short = 14
    Public Const COM16 As Short = 15

    ' parity
    Public Const WSC_NoParity As Short = 0
    ''' <summary>
    ''' Parity codes run from 0 to 4 in the order none, odd, even, mark and space.
    ''' </summary>
    Public Const WSC_OddParity As Short = 1
    Public Const WSC_EvenParity As Short = 2
    Public Const WSC_MarkParity As Short = 3
    Public Const WSC_SpaceParity As Short = 4

    ' stop bits
    Public Const WSC_OneStopBit As Short = 0
    ''' <summary>
    ''' Stop-bit codes are indices, so 1.5 stop bits is code 1, not a fractional value.
    ''' </summary>
    Public Const WSC_One5StopBit As Short = 1
    Public Const WSC_TwoStopBits As Short = 2

    ' word length
    Public Const WSC_WordLength5 As Short = 5
    ''' <summary>
    ''' Unlike the other setting groups, word-length codes equal the bit count itself, 5 to 8.
    ''' </summary>
    Public Const WSC_WordLength6 As Short = 6
    Public Const WSC_WordLength7 As Short = 7
    Public Const WSC_WordLength8 As Short = 8

    ' baud rate
    Public Const WSC_Baud110 As Short = 0
    ''' <summary>
    ''' Baud codes are indices 0 to 9, not rates: WSC_Baud9600 is 5 and WSC_Baud115200 is 9.
    ''' </summary>
    Public Const WSC_Baud300 As Short = 1
    Public Const WSC_Baud1200 As Short = 2
    Public Const WSC_Baud2400 As Short = 3
    Public Const WSC_Baud4800 As Short = 4
    Public Const WSC_Baud9600 As Short = 5
    Public Const WSC_Baud19200 As Short = 6
    Public Const WSC_Baud38400 As Short = 7
    Public Const WSC_Baud57600 As Short = 8
    Public Const WSC_Baud115200 As Short = 9

    ' error flags
    Public Const WSC_RXOVER As Integer = &H1
    ''' <summary>
    ''' Each error flag is a single bit, so one value can carry several; &amp;HA, for example, tests
    ''' true with And for both OVERRUN (&amp;H2) and FRAME (&amp;H8).
    ''' </summary>
    Public Const WSC_OVERRUN As Integer = &H2
    Public Const WSC_PARITY As Integer = &H4
    Public Const WSC_FRAME As Integer = &H8
    Public Const WSC_BREAK As Integer = &H10
    Public Const WSC_TXFULL As Integer = &H100

    ''' <summary>
    ''' Several command codes share a value. CANCEL_BREAK and CLEAR_LINE are both 67, and SET_LINE,
    ''' SOFTWARE_FLOW_CONTROL and SIGNAL are all 83, so a value alone does not say which name it
    ''' came from.
    ''' </summary>
    Public Const WSC_ASSERT_BREAK As Short = 65
    Public Const WSC_CANCEL_BREAK As Short = 67
    Public Const WSC_DETECT_BREAK As Short = 68

    Public Const WSC_SET_LINE As Short = 83
    Public Const WSC_CLEAR_LINE As Short = 67

    Public Const WSC_READ_LINE As Short = 82

    ''' <summary>
    ''' The IE_ results run from -1 to -13 and the WSC_ results from -100 to -108, all negative.
    ''' </summary>
    Public Const IE_BADID As Short = -1 ' out of range port number
    Public Const IE_OPEN As Short = -2
    Public Const IE_NOPEN As Short = -3
    Public Const IE_MEMORY As Short = -4
    Public Const IE_DEFAULT As Short = -5
    Public Const IE_HARDWARE As Short = -10
    Public Const IE_BYTESIZE As Short = -11
    Public Const IE_BAUDRATE As Short = -12
    Public Const WSC_IO_ERROR As Short = -13 ' I/O error. need SioError() 

    Public Const WSC_NO_DATA As Short = -100
    ''' <summary>
    ''' This shares -100 with WSC_NO_DATA, so a comparison against either name also matches the
    ''' other.
    ''' </summary>
    Public Const WSC_BUSY As Short = -100
    Public Const WSC_RANGE As Short = -101
    Public Const WSC_ABORTED As Short = -102
    Public Const WSC_WIN32ERR As Short = -103
    Public Const WSC_EXPIRED As Short = -104
    Public Const WSC_BUFFERS As Short = -105
    Public Const WSC_THREAD As Short = -106
    Public Const WSC_TIMEOUT As Short = -107
    Public Const WSC_KEYCODE As Short = -108

    ''' <summary>
    ''' HARDWARE_FLOW_CONTROL equals WSC_GET_HANDLE (72), and WSC_SET_BURST equals WSC_GET_BUILD
    ''' (66), so each pair is interchangeable by value.
    ''' </summary>
    Public Const WSC_HARDWARE_FLOW_CONTROL As Short = 72
    Public Const WSC_SOFTWARE_FLOW_CONTROL As Short = 83
    Public Const WSC_NO_FLOW_CONTROL As Short = 78

    Public Const WSC_WAIT_ON_PUTS As Short = 87

    Public Const WSC_SET_BURST As Short = 66

    Public Const WSC_GET_HANDLE As Short = 72

    Public Const WSC_SIGNAL As Short = 83

    Public Const WSC_IO_PENDING As Short = 2
    Public Const WSC_IO_COMPLETE As Short = 3

    Public Const WSC_GET_VERSION As Short = 86
    Public Const WSC_GET_BUILD As Short = 66


    ''' <summary>
    ''' The Short constants above widen implicitly to these Integer parameters, so they can be
    ''' passed without conversion.
    ''' </summary>
    Public Declare Function SioBaud Lib "WSC32.DLL" (ByVal Port As Integer, ByVal BaudCode As Integer) As Integer
    Public Declare Function SioBrkSig Lib "WSC32.DLL" (ByVal Port As Integer, ByVal Cmd As Integer) As Integer
    Public Declare Function SioCTS Lib "WSC32.DLL" (ByVal Port As Integer) As Integer
    Public Declare Function SioDCD Lib "WSC32.DLL" (ByVal Port As Integer) As Integer
    Public Declare Function SioDone Lib "WSC32.DLL" (ByVal Port As Integer) As Integer
    Public Declare Function SioDSR Lib "WSC32.DLL" (ByVal Port As Integer) As Integer
    Public Declare Function SioDTR Lib "WSC32.DLL" (ByVal Port As Integer, ByVal Char_Renamed As Integer) As Integer
    Public Declare Function SioEvent Lib "WSC32.DLL" (ByVal Port As Integer, ByVal Mask As Integer) As Integer
    Public Declare Function SioEventChar Lib "WSC32.DLL" (ByVal Port As Integer, ByVal EvtChar As Integer, ByVal Timeout As Integer) As Integer
    Public Declare Function SioEventWait Lib "WSC32.DLL" (ByVal Port As Integer, ByVal Mask As Integer, ByVal Timeout As Integer) As Integer
    Public Declare Function SioFlow Lib "WSC32.DLL" (ByVal Port As Integer, ByVal Code As Integer) As Integer
    Public Declare Function SioGetc Lib "WSC32.DLL" (ByVal Port As Integer) As Integer
    ''' <summary>
    ''' ByRef String parameters let the call write text back into the caller's variable, and each
    ''' such call also passes a size argument alongside the buffer.
    ''' </summary>
    Public Declare Function SioGetReg Lib "WSC32.DLL" (ByRef Buffer As String, ByVal StringSize As Integer) As Integer
    Public Declare Function SioGets Lib "WSC32.DLL" (ByVal Port As Integer, ByRef Buffer As String, ByVal StringSize As Integer) As Integer
    Public Declare Function SioInfo Lib "WSC32.DLL" (ByVal Cmd As Integer) As Integer
    Public Declare Function SioKeyCode Lib "WSC32.DLL" (ByVal KeyCode As Integer) As Integer
    Public Declare Function SioMessage Lib "WSC32.DLL" (ByVal Port As Integer, ByVal Handle As Integer, ByVal MsgCode As Integer, ByVal Mask As Integer) As Integer
    Public Declare Function SioParms Lib "WSC32.DLL" (ByVal Port As Integer, ByVal Code1 As Integer, ByVal Code2 As Integer, ByVal Code3 As Integer) As Integer
    Public Declare Function SioPutc Lib "WSC32.DLL" (ByVal Port As Integer, ByVal Char_Renamed As Integer) As Integer
    Public Declare Function SioPuts Lib "WSC32.DLL" (ByVal Port As Integer, ByRef Buffer As String, ByVal Size As Integer) As Integer
    Public Declare Function SioRead Lib "WSC32.DLL" (ByVal Port As Integer, ByVal Reg As Integer) As Integer
    Public Declare Function SioReset Lib "WSC32.DLL" (ByVal Port As Integer, ByVal RxQueSize As Integer, ByVal TxQueSize As Integer) As Integer
    Public Declare Function SioRI Lib "WSC32.DLL" (ByVal Port As Integer) As Integer
    Public Declare Function SioRTS Lib "WSC32.DLL" (ByVal Port As Integer, ByVal Char_Renamed As Integer) As Integer
    Public Declare Function SioRxClear Lib "WSC32.DLL" (ByVal Port As Integer) As Integer
    Public Declare Function SioRxQue Lib "WSC32.DLL" (ByVal Port As Integer) As Integer
    Public Declare Function SioSetInteger Lib "WSC32.DLL" (ByVal Port As Integer, ByVal ParmName As Integer, ByVal ParmValue As Integer) As Integer
    Public Declare Function SioStatus Lib "WSC32.DLL" (ByVal Port As Integer, ByVal Mask As Integer) As Integer
    Public Declare Function SioTimer Lib "WSC32.DLL" () As Integer
    Public Declare Function SioTxClear Lib "WSC32.DLL" (ByVal Port As Integer) As Integer
    Public Declare Function SioTxQue Lib "WSC32.DLL" (ByVal Port As Integer) As Integer
    Public Declare Function SioUnGetc Lib "WSC32.DLL" (ByVal Port As Integer, ByVal Char_Renamed As Integer) As Integer
    Public Declare Function SioWinError Lib "WSC32.DLL" (ByRef Buffer As String, ByVal Size As Integer) As Integer
    Public Declare Function SioByteToShort Lib "WSC32.DLL" (ByRef Buffer As String) As Integer
    Public Declare Function SioShortToByte Lib "WSC32.DLL" (ByRef Buffer As String) As Integer
End Module
