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

End Class
