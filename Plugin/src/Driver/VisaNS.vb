Imports System.Text

''' <summary>
''' VISA ライブラリ(visa32)の関数宣言と定数 (InstDriver から呼び出す分)
''' </summary>
Public Module VisaNS
    ''' <summary>
    ''' Zero is plain success, but the VI_SUCCESS_* and VI_WARN_* codes below are positive
    ''' completions too, so testing a status only for equality with VI_SUCCESS rejects results such
    ''' as VI_SUCCESS_TERM_CHAR from a read that ended on its termination character.
    ''' </summary>
    Public Const VI_SUCCESS As Integer = 0
    ''' <summary>
    ''' As an Integer literal this is -2147483648, so adding a &amp;H3FFF offset gives a negative
    ''' value: VI_ERROR_TMO is VI_ERROR + &amp;H3FFF0015 = &amp;HBFFF0015. A status below zero is
    ''' therefore an error, and zero or above is a success or warning.
    ''' </summary>
    Private Const VI_ERROR As Integer = &H80000000

    Public Const VI_SUCCESS_EVENT_EN As Integer = &H3FFF0002
    Public Const VI_SUCCESS_EVENT_DIS As Integer = &H3FFF0003
    Public Const VI_SUCCESS_QUEUE_EMPTY As Integer = &H3FFF0004
    Public Const VI_SUCCESS_TERM_CHAR As Integer = &H3FFF0005
    Public Const VI_SUCCESS_MAX_CNT As Integer = &H3FFF0006
    Public Const VI_SUCCESS_DEV_NPRESENT As Integer = &H3FFF007D
    Public Const VI_SUCCESS_TRIG_MAPPED As Integer = &H3FFF007E
    ''' <summary>
    ''' VI_SUCCESS_QUEUE_NEMPTY and VI_ERROR_WINDOW_MAPPED share the low bits 0080 and differ only
    ''' in the sign bit, so a status has to be compared by its full value.
    ''' </summary>
    Public Const VI_SUCCESS_QUEUE_NEMPTY As Integer = &H3FFF0080
    Public Const VI_SUCCESS_NCHAIN As Integer = &H3FFF0098
    Public Const VI_SUCCESS_NESTED_SHARED As Integer = &H3FFF0099
    Public Const VI_SUCCESS_NESTED_EXCLUSIVE As Integer = &H3FFF009A
    Public Const VI_SUCCESS_SYNC As Integer = &H3FFF009B

    ''' <summary>
    ''' Warnings are positive like the success codes, so a caller that only tests for a negative
    ''' status lets them through as success.
    ''' </summary>
    Public Const VI_WARN_QUEUE_OVERFLOW As Integer = &H3FFF000C
    Public Const VI_WARN_CONFIG_NLOADED As Integer = &H3FFF0077
    Public Const VI_WARN_NULL_OBJECT As Integer = &H3FFF0082
    Public Const VI_WARN_NSUP_ATTR_STATE As Integer = &H3FFF0084
    Public Const VI_WARN_UNKNOWN_STATUS As Integer = &H3FFF0085
    Public Const VI_WARN_NSUP_BUF As Integer = &H3FFF0088
    Public Const VI_WARN_EXT_FUNC_NIMPL As Integer = &H3FFF00A9

    ''' <summary>
    ''' Each error is its positive offset with the top bit added by VI_ERROR; building new codes the
    ''' same way keeps them negative.
    ''' </summary>
    Public Const VI_ERROR_SYSTEM_ERROR As Integer = VI_ERROR + &H3FFF0000
    Public Const VI_ERROR_INV_OBJECT As Integer = VI_ERROR + &H3FFF000E
    Public Const VI_ERROR_RSRC_LOCKED As Integer = VI_ERROR + &H3FFF000F
    Public Const VI_ERROR_INV_EXPR As Integer = VI_ERROR + &H3FFF0010
    Public Const VI_ERROR_RSRC_NFOUND As Integer = VI_ERROR + &H3FFF0011
    Public Const VI_ERROR_INV_RSRC_NAME As Integer = VI_ERROR + &H3FFF0012
    Public Const VI_ERROR_INV_ACC_MODE As Integer = VI_ERROR + &H3FFF0013
    ''' <summary>
    ''' Returned when a read or write waits longer than the session's VI_ATTR_TMO_VALUE.
    ''' </summary>
    Public Const VI_ERROR_TMO As Integer = VI_ERROR + &H3FFF0015
    Public Const VI_ERROR_CLOSING_FAILED As Integer = VI_ERROR + &H3FFF0016
    Public Const VI_ERROR_INV_DEGREE As Integer = VI_ERROR + &H3FFF001B
    Public Const VI_ERROR_INV_JOB_ID As Integer = VI_ERROR + &H3FFF001C
    Public Const VI_ERROR_NSUP_ATTR As Integer = VI_ERROR + &H3FFF001D
    Public Const VI_ERROR_NSUP_ATTR_STATE As Integer = VI_ERROR + &H3FFF001E
    Public Const VI_ERROR_ATTR_READONLY As Integer = VI_ERROR + &H3FFF001F
    Public Const VI_ERROR_INV_LOCK_TYPE As Integer = VI_ERROR + &H3FFF0020
    Public Const VI_ERROR_INV_ACCESS_KEY As Integer = VI_ERROR + &H3FFF0021
    Public Const VI_ERROR_INV_EVENT As Integer = VI_ERROR + &H3FFF0026
    Public Const VI_ERROR_INV_MECH As Integer = VI_ERROR + &H3FFF0027
    Public Const VI_ERROR_HNDLR_NINSTALLED As Integer = VI_ERROR + &H3FFF0028
    Public Const VI_ERROR_INV_HNDLR_REF As Integer = VI_ERROR + &H3FFF0029
    Public Const VI_ERROR_INV_CONTEXT As Integer = VI_ERROR + &H3FFF002A
    Public Const VI_ERROR_NENABLED As Integer = VI_ERROR + &H3FFF002F
    Public Const VI_ERROR_ABORT As Integer = VI_ERROR + &H3FFF0030
    Public Const VI_ERROR_RAW_WR_PROT_VIOL As Integer = VI_ERROR + &H3FFF0034
    Public Const VI_ERROR_RAW_RD_PROT_VIOL As Integer = VI_ERROR + &H3FFF0035
    Public Const VI_ERROR_OUTP_PROT_VIOL As Integer = VI_ERROR + &H3FFF0036
    Public Const VI_ERROR_INP_PROT_VIOL As Integer = VI_ERROR + &H3FFF0037
    Public Const VI_ERROR_BERR As Integer = VI_ERROR + &H3FFF0038
    Public Const VI_ERROR_IN_PROGRESS As Integer = VI_ERROR + &H3FFF0039
    Public Const VI_ERROR_INV_SETUP As Integer = VI_ERROR + &H3FFF003A
    Public Const VI_ERROR_QUEUE_ERROR As Integer = VI_ERROR + &H3FFF003B
    Public Const VI_ERROR_ALLOC As Integer = VI_ERROR + &H3FFF003C
    Public Const VI_ERROR_INV_MASK As Integer = VI_ERROR + &H3FFF003D
    Public Const VI_ERROR_IO As Integer = VI_ERROR + &H3FFF003E
    Public Const VI_ERROR_INV_FMT As Integer = VI_ERROR + &H3FFF003F
    Public Const VI_ERROR_NSUP_FMT As Integer = VI_ERROR + &H3FFF0041
    Public Const VI_ERROR_LINE_IN_USE As Integer = VI_ERROR + &H3FFF0042
    Public Const VI_ERROR_NSUP_MODE As Integer = VI_ERROR + &H3FFF0046
    Public Const VI_ERROR_SRQ_NOCCURRED As Integer = VI_ERROR + &H3FFF004A
    Public Const VI_ERROR_INV_SPACE As Integer = VI_ERROR + &H3FFF004E
    Public Const VI_ERROR_INV_OFFSET As Integer = VI_ERROR + &H3FFF0051
    Public Const VI_ERROR_INV_WIDTH As Integer = VI_ERROR + &H3FFF0052
    Public Const VI_ERROR_NSUP_OFFSET As Integer = VI_ERROR + &H3FFF0054
    Public Const VI_ERROR_NSUP_VAR_WIDTH As Integer = VI_ERROR + &H3FFF0055
    Public Const VI_ERROR_WINDOW_NMAPPED As Integer = VI_ERROR + &H3FFF0057
    Public Const VI_ERROR_RESP_PENDING As Integer = VI_ERROR + &H3FFF0059
    Public Const VI_ERROR_NLISTENERS As Integer = VI_ERROR + &H3FFF005F
    Public Const VI_ERROR_NCIC As Integer = VI_ERROR + &H3FFF0060
    Public Const VI_ERROR_NSYS_CNTLR As Integer = VI_ERROR + &H3FFF0061
    Public Const VI_ERROR_NSUP_OPER As Integer = VI_ERROR + &H3FFF0067
    Public Const VI_ERROR_INTR_PENDING As Integer = VI_ERROR + &H3FFF0068
    Public Const VI_ERROR_ASRL_PARITY As Integer = VI_ERROR + &H3FFF006A
    Public Const VI_ERROR_ASRL_FRAMING As Integer = VI_ERROR + &H3FFF006B
    Public Const VI_ERROR_ASRL_OVERRUN As Integer = VI_ERROR + &H3FFF006C
    Public Const VI_ERROR_TRIG_NMAPPED As Integer = VI_ERROR + &H3FFF006E
    Public Const VI_ERROR_NSUP_ALIGN_OFFSET As Integer = VI_ERROR + &H3FFF0070
    Public Const VI_ERROR_USER_BUF As Integer = VI_ERROR + &H3FFF0071
    Public Const VI_ERROR_RSRC_BUSY As Integer = VI_ERROR + &H3FFF0072
    Public Const VI_ERROR_NSUP_WIDTH As Integer = VI_ERROR + &H3FFF0076
    Public Const VI_ERROR_INV_PARAMETER As Integer = VI_ERROR + &H3FFF0078
    Public Const VI_ERROR_INV_PROT As Integer = VI_ERROR + &H3FFF0079
    Public Const VI_ERROR_INV_SIZE As Integer = VI_ERROR + &H3FFF007B
    Public Const VI_ERROR_WINDOW_MAPPED As Integer = VI_ERROR + &H3FFF0080
    Public Const VI_ERROR_NIMPL_OPER As Integer = VI_ERROR + &H3FFF0081
    Public Const VI_ERROR_INV_LENGTH As Integer = VI_ERROR + &H3FFF0083
    Public Const VI_ERROR_INV_MODE As Integer = VI_ERROR + &H3FFF0091
    Public Const VI_ERROR_SESN_NLOCKED As Integer = VI_ERROR + &H3FFF009C
    Public Const VI_ERROR_MEM_NSHARED As Integer = VI_ERROR + &H3FFF009D
    Public Const VI_ERROR_LIBRARY_NFOUND As Integer = VI_ERROR + &H3FFF009E
    Public Const VI_ERROR_NSUP_INTR As Integer = VI_ERROR + &H3FFF009F
    Public Const VI_ERROR_INV_LINE As Integer = VI_ERROR + &H3FFF00A0
    Public Const VI_ERROR_FILE_ACCESS As Integer = VI_ERROR + &H3FFF00A1
    Public Const VI_ERROR_FILE_IO As Integer = VI_ERROR + &H3FFF00A2
    Public Const VI_ERROR_NSUP_LINE As Integer = VI_ERROR + &H3FFF00A3
    Public Const VI_ERROR_NSUP_MECH As Integer = VI_ERROR + &H3FFF00A4
    Public Const VI_ERROR_INTF_NUM_NCONFIG As Integer = VI_ERROR + &H3FFF00A5
    Public Const VI_ERROR_CONN_LOST As Integer = VI_ERROR + &H3FFF00A6

    ''' <summary>
    ''' Attribute IDs go in the attrName argument of viSetAttribute and viGetAttribute, not into
    ''' status tests, so their overlap with the &amp;H3FFF status numbers does not matter; the ASRL
    ''' ones apply to serial sessions.
    ''' </summary>
    Public Const VI_ATTR_ASRL_BAUD As Integer = &H3FFF0021
    Public Const VI_ATTR_ASRL_DATA_BITS As Integer = &H3FFF0022
    Public Const VI_ATTR_ASRL_PARITY As Integer = &H3FFF0023
    Public Const VI_ATTR_ASRL_STOP_BITS As Integer = &H3FFF0024
    Public Const VI_ATTR_ASRL_FLOW_CNTRL As Integer = &H3FFF0025
    ''' <summary>
    ''' The session's I/O timeout in milliseconds, which bounds how long viRead, viWrite and viScanf
    ''' block before they return VI_ERROR_TMO.
    ''' </summary>
    Public Const VI_ATTR_TMO_VALUE As Integer = &H3FFF001A
    ''' <summary>
    ''' The mode for viGpibControlREN that puts the addressed device back to local; it is a Short to
    ''' match that declaration.
    ''' </summary>
    Public Const VI_GPIB_REN_ADDRESS_GTL As Short = 6

    ''' <summary>
    ''' The resource manager session returned here is the first argument of viOpen, so this call has
    ''' to come first; that session is closed with viClose after the instrument sessions opened
    ''' through it.
    ''' </summary>
    Public Declare Function viOpenDefaultRM Lib "visa32.dll" (ByRef sesn As Integer) As Integer
    ''' <summary>
    ''' viDesc is the resource string; on success vi receives the instrument session that every
    ''' later call takes, and timeout only bounds the open itself.
    ''' </summary>
    Public Declare Function viOpen Lib "visa32.dll" (ByVal sesn As Integer, ByVal viDesc As String, ByVal mode As Integer, ByVal timeout As Integer, ByRef vi As Integer) As Integer
    Public Declare Function viClose Lib "visa32.dll" (ByVal vi As Integer) As Integer
    ''' <summary>
    ''' Declare marshals the String overload as ANSI, so Count has to be the byte length of the
    ''' converted text, while the Byte() overload sends binary data unchanged; retCount reports how
    ''' many bytes went out.
    ''' </summary>
    Public Declare Function viWrite Lib "visa32.dll" (ByVal vi As Integer, ByVal Buffer As String, ByVal Count As Integer, ByRef retCount As Integer) As Integer
    Public Declare Function viWrite Lib "visa32.dll" (ByVal vi As Integer, ByVal Buffer As Byte(), ByVal Count As Integer, ByRef retCount As Integer) As Integer
    ''' <summary>
    ''' Count must not exceed Buffer.Length, because the library writes up to Count bytes into it;
    ''' retCount gives the bytes read, and the status shows why the read stopped, such as
    ''' VI_SUCCESS_TERM_CHAR or VI_SUCCESS_MAX_CNT.
    ''' </summary>
    Public Declare Function viRead Lib "visa32.dll" (ByVal vi As Integer, ByVal Buffer As Byte(), ByVal Count As Integer, ByRef retCount As Integer) As Integer
    ''' <summary>
    ''' The overloads differ in the argument the library writes through, so readFmt has to convert
    ''' to that type: a floating-point format for Double, an integer format for Integer and a text
    ''' format for StringBuilder.
    ''' </summary>
    Public Declare Function viScanf Lib "visa32.dll" (ByVal vi As Integer, ByVal readFmt As String, ByRef arg As Double) As Integer
    Public Declare Function viScanf Lib "visa32.dll" (ByVal vi As Integer, ByVal readFmt As String, ByRef arg As Integer) As Integer
    ''' <summary>
    ''' The StringBuilder is passed as a writable buffer, so before the call its capacity has to
    ''' hold the whole text the format reads.
    ''' </summary>
    Public Declare Function viScanf Lib "visa32.dll" (ByVal vi As Integer, ByVal readFmt As String, ByVal arg As StringBuilder) As Integer
    Public Declare Function viReadSTB Lib "visa32.dll" (ByVal vi As Integer, ByRef status As Short) As Integer
    Public Declare Function viGpibControlREN Lib "visa32.dll" (ByVal vi As Integer, ByVal mode As Short) As Integer
    ''' <summary>
    ''' Sends a device clear, which drops pending input and output on the instrument, for example
    ''' after a timeout leaves a reply half read.
    ''' </summary>
    Public Declare Function viClear Lib "visa32.dll" (ByVal vi As Integer) As Integer
    ''' <summary>
    ''' Turns a status code into readable text; VISA requires desc to have a capacity of at least
    ''' 256 characters.
    ''' </summary>
    Public Declare Function viStatusDesc Lib "visa32.dll" (ByVal vi As Integer, ByVal status As Integer, ByVal desc As StringBuilder) As Integer
    ''' <summary>
    ''' Attribute values are passed as Integer, so these two declarations serve 32-bit attributes
    ''' such as VI_ATTR_TMO_VALUE or VI_ATTR_ASRL_BAUD.
    ''' </summary>
    Public Declare Function viSetAttribute Lib "visa32.dll" (ByVal vi As Integer, ByVal attrName As Integer, ByVal attrValue As Integer) As Integer
    Public Declare Function viGetAttribute Lib "visa32.dll" (ByVal vi As Integer, ByVal attrName As Integer, ByRef attrValue As Integer) As Integer
    ''' <summary>
    ''' mask combines VISA buffer flags to choose which read or write buffers are flushed or
    ''' discarded.
    ''' </summary>
    Public Declare Function viFlush Lib "visa32.dll" (ByVal vi As Integer, ByVal mask As Short) As Integer
End Module
