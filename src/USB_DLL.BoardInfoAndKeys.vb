' Reads calibration, averaging and identity values from a USB-attached board and presses its
' front-panel buttons remotely, using packets made of a packet number, a size, a command, an
' optional address byte and an end byte of 170. Most public calls first run Get_Version_of_Board
' to learn the board type and refuse unsupported types with "Error". Requests and replies pass
' through shared fields (the packet bytes, Data1 to Data4, WriteStatus and ReadStatus), so each
' exchange overwrites the last one's results and calls on one instance must not overlap. Every
' public method returns text: a number on success, "Error" on failure. With VirtualMode set,
' nothing reaches the device.
Option Explicit On
Imports CALMERA.ModuleFTD2XX
Imports FTD2XX.Declaration
Partial Public Class USB_DLL

#Region " Get Polarity "
    '------------------------------------------------------------------------------------------------------
    '-     This command gets the polarity of the TMD2 board.                                              -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    '------------------------------------------------------------------------------------------------------
    '-         PacketNumber                   1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         PacketSize                     1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         Command                        1 byte                     128                               -
    '-         **************************************************************************************    -
    '-         Data1                          1 Byte                     N/A                               -
    '-         **************************************************************************************    -
    '-         Data2                          1 Byte                     N/A                               -
    '-         **************************************************************************************    -
    '-         Data3                          1 Byte                     N/A                               -    
    '-         **************************************************************************************    -
    '-         Data4                          1 Byte                     N/A                               -
    '-         **************************************************************************************    -
    '-         EndOfPacket                    1 byte                     170                               -
    '------------------------------------------------------------------------------------------------------
    '-         Success Return                 String                     0                                 -
    '-         Failure Return                 String                     "Error"                           -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    Public Function Get_Polarity(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String

        ' In virtual mode the answer is always "0": the Integer 0 is converted to the String
        ' return type, and no Virtual field stands behind polarity.
        If VirtualMode = True Then
            Return (0)
        End If

        ' Cleared first so a message left by an earlier call is not read as belonging to this one;
        ' Get_Version_of_Board clears it again before its own query.
        ErrorDescription = ""
        ' Presets the function's return value to empty text; every path below ends in an explicit
        ' Return, which replaces it.
        Get_Polarity = ""

        ' The board type must be known before an address is chosen, and this call also leaves
        ' WriteStatus and ReadStatus from its own query for the test below. Each polarity read
        ' therefore costs a board query followed by an EEPROM read.
        Call Get_Version_of_Board(DeviceHandle)

        ' Both statuses must be "Finished"; And evaluates both comparisons, which makes no
        ' difference for these plain string tests.
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then

            ' The branches compare the numeric copy of the type, not the Setting text, so the test
            ' is a plain integer match.
            Select Case TypeofBoardValue

                ' Only type 16 has a polarity location in this code; every other type, including
                ' the button-capable types 5 and 10, is refused.
                Case 16 '0x10 SDL BOARD

                    ' EEPROM address 158; the calibration addresses used in this file step by two,
                    ' from 158 for polarity up to 168 for span 2.
                    MemoryLocation1 = 158 '0x9E Polarity

                    ' Read_EEPROM_Register overwrites WriteStatus, ReadStatus and the Data fields,
                    ' so the status test that follows refers to this read and no longer to the
                    ' board query.
                    Call Read_EEPROM_Register(DeviceHandle, MemoryLocation1)

                    ' A successful board query does not guarantee this read succeeds; the statuses
                    ' are tested again for the second exchange.
                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        ' Polarity is the single byte Data3, returned as text from 0 to 255; a
                        ' Data3 of 1, for example, returns "1".
                        Return (Data3)
                    Else
                        ' A failed EEPROM read returns "Error" with no description set by this
                        ' method.
                        Return "Error"
                    End If


                ' Any other board type, for example 5, is refused before any EEPROM access.
                Case Else
                    ' Setting a description here lets callers tell a refused board type from a
                    ' failed exchange, which leaves the description to the send and receive
                    ' routines.
                    ErrorDescription = "Invalid Type of Board"
                    Return "Error"

            End Select

        Else

            ' The board query itself failed, so no EEPROM read is attempted and the method ends
            ' after a single exchange.
            Return "Error"

        End If

    End Function

#End Region


#Region " Get Shunt Resistor "
    '------------------------------------------------------------------------------------------------------
    '-     This Command reads the value of the shunt resistor.                                            -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    '------------------------------------------------------------------------------------------------------
    '-         PacketNumber                   1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         PacketSize                     1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         Command                        1 byte                     128                               -
    '-         **************************************************************************************    -
    '-         Data1                          1 Byte                     N/A                               -
    '-         **************************************************************************************    -
    '-         Data2                          1 Byte                     N/A                               -
    '-         **************************************************************************************    -
    '-         Data3                          1 Byte                     N/A                               -    
    '-         **************************************************************************************    -
    '-         Data4                          1 Byte                     N/A                               -
    '-         **************************************************************************************    -
    '-         EndOfPacket                    1 byte                     170                               -
    '------------------------------------------------------------------------------------------------------
    '-         Success Return                 String                     ShuntValue                        -
    '-         Failure Return                 String                     "Error"                           -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    Public Function Get_Shunt_Resistor(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String

        ' Virtual mode gives "0" here as well, with no Virtual field behind it.
        If VirtualMode = True Then
            Return (0)
        End If

        ' The only description this method writes itself is "Invalid Type of Board".
        ErrorDescription = ""
        ' Replaced by every explicit Return below.
        Get_Shunt_Resistor = ""

        ' Same two-step pattern as Get_Polarity: identify the board, then read its EEPROM
        ' location.
        Call Get_Version_of_Board(DeviceHandle)

        ' Checks the board query's statuses; the EEPROM read below sets its own.
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then

            ' A type that is not 16 ends in Case Else without reaching the EEPROM.
            Select Case TypeofBoardValue

                ' Type 16 is the only board with a shunt resistor location in this code.
                Case 16 '0x10 SDL BOARD

                    ' Address 160, two above the polarity location at 158.
                    MemoryLocation1 = 160

                    ' The address goes through MemoryLocation1, a shared field, so it keeps this
                    ' value until the next getter assigns its own.
                    Call Read_EEPROM_Register(DeviceHandle, MemoryLocation1)

                    ' Tests the EEPROM read's statuses, which have replaced those of the board
                    ' query.
                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        ' Only Data3 is used, so the returned shunt value is one byte, 0 to 255,
                        ' unlike the sensitivity and potentiometer reads that combine Data2 and
                        ' Data3.
                        Return (Data3)
                    Else
                        ' A failed EEPROM read after a successful board query also yields plain
                        ' "Error".
                        Return "Error"
                    End If


            ' Refused types leave the explanation in ErrorDescription before returning.
            Case Else
                    ' Same text as every other type refusal in this file, so callers can compare
                    ' it directly.
                    ErrorDescription = "Invalid Type of Board"
                    ' No EEPROM exchange has happened on this path; only the board query was sent.
                    Return "Error"

            End Select

        Else

            ' Failure of the board query ends the call before any EEPROM access.
            Return "Error"

        End If

    End Function

#End Region


