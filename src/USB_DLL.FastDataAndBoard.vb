' Builds and sends fixed-layout command packets to sensor boards through shared class fields, and
' returns each reply's outcome as a string, where "Error" marks a failed write, read or check.
' Every hardware call follows one order: clear ErrorDescription, convert the handle into
' FT_Handle, advance the packet number, set the outgoing command and the reply it expects in class
' fields, call WritePacket, and read the reply only if WriteStatus is "Finished".
' Fast_Data_Request then unpacks FT_In_Buffer into samples, stores them in the per-device logging
' arrays and renders them as delimited text. With VirtualMode set, calls skip the hardware: the
' fast request logs one made-up sample and waits according to the sampling rate, and the other
' public calls return "0".
Partial Public Class USB_DLL

    ''' <summary>
    ''' Requests one batch of readings, logs them and returns them as text. Each sample becomes a
    ''' row of sample number, batch count, value, three empty fields and the timestamp twice, each
    ''' field followed by the delimiter and with no line break between rows; "Error" signals a
    ''' failure and "" an empty batch.
    ''' </summary>
    Public Function Fast_Data_Request(ByVal DeviceHandle As String, ByVal DelimitedStyle As Integer, ByVal DeviceNumber As Integer, ByVal BoardType As String, ByVal SamplingRate As String, ByVal FirmwareVersion As String, Optional ByVal ChannelNumber As Byte = 0) As String

        Dim j As Integer
        Dim TempStr As String = ""
        Dim DelimitedChar As String = ""
        Dim DelimitedChar2 As String = ""

        ' Style 0 gives commas, 1 gives tabs and any other value falls back to commas; both
        ' delimiter variables hold the same character in every branch.
        If DelimitedStyle = 0 Then
            DelimitedChar = ","
            DelimitedChar2 = ","
        ElseIf DelimitedStyle = 1 Then
            DelimitedChar = vbTab
            DelimitedChar2 = vbTab
        Else
            DelimitedChar = ","
            DelimitedChar2 = ","
        End If


        ' Virtual mode logs a single sample on channel 0 at position 0 (j is still 0 here) using
        ' VirtualNormalDataRequest, then waits to mimic the board's pace.
        If VirtualMode Then

            NumberFormat = CultureInformation.NumberFormat

            'Assign Date Time Format
            'Use the long date pattern keeping in mind this pattern
            'situation for the culture
            DateTimeFormat = CultureInformation.DateTimeFormat

            CurrentDate = System.DateTime.Now.ToString(DateTimeFormat.LongDatePattern)
            CurrentTime = System.DateTime.Now.ToString(DateTimeFormat.LongTimePattern)
            DateAndTime = System.DateTime.Now

            ArrayCounter = FastDataLoggingCounter(DeviceNumber, 0)
            FastDataLoggingSampleNumber(DeviceNumber, 0, j) = ArrayCounter
            FastDataLoggingNumberOfSamples(DeviceNumber, 0, j) = 1
            FastDataLoggingADCValue(DeviceNumber, 0, j) = VirtualNormalDataRequest
            FastDataLoggingDateAndTime(DeviceNumber, 0, j) = DateAndTime

            ' The virtual row uses the same eight-field layout as a hardware row, with a batch
            ' count of 1.
            TempStr = TempStr + CStr(FastDataLoggingCounter(DeviceNumber, 0)) + DelimitedChar
            TempStr = TempStr + "1" + DelimitedChar
            TempStr = TempStr + CStr(VirtualNormalDataRequest) + DelimitedChar
            TempStr = TempStr + "" + DelimitedChar
            TempStr = TempStr + "" + DelimitedChar
            TempStr = TempStr + "" + DelimitedChar
            TempStr = TempStr + CStr(DateAndTime) + DelimitedChar
            TempStr = TempStr + CStr(DateAndTime) + DelimitedChar2
            FastDataLoggingCounter(DeviceNumber, 0) = FastDataLoggingCounter(DeviceNumber, 0) + 1

            ' The wait shrinks as the setting rises, from Delay2(400) for "0" to Delay2(1) for
            ' "15". SamplingRate is compared as text, so a value outside "0" to "15", or one such
            ' as "01", matches no case and returns without waiting.
            Select Case SamplingRate
                Case "0"
                    Delay2(400)
                Case "1"
                    Delay2(100)
                Case "2"
                    Delay2(50)
                Case "3"
                    Delay2(40)
                Case "4"
                    Delay2(1000 / 30)
                Case "5"
                    Delay2(20)
                Case "6"
                    Delay2(1000 / 60)
                Case "7"
                    Delay2(12.5)
                Case "8"
                    Delay2(10)
                Case "9"
                    Delay2(1000 / 150)
                Case "10"
                    Delay2(5)
                Case "11"
                    Delay2(4)
                Case "12"
                    Delay2(1000 / 300)
                Case "13"
                    Delay2(2)
                Case "14"
                    Delay2(1000 / 750)
                Case "15"
                    Delay2(1)
            End Select

        Else

            ErrorDescription = ""
            TempStr = ""

            ' CDbl parses with the current culture; a version of 3 or lower is refused, so "3"
            ' fails and "3.1" passes, and non-numeric text throws.
            If (CDbl(FirmwareVersion)) <= 3 Then
                ErrorDescription = "Invalid Firmware Version"
                TempStr = "Error"
                GoTo ExitFunction
            Else
                ' BoardType is a String converted implicitly to Integer here, and this stored
                ' value is checked and then drives every later choice in the method.
                TypeofBoardValue = BoardType
                ' The accepted board types are 1 to 4, 6 to 9, 11 to 14 and 16; any other value
                ' ends the call with "Invalid Type of Board".
                Select Case TypeofBoardValue
                    Case 1, 2, 3, 4, 6, 7, 8, 9, 11, 12, 13, 14, 16
                        'Good Command
                    Case Else
                        ErrorDescription = "Invalid Type of Board"
                        TempStr = "Error"
                        GoTo ExitFunction
                End Select
            End If

            ' DeviceHandle is text holding the numeric handle; CInt throws if it is not a number.
            FT_Handle = CInt(DeviceHandle)

            Sampling_Rate_Setting = SamplingRate

            ' The packet number advances before each command, and the reply is expected to carry
            ' the same number.
            Call NextPacketNumber()


            ' Board type 9 sends a 5-byte "S" packet naming ChannelNumber and passes True to
            ' WritePacket; every other type sends a 4-byte "C" packet and passes False.
            Select Case TypeofBoardValue
                Case 9
                    PacketNumber = PacketNumber
                    PacketSize = 5
                    Command = AscW("S")
                    Channel = ChannelNumber
                    EndOfPacket = &HAA
                    PacketNumberReceived = PacketNumber
                    ' Zeroed here; after ReadFastPacket it is read as the reply's size, which sets
                    ' how many samples are unpacked.
                    PacketSizeReceived = 0
                    CommandReceived = AscW("S")

                    Call WritePacket(True)

                Case Else

                    PacketNumber = PacketNumber
                    PacketSize = 4
                    Command = AscW("C")
                    EndOfPacket = &HAA
                    PacketNumberReceived = PacketNumber
                    PacketSizeReceived = 0
                    CommandReceived = AscW("C")

                    Call WritePacket(False)

            End Select

            If WriteStatus <> "Finished" Then
                TempStr = "Error"
            Else
                ' Both paths wait Delay2(1.5) before reading; board type 8 passes 5 to
                ' ReadFastPacket where the others pass 1.
                Select Case TypeofBoardValue
                    Case 8

                        Delay2(1.5)
                        Call ReadFastPacket(5)
                    Case Else
                        Delay2(1.5)
                        Call ReadFastPacket(1)
                End Select


                If ReadFastStatus <> "Finished" Then
                    TempStr = "Error"
                Else
                    'Assign Date Time Format
                    'Use the long date pattern keeping in mind this pattern
                    'situation for the culture
                    NumberFormat = CultureInformation.NumberFormat

                    DateTimeFormat = CultureInformation.DateTimeFormat

                    CurrentDate = System.DateTime.Now.ToString(DateTimeFormat.LongDatePattern)
                    CurrentTime = System.DateTime.Now.ToString(DateTimeFormat.LongTimePattern)
                    DateAndTime = System.DateTime.Now
                    ' A 4-byte reply carries no sample bytes, so the batch count at position 0 is
                    ' set to 0 and an empty string is returned rather than "Error".
                    If PacketSizeReceived = 4 Then
                        FastDataLoggingNumberOfSamples(DeviceNumber, 0, 0) = 0
                        TempStr = ""
                    Else
                        ' Reply bytes from index 3 on are samples, and PacketSizeReceived minus 4
                        ' is their byte count. The board type and rate setting choose 3 or 2 bytes
                        ' per sample, or 4 or 3 for type 9, whose first byte is the channel.
                        Select Case TypeofBoardValue
                            Case 1, 2, 3, 6, 7, 11, 12, 13, 16
                                ' For these types, settings up to 13 use 3-byte samples decoded by
                                ' Calculate_ADC_Value_Fast_Data_Request. For example, a 34-byte
                                ' reply gives (34-4)/3 = 10 samples, taken from bytes 3 to 32.
                                If CDbl(Sampling_Rate_Setting) <= 13 Then
                                    For j = 0 To ((PacketSizeReceived - 4) / 3) - 1

                                        Data1 = FT_In_Buffer(3 + (3 * j))
                                        Data2 = FT_In_Buffer(4 + (3 * j))
                                        Data3 = FT_In_Buffer(5 + (3 * j))

                                        ArrayCounter = FastDataLoggingCounter(DeviceNumber, 0)
                                        FastDataLoggingSampleNumber(DeviceNumber, 0, j) = ArrayCounter
                                        ' The / operator gives a floating-point result, and
                                        ' storing it into a Byte rounds it when the byte count is
                                        ' not an exact multiple of the sample size.
                                        FastDataLoggingNumberOfSamples(DeviceNumber, 0, j) = ((PacketSizeReceived - 4) / 3)
                                        FastDataLoggingADCValue(DeviceNumber, 0, j) = Calculate_ADC_Value_Fast_Data_Request(Data1, Data2, Data3)
                                        FastDataLoggingDateAndTime(DeviceNumber, 0, j) = DateAndTime

                                        ' The value is decoded twice, once to store and once for
                                        ' the text; the row shows the counter before it is
                                        ' incremented, so it matches the stored sample number.
                                        TempStr = TempStr + CStr(FastDataLoggingCounter(DeviceNumber, 0)) + DelimitedChar
                                        TempStr = TempStr + CStr((PacketSizeReceived - 4) / 3) + DelimitedChar
                                        TempStr = TempStr + CStr(Calculate_ADC_Value_Fast_Data_Request(Data1, Data2, Data3)) + DelimitedChar
                                        TempStr = TempStr + "" + DelimitedChar
                                        TempStr = TempStr + "" + DelimitedChar
                                        TempStr = TempStr + "" + DelimitedChar
                                        TempStr = TempStr + CStr(DateAndTime) + DelimitedChar
                                        TempStr = TempStr + CStr(DateAndTime) + DelimitedChar2
                                        FastDataLoggingCounter(DeviceNumber, 0) = FastDataLoggingCounter(DeviceNumber, 0) + 1

                                    Next
                                ElseIf CDbl(Sampling_Rate_Setting) >= 14 Then
                                    ' Settings of 14 and up use 2-byte samples decoded by
                                    ' Calculate_ADC_Value_Fast_Data_Request2. For example, a
                                    ' 34-byte reply gives (34-4)/2 = 15 samples, taken from bytes
                                    ' 3 to 32.
                                    For j = 0 To CInt(((PacketSizeReceived - 4) / 2) - 1)
                                        Data1 = FT_In_Buffer(3 + (2 * j))
                                        Data2 = FT_In_Buffer(4 + (2 * j))

                                        ArrayCounter = FastDataLoggingCounter(DeviceNumber, 0)
                                        FastDataLoggingSampleNumber(DeviceNumber, 0, j) = ArrayCounter
                                        FastDataLoggingNumberOfSamples(DeviceNumber, 0, j) = ((PacketSizeReceived - 4) / 2)
                                        FastDataLoggingADCValue(DeviceNumber, 0, j) = Calculate_ADC_Value_Fast_Data_Request2(Data1, Data2)
                                        FastDataLoggingDateAndTime(DeviceNumber, 0, j) = DateAndTime

                                        TempStr = TempStr + CStr(FastDataLoggingCounter(DeviceNumber, 0)) + DelimitedChar
                                        TempStr = TempStr + CStr((PacketSizeReceived - 4) / 2) + DelimitedChar
                                        TempStr = TempStr + CStr(Calculate_ADC_Value_Fast_Data_Request2(Data1, Data2)) + DelimitedChar
                                        TempStr = TempStr + "" + DelimitedChar
                                        TempStr = TempStr + "" + DelimitedChar
                                        TempStr = TempStr + "" + DelimitedChar
                                        TempStr = TempStr + CStr(DateAndTime) + DelimitedChar
                                        TempStr = TempStr + CStr(DateAndTime) + DelimitedChar2
                                        FastDataLoggingCounter(DeviceNumber, 0) = FastDataLoggingCounter(DeviceNumber, 0) + 1

                                    Next

                                End If
                            ' Types 4 and 14 switch to 2-byte samples one setting earlier than the
                            ' types above, at 13 instead of 14.
                            Case 4, 14
                                If CDbl(Sampling_Rate_Setting) <= 12 Then
                                    For j = 0 To ((PacketSizeReceived - 4) / 3) - 1

                                        Data1 = FT_In_Buffer(3 + (3 * j))
                                        Data2 = FT_In_Buffer(4 + (3 * j))
                                        Data3 = FT_In_Buffer(5 + (3 * j))

                                        ArrayCounter = FastDataLoggingCounter(DeviceNumber, 0)
                                        FastDataLoggingSampleNumber(DeviceNumber, 0, j) = ArrayCounter
                                        FastDataLoggingNumberOfSamples(DeviceNumber, 0, j) = ((PacketSizeReceived - 4) / 3)
                                        FastDataLoggingADCValue(DeviceNumber, 0, j) = Calculate_ADC_Value_Fast_Data_Request(Data1, Data2, Data3)
                                        FastDataLoggingDateAndTime(DeviceNumber, 0, j) = DateAndTime

                                        TempStr = TempStr + CStr(FastDataLoggingCounter(DeviceNumber, 0)) + DelimitedChar
                                        TempStr = TempStr + CStr((PacketSizeReceived - 4) / 3) + DelimitedChar
                                        TempStr = TempStr + CStr(Calculate_ADC_Value_Fast_Data_Request(Data1, Data2, Data3)) + DelimitedChar
                                        TempStr = TempStr + "" + DelimitedChar
                                        TempStr = TempStr + "" + DelimitedChar
                                        TempStr = TempStr + "" + DelimitedChar
                                        TempStr = TempStr + CStr(DateAndTime) + DelimitedChar
                                        TempStr = TempStr + CStr(DateAndTime) + DelimitedChar2
                                        FastDataLoggingCounter(DeviceNumber, 0) = FastDataLoggingCounter(DeviceNumber, 0) + 1

                                    Next
                                ElseIf CDbl(Sampling_Rate_Setting) >= 13 Then
                                    For j = 0 To CInt(((PacketSizeReceived - 4) / 2) - 1)
                                        Data1 = FT_In_Buffer(3 + (2 * j))
                                        Data2 = FT_In_Buffer(4 + (2 * j))

                                        ArrayCounter = FastDataLoggingCounter(DeviceNumber, 0)
                                        FastDataLoggingSampleNumber(DeviceNumber, 0, j) = ArrayCounter
                                        FastDataLoggingNumberOfSamples(DeviceNumber, 0, j) = ((PacketSizeReceived - 4) / 2)
                                        FastDataLoggingADCValue(DeviceNumber, 0, j) = Calculate_ADC_Value_Fast_Data_Request2(Data1, Data2)
                                        FastDataLoggingDateAndTime(DeviceNumber, 0, j) = DateAndTime

                                        TempStr = TempStr + CStr(FastDataLoggingCounter(DeviceNumber, 0)) + DelimitedChar
                                        TempStr = TempStr + CStr((PacketSizeReceived - 4) / 2) + DelimitedChar
                                        TempStr = TempStr + CStr(Calculate_ADC_Value_Fast_Data_Request2(Data1, Data2)) + DelimitedChar
                                        TempStr = TempStr + "" + DelimitedChar
                                        TempStr = TempStr + "" + DelimitedChar
                                        TempStr = TempStr + "" + DelimitedChar
                                        TempStr = TempStr + CStr(DateAndTime) + DelimitedChar
                                        TempStr = TempStr + CStr(DateAndTime) + DelimitedChar2
                                        FastDataLoggingCounter(DeviceNumber, 0) = FastDataLoggingCounter(DeviceNumber, 0) + 1

                                    Next

                                End If
                            ' Type 8 always uses 3-byte samples, whatever the rate setting.
                            Case 8
                                For j = 0 To ((PacketSizeReceived - 4) / 3) - 1

                                    Data1 = FT_In_Buffer(3 + (3 * j))
                                    Data2 = FT_In_Buffer(4 + (3 * j))
                                    Data3 = FT_In_Buffer(5 + (3 * j))

                                    ArrayCounter = FastDataLoggingCounter(DeviceNumber, 0)
                                    FastDataLoggingSampleNumber(DeviceNumber, 0, j) = ArrayCounter
                                    FastDataLoggingNumberOfSamples(DeviceNumber, 0, j) = ((PacketSizeReceived - 4) / 3)
                                    FastDataLoggingADCValue(DeviceNumber, 0, j) = Calculate_ADC_Value_Fast_Data_Request(Data1, Data2, Data3)
                                    FastDataLoggingDateAndTime(DeviceNumber, 0, j) = DateAndTime

                                    TempStr = TempStr + CStr(FastDataLoggingCounter(DeviceNumber, 0)) + DelimitedChar
                                    TempStr = TempStr + CStr((PacketSizeReceived - 4) / 3) + DelimitedChar
                                    TempStr = TempStr + CStr(Calculate_ADC_Value_Fast_Data_Request(Data1, Data2, Data3)) + DelimitedChar
                                    TempStr = TempStr + "" + DelimitedChar
                                    TempStr = TempStr + "" + DelimitedChar
                                    TempStr = TempStr + "" + DelimitedChar
                                    TempStr = TempStr + CStr(DateAndTime) + DelimitedChar
                                    TempStr = TempStr + CStr(DateAndTime) + DelimitedChar2
                                    FastDataLoggingCounter(DeviceNumber, 0) = FastDataLoggingCounter(DeviceNumber, 0) + 1

                                Next
                            ' Type 9 samples start with a channel byte that indexes the counter
                            ' and the arrays, so each channel keeps its own numbering, and the
                            ' channel byte must fall within the arrays' second dimension. The
                            ' channel also appears as a column after the batch count. For example,
                            ' a 44-byte reply at setting 13 or below gives (44-4)/4 = 10 samples.
                            Case 9
                                If CDbl(Sampling_Rate_Setting) <= 13 Then
                                    For j = 0 To ((PacketSizeReceived - 4) / 4) - 1

                                        Data1 = FT_In_Buffer(3 + (4 * j))
                                        Data2 = FT_In_Buffer(4 + (4 * j))
                                        Data3 = FT_In_Buffer(5 + (4 * j))
                                        Data4 = FT_In_Buffer(6 + (4 * j))

                                        ArrayCounter = FastDataLoggingCounter(DeviceNumber, Data1)

                                        FastDataLoggingSampleNumber(DeviceNumber, Data1, j) = ArrayCounter
                                        FastDataLoggingNumberOfSamples(DeviceNumber, Data1, j) = ((PacketSizeReceived - 4) / 4)
                                        FastDataLoggingADCValue(DeviceNumber, Data1, j) = Calculate_ADC_Value_Fast_Data_Request(Data2, Data3, Data4)
                                        FastDataLoggingDateAndTime(DeviceNumber, Data1, j) = DateAndTime

                                        TempStr = TempStr + CStr(FastDataLoggingCounter(DeviceNumber, Data1)) + DelimitedChar
                                        TempStr = TempStr + CStr((PacketSizeReceived - 4) / 4) + DelimitedChar
                                        TempStr = TempStr + CStr(Data1) + DelimitedChar
                                        TempStr = TempStr + CStr(Calculate_ADC_Value_Fast_Data_Request(Data2, Data3, Data4)) + DelimitedChar
                                        TempStr = TempStr + "" + DelimitedChar
                                        TempStr = TempStr + "" + DelimitedChar
                                        TempStr = TempStr + "" + DelimitedChar
                                        TempStr = TempStr + CStr(DateAndTime) + DelimitedChar
                                        TempStr = TempStr + CStr(DateAndTime) + DelimitedChar2
                                        FastDataLoggingCounter(DeviceNumber, Data1) = FastDataLoggingCounter(DeviceNumber, Data1) + 1

                                    Next
                                ElseIf CDbl(Sampling_Rate_Setting) >= 14 Then
                                    ' At settings of 14 and up, each type 9 sample is a channel
                                    ' byte followed by two data bytes.
                                    For j = 0 To ((PacketSizeReceived - 4) / 3) - 1
                                        Data1 = FT_In_Buffer(3 + (3 * j))
                                        Data2 = FT_In_Buffer(4 + (3 * j))
                                        Data3 = FT_In_Buffer(5 + (3 * j))

                                        ArrayCounter = FastDataLoggingCounter(DeviceNumber, Data1)

                                        FastDataLoggingSampleNumber(DeviceNumber, Data1, j) = ArrayCounter
                                        FastDataLoggingNumberOfSamples(DeviceNumber, Data1, j) = ((PacketSizeReceived - 4) / 3)
                                        FastDataLoggingADCValue(DeviceNumber, Data1, j) = Calculate_ADC_Value_Fast_Data_Request2(Data2, Data3)
                                        FastDataLoggingDateAndTime(DeviceNumber, Data1, j) = DateAndTime

                                        TempStr = TempStr + CStr(FastDataLoggingCounter(DeviceNumber, Data1)) + DelimitedChar
                                        TempStr = TempStr + CStr((PacketSizeReceived - 4) / 3) + DelimitedChar
                                        TempStr = TempStr + CStr(Data1) + DelimitedChar
                                        TempStr = TempStr + CStr(Calculate_ADC_Value_Fast_Data_Request2(Data2, Data3)) + DelimitedChar
                                        TempStr = TempStr + "" + DelimitedChar
                                        TempStr = TempStr + "" + DelimitedChar
                                        TempStr = TempStr + "" + DelimitedChar
                                        TempStr = TempStr + CStr(DateAndTime) + DelimitedChar
                                        TempStr = TempStr + CStr(DateAndTime) + DelimitedChar2
                                        FastDataLoggingCounter(DeviceNumber, Data1) = FastDataLoggingCounter(DeviceNumber, Data1) + 1
                                    Next

                                End If
                            ' Reached when the stored board type matches none of the unpacking
                            ' paths; this path leaves the input buffer uncleared.
                            Case Else
                                ErrorDescription = "Invalid Type of Board"
                                TempStr = "Error"
                                GoTo ExitFunction
                        End Select
                        ' Clears the first 128 bytes of the input buffer after unpacking, so bytes
                        ' from this reply cannot be read as part of a later, shorter one.
                        Array.Clear(FT_In_Buffer, 0, 128)
                    End If
                End If
            End If
        End If
