' Wraps one USB sensor interface board in a COM-visible class. Its public methods return the
' string "0" on success and "Error" on failure, with any known reason in ErrorDescription.
' Open_Device_Connection runs the driver setup steps in order and publishes the handle in
' DeviceHandle; every later call takes that handle back and copies it into FT_Handle before
' talking to the board. Each setter checks its argument, asks Get_Version_of_Board for the board
' type, fills shared private packet fields, sends them with WritePacket and waits for the
' acknowledgement with ReadPacket. Packet fields, byte splits and status strings are instance
' fields, so overlapping calls on one instance would overwrite each other's state. With
' VirtualMode set, every public method here returns success before touching the driver.
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Partial Public Class USB_DLL

''' <summary>
''' NumberFormat and DateTimeFormat are initialised from this field, so it must stay declared above
''' them; field initialisers run in declaration order.
''' </summary>
Public CultureInformation As System.Globalization.CultureInfo = My.Application.Culture
Private NumberFormat As System.Globalization.NumberFormatInfo = CultureInformation.NumberFormat
Private DateTimeFormat As System.Globalization.DateTimeFormatInfo = CultureInformation.DateTimeFormat

''' <summary>
''' These strings are formatted once, when the instance is created, and do not change afterwards.
''' VirtualFastDataRequest captures their values at that moment.
''' </summary>
Public CurrentDate As String = Date.Now.ToString(DateTimeFormat.LongDatePattern)
Public CurrentTime As String = Date.Now.ToString(DateTimeFormat.LongTimePattern)
Public TodaysDate As String = Date.Now.ToString(DateTimeFormat.ShortDatePattern)

''' <summary>
''' Holds the driver handle after a successful open, or 0 after a failed step. Callers pass it back
''' to every other method.
''' </summary>
Public DeviceHandle As String
Public DeviceStatus As String
Public PacketSent As String
Public PacketReceived As String
''' <summary>
''' Cleared at the start of each non-virtual call. It is then filled either from GetErrorDescription
''' for driver failures or with a fixed text when an argument is rejected.
''' </summary>
Public ErrorDescription As String
Public DisplayPage As String
Public LCDLine1 As String
Public LCDLine2 As String
Public LCDLine3 As String
Public LCDLine4 As String

Public DataLogging_Counter As Integer
Public DataLogging_Value1 As Integer
Public DataLogging_Value2 As Integer
Public DataLogging_Value3 As Integer
Public DataLogging_Value4 As Integer

Public FastDataLoggingCounter(15, 3) As Integer
Public MaximumNumberOfSamples As Integer = 64
Public ArrayCounter As Integer
''' <summary>
''' The third bound is read from MaximumNumberOfSamples when the instance is built, so assigning a
''' new maximum later does not resize these arrays. VB upper bounds are inclusive: 16 x 4 x 65
''' elements.
''' </summary>
Public FastDataLoggingSampleNumber(15, 3, MaximumNumberOfSamples) As Integer
Public FastDataLoggingNumberOfSamples(15, 3, MaximumNumberOfSamples) As Byte
Public FastDataLoggingADCValue(15, 3, MaximumNumberOfSamples) As Integer
Public FastDataLoggingDateAndTime(15, 3, MaximumNumberOfSamples) As Date
Public DateAndTime As Date

Public DataSignByte As Byte
Public DataHighByte As Byte
Public DataMiddleByte As Byte
Public DataLowByte As Byte

Public AngleValue As Integer
Public RPMValue As Integer

Public DestinationMACAddress1 As Byte
Public DestinationMACAddress2 As Byte
Public DestinationMACAddress3 As Byte
Public DestinationMACAddress4 As Byte
Public DestinationMACAddress5 As Byte
Public DestinationMACAddress6 As Byte
Public DestinationIPAddress1 As Byte
Public DestinationIPAddress2 As Byte
Public DestinationIPAddress3 As Byte
Public DestinationIPAddress4 As Byte
Public DestinationPortNumber1 As Byte
Public DestinationPortNumber2 As Byte

Public SourceMACAddress1 As Byte
Public SourceMACAddress2 As Byte
Public SourceMACAddress3 As Byte
Public SourceMACAddress4 As Byte
Public SourceMACAddress5 As Byte
Public SourceMACAddress6 As Byte
Public SourceIPAddress1 As Byte
Public SourceIPAddress2 As Byte
Public SourceIPAddress3 As Byte
Public SourceIPAddress4 As Byte
Public SourcePortNumber1 As Byte
Public SourcePortNumber2 As Byte

Public PageNumber As Byte
''' <summary>
''' Upper bound 128, so indexes 0 to 128 are valid.
''' </summary>
Public PageRegister(128) As Byte