#Region " Get Sensor Sensitivity "
    '------------------------------------------------------------------------------------------------------
    '-     This Function Reads the Sensor Sensitivity value.                                              -
    '-     Important Mixed Values.                                                                        -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    '------------------------------------------------------------------------------------------------------
    '-         PacketNumber                   1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         PacketSize                     1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         Command                        1 byte                     128                               -
    '-         **************************************************************************************    -
    '-         Data1                          1 Byte                     N/A                               -
    '-         **************************************************************************************    -
    '-         Data2                          1 Byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         Data3                          1 Byte                     0 - 255                           -    
    '-         **************************************************************************************    -
    '-         Data4                          1 Byte                     N/A                               -
    '-         **************************************************************************************    -
    '-         EndOfPacket                    1 byte                     170                               -
    '------------------------------------------------------------------------------------------------------
    '-         Success Return                 String                     0                                 -
    '-         Failure Return                 String                     "Error"                           -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    Public Function Get_Sensor_Sensitivity(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String

        ' Virtual mode returns "0" without a two-byte value to combine.
        If VirtualMode = True Then
            Return (0)
        End If

        ' Cleared so that only this call's refusal, if any, appears in the description.
        ErrorDescription = ""
        ' Unlike the single-byte getters, success here falls through to a Return placed after the
        ' Select, so this preset matters only until that point.
        Get_Sensor_Sensitivity = ""

        ' The board type decides whether the sensitivity location exists at all.
        Call Get_Version_of_Board(DeviceHandle)

        ' Failure here skips the Select and returns "Error" below.
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then

            ' Selects on the numeric type set by Get_Version_of_Board.
            Select Case TypeofBoardValue

                ' Type 16 only, as for the other calibration reads.
                Case 16 '0x10 SDL BOARD

                    ' EEPROM address 162, holding a two-byte value.
                    MemoryLocation1 = 162 '0xA2 Sensor Sensitivity

                    ' One call returns both halves of the value in the Data fields.
                    Call Read_EEPROM_Register(DeviceHandle, MemoryLocation1)

                    ' Tests the statuses left by the EEPROM read.
                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        ' Both halves are copied out of the Data fields straight away, before any
                        ' later exchange can overwrite them.
                        HighByte = Data2
                        ' Worked example of the final Return: Data2 = 3 and Data3 = 232 give 3 *
                        ' 256 + 232 = 1000, returned as "1000"; the largest possible result is 255
                        ' * 256 + 255 = 65535. Multiplying by the Integer 256 widens the Byte to
                        ' Integer first, so the sum does not overflow a Byte.
                        LowByte = Data3
                    Else
                        ' Returning here skips the combining step, so HighByte and LowByte left by
                        ' an earlier read are never returned.
                        Return "Error"
                    End If


                ' Refused types return before reaching the combining Return after the Select.
                Case Else
                    ' Same description as the other getters use for a refused board.
                    ErrorDescription = "Invalid Type of Board"
                    ' Return inside the Select ends the function at once, so the combining Return
                    ' below never runs on this path.
                    Return "Error"

            End Select

        Else

            ' Board query failure; the combining Return is likewise skipped.
            Return "Error"

        End If

        'Return Values
        Return (HighByte * 256 + LowByte * 1)

    End Function

#End Region


#Region " Get Zero Potentiometer "
    '------------------------------------------------------------------------------------------------------
    '-     This Function Reads the Zero Potentiometer value.                                              -
    '-     Important Mixed Values.                                                                        -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    '------------------------------------------------------------------------------------------------------
    '-         PacketNumber                   1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         PacketSize                     1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         Command                        1 byte                     128                               -
    '-         **************************************************************************************    -
    '-         Data1                          1 Byte                     N/A                               -
    '-         **************************************************************************************    -
    '-         Data2                          1 Byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         Data3                          1 Byte                     0 - 255                           -    
    '-         **************************************************************************************    -
    '-         Data4                          1 Byte                     N/A                               -
    '-         **************************************************************************************    -
    '-         EndOfPacket                    1 byte                     170                               -
    '------------------------------------------------------------------------------------------------------
    '-         Success Return                 String                     0                                 -
    '-         Failure Return                 String                     "Error"                           -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    Public Function Get_Zero_Potentiometer(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String

        ' Virtual mode answers "0" for the zero potentiometer.
        If VirtualMode = True Then
            Return (0)
        End If

        ' Description cleared before the board query.
        ErrorDescription = ""
        ' Replaced by the combined value or "Error" below.
        Get_Zero_Potentiometer = ""

        ' Board identification first, as in every calibration read.
        Call Get_Version_of_Board(DeviceHandle)

        ' Only a finished query lets the Select below run.
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then

            ' Numeric board type decides the branch.
            Select Case TypeofBoardValue

                ' Type 16 boards only.
                Case 16 '0x10 SDL BOARD

                    ' EEPROM address 164, two above the sensitivity location.
                    MemoryLocation1 = 164 '0xA4  Zero Potentiometer

                    ' The reply carries the potentiometer value in Data2 and Data3.
                    Call Read_EEPROM_Register(DeviceHandle, MemoryLocation1)

                    ' Statuses now describe the EEPROM read.
                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        ' High byte from Data2; multiplied by 256 in the Return below.
                        HighByte = Data2
                        ' Worked example: Data2 = 1 and Data3 = 200 give 1 * 256 + 200 = 456,
                        ' returned as "456"; with Data2 = 0 the result is just Data3, here "200".
                        LowByte = Data3
                    Else
                        ' A failed read returns here, so no combination of stale bytes is
                        ' attempted.
                        Return "Error"
                    End If


                ' Types other than 16 are refused with a description.
                Case Else
                    ' Description lets callers distinguish a refused board from a transfer
                    ' failure.
                    ErrorDescription = "Invalid Type of Board"
                    ' Ends before the combining Return.
                    Return "Error"

            End Select

        Else

            ' Board query failed; no EEPROM read was made.
            Return "Error"

        End If

        'Return Values
        Return (HighByte * 256 + LowByte * 1)

    End Function

#End Region


#Region " Get Span 1 Potentiometer "
    '------------------------------------------------------------------------------------------------------
    '-     This Function Reads the Span 1 Potentiometer value.                                            -
    '-     Important Mixed Values.                                                                        -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    '------------------------------------------------------------------------------------------------------
    '-         PacketNumber                   1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         PacketSize                     1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         Command                        1 byte                     128                               -
    '-         **************************************************************************************    -
    '-         Data1                          1 Byte                     N/A                               -
    '-         **************************************************************************************    -
    '-         Data2                          1 Byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         Data3                          1 Byte                     0 - 255                           -    
    '-         **************************************************************************************    -
    '-         Data4                          1 Byte                     N/A                               -
    '-         **************************************************************************************    -
    '-         EndOfPacket                    1 byte                     170                               -
    '------------------------------------------------------------------------------------------------------
    '-         Success Return                 String                     0                                 -
    '-         Failure Return                 String                     "Error"                           -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    Public Function Get_Span_1_Potentiometer(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String

        ' Virtual mode answers "0" for span 1.
        If VirtualMode = True Then
            Return (0)
        End If

        ' Cleared before the board query.
        ErrorDescription = ""
        ' Replaced by one of the Returns below.
        Get_Span_1_Potentiometer = ""

        ' Board identification precedes every calibration read.
        Call Get_Version_of_Board(DeviceHandle)

        ' A finished board query is required before the Select.
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then

            ' Selects on the numeric type.
            Select Case TypeofBoardValue

                ' Type 16 boards only.
                Case 16 '0x10 SDL BOARD

                    ' EEPROM address 166, two above the zero potentiometer location.
                    MemoryLocation1 = 166 '0xA6  Span 1 Potentiometer

                    ' One EEPROM read supplies both bytes.
                    Call Read_EEPROM_Register(DeviceHandle, MemoryLocation1)

                    ' Statuses now refer to the EEPROM read.
                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        ' High byte saved for the combining Return.
                        HighByte = Data2
                        ' Worked example: Data2 = 2 and Data3 = 16 give 2 * 256 + 16 = 528,
                        ' returned as "528".
                        LowByte = Data3
                    Else
                        ' Read failure returns "Error" before the bytes are combined.
                        Return "Error"
                    End If


                ' Other board types are refused.
                Case Else
                    ' Same refusal description as the other getters.
                    ErrorDescription = "Invalid Type of Board"
                    ' Returns before the combining step.
                    Return "Error"

            End Select

        Else

            ' Board query failure ends the call.
            Return "Error"

        End If

        'Return Values
        Return (HighByte * 256 + LowByte * 1)

    End Function

