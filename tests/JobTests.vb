' One short test per job in the job list, each through USB_DLL against the stand-in board.
Public Class JobTests

    Private Function Opened() As CALMERA.USB_DLL
        Dim Usb As New CALMERA.USB_DLL
        Usb.Open_Device_Connection(Usb.Get_Device_Serial_Number("0"))
        Return Usb
    End Function

    <Fact>
    Public Sub Job1_Connect()
        Dim Usb As New CALMERA.USB_DLL
        Assert.Equal("1", Usb.Get_Device_Count())
        Dim Serial As String = Usb.Get_Device_Serial_Number("0")
        Usb.Open_Device_Connection(Serial)
        Assert.NotEqual("0", Usb.DeviceHandle)
        Assert.Equal("0", Usb.DeviceStatus)
        Assert.Equal("0", Usb.Slave_Activity_Inquiry(Usb.DeviceHandle))
        Usb.Close_Device_Connection(Usb.DeviceHandle)
        Assert.Equal("0", Usb.DeviceStatus)
        Usb.Open_Device_Connection("NOSUCH")
        Assert.Equal("0", Usb.DeviceHandle)
        Assert.Equal("Device Not Found", Usb.ErrorDescription)
    End Sub

    <Fact>
    Public Sub Job3_UnitCodeReadBack()
        Dim Usb = Opened()
        Assert.Equal("0", Usb.Set_Unit_Code(Usb.DeviceHandle, 12))
        Assert.Equal("12", Usb.Get_Unit_Code(Usb.DeviceHandle))
        Assert.Equal("Error", Usb.Set_Unit_Code(Usb.DeviceHandle, 256))
        Assert.Equal("Invalid Unit Code", Usb.ErrorDescription)
    End Sub

    <Fact>
    Public Sub Job8_FastDataRequestJudgesTheGivenBoardType()
        Dim Usb = Opened()
        Assert.NotEqual("Error", Usb.Fast_Data_Request(Usb.DeviceHandle, 0, 0, "2", "5", "4"))
        Assert.Equal("Error", Usb.Fast_Data_Request(Usb.DeviceHandle, 0, 0, "5", "5", "4"))
        Assert.Equal("Invalid Type of Board", Usb.ErrorDescription)
    End Sub

End Class
