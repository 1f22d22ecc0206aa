' Configures a USB measurement board by sending one command packet at a time through shared packet
' fields and checking the board's reply. The packet setters follow a fixed order: return "0" at
' once in virtual mode, range-check the input where there is one, call Get_Version_of_Board and
' require both WriteStatus and ReadStatus to be "Finished", accept or reject the board by
' TypeofBoardValue, point FT_Handle at the handle, fill the outgoing and expected-reply fields,
' then call WritePacket and ReadPacket. Sensitivity, bridge resistance and direction are written
' as EEPROM or channel registers instead, and the companion value in the same register is read
' first so it is written back unchanged. Board type 9 uses a channel-addressed packet form, and
' every method returns "0" or "Error".
Option Explicit On

Partial Public Class USB_DLL

#Region "FUNCTIONS"

    'Set Load Switch Function
    '
    'Description:   Sets the Load Switch setting
    'Inputs:        DeviceHandle, SimulatedLoad and ChannelNumber (4 channels) 
    '               Address(0 to 255)
    'Outputs:       Error if the function failed, 0 if succeeded
    'Notes:         None

    Public Function Set_Load_Switch(ByVal DeviceHandle As String, ByVal SimulatedLoad As Integer, Optional ByVal ChannelNumber As Byte = 0) As String

        If (VirtualMode = True) Then
            ' Integer 0 becomes the string "0" because the function returns String; this is the
            ' same success value the real path returns.
            Return (0)
        End If

        '***Clear out all of the old data
        ErrorDescription = ""
        Set_Load_Switch = ""

        '***Check to make sure all of the inputs are in a valid range
        If ((SimulatedLoad >= 0) And
            (SimulatedLoad <= 255)) Then
        Else
            ErrorDescription = "Invalid Simulated Load"
            Return ("Error")
        End If

        '***Before writing, want to make sure read and write are both
        '   completed.  This comes first, so it can be part of the
        '   main application but still have this error check
        Get_Version_of_Board(DeviceHandle)
        ' The board query must leave both statuses "Finished". Otherwise the call returns "Error"
        ' with an empty ErrorDescription, and no packet is built or sent.
        If ((WriteStatus = "Finished") And (ReadStatus = "Finished")) Then
        Else
            Return ("Error")
        End If

        '***Determine if this is the right device to use this command
        Select Case TypeofBoardValue
            ' Accepted types are 0-6, 10-13 and 16. Types 7, 8, 9, 14 and 15 are rejected, so this
            ' command has no Mux channel form.
            Case 0, 1, 2, 3, 4, 5, 6, 10, 11, 12, 13, 16
                'The device works for this command
            Case Else
                '***Outputs an error message if the device is not correct
                ErrorDescription = "Invalid Type of Board"
                ' Rejection happens after the board query but before FT_Handle is changed or any
                ' packet field is touched.
                Return ("Error")
        End Select

        '***Specify which programmers will be used for the Read and
        '   Write functions (FTD2XX.dll)
        FT_Handle = DeviceHandle

        '***Setup packet for sending***
        '***Gets the next packet number(will increment each time this
        '   subroutine is called and reset to 0 when it reaches 255
        '   (FTD2XX.dll)
        NextPacketNumber()
        '***next packet number needs to be not the next value, but
        '   what is was when the function was called
        PacketNumber = PacketNumber
        '***Size = packet + size + checksum + end of packet)
        PacketSize = 5
        ' Command 39 carries a single data byte, which makes the packet size 5. SimulatedLoad fits
        ' into Data1 because the range check above limits it to 0-255.
        Command = 39
        Data1 = SimulatedLoad
        EndOfPacket = 170

        '***Sets up the received packet so that the successful return
        '   of the command can be evaluated
        PacketNumberReceived = PacketNumber
        PacketSizeReceived = 4
        ' The acknowledgement must be 4 bytes long, carry command 1 and repeat the packet number
        ' just sent.
        CommandReceived = 1

        '***Writes the assembled packet to the USB device    
        '***False indicates that only the PIC is going to read
        '   the packet (as opposed to writing it to the EEPROM
        '   ultimately too)  (FTD2XX.dll)
        WritePacket(False)

        '***The write status will tell whether the packet 
        '   finished properly   (FTD2XX.dll)
        '***Will return error if the computer is unable
        '   to write the packet to the USB device
        If (WriteStatus <> "Finished") Then
            ' A failed write stops here, so there is no wait for a reply.
            Return ("Error")
        End If

        '***Waits up to 300 ms for the returning packet from the
        '   USB board  (FTD2XX.dll)
        ReadPacket(300)
        ' A reply that does not arrive within 300 ms, or does not match the expected fields, fails
        ' the whole call.
        If (ReadStatus <> "Finished") Then
            Return ("Error")
        End If

        ' Reaching here means both the write and the acknowledgement passed. The 0 becomes "0".
        Return (0)

    End Function

    'Set Number of Loading Points Function
    '
    'Description:   Sets the Number of Loading Points
    'Inputs:     DeviceHandle, Number Of Loading Points and ChannelNumber(1:top, 2:bottom) 
    '               Address(0 to 255)
    'Outputs:       Error if the function failed, 0 if succeeded
    'Notes:         None

    Public Function Set_Number_of_Loading_Points(ByVal DeviceHandle As String, ByVal NumberOfLoadingPoints As Integer, Optional ByVal ChannelNumber As Byte = 0) As String

        ' Same virtual-mode shortcut as the other setters: there is no range check and nothing is
        ' recorded.
        If (VirtualMode = True) Then
            Return (0)
        End If

        '***Clear out all of the old data
        ErrorDescription = ""
        Set_Number_of_Loading_Points = ""

        '***Check to make sure all of the inputs are in a valid range
        If ((NumberOfLoadingPoints >= 0) And
            (NumberOfLoadingPoints <= 255)) Then
        Else
            ErrorDescription = "Invalid Number Of Loading Points"
            Return ("Error")
        End If

        '***Before writing, want to make sure read and write are both
        '   completed.  This comes first, so it can be part of the
        '   main application but still have this error check
        Get_Version_of_Board(DeviceHandle)
        If ((WriteStatus = "Finished") And (ReadStatus = "Finished")) Then
        Else
            Return ("Error")
        End If

        '***Determine if this is the right device to use this command
        Select Case TypeofBoardValue
            ' Types 0 through 14 and 16 are accepted; 15 and any type above 16 are rejected.
            Case 0 To 14, 16
                'The device works for this command
            Case Else
                '***Outputs an error message if the device is not correct
                ErrorDescription = "Invalid Type of Board"
                Return ("Error")
        End Select

        '***Specify which programmers will be used for the Read and
        '   Write functions (FTD2XX.dll)
        FT_Handle = DeviceHandle

        '***Setup packet for sending***
        '***Gets the next packet number(will increment each time this
        '   subroutine is called and reset to 0 when it reaches 255
        '   (FTD2XX.dll)
        NextPacketNumber()
        ' Type 9 gets a 6-byte packet that carries ChannelNumber and command 56, written with
        ' WritePacket(True). Every other type sends the 5-byte command 40 with WritePacket(False).
        Select Case TypeofBoardValue
            Case 9      '9 Mux
                '***next packet number needs to be not the next value, but
                '   what is was when the function was called
                PacketNumber = PacketNumber
                '***Size = packet + size + checksum + end of packet)
                PacketSize = 6
                Command = 56
                ' ChannelNumber is sent without a range check, so the default 0 goes out
                ' unchanged.
                Channel = ChannelNumber
                ' This is the parameter, already limited to 0-255 above, not the class field of
                ' the same name.
                Data1 = NumberOfLoadingPoints
                EndOfPacket = 170

                '***Sets up the received packet so that the successful return
                '   of the command can be evaluated
                PacketNumberReceived = PacketNumber
                PacketSizeReceived = 4
                CommandReceived = 1

                '***Writes the assembled packet to the USB device    
                '***False indicates that only the PIC is going to read
                '   the packet (as opposed to writing it to the EEPROM
                '   ultimately too)  (FTD2XX.dll)
                WritePacket(True)
            Case Else
                '***next packet number needs to be not the next value, but
                '   what is was when the function was called
                PacketNumber = PacketNumber
                '***Size = packet + size + checksum + end of packet)
                PacketSize = 5
                Command = 40
                Data1 = NumberOfLoadingPoints
                EndOfPacket = 170

                '***Sets up the received packet so that the successful return
                '   of the command can be evaluated
                PacketNumberReceived = PacketNumber
                PacketSizeReceived = 4
                CommandReceived = 1

                '***Writes the assembled packet to the USB device    
                '***False indicates that only the PIC is going to read
                '   the packet (as opposed to writing it to the EEPROM
                '   ultimately too)  (FTD2XX.dll)
                WritePacket(False)
        End Select


        '***The write status will tell whether the packet 
        '   finished properly   (FTD2XX.dll)
        '***Will return error if the computer is unable
        '   to write the packet to the USB device
        If (WriteStatus <> "Finished") Then
            Return ("Error")
        End If

        '***Waits up to 300 ms for the returning packet from the
        '   USB board  (FTD2XX.dll)
        ReadPacket(300)
        ' Loading points use the same 300 ms acknowledgement wait as the load switch; only the two
        ' ADC setters wait longer.
        If (ReadStatus <> "Finished") Then
            Return ("Error")
        End If

        Return (0)

    End Function

    'Set ADC Configuration Function
    '
    'Description:   Sets the ADC Configuration
    'Inputs:        DeviceHandle and SamplingRate (2 to 15) 
    '               and ChannelNumber (0, 1, 2, 3)
    'Outputs:       Error if the function failed, 0 if succeeded
    'Notes:         Irrelevant

    Public Function Set_ADC_Configuration(ByVal DeviceHandle As String, ByVal SamplingRate As Byte, Optional ByVal ChannelNumber As Byte = 0) As String

        'In the virtual mode, only updates the variable
        If (VirtualMode = True) Then
            ' SamplingRate is stored here before any range check or clamp, and nothing is sent to
            ' the device.
            VirtualSamplingRate = SamplingRate
            Return (0)
        End If

        '***Clear out all of the old data
        ErrorDescription = ""
        Set_ADC_Configuration = ""

        '***Check to make sure all of the inputs are in a valid range
        If ((SamplingRate >= 0) And
            (SamplingRate <= 15)) Then
        Else
            ' Values above 15 are rejected before the board is queried.
            ErrorDescription = "Invalid Sampling Rate"
            Return ("Error")
        End If

        '***Before writing, want to make sure read and write are both
        '   completed.  This comes first, so it can be part of the
        '   main application but still have this error check
        Get_Version_of_Board(DeviceHandle)
        If ((WriteStatus = "Finished") And (ReadStatus = "Finished")) Then
        Else
            Return ("Error")
        End If

        ' Type 12 boards accept a rate of at most 11, so a request of 12-15 is lowered to 11
        ' instead of being rejected. For example, 14 is sent as 11.
        If (TypeofBoardValue = 12) Then     'Joystick board
            If (SamplingRate > 11) Then
                SamplingRate = 11
            End If
        End If

        '***Determine if this is the right device to use this command
        '   and where stored in memory
        Select Case TypeofBoardValue
            ' ADC configuration address by board type: &H7A for type 0 and &H64 for the listed
            ' two-channel types. Types 5, 10, 15 and any other unlisted value fail here.
            Case 0                          'TMD
                MemoryLocation1 = &H7A
            Case 1, 2, 3, 4, 6, 7, 8, 9, 11, 12, 13, 14, 16     'any 2 channel
                MemoryLocation1 = &H64
            Case Else
                '***Outputs an error message if the device is not correct
                ErrorDescription = "Invalid Type of Board"
                Return ("Error")
        End Select

        '***Aquires information about the ADC Configuration.
        '   later replaces the sampling rate in the ADC variable
        '   so other settings (PGA) stay the same
        FT_Handle = DeviceHandle
        ' The current configuration is read before the write, and PGA_Setting is then used as the
        ' PGA part to keep. If this read does not return "Finished", nothing is written.
        If (Get_ADC_Configuration(MemoryLocation1, ChannelNumber) <> "Finished") Then
            Return ("Error")
        End If

        '***Setup packet for sending***
        '***Gets the next packet number(will increment each time this
        '   subroutine is called and reset to 0 when it reaches 255
        '   (FTD2XX.dll)
        NextPacketNumber()
        Select Case TypeofBoardValue
            ' Only the command, the channel byte and the WritePacket flag differ between the two
            ' branches; both build the same configuration byte.
            Case 9      '9 Mux
                '***next packet number needs to be not the next value, but
                '   what is was when the function was called
                PacketNumber = PacketNumber
                '***Size = packet + size + checksum + end of packet)
                PacketSize = 6
                ' The byte is PGA_Setting × 16 plus the rate, so the rate sits in the low four
                ' bits and the PGA value above them. A PGA value of "3" with rate 8 gives 3 × 16 +
                ' 8 = 56. The sum must stay within 0-255 to fit Data1.
                Command = 57
                Channel = ChannelNumber
                '***The value stored for the ADC configuration will be adjusted
                '   so only the sampling rate is changed, not the low pass 
                '   frequency or PGA setting (PGA * 16 + sampling rate)
                Data1 = CType(PGA_Setting, Double) * 16 + SamplingRate
                EndOfPacket = 170

                '***Sets up the received packet so that the successful return
                '   of the command can be evaluated
                PacketNumberReceived = PacketNumber
                PacketSizeReceived = 4
                CommandReceived = 1

                '***Writes the assembled packet to the USB device    
                '***False indicates that only the PIC is going to read
                '   the packet (as opposed to writing it to the EEPROM
                '   ultimately too)  (FTD2XX.dll)
                WritePacket(True)
            Case Else
                '***next packet number needs to be not the next value, but
                '   what is was when the function was called
                PacketNumber = PacketNumber
                '***Size = packet + size + checksum + end of packet)
                PacketSize = 5
                ' Same byte layout as the type 9 branch, but sent as command 41 without a channel
                ' byte.
                Command = 41
                '***The value stored for the ADC configuration will be adjusted
                '   so only the sampling rate is changed, not the low pass 
                '   frequency or PGA setting (PGA * 16 + sampling rate)
                Data1 = CType(PGA_Setting, Double) * 16 + SamplingRate
                EndOfPacket = 170

                '***Sets up the received packet so that the successful return
                '   of the command can be evaluated
                PacketNumberReceived = PacketNumber
                PacketSizeReceived = 4
                CommandReceived = 1

                '***Writes the assembled packet to the USB device    
                '***False indicates that only the PIC is going to read
                '   the packet (as opposed to writing it to the EEPROM
                '   ultimately too)  (FTD2XX.dll)
                WritePacket(False)
        End Select

        '***The write status will tell whether the packet 
        '   finished properly   (FTD2XX.dll)
        '***Will return error if the computer is unable
        '   to write the packet to the USB device
        If (WriteStatus <> "Finished") Then
            Return ("Error")
        End If

        '***Waits up to 2000 ms for the returning packet from the
        '   USB board - in this case it can take more than 300 ms
        '   to return the packet.(FTD2XX.dll)
        ReadPacket(2000)
        ' The ADC commands allow 2000 ms for the acknowledgement, compared with 300 ms for most
        ' other setters.
        If (ReadStatus <> "Finished") Then
            Return ("Error")
        End If

        Return (0)

    End Function

    'Set ADC Configuration2 Function
    '
    'Description:   Sets the ADC Configuration 
    'Inputs:        DeviceHandle and ADCConfiguration (0 to 255) 
    '               and ChannelNumber (0, 1, 2, 3)
    'Outputs:       Error if the function failed, 0 if succeeded
    'Notes:         Irrelevant

    Public Function Set_ADC_Configuration2(ByVal DeviceHandle As String, ByVal ADCConfiguration As Integer, Optional ByVal ChannelNumber As Byte = 0) As String

        ' Unlike Set_ADC_Configuration, virtual mode records nothing here.
        If (VirtualMode = True) Then
            Return (0)
        End If

        '***Clear out all of the old data
        ErrorDescription = ""
        Set_ADC_Configuration2 = ""

        '***Check to make sure all of the inputs are in a valid range
        If ((ADCConfiguration >= 0) And
            (ADCConfiguration <= 255)) Then
        Else
            ErrorDescription = "Invalid ADC Configuration"
            Return ("Error")
        End If

        '***Before writing, want to make sure read and write are both
        '   completed.  This comes first, so it can be part of the
        '   main application but still have this error check
        Get_Version_of_Board(DeviceHandle)
        If ((WriteStatus = "Finished") And (ReadStatus = "Finished")) Then
        Else
            Return ("Error")
        End If

        '***Determine if this is the right device to use this command
        Select Case TypeofBoardValue
            ' Every type from 0 to 16 except 12 and 15 passes the byte through unchanged; type 12
            ' is reshaped below.
            Case 0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 13, 14, 16
                'The device works for this command
            Case 12
                'The device works for this command - must change software 
                '   sampling rate because joystick cards have 0 to 10 values 
                '   for frequencies, other cards use 4, 6, 8, 10, 11 as
                '   only options.
                PGA_Setting = (ADCConfiguration And 112) / 16
                ' For type 12 the byte is split: mask 112 keeps bits 4-6 as the PGA value (after
                ' dividing by 16), mask 15 keeps bits 0-3 as the rate, and bit 7 is dropped. 200
                ' gives 64 / 16 = 4 and 8, rebuilt as 72. 93 gives 5 and 13, the rate clamps to
                ' 11, and the result is 91.
                Sampling_Rate_Setting = ADCConfiguration And 15
                ' Both parts are held as text, so they are converted to Double for the comparison
                ' and the rebuild.
                If (CType(Sampling_Rate_Setting, Double) > 11) Then
                    Sampling_Rate_Setting = "11"
                End If
                ' The rebuilt value overwrites the parameter, so Data1 below receives the reshaped
                ' byte.
                ADCConfiguration = CType(PGA_Setting, Double) * 16 + CType(Sampling_Rate_Setting, Double)
            Case Else
                '***Outputs an error message if the device is not correct
                ErrorDescription = "Invalid Type of Board"
                Return ("Error")
        End Select

        '***Specify which programmers will be used for the Read and
        '   Write functions (FTD2XX.dll)
        FT_Handle = DeviceHandle

        '***Setup packet for sending***
        '***Gets the next packet number(will increment each time this
        '   subroutine is called and reset to 0 when it reaches 255
        '   (FTD2XX.dll)
        NextPacketNumber()
        ' Type 9 uses command 57 with the channel byte and other types use command 41, as in
        ' Set_ADC_Configuration. Here, though, the whole byte comes from the caller and the
        ' current PGA is not read first.
        Select Case TypeofBoardValue
            Case 9      '9 Mux
                '***next packet number needs to be not the next value, but
                '   what is was when the function was called
                PacketNumber = PacketNumber
                '***Size = packet + size + checksum + end of packet)
                PacketSize = 6
                Command = 57
                Channel = ChannelNumber
                Data1 = ADCConfiguration
                EndOfPacket = 170

                '***Sets up the received packet so that the successful return
                '   of the command can be evaluated
                PacketNumberReceived = PacketNumber
                PacketSizeReceived = 4
                CommandReceived = 1

                '***Writes the assembled packet to the USB device    
                '***False indicates that only the PIC is going to read
                '   the packet (as opposed to writing it to the EEPROM
                '   ultimately too)  (FTD2XX.dll)
                WritePacket(True)
            Case Else
                '***next packet number needs to be not the next value, but
                '   what is was when the function was called
                PacketNumber = PacketNumber
                '***Size = packet + size + checksum + end of packet)
                PacketSize = 5
                Command = 41
                Data1 = ADCConfiguration
                EndOfPacket = 170

                '***Sets up the received packet so that the successful return
                '   of the command can be evaluated
                PacketNumberReceived = PacketNumber
                PacketSizeReceived = 4
                CommandReceived = 1

                '***Writes the assembled packet to the USB device    
                '***False indicates that only the PIC is going to read
                '   the packet (as opposed to writing it to the EEPROM
                '   ultimately too)  (FTD2XX.dll)
                WritePacket(False)
        End Select

        '***The write status will tell whether the packet 
        '   finished properly   (FTD2XX.dll)
        '***Will return error if the computer is unable
        '   to write the packet to the USB device
        If (WriteStatus <> "Finished") Then
            Return ("Error")
        End If

        '***Waits up to 2000 ms for the returning packet from the
        '   USB board - in this case it can take more than 300 ms
        '   to return the packet.   (FTD2XX.dll)
        ReadPacket(2000)
        ' This command waits 2000 ms for its acknowledgement, the same as Set_ADC_Configuration.
        If (ReadStatus <> "Finished") Then
            Return ("Error")
        End If

        Return (0)

    End Function

    'Set Average Setting Function
    '
    'Description:   Sets the Average Setting
    'Inputs:        DeviceHandle and AverageSetting (0 to 255) 
    '               and ChannelNumber (0, 1, 2, 3)
    'Outputs:       Error if the function failed, 0 if succeeded
    'Notes:         If it is a TMD board, ignored

    Public Function Set_Average_Setting(ByVal DeviceHandle As String, ByVal AverageSetting As Integer, Optional ByVal ChannelNumber As Byte = 0) As String

        If (VirtualMode = True) Then
            Return (0)
        End If

        '***Clear out all of the old data
        ErrorDescription = ""
        Set_Average_Setting = ""

        '***Check to make sure all of the inputs are in a valid range
        If ((AverageSetting >= 0) And
            (AverageSetting <= 255)) Then
        Else
            ErrorDescription = "Invalid Average Setting"
            Return ("Error")
        End If

        '***Before writing, want to make sure read and write are both
        '   completed.  This comes first, so it can be part of the
        '   main application but still have this error check
        Get_Version_of_Board(DeviceHandle)
        If ((WriteStatus = "Finished") And (ReadStatus = "Finished")) Then
        Else
            Return ("Error")
        End If

        '***Determine if this is the right device to use this command
        Select Case TypeofBoardValue
            ' Type 0 returns "0" without sending a packet, but only after the board query has
            ' already run and passed.
            Case 0
                'No error, simply doesn't set anything - no average setting
                'for the TMD (8-Channel) board
                Return (0)
            ' Types 1-14 and 16 reach the packet code; 15 and unlisted values return "Error".
            Case 1 To 14, 16
                'The device works for this command
            Case Else
                '***Outputs an error message if the device is not correct
                ErrorDescription = "Invalid Type of Board"
                Return ("Error")
        End Select

        '***Specify which programmers will be used for the Read and
        '   Write functions (FTD2XX.dll)
        FT_Handle = DeviceHandle

        '***Setup packet for sending***
        '***Gets the next packet number(will increment each time this
        '   subroutine is called and reset to 0 when it reaches 255
        '   (FTD2XX.dll)
        NextPacketNumber()
        Select Case TypeofBoardValue
            ' Type 9 sends command 58 with its channel byte through WritePacket(True); other types
            ' send command 42 with WritePacket(False).
            Case 9      '9 Mux
                '***next packet number needs to be not the next value, but
                '   what is was when the function was called
                PacketNumber = PacketNumber
                '***Size = packet + size + checksum + end of packet)
                PacketSize = 6
                Command = 58
                Channel = ChannelNumber
                Data1 = AverageSetting
                EndOfPacket = 170

                '***Sets up the received packet so that the successful return
                '   of the command can be evaluated
                PacketNumberReceived = PacketNumber
                PacketSizeReceived = 4
                CommandReceived = 1

                '***Writes the assembled packet to the USB device    
                '***False indicates that only the PIC is going to read
                '   the packet (as opposed to writing it to the EEPROM
                '   ultimately too)  (FTD2XX.dll)
                WritePacket(True)
            Case Else
                '***next packet number needs to be not the next value, but
                '   what is was when the function was called
                PacketNumber = PacketNumber
                '***Size = packet + size + checksum + end of packet)
                PacketSize = 5
                Command = 42
                Data1 = AverageSetting
                EndOfPacket = 170

                '***Sets up the received packet so that the successful return
                '   of the command can be evaluated
                PacketNumberReceived = PacketNumber
                PacketSizeReceived = 4
                CommandReceived = 1

                '***Writes the assembled packet to the USB device    
                '***False indicates that only the PIC is going to read
                '   the packet (as opposed to writing it to the EEPROM
                '   ultimately too)  (FTD2XX.dll)
                WritePacket(False)
        End Select

        '***The write status will tell whether the packet 
        '   finished properly   (FTD2XX.dll)
        '***Will return error if the computer is unable
        '   to write the packet to the USB device
        If (WriteStatus <> "Finished") Then
            Return ("Error")
        End If

        '***Waits up to 300 ms for the returning packet from the
        '   USB board (FTD2XX.dll)
        ReadPacket(300)
        If (ReadStatus <> "Finished") Then
            Return ("Error")
        End If

        Return (0)

    End Function

    'Set Voltage Output Function
    '
    'Description:   Sets the Voltage Output
    'Inputs:     DeviceHandle, Voltage Output(0-255) and ChannelNumber(0, 1, 2, 3)
    'Outputs:       Error if the function failed, 0 if succeeded
    'Notes:         Only board types 11 and 14 accept this command

    Public Function Set_Voltage_Output(ByVal DeviceHandle As String, ByVal VoltageOutput As Integer, Optional ByVal ChannelNumber As Byte = 0) As String

        If (VirtualMode = True) Then
            Return (0)
        End If

        '***Clear out all of the old data
        ErrorDescription = ""
        Set_Voltage_Output = ""

        '***Check to make sure all of the inputs are in a valid range
        If ((VoltageOutput >= 0) And
            (VoltageOutput <= 255)) Then
        Else
            ErrorDescription = "Invalid Loading Point"
            Return ("Error")
        End If

        '***Before writing, want to make sure read and write are both
        '   completed.  This comes first, so it can be part of the
        '   main application but still have this error check
        Get_Version_of_Board(DeviceHandle)
        If ((WriteStatus = "Finished") And (ReadStatus = "Finished")) Then
        Else
            Return ("Error")
        End If

        '***Determine if this is the right device to use this command
        Select Case TypeofBoardValue
            ' Only types 11 and 14 are accepted, so the Mux channel form never applies to this
            ' command.
            Case 11, 14
                'The device works for this command
            Case Else
                '***Outputs an error message if the device is not correct
                ErrorDescription = "Invalid Type of Board"
                Return ("Error")
        End Select

        '***Specify which programmers will be used for the Read and
        '   Write functions (FTD2XX.dll)
        FT_Handle = DeviceHandle

        '***Setup packet for sending***
        '***Gets the next packet number(will increment each time this
        '   subroutine is called and reset to 0 when it reaches 255
        '   (FTD2XX.dll)
        NextPacketNumber()
        '***next packet number needs to be not the next value, but
        '   what is was when the function was called
        PacketNumber = PacketNumber
        '***Size = packet + size + checksum + end of packet)
        PacketSize = 5
        ' Command 43 carries one data byte. VoltageOutput is the parameter, limited to 0-255
        ' above.
        Command = 43
        Data1 = VoltageOutput
        EndOfPacket = 170

        '***Sets up the received packet so that the successful return
        '   of the command can be evaluated
        PacketNumberReceived = PacketNumber
        PacketSizeReceived = 4
        CommandReceived = 1

        '***Writes the assembled packet to the USB device    
        '***False indicates that only the PIC is going to read
        '   the packet (as opposed to writing it to the EEPROM
        '   ultimately too)  (FTD2XX.dll)
        WritePacket(False)

        '***The write status will tell whether the packet 
        '   finished properly   (FTD2XX.dll)
        '***Will return error if the computer is unable
        '   to write the packet to the USB device
        If (WriteStatus <> "Finished") Then
            Return ("Error")
        End If

        '***Waits up to 300 ms for the returning packet from the
        '   USB board
        ReadPacket(300)
        If (ReadStatus <> "Finished") Then
            Return ("Error")
        End If

        Return (0)

    End Function

    'Set Digital Components Function
    '
    'Description:   Sets a digital component on the board
    'Inputs:        DeviceHandle, SwitchNumber, HighByte, LowByte 
    '               and ChannelNumber (0, 1, 2, 3)
    'Outputs:       Error if the function failed, 0 if succeeded
    'Notes:         None

    Public Function Set_Digital_Components(ByVal DeviceHandle As String, ByVal SwitchNumber As Byte, ByVal HighByte As Byte, ByVal LowByte As Byte, Optional ByVal ChannelNumber As Byte = 0) As String

        If (VirtualMode = True) Then
            Return (0)
        End If

        '***Clear out all of the old data
        ErrorDescription = ""
        Set_Digital_Components = ""

        '***Before writing, want to make sure read and write are both
        '   completed.  This comes first, so it can be part of the
        '   main application but still have this error check
        Get_Version_of_Board(DeviceHandle)
        If ((WriteStatus = "Finished") And (ReadStatus = "Finished")) Then
        Else
            Return ("Error")
        End If

        '***Determine if this is the right device to use this command
        Select Case TypeofBoardValue
            ' Only type 16 is accepted. The inputs need no range check because all three values
            ' arrive as Bytes.
            Case 16
                'The device works for this command
            Case Else
                '***Outputs an error message if the device is not correct
                ErrorDescription = "Invalid Type of Board"
                Return ("Error")
        End Select

        '***Specify which programmers will be used for the Read and
        '   Write functions (FTD2XX.dll)
        FT_Handle = DeviceHandle

        '***Setup packet for sending***
        '***Gets the next packet number(will increment each time this
        '   subroutine is called and reset to 0 when it reaches 255
        '   (FTD2XX.dll)

        NextPacketNumber()
        '***next packet number needs to be not the next value, but
        '   what is was when the function was called
        PacketNumber = PacketNumber
        '***Size = packet + size + checksum + end of packet)
        PacketSize = 7
        ' Command 44 carries SwitchNumber, HighByte and LowByte, which is why the packet size is
        ' 7. HighByte and LowByte here are the parameters, not the class fields.
        Command = 44
        Data1 = SwitchNumber
        Data2 = HighByte
        Data3 = LowByte
        EndOfPacket = 170

        '***Sets up the received packet so that the successful return
        '   of the command can be evaluated
        PacketNumberReceived = PacketNumber
        PacketSizeReceived = 4
        CommandReceived = 1

        '***Writes the assembled packet to the USB device    
        '***False indicates that only the PIC is going to read
        '   the packet (as opposed to writing it to the EEPROM
        '   ultimately too)  (FTD2XX.dll)
        WritePacket(False)

        '***The write status will tell whether the packet 
        '   finished properly   (FTD2XX.dll)
        '***Will return error if the computer is unable
        '   to write the packet to the USB device
        If (WriteStatus <> "Finished") Then
            Return ("Error")
        End If

        '***Waits up to 300 ms for the returning packet from the
        '   USB board  (FTD2XX.dll)
        ReadPacket(300)
        ' This command answers twice: first a 4-byte acknowledgement with command 1, then a second
        ' 4-byte packet with command &H45, which the Else branch reads.
        If (ReadStatus <> "Finished") Then
            Return ("Error")

        Else    '***Begins to set up the next packet

            ' If FT_RxQ_Bytes counts more than the 4 expected bytes, the surplus goes to
            ' LoadAdditionalPacket. Otherwise AdditionalPacket is emptied, so leftover bytes from
            ' an earlier call are not taken as part of this reply.
            If (FT_RxQ_Bytes > PacketSizeReceived) Then '(FTD2XX.dll)
                '***If there is more data waiting then want
                '   Moves the received data to another array so it
                '   can be analyzed later if need be
                LoadAdditionalPacket()
            Else
                '***Clear out what was in the additional packet buffer
                '   from before so it does not appear to have more data
                '   when it has already been used
                Array.Clear(AdditionalPacket, 0, AdditionalPacket.Length)
            End If

            '***Sets up the received packet so that the successful return
            '   of the command can be evaluated
            PacketNumberReceived = PacketNumber
            ' The second reply keeps the same packet number but must carry command &H45.
            PacketSizeReceived = 4
            CommandReceived = &H45

            '***The Receive Buffer is not cleared in this case.  Additional
            '   data may be there from a prior function that does not 
            '   send the appropriate number of reads.  Data will be 
            '   send/received with every read until the buffer is cleared.
            '   Each data that is send reads the next byte in the 
            '   receive buffer. If PotentiometerNumber used to be 3 for 
            '   the last command (from a prior read), then the byte 
            '   read will still be from that command....so clearing this 
            '   buffer allows the correct data for this statement to be
            '   read later on.
            If (FT_RxQ_Bytes > PacketSizeReceived) Then '(FTD2XX.dll)
                '***If there is more data waiting then want
                '   Moves the received data to another array so it
                '   can be analyzed later if need be
                ReadAdditionalPacket()

            Else    '***If no additional data, reads the first 4 bytes
                '   waiting from the buffer (back to the previous information
                '   in terms of where analyzing)


                '***Waits up to ### ms for the returning packet from the
                '   USB board with the specified ### size.  If a smaller
                '   number is returned the command fails and takes longer
                '   This command will not return data back
                '   It takes longer due to having to read every byte from USB -> FIFO
                '   (FTD2XX.dll)
                ReadPacket(3000)

            End If

            '***If get an error message, the command did not finish
            If (ReadStatus <> "Finished") Then
                ' Whichever source supplied the second reply must leave ReadStatus "Finished". The
                ' ReadPacket path waits up to 3000 ms, ten times the acknowledgement wait.
                Return ("Error")
            End If
        End If

        ' Success requires the write, the acknowledgement and the second reply to have all passed.
        Return (0)

    End Function

    'Set Calibration Mode Function
    '
    'Description:   Sets the calibration mode of a potentiometer
    'Inputs:        DeviceHandle, PotentiometerNumber (0 to 255), Adjustment 
    '               and ChannelNumber (0, 1, 2, 3)
    'Outputs:       Error if the function failed, 0 if succeeded
    'Notes:         None

    Public Function Set_Calibration_Mode(ByVal DeviceHandle As String, ByVal PotentiometerNumber As Byte, ByVal Adjustment As Byte, Optional ByVal ChannelNumber As Byte = 0) As String

        If (VirtualMode = True) Then
            Return (0)
        End If

        '***Clear out all of the old data
        ErrorDescription = ""
        Set_Calibration_Mode = ""

        '***Before writing, want to make sure read and write are both
        '   completed.  This comes first, so it can be part of the
        '   main application but still have this error check
        Get_Version_of_Board(DeviceHandle)
        If ((WriteStatus = "Finished") And (ReadStatus = "Finished")) Then
        Else
            Return ("Error")
        End If

        '***Determine if this is the right device to use this command
        Select Case TypeofBoardValue
            ' Only type 16 is accepted, the same as for digital components.
            Case 16
                'The device works for this command
            Case Else
                '***Outputs an error message if the device is not correct
                ErrorDescription = "Invalid Type of Board"
                Return ("Error")
        End Select

        '***Specify which programmers will be used for the Read and
        '   Write functions (FTD2XX.dll)
        FT_Handle = DeviceHandle

        '***Setup packet for sending***
        '***Gets the next packet number(will increment each time this
        '   subroutine is called and reset to 0 when it reaches 255
        '   (FTD2XX.dll)
        NextPacketNumber()
        '***next packet number needs to be not the next value, but
        '   what is was when the function was called
        PacketNumber = PacketNumber
        '***Size = packet + size + checksum + end of packet)
        PacketSize = 6
        ' Command 45 carries PotentiometerNumber and Adjustment, which gives a packet size of 6.
        Command = 45
        Data1 = PotentiometerNumber
        Data2 = Adjustment
        EndOfPacket = 170

        '***Sets up the received packet so that the successful return
        '   of the command can be evaluated
        PacketNumberReceived = PacketNumber
        PacketSizeReceived = 4
        CommandReceived = 1

        '***Writes the assembled packet to the USB device    
        '***False indicates that only the PIC is going to read
        '   the packet (as opposed to writing it to the EEPROM
        '   ultimately too)  (FTD2XX.dll)
        WritePacket(False)

        '***The write status will tell whether the packet 
        '   finished properly   (FTD2XX.dll)
        '***Will return error if the computer is unable
        '   to write the packet to the USB device
        If (WriteStatus <> "Finished") Then
            Return ("Error")
        End If

        '***Waits up to ## ms for the returning packet from the
        '   USB board with the specified # size.  If a smaller
        '   number is returned the command fails and takes longer
        '   (FTD2XX.dll)
        ReadPacket(300)
        ' Like Set_Digital_Components, this expects a second reply with command &H45. Here,
        ' however, it always waits for that reply with ReadPacket(3000) and never checks
        ' FT_RxQ_Bytes or AdditionalPacket.
        If (ReadStatus <> "Finished") Then
            Return ("Error")

        Else    '***Begins to set up the next packet
            '   It takes longer due to having to read every byte from USB -> FIFO
            '   (FTD2XX.dll)

            '***Sets up the received packet so that the successful return
            '   of the command can be evaluated
            PacketNumberReceived = PacketNumber
            PacketSizeReceived = 4
            CommandReceived = &H45

            '***Waits up to ### ms for the returning packet from the
            '   USB board with the specified ### size.  If a smaller
            '   number is returned the command fails and takes longer
            '   (FTD2XX.dll)
            ReadPacket(3000)

            '***The Receive Buffer is not cleared in this case.  Additional
            '   data may be there from a prior function that does not 
            '   send the appropriate number of reads.  Data will be 
            '   send/received with every read until the buffer is cleared.
            '   Each data that is send reads the next byte in the 
            '   receive buffer. If PotentiometerNumber used to be 3 for 
            '   the last command (from a prior read), then the byte 
            '   read will still be from that command....so clearing this 
            '   buffer allows the correct data for this statement to be
            '   read later on.

            '***If get an error message, the command did not finish
            If (ReadStatus <> "Finished") Then
                ' A missing or mismatched second reply fails the call even though the
                ' acknowledgement arrived.
                Return ("Error")
            End If

        End If

        Return (0)

    End Function

    'Set Sensitivity Function
    '
    'Description:   Sets the Sensitivity
    'Inputs:        DeviceHandle, Sensitivity (0 to 3) and ChannelNumber (1:top, 2:bottom) 
    'Outputs:       Error if the function failed, 0 if succeeded
    'Notes:         None

    Public Function Set_Sensitivity(ByVal DeviceHandle As String, ByVal Sensitivity As Integer, Optional ByVal ChannelNumber As Byte = 0) As String

        If (VirtualMode = True) Then
            Return (0)
        End If

        '***Clear out all of the old data
        ErrorDescription = ""
        Set_Sensitivity = ""

        '***Check to make sure all of the inputs are in a valid range
        If ((Sensitivity >= 0) And
            (Sensitivity <= 3)) Then
        Else
            ' Only 0-3 are allowed because the value shares a register byte with the bridge
            ' resistance, two bits each.
            ErrorDescription = "Invalid Sensitivity"
            Return ("Error")
        End If

        '***Before writing, want to make sure read and write are both
        '   completed.  This comes first, so it can be part of the
        '   main application but still have this error check
        Get_Version_of_Board(DeviceHandle)
        If ((WriteStatus = "Finished") And (ReadStatus = "Finished")) Then
        Else
            Return ("Error")
        End If

        '***Determine if this is the right device to use this command
        Select Case TypeofBoardValue
            ' Type 0 stores sensitivity, bridge resistance and loading points together at &H78.
            ' Both companion values are therefore read back first and written again unchanged.
            Case 0                      'TMD reads channel location
                'Determine the number of loading points using a special 
                '   routine specific for those 8 channel boards to read
                '   from the correct EEPROM location
                NumberOfLoadingPoints = Get_Number_of_Loading_Points(DeviceHandle, 0)
                ' The Get_ helpers signal failure with the text "Error". This check must come
                ' before the CType conversions below, which cannot parse that text.
                If (NumberOfLoadingPoints = "Error") Then
                    Return ("Error")
                End If
                '***Determine the bridge resistance using a special 
                '   routine specific for those 8 channel boards to read
                '   from the correct EEPROM location
                BridgeResistance = Get_Bridge_Resistance(DeviceHandle, 0)
                If (BridgeResistance = "Error") Then
                    Return ("Error")
                End If
                'Write the value IN the TMD location (not a parameter as in other cards)
                '   The channel (top or bottom) is included in the address, not as a parameter
                Write_EEPROM_Register(DeviceHandle, &H78, &H0 + Sensitivity * 4 + CType(BridgeResistance, Double), CType(NumberOfLoadingPoints, Byte))
            ' The other accepted types keep sensitivity and bridge resistance in one byte at &H62:
            ' Sensitivity × 4 + bridge resistance, giving 0-15. Sensitivity 2 with bridge
            ' resistance "1" gives 2 × 4 + 1 = 9. Type 0 passes the combined value as the third
            ' argument and loading points as the fourth; here &HFF is third and the combined value
            ' fourth.
            Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16
                'The device works for this command and channel location
                '   does not matter
                '***Determine what the bridge resistance is and rewrites 
                '   that in the same location between 0 and 3
                BridgeResistance = Get_Bridge_Resistance(DeviceHandle, 0)
                If (BridgeResistance = "Error") Then
                    Return ("Error")
                End If
                'The channel number does not matter
                Write_EEPROM_Register(DeviceHandle, &H62, &HFF, CType(&H0 + Sensitivity * 4 + CType(BridgeResistance, Double), Byte))
            ' Type 9 writes the same combined byte to register &H62 of the given channel, keeping
            ' that channel's bridge resistance.
            Case 9      'Mux, same as above but channel matters
                '***Determine what the bridge resistance is and rewrites 
                '   that in the same location between 0 and 3
                BridgeResistance = Get_Bridge_Resistance(DeviceHandle, ChannelNumber)
                If (BridgeResistance = "Error") Then
                    Return ("Error")
                End If
                'The channel number does matter
                Write_Channel_Register(DeviceHandle, ChannelNumber, &H62, CType(&H0 + Sensitivity * 4 + CType(BridgeResistance, Double), Byte))
            Case Else
                '***Outputs an error message if the device is not correct
                ErrorDescription = "Invalid Type of Board"
                Return ("Error")
        End Select

        'Write_EEPROM_Register and Write_Channel_Register sets
        '   this directly, so not needed above and this is the
        '   return for all of this function
        If (WriteStatus <> "Finished") Then
            Return ("Error")
        ElseIf (ReadStatus <> "Finished") Then
            Return ("Error")
        Else
            ' The outcome comes from the statuses left by the register write. If both are
            ' "Finished", the 0 becomes "0".
            Return (0)
        End If

    End Function

    'Set Bridge Resistance Function
    '
    'Description:   Sets the Bridge Resistance
    'Inputs:        DeviceHandle, Bridge Resistance(0 to 3) and ChannelNumber (1:top, 2:bottom) 
    'Outputs:       Error if the function failed, 0 if succeeded
    'Notes:         None

    Public Function Set_Bridge_Resistance(ByVal DeviceHandle As String, ByVal BridgeResistance As Integer, Optional ByVal ChannelNumber As Byte = 0) As String

        If (VirtualMode = True) Then
            Return (0)
        End If

        '***Clear out all of the old data
        ErrorDescription = ""
        Set_Bridge_Resistance = ""

        '***Check to make sure all of the inputs are in a valid range
        If ((BridgeResistance >= 0) And
            (BridgeResistance <= 3)) Then
        Else
            ErrorDescription = "Invalid Bridge Resistance"
            Return ("Error")
        End If

        '***Before writing, want to make sure read and write are both
        '   completed.  This comes first, so it can be part of the
        '   main application but still have this error check
        Get_Version_of_Board(DeviceHandle)
        If ((WriteStatus = "Finished") And (ReadStatus = "Finished")) Then
        Else
            Return ("Error")
        End If

        '***Determine if this is the right device to use this command
        Select Case TypeofBoardValue
            ' This mirrors Set_Sensitivity. Here BridgeResistance is the Integer parameter, and
            ' Sensitivity is the class's String field, filled by Get_Sensitivity so the existing
            ' sensitivity is kept in bits 2-3.
            Case 0                      'TMD reads channel location
                'Determine the number of loading points and the sensitivity
                '   using routines specific for those 8 channel boards to read
                '   from the correct EEPROM location
                NumberOfLoadingPoints = Get_Number_of_Loading_Points(DeviceHandle, 0)
                If (NumberOfLoadingPoints = "Error") Then
                    Return ("Error")
                End If
                ' Sensitivity is the String field, and "Error" is tested before it is converted to
                ' Double.
                Sensitivity = Get_Sensitivity(DeviceHandle, 0)
                If (Sensitivity = "Error") Then
                    Return ("Error")
                End If
                'Write the value IN the TMD location (not a parameter as in other cards)
                '   The channel (top or bottom) is included in the address, not as a parameter
                Write_EEPROM_Register(DeviceHandle, &H78, CByte(0 + CType(Sensitivity, Double) * 4 + BridgeResistance), CType(NumberOfLoadingPoints, Byte))
            ' Bridge resistance 3 with a stored sensitivity of "1" gives 1 × 4 + 3 = 7 at &H62.
            ' The argument order is the same as in Set_Sensitivity: &HFF third, then the combined
            ' value.
            Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16
                'The device works for this command and channel location
                '   does not matter
                '***Determine what the sensitivity is and rewrites 
                '   that in the same location 
                Sensitivity = Get_Sensitivity(DeviceHandle, 0)
                If (Sensitivity = "Error") Then
                    Return ("Error")
                End If
                'The channel number does not matter
                Write_EEPROM_Register(DeviceHandle, &H62, &HFF, CType(0 + CType(Sensitivity, Double) * 4 + BridgeResistance, Byte))
            ' Type 9 writes the combined byte to channel register &H62 for ChannelNumber, keeping
            ' that channel's sensitivity.
            Case 9      'Mux, same as above but channel matters
                '***Determine what the sensitivity is and rewrites 
                '   that in the same location 
                Sensitivity = Get_Sensitivity(DeviceHandle, ChannelNumber)
                If (Sensitivity = "Error") Then
                    Return ("Error")
                End If
                'The channel number does matter
                Write_Channel_Register(DeviceHandle, ChannelNumber, &H62, CType(0 + CType(Sensitivity, Double) * 4 + BridgeResistance, Byte))
            Case Else
                '***Outputs an error message if the device is not correct
                ErrorDescription = "Invalid Type of Board"
                Return ("Error")
        End Select

        'Write_EEPROM_Register and Write_Channel_Register sets
        '   this directly, so not needed above and this is the
        '   return for all of this function
        If (WriteStatus <> "Finished") Then
            Return ("Error")
        ElseIf (ReadStatus <> "Finished") Then
            Return ("Error")
        Else
            ' The outcome comes from the statuses left by the register write.
            Return (0)
        End If

    End Function

    'Set Direction Function
    '
    'Description:   Sets the Direction
    'Inputs:        DeviceHandle, Direction(0 to 255), 
    '               and ChannelNumber (1:top, 2:bottom) 
    'Outputs:       Error if the function failed, 0 if succeeded
    'Notes:         None

    Public Function Set_Direction(ByVal DeviceHandle As String, ByVal Direction As Integer, Optional ByVal ChannelNumber As Byte = 0) As String

        If (VirtualMode = True) Then
            Return (0)
        End If

        '***Clear out all of the old data
        ErrorDescription = ""
        Set_Direction = ""

        '***Check to make sure all of the inputs are in a valid range
        If ((Direction >= 0) And
            (Direction <= 255)) Then
        Else
            ErrorDescription = "Invalid Direction"
            Return ("Error")
        End If

        '***Before writing, want to make sure read and write are both
        '   completed.  This comes first, so it can be part of the
        '   main application but still have this error check
        Get_Version_of_Board(DeviceHandle)
        If ((WriteStatus = "Finished") And (ReadStatus = "Finished")) Then
        Else
            Return ("Error")
        End If

        '***Determine if this is the right device to use this command
        Select Case TypeofBoardValue
            ' Type 0 keeps direction and unit code together at &H7E. The unit code is read first
            ' and written back as the fourth argument, with Direction as the third.
            Case 0
                'The device works for this command and uses the channel
                '   for the EEPROM location - channel matters
                'Determine the unit code using a special 
                '   routine specific for those 8 channel boards to read
                '   from the correct EEPROM location
                UnitCode = Get_Unit_Code(DeviceHandle, 0)
                ' The check comes before CType(UnitCode, Byte), which cannot convert the text
                ' "Error".
                If (UnitCode = "Error") Then
                    Return ("Error")
                End If
                'Writes the direction to 0 or 1.  Channel is included in the address
                Write_EEPROM_Register(DeviceHandle, &H7E, CByte(Direction), CType(UnitCode, Byte))
            ' The other accepted types take the direction alone at &H6C, with &HFF as the third
            ' argument. The 0-255 check above ensures CByte(Direction) fits.
            Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16
                'The device works for this command, uses standard channel
                '   calibration software
                Write_EEPROM_Register(DeviceHandle, &H6C, &HFF, CByte(Direction))
            ' Type 9 writes the direction into channel register &H6C of ChannelNumber and reads no
            ' companion value first.
            Case 9
                'Writes the direction to the channel register
                '   of this Mux card
                Write_Channel_Register(DeviceHandle, ChannelNumber, &H6C, CByte(Direction))
            Case Else
                '***Outputs an error message if the device is not correct
                ErrorDescription = "Invalid Type of Board"
                Return ("Error")
        End Select

        'Write_EEPROM_Register and Write_Channel_Register sets
        '   this directly, so not needed above and this is the
        '   return for all of this function
        If (WriteStatus <> "Finished") Then
            Return ("Error")
        ElseIf (ReadStatus <> "Finished") Then
            Return ("Error")
        Else
            ' Success depends only on the statuses left by the register write in the chosen
            ' branch.
            Return (0)
        End If

    End Function

#End Region

End Class