#End Region


#Region " Get Span 2 Potentiometer "
    '------------------------------------------------------------------------------------------------------
    '-     This Function Reads the Span 2 Potentiometer value.                                            -
    '-     Important Mixed Values.                                                                        -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    '------------------------------------------------------------------------------------------------------
    '-         PacketNumber                   1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         PacketSize                     1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         Command                        1 byte                     128                               -
    '-         **************************************************************************************    -
    '-         Data1                          1 Byte                     N/A                               -
    '-         **************************************************************************************    -
    '-         Data2                          1 Byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         Data3                          1 Byte                     0 - 255                           -    
    '-         **************************************************************************************    -
    '-         Data4                          1 Byte                     N/A                               -
    '-         **************************************************************************************    -
    '-         EndOfPacket                    1 byte                     170                               -
    '------------------------------------------------------------------------------------------------------
    '-         Success Return                 String                     0                                 -
    '-         Failure Return                 String                     "Error"                           -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    Public Function Get_Span_2_Potentiometer(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String

        ' Virtual mode answers "0" for span 2.
        If VirtualMode = True Then
            Return (0)
        End If

        ' Cleared before the board query.
        ErrorDescription = ""
        ' Replaced by the Returns below.
        Get_Span_2_Potentiometer = ""

        ' Board type is established first.
        Call Get_Version_of_Board(DeviceHandle)

        ' Only a finished query reaches the Select.
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then

            ' Selects on the numeric type.
            Select Case TypeofBoardValue

                ' Type 16 boards only.
                Case 16 '0x10 SDL BOARD

                    ' EEPROM address 168, the highest calibration location used in this file.
                    MemoryLocation1 = 168 '0xA8  Span 2 Potentiometer

                    ' The reply carries span 2 in Data2 and Data3.
                    Call Read_EEPROM_Register(DeviceHandle, MemoryLocation1)

                    ' Statuses now refer to the EEPROM read.
                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        ' High byte saved for the combining Return.
                        HighByte = Data2
                        ' A stored zero gives 0 * 256 + 0 = "0", the same text virtual mode
                        ' returns, so the value alone does not show whether the device was read.
                        LowByte = Data3
                    Else
                        ' Read failure returns before combining.
                        Return "Error"
                    End If


                ' Other board types are refused.
                Case Else
                    ' Same refusal description as the other getters.
                    ErrorDescription = "Invalid Type of Board"
                    ' Returns before the combining step.
                    Return "Error"

            End Select

        Else

            ' Board query failure ends the call.
            Return "Error"

        End If

        'Return Values
        Return (HighByte * 256 + LowByte * 1)

    End Function

#End Region


#Region " Get Average Setting "
    '------------------------------------------------------------------------------------------------------
    '-     This Function Reads the Average Setting value.                                                 -
    '- TMD2 Types: 1,2,3,4,6,7,8,9,11,12,13,14,16.                                                        -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    '------------------------------------------------------------------------------------------------------
    '-         PacketNumber                   1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         PacketSize                     1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         Command                        1 byte                     128                               -
    '-         **************************************************************************************    -
    '-         Data1                          1 Byte                     N/A                               -
    '-         **************************************************************************************    -
    '-         Data2                          1 Byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         Data3                          1 Byte                     N/A                               -    
    '-         **************************************************************************************    -
    '-         Data4                          1 Byte                     N/A                               -
    '-         **************************************************************************************    -
    '-         EndOfPacket                    1 byte                     170                               -
    '------------------------------------------------------------------------------------------------------
    '-         Success Return                 String                     0                                 -
    '-         Failure Return                 String                     "Error"                           -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    Public Function Get_Average_Setting(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String

        ' Unlike the calibration getters, virtual mode returns VirtualAverageSetting, which is "0"
        ' unless it has been assigned.
        If VirtualMode = True Then
            Return (VirtualAverageSetting)
        End If

        ' Cleared before the board query.
        ErrorDescription = ""
        ' Replaced by one of the Returns below.
        Get_Average_Setting = ""

        ' The board type decides whether the setting is read and from where.
        Call Get_Version_of_Board(DeviceHandle)

        ' A failed board query returns "Error" without a description from this method.
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then

            ' Selects on the numeric type set by Get_Version_of_Board.
            Select Case TypeofBoardValue

                ' Type 0 boards report averaging as "0" with no further exchange; the board query
                ' is their only exchange.
                Case 0 'TMD1-2 Board No EEPROM

                    ' Returned as "0" from the Integer literal.
                    Return (0)

                ' Thirteen board types are read from memory; 5, 10 and 15 are absent from the list
                ' and fall to Case Else, and 5 and 10 are the only types the button commands
                ' accept.
                Case 1, 2, 3, 4, 6, 7, 8, 9, 11, 12, 13, 14, 16

                    ' Address 35 is a memory register, read through Read_Memory_Register rather
                    ' than the EEPROM routine used by the calibration getters.
                    MemoryLocation1 = 35 '0x23 Average Setting

                    ' The text Read_Memory_Register returns is ignored; this method tests the
                    ' status fields and takes Data2 itself, the same byte Read_Memory_Register
                    ' returns on success.
                    Call Read_Memory_Register(DeviceHandle, MemoryLocation1)

                    ' Statuses here are those of the memory read.
                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        ' The average setting is one byte, 0 to 255, returned as text.
                        Return (Data2)
                    Else
                        ' A failed memory read yields plain "Error".
                        Return "Error"
                    End If

                ' Any type outside 0 and the list above is refused.
                Case Else
                    ' Description marks a refused board rather than a failed exchange.
                    ErrorDescription = "Invalid Type of Board"
                    ' Returns without a memory read.
                    Return "Error"

            End Select

        Else

            ' Board query failure ends the call.
            Return "Error"

        End If

    End Function

#End Region