' Every early exit lands here and returns whatever TempStr holds.
ExitFunction:

        Return TempStr
    End Function
    ''' <summary>
    ''' Sends command "D" and expects an 8-byte "D" reply; success returns "0", and a failed write
    ''' or read returns "Error". Virtual mode returns "0" at once.
    ''' </summary>
    Public Function Version_of_Board(ByVal DeviceHandle As String) As String

        If VirtualMode Then
            Return 0
        End If

        ErrorDescription = ""

        Version_of_Board = ""

        FT_Handle = CInt(DeviceHandle)

        Call NextPacketNumber()

        PacketNumber = PacketNumber
        PacketSize = 4
        Command = AscW("D")
        EndOfPacket = &HAA
        PacketNumberReceived = PacketNumber
        PacketSizeReceived = 8
        CommandReceived = AscW("D")

        Call WritePacket(False)

        If WriteStatus <> "Finished" Then
            Version_of_Board = "Error"
        Else
            ' ReadPacket's argument differs per command: 50 for the display page and register
            ' reads, 100 here, and 1000 then 10000 for the reset.
            Call ReadPacket(100)
            If ReadStatus <> "Finished" Then
                Version_of_Board = "Error"
            Else
                Version_of_Board = 0
            End If
        End If
    End Function

    ''' <summary>
    ''' Sends reset command "E" and needs two replies in order: first a 4-byte reply with command
    ''' byte 1 and the matching packet number, then a 4-byte "E" reply. Success returns "0".
    ''' </summary>
    Public Function Reset_Board(ByVal DeviceHandle As String) As String

        If VirtualMode Then
            Return 0
        End If

        ErrorDescription = ""

        Reset_Board = ""

        FT_Handle = CInt(DeviceHandle)

        Call NextPacketNumber()

        PacketNumber = PacketNumber
        PacketSize = 4
        Command = AscW("E")
        EndOfPacket = &HAA
        PacketNumberReceived = PacketNumber
        PacketSizeReceived = 4
        CommandReceived = 1

        Call WritePacket(False)

        If WriteStatus <> "Finished" Then
            Reset_Board = "Error"
        Else
            Call ReadPacket(1000)
            If ReadStatus <> "Finished" Then
                Reset_Board = "Error"
            Else
                ' The second reply is expected with packet number 0 rather than the number just
                ' sent, and it is read with the larger argument of 10000.
                PacketNumberReceived = 0
                PacketSizeReceived = 4
                CommandReceived = AscW("E")
                Call ReadPacket(10000)
                If ReadStatus <> "Finished" Then
                    Reset_Board = "Error"
                Else
                    Reset_Board = 0
                End If
            End If

        End If
    End Function
    ''' <summary>
    ''' A private copy of Reset_Board, with the same packets, reads and results.
    ''' </summary>
    Private Function Reset_Board2(ByVal DeviceHandle As String) As String

        If VirtualMode Then
            Return 0
        End If

        ErrorDescription = ""

        Reset_Board2 = ""

        FT_Handle = CInt(DeviceHandle)

        Call NextPacketNumber()

        PacketNumber = PacketNumber
        PacketSize = 4
        Command = AscW("E")
        EndOfPacket = &HAA
        PacketNumberReceived = PacketNumber
        PacketSizeReceived = 4
        CommandReceived = 1

        Call WritePacket(False)

        If WriteStatus <> "Finished" Then
            Reset_Board2 = "Error"
        Else
            Call ReadPacket(1000)
            If ReadStatus <> "Finished" Then
                Reset_Board2 = "Error"
            Else
                PacketNumberReceived = 0
                PacketSizeReceived = 4
                CommandReceived = AscW("E")
                Call ReadPacket(10000)
                If ReadStatus <> "Finished" Then
                    Reset_Board2 = "Error"
                Else
                    Reset_Board2 = 0
                End If
            End If

        End If
    End Function
    ''' <summary>
    ''' Sends command "F" and expects a 68-byte "F" reply read with ReadPacket(50); it returns "0"
    ''' on success and "Error" otherwise.
    ''' </summary>
    Public Function Get_Display_Page(ByVal DeviceHandle As String) As String

        If VirtualMode Then
            Return 0
        End If

        ErrorDescription = ""

        Get_Display_Page = ""

        FT_Handle = CInt(DeviceHandle)

        Call NextPacketNumber()

        PacketNumber = PacketNumber
        PacketSize = 4
        Command = AscW("F")
        EndOfPacket = &HAA
        PacketNumberReceived = PacketNumber
        PacketSizeReceived = 68
        CommandReceived = AscW("F")

        Call WritePacket(False)

        If WriteStatus <> "Finished" Then
            Get_Display_Page = "Error"
        Else
            Call ReadPacket(50)
            If ReadStatus <> "Finished" Then
                Get_Display_Page = "Error"
            Else
                Get_Display_Page = 0
            End If
        End If
    End Function
    ''' <summary>
    ''' Reads one board register by number. Register must lie in 0 to 255 because it travels in the
    ''' single Byte Data1, so 256 is refused with "Invalid Register" before anything is sent.
    ''' </summary>
    Public Function Get_Internal_Register(ByVal DeviceHandle As String, ByVal Register As Integer) As String

        If VirtualMode Then
            Return 0
        End If

        ErrorDescription = ""
        Get_Internal_Register = ""

        If Register >= 0 And Register <= 255 Then
            'Good 
        Else
            ErrorDescription = "Invalid Register"
            Get_Internal_Register = "Error"
            GoTo ExitFunction
        End If

        FT_Handle = CInt(DeviceHandle)

        Call NextPacketNumber()

        PacketNumber = PacketNumber
        PacketSize = 5
        Command = AscW("G")
        ' Data1 carries the register number out, and after the read the same shared fields are
        ' reused for the reply.
        Data1 = Register
        EndOfPacket = &HAA
        PacketNumberReceived = PacketNumber
        ' A 7-byte "G" reply is expected.
        PacketSizeReceived = 7
        CommandReceived = AscW("G")

        Call WritePacket(False)

        If WriteStatus <> "Finished" Then
            Get_Internal_Register = "Error"
        Else
            Call ReadPacket(50)
            If ReadStatus <> "Finished" Then
                Get_Internal_Register = "Error"
            Else
                ' The result is Calculate_IHH_ADC_Value of Data1 to Data3 as they stand after
                ' ReadPacket.
                Get_Internal_Register = Calculate_IHH_ADC_Value(Data1, Data2, Data3)
            End If
        End If
' A failed range check jumps here with the result already set to "Error".
ExitFunction:
    End Function
End Class