'-------------------------------------------------------------------------------
'----- Virtual Mode Parameters -----
'-------------------------------------------------------------------------------
Public VirtualMode As Boolean = False
Public VirtualSerialNumber As Integer = 123456
Private VirtualOffsetValue As Integer = 8386698
Private VirtualFullscaleValue As Integer = 12530488
Private VirtualOffsetLoad As Integer = 0
Private VirtualFullscaleLoad As Integer = 2
Private VirtualNumberOfLoadingPoints As Integer = 1
Private VirtualNormalDataRequest As Integer = 10458593
''' <summary>
''' Concatenates the earlier-declared VirtualNormalDataRequest, CurrentDate and CurrentTime, giving
''' "1,1,10458593,,,," followed by the date, a comma, the time and a trailing comma.
''' </summary>
Private VirtualFastDataRequest As String = "1,1," & VirtualNormalDataRequest & ",,,," & CurrentDate & "," & CurrentTime & ","
Private VirtualPGASetting As Integer = 7
Private VirtualSamplingRate As Integer = 0
Private VirtualUnitCode As Integer = 34
Private VirtualDirection As Integer = 0
Private VirtualShuntValue As Integer = 2986902
Private VirtualDecimalPoint As Integer = 0
Private VirtualCalibrationCode As Integer = 0
Private VirtualCalibrationDay As Integer = 21
Private VirtualCalibrationMonth As Integer = 7
Private VirtualCalibrationYear As Integer = 11
Private VirtualPulsesPerRotation As Integer = 360
Private VirtualVoltageOutput As Integer = 0
Private VirtualAverageSetting As Integer = 34
Private VirtualTypeOfBoard As Integer = 2
Private VirtualHardwareVersion As Integer = 1
Private VirtualFirmwareVersion As Integer = 4
Private VirtualFirmwareYear As Integer = 11
Private VirtualFirmwareMonth As Integer = 1
'-------------------------------------------------------------------------------
'----- Virtual Mode Parameters -----
'-------------------------------------------------------------------------------

Private PacketNumber As Byte = 0
''' <summary>
''' In every command built here this equals one byte each for number, size, command, channel when
''' WritePacket(True) is used, each data byte, and the &amp;HAA end byte. For example, the inquiry's
''' 4 is number, size, command and end.
''' </summary>
Private PacketSize As Byte
''' <summary>
''' Only assigned on the board type 9 paths. Otherwise it keeps the value from an earlier call.
''' </summary>
Private Channel As Byte
Private Command As Byte
Private EndOfPacket As Byte

''' <summary>
''' Each command records the acknowledgement it expects before sending: the same packet number, size
''' 4 and command 1.
''' </summary>
Private PacketNumberReceived As Byte
Private PacketSizeReceived As Byte
Private CommandReceived As Byte

Private MaximumPacketSize As Integer = 8
Private PacketSizeFragment As Byte
Private PacketSizeRemaining As Byte

''' <summary>
''' Shared data slots. Each command sets only the slots it needs, and the others keep earlier
''' values.
''' </summary>
Private Data1 As Byte
Private Data2 As Byte
Private Data3 As Byte
Private Data4 As Byte
Private Data5 As Byte
Private Data6 As Byte
Private Data7 As Byte
Private Data8 As Byte

