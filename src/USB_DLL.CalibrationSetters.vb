' Writes calibration settings into a sensor board's memory. Each setter returns "0" on success or
' "Error" on failure, and gives a reason in ErrorDescription when an input check or the board type
' fails. Every setter follows the same path: return "0" at once in VirtualMode, clear
' ErrorDescription, range-check the value, call Get_Version_of_Board and require WriteStatus and
' ReadStatus to be "Finished", then choose addresses by TypeofBoardValue. Board type 9 is written
' one byte at a time through Write_Channel_Register with a channel number, while the other
' accepted types take two bytes per Write_EEPROM_Register call. The byte fields and cached setting
' strings are shared scratch state, so overlapping calls on one instance would overwrite each
' other's values.
Partial Public Class USB_DLL

    'Setters
    Public Function Set_Zero_Correction(ByVal DeviceHandle As String, ByVal Point As Integer, ByVal ZeroCorrectionValue As Integer, Optional ByVal ChannelNumber As Byte = 0, Optional ByVal TypeOfCalibration As Integer = 0) As String

        ' Stores one calibration point's zero correction as a sign byte plus three data bytes. The
        ' virtual-mode shortcut comes first, so nothing is validated or written in that mode.
        If (VirtualMode = True) Then
            ' The Integer 0 is converted to the String "0" by the declared return type, which is
            ' the success value callers see.
            Return (0)
        End If

        ErrorDescription = ""
        Set_Zero_Correction = ""

        ' The calibration type is range-checked for every board, but only board 9 with
        ' ChannelNumber above 2 uses it to choose an address. This parameter hides the field of
        ' the same name.
        If TypeOfCalibration >= 0 And TypeOfCalibration <= 1 Then
        Else
            ErrorDescription = "Invalid Type Of Calibration"
            Return ("Error")
        End If

        ' The board type must be known before any address is chosen; a failed status here ends the
        ' call.
        Call Get_Version_of_Board(DeviceHandle)
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
        Else
            Return ("Error")
        End If

        Select Case TypeofBoardValue
            Case 0
                ' Board type 0 allows points 0 to 19, four bytes apart. For point 3 this gives
                ' MemoryLocation1 = 2 + 12 = 14 and MemoryLocation2 = 12.
                If Point < 0 Or Point > 19 Then
                    ErrorDescription = "Invalid Point"
                    Return ("Error")
                End If
                MemoryLocation1 = 2 + (Point * 4)
                MemoryLocation2 = 0 + (Point * 4)
            Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16
                ' These types allow points 0 to 15 with the same four-byte spacing, so the highest
                ' point uses addresses 62 and 60.
                If Point < 0 Or Point > 15 Then
                    ErrorDescription = "Invalid Point"
                    Return ("Error")
                End If
                MemoryLocation1 = 2 + (Point * 4)
                MemoryLocation2 = 0 + (Point * 4)
            Case 9
                If Point < 0 Or Point > 15 Then
                    ErrorDescription = "Invalid Point"
                    Return ("Error")
                End If
                ' On board 9, channels 0 to 2 always use the base table. Higher channels use it
                ' only for calibration type 0 and switch to a second table at 64 for type 1; for
                ' example, point 2 with type 1 gives 74 and 72. The earlier range check guarantees
                ' one of these branches is taken.
                If ChannelNumber <= 2 Then
                    MemoryLocation1 = 2 + (Point * 4)
                    MemoryLocation2 = 0 + (Point * 4)
                    Exit Select
                Else
                    If TypeOfCalibration = 0 Then
                        MemoryLocation1 = 2 + (Point * 4)
                        MemoryLocation2 = 0 + (Point * 4)
                        Exit Select
                    End If
                    If TypeOfCalibration = 1 Then
                        MemoryLocation1 = 66 + (Point * 4)
                        MemoryLocation2 = 64 + (Point * 4)
                        Exit Select
                    End If
                End If
            Case Else
                ErrorDescription = "Invalid Type of Board"
                Return ("Error")
        End Select

        ' Negative values are turned into 24-bit two's complement by adding 2^24 and are flagged
        ' with SignByte 1. For -5 this gives 16777211 = &HFFFFFB, so High 255, Middle 255, Low
        ' 251.
        If ZeroCorrectionValue < 0 Then
            ZeroCorrectionValue = ZeroCorrectionValue + 16777216
            SignByte = 1
            ' The / operator yields a Double, but each masked value is an exact multiple of its
            ' divisor, so the conversion back to Byte involves no rounding.
            HighByte = (ZeroCorrectionValue And &HFF0000) / 65536
            MiddleByte = (ZeroCorrectionValue And &HFF00) / &H100
            LowByte = (ZeroCorrectionValue And &HFF) / &H1
        ElseIf ZeroCorrectionValue >= 0 Then
            ' A value of 70000 (&H011170) splits into High 1, Middle 17 and Low 112 with SignByte
            ' 2; the masks keep only the low 24 bits.
            SignByte = 2
            HighByte = (ZeroCorrectionValue And &HFF0000) / 65536
            MiddleByte = (ZeroCorrectionValue And &HFF00) / &H100
            LowByte = (ZeroCorrectionValue And &HFF) / &H1
        End If

        ' Board 9 gets four single-byte channel writes at the two addresses and the addresses one
        ' above them. Every other type that passed the first Select gets two paired writes: sign
        ' with high byte at MemoryLocation1, then middle with low byte at MemoryLocation2.
        Select Case TypeofBoardValue
            Case 9
                Call Write_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1 + 1, SignByte)
                Call Write_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1, HighByte)
                Call Write_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation2 + 1, MiddleByte)
                Call Write_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation2, LowByte)
            Case Else
                Call Write_EEPROM_Register(DeviceHandle, MemoryLocation1, SignByte, HighByte)
                Call Write_EEPROM_Register(DeviceHandle, MemoryLocation2, MiddleByte, LowByte)
        End Select

        ' Only the status values left after the last write are examined; nothing is checked
        ' between the individual writes.
        If WriteStatus <> "Finished" Then
            Return ("Error")
        ElseIf ReadStatus <> "Finished" Then
            Return ("Error")
        Else
            Return (0)
        End If

    End Function
    '===================================================================================================================
    Public Function Set_Shunt_Value(ByVal DeviceHandle As String, ByVal ShuntValue As Integer, Optional ByVal ChannelNumber As Byte = 0) As String

        If (VirtualMode = True) Then
            Return (0)
        End If

        ErrorDescription = ""
        Set_Shunt_Value = ""

        ' The shunt value must fit in 24 bits (0 to 16777215). It is split before the board is
        ' queried, and it uses integer division (\), so no floating-point step occurs.
        If ShuntValue >= 0 And ShuntValue <= 16777215 Then
        Else
            ErrorDescription = "Invalid Shunt Value"
            Return ("Error")
        End If

        ' For 1000000 (&H0F4240) this gives High 15, Middle 66 and Low 64.
        HighByte = (ShuntValue And &HFF0000) \ 65536 'Shift 16 to the right
        MiddleByte = (ShuntValue And &HFF00) \ &H100 'shift 8 to the right
        LowByte = ShuntValue And &HFF 'shift 0

        Call Get_Version_of_Board(DeviceHandle)
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
        Else
            Return ("Error")
        End If

        Select Case TypeofBoardValue
            ' This code stores no shunt value for board type 0: the call reports "0" and nothing
            ' is written.
            Case 0
                Return (0)
            Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16
                ' The high byte is written at address 112 paired with the constant 255, and the
                ' middle and low bytes share address 110.
                Call Write_EEPROM_Register(DeviceHandle, 112, 255, HighByte)
                Call Write_EEPROM_Register(DeviceHandle, 110, MiddleByte, LowByte)
            Case 9
                ' Board 9 writes each byte on its own, to channel registers 112, 111 and 110 of
                ' the given channel.
                Call Write_Channel_Register(DeviceHandle, ChannelNumber, 112, HighByte)
                Call Write_Channel_Register(DeviceHandle, ChannelNumber, 111, MiddleByte)
                Call Write_Channel_Register(DeviceHandle, ChannelNumber, 110, LowByte)
            Case Else
                ErrorDescription = "Invalid Type of Board"
                Return ("Error")
        End Select

        If WriteStatus <> "Finished" Then
            Return ("Error")
        ElseIf ReadStatus <> "Finished" Then
            Return ("Error")
        Else
            Return (0)
        End If

    End Function
    '===================================================================================================================
    Public Function Set_Calibration_Code(ByVal DeviceHandle As String, ByVal CalibrationCode As Integer, Optional ByVal ChannelNumber As Byte = 0) As String

        If (VirtualMode = True) Then
            Return (0)
        End If

        ErrorDescription = ""
        Set_Calibration_Code = ""

        ' The code is a single byte, 0 to 255.
        If CalibrationCode >= 0 And CalibrationCode <= 255 Then
        Else
            ErrorDescription = "Invalid Calibration Code"
            Return ("Error")
        End If

        Call Get_Version_of_Board(DeviceHandle)
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
        Else
            Return ("Error")
        End If

        Select Case TypeofBoardValue
            ' Board type 0 reports success without writing anything.
            Case 0
                Return (0)
            Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16
                ' Boards other than types 0 and 9 store the code at address 116 paired with the
                ' constant 255; board 9 writes the single byte to channel register 116.
                Call Write_EEPROM_Register(DeviceHandle, 116, 255, CalibrationCode)
            Case 9
                Call Write_Channel_Register(DeviceHandle, ChannelNumber, 116, CalibrationCode)
            Case Else
                ErrorDescription = "Invalid Type of Board"
                Return ("Error")
        End Select

        If WriteStatus <> "Finished" Then
            Return ("Error")
        ElseIf ReadStatus <> "Finished" Then
            Return ("Error")
        Else
            Return (0)
        End If

    End Function
    '===================================================================================================================
    Public Function Set_Calibration_Day(ByVal DeviceHandle As String, ByVal CalibrationDay As Integer, Optional ByVal ChannelNumber As Byte = 0) As String

        If (VirtualMode = True) Then
            Return (0)
        End If

        ErrorDescription = ""
        Set_Calibration_Day = ""

        ' Only the byte range is checked, so values such as 0 or 40 pass. The day goes to address
        ' 118, or channel register 118 on board 9.
        If CalibrationDay >= 0 And CalibrationDay <= 255 Then
        Else
            ErrorDescription = "Invalid Calibration Day"
            Return ("Error")
        End If

        Call Get_Version_of_Board(DeviceHandle)
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
        Else
            Return ("Error")
        End If

        Select Case TypeofBoardValue
            ' As with the other calibration-date fields, board type 0 reports "0" without any
            ' write.
            Case 0
                Return (0)
            Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16
                Call Write_EEPROM_Register(DeviceHandle, 118, 255, CalibrationDay)
            Case 9
                Call Write_Channel_Register(DeviceHandle, ChannelNumber, 118, CalibrationDay)
            Case Else
                ErrorDescription = "Invalid Type of Board"
                Return ("Error")
        End Select

        If WriteStatus <> "Finished" Then
            Return ("Error")
        ElseIf ReadStatus <> "Finished" Then
            Return ("Error")
        Else
            Return (0)
        End If

    End Function
    '===================================================================================================================
    Public Function Set_Calibration_Month(ByVal DeviceHandle As String, ByVal CalibrationMonth As Integer, Optional ByVal ChannelNumber As Byte = 0) As String

        If (VirtualMode = True) Then
            Return (0)
        End If

        ErrorDescription = ""
        Set_Calibration_Month = ""

        ' Only the byte range is checked. The month goes to address 120, paired with 255 on EEPROM
        ' boards.
        If CalibrationMonth >= 0 And CalibrationMonth <= 255 Then
        Else
            ErrorDescription = "Invalid Calibration Month"
            Return ("Error")
        End If

        Call Get_Version_of_Board(DeviceHandle)
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
        Else
            Return ("Error")
        End If

        Select Case TypeofBoardValue
            Case 0
                Return (0)
            Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16
                Call Write_EEPROM_Register(DeviceHandle, 120, 255, CalibrationMonth)
            Case 9
                Call Write_Channel_Register(DeviceHandle, ChannelNumber, 120, CalibrationMonth)
            Case Else
                ErrorDescription = "Invalid Type of Board"
                Return ("Error")
        End Select

        If WriteStatus <> "Finished" Then
            Return ("Error")
        ElseIf ReadStatus <> "Finished" Then
            Return ("Error")
        Else
            Return (0)
        End If

    End Function
    '===================================================================================================================
    Public Function Set_Calibration_Year(ByVal DeviceHandle As String, ByVal CalibrationYear As Integer, Optional ByVal ChannelNumber As Byte = 0) As String

        If (VirtualMode = True) Then
            Return (0)
        End If

        ErrorDescription = ""
        Set_Calibration_Year = ""

        ' The year has to fit in one byte, because 0 to 255 is the only range allowed. It is
        ' stored at address 122.
        If CalibrationYear >= 0 And CalibrationYear <= 255 Then
        Else
            ErrorDescription = "Invalid Calibration Year"
            Return ("Error")
        End If

        Call Get_Version_of_Board(DeviceHandle)
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
        Else
            Return ("Error")
        End If

        Select Case TypeofBoardValue
            Case 0
                Return (0)
            Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16
                Call Write_EEPROM_Register(DeviceHandle, 122, 255, CalibrationYear)
            Case 9
                Call Write_Channel_Register(DeviceHandle, ChannelNumber, 122, CalibrationYear)
            Case Else
                ErrorDescription = "Invalid Type of Board"
                Return ("Error")
        End Select

        If WriteStatus <> "Finished" Then
            Return ("Error")
        ElseIf ReadStatus <> "Finished" Then
            Return ("Error")
        Else
            Return (0)
        End If

    End Function
    '===================================================================================================================
    Public Function Set_Pulses_Per_Rotation(ByVal DeviceHandle As String, ByVal PulsesPerRotation As Integer, Optional ByVal ChannelNumber As Byte = 0) As String

        If (VirtualMode = True) Then
            Return (0)
        End If

        ErrorDescription = ""
        Set_Pulses_Per_Rotation = ""

        ' The value is 16 bits, 0 to 65535, split into two bytes; for example, 1024 gives High 4
        ' and Low 0.
        If PulsesPerRotation >= 0 And PulsesPerRotation <= 65535 Then
        Else
            ErrorDescription = "Invalid Pulses Per Rotation"
            Return ("Error")
        End If

        HighByte = (PulsesPerRotation And &HFF00) \ &H100
        LowByte = PulsesPerRotation And &HFF

        Call Get_Version_of_Board(DeviceHandle)
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
        Else
            Return ("Error")
        End If

        ' Only board types 8, 11 and 14 accept this setting, each writing the pair to address 124.
        ' Every other type, including 0 and 9, fails with "Invalid Type of Board". ChannelNumber
        ' is accepted but not used here.
        Select Case TypeofBoardValue
            Case 8
                Call Write_EEPROM_Register(DeviceHandle, 124, HighByte, LowByte)
            Case 11, 14
                Call Write_EEPROM_Register(DeviceHandle, 124, HighByte, LowByte)
            Case Else
                ErrorDescription = "Invalid Type of Board"
                Return ("Error")
        End Select

        If WriteStatus <> "Finished" Then
            Return ("Error")
        ElseIf ReadStatus <> "Finished" Then
            Return ("Error")
        Else
            Return (0)
        End If

    End Function
    '===================================================================================================================
    Public Function Set_CrossTalk(ByVal DeviceHandle As String, ByVal CrossTalk As Integer, Optional ByVal ChannelNumber As Byte = 0) As String

        If (VirtualMode = True) Then
            Return (0)
        End If

        ErrorDescription = ""
        Set_CrossTalk = ""

        ' Crosstalk is a single bit, 0 or 1, placed at weight 128 in the packed byte.
        If CrossTalk >= 0 And CrossTalk <= 1 Then
        Else
            ErrorDescription = "Invalid CrossTalk"
            Return ("Error")
        End If

        Call Get_Version_of_Board(DeviceHandle)
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
        Else
            Return ("Error")
        End If

        ' Crosstalk shares one packed byte with the calibration type, active-channel count and
        ' active page number. The other three are read back first so the whole byte can be
        ' rewritten without changing them.
        Select Case TypeofBoardValue
            Case 9
                ' The read-backs and the write below all use ChannelNumber.
                NumberOfActiveChannels = Get_Number_of_Active_Channels(DeviceHandle, ChannelNumber)
                If NumberOfActiveChannels = "Error" Then
                    Return ("Error")
                End If
                TypeOfCalibration = Get_Type_of_Calibration(DeviceHandle, ChannelNumber)
                If TypeOfCalibration = "Error" Then
                    Return ("Error")
                End If
                ActivePageNumber = Get_Active_Page_Number(DeviceHandle, ChannelNumber)
                If ActivePageNumber = "Error" Then
                    Return ("Error")
                End If
                ' CrossTalk here is the parameter, which hides the field. For crosstalk 1, type 0,
                ' 2 channels and page 3, the packed value is 128 + 0 + 32 + 3 = 163.
                HighByte = (CrossTalk * 128) + (TypeOfCalibration * 64) + (NumberOfActiveChannels * 16) + ActivePageNumber
                ' On board 9 the packed byte lives in channel register 127.
                Call Write_Channel_Register(DeviceHandle, ChannelNumber, 127, HighByte)
            Case 11, 14
                NumberOfActiveChannels = Get_Number_of_Active_Channels(DeviceHandle, 0)
                If NumberOfActiveChannels = "Error" Then
                    Return ("Error")
                End If
                TypeOfCalibration = Get_Type_of_Calibration(DeviceHandle, 0)
                If TypeOfCalibration = "Error" Then
                    Return ("Error")
                End If
                ActivePageNumber = Get_Active_Page_Number(DeviceHandle, 0)
                If ActivePageNumber = "Error" Then
                    Return ("Error")
                End If
                ' Boards 11 and 14 keep the packed byte together with the voltage output byte at
                ' address 126, so the voltage output is read as well and written back as the
                ' second byte.
                VoltageOutput = Get_Voltage_Output(DeviceHandle, 0)
                If VoltageOutput = "Error" Then
                    Return ("Error")
                End If
                HighByte = (CrossTalk * 128) + (TypeOfCalibration * 64) + (NumberOfActiveChannels * 16) + ActivePageNumber
                LowByte = VoltageOutput
                Call Write_EEPROM_Register(DeviceHandle, 126, HighByte, LowByte)
            Case Else
                ErrorDescription = "Invalid Type of Board"
                Return ("Error")
        End Select

        If WriteStatus <> "Finished" Then
            Return ("Error")
        ElseIf ReadStatus <> "Finished" Then
            Return ("Error")
        Else
            Return (0)
        End If

    End Function
    '===================================================================================================================
    Public Function Set_Number_of_Active_Channels(ByVal DeviceHandle As String, ByVal NumberOfActiveChannels As Integer, Optional ByVal ChannelNumber As Byte = 0) As String

        If (VirtualMode = True) Then
            Return (0)
        End If

        ErrorDescription = ""
        Set_Number_of_Active_Channels = ""

        ' The count is 0 to 3 and sits at weight 16, taking the two bits above the page number.
        If NumberOfActiveChannels >= 0 And NumberOfActiveChannels <= 3 Then
        Else
            ErrorDescription = "Invalid Number Of Active Channels"
            Return ("Error")
        End If

        Call Get_Version_of_Board(DeviceHandle)
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
        Else
            Return ("Error")
        End If

        Select Case TypeofBoardValue
            Case 9
                ' The parameter NumberOfActiveChannels hides the field, so the caller's new count
                ' is what gets packed. Crosstalk, calibration type and page number are read back
                ' from the channel that is written.
                CrossTalk = Get_CrossTalk(DeviceHandle, ChannelNumber)
                If CrossTalk = "Error" Then
                    Return ("Error")
                End If
                TypeOfCalibration = Get_Type_of_Calibration(DeviceHandle, ChannelNumber)
                If TypeOfCalibration = "Error" Then
                    Return ("Error")
                End If
                ActivePageNumber = Get_Active_Page_Number(DeviceHandle, ChannelNumber)
                If ActivePageNumber = "Error" Then
                    Return ("Error")
                End If
                HighByte = (CrossTalk * 128) + (TypeOfCalibration * 64) + (NumberOfActiveChannels * 16) + ActivePageNumber
                Call Write_Channel_Register(DeviceHandle, ChannelNumber, 127, HighByte)
            Case 11, 14
                ' Same packing as board 9, but the byte is written to EEPROM address 126 together
                ' with the voltage output byte.
                CrossTalk = Get_CrossTalk(DeviceHandle, 0)
                If CrossTalk = "Error" Then
                    Return ("Error")
                End If
                TypeOfCalibration = Get_Type_of_Calibration(DeviceHandle, 0)
                If TypeOfCalibration = "Error" Then
                    Return ("Error")
                End If
                ActivePageNumber = Get_Active_Page_Number(DeviceHandle, 0)
                If ActivePageNumber = "Error" Then
                    Return ("Error")
                End If
                VoltageOutput = Get_Voltage_Output(DeviceHandle, 0)
                If VoltageOutput = "Error" Then
                    Return ("Error")
                End If
                HighByte = (CrossTalk * 128) + (TypeOfCalibration * 64) + (NumberOfActiveChannels * 16) + ActivePageNumber
                LowByte = VoltageOutput
                Call Write_EEPROM_Register(DeviceHandle, 126, HighByte, LowByte)
            Case Else
                ErrorDescription = "Invalid Type of Board"
                Return ("Error")
        End Select

        If WriteStatus <> "Finished" Then
            Return ("Error")
        ElseIf ReadStatus <> "Finished" Then
            Return ("Error")
        Else
            Return (0)
        End If

    End Function
    '===================================================================================================================
    Public Function Set_Type_of_Calibration(ByVal DeviceHandle As String, ByVal TypeOfCalibration As Integer, Optional ByVal ChannelNumber As Byte = 0) As String

        If (VirtualMode = True) Then
            Return (0)
        End If

        ErrorDescription = ""
        Set_Type_of_Calibration = ""

        ' The type is 0 or 1 and takes weight 64 in the packed byte. Set_Zero_Correction takes the
        ' type as its own argument rather than reading it from the board.
        If TypeOfCalibration >= 0 And TypeOfCalibration <= 1 Then
        Else
            ErrorDescription = "Invalid Type Of Calibration"
            Return ("Error")
        End If

        Call Get_Version_of_Board(DeviceHandle)
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
        Else
            Return ("Error")
        End If

        Select Case TypeofBoardValue
            Case 9
                ' Crosstalk, channel count and page number are read back so they keep their values
                ' through the rewrite; only the calibration type comes from the caller.
                CrossTalk = Get_CrossTalk(DeviceHandle, ChannelNumber)
                If CrossTalk = "Error" Then
                    Return ("Error")
                End If
                NumberOfActiveChannels = Get_Number_of_Active_Channels(DeviceHandle, ChannelNumber)
                If NumberOfActiveChannels = "Error" Then
                    Return ("Error")
                End If
                ActivePageNumber = Get_Active_Page_Number(DeviceHandle, ChannelNumber)
                If ActivePageNumber = "Error" Then
                    Return ("Error")
                End If
                HighByte = (CrossTalk * 128) + (TypeOfCalibration * 64) + (NumberOfActiveChannels * 16) + ActivePageNumber
                Call Write_Channel_Register(DeviceHandle, ChannelNumber, 127, HighByte)
            Case 11, 14
                CrossTalk = Get_CrossTalk(DeviceHandle, 0)
                If CrossTalk = "Error" Then
                    Return ("Error")
                End If
                NumberOfActiveChannels = Get_Number_of_Active_Channels(DeviceHandle, 0)
                If NumberOfActiveChannels = "Error" Then
                    Return ("Error")
                End If
                ActivePageNumber = Get_Active_Page_Number(DeviceHandle, 0)
                If ActivePageNumber = "Error" Then
                    Return ("Error")
                End If
                ' Boards 11 and 14 also need the voltage output, which is the second byte of the
                ' pair written at address 126.
                VoltageOutput = Get_Voltage_Output(DeviceHandle, 0)
                If VoltageOutput = "Error" Then
                    Return ("Error")
                End If
                HighByte = (CrossTalk * 128) + (TypeOfCalibration * 64) + (NumberOfActiveChannels * 16) + ActivePageNumber
                LowByte = VoltageOutput
                Call Write_EEPROM_Register(DeviceHandle, 126, HighByte, LowByte)
            Case Else
                ErrorDescription = "Invalid Type of Board"
                Return ("Error")
        End Select

        ' A success result here means both status values read "Finished" after the final write.
        If WriteStatus <> "Finished" Then
            Return ("Error")
        ElseIf ReadStatus <> "Finished" Then
            Return ("Error")
        Else
            Return (0)
        End If

    End Function
    '===================================================================================================================

End Class