#Region " Get Version of Board "
    ' USB Framework will read the version of board firmware. This function will call the put version of board and store in the variables.
    Private Sub Get_Version_of_Board(ByVal DeviceHandle As String)

        ' In virtual mode the Setting strings and TypeofBoardValue come from the Virtual fields,
        ' and WriteStatus and ReadStatus are left as they were; every caller in this file has
        ' already returned in virtual mode, so none tests those statuses afterwards.
        If VirtualMode = True Then
            ' Integer to String conversion; a VirtualTypeOfBoard of 16 is stored as "16".
            Type_of_Board_Setting = VirtualTypeOfBoard
            ' Hardware version copied as text.
            Hardware_Version_Setting = VirtualHardwareVersion
            ' Firmware version copied as text.
            Firmware_Version_Setting = VirtualFirmwareVersion
            ' Year copied as text, already unpacked.
            Firmware_Year_Setting = VirtualFirmwareYear
            ' Month copied as text, already unpacked.
            Firmware_Month_Setting = VirtualFirmwareMonth
            ' Numeric copy used by the callers' Select Case tests.
            TypeofBoardValue = VirtualTypeOfBoard
            ' Leaves before any exchange or reset.
            Exit Sub
        End If

        ' Cleared before the query.
        ErrorDescription = ""

        ' Every result is reset before the query; each branch below then overwrites all six.
        Type_of_Board_Setting = ""
        Hardware_Version_Setting = ""
        Firmware_Version_Setting = ""
        Firmware_Year_Setting = ""
        Firmware_Month_Setting = ""
        ' The numeric type is reset alongside the texts.
        TypeofBoardValue = 0

        ' Version_of_Board performs the exchange; its reply is read from Data1 to Data4 only once
        ' both statuses are "Finished".
        Call Version_of_Board(DeviceHandle)

        ' Callers test the same statuses again after this Sub returns, since it reports no result
        ' of its own.
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
            ' Data1 is the board type, Data2 the hardware version and Data3 the firmware version;
            ' each Byte becomes text in its Setting string.
            Type_of_Board_Setting = Data1
            Hardware_Version_Setting = Data2
            Firmware_Version_Setting = Data3
            ' Worked example: Data4 = 156 gives 156 And 240 = 144 and 144 / 16 = 9 for the year
            ' field. The / operator yields a Double, but masking to the high four bits first makes
            ' the quotient a whole number from 0 to 15.
            Firmware_Year_Setting = ((Data4 And 240) / 16)
            ' Same Data4 = 156: 156 And 15 = 12 for the month field.
            Firmware_Month_Setting = (Data4 And 15)
            ' Kept as a number for the Select Case tests in the calling methods.
            TypeofBoardValue = Data1
        Else
            ' On failure all five texts become "Error".
            Type_of_Board_Setting = "Error"
            Hardware_Version_Setting = "Error"
            Firmware_Version_Setting = "Error"
            Firmware_Year_Setting = "Error"
            Firmware_Month_Setting = "Error"
            ' 255 is outside every list of accepted types, and callers test the exchange status
            ' before they would ever look at it.
            TypeofBoardValue = 255
        End If

    End Sub

#End Region


#Region " Get Type of Board "
    '------------------------------------------------------------------------------------------------------
    '-     This command gets the type of board for the current TMD2 attached.                             -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    '------------------------------------------------------------------------------------------------------
    '-         PacketNumber                   1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         PacketSize                     1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         Command                        1 byte                     128                               -
    '-         **************************************************************************************    -
    '-         Data1                          1 Byte                     N/A                               -
    '-         **************************************************************************************    -
    '-         Data2                          1 Byte                     N/A                               -
    '-         **************************************************************************************    -
    '-         Data3                          1 Byte                     N/A                               -    
    '-         **************************************************************************************    -
    '-         Data4                          1 Byte                     N/A                               -
    '-         **************************************************************************************    -
    '-         EndOfPacket                    1 byte                     170                               -
    '------------------------------------------------------------------------------------------------------
    '-         Success Return                 String                     0                                 -
    '-         Failure Return                 String                     "Error"                           -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    Public Function Get_Type_of_Board(ByVal DeviceHandle As String) As String

        ' Virtual mode returns VirtualTypeOfBoard directly.
        If VirtualMode = True Then
            Return (VirtualTypeOfBoard)
        End If

        ' Cleared before the query.
        ErrorDescription = ""
        ' Replaced by the Returns below.
        Get_Type_of_Board = ""

        ' Calls Version_of_Board directly rather than Get_Version_of_Board, so TypeofBoardValue
        ' and the Setting fields are not refreshed on success; only a failure changes
        ' Type_of_Board_Setting.
        Call Version_of_Board(DeviceHandle)

        ' Both statuses must be "Finished".
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
            ' Data1 of the reply is the board type; a type of 16 returns "16".
            Return (Data1)
        Else
            ' Only this identity getter marks its Setting field on failure.
            Type_of_Board_Setting = "Error"
            ' No description is set for a failed query.
            Return "Error"
        End If

    End Function

#End Region


#Region " Get Hardware Version "
    '------------------------------------------------------------------------------------------------------
    '-     This command gets the hardware version for the current TMD2 attached.                          -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    '------------------------------------------------------------------------------------------------------
    '-         PacketNumber                   1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         PacketSize                     1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         Command                        1 byte                     128                               -
    '-         **************************************************************************************    -
    '-         Data1                          1 Byte                     N/A                               -
    '-         **************************************************************************************    -
    '-         Data2                          1 Byte                     N/A                               -
    '-         **************************************************************************************    -
    '-         Data3                          1 Byte                     N/A                               -    
    '-         **************************************************************************************    -
    '-         Data4                          1 Byte                     N/A                               -
    '-         **************************************************************************************    -
    '-         EndOfPacket                    1 byte                     170                               -
    '------------------------------------------------------------------------------------------------------
    '-         Success Return                 String                     0                                 -
    '-         Failure Return                 String                     "Error"                           -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    Public Function Get_Hardware_Version(ByVal DeviceHandle As String) As String

        ' Virtual mode returns VirtualHardwareVersion directly.
        If VirtualMode = True Then
            Return (VirtualHardwareVersion)
        End If

        ' Cleared before the query.
        ErrorDescription = ""
        ' Replaced by the Returns below.
        Get_Hardware_Version = ""

        ' Like the other identity getters, this sends a fresh board query on every call rather
        ' than reading the stored Setting fields.
        Call Version_of_Board(DeviceHandle)

        ' Both statuses must be "Finished".
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
            ' The hardware version is Data2, 0 to 255, returned as text.
            Return (Data2)
        Else
            ' Failure leaves Hardware_Version_Setting unchanged, unlike Get_Type_of_Board, which
            ' marks its setting "Error".
            Return "Error"
        End If

    End Function

#End Region


#Region " Get Firmware Version "
    '------------------------------------------------------------------------------------------------------
    '-     This command gets the firmware version for the current TMD2 attached.                          -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    '------------------------------------------------------------------------------------------------------
    '-         PacketNumber                   1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         PacketSize                     1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         Command                        1 byte                     128                               -
    '-         **************************************************************************************    -
    '-         Data1                          1 Byte                     N/A                               -
    '-         **************************************************************************************    -
    '-         Data2                          1 Byte                     N/A                               -
    '-         **************************************************************************************    -
    '-         Data3                          1 Byte                     N/A                               -    
    '-         **************************************************************************************    -
    '-         Data4                          1 Byte                     N/A                               -
    '-         **************************************************************************************    -
    '-         EndOfPacket                    1 byte                     170                               -
    '------------------------------------------------------------------------------------------------------
    '-         Success Return                 String                     0                                 -
    '-         Failure Return                 String                     "Error"                           -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    Public Function Get_Firmware_Version(ByVal DeviceHandle As String) As String

        ' Virtual mode returns VirtualFirmwareVersion directly.
        If VirtualMode = True Then
            Return (VirtualFirmwareVersion)
        End If

        ' Cleared before the query.
        ErrorDescription = ""
        ' Replaced by the Returns below.
        Get_Firmware_Version = ""

        ' Fresh board query; the stored Firmware_Version_Setting is neither read nor updated.
        Call Version_of_Board(DeviceHandle)

        ' Both statuses must be "Finished".
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
            ' The firmware version is Data3, 0 to 255, returned as text.
            Return (Data3)
        Else
            ' Failure yields plain "Error" with no description from this method.
            Return "Error"
        End If

    End Function