Private ReadStatus As String
Private WriteStatus As String
Private ReadFastStatus As String

Private PGA_Setting As String
Private Sampling_Rate_Setting As String
Private Type_of_Board_Setting As String
Private Hardware_Version_Setting As String
Private Firmware_Version_Setting As String
Private Firmware_Year_Setting As String
Private Firmware_Month_Setting As String

''' <summary>
''' Read right after Get_Version_of_Board to choose the packet layout or register for the connected
''' board.
''' </summary>
Private TypeofBoardValue As Integer
Private UnitCode As String
Private Direction As String
Private Sensitivity As String
Private BridgeResistance As String
Private NumberOfLoadingPoints As String
Private DecimalPoint As String
Private VoltageOutput As String
Private CrossTalk As String
Private NumberOfActiveChannels As String
Private TypeOfCalibration As String
Private ActivePageNumber As String

Private MemoryLocation1 As Byte
Private MemoryLocation2 As Byte
Private MemoryLocation3 As Byte
Private MemoryLocation4 As Byte

''' <summary>
''' Scratch bytes that the setters use to split a multi-byte value before copying it into Data1 to
''' Data3.
''' </summary>
Private SignByte As Byte
Private HighByte As Byte
Private MiddleByte As Byte
Private LowByte As Byte

Private TimeStarted As String
Private TimeStopped As String

Private LastTickCount As Integer
Private Counter As Integer = 0

Private PreviousPacket(128) As Byte
Private CurrentPacket(128) As Byte
Private PartialPacket As Integer = 0
Private PacketFragment(256) As Byte
Private AdditionalPacket(256) As Byte

Private ReadFastPacketStopWatch As New Stopwatch
Private Declare Function timeGetTime Lib "winmm.dll" () As Long

