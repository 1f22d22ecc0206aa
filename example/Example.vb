' The example: opens the first board, reads and sets a few values, and closes it.
Module Example

    ''' <summary>
    ''' The serial number that the device list reports is the one the open call needs. The example
    ''' passes the index as text, and "0" asks for the first listed board.
    ''' </summary>
    Sub Main()
        Dim Usb As New CALMERA.USB_DLL
        Console.WriteLine("Devices: " & Usb.Get_Device_Count())
        Dim Serial As String = Usb.Get_Device_Serial_Number("0")
        Console.WriteLine("Serial number: " & Serial)
        ' Opening keeps the handle in DeviceHandle, and every later call takes that handle.
        Usb.Open_Device_Connection(Serial)
        Dim Handle As String = Usb.DeviceHandle
        Console.WriteLine("DeviceHandle: " & Handle)
        Console.WriteLine("Type of board: " & Usb.Get_Type_of_Board(Handle))
        Console.WriteLine("Firmware version: " & Usb.Get_Firmware_Version(Handle))
        Usb.Set_Unit_Code(Handle, 34)
        Console.WriteLine("Unit code: " & Usb.Get_Unit_Code(Handle))
        Usb.Set_Calibration_Day(Handle, 24)
        Console.WriteLine("Calibration day: " & Usb.Get_Calibration_Day(Handle))
        Console.WriteLine("Reading: " & Usb.Normal_Data_Request(Handle))
        ' The call's own result is ignored here; it fills LCDLine1 to LCDLine4, which the next
        ' line prints.
        Usb.Get_Display_Page(Handle)
        Console.WriteLine(Usb.LCDLine1 & vbLf & Usb.LCDLine2 & vbLf & Usb.LCDLine3 & vbLf & Usb.LCDLine4)
        ' Concatenation runs left to right, so ErrorDescription is read after the refused write of
        ' 300 has set it.
        Console.WriteLine("Unit code 300: " & Usb.Set_Unit_Code(Handle, 300) & " (" & Usb.ErrorDescription & ")")
        Usb.Close_Device_Connection(Handle)
        Console.WriteLine("Closed: " & Usb.DeviceStatus)
    End Sub

End Module