#End Region


#Region " Get Firmware Year "
    '------------------------------------------------------------------------------------------------------
    '-     This command gets the firmware year for the current TMD2 attached.                             -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    '------------------------------------------------------------------------------------------------------
    '-         PacketNumber                   1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         PacketSize                     1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         Command                        1 byte                     128                               -
    '-         **************************************************************************************    -
    '-         Data1                          1 Byte                     N/A                               -
    '-         **************************************************************************************    -
    '-         Data2                          1 Byte                     N/A                               -
    '-         **************************************************************************************    -
    '-         Data3                          1 Byte                     N/A                               -    
    '-         **************************************************************************************    -
    '-         Data4                          1 Byte                     N/A                               -
    '-         **************************************************************************************    -
    '-         EndOfPacket                    1 byte                     170                               -
    '------------------------------------------------------------------------------------------------------
    '-         Success Return                 String                     0                                 -
    '-         Failure Return                 String                     "Error"                           -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    Public Function Get_Firmware_Year(ByVal DeviceHandle As String) As String

        ' Virtual mode returns VirtualFirmwareYear directly, with no unpacking.
        If VirtualMode = True Then
            Return (VirtualFirmwareYear)
        End If

        ' Cleared before the query.
        ErrorDescription = ""
        ' Replaced by the Returns below.
        Get_Firmware_Year = ""

        ' Fresh board query; the year shares Data4 with the month.
        Call Version_of_Board(DeviceHandle)

        ' Both statuses must be "Finished".
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
            ' Only the upper four bits of Data4 count: Data4 = 37 gives 37 And 240 = 32, then 32 /
            ' 16 = 2, returned as "2". The result always lies between 0 and 15.
            Return ((Data4 And 240) / 16)
        Else
            ' Failure yields plain "Error".
            Return "Error"
        End If

    End Function

#End Region


#Region " Get Firmware Month "
    '------------------------------------------------------------------------------------------------------
    '-     This command gets the firmware month for the current TMD2 attached.                            -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    '------------------------------------------------------------------------------------------------------
    '-         PacketNumber                   1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         PacketSize                     1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         Command                        1 byte                     128                               -
    '-         **************************************************************************************    -
    '-         Data1                          1 Byte                     N/A                               -
    '-         **************************************************************************************    -
    '-         Data2                          1 Byte                     N/A                               -
    '-         **************************************************************************************    -
    '-         Data3                          1 Byte                     N/A                               -    
    '-         **************************************************************************************    -
    '-         Data4                          1 Byte                     N/A                               -
    '-         **************************************************************************************    -
    '-         EndOfPacket                    1 byte                     170                               -
    '------------------------------------------------------------------------------------------------------
    '-         Success Return                 String                     0                                 -
    '-         Failure Return                 String                     "Error"                           -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    Public Function Get_Firmware_Month(ByVal DeviceHandle As String) As String

        ' Virtual mode returns VirtualFirmwareMonth directly, with no masking.
        If VirtualMode = True Then
            Return (VirtualFirmwareMonth)
        End If

        ' Cleared before the query.
        ErrorDescription = ""
        ' Replaced by the Returns below.
        Get_Firmware_Month = ""

        ' Fresh board query; the month is the low half of Data4.
        Call Version_of_Board(DeviceHandle)

        ' Both statuses must be "Finished".
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
            ' Masking with 15 keeps the low four bits: Data4 = 37 gives 37 And 15 = 5, returned as
            ' "5". Values range from 0 to 15, so the mask itself does not limit them to twelve
            ' months.
            Return (Data4 And 15)
        Else
            ' Failure yields plain "Error".
            Return "Error"
        End If

    End Function

#End Region


#Region " Change Battery Enter "
    '------------------------------------------------------------------------------------------------------
    '-     This command presses the battery button for the TMD2 attached.                                 -
    '- SDL Board, M Range LC and FT Board.                                                                -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    '------------------------------------------------------------------------------------------------------
    '-         PacketNumber                   1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         PacketSize                     1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         Command                        1 byte                     96                                -
    '-         **************************************************************************************    -
    '-         EndOfPacket                    1 byte                     170                               -
    '------------------------------------------------------------------------------------------------------
    '-         Success Return                 String                     0                                 -
    '-         Failure Return                 String                     "Error"                           -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    Public Function Change_Battery_Enter(ByVal DeviceHandle As String) As String

        ' Virtual mode reports success ("0") without any button being pressed.
        If VirtualMode = True Then
            Return (0)
        End If

        ' Cleared before the board query.
        ErrorDescription = ""
        ' Replaced by one of the Returns below.
        Change_Battery_Enter = ""

        ' A button is pressed only after the board type is confirmed, so each press costs a board
        ' query before the button packet.
        Call Get_Version_of_Board(DeviceHandle) 'Get Type of Board

        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
            ' The numeric type decides whether a button press is allowed.
            Select Case TypeofBoardValue
                ' Types 5 and 10 have an empty branch, so they leave the Select and continue to
                ' the button packet; every other type, including the calibration type 16, is
                ' refused.
                Case 5, 10
                Case Else
                    ' Description marks a refused board rather than a failed exchange.
                    ErrorDescription = "Invalid Type of Board"
                    ' Nothing is sent for a refused board.
                    Return "Error"
            End Select
        Else
            ' Board query failed; no button packet is sent.
            Return "Error"
        End If

        ' The caller's handle is stored in the module-wide FT_Handle before sending; the
        ' assignment persists after this method returns.
        ModuleFTD2XX.FT_Handle = DeviceHandle

        ' NextPacketNumber runs before the other packet fields are set, so the packet number sent
        ' is whatever it leaves in PacketNumber.
        NextPacketNumber()

        ' PacketNumber keeps the value NextPacketNumber produced.
        PacketNumber = PacketNumber
        ' A button press is a four-byte request: packet number, size, command and end byte, with
        ' no data bytes.
        PacketSize = 4
        ' Command 96 is the battery/enter button; the other button methods differ from this one
        ' only in this byte, from 97 to 103.
        Command = 96
        ' End byte shared by every request.
        EndOfPacket = 170

        ' The received-side fields are filled before the exchange with the same packet number just
        ' sent.
        PacketNumberReceived = PacketNumber
        ' Size 4 for every button press.
        PacketSizeReceived = 4
        ' Command 1 for every button press, unlike the 128 of a memory read.
        CommandReceived = 1

        ' WritePacket sends the request; its outcome is known only through WriteStatus.
        WritePacket(False)

        ' ReadPacket runs only after the write has finished, so a failed write never waits for a
        ' reply.
        If WriteStatus <> "Finished" Then
            ' No read is attempted after a failed write.
            Return "Error"
        Else
            ' The reply is read as soon as the write has finished.
            ReadPacket(50)
            ' A missing or failed reply returns "Error" even though the button packet was already
            ' sent.
            If ReadStatus <> "Finished" Then
                ' The press may still have taken effect on the board; this result only reflects
                ' the reply.
                Return "Error"
            Else
                ' Success returns "0"; the reply's data bytes are not used for button presses.
                Return (0)
            End If
        End If

    End Function

