' Runs a request-and-reply packet exchange with sensor boards through FTDI D2XX handles, and turns
' the replies into calibration values, logged samples and rotation readings, all returned as
' strings. Each device method converts the handle string to FT_Handle and fills the shared packet
' fields: packet number, size, command, data bytes, end marker and the expected reply header. It
' then calls WritePacket and ReadPacket, and decodes Data1 to Data8 only when WriteStatus and
' ReadStatus both read "Finished". Calibration and backup methods first call Get_Version_of_Board,
' then branch on TypeofBoardValue to pick an address map and a register reader. Because all of
' this state lives in instance fields, one instance must serve one call at a time. With
' VirtualMode set, every public method returns a fixed or stored value without touching the
' device.
Option Strict Off
Option Explicit On
Partial Public Class USB_DLL

#Region "Data Logging"
    ''' <summary>
    ''' Sends the counter as two bytes with command &amp;H48 and expects a 12-byte reply echoing
    ''' &amp;H48, decoded into the DataLogging fields; returns "0" on success, "Error" otherwise.
    ''' </summary>
    Public Function Get_Data_Logging(ByVal DeviceHandle As String, ByVal Counter As Integer) As String
        If VirtualMode Then
            Get_Data_Logging = 0
            Exit Function
        End If

        ErrorDescription = ""

        Get_Data_Logging = ""


        'Initialize variables
        DataLogging_Counter = 0

        DataLogging_Value1 = 0
        DataLogging_Value2 = 0
        DataLogging_Value3 = 0
        DataLogging_Value4 = 0

        'Check the value of Counter if it is can be sent by USB
        If (Counter >= 0 And Counter <= 65535) Then
            ' Example: Counter 1000 gives HighByte 1000 \ 256 = 3 and LowByte 1000 Mod 256 = 232,
            ' and 3 * 256 + 232 = 1000. The range check ensures both fit in a byte.
            HighByte = Counter \ 256
            LowByte = (Counter Mod 256)
        Else
            ErrorDescription = "Invalid Counter"
            Return "Error"
        End If


        ' CInt on a non-numeric handle string throws instead of returning "Error".
        FT_Handle = CInt(DeviceHandle)

        'Create Write Packet for Get_Data_Logging
        NextPacketNumber()
        PacketNumber = PacketNumber
        PacketSize = 6
        Command = &H48
        Data1 = HighByte
        Data2 = LowByte
        EndOfPacket = &HAA
        'Create Expected Read Packet for Get_Data_Logging
        PacketNumberReceived = PacketNumber
        ' Twelve bytes are the four framing bytes plus Data1 to Data8, all of which are decoded
        ' below.
        PacketSizeReceived = 12
        CommandReceived = &H48

        'Write Packet to Product
        WritePacket(0)

        ' Returning here keeps leftover Data bytes from being decoded as a sample.
        If WriteStatus <> "Finished" Then
            Get_Data_Logging = "Error"
            Exit Function
        End If

        'Read Packet from Product
        ReadPacket(50)

        ' The read above waits with a count of 50, longer than the 10 used for rotation and
        ' shorter than the 200 used for backups.
        If ReadStatus <> "Finished" Then
            Get_Data_Logging = "Error"
            Exit Function
        End If

        ' Reply bytes are big-endian: Data1 = 1 and Data2 = 2 give counter 258, and Data3..Data5 =
        ' 1, 0, 5 give 65536 + 0 + 5 = 65541. The largest three-byte value, 16777215, fits an
        ' Integer, so these values are never negative.
        DataLogging_Counter = CInt((Data1 * 256) + Data2)
        DataLogging_Value1 = CInt((Data3 * CLng(256 * 256)) + (Data4 * CLng(256)) + Data5)
        DataLogging_Value2 = CInt((Data6 * CLng(256 * 256)) + (Data7 * CLng(256)) + Data8)
        DataLogging_Value3 = 0
        DataLogging_Value4 = 0

        ' With Option Strict Off, the Integer 0 becomes the string "0"; callers tell success from
        ' failure by comparing against "Error".
        Get_Data_Logging = 0

        Exit Function

    End Function
