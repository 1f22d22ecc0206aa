' Reads reply packets from the instrument through the FTDI D2XX helpers and checks them against
' the expected packet number, size, command and end byte held in private fields. ReadPacket2 polls
' until a whole reply is queued. It then decodes either a 255-prefixed feedback packet or a plain
' data packet into Data1 to Data8, the four LCD lines or the page registers, and records a hex
' dump through GetPacketReceived. ReadFastPacket handles stream replies whose length depends on
' board type and sampling rate, and calls ReadFastPacketFragment to join a packet that arrived in
' two reads. Failures set ErrorDescription and return early, while success sets ReadStatus or
' ReadFastStatus to "Finished".
Partial Public Class USB_DLL

    ''' <summary>
    ''' Waits up to TimeOut milliseconds for PacketSizeReceived bytes, then validates and decodes
    ''' them. A data packet is number, size, command, payload, end byte, with the end byte at index
    ''' size minus 1. A feedback packet carries an extra 255 in front, which shifts every field one
    ''' place right.
    ''' </summary>
    Private Sub ReadPacket2(ByVal TimeOut As Integer)

        If VirtualMode = True Then
            Exit Sub
        End If

        PacketReceived = ""
        DisplayPage = ""
        ReadStatus = ""

        Data1 = 0
        Data2 = 0
        Data3 = 0
        Data4 = 0
        Data5 = 0
        Data6 = 0
        Data7 = 0
        Data8 = 0

        LastTickCount = Environment.TickCount

        Do

            ' On timeout, if at least 4 bytes did arrive, the packet number and command bytes are
            ' checked first, so that a device error reply is reported by name rather than as a
            ' timeout.
            If Environment.TickCount - LastTickCount > TimeOut Then

                'Timeout Error
                If FT_RxQ_Bytes >= 4 Then
                    Read_Data_Bytes(FT_RxQ_Bytes)
                    If FT_Status <> FT_OK Then
                        DeviceStatus = FT_Status
                        ErrorDescription = GetErrorDescription(DeviceStatus)
                        Exit Sub
                    Else
                        If FT_In_Buffer(0) <> PacketNumberReceived Then
                            ErrorDescription = "Packet Number Error"
                            Exit Sub
                        End If
                        If FT_In_Buffer(2) <> CommandReceived Then
                            If FT_In_Buffer(2) = 76 Then
                                ErrorDescription = "TEDS Error"
                                Exit Sub
                            ElseIf FT_In_Buffer(2) = 77 Then
                                ErrorDescription = "Command Error"
                                Exit Sub
                            ElseIf FT_In_Buffer(2) = 78 Then
                                ErrorDescription = "Packet Frame Error"
                                Exit Sub
                            ElseIf FT_In_Buffer(2) = 79 Then
                                ErrorDescription = "Packet Command Error"
                                Exit Sub
                            Else
                                ErrorDescription = "Command Number Error"
                                Exit Sub
                            End If
                        End If
                    End If
                End If

                ' Reached when fewer than 4 bytes arrived or when number and command matched. The
                ' partial packet is dumped to the console, then both queues are purged so stale
                ' bytes are not read as the next reply.
                GetPacketReceived()
                Console.WriteLine("Timeout Error")
                Console.WriteLine("Received Bytes = " & FT_RxQ_Bytes)
                For i = 0 To FT_RxQ_Bytes - 1
                    Console.WriteLine("Byte " & i & ": " & FT_In_Buffer(i))
                Next

                Purge_USB_Device_In()
                Purge_USB_Device_Out()

                ErrorDescription = "Timeout Error"
                Exit Sub
            End If

            ' Polls the queued byte count into FT_RxQ_Bytes; the bytes are read in one call only
            ' once the whole expected length is queued.
            Get_USB_Device_Status()
            If FT_Status <> FT_OK Then
                DeviceStatus = FT_Status
                ErrorDescription = GetErrorDescription(DeviceStatus)
                Exit Sub
            Else
                If FT_RxQ_Bytes >= PacketSizeReceived Then
                    Read_Data_Bytes(FT_RxQ_Bytes)

                    Console.WriteLine("Time Elapsed = " & Environment.TickCount - LastTickCount)
                    Console.WriteLine("Received Bytes = " & FT_RxQ_Bytes)

                    If FT_Status <> FT_OK Then
                        DeviceStatus = FT_Status
                        ErrorDescription = GetErrorDescription(DeviceStatus)
                        Exit Sub
                    End If
                End If
            End If

        Loop Until (FT_RxQ_Bytes >= PacketSizeReceived)

        ' A feedback packet is one byte longer than its size byte, so its end byte may still be
        ' owed.
        If FT_In_Buffer(0) = 255 And FT_RxQ_Bytes = PacketSizeReceived Then
            ReadFeedbackPacketEnd(TimeOut)
            If ErrorDescription <> "" Then
                Exit Sub
            End If
        End If

        ' A first byte of 255 marks a feedback packet, so number, size and command sit at indices
        ' 1, 2 and 3 and the payload starts at 4.
        If FT_In_Buffer(0) = 255 Then 'Feedback Packet

            If FT_In_Buffer(1) <> PacketNumberReceived Then
                ErrorDescription = "Packet Number Error"
                Exit Sub
            End If

            If FT_In_Buffer(2) <> PacketSizeReceived Then
                ErrorDescription = "Packet Size Error"
                Exit Sub
            End If

            If FT_In_Buffer(3) <> CommandReceived Then
                If FT_In_Buffer(3) = 76 Then
                    ErrorDescription = "TEDS Error"
                    Exit Sub
                ElseIf FT_In_Buffer(3) = 77 Then
                    ErrorDescription = "Command Error"
                    Exit Sub
                ElseIf FT_In_Buffer(3) = 78 Then
                    ErrorDescription = "Packet Frame Error"
                    Exit Sub
                ElseIf FT_In_Buffer(3) = 79 Then
                    ErrorDescription = "Packet Command Error"
                    Exit Sub
                Else
                    ErrorDescription = "Command Number Error"
                    Exit Sub
                End If
            End If

            ' The size byte excludes the 255 prefix, so the end byte sits at index
            ' PacketSizeReceived: for size 6 the packet spans indices 0 to 6 and the end byte is
            ' at 6.
            If FT_In_Buffer(PacketSizeReceived - 1 + 1) <> EndOfPacket Then
                ErrorDescription = "End Of Packet Error"
                Exit Sub
            End If

            ' Payload length is size minus 4 (number, size, command, end): size 5 gives one byte,
            ' 10 gives six and 12 gives eight. Sizes not listed leave Data1 to Data8 at 0.
            If PacketSizeReceived = 5 Then
                Data1 = FT_In_Buffer(4)
            ElseIf PacketSizeReceived = 6 Then
                Data1 = FT_In_Buffer(4)
                Data2 = FT_In_Buffer(5)
            ElseIf PacketSizeReceived = 7 Then
                Data1 = FT_In_Buffer(4)
                Data2 = FT_In_Buffer(5)
                Data3 = FT_In_Buffer(6)
            ElseIf PacketSizeReceived = 8 Then
                Data1 = FT_In_Buffer(4)
                Data2 = FT_In_Buffer(5)
                Data3 = FT_In_Buffer(6)
                Data4 = FT_In_Buffer(7)
            ElseIf PacketSizeReceived = 10 Then
                Data1 = FT_In_Buffer(4)
                Data2 = FT_In_Buffer(5)
                Data3 = FT_In_Buffer(6)
                Data4 = FT_In_Buffer(7)
                Data5 = FT_In_Buffer(8)
                Data6 = FT_In_Buffer(9)
            ElseIf PacketSizeReceived = 12 Then
                Data1 = FT_In_Buffer(4)
                Data2 = FT_In_Buffer(5)
                Data3 = FT_In_Buffer(6)
                Data4 = FT_In_Buffer(7)
                Data5 = FT_In_Buffer(8)
                Data6 = FT_In_Buffer(9)
                Data7 = FT_In_Buffer(10)
                Data8 = FT_In_Buffer(11)
            ElseIf PacketSizeReceived = 68 Then 'Power Up Display Page
                GetDisplayPage(4)
            ElseIf PacketSizeReceived = 133 Then
                GetPageRegister(4)
            End If
            ' Counts the 255 prefix, so the hex dump covers the whole feedback packet up to its
            ' end byte.
            PacketSizeReceived = PacketSizeReceived + 1
            GetPacketReceived()
        Else 'Data Packet

            ' Data packet: number, size and command are at indices 0, 1 and 2, and the payload
            ' starts at 3.
            If FT_In_Buffer(0) <> PacketNumberReceived Then
                ErrorDescription = "Packet Number Error"
                GetPacketReceived()
                For i = 0 To FT_RxQ_Bytes - 1
                    Console.WriteLine("Byte " & i & ": " & FT_In_Buffer(i))
                Next
                Exit Sub
            End If

            If FT_In_Buffer(1) <> PacketSizeReceived Then
                ErrorDescription = "Packet Size Error"
                Exit Sub
            End If

            ' A command byte other than the expected one is treated as an error reply: 76 to 79
            ' have named messages, and any other value is reported as a command number error.
            If FT_In_Buffer(2) <> CommandReceived Then
                If FT_In_Buffer(2) = 76 Then
                    ErrorDescription = "TEDS Error"
                    Exit Sub
                ElseIf FT_In_Buffer(2) = 77 Then
                    ErrorDescription = "Command Error"
                    Exit Sub
                ElseIf FT_In_Buffer(2) = 78 Then
                    ErrorDescription = "Packet Frame Error"
                    Exit Sub
                ElseIf FT_In_Buffer(2) = 79 Then
                    ErrorDescription = "Packet Command Error"
                    Exit Sub
                Else
                    ErrorDescription = "Command Number Error"
                    Exit Sub
                End If
            End If

            ' The end byte is the last of the PacketSizeReceived bytes; for size 8 it is index 7,
            ' after payload bytes 3 to 6.
            If FT_In_Buffer(PacketSizeReceived - 1) <> EndOfPacket Then
                ErrorDescription = "End Of Packet Error"
                Exit Sub
            End If

            If PacketSizeReceived = 5 Then
                Data1 = FT_In_Buffer(3)
            ElseIf PacketSizeReceived = 6 Then
                Data1 = FT_In_Buffer(3)
                Data2 = FT_In_Buffer(4)
            ElseIf PacketSizeReceived = 7 Then
                Data1 = FT_In_Buffer(3)
                Data2 = FT_In_Buffer(4)
                Data3 = FT_In_Buffer(5)
            ElseIf PacketSizeReceived = 8 Then
                Data1 = FT_In_Buffer(3)
                Data2 = FT_In_Buffer(4)
                Data3 = FT_In_Buffer(5)
                Data4 = FT_In_Buffer(6)
            ElseIf PacketSizeReceived = 10 Then
                Data1 = FT_In_Buffer(3)
                Data2 = FT_In_Buffer(4)
                Data3 = FT_In_Buffer(5)
                Data4 = FT_In_Buffer(6)
                Data5 = FT_In_Buffer(7)
                Data6 = FT_In_Buffer(8)
            ElseIf PacketSizeReceived = 12 Then
                Data1 = FT_In_Buffer(3)
                Data2 = FT_In_Buffer(4)
                Data3 = FT_In_Buffer(5)
                Data4 = FT_In_Buffer(6)
                Data5 = FT_In_Buffer(7)
                Data6 = FT_In_Buffer(8)
                Data7 = FT_In_Buffer(9)
                Data8 = FT_In_Buffer(10)
            ElseIf PacketSizeReceived = 68 Then 'Power Up Display Page
                GetDisplayPage(3)
            ElseIf PacketSizeReceived = 133 Then
                GetPageRegister(3)
            End If
            GetPacketReceived()

        End If

        ' Set only when every check has passed; any early exit leaves it empty.
        ReadStatus = "Finished"

    End Sub

    ''' <summary>
    ''' Builds PacketReceived from the first PacketSizeReceived bytes of FT_In_Buffer, two uppercase
    ''' hex digits per byte; bytes 5, 10 and 255 give 050AFF.
    ''' </summary>
    Private Sub GetPacketReceived()

        If VirtualMode = True Then
            Exit Sub
        End If

        PacketReceived = ""
        For i = 0 To PacketSizeReceived - 1
            ' Hex returns no leading zero, so single digits are padded below.
            Dim TempHex As String = Hex(FT_In_Buffer(i))
            If TempHex.Length < 1 Then
                TempHex = "00"
            ElseIf TempHex.Length < 2 Then
                TempHex = "0" & TempHex
            End If
            PacketReceived += TempHex
        Next

    End Sub

    ''' <summary>
    ''' Reads 64 bytes from StartIndex as four 16-character LCD lines and joins them into
    ''' DisplayPage. StartIndex is 3 for a data packet and 4 for a feedback packet.
    ''' </summary>
    Private Sub GetDisplayPage(ByVal StartIndex As Integer) 'Power Up Display Page

        If VirtualMode = True Then
            Exit Sub
        End If

        DisplayPage = ""

        LCDLine1 = ""
        LCDLine2 = ""
        LCDLine3 = ""
        LCDLine4 = ""

        For i = StartIndex To StartIndex + 15
            Dim TempChar As String
            ' Bytes 0 to 31 are moved up by 256 to characters U+0100 to U+011F, so no control
            ' character lands in the line text; byte 5 becomes ChrW(261). Other bytes map to the
            ' character with the same code.
            If FT_In_Buffer(i) >= 0 And FT_In_Buffer(i) <= 31 Then
                TempChar = ChrW(FT_In_Buffer(i) + 256)
            Else
                TempChar = ChrW(FT_In_Buffer(i))
            End If
            LCDLine1 += TempChar
        Next

        For i = StartIndex + 16 To StartIndex + 31
            Dim TempChar As String
            If FT_In_Buffer(i) >= 0 And FT_In_Buffer(i) <= 31 Then
                TempChar = ChrW(FT_In_Buffer(i) + 256)
            Else
                TempChar = ChrW(FT_In_Buffer(i))
            End If
            LCDLine2 += TempChar
        Next

        For i = StartIndex + 32 To StartIndex + 47
            Dim TempChar As String
            If FT_In_Buffer(i) >= 0 And FT_In_Buffer(i) <= 31 Then
                TempChar = ChrW(FT_In_Buffer(i) + 256)
            Else
                TempChar = ChrW(FT_In_Buffer(i))
            End If
            LCDLine3 += TempChar
        Next

        For i = StartIndex + 48 To StartIndex + 63
            Dim TempChar As String
            If FT_In_Buffer(i) >= 0 And FT_In_Buffer(i) <= 31 Then
                TempChar = ChrW(FT_In_Buffer(i) + 256)
            Else
                TempChar = ChrW(FT_In_Buffer(i))
            End If
            LCDLine4 += TempChar
        Next

        DisplayPage = LCDLine1 & LCDLine2 & LCDLine3 & LCDLine4

    End Sub

    ''' <summary>
    ''' Takes the page number at StartIndex and the 128 register bytes after it. For a data packet
    ''' the page number is index 3 and the registers are 4 to 131, leaving the end byte at 132.
    ''' </summary>
    Private Sub GetPageRegister(ByVal StartIndex As Integer)

        If VirtualMode = True Then
            Exit Sub
        End If

        PageNumber = 0
        Array.Clear(PageRegister, 0, 128)

        PageNumber = FT_In_Buffer(StartIndex)
        For i = 0 To 127
            PageRegister(i) = FT_In_Buffer(StartIndex + 1 + i)
        Next

    End Sub

    ''' <summary>
    ''' Reads one fast-stream reply, timing out after TimeOut milliseconds on the shared stopwatch.
    ''' The length is not fixed: the read is accepted once the queued count minus 4 fixed bytes is a
    ''' whole multiple of NumBytes.
    ''' </summary>
    Private Sub ReadFastPacket(ByVal TimeOut As Double)

        If VirtualMode = True Then
            Exit Sub
        End If

        Dim NumBytes As Integer = 0

        ' Most listed boards use 3 bytes up to setting 13 and 2 from 14, types 4 and 14 switch at
        ' 13, type 8 always uses 3, and type 9 uses 4 or 3.
        Select Case TypeofBoardValue
            Case 1 To 3, 6, 7, 11, 12, 13, 16
                If Sampling_Rate_Setting <= 13 Then
                    NumBytes = 3
                ElseIf Sampling_Rate_Setting >= 14 Then
                    NumBytes = 2
                End If
            Case 4, 14
                If Sampling_Rate_Setting <= 12 Then
                    NumBytes = 3
                ElseIf Sampling_Rate_Setting >= 13 Then
                    NumBytes = 2
                End If
            Case 8
                NumBytes = 3
            Case 9
                If Sampling_Rate_Setting <= 13 Then
                    NumBytes = 4
                ElseIf Sampling_Rate_Setting >= 14 Then
                    NumBytes = 3
                End If
        End Select

        ReadFastStatus = ""

        ReadFastPacketStopWatch = Stopwatch.StartNew

        Do
            If ReadFastPacketStopWatch.Elapsed.TotalMilliseconds >= TimeOut Then
                Purge_USB_Device_In()
                Purge_USB_Device_Out()
                ErrorDescription = "Timeout Error"
                Exit Sub
            End If
            Get_USB_Device_Status()
            If FT_Status <> FT_OK Then
                DeviceStatus = FT_Status
                ErrorDescription = GetErrorDescription(DeviceStatus)
                Exit Sub
            End If
            ' With NumBytes 3, 10 queued bytes gives (10 - 4) Mod 3 = 0 and is read, while 11
            ' keeps polling. The accepted count becomes PacketSizeReceived, the length later
            ' compared with the size byte.
            If (FT_RxQ_Bytes - 4) Mod NumBytes = 0 And FT_RxQ_Bytes >= 4 Then
                PacketSizeReceived = FT_RxQ_Bytes
                Read_Data_Bytes(FT_RxQ_Bytes)
                If FT_Status <> FT_OK Then
                    DeviceStatus = FT_Status
                    ErrorDescription = GetErrorDescription(DeviceStatus)
                    Exit Sub
                End If
            End If
        Loop Until (FT_RxQ_Bytes - 4) Mod NumBytes = 0 And FT_RxQ_Bytes >= 4

        ' A size byte of 0 is reported as an empty buffer before the command byte is examined.
        If FT_In_Buffer(1) = 0 Then 'Empty Buffer
            ErrorDescription = "Empty Buffer Error"
            Exit Sub
        End If

        ' The command byte chooses the packet kind. For 1 the size must match at once, 67 and 83
        ' may arrive split and are joined first, and 76 to 79 and all other values are error
        ' replies.
        Select Case FT_In_Buffer(2)

            Case 1 'Feedback Packet
                If FT_In_Buffer(0) <> PacketNumberReceived Then
                    ErrorDescription = "Packet Number Error"
                    Exit Sub
                End If
                If FT_In_Buffer(1) <> PacketSizeReceived Then
                    ErrorDescription = "Packet Size Error"
                    Exit Sub
                End If
                If FT_In_Buffer(PacketSizeReceived - 1) <> EndOfPacket Then
                    ErrorDescription = "End Of Packet Error"
                    Exit Sub
                End If
                GetPacketReceived()

            Case 67 'Command Notification Packet
                If FT_In_Buffer(0) <> PacketNumberReceived Then
                    ErrorDescription = "Packet Number Error"
                    Exit Sub
                End If
                ' A size byte that differs from the count read means the packet arrived split; the
                ' rest is read and joined, and then the size is checked again.
                If FT_In_Buffer(1) <> PacketSizeReceived Then
                    ReadFastPacketFragment(TimeOut)
                    ' A non-empty ErrorDescription here is taken as failure of the fragment read,
                    ' which sets it on a timeout or a device status error.
                    If ErrorDescription <> "" Then
                        Exit Sub
                    ElseIf FT_In_Buffer(1) <> PacketSizeReceived Then
                        ErrorDescription = "Packet Size Error"
                        Exit Sub
                    End If
                End If
                If FT_In_Buffer(PacketSizeReceived - 1) <> EndOfPacket Then
                    ErrorDescription = "End Of Packet Error"
                    Exit Sub
                End If
                GetPacketReceived()

            Case 83 'Synchronize Command Notification Packet
                If FT_In_Buffer(0) <> PacketNumberReceived Then
                    ErrorDescription = "Packet Number Error"
                    Exit Sub
                End If
                If FT_In_Buffer(1) <> PacketSizeReceived Then
                    ReadFastPacketFragment(TimeOut)
                    If ErrorDescription <> "" Then
                        Exit Sub
                    ElseIf FT_In_Buffer(1) <> PacketSizeReceived Then
                        ErrorDescription = "Packet Size Error"
                        Exit Sub
                    End If
                End If
                If FT_In_Buffer(PacketSizeReceived - 1) <> EndOfPacket Then
                    ErrorDescription = "End Of Packet Error"
                    Exit Sub
                End If
                GetPacketReceived()

            Case 76
                ErrorDescription = "TEDS Error"
                Exit Sub

            Case 77
                ErrorDescription = "Command Error"
                Exit Sub

            Case 78
                ErrorDescription = "Packet Frame Error"
                Exit Sub

            Case 79
                ErrorDescription = "Packet Command Error"
                Exit Sub

            Case Else
                ErrorDescription = "Command Number Error"
                Exit Sub
        End Select

        ' Reached only for command 1, 67 or 83 with all checks passed.
        ReadFastStatus = "Finished"

    End Sub

    ''' <summary>
    ''' Completes a split packet. It saves the bytes already in FT_In_Buffer, waits for the bytes
    ''' still owed by the size byte, reads just those, and appends them. It then copies the joined
    ''' packet back into FT_In_Buffer and sets PacketSizeReceived to its full length. It expects
    ''' the size byte to be larger than the count already received.
    ''' </summary>
    Private Sub ReadFastPacketFragment(ByVal TimeOut As Double)

        Dim i As Integer = PacketSizeReceived

        For i = 0 To PacketSizeReceived - 1
            PacketFragment(i) = FT_In_Buffer(i)
        Next i

        PacketSizeFragment = PacketSizeReceived
        ' Size byte 40 with 25 bytes already read gives 15 remaining.
        PacketSizeRemaining = FT_In_Buffer(1) - PacketSizeReceived

        Do
            ' Uses the stopwatch started in ReadFastPacket, so TimeOut covers both reads together.
            If ReadFastPacketStopWatch.Elapsed.TotalMilliseconds >= TimeOut Then
                Purge_USB_Device_In()
                Purge_USB_Device_Out()
                ErrorDescription = "Timeout Error"
                Exit Sub
            End If
            Get_USB_Device_Status()
            If FT_Status <> FT_OK Then
                DeviceStatus = FT_Status
                ErrorDescription = GetErrorDescription(DeviceStatus)
                Exit Sub
            End If
            ' Only the owed bytes are read; stream bytes queued behind them stay for the next
            ' read.
            If FT_RxQ_Bytes >= PacketSizeRemaining Then
                PacketSizeReceived = PacketSizeRemaining
                Read_Data_Bytes(PacketSizeRemaining)
                If FT_Status <> FT_OK Then
                    DeviceStatus = FT_Status
                    ErrorDescription = GetErrorDescription(DeviceStatus)
                    Exit Sub
                End If
            End If
        Loop Until FT_RxQ_Bytes >= PacketSizeRemaining

        ' The second read lands at the start of FT_In_Buffer, so it is appended after the saved
        ' part: in the example, indices 0 to 14 go to 25 to 39.
        For i = 0 To PacketSizeRemaining - 1
            PacketFragment(PacketSizeFragment + i) = FT_In_Buffer(i)
        Next i

        ' Copying the joined bytes back lets the caller's size and end-byte checks and
        ' GetPacketReceived work on FT_In_Buffer unchanged.
        For i = 0 To PacketSizeFragment + PacketSizeRemaining - 1
            FT_In_Buffer(i) = PacketFragment(i)
        Next i

        PacketSizeReceived = PacketSizeFragment + PacketSizeRemaining

    End Sub

    ''' <summary>
    ''' Completes a feedback packet whose end byte comes in a later transfer. It keeps the bytes
    ''' already read, waits until TimeOut after LastTickCount for more, and puts the new bytes
    ''' behind the kept ones, so FT_RxQ_Bytes counts the whole joined read.
    ''' </summary>
    Private Sub ReadFeedbackPacketEnd(ByVal TimeOut As Integer)

        Dim Kept As Integer = FT_RxQ_Bytes
        Array.Copy(FT_In_Buffer, PacketFragment, Kept)

        Do
            If Environment.TickCount - LastTickCount > TimeOut Then
                Purge_USB_Device_In()
                Purge_USB_Device_Out()
                ErrorDescription = "Timeout Error"
                Exit Sub
            End If
            Get_USB_Device_Status()
            If FT_Status = FT_OK And FT_RxQ_Bytes > 0 Then
                Read_Data_Bytes(FT_RxQ_Bytes)
            End If
            If FT_Status <> FT_OK Then
                DeviceStatus = FT_Status
                ErrorDescription = GetErrorDescription(DeviceStatus)
                Exit Sub
            End If
        Loop Until FT_RxQ_Bytes > 0

        Array.Copy(FT_In_Buffer, 0, FT_In_Buffer, Kept, FT_RxQ_Bytes)
        Array.Copy(PacketFragment, FT_In_Buffer, Kept)
        FT_RxQ_Bytes = Kept + FT_RxQ_Bytes

    End Sub

    ''' <summary>
    ''' Copies bytes queued beyond the declared end of the packet in FT_In_Buffer into
    ''' AdditionalPacket, starting at index 0. It uses the FT_RxQ_Bytes value from the last status
    ''' poll.
    ''' </summary>
    Private Sub LoadAdditionalPacket()

        Dim Temp As Integer = 0

        ' With a 255 prefix, the size is at index 2 and the packet spans 0 to size, so each source
        ' index is shifted by one; size 6 starts copying at index 7.
        If FT_In_Buffer(0) = 255 Then 'Command Notification Packet
            For i = FT_In_Buffer(2) To FT_RxQ_Bytes - 2
                AdditionalPacket(Temp) = FT_In_Buffer(i + 1)
                Temp = Temp + 1
            Next
        Else 'Data Packet, Compressed Data
            ' Otherwise the size is at index 1 and the extra bytes start right at it: size 8 with
            ' 12 queued copies indices 8 to 11 into AdditionalPacket 0 to 3.
            For i = FT_In_Buffer(1) To FT_RxQ_Bytes - 1
                AdditionalPacket(Temp) = FT_In_Buffer(i)
                Temp = Temp + 1
            Next
        End If

    End Sub

End Class