#End Region


#Region " Change Tare Up "
    '------------------------------------------------------------------------------------------------------
    '-     This command presses the Tare Up button for the TMD2 attached.                                 -
    '- SDL Board, M Range LC and FT Board.                                                                -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    '------------------------------------------------------------------------------------------------------
    '-         PacketNumber                   1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         PacketSize                     1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         Command                        1 byte                     97                                -
    '-         **************************************************************************************    -
    '-         EndOfPacket                    1 byte                     170                               -
    '------------------------------------------------------------------------------------------------------
    '-         Success Return                 String                     0                                 -
    '-         Failure Return                 String                     "Error"                           -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    Public Function Change_Tare_Up(ByVal DeviceHandle As String) As String

        ' Virtual mode reports success without pressing tare/up.
        If VirtualMode = True Then
            Return (0)
        End If

        ' Cleared before the board query.
        ErrorDescription = ""
        ' Replaced by the Returns below.
        Change_Tare_Up = ""

        ' The board query runs before the press, as for every button.
        Call Get_Version_of_Board(DeviceHandle) 'Get Type of Board

        ' A failed board query blocks the press.
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
            ' Numeric type selects whether to continue.
            Select Case TypeofBoardValue
                ' Types 5 and 10 continue; the empty branch simply leaves the Select.
                Case 5, 10
                Case Else
                    ' Other types are refused with a description.
                    ErrorDescription = "Invalid Type of Board"
                    ' Nothing is sent for a refused board.
                    Return "Error"
            End Select
        Else
            ' Board query failure; no button packet is sent.
            Return "Error"
        End If

        ' Handle stored in the shared FT_Handle before sending.
        ModuleFTD2XX.FT_Handle = DeviceHandle

        ' Packet number advanced before the packet is built.
        NextPacketNumber()

        ' Keeps the number from NextPacketNumber.
        PacketNumber = PacketNumber
        ' Four-byte request with no data bytes.
        PacketSize = 4
        ' Command 97 presses tare/up.
        Command = 97
        ' End byte 170.
        EndOfPacket = 170

        ' Received-side packet number matches the one sent.
        PacketNumberReceived = PacketNumber
        ' Size 4, as for every button.
        PacketSizeReceived = 4
        ' Command 1, as for every button.
        CommandReceived = 1

        ' Sends the tare/up request.
        WritePacket(False)

        ' The read is attempted only after a finished write.
        If WriteStatus <> "Finished" Then
            ' Write failure ends the call without reading.
            Return "Error"
        Else
            ' Reads the reply after the write.
            ReadPacket(50)
            ' Failed reply returns "Error".
            If ReadStatus <> "Finished" Then
                ' Reports only the reply's failure.
                Return "Error"
            Else
                ' "0" on success.
                Return (0)
            End If
        End If

    End Function

#End Region


#Region " Change Display Back "
    '------------------------------------------------------------------------------------------------------
    '-     This command presses the Display Back button for the TMD2 attached.                            -
    '- SDL Board, M Range LC and FT Board.                                                                -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    '------------------------------------------------------------------------------------------------------
    '-         PacketNumber                   1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         PacketSize                     1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         Command                        1 byte                     98                                -
    '-         **************************************************************************************    -
    '-         EndOfPacket                    1 byte                     170                               -
    '------------------------------------------------------------------------------------------------------
    '-         Success Return                 String                     0                                 -
    '-         Failure Return                 String                     "Error"                           -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    Public Function Change_Display_Back(ByVal DeviceHandle As String) As String

        ' Virtual mode reports success without pressing display/back.
        If VirtualMode = True Then
            Return (0)
        End If

        ' Cleared before the board query.
        ErrorDescription = ""
        ' Replaced by the Returns below.
        Change_Display_Back = ""

        ' Board type is confirmed before the press.
        Call Get_Version_of_Board(DeviceHandle) 'Get Type of Board

        ' A failed board query blocks the press.
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
            ' Numeric type selects whether to continue.
            Select Case TypeofBoardValue
                ' Types 5 and 10 continue past the Select.
                Case 5, 10
                Case Else
                    ' Other types are refused.
                    ErrorDescription = "Invalid Type of Board"
                    ' Nothing is sent.
                    Return "Error"
            End Select
        Else
            ' Board query failure; no packet is sent.
            Return "Error"
        End If

        ' Handle stored in the shared FT_Handle.
        ModuleFTD2XX.FT_Handle = DeviceHandle

        ' Packet number advanced first.
        NextPacketNumber()

        ' Keeps the number from NextPacketNumber.
        PacketNumber = PacketNumber
        ' Four-byte request.
        PacketSize = 4
        ' Command 98 presses display/back.
        Command = 98
        ' End byte 170.
        EndOfPacket = 170

        ' Packet number copied for the reply side.
        PacketNumberReceived = PacketNumber
        ' Size 4.
        PacketSizeReceived = 4
        ' Command 1.
        CommandReceived = 1

        ' Sends the display/back request.
        WritePacket(False)

        ' Read only after a finished write.
        If WriteStatus <> "Finished" Then
            ' Write failure returns at once.
            Return "Error"
        Else
            ' Reads the reply.
            ReadPacket(50)
            ' Failed reply returns "Error".
            If ReadStatus <> "Finished" Then
                ' Reports the reply failure.
                Return "Error"
            Else
                ' "0" on success.
                Return (0)
            End If
        End If

    End Function

#End Region


#Region " Change Reset Left "
    '------------------------------------------------------------------------------------------------------
    '-     This command presses the Reset Left button for the TMD2 attached.                              -
    '- SDL Board, M Range LC and FT Board.                                                                -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    '------------------------------------------------------------------------------------------------------
    '-         PacketNumber                   1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         PacketSize                     1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         Command                        1 byte                     99                                -
    '-         **************************************************************************************    -
    '-         EndOfPacket                    1 byte                     170                               -
    '------------------------------------------------------------------------------------------------------
    '-         Success Return                 String                     0                                 -
    '-         Failure Return                 String                     "Error"                           -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    Public Function Change_Reset_Left(ByVal DeviceHandle As String) As String

        ' Virtual mode reports success without pressing reset/left.
        If VirtualMode = True Then
            Return (0)
        End If

        ' Cleared before the board query.
        ErrorDescription = ""
        ' Replaced by the Returns below.
        Change_Reset_Left = ""

        ' Board type is confirmed before the press.
        Call Get_Version_of_Board(DeviceHandle) 'Get Type of Board

        ' A failed query blocks the press.
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
            ' Numeric type selects whether to continue.
            Select Case TypeofBoardValue
                ' Types 5 and 10 continue.
                Case 5, 10
                Case Else
                    ' Other types are refused.
                    ErrorDescription = "Invalid Type of Board"
                    ' Nothing is sent.
                    Return "Error"
            End Select
        Else
            ' Board query failure; no packet is sent.
            Return "Error"
        End If

        ' Handle stored in the shared FT_Handle.
        ModuleFTD2XX.FT_Handle = DeviceHandle

        ' Packet number advanced first.
        NextPacketNumber()

        ' Keeps the number from NextPacketNumber.
        PacketNumber = PacketNumber
        ' Four-byte request.
        PacketSize = 4
        ' Command 99 presses reset/left.
        Command = 99
        ' End byte 170.
        EndOfPacket = 170

        ' Packet number copied for the reply side.
        PacketNumberReceived = PacketNumber
        ' Size 4.
        PacketSizeReceived = 4
        ' Command 1.
        CommandReceived = 1

        ' Sends the reset/left request.
        WritePacket(False)

        ' Read only after a finished write.
        If WriteStatus <> "Finished" Then
            ' Write failure returns at once.
            Return "Error"
        Else
            ' Reads the reply.
            ReadPacket(50)
            ' Failed reply returns "Error".
            If ReadStatus <> "Finished" Then
                ' Reports the reply failure.
                Return "Error"
            Else
                ' "0" on success.
                Return (0)
            End If
        End If

    End Function