''' <summary>
''' Stops at the first step whose FT_Status is non-zero. In that case it sets DeviceHandle to 0,
''' DeviceStatus to the driver code and ErrorDescription to its text. Only when all six steps pass
''' does it publish FT_Handle.
''' </summary>
Public Sub Open_Device_Connection(ByVal SerialNumber As String)

If VirtualMode = True Then
' Implicit conversion stores "123456" and "0" in the string fields.
DeviceHandle = 123456
DeviceStatus = 0
Exit Sub
End If

ErrorDescription = ""

'-------------------------------------------------------------------------------
Open_USB_Device_By_Serial_Number(SerialNumber)

' Every later step works on the device opened here, so each failure ends the sequence instead of
' configuring a device that isn't open; a failure after the open closes the device again.
If FT_Status <> FT_OK Then
DeviceHandle = 0
DeviceStatus = FT_Status
ErrorDescription = GetErrorDescription(DeviceStatus)
Exit Sub
End If
'-------------------------------------------------------------------------------

'-------------------------------------------------------------------------------
Get_USB_Device_Info()

If FT_Status <> FT_OK Then
DeviceHandle = 0
DeviceStatus = FT_Status
ErrorDescription = GetErrorDescription(DeviceStatus)
Close_USB_Device()
Exit Sub
End If
'-------------------------------------------------------------------------------

'-------------------------------------------------------------------------------
Get_USB_Device_Status()

If FT_Status <> FT_OK Then
DeviceHandle = 0
DeviceStatus = FT_Status
ErrorDescription = GetErrorDescription(DeviceStatus)
Close_USB_Device()
Exit Sub
End If
'-------------------------------------------------------------------------------

'-------------------------------------------------------------------------------
Set_USB_Device_Timeouts(500, 500)

If FT_Status <> FT_OK Then
DeviceHandle = 0
DeviceStatus = FT_Status
ErrorDescription = GetErrorDescription(DeviceStatus)
Close_USB_Device()
Exit Sub
End If
'-------------------------------------------------------------------------------

'-------------------------------------------------------------------------------
Set_USB_Device_Parameters(8, 8)

If FT_Status <> FT_OK Then
DeviceHandle = 0
DeviceStatus = FT_Status
ErrorDescription = GetErrorDescription(DeviceStatus)
Close_USB_Device()
Exit Sub
End If
'-------------------------------------------------------------------------------

'-------------------------------------------------------------------------------
Set_USB_Device_Latency_Timer(1)

If FT_Status <> FT_OK Then
DeviceHandle = 0
DeviceStatus = FT_Status
ErrorDescription = GetErrorDescription(DeviceStatus)
Close_USB_Device()
Exit Sub
End If
'-------------------------------------------------------------------------------

DeviceHandle = FT_Handle
' Reached only when every step passed, so FT_Status is 0 here.
DeviceStatus = FT_Status

End Sub

''' <summary>
''' The DeviceHandle parameter hides the public field of the same name, so closing does not change
''' the stored handle; only DeviceStatus and ErrorDescription are updated.
''' </summary>
Public Sub Close_Device_Connection(ByVal DeviceHandle As String)

If VirtualMode = True Then
DeviceStatus = 0
Exit Sub
End If

ErrorDescription = ""

'-------------------------------------------------------------------------------
FT_Handle = DeviceHandle
' The handle must be placed in FT_Handle first, because Close_USB_Device is called without
' arguments.
Close_USB_Device()

If FT_Status <> FT_OK Then
DeviceStatus = FT_Status
ErrorDescription = GetErrorDescription(DeviceStatus)
Exit Sub
End If
'-------------------------------------------------------------------------------

DeviceStatus = FT_Status

End Sub

''' <summary>
''' Sends the shortest command, with no data bytes, and succeeds only if both the write and the
''' matching acknowledgement read finish.
''' </summary>
Public Function Slave_Activity_Inquiry(ByVal DeviceHandle As String) As String

If VirtualMode = True Then
' Integer 0 converts to the string "0", the success value shared by all the methods here.
Slave_Activity_Inquiry = 0
Exit Function
End If

ErrorDescription = ""
Slave_Activity_Inquiry = ""

'-------------------------------------------------------------------------------
FT_Handle = DeviceHandle

' A new number is taken before filling the packet, and the expected reply below repeats it so the
' acknowledgement can be matched to this command.
NextPacketNumber()

PacketNumber = PacketNumber
PacketSize = &H4
Command = &H1
EndOfPacket = &HAA

PacketNumberReceived = PacketNumber
PacketSizeReceived = &H4
CommandReceived = &H1

' False sends no channel byte, consistent with a PacketSize of 4.
WritePacket(False)

If WriteStatus <> "Finished" Then
Slave_Activity_Inquiry = "Error"
Exit Function
End If
'-------------------------------------------------------------------------------

'-------------------------------------------------------------------------------
ReadPacket(&HA)

If ReadStatus <> "Finished" Then
Slave_Activity_Inquiry = "Error"
Exit Function
End If
'-------------------------------------------------------------------------------

Slave_Activity_Inquiry = 0

End Function

''' <summary>
''' Accepts 0 to 16777215, the largest value three bytes can hold, and sends the value high byte
''' first.
''' </summary>
Public Function Set_Sensor_Identification_Number(ByVal DeviceHandle As String, ByVal SerialNumber As Integer, Optional ByVal ChannelNumber As Byte = 0) As String

If VirtualMode = True Then
Set_Sensor_Identification_Number = 0
Exit Function
End If

ErrorDescription = ""
Set_Sensor_Identification_Number = ""

If SerialNumber >= 0 And SerialNumber <= 16777215 Then
' For example, 123456 gives HighByte 123456\65536 = 1, MiddleByte (123456-65536)\256 = 226 and
' LowByte 123456 Mod 256 = 64. Check: 65536 + 226*256 + 64 = 123456.
HighByte = SerialNumber \ 65536
MiddleByte = (SerialNumber - (HighByte * 65536)) \ 256
LowByte = SerialNumber Mod 256
Else
ErrorDescription = "Invalid Serial Number"
Set_Sensor_Identification_Number = "Error"
Exit Function
End If

'-------------------------------------------------------------------------------
Get_Version_of_Board(DeviceHandle)

' Relies on Get_Version_of_Board leaving WriteStatus, ReadStatus and TypeofBoardValue set. Board
' types 0 to 14 and 16 are accepted; 15 and anything else are rejected.
If WriteStatus = "Finished" And ReadStatus = "Finished" Then
Select Case TypeofBoardValue
Case 0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 16
Case Else
ErrorDescription = "Invalid Type of Board"
Set_Sensor_Identification_Number = "Error"
Exit Function
End Select
Else
Set_Sensor_Identification_Number = "Error"
Exit Function
End If
'-------------------------------------------------------------------------------

'-------------------------------------------------------------------------------
FT_Handle = DeviceHandle

NextPacketNumber()

Select Case TypeofBoardValue
' Board type 9 takes a channel byte, so it uses command &H30, size 8 and WritePacket(True). Every
' other accepted type uses &H20 with size 7 and no channel.
Case 9
PacketNumber = PacketNumber
PacketSize = 8
Command = &H30
Channel = ChannelNumber
Data1 = HighByte
Data2 = MiddleByte
Data3 = LowByte
EndOfPacket = &HAA

PacketNumberReceived = PacketNumber
PacketSizeReceived = &H4
CommandReceived = &H1

WritePacket(True)
Case Else
PacketNumber = PacketNumber
PacketSize = 7
Command = &H20
Data1 = HighByte
Data2 = MiddleByte
Data3 = LowByte
EndOfPacket = &HAA

PacketNumberReceived = PacketNumber
PacketSizeReceived = &H4
CommandReceived = &H1

WritePacket(False)
End Select

If WriteStatus <> "Finished" Then
Set_Sensor_Identification_Number = "Error"
Exit Function
End If
'-------------------------------------------------------------------------------

'-------------------------------------------------------------------------------
ReadPacket(&H12C)

If ReadStatus <> "Finished" Then
Set_Sensor_Identification_Number = "Error"
Exit Function
End If
'-------------------------------------------------------------------------------

Set_Sensor_Identification_Number = 0

End Function

''' <summary>
''' Board type 0 writes EEPROM register &amp;H7E together with its current direction. Types 5, 10
''' and 15 are rejected. The final status checks read whatever WriteStatus and ReadStatus the
''' register helper leaves.
''' </summary>
Public Function Set_Unit_Code(ByVal DeviceHandle As String, ByVal UnitCode As Integer, Optional ByVal ChannelNumber As Byte = 0) As String

