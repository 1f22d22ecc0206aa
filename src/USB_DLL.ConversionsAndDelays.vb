' Validates reply packets from the instrument and unpacks their payload bytes. It also converts
' raw converter bytes into numbers or status text, busy-waits for short delays, and turns driver
' status codes into readable text. ReadAdditionalPacket copies AdditionalPacket into FT_In_Buffer
' and checks it against the expected packet number, size, command and end marker, so those fields
' must be set before it is called. A failed check sets ErrorDescription and returns early with
' ReadStatus left empty. A passing packet fills Data1 to Data8 or goes to the page handlers, then
' ReadStatus becomes "Finished".
Imports System.Threading.Thread
Imports CALMERA.ModuleFTD2XX
Imports System.IO.Ports
Imports Microsoft.Win32.SafeHandles
Imports System.Security.Permissions
Imports Microsoft.Win32

Partial Public Class USB_DLL

#Region "Send and Recieve Packets"

    Private Sub ReadAdditionalPacket()

        Dim I As Integer

        ' The copy count comes from the packet's length byte, so a length of 6 copies indices 0 to
        ' 5.
        For I = 0 To (AdditionalPacket(1) - 1)
            FT_In_Buffer(I) = AdditionalPacket(I)
        Next I

        ' Outputs are cleared first so that a failed check leaves no data from an earlier packet.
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

        If FT_In_Buffer(0) <> PacketNumberReceived Then
            ErrorDescription = "Packet Number Error"
            Exit Sub
        End If

        ' A 5-byte reply with command byte 76 to 79 is an error reply from the device. It is
        ' reported here, before the size check, so it is not shown as a size mismatch.
        If FT_In_Buffer(1) = 5 Then
            If FT_In_Buffer(2) = 76 Then
                ErrorDescription = "TEDS Error"
                Exit Sub
            End If
            If FT_In_Buffer(2) = 77 Then
                ErrorDescription = "Command Error"
                Exit Sub
            End If
            If FT_In_Buffer(2) = 78 Then
                ErrorDescription = "Packet Frame Error"
                Exit Sub
            End If
            If FT_In_Buffer(2) = 79 Then
                ErrorDescription = "Packet Command Error"
                Exit Sub
            End If
        End If

        If FT_In_Buffer(1) <> PacketSizeReceived Then
            ErrorDescription = "Packet Size Error"
            Exit Sub
        End If

        ' Even when the size matches, codes 76 to 79 are named device errors; any other unexpected
        ' command byte is reported as a command number mismatch.
        If FT_In_Buffer(2) <> CommandReceived Then
            If FT_In_Buffer(2) = 76 Then
                ErrorDescription = "TEDS Error"
                Exit Sub
            End If
            If FT_In_Buffer(2) = 77 Then
                ErrorDescription = "Command Error"
                Exit Sub
            End If
            If FT_In_Buffer(2) = 78 Then
                ErrorDescription = "Packet Frame Error"
                Exit Sub
            End If
            If FT_In_Buffer(2) = 79 Then
                ErrorDescription = "Packet Command Error"
                Exit Sub
            End If
            ErrorDescription = "Command Number Error"
            Exit Sub
        End If

        ' The terminator's position comes from the expected size, so for size 8 it is read at
        ' index 7.
        If FT_In_Buffer(PacketSizeReceived - 1) <> EndOfPacket Then
            ErrorDescription = "End Of Packet Error"
            Exit Sub
        End If

        ' The payload sits between the three header bytes and the terminator, so size n gives n -
        ' 4 data bytes: size 7 fills Data1 to Data3 from indices 3 to 5. Sizes not listed here
        ' extract nothing but still reach GetPacketReceived and "Finished".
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
        ElseIf PacketSizeReceived = 68 Then
            ' Sizes 68 and 133 hand the buffer, starting at index 3, to the page handlers instead
            ' of Data1 to Data8.
            GetDisplayPage(3)
        ElseIf PacketSizeReceived = 133 Then
            GetPageRegister(3)
        End If

        GetPacketReceived()

        ReadStatus = "Finished"

    End Sub

