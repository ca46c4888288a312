' Stand-in for the CP2110 HID-to-UART library and one attached CP2110, neither of which this
' machine has. It holds only the functions that Form1 calls, each returning a status, 0 for
' success. The one device answers to VID &H10C4 and PID &H8835 and its UART is looped back:
' the bytes written are the bytes read.

Public Module SLAB_CP2110

    Const SUCCESS As Integer = 0
    Const DEVICE_NOT_FOUND As Integer = 1
    Const INVALID_HANDLE As Integer = 2

    Const DEVICE_VID As UShort = &H10C4
    Const DEVICE_PID As UShort = &H8835
    Const SERIAL_STRING As String = "0001"

    ReadOnly OPEN_HANDLE As New IntPtr(1)

    Dim is_open As Boolean
    ReadOnly uart As New Queue(Of Byte)                 'bytes written and not yet read

    Private Function Attached(ByVal deviceNum As Integer, ByVal vid As UShort, ByVal pid As UShort) As Boolean
        Return deviceNum = 0 And vid = DEVICE_VID And pid = DEVICE_PID
    End Function

    Private Function IsOpenHandle(ByVal device As IntPtr) As Boolean
        Return is_open And device = OPEN_HANDLE
    End Function

    Public Function HidUart_GetNumDevices(ByRef numDevices As Integer, ByVal vid As UShort, ByVal pid As UShort) As Integer
        numDevices = If(Attached(0, vid, pid), 1, 0)
        Return SUCCESS
    End Function

    Public Function HidUart_GetString(ByVal deviceNum As Integer, ByVal vid As UShort, ByVal pid As UShort, ByVal deviceString As System.Text.StringBuilder, ByVal options As Integer) As Integer
        If Not Attached(deviceNum, vid, pid) Then Return DEVICE_NOT_FOUND
        deviceString.Append(SERIAL_STRING)
        Return SUCCESS
    End Function

    Public Function HidUart_Open(ByRef device As IntPtr, ByVal deviceNum As Integer, ByVal vid As UShort, ByVal pid As UShort) As Integer
        If Not Attached(deviceNum, vid, pid) Then Return DEVICE_NOT_FOUND
        is_open = True
        device = OPEN_HANDLE
        Return SUCCESS
    End Function

    Public Function HidUart_SetUartConfig(ByVal device As IntPtr, ByVal baudRate As UInteger, ByVal dataBits As Byte, ByVal parity As Byte, ByVal stopBits As Byte, ByVal flowControl As Byte) As Integer
        Return If(IsOpenHandle(device), SUCCESS, INVALID_HANDLE)
    End Function

    Public Function HidUart_SetTimeouts(ByVal device As IntPtr, ByVal readTimeout As UInteger, ByVal writeTimeout As UInteger) As Integer
        Return If(IsOpenHandle(device), SUCCESS, INVALID_HANDLE)
    End Function

    Public Function HidUart_Write(ByVal device As IntPtr, ByVal buffer() As Byte, ByVal numBytesToWrite As Integer, ByRef numBytesWritten As Integer) As Integer
        If Not IsOpenHandle(device) Then Return INVALID_HANDLE
        For index = 0 To numBytesToWrite - 1
            uart.Enqueue(buffer(index))
        Next
        numBytesWritten = numBytesToWrite
        Return SUCCESS
    End Function

    ''' <summary>Reads what is waiting, at most numBytesToRead bytes; nothing waiting reads 0 bytes.</summary>
    Public Function HidUart_Read(ByVal device As IntPtr, ByVal buffer() As Byte, ByVal numBytesToRead As Integer, ByRef numBytesRead As Integer) As Integer
        numBytesRead = 0
        If Not IsOpenHandle(device) Then Return INVALID_HANDLE
        Do While numBytesRead < numBytesToRead And uart.Count > 0
            buffer(numBytesRead) = uart.Dequeue()
            numBytesRead += 1
        Loop
        Return SUCCESS
    End Function

    Public Function HidUart_Close(ByVal device As IntPtr) As Integer
        If Not IsOpenHandle(device) Then Return INVALID_HANDLE
        is_open = False
        Return SUCCESS
    End Function
End Module
