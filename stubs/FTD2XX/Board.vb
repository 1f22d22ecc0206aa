' STAND-IN for the sensor interface board: answers each command packet that FT_Write hands it.
Namespace FTD2XX
Friend Module Board

    Private Const EndOfPacket As Byte = &HAA

    Friend Function Answer(ByVal Packet As Byte()) As Byte()
        Dim Number As Byte = Packet(0)
        Select Case Packet(2)
            Case 1
                Return {Number, 4, 1, EndOfPacket}
            Case Else
                Return {Number, 5, 77, 0, EndOfPacket}
        End Select
    End Function

End Module
End Namespace
