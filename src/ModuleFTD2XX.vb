' The driver layer of the library: shared D2XX state (handle, status, byte buffers, queue count,
' device list) and one helper per driver step. Each helper makes one call into FTD2XX.Declaration
' and leaves its status code in FT_Status, which the callers check against FT_OK (0).
Module ModuleFTD2XX

    Public Const FT_OK As Integer = 0

    ''' <summary>
    ''' Open_USB_Device_By_Serial_Number sets this handle and every other helper passes it on, so
    ''' the helpers act on the device opened last.
    ''' </summary>
    Public FT_Handle As Integer
    Public FT_Status As Integer
    ''' <summary>
    ''' Callers fill FT_Out_Buffer before Write_Data_Bytes and read FT_In_Buffer after
    ''' Read_Data_Bytes. Both buffers hold 4096 bytes, so Count must not go above that.
    ''' </summary>
    Public FT_In_Buffer(4095) As Byte
    Public FT_Out_Buffer(4095) As Byte
    ''' <summary>
    ''' Get_USB_Device_Status fills these with the bytes waiting in the receive and transmit queues.
    ''' </summary>
    Public FT_RxQ_Bytes As Integer
    Public FT_TxQ_Bytes As Integer
    Public FT_Event_Status As Integer
    Public FT_Device_Count As Integer
    Public FT_Serial_Number As String
    Public FT_Device_Type As Integer
    Public FT_Device_ID As Integer
    Public FT_Description As String

    Private Const FT_OPEN_BY_SERIAL_NUMBER As Integer = 1
    Private Const FT_LIST_NUMBER_ONLY As Integer = &H80000000
    Private Const FT_LIST_BY_INDEX As Integer = &H40000000
    Private Const FT_PURGE_RX As Integer = 1
    Private Const FT_PURGE_TX As Integer = 2

    Public Sub Open_USB_Device_By_Serial_Number(ByVal SerialNumber As String)
        FT_Status = FTD2XX.Declaration.FT_OpenEx(SerialNumber, FT_OPEN_BY_SERIAL_NUMBER, FT_Handle)
    End Sub

    Public Sub Get_USB_Device_Info()
        Dim Serial As String = "", Description As String = ""
        ' This overwrites FT_Serial_Number with the open device's serial, replacing any value that
        ' GetFTDeviceSerialNumber left there.
        FT_Status = FTD2XX.Declaration.FT_GetDeviceInfo(FT_Handle, FT_Device_Type, FT_Device_ID, Serial, Description)
        FT_Serial_Number = Serial
        FT_Description = Description
    End Sub

    Public Sub Get_USB_Device_Status()
        FT_Status = FTD2XX.Declaration.FT_GetStatus(FT_Handle, FT_RxQ_Bytes, FT_TxQ_Bytes, FT_Event_Status)
    End Sub

    Public Sub Set_USB_Device_Timeouts(ByVal ReadTimeout As Integer, ByVal WriteTimeout As Integer)
        FT_Status = FTD2XX.Declaration.FT_SetTimeouts(FT_Handle, ReadTimeout, WriteTimeout)
    End Sub

    Public Sub Set_USB_Device_Parameters(ByVal InTransferSize As Integer, ByVal OutTransferSize As Integer)
        FT_Status = FTD2XX.Declaration.FT_SetUSBParameters(FT_Handle, InTransferSize, OutTransferSize)
    End Sub

    Public Sub Set_USB_Device_Latency_Timer(ByVal Latency As Integer)
        ' CByte raises an OverflowException for a latency outside 0 to 255, and it does so before
        ' the driver is called.
        FT_Status = FTD2XX.Declaration.FT_SetLatencyTimer(FT_Handle, CByte(Latency))
    End Sub

    Public Sub Purge_USB_Device_In()
        ' Received bytes that no one has read are dropped, so the next read starts with the next
        ' reply.
        FT_Status = FTD2XX.Declaration.FT_Purge(FT_Handle, FT_PURGE_RX)
    End Sub

    Public Sub Purge_USB_Device_Out()
        FT_Status = FTD2XX.Declaration.FT_Purge(FT_Handle, FT_PURGE_TX)
    End Sub

    ''' <summary>
    ''' Reads into FT_In_Buffer. FT_RxQ_Bytes keeps the count polled before the read, which is what
    ''' the readers compare and print afterwards.
    ''' </summary>
    Public Sub Read_Data_Bytes(ByVal Count As Integer)
        Dim BytesReturned As Integer
        FT_Status = FTD2XX.Declaration.FT_Read(FT_Handle, FT_In_Buffer, Count, BytesReturned)
    End Sub

    Public Sub Write_Data_Bytes(ByVal Count As Integer)
        Dim BytesWritten As Integer
        ' The count actually written is not kept; only FT_Status tells the caller how the write
        ' went.
        FT_Status = FTD2XX.Declaration.FT_Write(FT_Handle, FT_Out_Buffer, Count, BytesWritten)
    End Sub

    Public Sub Close_USB_Device()
        FT_Status = FTD2XX.Declaration.FT_Close(FT_Handle)
    End Sub

    Public Sub GetFTDeviceCount()
        ' With the number-only flag the driver writes the device count into the first argument, so
        ' no string is needed.
        FT_Status = FTD2XX.Declaration.FT_ListDevices(FT_Device_Count, Nothing, FT_LIST_NUMBER_ONLY)
    End Sub

    Public Sub GetFTDeviceSerialNumber(ByVal Index As Integer)
        Dim Serial As String = ""
        ' The index goes in the first argument. Combining the by-index flag with the serial-number
        ' flag makes the driver return that device's serial in the second argument.
        FT_Status = FTD2XX.Declaration.FT_ListDevices(Index, Serial, FT_LIST_BY_INDEX Or FT_OPEN_BY_SERIAL_NUMBER)
        FT_Serial_Number = Serial
    End Sub

End Module