If VirtualMode = True Then
Set_Unit_Code = 0
Exit Function
End If

ErrorDescription = ""
Set_Unit_Code = ""

If UnitCode >= 0 And UnitCode <= 255 Then
Else
ErrorDescription = "Invalid Unit Code"
Set_Unit_Code = "Error"
Exit Function
End If

'-------------------------------------------------------------------------------
Get_Version_of_Board(DeviceHandle)

If WriteStatus = "Finished" And ReadStatus = "Finished" Then
Select Case TypeofBoardValue
Case 0
' The direction is read first because register &H7E is written with the direction and the unit
' code together. If that read returns "Error", nothing is written.
Direction = Get_Direction(DeviceHandle, 0)

If Direction = "Error" Then
Set_Unit_Code = "Error"
Exit Function
End If

Write_EEPROM_Register(DeviceHandle, &H7E, Direction, UnitCode)
Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16
' These board types keep the unit in EEPROM register &H6A, with &HFF passed in place of a
' direction.
Write_EEPROM_Register(DeviceHandle, &H6A, &HFF, UnitCode)
Case 9
' Board type 9 stores the unit per channel, so the channel register helper is used instead of the
' EEPROM one.
Write_Channel_Register(DeviceHandle, ChannelNumber, &H6A, UnitCode)
Case Else
ErrorDescription = "Invalid Type of Board"
Set_Unit_Code = "Error"
Exit Function
End Select
Else
Set_Unit_Code = "Error"
Exit Function
End If
'-------------------------------------------------------------------------------

