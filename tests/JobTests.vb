' One short test per job in the job list, each through USB_DLL against the stand-in board, then
' the rules and error paths that the jobs rest on.
Public Class JobTests

    ''' <summary>
    ''' Sets the board type first, then opens the first listed board. The stub driver hands out the
    ''' same handle on every open and never clears the board's registers. So a handle taken from an
    ''' earlier connection still works, and values written earlier in a test are still there.
    ''' </summary>
    Private Function Opened(Optional ByVal BoardType As Byte = 2) As CALMERA.USB_DLL
        FTD2XX.Board.BoardType = BoardType
        Dim Usb As New CALMERA.USB_DLL
        Usb.Open_Device_Connection(Usb.Get_Device_Serial_Number("0"))
        Return Usb
    End Function

    ''' <summary>
    ''' xUnit builds a new instance for each test, so this resets the board type and the reply
    ''' splitting before every test. Register contents are not reset and carry over from test to
    ''' test.
    ''' </summary>
    Public Sub New()
        FTD2XX.Board.BoardType = 2
        FTD2XX.Board.StreamTransfer = 0
        FTD2XX.Board.SplitFeedback = False
    End Sub

    <Fact>
    Public Sub Job1_Connect()
        Dim Usb As New CALMERA.USB_DLL
        ' The stub lists one board, so the count is "1" and index "0" is the only index that finds
        ' a serial.
        Assert.Equal("1", Usb.Get_Device_Count())
        Dim Serial As String = Usb.Get_Device_Serial_Number("0")
        Usb.Open_Device_Connection(Serial)
        Assert.NotEqual("0", Usb.DeviceHandle)
        Assert.Equal("0", Usb.DeviceStatus)
        Assert.Equal("0", Usb.Slave_Activity_Inquiry(Usb.DeviceHandle))
        ' From here on the board puts 255 before its acknowledgement and sends the end byte in a
        ' later transfer. The inquiry must still report 0.
        FTD2XX.Board.SplitFeedback = True
        Assert.Equal("0", Usb.Slave_Activity_Inquiry(Usb.DeviceHandle))
        Usb.Close_Device_Connection(Usb.DeviceHandle)
        Assert.Equal("0", Usb.DeviceStatus)
        ' No listed board has this serial, so the driver gives device-not-found and handle 0. The
        ' assertions expect both to reach the caller.
        Usb.Open_Device_Connection("NOSUCH")
        Assert.Equal("0", Usb.DeviceHandle)
        Assert.Equal("Device Not Found", Usb.ErrorDescription)
    End Sub

    <Fact>
    Public Sub Job2_BoardIdentity()
        Dim Usb = Opened()
        ' The getters below expect the board's type 2, hardware version 3 and firmware version 21.
        Assert.Equal("0", Usb.Version_of_Board(Usb.DeviceHandle))
        Assert.Equal("2", Usb.Get_Type_of_Board(Usb.DeviceHandle))
        Assert.Equal("3", Usb.Get_Hardware_Version(Usb.DeviceHandle))
        Assert.Equal("21", Usb.Get_Firmware_Version(Usb.DeviceHandle))
        ' The board packs year and month into one byte: (6 And 15)*16 + (7 And 15) = 103. The
        ' expected 6 and 7 are its two halves.
        Assert.Equal("6", Usb.Get_Firmware_Year(Usb.DeviceHandle))
        Assert.Equal("7", Usb.Get_Firmware_Month(Usb.DeviceHandle))
    End Sub

    <Fact>
    Public Sub Job3_SensorIdentityReadBack()
        Dim Usb = Opened()
        Dim H = Usb.DeviceHandle
        Assert.Equal("0", Usb.Set_Sensor_Identification_Number(H, 123456))
        Assert.Equal("123456", Usb.Get_Sensor_Identification_Number(H))
        Assert.Equal("0", Usb.Set_Unit_Code(H, 12))
        Assert.Equal("12", Usb.Get_Unit_Code(H))
        Assert.Equal("0", Usb.Set_Decimal_Point(H, 3))
        Assert.Equal("3", Usb.Get_Decimal_Point(H))
        Assert.Equal("0", Usb.Set_Direction(H, 1))
        Assert.Equal("1", Usb.Get_Direction(H))
        ' Reconnects as board type 11 for the active page. H from the first connection still names
        ' the new one.
        Usb = Opened(11)
        Assert.Equal("0", Usb.Set_Active_Page_Number(H, 2))
        Assert.Equal("2", Usb.Get_Active_Page_Number(H))
    End Sub

    <Fact>
    Public Sub Job4_LoadingPointCalibration()
        Dim Usb = Opened()
        Dim H = Usb.DeviceHandle
        ' The board stores the current reading as point 2, with Point = 2*4 = 8. Sign 2 goes in
        ' the high half of register 10 and the top value byte in its low half; the middle and low
        ' bytes go in register 8. Reading the point back must give Reading again.
        Assert.Equal("0", Usb.Set_Loading_Point(H, 2))
        Assert.Equal(CStr(FTD2XX.Board.Reading), Usb.Get_Loading_Point(H, 2))
        ' A negative correction must come back with its sign.
        Assert.Equal("0", Usb.Set_Zero_Correction(H, 5, -1234))
        Assert.Equal("-1234", Usb.Get_Loading_Point(H, 5))
        Assert.Equal("0", Usb.Set_Load_of_Loading_Point(H, 1, 500))
        Assert.Equal("500", Usb.Get_Load_of_Loading_Point(H, 1))
        ' Point 0 and point 15 are expected to read back as the offset load and the fullscale
        ' load.
        Usb.Set_Load_of_Loading_Point(H, 0, 7)
        Usb.Set_Load_of_Loading_Point(H, 15, 900)
        Assert.Equal("7", Usb.Get_Offset_Load(H))
        Assert.Equal("900", Usb.Get_Fullscale_Load(H))
        Assert.Equal("0", Usb.Set_Number_of_Loading_Points(H, 3))
        Assert.Equal("3", Usb.Get_Number_of_Loading_Points(H))
        ' The board halves the reading for offset requests, 10458593 \ 2 = 5229296, and sends it
        ' whole for fullscale requests.
        Assert.Equal(CStr(FTD2XX.Board.Reading \ 2), Usb.Get_Offset_Value(H))
        Assert.Equal(CStr(FTD2XX.Board.Reading), Usb.Get_Fullscale_Value(H))
        Usb = Opened(5)
        ' The expected "12" is the data values 1 and 2 written side by side in decimal, the same
        ' form as "1852" in Job12_RawRegisters.
        Assert.Equal("0", Usb.Set_Calibration_Register(H, 50, 1, 2))
        Assert.Equal("12", Usb.Read_EEPROM_Register(H, 50))
        Usb = Opened(16)
        ' For this setting the board answers twice: an acknowledgement, then a second packet once
        ' the first has been read. The call must still report 0.
        Assert.Equal("0", Usb.Set_Calibration_Mode(H, 1, 3))
    End Sub

    <Fact>
    Public Sub Job5_SensorElectrics()
        Dim Usb = Opened()
        Dim H = Usb.DeviceHandle
        Assert.Equal("0", Usb.Set_Sensitivity(H, 2))
        Assert.Equal("2", Usb.Get_Sensitivity(H))
        Assert.Equal("0", Usb.Set_Bridge_Resistance(H, 1))
        Assert.Equal("1", Usb.Get_Bridge_Resistance(H))
        Assert.Equal("0", Usb.Set_Shunt_Value(H, 2986902))
        Assert.Equal("2986902", Usb.Get_Shunt_Value(H))
        Assert.Equal("0", Usb.Set_Load_Switch(H, 1))
        Usb = Opened(11)
        ' 57 = 3*16 + 2*4 + 1. That puts output type 3 in the upper four bits, sensitivity 2 in
        ' the next two bits, and sets the lowest bit.
        Assert.Equal("0", Usb.Set_Sensor_Configuration(H, 3 * 16 + 2 * 4 + 1))
        Assert.Equal("3", Usb.Get_Output_Type(H))
        Assert.Equal("2", Usb.Get_Sensitivity(H))
        Assert.Equal("0", Usb.Set_CrossTalk(H, 1))
        Assert.Equal("1", Usb.Get_CrossTalk(H))
        Assert.Equal("0", Usb.Set_Voltage_Output(H, 3))
        Assert.Equal("3", Usb.Get_Voltage_Output(H))
        Usb = Opened(16)
        Assert.Equal("0", Usb.Set_Digital_Components(H, 1, 0, 5))
        ' On board 16 the excitation is expected from the low byte of register 152.
        Usb.Write_EEPROM_Register(H, 152, 0, 9)
        Assert.Equal("9", Usb.Get_Excitation(H))
        Usb = Opened(9)
        ' Board 9 keeps bridge resistance and sensitivity per channel. The writes are interleaved,
        ' so a value landing on the wrong channel or setting shows up in the joined string.
        Usb.Set_Bridge_Resistance(H, 3, 2)
        Usb.Set_Sensitivity(H, 2, 2)
        Usb.Set_Sensitivity(H, 1, 1)
        Usb.Set_Bridge_Resistance(H, 2, 1)
        Assert.Equal("3 2 2 1", Usb.Get_Bridge_Resistance(H, 2) & " " & Usb.Get_Sensitivity(H, 2) & " " & Usb.Get_Bridge_Resistance(H, 1) & " " & Usb.Get_Sensitivity(H, 1))
    End Sub

    <Fact>
    Public Sub Job6_ConverterSettings()
        Dim Usb = Opened()
        Dim H = Usb.DeviceHandle
        Assert.Equal("0", Usb.Set_ADC_Configuration(H, 5))
        Assert.Equal("5", Usb.Get_ADC_Sampling_Rate_Setting(H))
        ' 52 = 3*16 + 4 puts PGA 3 in the upper four bits and sampling rate 4 in the lower,
        ' replacing the rate 5 set just before.
        Assert.Equal("0", Usb.Set_ADC_Configuration2(H, 3 * 16 + 4))
        Assert.Equal("3", Usb.Get_ADC_PGA_Setting(H))
        Assert.Equal("4", Usb.Get_ADC_Sampling_Rate_Setting(H))
        Assert.Equal("0", Usb.Set_Average_Setting(H, 20))
        Assert.Equal("20", Usb.Get_Average_Setting(H))
    End Sub

    <Fact>
    Public Sub Job7_CalibrationRecord()
        Dim Usb = Opened()
        Dim H = Usb.DeviceHandle
        Assert.Equal("0", Usb.Set_Calibration_Code(H, 5))
        Assert.Equal("5", Usb.Get_Calibration_Code(H))
        ' Day, month and year are set by three separate calls and joined for one comparison.
        Usb.Set_Calibration_Day(H, 24)
        Usb.Set_Calibration_Month(H, 12)
        Usb.Set_Calibration_Year(H, 26)
        Assert.Equal("24/12/26", Usb.Get_Calibration_Day(H) & "/" & Usb.Get_Calibration_Month(H) & "/" & Usb.Get_Calibration_Year(H))
        Usb = Opened(14)
        Assert.Equal("0", Usb.Set_Type_of_Calibration(H, 1))
        Assert.Equal("1", Usb.Get_Type_of_Calibration(H))
        Assert.Equal("0", Usb.Set_Number_of_Active_Channels(H, 2))
        Assert.Equal("2", Usb.Get_Number_of_Active_Channels(H))
        Usb = Opened(9)
        ' The last argument picks channel 2 on board 9.
        Usb.Set_Type_of_Calibration(H, 1, 2)
        Usb.Set_Number_of_Active_Channels(H, 3, 2)
        Assert.Equal("1 3", Usb.Get_Type_of_Calibration(H, 2) & " " & Usb.Get_Number_of_Active_Channels(H, 2))
    End Sub

    <Fact>
    Public Sub Job8_Readings()
        ' Board 8 is opened because the board's rotation reply reads memory registers 128 to 130
        ' for type 8, and 45 to 47 for every other type.
        Dim Usb = Opened(8)
        Dim H = Usb.DeviceHandle
        Assert.Equal(CStr(FTD2XX.Board.Reading), Usb.Normal_Data_Request(H))
        ' 1000 lies within the counter range (65536 is refused in ArgumentsOutOfRangeAreRefused).
        ' The board echoes the counter and sends the reading twice.
        Assert.Equal("0", Usb.Get_Data_Logging(H, 1000))
        Assert.Equal(1000, Usb.DataLogging_Counter)
        Assert.Equal(FTD2XX.Board.Reading, Usb.DataLogging_Value1)
        ' With memory 128 and 129 at 0, the board's angle bytes are 0, 0, 90, and AngleValue is
        ' expected to be 90.
        Usb.Write_Memory_Register(H, 130, 90)
        Assert.Equal("0", Usb.Get_Rotation_Values(H))
        Assert.Equal(90, Usb.AngleValue)
        ' Reset_Angle is expected to clear those memory registers, so the next rotation read gives
        ' 0.
        Assert.Equal("0", Usb.Reset_Angle(H))
        Usb.Get_Rotation_Values(H)
        Assert.Equal(0, Usb.AngleValue)
        Assert.Equal("0", Usb.Set_Pulses_Per_Rotation(H, 720))
        Assert.Equal("720", Usb.Get_Pulses_Per_Rotation(H))
    End Sub

    <Fact>
    Public Sub Job8_FastDataRequestJudgesTheGivenBoardType()
        Dim Usb = Opened()
        ' The fourth string is the board type the request is judged by. "2" matches the connected
        ' board, and the reading is expected as one comma-separated field.
        Assert.Contains("," & FTD2XX.Board.Reading & ",", Usb.Fast_Data_Request(Usb.DeviceHandle, 0, 0, "2", "5", "4"))
        ' Type "5" is refused with Invalid Type of Board although the connected board is type 2,
        ' so the check uses the given value.
        Assert.Equal("Error", Usb.Fast_Data_Request(Usb.DeviceHandle, 0, 0, "5", "5", "4"))
        Assert.Equal("Invalid Type of Board", Usb.ErrorDescription)
        ' Now the board's first transfer holds only the first 10 bytes of a stream reply. The rest
        ' follows with a whole next reply behind it, and the reading must still be found.
        FTD2XX.Board.StreamTransfer = 10
        Assert.Contains("," & FTD2XX.Board.Reading & ",", Usb.Fast_Data_Request(Usb.DeviceHandle, 0, 0, "2", "5", "4"))
    End Sub

    <Fact>
    Public Sub Job9_NetworkSettings()
        Dim Usb = Opened(13)
        Dim H = Usb.DeviceHandle
        Usb.Set_Destination_MAC_Address(H, 1, 2, 3, 4, 5, 6)
        Usb.Set_Destination_IP_Address(H, 10, 0, 0, 2)
        Usb.Set_Destination_Port_Number(H, 5000)
        Usb.Set_Source_IP_Address(H, 10, 0, 0, 3)
        Assert.Equal("0", Usb.Set_Source_Port_Number(H, 5001))
        ' Each getter fills its address properties, and the final check compares a sample of them.
        Assert.Equal("0", Usb.Get_Destination_MAC_Address(H))
        Usb.Get_Destination_IP_Address(H)
        Usb.Get_Destination_Port_Number(H)
        Usb.Get_Source_IP_Address(H)
        Usb.Get_Source_Port_Number(H)
        Assert.Equal("0", Usb.Get_Source_MAC_Address(H))
        ' Ports are split high byte first: 5000 = 19*256 + 136, and 5001 = 19*256 + 137.
        Assert.Equal({1, 6, 10, 2, 19, 136, 10, 3, 19, 137}, {Usb.DestinationMACAddress1, Usb.DestinationMACAddress6,
            Usb.DestinationIPAddress1, Usb.DestinationIPAddress4, Usb.DestinationPortNumber1, Usb.DestinationPortNumber2,
            Usb.SourceIPAddress1, Usb.SourceIPAddress4, Usb.SourcePortNumber1, Usb.SourcePortNumber2})
    End Sub

    <Fact>
    Public Sub Job10_DisplayAndFrontPanel()
        Dim Usb = Opened()
        Assert.Equal("0", Usb.Get_Display_Page(Usb.DeviceHandle))
        ' The board sends 64 display characters, and the second LCD line is expected to be
        ' characters 16 to 31.
        Assert.Equal(FTD2XX.Board.DisplayText.Substring(16, 16), Usb.LCDLine2)
        Usb = Opened(5)
        ' The board only acknowledges these front-panel keys.
        Assert.Equal("0", Usb.Change_Menu(Usb.DeviceHandle))
        Assert.Equal("0", Usb.Change_Hold_Down(Usb.DeviceHandle))
    End Sub

    <Fact>
    Public Sub Job11_BackupAndReset()
        Dim Usb = Opened()
        Dim H = Usb.DeviceHandle
        Usb.Set_Unit_Code(H, 40)
        ' Backup page 1 takes a copy of the whole EEPROM holding unit code 40. Restoring it after
        ' writing 41 must bring 40 back.
        Assert.Equal("0", Usb.Create_Back_Up(H, 0, 1))
        Usb.Set_Unit_Code(H, 41)
        Assert.Equal("0", Usb.Restore_Back_Up(H, 0, 1))
        Assert.Equal("40", Usb.Get_Unit_Code(H))
        ' The board acknowledges the reset, then queues an announcement with packet number 0. The
        ' inquiry right after must still report 0.
        Assert.Equal("0", Usb.Reset_Board(H))
        Assert.Equal("0", Usb.Slave_Activity_Inquiry(H))
    End Sub

    <Fact>
    Public Sub Job12_RawRegisters()
        Dim Usb = Opened()
        Dim H = Usb.DeviceHandle
        Usb.Write_Memory_Register(H, 9, 77)
        Assert.Equal("77", Usb.Read_Memory_Register(H, 9))
        ' The board's "G" reply puts memory 9 in the top one of three value bytes, so the result
        ' is expected as 77*65536 = 5046272.
        Assert.Equal(CStr(77 * 65536), Usb.Get_Internal_Register(H, 9))
        Usb.Write_EEPROM_Register(H, 1, 18, 52)
        ' The expected "1852" is the high byte 18 and the low byte 52 side by side in decimal, not
        ' 18*256 + 52 = 4660.
        Assert.Equal("1852", Usb.Read_EEPROM_Register(H, 1))
        Usb.Write_TEDS_Register(H, 1, 2, 3)
        Assert.Equal("3", Usb.Read_TEDS_Register(H, 1, 2))
        Usb.Write_Channel_Register(H, 1, 2, 4)
        Assert.Equal("4", Usb.Read_Channel_Register(H, 1, 2))
        ' The page reply carries the low bytes of EEPROM registers 0 to 127, so the 52 written to
        ' register 1 above is expected at PageRegister(1).
        Assert.Equal("0", Usb.Read_Page_Register(H, 0))
        Assert.Equal(52, Usb.PageRegister(1))
    End Sub

    <Fact>
    Public Sub Job13_VirtualModeAnswersWithoutBoard()
        ' No connection is opened. With VirtualMode the handle "0" is accepted and fixed values
        ' come back, even for unit code 300, a value that a connected board refuses.
        Dim Usb As New CALMERA.USB_DLL With {.VirtualMode = True}
        Assert.Equal("2", Usb.Get_Type_of_Board("0"))
        Assert.Equal("10458593", Usb.Normal_Data_Request("0"))
        Assert.Equal("34", Usb.Get_Unit_Code("0"))
        Assert.Equal("0", Usb.Set_Unit_Code("0", 300))
    End Sub

    <Fact>
    Public Sub ArgumentsOutOfRangeAreRefused()
        Dim Usb = Opened()
        Dim H = Usb.DeviceHandle
        ' 256 is the first value outside a byte's range, for unit codes and loading points alike.
        Assert.Equal("Error", Usb.Set_Unit_Code(H, 256))
        Assert.Equal("Invalid Unit Code", Usb.ErrorDescription)
        Assert.Equal("Error", Usb.Set_Loading_Point(H, 256))
        Assert.Equal("Invalid Loading Point", Usb.ErrorDescription)
        ' Point 16 is refused on board type 2, while BoardTypesChooseTheirRegistersAndRefuseOthers
        ' reads point 19 on type 0.
        Assert.Equal("Error", Usb.Get_Loading_Point(H, 16))
        Assert.Equal("Invalid Point", Usb.ErrorDescription)
        Assert.Equal("Error", Usb.Set_Zero_Correction(H, 1, 1, 0, 2))
        Assert.Equal("Invalid Type Of Calibration", Usb.ErrorDescription)
        Assert.Equal("Error", Usb.Get_Data_Logging(H, 65536))
        Assert.Equal("Invalid Counter", Usb.ErrorDescription)
        Assert.Equal("Error", Usb.Create_Back_Up(H, 0, 256))
        Assert.Equal("Invalid Page Number", Usb.ErrorDescription)
    End Sub

    <Fact>
    Public Sub BoardTypesChooseTheirRegistersAndRefuseOthers()
        Dim Usb = Opened()
        Dim H = Usb.DeviceHandle
        ' Voltage output, accepted on board 11 in Job5_SensorElectrics, is refused on board 2.
        Assert.Equal("Error", Usb.Set_Voltage_Output(H, 3))
        Assert.Equal("Invalid Type of Board", Usb.ErrorDescription)
        Usb = Opened(0)
        Assert.Equal("0", Usb.Set_Sensor_Identification_Number(H, 7654321))
        Assert.Equal("7654321", Usb.Get_Sensor_Identification_Number(H))
        Assert.Equal("0", Usb.Set_Zero_Correction(H, 19, 5))
        Assert.Equal("5", Usb.Get_Loading_Point(H, 19))
        Assert.Equal("0", Usb.Get_ADC_PGA_Setting(H))
        Usb = Opened(9)
        ' Board 9 keeps a unit code for each channel, chosen by the last argument.
        Usb.Set_Unit_Code(H, 5, 1)
        Usb.Set_Unit_Code(H, 6, 2)
        Assert.Equal("5", Usb.Get_Unit_Code(H, 1))
        Assert.Equal("6", Usb.Get_Unit_Code(H, 2))
        Usb.Set_Loading_Point(H, 1, 3)
        Assert.Equal(CStr(FTD2XX.Board.Reading), Usb.Get_Loading_Point(H, 1, 3))
        Usb = Opened(5)
        ' Board 5 is refused even when only reading the unit code.
        Assert.Equal("Error", Usb.Get_Unit_Code(H))
        Assert.Equal("Invalid Type of Board", Usb.ErrorDescription)
    End Sub

    <Fact>
    Public Sub ConverterValuesOutsideTheSignedRangeAreNamed()
        Dim Usb = Opened()
        Dim H = Usb.DeviceHandle
        ' Point 6 uses registers 26 and 24 (Point = 6*4 = 24). The sign sits in the high half of
        ' 26 and the top value byte in its low half; the middle and low bytes sit in 24. Here sign
        ' 3 with value 0 is expected to read as positive overflow.
        Usb.Write_EEPROM_Register(H, 26, 3, 0)
        Usb.Write_EEPROM_Register(H, 24, 0, 0)
        Assert.Equal("Positive Overflow", Usb.Get_Loading_Point(H, 6))
        ' Sign 0 with every value byte at 255 reads as negative overflow.
        Usb.Write_EEPROM_Register(H, 26, 0, 255)
        Usb.Write_EEPROM_Register(H, 24, 255, 255)
        Assert.Equal("Negative Overflow", Usb.Get_Loading_Point(H, 6))
        ' Sign 255 marks an unassigned point, while register 24 still holds 255 and 255.
        Usb.Write_EEPROM_Register(H, 26, 255, 255)
        Assert.Equal("Unassigned", Usb.Get_Loading_Point(H, 6))
        ' Sign 0 with value 0 matches none of these cases and gives Error.
        Usb.Write_EEPROM_Register(H, 26, 0, 0)
        Usb.Write_EEPROM_Register(H, 24, 0, 0)
        Assert.Equal("Error", Usb.Get_Loading_Point(H, 6))
    End Sub

    <Fact>
    Public Sub DriverErrorsReachTheCaller()
        Dim Usb = Opened()
        Dim H = Usb.DeviceHandle
        ' After closing, the stub driver answers invalid-handle for the same handle, and the
        ' library is expected to report it by name.
        Usb.Close_Device_Connection(H)
        Assert.Equal("Error", Usb.Get_Unit_Code(H))
        Assert.Equal("Invalid Handle", Usb.ErrorDescription)
    End Sub

End Class