#End Region


#Region " Change Menu "
    '------------------------------------------------------------------------------------------------------
    '-     This command presses the Menu button for the TMD2 attached.                                    -
    '- SDL Board, M Range LC and FT Board.                                                                -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    '------------------------------------------------------------------------------------------------------
    '-         PacketNumber                   1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         PacketSize                     1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         Command                        1 byte                     100                               -
    '-         **************************************************************************************    -
    '-         EndOfPacket                    1 byte                     170                               -
    '------------------------------------------------------------------------------------------------------
    '-         Success Return                 String                     0                                 -
    '-         Failure Return                 String                     "Error"                           -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    Public Function Change_Menu(ByVal DeviceHandle As String) As String

        ' Virtual mode reports success without pressing menu.
        If VirtualMode = True Then
            Return (0)
        End If

        ' Cleared before the board query.
        ErrorDescription = ""
        ' Replaced by the Returns below.
        Change_Menu = ""

        ' Board type is confirmed before the press.
        Call Get_Version_of_Board(DeviceHandle) 'Get Type of Board

        ' A failed query blocks the press.
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
            ' Numeric type selects whether to continue.
            Select Case TypeofBoardValue
                ' Types 5 and 10 continue.
                Case 5, 10
                Case Else
                    ' Other types are refused.
                    ErrorDescription = "Invalid Type of Board"
                    ' Nothing is sent.
                    Return "Error"
            End Select
        Else
            ' Board query failure; no packet is sent.
            Return "Error"
        End If

        ' Handle stored in the shared FT_Handle.
        ModuleFTD2XX.FT_Handle = DeviceHandle

        ' Packet number advanced first.
        NextPacketNumber()

        ' Keeps the number from NextPacketNumber.
        PacketNumber = PacketNumber
        ' Four-byte request.
        PacketSize = 4
        ' Command 100 presses menu.
        Command = 100
        ' End byte 170.
        EndOfPacket = 170

        ' Packet number copied for the reply side.
        PacketNumberReceived = PacketNumber
        ' Size 4.
        PacketSizeReceived = 4
        ' Command 1.
        CommandReceived = 1

        ' Sends the menu request.
        WritePacket(False)

        ' Read only after a finished write.
        If WriteStatus <> "Finished" Then
            ' Write failure returns at once.
            Return "Error"
        Else
            ' Reads the reply.
            ReadPacket(50)
            ' Failed reply returns "Error".
            If ReadStatus <> "Finished" Then
                ' Reports the reply failure.
                Return "Error"
            Else
                ' "0" on success.
                Return (0)
            End If
        End If

    End Function

#End Region


#Region " Change Unit Right "
    '------------------------------------------------------------------------------------------------------
    '-     This command presses the Unit Right button for the TMD2 attached.                              -
    '- SDL Board, M Range LC and FT Board.                                                                -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    '------------------------------------------------------------------------------------------------------
    '-         PacketNumber                   1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         PacketSize                     1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         Command                        1 byte                     101                               -
    '-         **************************************************************************************    -
    '-         EndOfPacket                    1 byte                     170                               -
    '------------------------------------------------------------------------------------------------------
    '-         Success Return                 String                     0                                 -
    '-         Failure Return                 String                     "Error"                           -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    Public Function Change_Unit_Right(ByVal DeviceHandle As String) As String

        ' Virtual mode reports success without pressing unit/right.
        If VirtualMode = True Then
            Return (0)
        End If

        ' Cleared before the board query.
        ErrorDescription = ""
        ' Replaced by the Returns below.
        Change_Unit_Right = ""

        ' Board type is confirmed before the press.
        Call Get_Version_of_Board(DeviceHandle) 'Get Type of Board

        ' A failed query blocks the press.
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
            ' Numeric type selects whether to continue.
            Select Case TypeofBoardValue
                ' Types 5 and 10 continue.
                Case 5, 10
                Case Else
                    ' Other types are refused.
                    ErrorDescription = "Invalid Type of Board"
                    ' Nothing is sent.
                    Return "Error"
            End Select
        Else
            ' Board query failure; no packet is sent.
            Return "Error"
        End If

        ' Handle stored in the shared FT_Handle.
        ModuleFTD2XX.FT_Handle = DeviceHandle

        ' Packet number advanced first.
        NextPacketNumber()

        ' Keeps the number from NextPacketNumber.
        PacketNumber = PacketNumber
        ' Four-byte request.
        PacketSize = 4
        ' Command 101 presses unit/right.
        Command = 101
        ' End byte 170.
        EndOfPacket = 170

        ' Packet number copied for the reply side.
        PacketNumberReceived = PacketNumber
        ' Size 4.
        PacketSizeReceived = 4
        ' Command 1.
        CommandReceived = 1

        ' Sends the unit/right request.
        WritePacket(False)

        ' Read only after a finished write.
        If WriteStatus <> "Finished" Then
            ' Write failure returns at once.
            Return "Error"
        Else
            ' Reads the reply.
            ReadPacket(50)
            ' Failed reply returns "Error".
            If ReadStatus <> "Finished" Then
                ' Reports the reply failure.
                Return "Error"
            Else
                ' "0" on success.
                Return (0)
            End If
        End If

    End Function

#End Region


