' Talks to a sensor interface board identified by a handle string. Each public routine first asks
' the board for its version and type. It then either writes configuration values into board
' registers, or sends a request packet and decodes the reply. Results come back as strings: a
' number, converted implicitly under Option Strict Off, on success, and "Error" on failure, with
' ErrorDescription holding a message for range and board-type rejections. All routines work
' through the class's shared scratch fields (status strings, packet fields, HighByte/LowByte, Data
' bytes), so two calls running at once on one instance would overwrite each other's state. When
' VirtualMode is set, every routine returns immediately without using the device.
Option Strict Off
Option Explicit On

Imports System.Threading.Thread
Imports System.Timers
Imports System.Runtime.InteropServices
Partial Public Class USB_DLL

    ''' <summary>
    ''' Builds a configuration word from the board's current cross-talk, calibration-type and
    ''' active-channel settings plus the new page, so only the page bits change. On board 9 the
    ''' settings are read from, and the word written to, channel ChannelNumber. Returns "0" on
    ''' success.
    ''' </summary>
    Public Function Set_Active_Page_Number(ByVal DeviceHandle As String, ByVal ActivePageNumber As Integer, Optional ByVal ChannelNumber As Byte = 0) As String 'This sub set the active EEPROM page for FC22. All calibration values will be stored in page 0 of EEPROM
        ' In virtual mode the integer 0 becomes the string "0", the same as a real success.
        If VirtualMode Then
            Set_Active_Page_Number = 0
            Exit Function
        End If
        ErrorDescription = ""
        Set_Active_Page_Number = ""
        ' Pages 0 to 7 fit in the low three bits of the word built below, under the channel-count
        ' field at 16.
        If ActivePageNumber >= 0 And ActivePageNumber <= 7 Then
        Else
            ErrorDescription = "Invalid Active Page Number"
            Set_Active_Page_Number = "Error"
            Exit Function
        End If
        ' The board type and both status fields are read after this call; if the query did not
        ' finish, nothing is written.
        Call Get_Version_of_Board(DeviceHandle)
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
        Else
            Set_Active_Page_Number = "Error"
            Exit Function
        End If
        ' Only board types 9, 11 and 14 have an active page; all other types are rejected with a
        ' message.
        Select Case TypeofBoardValue
            Case 9
                ' Each getter returns "Error" on failure, and the routine stops before any write,
                ' so the board is never sent a half-built word.
                CrossTalk = Get_CrossTalk(DeviceHandle, ChannelNumber)
                If CrossTalk = "Error" Then
                    Set_Active_Page_Number = "Error"
                    Exit Function
                End If
                NumberOfActiveChannels = Get_Number_of_Active_Channels(DeviceHandle, ChannelNumber)
                If NumberOfActiveChannels = "Error" Then
                    Set_Active_Page_Number = "Error"
                    Exit Function
                End If
                TypeOfCalibration = Get_Type_of_Calibration(DeviceHandle, ChannelNumber)
                If TypeOfCalibration = "Error" Then
                    Set_Active_Page_Number = "Error"
                    Exit Function
                End If
                ' Packs the fields into one byte. For example, cross-talk 1, calibration 0,
                ' channels 2 and page 3 give 128 + 0 + 32 + 3 = 163. The sum has to stay within 0
                ' to 255 to fit the Byte field.
                HighByte = CrossTalk * 128 + TypeOfCalibration * 64 + NumberOfActiveChannels * 16 + ActivePageNumber
                ' Board 9 takes the word through a channel register at 127 on the requested
                ' channel.
                Call Write_Channel_Register(DeviceHandle, ChannelNumber, 127, HighByte)
            Case 11, 14
                CrossTalk = Get_CrossTalk(DeviceHandle, 0)
                If CrossTalk = "Error" Then
                    Set_Active_Page_Number = "Error"
                    Exit Function
                End If
                NumberOfActiveChannels = Get_Number_of_Active_Channels(DeviceHandle, 0)
                If NumberOfActiveChannels = "Error" Then
                    Set_Active_Page_Number = "Error"
                    Exit Function
                End If
                TypeOfCalibration = Get_Type_of_Calibration(DeviceHandle, 0)
                If TypeOfCalibration = "Error" Then
                    Set_Active_Page_Number = "Error"
                    Exit Function
                End If
                ' Boards 11 and 14 also need the voltage-output setting, because their register
                ' holds two bytes and the page byte shares it.
                VoltageOutput = Get_Voltage_Output(DeviceHandle, 0)
                If VoltageOutput = "Error" Then
                    Set_Active_Page_Number = "Error"
                    Exit Function
                End If
                HighByte = CrossTalk * 128 + TypeOfCalibration * 64 + NumberOfActiveChannels * 16 + ActivePageNumber
                LowByte = VoltageOutput
                ' Writes the page byte as the high half and the voltage-output value as the low
                ' half of the EEPROM word at 126, so the voltage setting is written back
                ' unchanged.
                Call Write_EEPROM_Register(DeviceHandle, 126, HighByte, LowByte)
            Case Else
                ErrorDescription = "Invalid Type of Board"
                Set_Active_Page_Number = "Error"
                Exit Function
        End Select
        ' Checked after the board-specific write, so a failed write returns "Error".
        If WriteStatus <> "Finished" Then
            Set_Active_Page_Number = "Error"
            Exit Function
        End If
        If ReadStatus <> "Finished" Then
            Set_Active_Page_Number = "Error"
            Exit Function
        End If
        Set_Active_Page_Number = 0
    End Function

    ''' <summary>
    ''' Stores the six MAC bytes as three two-byte EEPROM words at 128, 130 and 132. Only board type
    ''' 13 is accepted. Returns "0" on success.
    ''' </summary>
    Public Function Set_Destination_MAC_Address(ByVal DeviceHandle As String, ByVal Address1 As Byte, ByVal Address2 As Byte, ByVal Address3 As Byte, ByVal Address4 As Byte, ByVal Address5 As Byte, ByVal Address6 As Byte, Optional ByVal ChannelNumber As Byte = 0) As String 'Set Destination MAC address for Ethernet
        If VirtualMode Then
            Set_Destination_MAC_Address = 0
            Exit Function
        End If
        ErrorDescription = ""
        Set_Destination_MAC_Address = ""
        Call Get_Version_of_Board(DeviceHandle)
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
        Else
            Set_Destination_MAC_Address = "Error"
            Exit Function
        End If
        Select Case TypeofBoardValue
            Case 13
                ' Within each pair, the even-numbered address byte goes in the high half and the
                ' odd-numbered one in the low half. For example, Address1 = 1 and Address2 = 2
                ' write high 2, low 1 at 128.
                HighByte = Address2
                LowByte = Address1
                Call Write_EEPROM_Register(DeviceHandle, 128, HighByte, LowByte)
                HighByte = Address4
                LowByte = Address3
                Call Write_EEPROM_Register(DeviceHandle, 130, HighByte, LowByte)
                HighByte = Address6
                LowByte = Address5
                Call Write_EEPROM_Register(DeviceHandle, 132, HighByte, LowByte)
            Case Else
                ErrorDescription = "Invalid Type of Board"
                Set_Destination_MAC_Address = "Error"
                Exit Function
        End Select
        ' The status fields are checked once, after all three writes.
        If WriteStatus <> "Finished" Then
            Set_Destination_MAC_Address = "Error"
            Exit Function
        End If
        If ReadStatus <> "Finished" Then
            Set_Destination_MAC_Address = "Error"
            Exit Function
        End If
        Set_Destination_MAC_Address = 0
    End Function

    ''' <summary>
    ''' Stores the four IP bytes as two EEPROM words at 134 and 136, using the same byte pairing as
    ''' the MAC routine. Only board type 13 is accepted.
    ''' </summary>
    Public Function Set_Destination_IP_Address(ByVal DeviceHandle As String, ByVal Address1 As Byte, ByVal Address2 As Byte, ByVal Address3 As Byte, ByVal Address4 As Byte, Optional ByVal ChannelNumber As Byte = 0) As String 'Set Destination IP address for Ethernet
        If VirtualMode Then
            Set_Destination_IP_Address = 0
            Exit Function
        End If
        ErrorDescription = ""
        Set_Destination_IP_Address = ""
        Call Get_Version_of_Board(DeviceHandle)
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
        Else
            Set_Destination_IP_Address = "Error"
            Exit Function
        End If
        Select Case TypeofBoardValue
            Case 13
                HighByte = Address2
                LowByte = Address1
                Call Write_EEPROM_Register(DeviceHandle, 134, HighByte, LowByte)
                HighByte = Address4
                LowByte = Address3
                Call Write_EEPROM_Register(DeviceHandle, 136, HighByte, LowByte)
            Case Else
                ErrorDescription = "Invalid Type of Board"
                Set_Destination_IP_Address = "Error"
                Exit Function
        End Select
        If WriteStatus <> "Finished" Then
            Set_Destination_IP_Address = "Error"
            Exit Function
        End If
        If ReadStatus <> "Finished" Then
            Set_Destination_IP_Address = "Error"
            Exit Function
        End If
        Set_Destination_IP_Address = 0
    End Function

    ''' <summary>
    ''' Stores a 16-bit port in the EEPROM word at 138 on board type 13. The range check runs before
    ''' any device traffic.
    ''' </summary>
    Public Function Set_Destination_Port_Number(ByVal DeviceHandle As String, ByVal PortNumber As Integer, Optional ByVal ChannelNumber As Byte = 0) As String 'Set Destination Port number for Ethernet
        If VirtualMode Then
            Set_Destination_Port_Number = 0
            Exit Function
        End If
        ErrorDescription = ""
        Set_Destination_Port_Number = ""
        ' Rejects anything outside 0 to 65535, so the two masks below capture the whole value.
        If PortNumber >= 0 And PortNumber <= 65535 Then
        Else
            ErrorDescription = "Invalid Port Number"
            Set_Destination_Port_Number = "Error"
            Exit Function
        End If
        ' The port's low 8 bits go into HighByte and its upper 8 bits into LowByte. For example,
        ' 5000 (&H1388) gives HighByte 136 (&H88) and LowByte 19 (&H13).
        HighByte = PortNumber And &HFF
        LowByte = (PortNumber And &HFF00) \ 256
        Call Get_Version_of_Board(DeviceHandle)
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
        Else
            Set_Destination_Port_Number = "Error"
            Exit Function
        End If
        Select Case TypeofBoardValue
            Case 13
                Call Write_EEPROM_Register(DeviceHandle, 138, HighByte, LowByte)
            Case Else
                ErrorDescription = "Invalid Type of Board"
                Set_Destination_Port_Number = "Error"
                Exit Function
        End Select
        If WriteStatus <> "Finished" Then
            Set_Destination_Port_Number = "Error"
            Exit Function
        End If
        If ReadStatus <> "Finished" Then
            Set_Destination_Port_Number = "Error"
            Exit Function
        End If
        Set_Destination_Port_Number = 0
    End Function

    ''' <summary>
    ''' Stores the board's own IP address in the EEPROM words at 146 and 148, with the same pairing
    ''' as the destination address. Only board type 13 is accepted.
    ''' </summary>
    Public Function Set_Source_IP_Address(ByVal DeviceHandle As String, ByVal Address1 As Byte, ByVal Address2 As Byte, ByVal Address3 As Byte, ByVal Address4 As Byte, Optional ByVal ChannelNumber As Byte = 0) As String 'Set Source IP address for Ethernet
        If VirtualMode Then
            Set_Source_IP_Address = 0
            Exit Function
        End If
        ErrorDescription = ""
        Set_Source_IP_Address = ""
        Call Get_Version_of_Board(DeviceHandle)
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
        Else
            Set_Source_IP_Address = "Error"
            Exit Function
        End If
        Select Case TypeofBoardValue
            Case 13
                HighByte = Address2
                LowByte = Address1
                Call Write_EEPROM_Register(DeviceHandle, 146, HighByte, LowByte)
                HighByte = Address4
                LowByte = Address3
                Call Write_EEPROM_Register(DeviceHandle, 148, HighByte, LowByte)
            Case Else
                ErrorDescription = "Invalid Type of Board"
                Set_Source_IP_Address = "Error"
                Exit Function
        End Select
        If WriteStatus <> "Finished" Then
            Set_Source_IP_Address = "Error"
            Exit Function
        End If
        If ReadStatus <> "Finished" Then
            Set_Source_IP_Address = "Error"
            Exit Function
        End If
        Set_Source_IP_Address = 0
    End Function

    ''' <summary>
    ''' Same byte split and checks as Set_Destination_Port_Number, but writes the EEPROM word at
    ''' 150.
    ''' </summary>
    Public Function Set_Source_Port_Number(ByVal DeviceHandle As String, ByVal PortNumber As Integer, Optional ByVal ChannelNumber As Byte = 0) As String 'Set Source Port number for Ethernet
        If VirtualMode Then
            Set_Source_Port_Number = 0
            Exit Function
        End If
        ErrorDescription = ""
        Set_Source_Port_Number = ""
        If PortNumber >= 0 And PortNumber <= 65535 Then
        Else
            ErrorDescription = "Invalid Port Number"
            Set_Source_Port_Number = "Error"
            Exit Function
        End If
        ' For example, port 80 gives HighByte 80 and LowByte 0.
        HighByte = PortNumber And &HFF
        LowByte = (PortNumber And &HFF00) \ 256
        Call Get_Version_of_Board(DeviceHandle)
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
        Else
            Set_Source_Port_Number = "Error"
            Exit Function
        End If
        Select Case TypeofBoardValue
            Case 13
                Call Write_EEPROM_Register(DeviceHandle, 150, HighByte, LowByte)
            Case Else
                ErrorDescription = "Invalid Type of Board"
                Set_Source_Port_Number = "Error"
                Exit Function
        End Select
        If WriteStatus <> "Finished" Then
            Set_Source_Port_Number = "Error"
            Exit Function
        End If
        If ReadStatus <> "Finished" Then
            Set_Source_Port_Number = "Error"
            Exit Function
        End If
        Set_Source_Port_Number = 0
    End Function

    ''' <summary>
    ''' Zeroes three consecutive memory locations whose addresses depend on the board type: 128 to
    ''' 130 on board 8, and 45 to 47 on boards 11 and 14. Returns "0" on success.
    ''' </summary>
    Public Function Reset_Angle(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String 'Reset Angle for Rotary Sensor
        If VirtualMode Then
            Reset_Angle = 0
            Exit Function
        End If
        ErrorDescription = ""
        Reset_Angle = ""
        Call Get_Version_of_Board(DeviceHandle)
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
        Else
            Reset_Angle = "Error"
            Exit Function
        End If
        Select Case TypeofBoardValue
            Case 8
                MemoryLocation1 = 128
                MemoryLocation2 = 129
                MemoryLocation3 = 130
            Case 11, 14
                MemoryLocation1 = 45
                MemoryLocation2 = 46
                MemoryLocation3 = 47
            Case Else
                ErrorDescription = "Invalid Type of Board"
                Reset_Angle = "Error"
                Exit Function
        End Select
        ' All three clears are sent before the status fields are checked, so only the status after
        ' the final write decides the result.
        Call Write_Memory_Register(DeviceHandle, MemoryLocation1, 0)
        Call Write_Memory_Register(DeviceHandle, MemoryLocation2, 0)
        Call Write_Memory_Register(DeviceHandle, MemoryLocation3, 0)
        If WriteStatus <> "Finished" Then
            Reset_Angle = "Error"
            Exit Function
        End If
        If ReadStatus <> "Finished" Then
            Reset_Angle = "Error"
            Exit Function
        End If
        Reset_Angle = 0
    End Function

    ''' <summary>
    ''' Sends the offset request and decodes the reply. In virtual mode it returns
    ''' VirtualOffsetValue.
    ''' </summary>
    Public Function Get_Offset_Value(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String 'Get offset reading for strain gage device
        If VirtualMode Then
            Get_Offset_Value = VirtualOffsetValue
            Exit Function
        End If
        ErrorDescription = ""
        Get_Offset_Value = ""
        Call Get_Version_of_Board(DeviceHandle)
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
        Else
            Get_Offset_Value = "Error"
            Exit Function
        End If
        ' Set before any packet routine runs, so the following packet calls use this device.
        FT_Handle = DeviceHandle
        ' Advances the packet counter before the fields are filled; the new number is both sent
        ' and expected back.
        Call NextPacketNumber()
        Select Case TypeofBoardValue
            ' Board 9 uses a five-byte request with the channel byte and command &H50. Other
            ' boards use a four-byte request with command &H40 and leave Channel as it was.
            Case 9
                PacketNumber = PacketNumber
                PacketSize = 5
                Command = &H50
                Channel = ChannelNumber
                EndOfPacket = &HAA
                ' The reply is matched against this number, an 8-byte size and the same command
                ' that was sent.
                PacketNumberReceived = PacketNumber
                PacketSizeReceived = 8
                CommandReceived = &H50

                Call WritePacket(True)
            Case Else
                PacketNumber = PacketNumber
                PacketSize = 4
                Command = &H40
                EndOfPacket = &HAA
                PacketNumberReceived = PacketNumber
                PacketSizeReceived = 8
                CommandReceived = &H40

                Call WritePacket(False)
        End Select

        If WriteStatus <> "Finished" Then
            Get_Offset_Value = "Error"
            Exit Function
        End If

        'if the write of the packet was successful then try to read
        ' Try another 10 times to read 
        Call ReadPacket(10)

        If ReadStatus <> "Finished" Then
            Get_Offset_Value = "Error"
            Exit Function
        End If

        ' Board 9 replies with a 24-bit big-endian value in Data2 to Data4. For example, bytes 1,
        ' 2 and 3 give 65536 + 512 + 3 = 66051. The Double literals keep the Byte products from
        ' overflowing. Other boards hand all four bytes to Calculate_ADC_Value.
        Select Case TypeofBoardValue
            Case 9
                Get_Offset_Value = Data2 * 65536.0 + Data3 * 256.0 + Data4
            Case Else
                Get_Offset_Value = Calculate_ADC_Value(Data1, Data2, Data3, Data4)
        End Select
    End Function

    ''' <summary>
    ''' Same request-and-decode sequence as Get_Offset_Value, with commands &amp;H51 for board 9 and
    ''' &amp;H41 for other boards. In virtual mode it returns VirtualFullscaleValue.
    ''' </summary>
    Public Function Get_Fullscale_Value(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String 'Get fullscale reading for strain gage device
        If VirtualMode Then
            Get_Fullscale_Value = VirtualFullscaleValue
            Exit Function
        End If
        ErrorDescription = ""
        Get_Fullscale_Value = ""
        Call Get_Version_of_Board(DeviceHandle)
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
        Else
            Get_Fullscale_Value = "Error"
            Exit Function
        End If
        ' Binds this device for the packet routines before the counter is advanced.
        FT_Handle = DeviceHandle
        Call NextPacketNumber()
        Select Case TypeofBoardValue
            Case 9
                PacketNumber = PacketNumber
                PacketSize = 5
                Command = &H51
                Channel = ChannelNumber
                EndOfPacket = &HAA
                PacketNumberReceived = PacketNumber
                PacketSizeReceived = 8
                CommandReceived = &H51

                Call WritePacket(True)
            Case Else
                PacketNumber = PacketNumber
                PacketSize = 4
                Command = &H41
                EndOfPacket = &HAA
                PacketNumberReceived = PacketNumber
                PacketSizeReceived = 8
                CommandReceived = &H41

                Call WritePacket(False)
        End Select

        If WriteStatus <> "Finished" Then
            Get_Fullscale_Value = "Error"
            Exit Function
        End If

        'if the write of the packet was successful then try to read
        ' Try another 10 times to read 
        Call ReadPacket(10)

        If ReadStatus <> "Finished" Then
            Get_Fullscale_Value = "Error"
            Exit Function
        End If

        ' Decoded the same way as the offset: a 24-bit value for board 9, Calculate_ADC_Value for
        ' others.
        Select Case TypeofBoardValue
            Case 9
                Get_Fullscale_Value = Data2 * 65536.0 + Data3 * 256.0 + Data4
            Case Else
                Get_Fullscale_Value = Calculate_ADC_Value(Data1, Data2, Data3, Data4)
        End Select
    End Function

    ''' <summary>
    ''' Returns one live reading using commands &amp;H52 for board 9 and &amp;H42 for other boards,
    ''' with the same packet matching and decoding as the offset and full-scale routines.
    ''' </summary>
    Public Function Normal_Data_Request(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String
        If VirtualMode Then
            ' The simulated reading sits midway between offset and full scale. For example, offset
            ' 1000 and full scale 3000 give (3000 - 1000) * 0.5 + 1000 = 2000.
            Normal_Data_Request = (VirtualFullscaleValue - VirtualOffsetValue) * (1 / 2) + VirtualOffsetValue
            Exit Function
        End If
        ErrorDescription = ""
        Normal_Data_Request = ""
        Call Get_Version_of_Board(DeviceHandle)
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
        Else
            Normal_Data_Request = "Error"
            Exit Function
        End If
        ' Binds this device for the packet routines, as in the other read routines.
        FT_Handle = DeviceHandle
        Call NextPacketNumber()
        Select Case TypeofBoardValue
            Case 9
                PacketNumber = PacketNumber
                PacketSize = 5
                Command = &H52
                Channel = ChannelNumber
                EndOfPacket = &HAA
                PacketNumberReceived = PacketNumber
                PacketSizeReceived = 8
                CommandReceived = &H52

                Call WritePacket(True)
            Case Else
                PacketNumber = PacketNumber
                PacketSize = 4
                Command = &H42
                EndOfPacket = &HAA
                PacketNumberReceived = PacketNumber
                PacketSizeReceived = 8
                CommandReceived = &H42

                Call WritePacket(False)
        End Select

        ' A failed send returns "Error" without attempting any read.
        If WriteStatus <> "Finished" Then
            Normal_Data_Request = "Error"
            Exit Function
        End If

        'if the write of the packet was successful then try to read
        ' Try another 10 times to read 
        Call ReadPacket(10)

        If ReadStatus <> "Finished" Then
            Normal_Data_Request = "Error"
            Exit Function
        End If

        ' Same reply decoding as the offset and full-scale routines; the result is returned as a
        ' string.
        Select Case TypeofBoardValue
            Case 9
                Normal_Data_Request = Data2 * 65536.0 + Data3 * 256.0 + Data4
            Case Else
                Normal_Data_Request = Calculate_ADC_Value(Data1, Data2, Data3, Data4)
        End Select
    End Function

End Class
