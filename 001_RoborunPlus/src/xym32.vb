''' <summary>
''' Declares the integer codes and entry points through which Visual Basic code calls the native
''' XYM32.DLL library. Each function returns a 32-bit Integer, while the result constants are Short,
''' so a comparison widens them: a result of -313 equals XY_TIMED_OUT_ERROR. The GET and SET
''' selectors are meant for the ParmName argument, where they likewise widen to Integer. Most calls
''' take a Port number; xyAcquire takes a First/Last pair instead, and xyRelease takes nothing.
''' </summary>
Module xym32

    ''' <summary>
    ''' XY_IDLE and XY_NO_ERROR are both 0, so a 0 result reads as idle or as no error depending on
    ''' what was asked.
    ''' </summary>
    Public Const XY_IDLE As Short = 0

    Public Const XY_NO_ERROR As Short = 0
    ''' <summary>
    ''' Error codes run from -300 to -320, apart from the wsc32 ranges, so the value shows which
    ''' library reported it. XY_SHORT_PACKET has no _ERROR suffix but sits in the same range.
    ''' </summary>
    Public Const XY_UNKNOWN_ERROR As Short = -300
    Public Const XY_ALREADY_ACTIVE_ERROR As Short = -301
    Public Const XY_CANNOT_OPEN_ERROR As Short = -302
    Public Const XY_EMPTY_FILE_ERROR As Short = -303
    Public Const XY_NO_STARTUP_CHAR_ERROR As Short = -304
    Public Const XY_NOT_NCG_ERROR As Short = -305
    Public Const XY_DISK_READ_ERROR As Short = -306
    Public Const XY_NO_EOT_ACK_ERROR As Short = -307
    Public Const XY_INTERNAL_ERROR As Short = -308
    Public Const XY_CANCELLED_ERROR As Short = -309
    Public Const XY_OUT_OF_SYNC_ERROR As Short = -310
    Public Const XY_RETRIES_ERROR As Short = -311
    Public Const XY_BAD_PACKET_NBR_ERROR As Short = -312
    Public Const XY_TIMED_OUT_ERROR As Short = -313
    Public Const XY_NO_SUCH_FILE_ERROR As Short = -314
    Public Const XY_NOT_ACTIVE_ERROR As Short = -315
    Public Const XY_PORT_RANGE_ERROR As Short = -316
    Public Const XY_DISK_WRITE_ERROR As Short = -317
    Public Const XY_ABORTED_ERROR As Short = -318
    Public Const XY_MEMORY_ERROR As Short = -319
    Public Const XY_SHORT_PACKET As Short = -320

    ''' <summary>
    ''' The GET selectors (0 to 15) and the SET selectors (52 to 61) do not overlap. Within the SET
    ''' range 56, 57 and 59 are unused.
    ''' </summary>
    Public Const XY_GET_ERROR_CODE As Short = 0
    Public Const XY_GET_ERROR_STATE As Short = 1
    Public Const XY_GET_PACKET As Short = 2
    Public Const XY_GET_STATE As Short = 3
    Public Const XY_GET_FILE_SIZE As Short = 4
    Public Const XY_GET_NBR_NAKS As Short = 5
    Public Const XY_GET_DEBUG As Short = 6
    Public Const XY_GET_LAST_GET As Short = 7
    Public Const XY_GET_LAST_PUT As Short = 8
    Public Const XY_GET_GET_COUNT As Short = 9
    Public Const XY_GET_PUT_COUNT As Short = 10
    Public Const XY_GET_DRVER_COUNT As Short = 11
    Public Const XY_GET_VERSION As Short = 12
    Public Const XY_GET_BUILD As Short = 13
    Public Const XY_GET_SHORT_PACKETS As Short = 14
    Public Const XY_GET_PACKETS_ACKED As Short = 15

    Public Const XY_SET_NAK_RATE As Short = 52
    Public Const XY_SET_EOF_CHAR As Short = 53
    Public Const XY_SET_STARTUP_WAIT As Short = 54
    Public Const XY_SET_ONE_SECOND As Short = 55
    Public Const XY_SET_FILES_DIR As Short = 58
    Public Const XY_SET_TIMEOUT_WAIT As Short = 60
    Public Const XY_SET_LOG_FILE As Short = 61


    ''' <summary>
    ''' None of these Declare statements gives an Ansi, Unicode or Auto modifier, so Visual Basic
    ''' uses its default and marshals every String argument as ANSI text.
    ''' </summary>
    Public Declare Function xyAbort Lib "XYM32.DLL" (ByVal Port As Integer) As Integer
    Public Declare Function xyAcquire Lib "XYM32.DLL" (ByVal First As Integer, ByVal Last As Integer) As Integer
    Public Declare Function xyDebug Lib "XYM32.DLL" (ByVal Port As Integer) As Integer
    Public Declare Function xyDriver Lib "XYM32.DLL" (ByVal Port As Integer) As Integer
    ''' <summary>
    ''' Text is passed ByRef, so the native side can replace its contents and the caller sees the
    ''' new string after the call returns. Size is sent as a separate Integer beside the text.
    ''' </summary>
    Public Declare Function xyGetFileName Lib "XYM32.DLL" (ByVal Port As Integer, ByRef Text As String, ByVal Size As Integer) As Integer
    Public Declare Function xyGetMessage Lib "XYM32.DLL" (ByVal Port As Integer, ByRef Text As String, ByVal Size As Integer) As Integer
    ''' <summary>
    ''' ParmName is an Integer, so a Short selector such as XY_GET_FILE_SIZE arrives as 4.
    ''' </summary>
    Public Declare Function xyGetParameter Lib "XYM32.DLL" (ByVal Port As Integer, ByVal ParmName As Integer) As Integer
    Public Declare Function xySetParameter Lib "XYM32.DLL" (ByVal Port As Integer, ByVal ParmName As Integer, ByVal ParmValue As Integer) As Integer
    ''' <summary>
    ''' This is the only call with no argument at all, so it is not tied to one port or to the range
    ''' given to xyAcquire.
    ''' </summary>
    Public Declare Function xyRelease Lib "XYM32.DLL" () As Integer
    ''' <summary>
    ''' Buffer is ByRef like the text arguments of the getters above.
    ''' </summary>
    Public Declare Function xyStartRx Lib "XYM32.DLL" (ByVal Port As Integer, ByRef Buffer As String, ByVal NCRchar As Integer, ByVal Batch As Integer) As Integer
    Public Declare Function xyStartTx Lib "XYM32.DLL" (ByVal Port As Integer, ByRef Buffer As String, ByVal OneKflag As Integer, ByVal Batch As Integer) As Integer
    ''' <summary>
    ''' Text is ByRef here too, even though the call passes a value in.
    ''' </summary>
    Public Declare Function xySetString Lib "XYM32.DLL" (ByVal Port As Integer, ByVal ParmName As Integer, ByRef Text As String) As Integer
End Module