#End Region

    'Create Back Up of Board Calibration
    Public Function Create_Back_Up(ByVal DeviceHandle As String, ByVal SourcePageNumber As Integer, ByVal DestinationPageNumber As Integer) As String
        ' Copies one calibration page to another on the board and returns "0" once the board
        ' replies, or "Error"; no data comes back in the reply.
        If VirtualMode Then
            Create_Back_Up = 0
            Exit Function
        End If

        ErrorDescription = ""
        Create_Back_Up = ""

        ' Pages are limited to 0..255 because they are placed in Byte data fields; the empty Then
        ' branch is the accepted case.
        If (SourcePageNumber >= 0 And SourcePageNumber <= 255) Then
        Else
            ErrorDescription = "Invalid Page Number"
            Return "Error"
        End If

        If (DestinationPageNumber >= 0 And DestinationPageNumber <= 255) Then
        Else
            ErrorDescription = "Invalid Page Number"
            Return "Error"
        End If

        'Check the type of board.  Function will work on all board types.
        Call Get_Version_of_Board(DeviceHandle)

        ' Get_Version_of_Board is called for its status fields and board type; if it fails, no
        ' copy command is sent.
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
        Else
            Create_Back_Up = "Error"
            Exit Function
        End If

        FT_Handle = CInt(DeviceHandle)

        ' The packet number is advanced once before the branch, and the expected reply number is
        ' copied from it, so the reply must carry the same number.
        NextPacketNumber()

        Select Case TypeofBoardValue

            ' Type 9 boards receive command &H59 with both the source and the destination page.
            Case 9

                PacketNumber = PacketNumber
                PacketSize = 6
                Command = &H59
                Data1 = SourcePageNumber
                Data2 = DestinationPageNumber
                EndOfPacket = &HAA

                PacketNumberReceived = PacketNumber
                ' The expected reply carries command &H1 rather than an echo of the sent command,
                ' and has no data bytes.
                PacketSizeReceived = 4
                CommandReceived = &H1

                WritePacket(0)

            ' Other boards receive command &H49 with only the destination page; SourcePageNumber
            ' is checked for range but not sent.
            Case Else
                PacketNumber = PacketNumber
                PacketSize = 5
                Command = &H49
                Data1 = DestinationPageNumber
                EndOfPacket = &HAA

                PacketNumberReceived = PacketNumber
                PacketSizeReceived = 4
                CommandReceived = &H1

                WritePacket(0)

        End Select

        If WriteStatus <> "Finished" Then
            Create_Back_Up = "Error"
            Exit Function
        End If

        'This function requires a long time to complete.  
        'Wait up to 2 seconds (200 * 10 milliseconds).
        ReadPacket(200)

        ' A reply within the long wait means the copy finished; nothing in Data1..Data8 is read.
        If ReadStatus <> "Finished" Then
            Create_Back_Up = "Error"
            Exit Function
        End If

        'Else product finished writing to EEPROM.

        Create_Back_Up = 0
        Exit Function

    End Function

    'Restore Board Calibration to a Back Up
    Public Function Restore_Back_Up(ByVal DeviceHandle As String, ByVal DestinationPageNumber As Integer, ByVal SourcePageNumber As Integer) As String
        ' Parameters come destination first, then source, the reverse of Create_Back_Up, so
        ' positional callers must follow this order.
        If VirtualMode Then
            Restore_Back_Up = 0
            Exit Function
        End If

        ErrorDescription = ""
        Restore_Back_Up = ""


        If (DestinationPageNumber >= 0 And DestinationPageNumber <= 255) Then
        Else
            ErrorDescription = "Invalid Page Number"
            Return "Error"
        End If
        If (SourcePageNumber >= 0 And SourcePageNumber <= 255) Then
        Else
            ErrorDescription = "Invalid Page Number"
            Return "Error"
        End If


        'Check the type of board.  Function will work on all board types.
        Call Get_Version_of_Board(DeviceHandle)

        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
        Else
            Restore_Back_Up = "Error"
            Exit Function
        End If

        FT_Handle = CInt(DeviceHandle)

        NextPacketNumber()

        Select Case TypeofBoardValue

            ' Type 9 boards receive command &H5A with the destination page, then the source page.
            Case 9

                PacketNumber = PacketNumber
                PacketSize = 6
                Command = &H5A
                Data1 = DestinationPageNumber
                Data2 = SourcePageNumber
                EndOfPacket = &HAA

                PacketNumberReceived = PacketNumber
                PacketSizeReceived = 4
                CommandReceived = &H1

                WritePacket(0)

            ' Other boards receive command &H4A with only the source page; DestinationPageNumber
            ' is checked for range but not sent.
            Case Else
                PacketNumber = PacketNumber
                PacketSize = 5
                Command = &H4A
                Data1 = SourcePageNumber
                EndOfPacket = &HAA

                PacketNumberReceived = PacketNumber
                PacketSizeReceived = 4
                CommandReceived = &H1

                WritePacket(0)

        End Select

        If WriteStatus <> "Finished" Then
            Restore_Back_Up = "Error"
            Exit Function
        End If


        'This function requires a long time to complete.  
        'Wait up to 2 seconds (200 * 10 milliseconds).
        ReadPacket(200)

        If ReadStatus <> "Finished" Then
            Restore_Back_Up = "Error"
            Exit Function
        End If

        'Else restore completed successfully

        Restore_Back_Up = 0
        Exit Function

    End Function

