' STAND-IN, not the real driver: replaces the FTDI D2XX driver (a Windows DLL) and the sensor
' interface board behind it, which cannot be had here. It holds the driver entry points that
' ModuleFTD2XX calls and acts as one attached board, computing each reply from the packet it was
' sent and the registers it holds.
Namespace FTD2XX
Public Module Declaration

    Public Const FT_OK As Integer = 0
    Public Const FT_INVALID_HANDLE As Integer = 1
    Public Const FT_DEVICE_NOT_FOUND As Integer = 2

    ''' <summary>The serial number of the one board on the device list.</summary>
    Public Const SerialNumber As String = "CAL0001"
    Private Const OpenHandle As Integer = 1001

    Private IsOpen As Boolean
    Private ReadOnly Received As New List(Of Byte)

    Public Function FT_ListDevices(ByRef Arg1 As Integer, ByRef Arg2 As String, ByVal Flags As Integer) As Integer
        If (Flags And &H40000000) <> 0 Then
            If Arg1 <> 0 Then Return FT_DEVICE_NOT_FOUND
            Arg2 = SerialNumber
        Else
            Arg1 = 1
        End If
        Return FT_OK
    End Function

    Public Function FT_OpenEx(ByVal Serial As String, ByVal Flags As Integer, ByRef Handle As Integer) As Integer
        If Serial <> SerialNumber Then
            Handle = 0
            Return FT_DEVICE_NOT_FOUND
        End If
        IsOpen = True
        Received.Clear()
        Handle = OpenHandle
        Return FT_OK
    End Function

    Private Function Known(ByVal Handle As Integer) As Boolean
        Return IsOpen And Handle = OpenHandle
    End Function

    Public Function FT_GetDeviceInfo(ByVal Handle As Integer, ByRef DeviceType As Integer, ByRef DeviceID As Integer, ByRef Serial As String, ByRef Description As String) As Integer
        If Not Known(Handle) Then Return FT_INVALID_HANDLE
        DeviceType = 5
        DeviceID = &H4036001
        Serial = SerialNumber
        Description = "USB Sensor Interface"
        Return FT_OK
    End Function

    Public Function FT_GetStatus(ByVal Handle As Integer, ByRef RxBytes As Integer, ByRef TxBytes As Integer, ByRef EventStatus As Integer) As Integer
        If Not Known(Handle) Then Return FT_INVALID_HANDLE
        RxBytes = Received.Count
        TxBytes = 0
        EventStatus = 0
        Return FT_OK
    End Function

    ''' <summary>
    ''' This stub ignores both timeouts and checks only the handle. The D2XX driver applies them to
    ''' later reads and writes.
    ''' </summary>
    Public Function FT_SetTimeouts(ByVal Handle As Integer, ByVal ReadTimeout As Integer, ByVal WriteTimeout As Integer) As Integer
        Return If(Known(Handle), FT_OK, FT_INVALID_HANDLE)
    End Function

    Public Function FT_SetUSBParameters(ByVal Handle As Integer, ByVal InSize As Integer, ByVal OutSize As Integer) As Integer
        Return If(Known(Handle), FT_OK, FT_INVALID_HANDLE)
    End Function

    Public Function FT_SetLatencyTimer(ByVal Handle As Integer, ByVal Latency As Byte) As Integer
        Return If(Known(Handle), FT_OK, FT_INVALID_HANDLE)
    End Function

    ''' <summary>
    ''' Only the receive bit has an effect in this stub. The D2XX driver also clears its transmit
    ''' buffer when bit 2 is set.
    ''' </summary>
    Public Function FT_Purge(ByVal Handle As Integer, ByVal Mask As Integer) As Integer
        If Not Known(Handle) Then Return FT_INVALID_HANDLE
        If (Mask And 1) <> 0 Then Received.Clear()
        Return FT_OK
    End Function

    ''' <summary>
    ''' This stub returns at once with whatever bytes are queued. The D2XX FT_Read waits for Count
    ''' bytes until the read timeout ends.
    ''' </summary>
    Public Function FT_Read(ByVal Handle As Integer, ByVal Buffer As Byte(), ByVal Count As Integer, ByRef BytesReturned As Integer) As Integer
        If Not Known(Handle) Then Return FT_INVALID_HANDLE
        BytesReturned = Math.Min(Count, Received.Count)
        Received.CopyTo(0, Buffer, 0, BytesReturned)
        Received.RemoveRange(0, BytesReturned)
        If Received.Count = 0 Then
            Received.AddRange(Board.Later)
            Board.Later = {}
        End If
        Return FT_OK
    End Function

    Public Function FT_Write(ByVal Handle As Integer, ByVal Buffer As Byte(), ByVal Count As Integer, ByRef BytesWritten As Integer) As Integer
        If Not Known(Handle) Then Return FT_INVALID_HANDLE
        Dim Packet(Count - 1) As Byte
        Array.Copy(Buffer, Packet, Count)
        Received.AddRange(Board.Answer(Packet))
        BytesWritten = Count
        Return FT_OK
    End Function

    Public Function FT_Close(ByVal Handle As Integer) As Integer
        If Not Known(Handle) Then Return FT_INVALID_HANDLE
        IsOpen = False
        Received.Clear()
        Return FT_OK
    End Function

End Module
End Namespace