If WriteStatus <> "Finished" Then
Set_Unit_Code = "Error"
Exit Function
ElseIf ReadStatus <> "Finished" Then
Set_Unit_Code = "Error"
Exit Function
End If

Set_Unit_Code = 0

End Function

''' <summary>
''' Board type 0 returns success without writing anything. Types 1 to 16, except 5, 10 and 15, write
''' register &amp;H72, per channel on type 9.
''' </summary>
Public Function Set_Decimal_Point(ByVal DeviceHandle As String, ByVal DecimalPoint As Integer, Optional ByVal ChannelNumber As Byte = 0) As String

If VirtualMode = True Then
Set_Decimal_Point = 0
Exit Function
End If

ErrorDescription = ""
Set_Decimal_Point = ""

If DecimalPoint >= 0 And DecimalPoint <= 255 Then
Else
ErrorDescription = "Invalid Decimal Point"
Set_Decimal_Point = "Error"
Exit Function
End If

'-------------------------------------------------------------------------------
Get_Version_of_Board(DeviceHandle)

If WriteStatus = "Finished" And ReadStatus = "Finished" Then
Select Case TypeofBoardValue
Case 0
' This early return skips the status checks below, so board type 0 never reports a write error
' here.
Set_Decimal_Point = 0
Exit Function
Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16
Write_EEPROM_Register(DeviceHandle, &H72, &HFF, DecimalPoint)
Case 9
Write_Channel_Register(DeviceHandle, ChannelNumber, &H72, DecimalPoint)
Case Else
ErrorDescription = "Invalid Type of Board"
Set_Decimal_Point = "Error"
Exit Function
End Select
Else
Set_Decimal_Point = "Error"
Exit Function
End If
'-------------------------------------------------------------------------------

If WriteStatus <> "Finished" Then
Set_Decimal_Point = "Error"
Exit Function
ElseIf ReadStatus <> "Finished" Then
Set_Decimal_Point = "Error"
Exit Function
End If

Set_Decimal_Point = 0

End Function