#Region "Rotation"
    'Rotation Functions MA-218-020
    Public Function Get_Rotation_Values(ByVal DeviceHandle As String) As String 'Added in version 2.2.2005.8
        ' Sends command &H4B with no data and expects a 10-byte reply echoing &H4B, whose six data
        ' bytes hold angle and speed.
        If VirtualMode Then
            Get_Rotation_Values = 0
            Exit Function
        End If

        ErrorDescription = ""

        Get_Rotation_Values = ""

        FT_Handle = CInt(DeviceHandle)

        NextPacketNumber()
        PacketNumber = PacketNumber
        PacketSize = 4
        Command = &H4B
        EndOfPacket = &HAA
        PacketNumberReceived = PacketNumber
        PacketSizeReceived = 10
        CommandReceived = &H4B
        WritePacket(False)

        If WriteStatus <> "Finished" Then
            Get_Rotation_Values = "Error"
            Exit Function
        End If

        ' The count of 10 is the shortest wait in this class.
        ReadPacket(10)

        If ReadStatus <> "Finished" Then
            Get_Rotation_Values = "Error"
            Exit Function
        End If


        ' The two three-byte groups go through different routines, Data1..Data3 through
        ' Calculate_IHH_ADC_Value2 and Data4..Data6 through Calculate_IHH_ADC_Value, so swapping
        ' them would change how each value is decoded.
        AngleValue = Calculate_IHH_ADC_Value2(Data1, Data2, Data3)
        RPMValue = Calculate_IHH_ADC_Value(Data4, Data5, Data6)

        Get_Rotation_Values = 0
        'Returns the values of Angle and RPM

    End Function
#End Region

#Region "USB"

    ''' <summary>
    ''' Needs no handle: it calls GetFTDeviceCount and returns FT_Device_Count as a string, "1" in
    ''' virtual mode, or "Error".
    ''' </summary>
    Public Function Get_Device_Count() As String


        If VirtualMode Then
            Get_Device_Count = 1
            Exit Function
        End If

        ErrorDescription = ""


        Get_Device_Count = ""


        'GetFTDeviceCount 
        GetFTDeviceCount()

        ' Any status other than FT_OK is kept as text in DeviceStatus and translated into
        ' ErrorDescription.
        If FT_Status <> FT_OK Then

            DeviceStatus = CStr(FT_Status)
            ErrorDescription = GetErrorDescription(DeviceStatus)

            Get_Device_Count = "Error"

            Exit Function

        End If

        Get_Device_Count = FT_Device_Count

        Exit Function


    End Function



    ''' <summary>
    ''' The index string is parsed with CInt and passed to GetFTDeviceSerialNumber, and
    ''' FT_Serial_Number becomes the result.
    ''' </summary>
    Public Function Get_Device_Serial_Number(ByVal Index As String) As String


        If VirtualMode Then
            Get_Device_Serial_Number = VirtualSerialNumber
            Exit Function
        End If

        ErrorDescription = ""


        Get_Device_Serial_Number = ""


        GetFTDeviceSerialNumber(CInt(Index))

        If FT_Status <> FT_OK Then

            DeviceStatus = CStr(FT_Status)

            ErrorDescription = GetErrorDescription(DeviceStatus)

            Get_Device_Serial_Number = "Error"

            Exit Function

        End If

        Get_Device_Serial_Number = FT_Serial_Number

        Exit Function

    End Function