#Region " Change Shunt Exit "
    '------------------------------------------------------------------------------------------------------
    '-     This command presses the Shunt Exit button for the TMD2 attached.                              -
    '- SDL Board, M Range LC and FT Board.                                                                -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    '------------------------------------------------------------------------------------------------------
    '-         PacketNumber                   1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         PacketSize                     1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         Command                        1 byte                     102                               -
    '-         **************************************************************************************    -
    '-         EndOfPacket                    1 byte                     170                               -
    '------------------------------------------------------------------------------------------------------
    '-         Success Return                 String                     0                                 -
    '-         Failure Return                 String                     "Error"                           -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    Public Function Change_Shunt_Exit(ByVal DeviceHandle As String) As String

        ' Virtual mode reports success without pressing shunt/exit.
        If VirtualMode = True Then
            Return (0)
        End If

        ' Cleared before the board query.
        ErrorDescription = ""
        ' Replaced by the Returns below.
        Change_Shunt_Exit = ""

        ' Board type is confirmed before the press.
        Call Get_Version_of_Board(DeviceHandle) 'Get Type of Board

        ' A failed query blocks the press.
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
            ' Get_Shunt_Resistor reads only from type 16, while this shunt/exit button is accepted
            ' only on types 5 and 10.
            Select Case TypeofBoardValue
                ' Types 5 and 10 continue.
                Case 5, 10
                Case Else
                    ' Other types are refused.
                    ErrorDescription = "Invalid Type of Board"
                    ' Nothing is sent.
                    Return "Error"
            End Select
        Else
            ' Board query failure; no packet is sent.
            Return "Error"
        End If

        ' Handle stored in the shared FT_Handle.
        ModuleFTD2XX.FT_Handle = DeviceHandle

        ' Packet number advanced first.
        NextPacketNumber()

        ' Keeps the number from NextPacketNumber.
        PacketNumber = PacketNumber
        ' Four-byte request.
        PacketSize = 4
        ' Command 102 presses shunt/exit.
        Command = 102
        ' End byte 170.
        EndOfPacket = 170

        ' Packet number copied for the reply side.
        PacketNumberReceived = PacketNumber
        ' Size 4.
        PacketSizeReceived = 4
        ' Command 1.
        CommandReceived = 1

        ' Sends the shunt/exit request.
        WritePacket(False)

        ' Read only after a finished write.
        If WriteStatus <> "Finished" Then
            ' Write failure returns at once.
            Return "Error"
        Else
            ' Reads the reply.
            ReadPacket(50)
            ' Failed reply returns "Error".
            If ReadStatus <> "Finished" Then
                ' Reports the reply failure.
                Return "Error"
            Else
                ' "0" on success.
                Return (0)
            End If
        End If

    End Function

#End Region


#Region " Change Hold Down "
    '------------------------------------------------------------------------------------------------------
    '-     This command presses the Hold Down button for the TMD2 attached.                               -
    '- SDL Board, M Range LC and FT Board.                                                                -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    '------------------------------------------------------------------------------------------------------
    '-         PacketNumber                   1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         PacketSize                     1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         Command                        1 byte                     103                               -
    '-         **************************************************************************************    -
    '-         EndOfPacket                    1 byte                     170                               -
    '------------------------------------------------------------------------------------------------------
    '-         Success Return                 String                     0                                 -
    '-         Failure Return                 String                     "Error"                           -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    Public Function Change_Hold_Down(ByVal DeviceHandle As String) As String

        ' Virtual mode reports success without pressing hold/down.
        If VirtualMode = True Then
            Return (0)
        End If

        ' Cleared before the board query.
        ErrorDescription = ""
        ' Replaced by the Returns below.
        Change_Hold_Down = ""

        ' Board type is confirmed before the press.
        Call Get_Version_of_Board(DeviceHandle) 'Get Type of Board

        ' A failed query blocks the press.
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
            ' Numeric type selects whether to continue.
            Select Case TypeofBoardValue
                ' Types 5 and 10 continue.
                Case 5, 10
                Case Else
                    ' Other types are refused.
                    ErrorDescription = "Invalid Type of Board"
                    ' Nothing is sent.
                    Return "Error"
            End Select
        Else
            ' Board query failure; no packet is sent.
            Return "Error"
        End If

        ' Handle stored in the shared FT_Handle.
        ModuleFTD2XX.FT_Handle = DeviceHandle

        ' Packet number advanced first.
        NextPacketNumber()

        ' Keeps the number from NextPacketNumber.
        PacketNumber = PacketNumber
        ' Four-byte request.
        PacketSize = 4
        ' Command 103 presses hold/down, the last of the eight button commands from 96 to 103.
        Command = 103
        ' End byte 170.
        EndOfPacket = 170

        ' Packet number copied for the reply side.
        PacketNumberReceived = PacketNumber
        ' Size 4.
        PacketSizeReceived = 4
        ' Command 1.
        CommandReceived = 1

        ' Sends the hold/down request.
        WritePacket(False)

        ' Read only after a finished write.
        If WriteStatus <> "Finished" Then
            ' Write failure returns at once.
            Return "Error"
        Else
            ' Reads the reply.
            ReadPacket(50)
            ' Failed reply returns "Error".
            If ReadStatus <> "Finished" Then
                ' Reports the reply failure.
                Return "Error"
            Else
                ' "0" on success.
                Return (0)
            End If
        End If

    End Function

#End Region


#Region " Read Memory Register "
    '------------------------------------------------------------------------------------------------------
    '-     This command Reads the memory register for the TMD2 attached.                                  -
    ' Value Saved into RAM.                                                                               -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    '------------------------------------------------------------------------------------------------------
    '-         PacketNumber                   1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         PacketSize                     1 byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         Command                        1 byte                     128                               -
    '-         **************************************************************************************    -
    '-         Data1                          1 Byte                     0 - 255                           -
    '-         **************************************************************************************    -
    '-         Data2                          1 Byte                     N/A                               -
    '-         **************************************************************************************    -
    '-         Data3                          1 Byte                     N/A                               -    
    '-         **************************************************************************************    -
    '-         Data4                          1 Byte                     N/A                               -
    '-         **************************************************************************************    -
    '-         EndOfPacket                    1 byte                     170                               -
    '------------------------------------------------------------------------------------------------------
    '-         Success Return                 String                     0                                 -
    '-         Failure Return                 String                     "Error"                           -
    '--------------------------------------------PACKET SUMMARY--------------------------------------------
    Public Function Read_Memory_Register(ByVal DeviceHandle As String, ByVal Address As Byte) As String

        ' Virtual mode returns "0" without consulting any Virtual field; Get_Average_Setting
        ' returns earlier in virtual mode and never reaches this branch.
        If VirtualMode = True Then
            Return (0)
        End If

        ' Cleared before the exchange.
        ErrorDescription = ""
        ' Replaced by the Returns below.
        Read_Memory_Register = ""

        If Address >= 0 And Address <= 255 Then
        Else
            ErrorDescription = "Invalid Address"
            Return "Error"
        End If

        ' Handle stored in the shared FT_Handle before sending. Unlike the button and calibration
        ' methods, no board query runs first, so any board type is read.
        ModuleFTD2XX.FT_Handle = DeviceHandle

        ' Packet number advanced before the packet is built.
        NextPacketNumber()

        ' Keeps the number from NextPacketNumber.
        PacketNumber = PacketNumber
        ' Size 5 counts one more byte than the button packets: the address in Data1.
        PacketSize = 5
        ' Command 128 selects a memory read.
        Command = 128
        ' The address travels in Data1, the same field that holds the board type after a board
        ' query, so a later query replaces it.
        Data1 = Address
        ' End byte 170.
        EndOfPacket = 170

        ' Received-side fields are set before the exchange, with the same packet number just sent.
        PacketNumberReceived = PacketNumber
        ' Size 6, one more than the request's 5.
        PacketSizeReceived = 6
        ' Command 128, the same value as the command sent.
        CommandReceived = 128

        ' Sends the memory-read request.
        WritePacket(False)

        ' Read only after a finished write.
        If WriteStatus <> "Finished" Then
            ' Write failure returns at once.
            Return "Error"
        Else
            ' Reads the reply.
            ReadPacket(50)
            ' Failed reply returns "Error".
            If ReadStatus <> "Finished" Then
                ' No register value is returned on this path.
                Return "Error"
            Else
                ' The register value is Data2 of the reply, 0 to 255, returned as text;
                ' Get_Average_Setting reads the same byte directly after calling this method.
                Return (Data2)
            End If
        End If

    End Function

#End Region

End Class
