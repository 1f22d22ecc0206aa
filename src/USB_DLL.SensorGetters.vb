' Reads a sensor's stored settings from a board, with one public Get_ function per setting, each
' returning the value as text or "Error". Each live call first runs Get_Version_of_Board to fill
' TypeofBoardValue and then picks a register address by board type. It reads that address with
' Read_EEPROM_Register, or for type 9 only with Read_Channel_Register and the channel number, and
' treats the read as good only when WriteStatus and ReadStatus are both "Finished". Values are
' taken from the Data2 and Data3 fields after each read, either masked to a packed bit field or
' combined from three bytes into a 24-bit number. When VirtualMode is True every getter returns a
' fixed or Virtual* value without touching the board.
Partial Public Class USB_DLL
    ''' <summary>
    ''' Returns bits 2–3 of the sensitivity byte as a value from 0 to 3. The byte is Data2 of
    ''' address 120 on type 0, and Data3 of address 98 otherwise (read per channel on type 9). For
    ''' example, a byte of 14 gives 14 And 12 = 12 and 12 / 4 = 3, so the result is "3"; the
    ''' division is floating-point, but the mask keeps the result a whole number.
    ''' </summary>
    Public Function Get_Sensitivity(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String
        ' Returns before ErrorDescription is cleared, so after a virtual call ErrorDescription
        ' still holds the previous call's text.
        If VirtualMode = True Then
            Get_Sensitivity = "0"
            Exit Function
        End If
        ErrorDescription = ""
        Get_Sensitivity = ""
        ' Must run first: it sets TypeofBoardValue, which chooses the address below, and its
        ' statuses decide whether any register is read at all.
        Get_Version_of_Board(DeviceHandle)
        If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
            Select Case TypeofBoardValue
                Case 0
                    MemoryLocation1 = 120
                    Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                    ' Data2 is only used once both statuses are "Finished"; on a failed read its
                    ' contents are ignored.
                    If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
                        Get_Sensitivity = CStr((Data2 And 12) / 4)
                    Else
                        Get_Sensitivity = "Error"
                    End If
                Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16
                    MemoryLocation1 = 98
                    Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                    If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
                        Get_Sensitivity = CStr((Data3 And 12) / 4)
                    Else
                        Get_Sensitivity = "Error"
                    End If
                Case 9
                    MemoryLocation1 = 98
                    ' Only type 9 reads per channel; on every other board type ChannelNumber is
                    ' ignored.
                    Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1)
                    If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
                        Get_Sensitivity = CStr((Data3 And 12) / 4)
                    Else
                        Get_Sensitivity = "Error"
                    End If
                Case Else
                    ErrorDescription = "Invalid Type of Board"
                    Get_Sensitivity = "Error"
            End Select
        Else
            ' The board-type query failed; this method sets no ErrorDescription of its own on this
            ' path.
            Get_Sensitivity = "Error"
        End If
    End Function
    ''' <summary>
    ''' Reads the same byte as Get_Sensitivity and returns its low two bits as a value from 0 to 3;
    ''' for a byte of 14, 14 And 3 = 2 gives "2". The two settings share one register, so both come
    ''' from the same address for a given board type.
    ''' </summary>
    Public Function Get_Bridge_Resistance(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String
        If VirtualMode = True Then
            Get_Bridge_Resistance = "0"
            Exit Function
        End If
        ErrorDescription = ""
        Get_Bridge_Resistance = ""
        Get_Version_of_Board(DeviceHandle)
        If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
            Select Case TypeofBoardValue
                Case 0
                    MemoryLocation1 = 120
                    Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                    If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
                        Get_Bridge_Resistance = CStr((Data2 And 3))
                    Else
                        Get_Bridge_Resistance = "Error"
                    End If
                Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16
                    MemoryLocation1 = 98
                    Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                    If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
                        Get_Bridge_Resistance = CStr((Data3 And 3))
                    Else
                        Get_Bridge_Resistance = "Error"
                    End If
                Case 9
                    MemoryLocation1 = 98
                    Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1)
                    If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
                        Get_Bridge_Resistance = CStr((Data3 And 3))
                    Else
                        Get_Bridge_Resistance = "Error"
                    End If
                Case Else
                    ErrorDescription = "Invalid Type of Board"
                    Get_Bridge_Resistance = "Error"
            End Select
        Else
            Get_Bridge_Resistance = "Error"
        End If
    End Function
    ''' <summary>
    ''' Reads one register and splits it into PGA_Setting (bits 4–6, 0 to 7) and
    ''' Sampling_Rate_Setting (bits 0–3, 0 to 15), returning "Finished" or "Error". It relies on the
    ''' caller having already set TypeofBoardValue through Get_Version_of_Board, and it reads
    ''' through the DeviceHandle field, not the caller's argument. For a byte of 90, 90 And 112 = 80
    ''' and 80 / 16 = 5, while 90 And 15 = 10.
    ''' </summary>
    Private Function Get_ADC_Configuration(ByVal MemoryLocation As Byte, Optional ByVal ChannelNumber As Byte = 0) As String
        If VirtualMode = True Then
            PGA_Setting = CStr(VirtualPGASetting)
            Sampling_Rate_Setting = CStr(VirtualSamplingRate)
            Get_ADC_Configuration = "Finished"
            Exit Function
        End If
        Get_ADC_Configuration = ""
        ' Type 9 reads the given channel; every other type reads through Read_EEPROM_Register,
        ' including type 0 at address 122 when the sampling-rate getter calls.
        Select Case TypeofBoardValue
            Case 9
                Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation)
                If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
                    PGA_Setting = CStr((Data3 And 112) / 16)
                    Sampling_Rate_Setting = CStr(Data3 And 15)
                Else
                    Get_ADC_Configuration = "Error"
                    ' Leaves before the final "Finished" assignment, so a failed read returns
                    ' "Error".
                    Exit Function
                End If
            Case Else
                Read_EEPROM_Register(DeviceHandle, MemoryLocation)
                If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
                    PGA_Setting = CStr((Data3 And 112) / 16)
                    Sampling_Rate_Setting = CStr(Data3 And 15)
                Else
                    Get_ADC_Configuration = "Error"
                    Exit Function
                End If
        End Select
        Get_ADC_Configuration = "Finished"
    End Function
    ''' <summary>
    ''' Type 0 reports "0" without reading anything; the other accepted types read address 100 and
    ''' take the PGA part of that byte through Get_ADC_Configuration.
    ''' </summary>
    Public Function Get_ADC_PGA_Setting(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String
        If VirtualMode = True Then
            Get_ADC_PGA_Setting = CStr(VirtualPGASetting)
            Exit Function
        End If
        ErrorDescription = ""
        Get_ADC_PGA_Setting = ""
        Get_Version_of_Board(DeviceHandle)
        If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
            Select Case TypeofBoardValue
                Case 0
                    Get_ADC_PGA_Setting = "0"
                    Exit Function
                Case 1, 2, 3, 4, 6, 7, 8, 9, 11, 12, 13, 14, 16
                    MemoryLocation1 = 100
                Case Else
                    ErrorDescription = "Invalid Type of Board"
                    Get_ADC_PGA_Setting = "Error"
                    Exit Function
            End Select
        Else
            Get_ADC_PGA_Setting = "Error"
            Exit Function
        End If
        ' Get_ADC_Configuration depends on the TypeofBoardValue set by the Get_Version_of_Board
        ' call above, so this call must stay after it.
        If Get_ADC_Configuration(MemoryLocation1, ChannelNumber) = "Finished" Then
            Get_ADC_PGA_Setting = PGA_Setting
        Else
            Get_ADC_PGA_Setting = "Error"
        End If
    End Function
    ''' <summary>
    ''' Unlike the PGA getter, type 0 does read here, at address 122, whose Data3 low four bits give
    ''' the rate; the other accepted types use address 100, the same byte as the PGA setting.
    ''' </summary>
    Public Function Get_ADC_Sampling_Rate_Setting(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String
        If VirtualMode = True Then
            Get_ADC_Sampling_Rate_Setting = CStr(VirtualSamplingRate)
            Exit Function
        End If
        ErrorDescription = ""
        Get_ADC_Sampling_Rate_Setting = ""
        Get_Version_of_Board(DeviceHandle)
        If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
            Select Case TypeofBoardValue
                Case 0
                    MemoryLocation1 = 122
                Case 1, 2, 3, 4, 6, 7, 8, 9, 11, 12, 13, 14, 16
                    MemoryLocation1 = 100
                Case Else
                    ErrorDescription = "Invalid Type of Board"
                    Get_ADC_Sampling_Rate_Setting = "Error"
                    Exit Function
            End Select
        Else
            Get_ADC_Sampling_Rate_Setting = "Error"
            Exit Function
        End If
        If Get_ADC_Configuration(MemoryLocation1, ChannelNumber) = "Finished" Then
            Get_ADC_Sampling_Rate_Setting = Sampling_Rate_Setting
        Else
            Get_ADC_Sampling_Rate_Setting = "Error"
        End If
    End Function
    ''' <summary>
    ''' Builds a 24-bit number from three bytes as High * 65536 + Middle * 256 + Low, giving a range
    ''' of 0 to 16,777,215. Type 0 takes High and Middle from Data2 and Data3 of address 124, and
    ''' Low from Data2 of 122. Types 1–16 other than 9 take High from Data3 of 104, and Middle and
    ''' Low from Data2 and Data3 of 102. Type 9 reads addresses 104, 103 and 102 of the channel and
    ''' takes Data3 each time.
    ''' </summary>
    Public Function Get_Sensor_Identification_Number(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String
        If VirtualMode = True Then
            Get_Sensor_Identification_Number = CStr(VirtualSerialNumber)
            Exit Function
        End If
        ErrorDescription = ""
        Get_Sensor_Identification_Number = ""
        Get_Version_of_Board(DeviceHandle)
        If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
            Select Case TypeofBoardValue
                Case 0
                    MemoryLocation1 = 124
                    MemoryLocation2 = 122
                    Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                    If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
                        HighByte = Data2
                        MiddleByte = Data3
                    Else
                        Get_Sensor_Identification_Number = "Error"
                        ' Any failed read ends the method at once, so partly filled HighByte,
                        ' MiddleByte and LowByte are never combined.
                        Exit Function
                    End If
                    ' On type 0 address 122 also holds the sampling-rate bits in Data3; only Data2
                    ' is used here.
                    Read_EEPROM_Register(DeviceHandle, MemoryLocation2)
                    If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
                        LowByte = Data2
                    Else
                        Get_Sensor_Identification_Number = "Error"
                        Exit Function
                    End If
                Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16
                    MemoryLocation1 = 104
                    MemoryLocation2 = 102
                    Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                    If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
                        HighByte = Data3
                    Else
                        Get_Sensor_Identification_Number = "Error"
                        Exit Function
                    End If
                    Read_EEPROM_Register(DeviceHandle, MemoryLocation2)
                    If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
                        MiddleByte = Data2
                        LowByte = Data3
                    Else
                        Get_Sensor_Identification_Number = "Error"
                        Exit Function
                    End If
                Case 9
                    MemoryLocation1 = 104
                    MemoryLocation2 = 102
                    Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1)
                    If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
                        HighByte = Data3
                    Else
                        Get_Sensor_Identification_Number = "Error"
                        Exit Function
                    End If
                    ' A channel read yields one used byte per address, so the middle byte needs
                    ' its own read at 103, between the high byte at 104 and the low byte at 102.
                    Read_Channel_Register(DeviceHandle, ChannelNumber, CByte(MemoryLocation2 + 1))
                    If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
                        MiddleByte = Data3
                    Else
                        Get_Sensor_Identification_Number = "Error"
                        Exit Function
                    End If
                    Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation2)
                    If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
                        LowByte = Data3
                    Else
                        Get_Sensor_Identification_Number = "Error"
                        Exit Function
                    End If
                Case Else
                    ErrorDescription = "Invalid Type of Board"
                    Get_Sensor_Identification_Number = "Error"
                    Exit Function
            End Select
        Else
            Get_Sensor_Identification_Number = "Error"
            Exit Function
        End If
        ' Each product is an Integer, because the Byte widens against the Integer constant, so 255
        ' * 65536 cannot overflow; for example, bytes 1, 2 and 3 give 65536 + 512 + 3 = "66051".
        Get_Sensor_Identification_Number = CStr(CDbl(HighByte * 65536) + CDbl(MiddleByte * 256) + CDbl(LowByte * 1))
    End Function
    ''' <summary>
    ''' Returns one whole byte, 0 to 255, without masking: Data3 of address 126 on type 0, and Data3
    ''' of address 106 otherwise.
    ''' </summary>
    Public Function Get_Unit_Code(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String
        If VirtualMode = True Then
            Get_Unit_Code = CStr(VirtualUnitCode)
            Exit Function
        End If
        ErrorDescription = ""
        Get_Unit_Code = ""
        Get_Version_of_Board(DeviceHandle)
        If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
            Select Case TypeofBoardValue
                Case 0
                    MemoryLocation1 = 126
                    Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                    If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
                        ' Address 126 is shared on type 0, with the direction in Data2 of the same
                        ' read.
                        Get_Unit_Code = CStr(Data3)
                    Else
                        Get_Unit_Code = "Error"
                    End If
                Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16
                    MemoryLocation1 = 106
                    Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                    If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
                        Get_Unit_Code = CStr(Data3)
                    Else
                        Get_Unit_Code = "Error"
                    End If
                Case 9
                    MemoryLocation1 = 106
                    Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1)
                    If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
                        Get_Unit_Code = CStr(Data3)
                    Else
                        Get_Unit_Code = "Error"
                    End If
                Case Else
                    ErrorDescription = "Invalid Type of Board"
                    Get_Unit_Code = "Error"
            End Select
        Else
            Get_Unit_Code = "Error"
        End If
    End Function
    ''' <summary>
    ''' Type 0 keeps the direction in Data2 of address 126, the same register whose Data3 holds the
    ''' unit code; other types use Data3 of address 108, returned unmasked.
    ''' </summary>
    Public Function Get_Direction(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String
        If VirtualMode = True Then
            Get_Direction = CStr(VirtualDirection)
            Exit Function
        End If
        ErrorDescription = ""
        Get_Direction = ""
        Get_Version_of_Board(DeviceHandle)
        If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
            Select Case TypeofBoardValue
                Case 0
                    MemoryLocation1 = 126
                    Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                    If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
                        Get_Direction = CStr(Data2)
                    Else
                        Get_Direction = "Error"
                    End If
                Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16
                    MemoryLocation1 = 108
                    Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                    If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
                        Get_Direction = CStr(Data3)
                    Else
                        Get_Direction = "Error"
                    End If
                Case 9
                    MemoryLocation1 = 108
                    Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1)
                    If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
                        Get_Direction = CStr(Data3)
                    Else
                        Get_Direction = "Error"
                    End If
                Case Else
                    ErrorDescription = "Invalid Type of Board"
                    Get_Direction = "Error"
            End Select
        Else
            Get_Direction = "Error"
        End If

    End Function
    ''' <summary>
    ''' Uses the same three-byte layout and arithmetic as the identification number, at addresses
    ''' 112 and 110 (plus 111 per channel on type 9). Type 0 returns "0" without reading any
    ''' register.
    ''' </summary>
    Public Function Get_Shunt_Value(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String
        If VirtualMode = True Then
            Get_Shunt_Value = CStr(VirtualShuntValue)
            Exit Function
        End If
        ErrorDescription = ""
        Get_Shunt_Value = ""
        Get_Version_of_Board(DeviceHandle)
        If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
            Select Case TypeofBoardValue
                Case 0
                    Get_Shunt_Value = "0"
                    Exit Function
                Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16
                    MemoryLocation1 = 112
                    MemoryLocation2 = 110
                    Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                    If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
                        HighByte = Data3
                    Else
                        Get_Shunt_Value = "Error"
                        Exit Function
                    End If
                    Read_EEPROM_Register(DeviceHandle, MemoryLocation2)
                    If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
                        MiddleByte = Data2
                        LowByte = Data3
                    Else
                        Get_Shunt_Value = "Error"
                        Exit Function
                    End If
                Case 9
                    MemoryLocation1 = 112
                    MemoryLocation2 = 110
                    Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1)
                    If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
                        HighByte = Data3
                    Else
                        Get_Shunt_Value = "Error"
                        Exit Function
                    End If
                    ' The middle byte for a channel comes from its own address, 111, as with the
                    ' identification number.
                    Read_Channel_Register(DeviceHandle, ChannelNumber, CByte(MemoryLocation2 + 1))
                    If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
                        MiddleByte = Data3
                    Else
                        Get_Shunt_Value = "Error"
                        Exit Function
                    End If
                    Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation2)
                    If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
                        LowByte = Data3
                    Else
                        Get_Shunt_Value = "Error"
                        Exit Function
                    End If
                Case Else
                    ErrorDescription = "Invalid Type of Board"
                    Get_Shunt_Value = "Error"
                    Exit Function
            End Select
        Else
            Get_Shunt_Value = "Error"
            Exit Function
        End If
        ' For example, High 0, Middle 39 and Low 16 give 39 * 256 + 16 = "10000".
        Get_Shunt_Value = CStr(CDbl(HighByte * 65536) + CDbl(MiddleByte * 256) + CDbl(LowByte * 1))
    End Function
    ''' <summary>
    ''' Type 0 returns "0" without reading; other types return the raw byte at address 114,
    ''' unmasked.
    ''' </summary>
    Public Function Get_Decimal_Point(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String
        If VirtualMode = True Then
            Get_Decimal_Point = CStr(VirtualDecimalPoint)
            Exit Function
        End If
        ErrorDescription = ""
        Get_Decimal_Point = ""
        Get_Version_of_Board(DeviceHandle)
        If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
            Select Case TypeofBoardValue
                Case 0
                    Get_Decimal_Point = "0"
                    Exit Function
                Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16
                    MemoryLocation1 = 114
                    Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                    If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
                        Get_Decimal_Point = CStr(Data3)
                    Else
                        Get_Decimal_Point = "Error"
                    End If
                Case 9
                    MemoryLocation1 = 114
                    Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1)
                    If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
                        Get_Decimal_Point = CStr(Data3)
                    Else
                        Get_Decimal_Point = "Error"
                    End If
                Case Else
                    ErrorDescription = "Invalid Type of Board"
                    Get_Decimal_Point = "Error"
            End Select
        Else
            Get_Decimal_Point = "Error"
        End If
    End Function
    ''' <summary>
    ''' Returns the raw byte at address 116, 0 to 255, or "0" on type 0 without a read.
    ''' </summary>
    Public Function Get_Calibration_Code(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String
        If VirtualMode = True Then
            Get_Calibration_Code = CStr(VirtualCalibrationCode)
            Exit Function
        End If
        ErrorDescription = ""
        Get_Calibration_Code = ""
        Get_Version_of_Board(DeviceHandle)
        If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
            Select Case TypeofBoardValue
                Case 0
                    Get_Calibration_Code = "0"
                    Exit Function
                Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16
                    MemoryLocation1 = 116
                    Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                    If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
                        Get_Calibration_Code = CStr(Data3)
                    Else
                        Get_Calibration_Code = "Error"
                    End If
                Case 9
                    MemoryLocation1 = 116
                    Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1)
                    If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
                        Get_Calibration_Code = CStr(Data3)
                    Else
                        Get_Calibration_Code = "Error"
                    End If
                Case Else
                    ErrorDescription = "Invalid Type of Board"
                    Get_Calibration_Code = "Error"
            End Select
        Else
            Get_Calibration_Code = "Error"
        End If
    End Function
    ''' <summary>
    ''' Returns the raw byte at address 118, or "0" on type 0 without a read; the byte is returned
    ''' as it is, 0 to 255, with no range check.
    ''' </summary>
    Public Function Get_Calibration_Day(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String
        If VirtualMode = True Then
            Get_Calibration_Day = CStr(VirtualCalibrationDay)
            Exit Function
        End If
        ErrorDescription = ""
        Get_Calibration_Day = ""
        Get_Version_of_Board(DeviceHandle)
        If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
            Select Case TypeofBoardValue
                Case 0
                    Get_Calibration_Day = "0"
                    Exit Function
                Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16
                    MemoryLocation1 = 118
                    Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                    If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
                        Get_Calibration_Day = CStr(Data3)
                    Else
                        Get_Calibration_Day = "Error"
                    End If
                Case 9
                    MemoryLocation1 = 118
                    Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1)
                    If (WriteStatus = "Finished") And (ReadStatus = "Finished") Then
                        Get_Calibration_Day = CStr(Data3)
                    Else
                        Get_Calibration_Day = "Error"
                    End If
                Case Else
                    ErrorDescription = "Invalid Type of Board"
                    Get_Calibration_Day = "Error"
            End Select
        Else
            Get_Calibration_Day = "Error"
        End If
    End Function
End Class