#End Region

#Region "Read Calibration"

    'This Function is to read loading points

    Public Function Get_Loading_Point(ByVal DeviceHandle As String, ByVal Point As Integer, Optional ByVal ChannelNumber As Byte = 0, Optional ByVal TypeOfCalibration As Integer = 0) As String 'Added in version 2.2.2005.2

        ' Returns "0" in virtual mode. Otherwise it reads four bytes of one loading point and
        ' passes them to Calculate_ADC_Value in the order sign, high, middle, low. This
        ' TypeOfCalibration parameter shadows the String field of the same name; it only matters
        ' for board type 9 on channels above 2.
        If VirtualMode Then
            Get_Loading_Point = 0
            Exit Function
        End If

        ErrorDescription = ""

        Get_Loading_Point = ""


        'Checked the type of Calibration user selected for multimode boards and if it was incorrect reply with error

        If (TypeOfCalibration >= 0 And TypeOfCalibration <= 1) Then
        Else
            ErrorDescription = "Invalid Type Of Calibration"
            Get_Loading_Point = "Error"
            Exit Function
        End If

        'Check the type of board.  Function will work on all board types.
        Call Get_Version_of_Board(DeviceHandle)

        ' Board type decides the point range, the address map and whether Read_EEPROM_Register or
        ' Read_Channel_Register is used.
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then

            'Select Case Type of Board
            Select Case TypeofBoardValue

                ' Each point takes four bytes. The register at +2 returns sign and high in Data2
                ' and Data3, and the one at +0 returns middle and low. Example: Point 3 reads 14,
                ' then 12.
                Case 0 'We need two memory locations for this product type.

                    ' Bottom Part
                    'We need to know how many points are to be extracted , since Loading Point can be as high as 20 for these products.
                    If (Point >= 0 And Point <= 19) Then
                    Else
                        ErrorDescription = "Invalid Point"
                        Get_Loading_Point = "Error"
                        Exit Function
                    End If

                    MemoryLocation1 = 2 + (Point * 4) 'Extract Top Part of Loading Point
                    MemoryLocation2 = 0 + (Point * 4) 'Extract Bottom Part of Loading Point

                    'Start Reading Number one top part
                    Call Read_EEPROM_Register(DeviceHandle, MemoryLocation1) 'Returns Data2(Sign Byte) and Data3(High Byte) 
                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        SignByte = Data2
                        HighByte = Data3
                    Else : Get_Loading_Point = "Error" : Exit Function
                    End If
                    'End Reading Number one top part

                    'Start Reading Number one Bottom
                    Call Read_EEPROM_Register(DeviceHandle, MemoryLocation2) 'Return Data2(Middle Byte) and Data3(Low Byte)
                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        MiddleByte = Data2
                        LowByte = Data3
                    Else : Get_Loading_Point = "Error" : Exit Function
                    End If

                ' Same four-byte layout as type 0, but only 16 points, so the highest address is 2
                ' + 15 * 4 = 62.
                Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16 'FSH, TFFS_1K, TFFS_5K, TFFS_10K, PFS, LCM, PFL, FSH Series 1, 2KN, 5KN and 10KN Loads
                    'FSH, TFFS_1K, TFFS_5K, TFFS_10K, PFS
                    'Bottom Part
                    'We need to know how many points are to be extracted , since Loading Point can be as high as 15 for these products.

                    If (Point >= 0 And Point <= 15) Then
                    Else
                        ErrorDescription = "Invalid Point"
                        Get_Loading_Point = "Error"
                        Exit Function
                    End If

                    MemoryLocation1 = 2 + (Point * 4) 'Extract Top Part of Loading Point
                    MemoryLocation2 = 0 + (Point * 4) 'Extract Bottom Part of Loading Point

                    'Start Reading Number one top part
                    Call Read_EEPROM_Register(DeviceHandle, MemoryLocation1) 'Returns Data2(Sign Byte) and Data3(High Byte) 
                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        SignByte = Data2
                        HighByte = Data3
                    Else : Get_Loading_Point = "Error" : Exit Function
                    End If
                    'End Reading Number one top part

                    'Start Reading Number one Bottom
                    Call Read_EEPROM_Register(DeviceHandle, MemoryLocation2) 'Return Data2(Middle Byte) and Data3(Low Byte)
                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        MiddleByte = Data2
                        LowByte = Data3
                    Else : Get_Loading_Point = "Error" : Exit Function
                    End If
                    'End Reading Number one Bottom

                Case 9 'LC/PR
                    'We require to know loading point count.
                    If (Point >= 0 And Point <= 15) Then
                    Else
                        ErrorDescription = "Invalid Point"
                        Get_Loading_Point = "Error"
                        Exit Function
                    End If


                    ' Type 9 returns one byte per read in Data3, so each half takes two reads: the
                    ' odd address gives sign or middle, the even one gives high or low. Channels 0
                    ' to 2 always use the table starting at 0.
                    If ChannelNumber <= 2 Then
                        MemoryLocation1 = 2 + (Point * 4) 'Extract Top Part of Loading Point
                        MemoryLocation2 = 0 + (Point * 4) 'Extract Bottom Part of Loading Point
                    ElseIf ChannelNumber > 2 Then

                        If TypeOfCalibration = 0 Then
                            MemoryLocation1 = 2 + (Point * 4) 'Extract Top Part of Loading Point
                            MemoryLocation2 = 0 + (Point * 4) 'Extract Bottom Part of Loading Point
                        ElseIf TypeOfCalibration = 1 Then
                            ' Calibration type 1 on channels above 2 uses a second table 64 bytes
                            ' higher. Example: Point 2 gives 74 and 72, read in the order 75, 74,
                            ' 73, 72.
                            MemoryLocation1 = 66 + (Point * 4) 'Extract Top Part of Loading Point
                            MemoryLocation2 = 64 + (Point * 4) 'Extract Bottom Part of Loading Point
                        End If

                    End If

                    'Start Reading Number one Top
                    Call Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1 + 1) 'Returns Data3 (Sign Byte) 
                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        SignByte = Data3
                    Else : Get_Loading_Point = "Error" : Exit Function
                    End If

                    Call Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1) 'Returns Data3 (High Byte) 
                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        HighByte = Data3
                    Else : Get_Loading_Point = "Error" : Exit Function
                    End If

                    'End Reading Number one Top

                    'Start Reading Number one Bottom
                    Call Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation2 + 1) 'Returns Data3 (Middle Byte) 
                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        MiddleByte = Data3
                    Else : Get_Loading_Point = "Error" : Exit Function
                    End If

                    Call Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation2) 'Returns Data3 (Low Byte) 
                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        LowByte = Data3
                    Else : Get_Loading_Point = "Error" : Exit Function
                    End If


                ' Board types 5, 10, 15 and any above 16 land here.
                Case Else
                    ErrorDescription = "Invalid Type of Board"
                    Get_Loading_Point = "Error"
                    Exit Function

            End Select 'Type of Board Select Case

        Else
            Get_Loading_Point = "Error" : Exit Function
        End If

        'Else write finished

        'ADC Conversion of values SignByte & HighByte, MiddleByte, LowByte

        Get_Loading_Point = Calculate_ADC_Value(SignByte, HighByte, MiddleByte, LowByte)

        Exit Function

    End Function


    ''' <summary>
    ''' Returns the stored word as HighByte * 256 + LowByte, for example &amp;H01 and &amp;H2C give
    ''' 300. Its address, 80 for type 0 and 64 otherwise, equals Point 0 in
    ''' Get_Load_of_Loading_Point, so both read the same word.
    ''' </summary>
    Public Function Get_Offset_Load(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String

        If VirtualMode Then
            Get_Offset_Load = VirtualOffsetLoad
            Exit Function
        End If

        ErrorDescription = ""


        Get_Offset_Load = ""

        'Check the type of board.  Function will work on all board types.
        Call Get_Version_of_Board(DeviceHandle)

        If WriteStatus = "Finished" And ReadStatus = "Finished" Then

            'Select Case Type of Board

            Select Case TypeofBoardValue

                Case 0

                    MemoryLocation1 = 80

                    'Start Reading Number one
                    Call Read_EEPROM_Register(DeviceHandle, MemoryLocation1) 'Returns Data2(Sign Byte) and Data3(High Byte) 
                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        HighByte = Data2
                        LowByte = Data3
                    Else : Get_Offset_Load = "Error" : Exit Function
                    End If

                Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16 'FSH, TFFS_1K, TFFS_5K, TFFS_10K, PFS, LCM, PFL, FSH 1KN 2KN 5KN and 10KN

                    MemoryLocation1 = 64

                    'Start Reading Number one
                    Call Read_EEPROM_Register(DeviceHandle, MemoryLocation1) 'Returns Data2(Sign Byte) and Data3(High Byte) 
                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        HighByte = Data2
                        LowByte = Data3
                    Else : Get_Offset_Load = "Error" : Exit Function
                    End If

                Case 9

                    ' High byte comes from odd address 65 and low byte from 64, each in Data3.
                    MemoryLocation1 = 64

                    'Start Reading Number one
                    Call Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1 + 1) 'Returns Data2(Sign Byte) and Data3(High Byte) 
                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        HighByte = Data3
                    Else : Get_Offset_Load = "Error" : Exit Function
                    End If

                    'Start Reading Number one
                    Call Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1) 'Returns Data2(Sign Byte) and Data3(High Byte) 
                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        LowByte = Data3
                    Else : Get_Offset_Load = "Error" : Exit Function
                    End If


                Case Else
                    ErrorDescription = "Invalid Type of Board"
                    Get_Offset_Load = "Error"
                    Exit Function

            End Select

        Else
            Get_Offset_Load = "Error"
            Exit Function
        End If
        'Else write finished

        Get_Offset_Load = HighByte * 256 + LowByte * 1
    End Function

    ''' <summary>
    ''' Loads are two-byte words in a table after the loading points, 80 + Point * 2 for type 0 and
    ''' 64 + Point * 2 otherwise, so Point 5 reads 90 or 74. Type 9 has no calibration-type
    ''' parameter here, so it always reads the base table.
    ''' </summary>
    Public Function Get_Load_of_Loading_Point(ByVal DeviceHandle As String, ByVal Point As Integer, Optional ByVal ChannelNumber As Byte = 0) As String 'New 

        If VirtualMode Then
            Get_Load_of_Loading_Point = 0
            Exit Function
        End If

        ErrorDescription = ""

        Get_Load_of_Loading_Point = ""

        'Check the type of board.  Function will work on all board types.
        Call Get_Version_of_Board(DeviceHandle)

        If WriteStatus = "Finished" And ReadStatus = "Finished" Then

            'Select Case Type of Board

            Select Case TypeofBoardValue

                Case 0

                    If (Point >= 0 And Point <= 19) Then
                    Else
                        ErrorDescription = "Invalid Point"
                        Get_Load_of_Loading_Point = "Error"
                        Exit Function
                    End If

                    'We can find the offset load by calculating the loading point number.
                    MemoryLocation1 = 80 + (Point * 2) ' = 2 points are 4 bytes apart in memory (Sign and High Byte)

                    'Start Reading Number one
                    Call Read_EEPROM_Register(DeviceHandle, MemoryLocation1) 'Returns Data2(Sign Byte) and Data3(High Byte) 
                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        HighByte = Data2
                        LowByte = Data3
                    Else : Get_Load_of_Loading_Point = "Error" : Exit Function
                    End If

                Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16 'FSH, TFFS_1K, TFFS_5K, TFFS_10K, PFS, LCM, PFL, FSH 1KN 2KN 5KN and 10KN

                    If (Point >= 0 And Point <= 15) Then
                    Else
                        ErrorDescription = "Invalid Point"
                        Get_Load_of_Loading_Point = "Error"
                        Exit Function
                    End If

                    ' Consecutive points are two addresses apart, and Point 15 lands on 94, the
                    ' address Get_Fullscale_Load reads.
                    MemoryLocation1 = 64 + (Point * 2) ' = 2 points are 4 bytes apart in memory (Sign and High Byte)

                    'Start Reading Number one
                    Call Read_EEPROM_Register(DeviceHandle, MemoryLocation1) 'Returns Data2(Sign Byte) and Data3(High Byte) 
                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        HighByte = Data2
                        LowByte = Data3
                    Else : Get_Load_of_Loading_Point = "Error" : Exit Function
                    End If

                Case 9

                    'LC-PR
                    'We need to know loading point value
                    If (Point >= 0 And Point <= 15) Then
                    Else
                        ErrorDescription = "Invalid Point"
                        Get_Load_of_Loading_Point = "Error"
                        Exit Function
                    End If

                    ' Type 9 reads the odd address for the high byte, then the even address for
                    ' the low byte, each from Data3.
                    MemoryLocation1 = 64 + (Point * 2) ' = 2 points are 4 bytes apart in memory (Sign and High Byte)

                    'Start Reading Number one
                    Call Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1 + 1) 'Returns Data3(Sign Byte) and Data3(High Byte) 
                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        HighByte = Data3
                    Else : Get_Load_of_Loading_Point = "Error" : Exit Function
                    End If

                    'Start Reading Number one
                    Call Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1) 'Returns Data3(Sign Byte) and Data3(High Byte) 
                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        LowByte = Data3
                    Else : Get_Load_of_Loading_Point = "Error" : Exit Function
                    End If

                Case Else
                    ErrorDescription = "Invalid Type of Board"
                    Get_Load_of_Loading_Point = "Error"
                    Exit Function

            End Select

        Else
            Get_Load_of_Loading_Point = "Error" : Exit Function
        End If
        'Else write finished

        Get_Load_of_Loading_Point = HighByte * 256 + LowByte * 1 '-------------------Valid for this particular type of boards

    End Function
    'Multi Board Functions 
    Public Function Get_Fullscale_Load(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String 'Added 11 in version 2.2.2005.2

        ' Reads 118 for type 0 and 94 otherwise, the same address as the highest allowed point in
        ' Get_Load_of_Loading_Point (80 + 19 * 2 and 64 + 15 * 2), combined as HighByte * 256 +
        ' LowByte.
        If VirtualMode Then
            Get_Fullscale_Load = VirtualFullscaleLoad
            Exit Function
        End If

        ErrorDescription = ""


        Get_Fullscale_Load = ""


        'Check the type of board.  Function will work on all board types.
        Call Get_Version_of_Board(DeviceHandle)

        If WriteStatus = "Finished" And ReadStatus = "Finished" Then

            'Select Case Type of Board

            Select Case TypeofBoardValue

                Case 0

                    MemoryLocation1 = 118

                    'Start Reading Number one
                    Call Read_EEPROM_Register(DeviceHandle, MemoryLocation1) 'Returns Data2(Sign Byte) and Data3(High Byte) 
                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        HighByte = Data2
                        LowByte = Data3
                    Else : Get_Fullscale_Load = "Error" : Exit Function
                    End If

                Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16 'FSH, TFFS_1K, TFFS_5K, TFFS_10K, PFS, LCM, PFL, FSH 1KN 2KN 5KN and 10KN

                    MemoryLocation1 = 94

                    'Start Reading Number one
                    Call Read_EEPROM_Register(DeviceHandle, MemoryLocation1) 'Returns Data2(Sign Byte) and Data3(High Byte) 
                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        HighByte = Data2
                        LowByte = Data3
                    Else : Get_Fullscale_Load = "Error" : Exit Function
                    End If

                Case 9

                    MemoryLocation1 = 94

                    'Start Reading Number one
                    Call Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1 + 1) 'Returns Data2(Sign Byte) and Data3(High Byte) 
                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        HighByte = Data3
                    Else : Get_Fullscale_Load = "Error" : Exit Function
                    End If

                    'Start Reading Number one
                    Call Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1) 'Returns Data2(Sign Byte) and Data3(High Byte) 
                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        LowByte = Data3
                    Else : Get_Fullscale_Load = "Error" : Exit Function
                    End If

                Case Else
                    ErrorDescription = "Invalid Type of Board"
                    Get_Fullscale_Load = "Error"
                    Exit Function

            End Select

        Else
            Get_Fullscale_Load = "Error"
            Exit Function
        End If
        'Else write finished

        Get_Fullscale_Load = HighByte * 256 + LowByte * 1

    End Function

    ''' <summary>
    ''' Only the low byte is used, so results range 0 to 255. It is read at 120 for type 0 and 96
    ''' otherwise, the address after the full-scale word.
    ''' </summary>
    Public Function Get_Number_of_Loading_Points(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String 'Added in version 2.2.2005.2

        If VirtualMode Then
            Get_Number_of_Loading_Points = VirtualNumberOfLoadingPoints
            Exit Function
        End If

        ErrorDescription = ""

        Get_Number_of_Loading_Points = ""

        'Check the type of board.  Function will work on all board types.
        Call Get_Version_of_Board(DeviceHandle)

        If WriteStatus = "Finished" And ReadStatus = "Finished" Then

            'Select Case Type of Board

            Select Case TypeofBoardValue

                Case 0

                    MemoryLocation1 = 120

                    Call Read_EEPROM_Register(DeviceHandle, MemoryLocation1) 'Returns Data2(Sign Byte) and Data3(High Byte) 
                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        LowByte = Data3
                    Else : Get_Number_of_Loading_Points = "Error" : Exit Function
                    End If

                Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16 'FSH, TFFS_1K, TFFS_5K, TFFS_10K, PFS, LCM, PFL, FSH 1KN 2KN 5KN and 10KN

                    MemoryLocation1 = 96

                    Call Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        LowByte = Data3
                    Else : Get_Number_of_Loading_Points = "Error" : Exit Function
                    End If

                Case 9

                    MemoryLocation1 = 96

                    ' One read suffices because only Data3 is used, so type 9 makes a single
                    ' channel read here.
                    Call Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1)
                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        LowByte = Data3
                    Else : Get_Number_of_Loading_Points = "Error" : Exit Function
                    End If

                Case Else
                    ErrorDescription = "Invalid Type of Board"
                    Get_Number_of_Loading_Points = "Error"
                    Exit Function

            End Select

        Else
            Get_Number_of_Loading_Points = "Error"
            Exit Function
        End If
        'Else write finished

        Get_Number_of_Loading_Points = LowByte * 1

    End Function

    ''' <summary>
    ''' Only board types 11 and 14 are accepted; the output type is the upper four bits of the byte
    ''' returned from address 98, and virtual mode returns "0".
    ''' </summary>
    Public Function Get_Output_Type(ByVal DeviceHandle As String, Optional ByVal ChannelNumber As Byte = 0) As String

        If VirtualMode Then
            Get_Output_Type = 0
            Exit Function
        End If

        ErrorDescription = ""


        Get_Output_Type = ""

        'Check the type of board.  Function will work on all board types.
        Call Get_Version_of_Board(DeviceHandle)

        If WriteStatus = "Finished" And ReadStatus = "Finished" Then

            Select Case TypeofBoardValue

                Case 11, 14 ' MMP - MMR

                    MemoryLocation1 = 98

                    Call Read_EEPROM_Register(DeviceHandle, MemoryLocation1) 'Returns Data2(Sign Byte) and Data3(High Byte) 
                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        'nothing
                    Else : Get_Output_Type = "Error"
                        Exit Function
                    End If

                    ' Example: Data3 = &H53 gives &H50 / 16 = 5. The "/" yields a Double, but the
                    ' masked value is always a multiple of 16, so the result is a whole number
                    ' from 0 to 15.
                    Get_Output_Type = (Data3 And &HF0) / 16

                    Exit Function

                Case Else
                    ErrorDescription = "Invalid Type of Board"
                    Get_Output_Type = "Error"
                    Exit Function

            End Select


        Else
            Get_Output_Type = "Error"
            Exit Function
        End If
        'Else write finished


    End Function
#End Region

End Class
