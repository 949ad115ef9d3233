''' <summary>
''' Wraps the native rf001sdk.dll in shared .NET methods that each return an RF001Status. The enums
''' and the RF001Limits structure are the types exchanged with the library. The expected sequence is
''' to count devices, read their serial numbers, call Open with one serial number to get a handle,
''' pass that handle to the sweep, limits, alarm, firmware and serial-number calls, and finally
''' release it with Close. Most wrappers forward their arguments unchanged. The two serial-number
''' wrappers instead allocate unmanaged buffers, convert the results to strings and free the buffers
''' afterwards.
''' </summary>
Public Enum RF001Status
    ''' <summary>
    ''' Zero is the only success value; every other member is negative, so callers should compare
    ''' against Success rather than test for a positive result.
    ''' </summary>
    Success = 0
    AlreadyOpend = -1
    DeviceNotFound = -2
    DeviceNotCalibrated = -3
    DeviceFailed = -4

    InvalidHandle = -100
    InvalidArgument = -101
    OutOfRange = -102
End Enum

Public Enum RF001Rbw
    Rbw10kHz = 0
    Rbw100kHz = 1
    Rbw1MHz = 2
End Enum

Public Enum RF001Alarm
    None = 0
    Unlock = 1
End Enum

''' <summary>
''' Filled in place by dllGetLimits through ByRef. VB structures use sequential layout by default,
''' so reordering or retyping these fields changes which native values land in which field.
''' </summary>
Public Structure RF001Limits
    Public MaxFrequency As Double
    Public MinFrequency As Double
    Public FrequencyResolution As Double
    Public MaxStepFrequency As Double
    Public MinStepFrequency As Double
    Public StepFrequencyResolution As Double
    Public MaxAttenuator As Double
    Public MinAttenuator As Double
    Public AttenuatorResolution As Double
    Public MaxPoints As Integer
End Structure

Public Class RF001Sdk
    '----------------------------------
    ' DLL Function Declarations
    '----------------------------------
    <Runtime.InteropServices.DllImport("rf001sdk.dll", CallingConvention:=Runtime.InteropServices.CallingConvention.StdCall, EntryPoint:="rf001_get_device_count")>
    Private Shared Function dllGetDeviceCount(ByRef count As Integer) As RF001Status
    End Function
    ''' <summary>
    ''' Receives an array of pointers to caller-allocated blocks, one per slot, and reports through
    ''' actual how many slots it filled.
    ''' </summary>
    <Runtime.InteropServices.DllImport("rf001sdk.dll", CallingConvention:=Runtime.InteropServices.CallingConvention.StdCall, EntryPoint:="rf001_get_serial_numbers", CharSet:=Runtime.InteropServices.CharSet.Ansi)>
    Public Shared Function dllGetSerialNumbers(buffer() As IntPtr, ByVal count As Integer, ByRef actual As Integer) As RF001Status
    End Function
    <Runtime.InteropServices.DllImport("rf001sdk.dll", CallingConvention:=Runtime.InteropServices.CallingConvention.StdCall, EntryPoint:="rf001_open", CharSet:=Runtime.InteropServices.CharSet.Ansi)>
    Private Shared Function dllOpen(ByVal serialNumber As String, ByRef handle As IntPtr) As RF001Status
    End Function
    <Runtime.InteropServices.DllImport("rf001sdk.dll", CallingConvention:=Runtime.InteropServices.CallingConvention.StdCall, EntryPoint:="rf001_close")>
    Private Shared Function dllClose(ByVal handle As IntPtr) As RF001Status
    End Function
    ''' <summary>
    ''' The Double array is marshaled as a pointer to its first element, so sweep results are
    ''' written straight into the caller's array.
    ''' </summary>
    <Runtime.InteropServices.DllImport("rf001sdk.dll", CallingConvention:=Runtime.InteropServices.CallingConvention.StdCall, EntryPoint:="rf001_sweep")>
    Private Shared Function dllSweep(ByVal handle As IntPtr, ByVal attenuator As Double, ByVal rbw As RF001Rbw, ByVal start As Double, ByVal [step] As Double, ByVal points As Integer, ByVal data() As Double) As RF001Status
    End Function
    <Runtime.InteropServices.DllImport("rf001sdk.dll", CallingConvention:=Runtime.InteropServices.CallingConvention.StdCall, EntryPoint:="rf001_get_limits")>
    Private Shared Function dllGetLimits(ByVal handle As IntPtr, ByRef limits As RF001Limits) As RF001Status
    End Function
    <Runtime.InteropServices.DllImport("rf001sdk.dll", CallingConvention:=Runtime.InteropServices.CallingConvention.StdCall, EntryPoint:="rf001_get_alarm")>
    Private Shared Function dllGetAlarm(ByVal handle As IntPtr, ByRef alarm As RF001Alarm) As RF001Status
    End Function
    <Runtime.InteropServices.DllImport("rf001sdk.dll", CallingConvention:=Runtime.InteropServices.CallingConvention.StdCall, EntryPoint:="rf001_get_firmware_version")>
    Private Shared Function dllGetFirmwareVersion(ByVal handle As IntPtr, ByRef major As Byte, ByRef minor As Byte) As RF001Status
    End Function
    ''' <summary>
    ''' Takes a raw pointer to a buffer that the caller allocates and frees; GetSerialNumber owns
    ''' that buffer.
    ''' </summary>
    <Runtime.InteropServices.DllImport("rf001sdk.dll", CallingConvention:=Runtime.InteropServices.CallingConvention.StdCall, EntryPoint:="rf001_get_serial_number", CharSet:=Runtime.InteropServices.CharSet.Ansi)>
    Public Shared Function dllGetSerialNumber(ByVal handle As IntPtr, ByVal buffer As IntPtr) As RF001Status
    End Function
    <Runtime.InteropServices.DllImport("rf001sdk.dll", CallingConvention:=Runtime.InteropServices.CallingConvention.StdCall, EntryPoint:="rf001_get_library_version")>
    Private Shared Function dllGetLibraryVersion(ByRef major As Byte, ByRef minor As Byte) As RF001Status
    End Function


    '----------------------------------
    ' Public Functions
    '----------------------------------
    Public Shared Function GetDeviceCount(ByRef count As Integer) As RF001Status
        Return dllGetDeviceCount(count)
    End Function
    ''' <summary>
    ''' The list is cleared first, so it ends up empty on any failure. For example, with count 3 and
    ''' actual 2, three blocks are allocated, two strings are added and all three blocks are freed.
    ''' </summary>
    Public Shared Function GetSerialNumbers(ByVal count As Integer, ByVal serialNumbers As List(Of String)) As RF001Status
        Dim status As RF001Status
        serialNumbers.Clear()

        '* allocate the buffer and the elements of the buffer
        Dim buffer(count - 1) As IntPtr
        Dim i As Integer
        For i = 0 To count - 1
            ' Each slot is a fixed 16-byte unmanaged block that must be released with FreeHGlobal.
            buffer(i) = System.Runtime.InteropServices.Marshal.AllocHGlobal(16)
        Next

        '* call the RF001 get serial numbers
        Try
            Dim actual As Integer
            status = dllGetSerialNumbers(buffer, count, actual)
            If status = RF001Status.Success Then
                ' Loops to actual rather than count, so slots the library did not fill are never
                ' read.
                For i = 0 To actual - 1
                    serialNumbers.Add(System.Runtime.InteropServices.Marshal.PtrToStringAnsi(buffer(i)))
                Next
            End If
        Finally

            '* clear the buffer
            For i = 0 To count - 1
                System.Runtime.InteropServices.Marshal.FreeHGlobal(buffer(i))
            Next
        End Try

        Return status
    End Function
    ''' <summary>
    ''' On success handle identifies the open device for the handle-based calls; it must later be
    ''' passed to Close.
    ''' </summary>
    Public Shared Function Open(ByVal serialNumber As String, ByRef handle As IntPtr) As RF001Status
        Return dllOpen(serialNumber, handle)
    End Function
    Public Shared Function Close(ByVal handle As IntPtr) As RF001Status
        Return dllClose(handle)
    End Function
    ''' <summary>
    ''' The data array must already exist when passed in; start, step and points describe the sweep
    ''' grid, which GetLimits bounds.
    ''' </summary>
    Public Shared Function Sweep(ByVal handle As IntPtr, ByVal attenuator As Double, ByVal rbw As RF001Rbw, ByVal start As Double, ByVal [step] As Double, ByVal points As Integer, ByVal data() As Double) As RF001Status
        Return dllSweep(handle, attenuator, rbw, start, [step], points, data)
    End Function
    ''' <summary>
    ''' The handle must come from a successful Open.
    ''' </summary>
    Public Shared Function GetLimits(ByVal handle As IntPtr, ByRef limits As RF001Limits) As RF001Status
        Return dllGetLimits(handle, limits)
    End Function
    ''' <summary>
    ''' The reported alarm is either None or Unlock.
    ''' </summary>
    Public Shared Function GetAlarm(ByVal handle As IntPtr, ByRef alarm As RF001Alarm) As RF001Status
        Return dllGetAlarm(handle, alarm)
    End Function
    Public Shared Function GetFirmwareVersion(ByVal handle As IntPtr, ByRef major As Byte, ByRef minor As Byte) As RF001Status
        Return dllGetFirmwareVersion(handle, major, minor)
    End Function
    ''' <summary>
    ''' serialNumber is assigned only on success; on failure it keeps whatever value the caller
    ''' passed in.
    ''' </summary>
    Public Shared Function GetSerialNumber(ByVal handle As IntPtr, ByRef serialNumber As String) As RF001Status
        Dim status As RF001Status

        '* allocate the buffer to get the serial number 
        Dim buffer As IntPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(16)

        '* call the RF001 get serial number 
        Try
            status = dllGetSerialNumber(handle, buffer)
            If status = RF001Status.Success Then
                ' Reads ANSI characters from the buffer up to the first null byte.
                serialNumber = System.Runtime.InteropServices.Marshal.PtrToStringAnsi(buffer)
            End If

        Finally
            '* clear the buffer
            System.Runtime.InteropServices.Marshal.FreeHGlobal(buffer)
        End Try

        Return status
    End Function
    ''' <summary>
    ''' Needs no handle, so it can be called before any device is opened.
    ''' </summary>
    Public Shared Function GetLibraryVersion(ByRef major As Byte, ByRef minor As Byte) As RF001Status
        Return dllGetLibraryVersion(major, minor)
    End Function


End Class
