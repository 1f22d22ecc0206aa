' STAND-IN for the sensor interface board: answers each command packet [number, size, command,
' data..., 170] that FT_Write hands it, from the registers and values it holds.
Namespace FTD2XX
Public Module Board

    Private Const EndOfPacket As Byte = &HAA

    ''' <summary>The board type that Version_of_Board reports; a caller may change it.</summary>
    Public BoardType As Byte = 2
    Public HardwareVersion As Byte = 3
    Public FirmwareVersion As Byte = 21
    Public FirmwareYear As Byte = 6
    Public FirmwareMonth As Byte = 7
    ''' <summary>The 24-bit converter reading that the data requests report.</summary>
    Public Reading As Integer = 10458593
    Public DisplayText As String = "CALMERA         LOAD 0.000 kN   UNIT kN         PAGE 1          "
    ''' <summary>Bytes of a stream reply in its first USB transfer, 0 for all; the rest comes in a
    ''' later transfer with the next stream reply behind it.</summary>
    Public StreamTransfer As Integer = 0
    ''' <summary>When True, the board acknowledges with a feedback packet (255 in front) whose end
    ''' byte comes in a later transfer.</summary>
    Public SplitFeedback As Boolean = False

    Private ReadOnly Memory(255) As Byte
    Private ReadOnly EEPROM(255, 1) As Byte
    Private ReadOnly TEDS(65535) As Byte
    Private ReadOnly ChannelRegister(255, 255) As Byte
    Private ReadOnly Backup(255, 255, 1) As Byte
    ''' <summary>A reply that the board sends only after the previous one has been read.</summary>
    Friend Later As Byte() = {}

    Friend Function Answer(ByVal Packet As Byte()) As Byte()
        Dim N As Byte = Packet(0)
        Dim Ack As Byte() = {N, 4, 1, EndOfPacket}
        Dim Command As Byte = Packet(2)
        Select Case Command
            Case 1
                If SplitFeedback Then
                    Later = {EndOfPacket}
                    Return {255, N, 4, 1}
                End If
                Return Ack
            Case &H81
                Memory(Packet(3)) = Packet(4)
                Return Ack
            Case 128
                Return {N, 6, 128, Packet(3), Memory(Packet(3)), EndOfPacket}
            Case &H82
                Return {N, 7, &H82, Packet(3), EEPROM(Packet(3), 0), EEPROM(Packet(3), 1), EndOfPacket}
            Case &H83, &H23
                ' A raw EEPROM write, and a calibration register write that takes the same form.
                Store(Packet(3), Packet(4), Packet(5))
                Return Ack
            Case &H84
                Return {N, 7, &H84, Packet(3), Packet(4), TEDS(Packet(3) * 256 + Packet(4)), EndOfPacket}
            Case &H85
                TEDS(Packet(3) * 256 + Packet(4)) = Packet(5)
                Return Ack
            Case &H86
                Return {N, 7, &H86, Packet(3), Packet(4), ChannelRegister(Packet(3), Packet(4)), EndOfPacket}
            Case &H87
                ChannelRegister(Packet(3), Packet(4)) = Packet(5)
                Return Ack
            Case &H88
                Dim Page As New List(Of Byte) From {N, 133, &H88, Packet(3)}
                For i = 0 To 127
                    Page.Add(EEPROM(i, 1))
                Next
                Page.Add(EndOfPacket)
                Return Page.ToArray()
            Case AscW("D")
                Return {N, 8, Command, BoardType, HardwareVersion, FirmwareVersion, CByte((FirmwareYear And 15) * 16 + (FirmwareMonth And 15)), EndOfPacket}
            Case AscW("E")
                ' The board acknowledges, restarts, then announces itself with packet number 0.
                Later = {0, 4, Command, EndOfPacket}
                Return Ack
            Case AscW("F")
                Dim Display As New List(Of Byte) From {N, 68, Command}
                For Each C As Char In DisplayText.PadRight(64).Substring(0, 64)
                    Display.Add(CByte(AscW(C) And 255))
                Next
                Display.Add(EndOfPacket)
                Return Display.ToArray()
            Case AscW("G")
                Return {N, 7, Command, Memory(Packet(3)), 0, 0, EndOfPacket}
            Case &H40, &H41, &H42, &H50, &H51, &H52
                ' Offset, fullscale and normal readings: a sign byte (2 = positive) and three
                ' value bytes; the channel form (type 9) leaves the sign byte for the channel.
                Dim Value As Integer = Reading
                If Command = &H40 Or Command = &H50 Then Value = Reading \ 2
                Dim Reply As New List(Of Byte) From {N, 8, Command, CByte(If(Command >= &H50, Packet(3), 2))}
                Reply.AddRange(ValueBytes(Value))
                Reply.Add(EndOfPacket)
                Return Reply.ToArray()
            Case AscW("C"), AscW("S")
                ' Four samples: three bytes each, four with a leading channel byte for "S".
                Dim Stream As New List(Of Byte) From {N, 0, Command}
                For i = 1 To 4
                    If Command = AscW("S") Then Stream.Add(Packet(3))
                    Stream.AddRange(ValueBytes(Reading))
                Next
                Stream.Add(EndOfPacket)
                Stream(1) = CByte(Stream.Count)
                If StreamTransfer > 0 Then
                    Later = Stream.Skip(StreamTransfer).Concat(Stream).ToArray()
                    Return Stream.Take(StreamTransfer).ToArray()
                End If
                Return Stream.ToArray()
            Case &H48
                ' The logged sample with the asked counter: the counter and two readings.
                Dim Sample As New List(Of Byte) From {N, 12, Command, Packet(3), Packet(4)}
                Sample.AddRange(ValueBytes(Reading))
                Sample.AddRange(ValueBytes(Reading))
                Sample.Add(EndOfPacket)
                Return Sample.ToArray()
            Case &H4B
                ' The angle from the memory registers that Reset_Angle clears; the shaft stands still.
                Dim Angle As Integer = If(BoardType = 8, 128, 45)
                Return {N, 10, Command, Memory(Angle), Memory(Angle + 1), Memory(Angle + 2), 0, 0, 0, EndOfPacket}
            Case &H49, &H59, &H4A, &H5A
                ' Create (49/59) and restore (4A/5A) a backup page of the EEPROM; the last data
                ' byte names the backup page, after the other page in the two-page forms.
                Dim BackupPage As Byte = Packet(Packet(1) - 2)
                For i = 0 To 255
                    If Command = &H49 Or Command = &H59 Then
                        Backup(BackupPage, i, 0) = EEPROM(i, 0)
                        Backup(BackupPage, i, 1) = EEPROM(i, 1)
                    Else
                        EEPROM(i, 0) = Backup(BackupPage, i, 0)
                        EEPROM(i, 1) = Backup(BackupPage, i, 1)
                    End If
                Next
                Return Ack
            Case &H20
                If BoardType = 0 Then
                    Store(124, Packet(3), Packet(4))
                    EEPROM(122, 0) = Packet(5)
                Else
                    EEPROM(104, 1) = Packet(3)
                    Store(102, Packet(4), Packet(5))
                End If
                Return Ack
            Case &H30
                ChannelRegister(Packet(3), 104) = Packet(4)
                ChannelRegister(Packet(3), 103) = Packet(5)
                ChannelRegister(Packet(3), 102) = Packet(6)
                Return Ack
            Case &H24, &H34
                ' The current reading becomes the loading point: sign 2, then high, middle and low,
                ' from the top register of the point down.
                Dim Point As Integer = Packet(Packet(1) - 2) * 4
                Dim Bytes As New List(Of Byte) From {2}
                Bytes.AddRange(ValueBytes(Reading))
                For i = 0 To 3
                    If Command = &H34 Then
                        ChannelRegister(Packet(3), Point + 3 - i) = Bytes(i)
                    Else
                        EEPROM(Point + 2 - (i And 2), i And 1) = Bytes(i)
                    End If
                Next
                Return Ack
            Case &H25
                Store(If(BoardType = 0, 80, 64) + 2 * Packet(3), Packet(4), Packet(5))
                Return Ack
            Case &H35
                ChannelRegister(Packet(3), 65 + 2 * Packet(4)) = Packet(5)
                ChannelRegister(Packet(3), 64 + 2 * Packet(4)) = Packet(6)
                Return Ack
            Case &H26, 40, 41
                ' Sensitivity and bridge, filter, converter settings: one byte each.
                Dim Register As Integer = If(BoardType = 0, 120, 98)
                If Command = 40 Then Register = If(BoardType = 0, 120, 96)
                If Command = 41 Then Register = If(BoardType = 0, 122, 100)
                EEPROM(Register, If(BoardType = 0 And Command = &H26, 0, 1)) = Packet(3)
                Return Ack
            Case &H36, 56, 57
                ChannelRegister(Packet(3), If(Command = &H36, 98, If(Command = 56, 96, 100))) = Packet(4)
                Return Ack
            Case 42, 58
                Memory(35) = Packet(Packet(1) - 2)
                Return Ack
            Case 43
                EEPROM(126, 1) = Packet(3)
                Return Ack
            Case 44, 45
                ' Digital components and calibration mode: the board answers twice.
                Later = {N, 4, &H45, EndOfPacket}
                Return Ack
            Case 39, 96 To 103
                ' The load switch and the front-panel keys are taken and acknowledged.
                Return Ack
            Case Else
                Return {N, 5, 77, 0, EndOfPacket}
        End Select
    End Function

    ''' <summary>The high, middle and low bytes of a 24-bit value.</summary>
    Private Function ValueBytes(ByVal Value As Integer) As Byte()
        Return {CByte(Value >> 16 And 255), CByte(Value >> 8 And 255), CByte(Value And 255)}
    End Function

    Private Sub Store(ByVal Register As Integer, ByVal High As Byte, ByVal Low As Byte)
        EEPROM(Register, 0) = High
        EEPROM(Register, 1) = Low
    End Sub

End Module
End Namespace