#End Region

#Region "Math Calculations For Data"

    ''' <summary>
    ''' Spins until timeGetTime shows at least Input milliseconds have passed, keeping the thread
    ''' busy rather than sleeping.
    ''' </summary>
    Private Sub Delay(ByVal Input As Integer)
        Dim CloseDelay As Boolean = False
        Dim StartTime As Long

        StartTime = timeGetTime()

        While CloseDelay = False
            If (timeGetTime - StartTime) >= Input Then
                CloseDelay = True
            End If
        End While
    End Sub

    ''' <summary>
    ''' Spins on sw until its elapsed time reaches Input milliseconds; fractional values such as 0.5
    ''' are allowed.
    ''' </summary>
    Private Sub Delay2(ByVal Input As Double)
        Dim CloseDelay As Boolean = False
        Dim sw As Stopwatch = New Stopwatch

        Stopwatch.StartNew()
        sw.Start()

        While CloseDelay = False
            If sw.Elapsed.TotalMilliseconds >= Input Then
                CloseDelay = True
            End If
        End While
    End Sub

    ''' <summary>
    ''' Data1 is a status byte. Status 1 is a negative 24-bit reading: for 1,255,255,254 the sum is
    ''' 16777214, minus 16777216, giving -2. Status 2 is positive: 2,0,1,0 gives 256. Other patterns
    ''' of status 0 or 3 return "", and unknown status bytes return the four bytes as text.
    ''' </summary>
    Private Function Calculate_ADC_Value(ByVal Data1 As Byte, ByVal Data2 As Byte, ByVal Data3 As Byte, ByVal Data4 As Byte) As String

        If VirtualMode = True Then
            Calculate_ADC_Value = 0
            Exit Function
        End If

        Calculate_ADC_Value = ""

        If Data1 = 0 Then
            If Data2 = 0 And Data3 = 0 And Data4 = 0 Then
                Calculate_ADC_Value = "Error"
            ElseIf Data2 = 255 And Data3 = 255 And Data4 = 255 Then
                Calculate_ADC_Value = "Negative Overflow"
            End If
        ElseIf Data1 = 1 Then
            Calculate_ADC_Value = (CDbl(Data2) * 65536) + (CDbl(Data3) * 256) + CDbl(Data4) - 16777216
        ElseIf Data1 = 2 Then
            Calculate_ADC_Value = (CDbl(Data2) * 65536) + (CDbl(Data3) * 256) + CDbl(Data4)
        ElseIf Data1 = 3 Then
            If Data2 = 0 And Data3 = 0 And Data4 = 0 Then
                Calculate_ADC_Value = "Positive Overflow"
            End If
        ElseIf Data1 = 255 And Data2 = 255 And Data3 = 255 And Data4 = 255 Then
            Calculate_ADC_Value = "Unassigned"
        Else
            Calculate_ADC_Value = "Data " & Data1 & ", " & Data2 & ", " & Data3 & ", " & Data4
        End If

    End Function

    ''' <summary>
    ''' Big-endian unsigned 24-bit value, so 1,0,2 gives 65536 + 2 = 65538.
    ''' </summary>
    Private Function Calculate_IHH_ADC_Value(ByVal Data1 As Byte, ByVal Data2 As Byte, ByVal Data3 As Byte) As String

        If VirtualMode = True Then
            Calculate_IHH_ADC_Value = 0
            Exit Function
        End If

        Calculate_IHH_ADC_Value = ""

        Calculate_IHH_ADC_Value = (CDbl(Data1) * 65536) + (CDbl(Data2) * 256) + CDbl(Data3)

    End Function

    ''' <summary>
    ''' Two's-complement 24-bit value: when the top bit of Data1 is set, 16777216 is subtracted, so
    ''' 255,255,255 gives -1 and 128,0,0 gives -8388608.
    ''' </summary>
    Private Function Calculate_IHH_ADC_Value2(ByVal Data1 As Byte, ByVal Data2 As Byte, ByVal Data3 As Byte) As String

        If VirtualMode = True Then
            Calculate_IHH_ADC_Value2 = 0
            Exit Function
        End If

        Calculate_IHH_ADC_Value2 = ""

        If Data1 >= 128 Then
            Calculate_IHH_ADC_Value2 = (CDbl(Data1) * 65536) + (CDbl(Data2) * 256) + CDbl(Data3) - 16777216
        Else
            Calculate_IHH_ADC_Value2 = (CDbl(Data1) * 65536) + (CDbl(Data2) * 256) + CDbl(Data3)
        End If

    End Function

    ''' <summary>
    ''' Same unsigned 24-bit sum as Calculate_IHH_ADC_Value, e.g. 0,1,0 gives 256.
    ''' </summary>
    Private Function Calculate_ADC_Value_Fast_Data_Request(ByVal Data1 As Byte, ByVal Data2 As Byte, ByVal Data3 As Byte) As String

        If VirtualMode = True Then
            Calculate_ADC_Value_Fast_Data_Request = 0
            Exit Function
        End If

        Calculate_ADC_Value_Fast_Data_Request = ""

        Calculate_ADC_Value_Fast_Data_Request = (CDbl(Data1) * 65536) + (CDbl(Data2) * 256) + CDbl(Data3)

    End Function

    ''' <summary>
    ''' The two bytes form the upper 16 bits of a 24-bit value whose low byte is fixed at 128, so
    ''' 0,1 gives 256 + 128 = 384.
    ''' </summary>
    Private Function Calculate_ADC_Value_Fast_Data_Request2(ByVal Data1 As Byte, ByVal Data2 As Byte) As String

        If VirtualMode = True Then
            Calculate_ADC_Value_Fast_Data_Request2 = 0
            Exit Function
        End If

        Calculate_ADC_Value_Fast_Data_Request2 = ""

        Calculate_ADC_Value_Fast_Data_Request2 = (CDbl(Data1) * 65536) + (CDbl(Data2) * 256) + 128

    End Function

#End Region

#Region "USB Driver Error Descriptions"

    ' USB Driver Error
    Private Function GetErrorDescription(ByVal ErrorCode As String) As String

        GetErrorDescription = ""

        ' The string code is compared numerically with each case, so "4" matches Case 4. Codes 0
        ' to 19 follow the D2XX status values, and anything outside that range gives "Unknown
        ' Error".
        Select Case ErrorCode
            Case 0 : GetErrorDescription = "OK"
            Case 1 : GetErrorDescription = "Invalid Handle"
            Case 2 : GetErrorDescription = "Device Not Found"
            Case 3 : GetErrorDescription = "Device Not Opened"
            Case 4 : GetErrorDescription = "IO Error"
            Case 5 : GetErrorDescription = "Insufficient Resources"
            Case 6 : GetErrorDescription = "Invalid Parameter"
            Case 7 : GetErrorDescription = "Invalid Baud Rate"
            Case 8 : GetErrorDescription = "Device Not Opened For Erase"
            Case 9 : GetErrorDescription = "Device Not Opened For Write"
            Case 10 : GetErrorDescription = "Failed to Write Device"
            Case 11 : GetErrorDescription = "EEPROM Read Failed"
            Case 12 : GetErrorDescription = "EEPROM Write Failed"
            Case 13 : GetErrorDescription = "EEPROM Erased Failed"
            Case 14 : GetErrorDescription = "EEPROM Not Present"
            Case 15 : GetErrorDescription = "EEPROM Not Programmed"
            Case 16 : GetErrorDescription = "Invalid Arguments"
            Case 17 : GetErrorDescription = "Not Supported"
            Case 18 : GetErrorDescription = "Other Error"
            Case 19 : GetErrorDescription = "Device List Not Ready"
            Case Else : GetErrorDescription = "Unknown Error"
        End Select

    End Function

#End Region

End Class