''' <summary>
''' Accepted only on board types 5 and 10. The HighByte and LowByte parameters hide the shared
''' fields of the same names, so those fields are left unchanged. The packet is command &amp;H23
''' followed by the register, high byte and low byte.
''' </summary>
Public Function Set_Calibration_Register(ByVal DeviceHandle As String, ByVal Register As Byte, ByVal HighByte As Byte, ByVal LowByte As Byte, Optional ByVal ChannelNumber As Byte = 0) As String

If VirtualMode = True Then
Set_Calibration_Register = 0
Exit Function
End If

ErrorDescription = ""
Set_Calibration_Register = ""

If Register >= 0 And Register <= 255 Then
Else
ErrorDescription = "Invalid Register"
Set_Calibration_Register = "Error"
Exit Function
End If

'-------------------------------------------------------------------------------
Get_Version_of_Board(DeviceHandle)

If WriteStatus = "Finished" And ReadStatus = "Finished" Then
Select Case TypeofBoardValue
Case 5, 10
Case Else
ErrorDescription = "Invalid Type of Board"
Set_Calibration_Register = "Error"
Exit Function
End Select
Else
Set_Calibration_Register = "Error"
Exit Function
End If
'-------------------------------------------------------------------------------

'-------------------------------------------------------------------------------
FT_Handle = DeviceHandle

NextPacketNumber()

PacketNumber = PacketNumber
PacketSize = 7
Command = &H23
Data1 = Register
Data2 = HighByte
Data3 = LowByte
EndOfPacket = &HAA

PacketNumberReceived = PacketNumber
PacketSizeReceived = &H4
CommandReceived = &H1

WritePacket(False)

If WriteStatus <> "Finished" Then
Set_Calibration_Register = "Error"
Exit Function
End If
'-------------------------------------------------------------------------------

'-------------------------------------------------------------------------------
ReadPacket(&H12C)

If ReadStatus <> "Finished" Then
Set_Calibration_Register = "Error"
Exit Function
End If
'-------------------------------------------------------------------------------

Set_Calibration_Register = 0

End Function

''' <summary>
''' Sends the loading point number in one data byte. Board type 9 adds the channel with command
''' &amp;H34 and size 6; the others use &amp;H24 with size 5.
''' </summary>
Public Function Set_Loading_Point(ByVal DeviceHandle As String, ByVal LoadingPoint As Integer, Optional ByVal ChannelNumber As Byte = 0) As String

If VirtualMode = True Then
Set_Loading_Point = 0
Exit Function
End If

ErrorDescription = ""
Set_Loading_Point = ""

If LoadingPoint >= 0 And LoadingPoint <= 255 Then
Else
ErrorDescription = "Invalid Loading Point"
Set_Loading_Point = "Error"
Exit Function
End If

'-------------------------------------------------------------------------------
Get_Version_of_Board(DeviceHandle)

If WriteStatus = "Finished" And ReadStatus = "Finished" Then
Select Case TypeofBoardValue
Case 0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 16
Case Else
ErrorDescription = "Invalid Type of Board"
Set_Loading_Point = "Error"
Exit Function
End Select
Else
Set_Loading_Point = "Error"
Exit Function
End If
'-------------------------------------------------------------------------------

'-------------------------------------------------------------------------------
FT_Handle = DeviceHandle

NextPacketNumber()

Select Case TypeofBoardValue
Case 9
PacketNumber = PacketNumber
PacketSize = 6
Command = &H34
Channel = ChannelNumber
Data1 = LoadingPoint
EndOfPacket = &HAA

PacketNumberReceived = PacketNumber
PacketSizeReceived = &H4
CommandReceived = &H1

WritePacket(True)
Case Else
PacketNumber = PacketNumber
PacketSize = 5
Command = &H24
Data1 = LoadingPoint
EndOfPacket = &HAA

PacketNumberReceived = PacketNumber
PacketSizeReceived = &H4
CommandReceived = &H1

WritePacket(False)
End Select

If WriteStatus <> "Finished" Then
Set_Loading_Point = "Error"
Exit Function
End If
'-------------------------------------------------------------------------------

'-------------------------------------------------------------------------------
ReadPacket(&H12C)

If ReadStatus <> "Finished" Then
Set_Loading_Point = "Error"
Exit Function
End If
'-------------------------------------------------------------------------------

Set_Loading_Point = 0

End Function

''' <summary>
''' The loading point goes in the first data byte, and the 16-bit load follows high byte first.
''' Board type 9 uses &amp;H35 with a channel byte; the others use &amp;H25.
''' </summary>
Public Function Set_Load_of_Loading_Point(ByVal DeviceHandle As String, ByVal LoadingPoint As Integer, ByVal LoadValue As Integer, Optional ByVal ChannelNumber As Byte = 0) As String

If VirtualMode = True Then
Set_Load_of_Loading_Point = 0
Exit Function
End If

ErrorDescription = ""
Set_Load_of_Loading_Point = ""

If LoadingPoint >= 0 And LoadingPoint <= 255 Then
' HighByte here carries the loading point number, not part of the load value.
HighByte = LoadingPoint
Else
ErrorDescription = "Invalid Loading Point"
Set_Load_of_Loading_Point = "Error"
Exit Function
End If

If LoadValue >= 0 And LoadValue <= 65535 Then
' For example, LoadValue 1000 gives MiddleByte 1000\256 = 3 and LowByte 1000 Mod 256 = 232, and
' 3*256 + 232 = 1000.
MiddleByte = LoadValue \ 256
LowByte = LoadValue Mod 256
Else
ErrorDescription = "Invalid Load Value"
Set_Load_of_Loading_Point = "Error"
Exit Function
End If

'-------------------------------------------------------------------------------
Get_Version_of_Board(DeviceHandle)

If WriteStatus = "Finished" And ReadStatus = "Finished" Then
Select Case TypeofBoardValue
Case 0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 16
Case Else
ErrorDescription = "Invalid Type of Board"
Set_Load_of_Loading_Point = "Error"
Exit Function
End Select
Else
Set_Load_of_Loading_Point = "Error"
Exit Function
End If
'-------------------------------------------------------------------------------

'-------------------------------------------------------------------------------
FT_Handle = DeviceHandle

NextPacketNumber()

Select Case TypeofBoardValue
Case 9
PacketNumber = PacketNumber
PacketSize = 8
Command = &H35
Channel = ChannelNumber
Data1 = HighByte
Data2 = MiddleByte
Data3 = LowByte
EndOfPacket = &HAA

PacketNumberReceived = PacketNumber
PacketSizeReceived = &H4
CommandReceived = &H1

WritePacket(True)
Case Else
PacketNumber = PacketNumber
PacketSize = 7
Command = &H25
Data1 = HighByte
Data2 = MiddleByte
Data3 = LowByte
EndOfPacket = &HAA

PacketNumberReceived = PacketNumber
PacketSizeReceived = &H4
CommandReceived = &H1

WritePacket(False)
End Select

If WriteStatus <> "Finished" Then
Set_Load_of_Loading_Point = "Error"
Exit Function
End If
'-------------------------------------------------------------------------------

'-------------------------------------------------------------------------------
ReadPacket(&H12C)

If ReadStatus <> "Finished" Then
Set_Load_of_Loading_Point = "Error"
Exit Function
End If
'-------------------------------------------------------------------------------

Set_Load_of_Loading_Point = 0

End Function

''' <summary>
''' Same one-byte layout as Set_Loading_Point, but with command &amp;H36 on board type 9 (with
''' channel) and &amp;H26 on the other accepted types.
''' </summary>
Public Function Set_Sensor_Configuration(ByVal DeviceHandle As String, ByVal SensorConfiguration As Integer, Optional ByVal ChannelNumber As Byte = 0) As String

If VirtualMode = True Then
Set_Sensor_Configuration = 0
Exit Function
End If

ErrorDescription = ""
Set_Sensor_Configuration = ""

If SensorConfiguration >= 0 And SensorConfiguration <= 255 Then
Else
ErrorDescription = "Invalid Sensor Configuration"
Set_Sensor_Configuration = "Error"
Exit Function
End If

'-------------------------------------------------------------------------------
Get_Version_of_Board(DeviceHandle)

If WriteStatus = "Finished" And ReadStatus = "Finished" Then
Select Case TypeofBoardValue
Case 0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10, 11, 12, 13, 14, 16
Case Else
ErrorDescription = "Invalid Type of Board"
Set_Sensor_Configuration = "Error"
Exit Function
End Select
Else
Set_Sensor_Configuration = "Error"
Exit Function
End If
'-------------------------------------------------------------------------------

'-------------------------------------------------------------------------------
FT_Handle = DeviceHandle

NextPacketNumber()

Select Case TypeofBoardValue
Case 9
PacketNumber = PacketNumber
PacketSize = 6
Command = &H36
Channel = ChannelNumber
Data1 = SensorConfiguration
EndOfPacket = &HAA

PacketNumberReceived = PacketNumber
PacketSizeReceived = &H4
CommandReceived = &H1

WritePacket(True)
Case Else
PacketNumber = PacketNumber
PacketSize = 5
Command = &H26
Data1 = SensorConfiguration
EndOfPacket = &HAA

PacketNumberReceived = PacketNumber
PacketSizeReceived = &H4
CommandReceived = &H1

WritePacket(False)
End Select

If WriteStatus <> "Finished" Then
Set_Sensor_Configuration = "Error"
Exit Function
End If
'-------------------------------------------------------------------------------

'-------------------------------------------------------------------------------
ReadPacket(&H12C)

If ReadStatus <> "Finished" Then
Set_Sensor_Configuration = "Error"
Exit Function
End If
'-------------------------------------------------------------------------------

Set_Sensor_Configuration = 0

End Function

End Class
