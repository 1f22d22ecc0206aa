' Reads configuration values stored in a measurement board's memory and returns each one as a
' String, or "Error" when the board cannot be read or its model does not carry that value. Each
' public getter follows the same sequence. In VirtualMode it returns a fixed value. Otherwise it
' clears ErrorDescription, calls Get_Version_of_Board, then switches on TypeofBoardValue to choose
' a memory address and calls Read_EEPROM_Register, or Read_Channel_Register for board type 9.
' After every call the code checks WriteStatus and ReadStatus for "Finished" and takes its result
' from the shared Data2 and Data3 bytes. The network getters do not return the address; they copy
' its bytes into the public Destination and Source fields and return "0" on success.
Partial Public Class USB_DLL

    ''' <summary>
    ''' For every listed model the month sits in the Data3 byte of location 120. Board type 0 has no
    ''' stored date and returns "0".
    ''' </summary>
    Public Function Get_Calibration_Month(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String

        'This function is to be used for getting the name of the Calibration_Month
        'Input Variable - DeviceHandle - Device handle that defines the specific Device needed to be read
        'Input Variable - ChannelNumber - Byte Value that define which channel to read (ex 0,1,2,3)
        'ErrorDescription - could be accessed for error description 
        'If error returened -> Read ErrorDescription, ReadStatus, WriteStatus

        If VirtualMode Then
            ' The Integer converts implicitly to text, so a stored 7 comes back as "7".
            Get_Calibration_Month = VirtualCalibrationMonth
            Exit Function
        End If

        ErrorDescription = ""

        Get_Calibration_Month = ""

        ' The address depends on the board model, so the model query runs first and its status is
        ' checked before the Select uses TypeofBoardValue.
        Call Get_Version_of_Board(DeviceHandle)

        ' Both failure checks give the same "Error" result. Within this function only the Case
        ' Else path writes a description, so after a failed read ErrorDescription still holds the
        ' empty string set above.
        If WriteStatus <> "Finished" Then Get_Calibration_Month = "Error" : Exit Function
        If ReadStatus <> "Finished" Then Get_Calibration_Month = "Error" : Exit Function

        Select Case TypeofBoardValue
            Case 0
                ' For board type 0, "0" is a normal result and not an error, so callers cannot
                ' tell it apart from a stored month of 0.
                Get_Calibration_Month = "0"
                Exit Function
            Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16

                MemoryLocation1 = 120
                Call Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                If WriteStatus <> "Finished" Then Get_Calibration_Month = "Error" : Exit Function
                If ReadStatus <> "Finished" Then Get_Calibration_Month = "Error" : Exit Function

                ' Data3 is a Byte, so the result is decimal text from "0" to "255".
                Get_Calibration_Month = Data3

            Case 9

                MemoryLocation1 = 120
                ' For board type 9 the same address is read per channel, so ChannelNumber selects
                ' which channel's month comes back; the other models use one board-wide EEPROM
                ' value.
                Call Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1)

                If WriteStatus <> "Finished" Then Get_Calibration_Month = "Error" : Exit Function
                If ReadStatus <> "Finished" Then Get_Calibration_Month = "Error" : Exit Function

                Get_Calibration_Month = Data3

            Case Else
                ' Any model not listed above ends here, including type 5, 10 or 15, which sit
                ' between supported numbers.
                ErrorDescription = "Invalid Type of Board"
                Get_Calibration_Month = "Error"
                Exit Function

        End Select

    End Function

    ''' <summary>
    ''' Same flow as Get_Calibration_Month, but the year is in the Data3 byte of location 122. Board
    ''' type 0 again returns "0".
    ''' </summary>
    Public Function Get_Calibration_Year(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String

        'This function is to be used for getting the Calibration_Year
        'Input Variable - DeviceHandle - Device handle that defines the specific Device needed to be readData
        'Input Variable - ChannelNumber - Byte Value that define which channel to read (ex 0,1,2,3)
        'ErrorDescription - could be accessed for error description 
        'If error return -> Read ErrorDescription, ReadStatus, WriteStatus

        If VirtualMode Then
            Get_Calibration_Year = VirtualCalibrationYear
            Exit Function
        End If

        ErrorDescription = ""

        Get_Calibration_Year = ""

        Call Get_Version_of_Board(DeviceHandle)

        If WriteStatus <> "Finished" Then Get_Calibration_Year = "Error" : Exit Function
        If ReadStatus <> "Finished" Then Get_Calibration_Year = "Error" : Exit Function

        Select Case TypeofBoardValue
            Case 0
                Get_Calibration_Year = "0"
                Exit Function
            Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16

                MemoryLocation1 = 122
                Call Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                If WriteStatus <> "Finished" Then Get_Calibration_Year = "Error" : Exit Function
                If ReadStatus <> "Finished" Then Get_Calibration_Year = "Error" : Exit Function

                Get_Calibration_Year = Data3

            Case 9

                MemoryLocation1 = 122
                ' Board type 9 reads the year per channel, in the same way as the month.
                Call Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1)

                If WriteStatus <> "Finished" Then Get_Calibration_Year = "Error" : Exit Function
                If ReadStatus <> "Finished" Then Get_Calibration_Year = "Error" : Exit Function

                Get_Calibration_Year = Data3

            Case Else
                ErrorDescription = "Invalid Type of Board"
                Get_Calibration_Year = "Error"
                Exit Function

        End Select

    End Function

    ''' <summary>
    ''' Builds a 16-bit count from the two bytes at location 124. Only board types 8, 11 and 14 have
    ''' this value; board type 9 and the rest go to Case Else.
    ''' </summary>
    Public Function Get_Pulses_Per_Rotation(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String

        'This function is to be used for getting the Pulses_Per_Rotation
        'Input Variable - DeviceHandle - Device handle that defines the specific Device needed to be readData
        'Input Variable - ChannelNumber - Byte Value that define which channel to read (ex 0,1,2,3)
        'ErrorDescription - could be accessed for error description 
        'If error return -> Read ErrorDescription, ReadStatus, WriteStatus

        If VirtualMode Then
            Get_Pulses_Per_Rotation = VirtualPulsesPerRotation
            Exit Function
        End If

        ErrorDescription = ""

        Get_Pulses_Per_Rotation = ""

        Call Get_Version_of_Board(DeviceHandle)

        If WriteStatus <> "Finished" Then Get_Pulses_Per_Rotation = "Error" : Exit Function
        If ReadStatus <> "Finished" Then Get_Pulses_Per_Rotation = "Error" : Exit Function

        Select Case TypeofBoardValue
            Case 8
                MemoryLocation1 = 124
                Call Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                If WriteStatus <> "Finished" Then Get_Pulses_Per_Rotation = "Error" : Exit Function
                If ReadStatus <> "Finished" Then Get_Pulses_Per_Rotation = "Error" : Exit Function

                ' Data2 becomes the high byte and Data3 the low byte; both branches read location
                ' 124 the same way.
                HighByte = Data2
                LowByte = Data3
            Case 11, 14
                MemoryLocation1 = 124
                Call Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                If WriteStatus <> "Finished" Then Get_Pulses_Per_Rotation = "Error" : Exit Function
                If ReadStatus <> "Finished" Then Get_Pulses_Per_Rotation = "Error" : Exit Function

                HighByte = Data2
                LowByte = Data3
            Case Else
                ErrorDescription = "Invalid Type of Board"
                Get_Pulses_Per_Rotation = "Error"
                Exit Function

        End Select

        ' Because the literal 256 is an Integer, HighByte * 256 is computed as Integer and a Byte
        ' cannot overflow. For example, Data2 = 3 and Data3 = 232 give 3 * 256 + 232 = 1000,
        ' returned as "1000". The full range is "0" to "65535".
        Get_Pulses_Per_Rotation = HighByte * 256 + LowByte * 1

    End Function

    ''' <summary>
    ''' On board types 11 and 14 the output setting is the Data3 byte of location 126. The Data2
    ''' byte of that same read is the flag byte that the next four getters decode.
    ''' </summary>
    Public Function Get_Voltage_Output(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String

        'This function is to be used for getting the Voltage_Output
        'Input Variable - DeviceHandle - Device handle that defines the specific Device needed to be readData
        'Input Variable - ChannelNumber - Byte Value that define which channel to read (ex 0,1,2,3)
        'ErrorDescription - could be accessed for error description 
        'If error return -> Read ErrorDescription, ReadStatus, WriteStatus

        If VirtualMode Then
            Get_Voltage_Output = VirtualVoltageOutput
            Exit Function
        End If

        ErrorDescription = ""

        Get_Voltage_Output = ""

        Call Get_Version_of_Board(DeviceHandle)

        If WriteStatus <> "Finished" Then Get_Voltage_Output = "Error" : Exit Function
        If ReadStatus <> "Finished" Then Get_Voltage_Output = "Error" : Exit Function

        Select Case TypeofBoardValue
            Case 11, 14
                MemoryLocation1 = 126
                Call Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                If WriteStatus <> "Finished" Then Get_Voltage_Output = "Error" : Exit Function
                If ReadStatus <> "Finished" Then Get_Voltage_Output = "Error" : Exit Function

                ' The result is the raw byte as decimal text, "0" to "255", with no scaling.
                Get_Voltage_Output = Data3

            Case Else
                ErrorDescription = "Invalid Type of Board"
                Get_Voltage_Output = "Error"
                Exit Function
        End Select

    End Function

    ''' <summary>
    ''' Returns bit 7 (mask 128) of a flag byte as "0" or "1". Board type 9 takes the flag from the
    ''' Data3 byte of channel register 127. Board types 11 and 14 take it from the Data2 byte of
    ''' EEPROM location 126.
    ''' </summary>
    Public Function Get_CrossTalk(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String

        'This function is to be used for getting the Cross_Talk
        'Input Variable - DeviceHandle - Device handle that defines the specific Device needed to be readData
        'Input Variable - ChannelNumber - Byte Value that define which channel to read (ex 0,1,2,3)
        'ErrorDescription - could be accessed for error description 
        'If error return -> Read ErrorDescription, ReadStatus, WriteStatus

        If VirtualMode Then
            Get_CrossTalk = 0
            Exit Function
        End If

        ErrorDescription = ""

        Get_CrossTalk = ""

        Call Get_Version_of_Board(DeviceHandle)

        If WriteStatus <> "Finished" Then Get_CrossTalk = "Error" : Exit Function
        If ReadStatus <> "Finished" Then Get_CrossTalk = "Error" : Exit Function

        Select Case TypeofBoardValue
            Case 9
                MemoryLocation1 = 126
                ' MemoryLocation1 + 1 is computed as an Integer, so 127 is passed. For board type
                ' 9 the flags sit one address above the base that the EEPROM models use.
                Call Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1 + 1)
                If WriteStatus <> "Finished" Then Get_CrossTalk = "Error" : Exit Function
                If ReadStatus <> "Finished" Then Get_CrossTalk = "Error" : Exit Function

                ' Masking with 128 and dividing by 128 moves bit 7 to the ones place. For a flag
                ' byte of 181 (binary 10110101) this gives 128 / 128 = 1. The / operator yields a
                ' Double, which converts to "1" or "0".
                Get_CrossTalk = (Data3 And 128) / 128
            Case 11, 14
                MemoryLocation1 = 126
                Call Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                If WriteStatus <> "Finished" Then Get_CrossTalk = "Error" : Exit Function
                If ReadStatus <> "Finished" Then Get_CrossTalk = "Error" : Exit Function

                Get_CrossTalk = (Data2 And 128) / 128

            Case Else
                ErrorDescription = "Invalid Type of Board"
                Get_CrossTalk = "Error"
                Exit Function
        End Select

    End Function

    ''' <summary>
    ''' Decodes bits 4 and 5 (mask 48) of the same flag byte that Get_CrossTalk reads, giving "0" to
    ''' "3".
    ''' </summary>
    Public Function Get_Number_of_Active_Channels(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String

        'This function is to be used for getting the Number_of_Active_Channels
        'Input Variable - DeviceHandle - Device handle that defines the specific Device needed to be readData
        'Input Variable - ChannelNumber - Byte Value that define which channel to read (ex 0,1,2,3)
        'ErrorDescription - could be accessed for error description 
        'If error return -> Read ErrorDescription, ReadStatus, WriteStatus

        If VirtualMode Then
            Get_Number_of_Active_Channels = 0
            Exit Function
        End If

        ErrorDescription = ""

        Get_Number_of_Active_Channels = ""

        Call Get_Version_of_Board(DeviceHandle)

        If WriteStatus <> "Finished" Then Get_Number_of_Active_Channels = "Error" : Exit Function
        If ReadStatus <> "Finished" Then Get_Number_of_Active_Channels = "Error" : Exit Function

        Select Case TypeofBoardValue
            Case 9
                MemoryLocation1 = 126
                Call Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1 + 1)
                If WriteStatus <> "Finished" Then Get_Number_of_Active_Channels = "Error" : Exit Function
                If ReadStatus <> "Finished" Then Get_Number_of_Active_Channels = "Error" : Exit Function

                ' Dividing by 16 shifts the two bits down. For flag byte 181, 181 And 48 = 48, and
                ' 48 / 16 = 3, so the result is "3"; for 165 (binary 10100101) it is 32 / 16 = 2.
                Get_Number_of_Active_Channels = (Data3 And 48) / 16
            Case 11, 14
                MemoryLocation1 = 126
                Call Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                If WriteStatus <> "Finished" Then Get_Number_of_Active_Channels = "Error" : Exit Function
                If ReadStatus <> "Finished" Then Get_Number_of_Active_Channels = "Error" : Exit Function

                Get_Number_of_Active_Channels = (Data2 And 48) / 16

            Case Else
                ErrorDescription = "Invalid Type of Board"
                Get_Number_of_Active_Channels = "Error"
                Exit Function

        End Select

    End Function

    ''' <summary>
    ''' Decodes bit 6 (mask 64) of the same flag byte, as "0" or "1".
    ''' </summary>
    Public Function Get_Type_of_Calibration(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String

        'This function is to be used for getting the Type_of_Calibration
        'Input Variable - DeviceHandle - Device handle that defines the specific Device needed to be readData
        'Input Variable - ChannelNumber - Byte Value that define which channel to read (ex 0,1,2,3)
        'ErrorDescription - could be accessed for error description 
        'If error return -> Read ErrorDescription, ReadStatus, WriteStatus

        If VirtualMode Then
            Get_Type_of_Calibration = 0
            Exit Function
        End If

        ErrorDescription = ""

        Get_Type_of_Calibration = ""

        Call Get_Version_of_Board(DeviceHandle)

        If WriteStatus <> "Finished" Then Get_Type_of_Calibration = "Error" : Exit Function
        If ReadStatus <> "Finished" Then Get_Type_of_Calibration = "Error" : Exit Function

        Select Case TypeofBoardValue
            Case 9
                MemoryLocation1 = 126
                Call Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1 + 1)
                If WriteStatus <> "Finished" Then Get_Type_of_Calibration = "Error" : Exit Function
                If ReadStatus <> "Finished" Then Get_Type_of_Calibration = "Error" : Exit Function

                ' For flag byte 181, 181 And 64 = 0, giving "0". For 245 (binary 11110101), 245
                ' And 64 = 64, and 64 / 64 = 1, giving "1".
                Get_Type_of_Calibration = (Data3 And 64) / 64
            Case 11, 14
                MemoryLocation1 = 126
                Call Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                If WriteStatus <> "Finished" Then Get_Type_of_Calibration = "Error" : Exit Function
                If ReadStatus <> "Finished" Then Get_Type_of_Calibration = "Error" : Exit Function

                Get_Type_of_Calibration = (Data2 And 64) / 64

            Case Else
                ErrorDescription = "Invalid Type of Board"
                Get_Type_of_Calibration = "Error"
                Exit Function

        End Select

    End Function

    ''' <summary>
    ''' Decodes the lowest three bits (mask 7) of the same flag byte, giving "0" to "7".
    ''' </summary>
    Public Function Get_Active_Page_Number(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String

        'This function is to be used for getting the Active_Page_Number
        'Input Variable - DeviceHandle - Device handle that defines the specific Device needed to be readData
        'Input Variable - ChannelNumber - Byte Value that define which channel to read (ex 0,1,2,3)
        'ErrorDescription - could be accessed for error description 
        'If error return -> Read ErrorDescription, ReadStatus, WriteStatus

        If VirtualMode Then
            Get_Active_Page_Number = 0
            Exit Function
        End If

        ErrorDescription = ""

        Get_Active_Page_Number = ""

        Call Get_Version_of_Board(DeviceHandle)

        If WriteStatus <> "Finished" Then Get_Active_Page_Number = "Error" : Exit Function
        If ReadStatus <> "Finished" Then Get_Active_Page_Number = "Error" : Exit Function

        Select Case TypeofBoardValue
            Case 9
                MemoryLocation1 = 126
                Call Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1 + 1)
                If WriteStatus <> "Finished" Then Get_Active_Page_Number = "Error" : Exit Function
                If ReadStatus <> "Finished" Then Get_Active_Page_Number = "Error" : Exit Function

                ' No division is needed because these bits are already in the ones place. For flag
                ' byte 181, 181 And 7 = 5, so the result is "5".
                Get_Active_Page_Number = Data3 And 7
            Case 11, 14
                MemoryLocation1 = 126
                Call Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                If WriteStatus <> "Finished" Then Get_Active_Page_Number = "Error" : Exit Function
                If ReadStatus <> "Finished" Then Get_Active_Page_Number = "Error" : Exit Function

                Get_Active_Page_Number = Data2 And 7

            Case Else
                ErrorDescription = "Invalid Type of Board"
                Get_Active_Page_Number = "Error"
                Exit Function

        End Select

    End Function

    ''' <summary>
    ''' Fills DestinationMACAddress1 to 6 from three EEPROM reads, and only board type 13 supports
    ''' it. If the second or third read fails, the function returns "Error" after the earlier fields
    ''' were already overwritten, so the fields can hold a mix of new and old bytes.
    ''' </summary>
    Public Function Get_Destination_MAC_Address(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String

        'This function is to be used for getting the Destination_MAC_Address
        'Input Variable - DeviceHandle - Device handle that defines the specific Device needed to be readData
        'Input Variable - ChannelNumber - Byte Value that define which channel to read (ex 0,1,2,3)
        'ErrorDescription - could be accessed for error description 
        'If error return -> Read ErrorDescription, ReadStatus, WriteStatus

        If VirtualMode Then
            Get_Destination_MAC_Address = 0
            Exit Function
        End If

        ErrorDescription = ""

        Get_Destination_MAC_Address = ""

        Call Get_Version_of_Board(DeviceHandle)

        If WriteStatus <> "Finished" Then Get_Destination_MAC_Address = "Error" : Exit Function
        If ReadStatus <> "Finished" Then Get_Destination_MAC_Address = "Error" : Exit Function

        Select Case TypeofBoardValue
            Case 13
                MemoryLocation1 = 128
                MemoryLocation2 = 130
                MemoryLocation3 = 132

                Call Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                ' The status check runs after each of the three reads because every read
                ' overwrites Data2 and Data3. The bytes must be copied out before the next call.
                If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                    ' In each pair, Data3 goes to the lower-numbered field and Data2 to the next
                    ' one.
                    DestinationMACAddress1 = Data3
                    DestinationMACAddress2 = Data2
                Else : Get_Destination_MAC_Address = "Error" : Exit Function
                End If

                Call Read_EEPROM_Register(DeviceHandle, MemoryLocation2)
                If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                    DestinationMACAddress3 = Data3
                    DestinationMACAddress4 = Data2
                Else : Get_Destination_MAC_Address = "Error" : Exit Function
                End If

                Call Read_EEPROM_Register(DeviceHandle, MemoryLocation3)
                If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                    DestinationMACAddress5 = Data3
                    DestinationMACAddress6 = Data2
                Else : Get_Destination_MAC_Address = "Error" : Exit Function
                End If

            Case Else
                ErrorDescription = "Invalid Type of Board"
                Get_Destination_MAC_Address = "Error"
                Exit Function

        End Select

        ' On success the caller gets "0", and the address itself is left in the six public fields.
        Get_Destination_MAC_Address = 0

    End Function

    ''' <summary>
    ''' Fills DestinationIPAddress1 to 4 from locations 134 and 136 on board type 13. A failure on
    ''' the second read leaves bytes 1 and 2 already updated.
    ''' </summary>
    Public Function Get_Destination_IP_Address(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String

        'This function is to be used for getting the Destination_IP_Address
        'Input Variable - DeviceHandle - Device handle that defines the specific Device needed to be readData
        'Input Variable - ChannelNumber - Byte Value that define which channel to read (ex 0,1,2,3)
        'ErrorDescription - could be accessed for error description 
        'If error return -> Read ErrorDescription, ReadStatus, WriteStatus

        If VirtualMode Then
            Get_Destination_IP_Address = 0
            Exit Function
        End If

        ErrorDescription = ""

        Get_Destination_IP_Address = ""

        Call Get_Version_of_Board(DeviceHandle)

        If WriteStatus <> "Finished" Then Get_Destination_IP_Address = "Error" : Exit Function
        If ReadStatus <> "Finished" Then Get_Destination_IP_Address = "Error" : Exit Function

        Select Case TypeofBoardValue
            Case 13
                MemoryLocation1 = 134
                MemoryLocation2 = 136

                Call Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                    DestinationIPAddress1 = Data3
                    DestinationIPAddress2 = Data2
                Else : Get_Destination_IP_Address = "Error" : Exit Function
                End If

                Call Read_EEPROM_Register(DeviceHandle, MemoryLocation2)
                If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                    DestinationIPAddress3 = Data3
                    DestinationIPAddress4 = Data2
                Else : Get_Destination_IP_Address = "Error" : Exit Function
                End If

            Case Else
                ErrorDescription = "Invalid Type of Board"
                Get_Destination_IP_Address = "Error"
                Exit Function

        End Select

        Get_Destination_IP_Address = 0

    End Function

    ''' <summary>
    ''' Fills the two DestinationPortNumber bytes from one read of location 138 on board type 13,
    ''' and returns "0" on success.
    ''' </summary>
    Public Function Get_Destination_Port_Number(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String

        'This function is to be used for getting the Destination_Port_Number
        'Input Variable - DeviceHandle - Device handle that defines the specific Device needed to be readData
        'Input Variable - ChannelNumber - Byte Value that define which channel to read (ex 0,1,2,3)
        'ErrorDescription - could be accessed for error description 
        'If error return -> Read ErrorDescription, ReadStatus, WriteStatus

        If VirtualMode Then
            Get_Destination_Port_Number = 0
            Exit Function
        End If

        ErrorDescription = ""

        Get_Destination_Port_Number = ""

        Call Get_Version_of_Board(DeviceHandle)

        If WriteStatus <> "Finished" Then Get_Destination_Port_Number = "Error" : Exit Function
        If ReadStatus <> "Finished" Then Get_Destination_Port_Number = "Error" : Exit Function

        Select Case TypeofBoardValue
            Case 13
                MemoryLocation1 = 138

                Call Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                    DestinationPortNumber1 = Data3
                    DestinationPortNumber2 = Data2
                Else : Get_Destination_Port_Number = "Error" : Exit Function
                End If

            Case Else
                ErrorDescription = "Invalid Type of Board"
                Get_Destination_Port_Number = "Error"
                Exit Function

        End Select

        Get_Destination_Port_Number = 0

    End Function

    ''' <summary>
    ''' Same pattern as the destination MAC getter, reading locations 140, 142 and 144 into
    ''' SourceMACAddress1 to 6 on board type 13.
    ''' </summary>
    Public Function Get_Source_MAC_Address(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String

        'This function is to be used for getting the Source_MAC_Address
        'Input Variable - DeviceHandle - Device handle that defines the specific Device needed to be readData
        'Input Variable - ChannelNumber - Byte Value that define which channel to read (ex 0,1,2,3)
        'ErrorDescription - could be accessed for error description 
        'If error return -> Read ErrorDescription, ReadStatus, WriteStatus

        If VirtualMode Then
            Get_Source_MAC_Address = 0
            Exit Function
        End If

        ErrorDescription = ""

        Get_Source_MAC_Address = ""

        Call Get_Version_of_Board(DeviceHandle)

        If WriteStatus <> "Finished" Then Get_Source_MAC_Address = "Error" : Exit Function
        If ReadStatus <> "Finished" Then Get_Source_MAC_Address = "Error" : Exit Function

        Select Case TypeofBoardValue
            Case 13
                MemoryLocation1 = 140
                MemoryLocation2 = 142
                MemoryLocation3 = 144

                Call Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                    SourceMACAddress1 = Data3
                    SourceMACAddress2 = Data2
                Else : Get_Source_MAC_Address = "Error" : Exit Function
                End If

                Call Read_EEPROM_Register(DeviceHandle, MemoryLocation2)
                If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                    SourceMACAddress3 = Data3
                    SourceMACAddress4 = Data2
                Else : Get_Source_MAC_Address = "Error" : Exit Function
                End If

                Call Read_EEPROM_Register(DeviceHandle, MemoryLocation3)
                If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                    SourceMACAddress5 = Data3
                    SourceMACAddress6 = Data2
                Else : Get_Source_MAC_Address = "Error" : Exit Function
                End If

            Case Else
                ErrorDescription = "Invalid Type of Board"
                Get_Source_MAC_Address = "Error"
                Exit Function

        End Select

        Get_Source_MAC_Address = 0

    End Function

    ''' <summary>
    ''' Reads locations 146 and 148 into SourceIPAddress1 to 4 on board type 13. A failure on the
    ''' second read leaves the first two bytes already updated.
    ''' </summary>
    Public Function Get_Source_IP_Address(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String

        'This function is to be used for getting the Source_IP_Address
        'Input Variable - DeviceHandle - Device handle that defines the specific Device needed to be readData
        'Input Variable - ChannelNumber - Byte Value that define which channel to read (ex 0,1,2,3)
        'ErrorDescription - could be accessed for error description 
        'If error return -> Read ErrorDescription, ReadStatus, WriteStatus

        If VirtualMode Then
            Get_Source_IP_Address = 0
            Exit Function
        End If

        ErrorDescription = ""

        Get_Source_IP_Address = ""

        Call Get_Version_of_Board(DeviceHandle)

        If WriteStatus <> "Finished" Then Get_Source_IP_Address = "Error" : Exit Function
        If ReadStatus <> "Finished" Then Get_Source_IP_Address = "Error" : Exit Function

        Select Case TypeofBoardValue
            Case 13
                MemoryLocation1 = 146
                MemoryLocation2 = 148

                Call Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                    SourceIPAddress1 = Data3
                    SourceIPAddress2 = Data2
                Else : Get_Source_IP_Address = "Error" : Exit Function
                End If

                Call Read_EEPROM_Register(DeviceHandle, MemoryLocation2)
                If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                    SourceIPAddress3 = Data3
                    SourceIPAddress4 = Data2
                Else : Get_Source_IP_Address = "Error" : Exit Function
                End If

            Case Else
                ErrorDescription = "Invalid Type of Board"
                Get_Source_IP_Address = "Error"
                Exit Function

        End Select

        Get_Source_IP_Address = 0

    End Function

    ''' <summary>
    ''' Reads location 150 into the two SourcePortNumber bytes on board type 13, and returns "0" on
    ''' success.
    ''' </summary>
    Public Function Get_Source_Port_Number(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String

        'This function is to be used for getting the Source_Port_Number
        'Input Variable - DeviceHandle - Device handle that defines the specific Device needed to be readData
        'Input Variable - ChannelNumber - Byte Value that define which channel to read (ex 0,1,2,3)
        'ErrorDescription - could be accessed for error description 
        'If error return -> Read ErrorDescription, ReadStatus, WriteStatus

        If VirtualMode Then
            Get_Source_Port_Number = 0
            Exit Function
        End If

        ErrorDescription = ""

        Get_Source_Port_Number = ""

        Call Get_Version_of_Board(DeviceHandle)

        If WriteStatus <> "Finished" Then Get_Source_Port_Number = "Error" : Exit Function
        If ReadStatus <> "Finished" Then Get_Source_Port_Number = "Error" : Exit Function

        Select Case TypeofBoardValue
            Case 13
                MemoryLocation1 = 150

                Call Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                    SourcePortNumber1 = Data3
                    SourcePortNumber2 = Data2
                Else : Get_Source_Port_Number = "Error" : Exit Function
                End If

            Case Else
                ErrorDescription = "Invalid Type of Board"
                Get_Source_Port_Number = "Error"
                Exit Function

        End Select

        Get_Source_Port_Number = 0

    End Function

    ''' <summary>
    ''' Only board type 16 has this value, in the Data3 byte of location 152. In this getter and the
    ''' two after it, the failure branches do not exit early; they reach End Function with "Error"
    ''' as the result.
    ''' </summary>
    Public Function Get_Excitation(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String

        'This function is to be used for getting the Excitation 
        'Input Variable - DeviceHandle - Device handle that defines the specific Device needed to be readData
        'Input Variable - ChannelNumber - Byte Value that define which channel to read (ex 0,1,2,3)
        'ErrorDescription - could be accessed for error description 
        'If error return -> Read ErrorDescription, ReadStatus, WriteStatus

        If VirtualMode Then
            Get_Excitation = 0
            Exit Function
        End If

        ErrorDescription = ""

        Get_Excitation = ""

        Call Get_Version_of_Board(DeviceHandle)

        If WriteStatus <> "Finished" Then Get_Excitation = "Error" : Exit Function
        If ReadStatus <> "Finished" Then Get_Excitation = "Error" : Exit Function

        Select Case TypeofBoardValue
            Case 16
                MemoryLocation1 = 152

                Call Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                    ' The raw byte is returned as decimal text, "0" to "255".
                    Get_Excitation = Data3
                Else : Get_Excitation = "Error"
                End If

            Case Else
                ErrorDescription = "Invalid Type of Board"
                Get_Excitation = "Error"

        End Select

    End Function

    ''' <summary>
    ''' Board type 16 only: the Data3 byte of location 154, returned as decimal text, or "Error" if
    ''' either status is not "Finished".
    ''' </summary>
    Public Function Get_Analog_Voltage_Output(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String

        'This function is to be used for getting the Analog_Voltage_Output 
        'Input Variable - DeviceHandle - Device handle that defines the specific Device needed to be readData
        'Input Variable - ChannelNumber - Byte Value that define which channel to read (ex 0,1,2,3)
        'ErrorDescription - could be accessed for error description 
        'If error return -> Read ErrorDescription, ReadStatus, WriteStatus

        If VirtualMode Then
            Get_Analog_Voltage_Output = 0
            Exit Function
        End If

        ErrorDescription = ""

        Get_Analog_Voltage_Output = ""

        Call Get_Version_of_Board(DeviceHandle)

        If WriteStatus <> "Finished" Then Get_Analog_Voltage_Output = "Error" : Exit Function
        If ReadStatus <> "Finished" Then Get_Analog_Voltage_Output = "Error" : Exit Function

        Select Case TypeofBoardValue
            Case 16
                MemoryLocation1 = 154

                Call Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                    Get_Analog_Voltage_Output = Data3
                Else : Get_Analog_Voltage_Output = "Error"
                End If

            Case Else
                ErrorDescription = "Invalid Type of Board"
                Get_Analog_Voltage_Output = "Error"

        End Select

    End Function

    ''' <summary>
    ''' Board type 16 only: the Data3 byte of location 156. This is the highest address any getter
    ''' here reads.
    ''' </summary>
    Public Function Get_Gain_Switch(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String

        'This function is to be used for getting the Gain_Switch 
        'Input Variable - DeviceHandle - Device handle that defines the specific Device needed to be readData
        'Input Variable - ChannelNumber - Byte Value that define which channel to read (ex 0,1,2,3)
        'ErrorDescription - could be accessed for error description 
        'If error return -> Read ErrorDescription, ReadStatus, WriteStatus

        If VirtualMode Then
            Get_Gain_Switch = 0
            Exit Function
        End If

        ErrorDescription = ""

        Get_Gain_Switch = ""

        Call Get_Version_of_Board(DeviceHandle)

        If WriteStatus <> "Finished" Then Get_Gain_Switch = "Error" : Exit Function
        If ReadStatus <> "Finished" Then Get_Gain_Switch = "Error" : Exit Function

        Select Case TypeofBoardValue
            Case 16
                MemoryLocation1 = 156

                Call Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                    ' The byte's decimal text is returned as read; no mask is applied, so any
                    ' value from "0" to "255" can come back.
                    Get_Gain_Switch = Data3
                Else : Get_Gain_Switch = "Error"
                End If

            Case Else
                ErrorDescription = "Invalid Type of Board"
                Get_Gain_Switch = "Error"

        End Select

    End Function

End Class
