' Drives the instrument over a serial USB link by building one numbered command packet at a time,
' sending it, and waiting for a reply that must match what the caller said to expect. Each public
' method validates its inputs, takes a new packet number from NextPacketNumber, and fills the
' shared packet fields. These fields include the expected reply number, size and command. It then
' calls WritePacket and, only if that finished, ReadPacket. ReadPacket polls the receive queue
' until the expected byte count arrives or the timeout passes, then checks the reply's framing and
' copies its payload into Data1–Data8. All of this works through class-level fields, so calls must
' not overlap.
Partial Public Class USB_DLL

    'Packet Read And Write Functions

    '########################################################################
    '#                                                                      #
    '#      These functions are used to modify non-calibrated registers.    #
    '#                                                                      #
    '########################################################################

	Public Function Write_Memory_Register(ByVal DeviceHandle As String _
	, ByVal Address As Byte, ByVal Data As Byte) As String
		' Return 0 in a String function yields "0", the same text a successful device write
		' returns.
		If (VirtualMode = True) Then
			Return 0 'Does nothing in virtual mode
		End If
		ErrorDescription = ""
		Write_Memory_Register = ""
		If (Not (Address >= 0 And Address <= 255)) Then
			ErrorDescription = "Invalid Address"
			Write_Memory_Register = "Error"
			Exit Function
		End If
		If (Not (Data >= 0 And Data <= 255)) Then
			ErrorDescription = "Invalid Data"
			Write_Memory_Register = "Error"
			Exit Function
		End If
		' The handle arrives as text and CInt converts it, so non-numeric text raises an
		' InvalidCastException before anything is sent.
		FT_Handle = CInt(DeviceHandle)
		NextPacketNumber()
		PacketNumber = PacketNumber
		' Sent bytes for address 0x10 and data 0x20 are [number, 06, 81, 10, 20, AA].
		PacketSize = 6 '01 - Packet Number
		'06 - Packet Size
		Command = &H81 '81 - Command - Write Memory Register
		Data1 = Address '00 - Address
		Data2 = Data
		EndOfPacket = &HAA 'AA - End Of Packet
		' A write is acknowledged by a 4-byte reply [same number, 04, 01, AA], so command 1 is
		' expected rather than 0x81.
		PacketNumberReceived = PacketNumber
		PacketSizeReceived = 4
		CommandReceived = 1
		WritePacket(False)
		If (Not (WriteStatus = "Finished")) Then 'An error occured during write
			Write_Memory_Register = "Error"
			Exit Function
		End If
		' Waits up to 100 ms for the acknowledge before ReadPacket reports a timeout.
		ReadPacket(100)
		If (Not (ReadStatus = "Finished")) Then 'An error occured during read
			Write_Memory_Register = "Error"
			Exit Function
		End If
		Return 0
	End Function

	Public Function Read_EEPROM_Register(ByVal DeviceHandle As String, ByVal Address As Byte) As String
		If (VirtualMode = True) Then
			Return 0 'Does nothing in virtual mode
		End If
		ErrorDescription = ""
		Read_EEPROM_Register = ""
		If (Not (Address >= 0 And Address <= 255)) Then
			ErrorDescription = "Invalid Address"
			Read_EEPROM_Register = "Error"
			Exit Function
		End If
		FT_Handle = CInt(DeviceHandle)
		NextPacketNumber()
		PacketNumber = PacketNumber
		' Five bytes go out: [number, 05, 82, address, AA].
		PacketSize = 5 '01 - Packet Number
		'05 - Packet Size
		Command = &H82 '82 - Command - Read EEPROM Register
		Data1 = Address '00 - Address
		EndOfPacket = &HAA 'AA - End Of Packet
		PacketNumberReceived = PacketNumber
		' The reply is [number, 07, 82, b3, b4, b5, AA]; ReadPacket places b3, b4 and b5 in Data1,
		' Data2 and Data3.
		PacketSizeReceived = 7
		CommandReceived = &H82
		WritePacket(False)
		If (Not (WriteStatus = "Finished")) Then 'An error occured during write
			Read_EEPROM_Register = "Error"
			Exit Function
		End If
		ReadPacket(50)
		If (Not (ReadStatus = "Finished")) Then 'An error occured during read
			Read_EEPROM_Register = "Error"
			Exit Function
		End If
		DataHighByte = Data2 'Public Read Only Variable
		DataLowByte = Data3 'Public Read Only Variable
		' The two bytes are joined as decimal text, so Data2 = 0x12 (18) and Data3 = 0x34 (52)
		' give "1852"; the separate byte values stay in DataHighByte and DataLowByte.
		Read_EEPROM_Register = CStr(Data2) + CStr(Data3)
	End Function

	Public Function Write_EEPROM_Register(ByVal DeviceHandle As String _
	, ByVal Address As Byte, ByVal HighByte As Byte, ByVal LowByte As Byte) As String
		If (VirtualMode = True) Then
			Return 0 'Does nothing in virtual mode
		End If
		ErrorDescription = ""
		Write_EEPROM_Register = ""
		If (Not (Address >= 0 And Address <= 255)) Then
			ErrorDescription = "Invalid Address"
			Write_EEPROM_Register = "Error"
			Exit Function
		End If
		If (Not (HighByte >= 0 And HighByte <= 255)) Then
			ErrorDescription = "Invalid High Byte"
			Write_EEPROM_Register = "Error"
			Exit Function
		End If
		If (Not (LowByte >= 0 And LowByte <= 255)) Then
			ErrorDescription = "Invalid Low Byte"
			Write_EEPROM_Register = "Error"
			Exit Function
		End If
		FT_Handle = CInt(DeviceHandle)
		NextPacketNumber()
		PacketNumber = PacketNumber
		' Seven bytes go out: [number, 07, 83, address, high, low, AA].
		PacketSize = 7 '01 - Packet Number
		'07 - Packet Size
		Command = &H83 '83 - Command - Write EEPROM Register
		Data1 = Address '00 - Address
		Data2 = HighByte 'FF - High Byte
		Data3 = LowByte 'FF - Low Byte
		EndOfPacket = &HAA 'AA - End Of Packet
		PacketNumberReceived = PacketNumber
		PacketSizeReceived = 4
		CommandReceived = 1
		WritePacket(False)
		If (Not (WriteStatus = "Finished")) Then 'An error occured during write
			Write_EEPROM_Register = "Error"
			Exit Function
		End If
		ReadPacket(100)
		If (Not (ReadStatus = "Finished")) Then 'An error occured during read
			Write_EEPROM_Register = "Error"
			Exit Function
		End If
		Return 0
	End Function

	Public Function Read_TEDS_Register(ByVal DeviceHandle As String _
	, ByVal HighAddress As Byte, ByVal LowAddress As Byte) As String
		If (VirtualMode = True) Then
			Return 0 'Does nothing in virtual mode
		End If
		ErrorDescription = ""
		Read_TEDS_Register = ""
		If (Not (HighAddress >= 0 And HighAddress <= 255)) Then
			ErrorDescription = "Invalid High Address"
			Read_TEDS_Register = "Error"
			Exit Function
		End If
		If (Not (LowAddress >= 0 And LowAddress <= 255)) Then
			ErrorDescription = "Invalid Low Address"
			Read_TEDS_Register = "Error"
			Exit Function
		End If
		FT_Handle = CInt(DeviceHandle)
		NextPacketNumber()
		PacketNumber = PacketNumber
		' The TEDS address takes two bytes, so the packet is [number, 06, 84, high, low, AA].
		PacketSize = 6 '01 - Packet Number
		'06 - Packet Size
		Command = &H84 '84 - Command - Read TEDS Register
		Data1 = HighAddress '07 - High Address
		Data2 = LowAddress 'FD - Low Address
		EndOfPacket = &HAA 'AA - End Of Packet
		PacketNumberReceived = PacketNumber
		PacketSizeReceived = 7
		CommandReceived = &H84
		WritePacket(False)
		If (Not (WriteStatus = "Finished")) Then 'An error occured during write
			Read_TEDS_Register = "Error"
			Exit Function
		End If
		ReadPacket(50)
		If (Not (ReadStatus = "Finished")) Then 'An error occured during read
			Read_TEDS_Register = "Error"
			Exit Function
		End If
		' Only the third payload byte is returned, as decimal text, so 0xFD gives "253".
		Read_TEDS_Register = CStr(Data3)
	End Function

	Public Function Write_TEDS_Register(ByVal DeviceHandle As String _
	, ByVal HighAddress As Byte, ByVal LowAddress As Byte _
	, ByVal Data As Byte) As String
		If (VirtualMode = True) Then
			Return 0 'Does nothing in virtual mode
		End If
		ErrorDescription = ""
		Write_TEDS_Register = ""
		If (Not (HighAddress >= 0 And HighAddress <= 255)) Then
			ErrorDescription = "Invalid High Address"
			Write_TEDS_Register = "Error"
			Exit Function
		End If
		If (Not (LowAddress >= 0 And LowAddress <= 255)) Then
			ErrorDescription = "Invalid Low Address"
			Write_TEDS_Register = "Error"
			Exit Function
		End If
		If (Not (Data >= 0 And Data <= 255)) Then
			ErrorDescription = "Invalid Data"
			Write_TEDS_Register = "Error"
			Exit Function
		End If
		FT_Handle = CInt(DeviceHandle)
		NextPacketNumber()
		PacketNumber = PacketNumber
		' Seven bytes go out: [number, 07, 85, high address, low address, data, AA].
		PacketSize = 7 '01 - Packet Number
		'07 - Packet Size
		Command = &H85 '85 - Command - Write TEDS Register
		Data1 = HighAddress '07 - High Address
		Data2 = LowAddress 'FD - Low Address
		Data3 = Data 'FF - Data
		EndOfPacket = &HAA 'AA - End Of Packet
		PacketNumberReceived = PacketNumber
		PacketSizeReceived = 4
		CommandReceived = 1
		WritePacket(False)
		If (Not (WriteStatus = "Finished")) Then 'An error occured during write
			Write_TEDS_Register = "Error"
			Exit Function
		End If
		' This write allows 200 ms for the acknowledge, twice the other write commands.
		ReadPacket(200)
		If (Not (ReadStatus = "Finished")) Then 'An error occured during read
			Write_TEDS_Register = "Error"
			Exit Function
		End If
		Return 0
	End Function

	Public Function Read_Channel_Register(ByVal DeviceHandle As String _
	, ByVal ChannelNumber As Byte, ByVal Address As Byte) As String
		If (VirtualMode = True) Then
			Return 0 'Does nothing in virtual mode
		End If
		ErrorDescription = ""
		Read_Channel_Register = ""
		If (Not (Address >= 0 And Address <= 255)) Then
			ErrorDescription = "Invalid Address"
			Read_Channel_Register = "Error"
			Exit Function
		End If
		FT_Handle = CInt(DeviceHandle)
		NextPacketNumber()
		PacketNumber = PacketNumber
		PacketSize = 6 '01 - Packet Number
		'06 - Packet Size
		Command = &H86 '86 - Command - Read Channel Register
		' The channel number takes the first data slot, so the packet is [number, 06, 86, channel,
		' address, AA].
		Data1 = ChannelNumber '01 - Channel Number
		Data2 = Address '01 - Address
		EndOfPacket = &HAA 'AA - End Of Packet
		PacketNumberReceived = PacketNumber
		PacketSizeReceived = 7
		CommandReceived = &H86
		WritePacket(False)
		If (Not (WriteStatus = "Finished")) Then 'An error occured during write
			Read_Channel_Register = "Error"
			Exit Function
		End If
		ReadPacket(50)
		If (Not (ReadStatus = "Finished")) Then 'An error occured during read
			Read_Channel_Register = "Error"
			Exit Function
		End If
		' As with TEDS reads, only Data3 is returned as decimal text.
		Read_Channel_Register = CStr(Data3)
	End Function

	Public Function Write_Channel_Register(ByVal DeviceHandle As String _
	, ByVal ChannelNumber As Byte, ByVal Address As Byte _
	, ByVal Data As Byte) As String
		If (VirtualMode = True) Then
			Return 0 'Does nothing in virtual mode
		End If
		ErrorDescription = ""
		Write_Channel_Register = ""
		If (Not (Address >= 0 And Address <= 255)) Then
			ErrorDescription = "Invalid Address"
			Write_Channel_Register = "Error"
			Exit Function
		End If
		If (Not (Data >= 0 And Data <= 255)) Then
			ErrorDescription = "Invalid Data"
			Write_Channel_Register = "Error"
			Exit Function
		End If
		FT_Handle = CInt(DeviceHandle)
		NextPacketNumber()
		PacketNumber = PacketNumber
		' Seven bytes go out: [number, 07, 87, channel, address, data, AA].
		PacketSize = 7 '01 - Packet Number
		'07 - Packet Size
		Command = &H87 '87 - Command - Write Channel Register
		Data1 = ChannelNumber '01 - Channel Number
		Data2 = Address '01 - Address
		Data3 = Data 'FF - Data
		EndOfPacket = &HAA 'AA - End Of Packet
		PacketNumberReceived = PacketNumber
		PacketSizeReceived = 4
		CommandReceived = 1
		WritePacket(False)
		If (Not (WriteStatus = "Finished")) Then 'An error occured during write
			Write_Channel_Register = "Error"
			Exit Function
		End If
		ReadPacket(100)
		If (Not (ReadStatus = "Finished")) Then 'An error occured during read
			Write_Channel_Register = "Error"
			Exit Function
		End If
		Return 0
	End Function

	Public Function Read_Page_Register(ByVal DeviceHandle As String _
	, ByVal PageNumber As Byte) As String
		If (VirtualMode = True) Then
			Return 0 'Does nothing in virtual mode
		End If
		ErrorDescription = ""
		Read_Page_Register = ""
		If (Not (PageNumber >= 0 And PageNumber <= 255)) Then
			ErrorDescription = "Invalid Page Number"
			Read_Page_Register = "Error"
			Exit Function
		End If
		FT_Handle = CInt(DeviceHandle)
		NextPacketNumber()
		PacketNumber = PacketNumber
		PacketSize = 5 '01 - Packet Number
		'05 - Packet Size
		Command = &H88 '88 - Command - Read Page Register
		Data1 = PageNumber '01 - Page Number
		EndOfPacket = &HAA 'AA - End Of Packet
		PacketNumberReceived = PacketNumber
		'85
		'88
		'AA
		PacketSizeReceived = 133
		CommandReceived = &H88
		WritePacket(False)
		If (Not (WriteStatus = "Finished")) Then 'An error occured during write
			Read_Page_Register = "Error"
			Exit Function
		End If
		ReadPacket(50)
		If (Not (ReadStatus = "Finished")) Then 'An error occured during read
			Read_Page_Register = "Error"
			Exit Function
		End If
		' Success returns "0"; the page contents are whatever GetPageRegister stored.
		Read_Page_Register = 0
	End Function

	'********************************************************************************
	'                                                                               *
	'       Private sub procedures and function used by the above methods.          *
	'                                                                               *
	'********************************************************************************

	Private Sub NextPacketNumber() 'Increments the packet number.
		If (VirtualMode = True) Then
			Exit Sub 'Does nothing in virtual mode
		End If
		' Numbers cycle 1 to 254: 253 becomes 254, then 254 wraps to 1, so once this has run the
		' value is never 0 or 255.
		If (PacketNumber >= 254) Then
			PacketNumber = 1
		Else
			PacketNumber = CByte(PacketNumber + 1)
		End If
	End Sub

	Private Sub WritePacket(ByVal PageNumberIncluded As Boolean)
		If (VirtualMode = True) Then
			Exit Sub 'Does nothing in virtual mode
		End If
		' Both are cleared first so a failed write never leaves the previous packet's text or
		' "Finished" behind.
		PacketSent = ""
		WriteStatus = ""
		'Make sure there is not a physical error with the device.
		Get_USB_Device_Status()
		If (FT_Status <> FT_OK) Then 'An error occured with the device.
			DeviceStatus = CStr(FT_Status)
			ErrorDescription = GetErrorDescription(DeviceStatus)
			Exit Sub
		End If
		' Without the page flag the data starts at index 3; with it Channel takes index 3 and
		' every data byte moves up one. Each call in this file passes False.
		If (PageNumberIncluded = False) Then
			FT_Out_Buffer(0) = PacketNumber
			FT_Out_Buffer(1) = PacketSize
			FT_Out_Buffer(2) = Command
			If (PacketSize = 5) Then
				FT_Out_Buffer(3) = Data1
			ElseIf (PacketSize = 6) Then
				FT_Out_Buffer(3) = Data1
				FT_Out_Buffer(4) = Data2
			ElseIf (PacketSize = 7) Then
				FT_Out_Buffer(3) = Data1
				FT_Out_Buffer(4) = Data2
				FT_Out_Buffer(5) = Data3
			ElseIf (PacketSize = 8) Then
				FT_Out_Buffer(3) = Data1
				FT_Out_Buffer(4) = Data2
				FT_Out_Buffer(5) = Data3
				FT_Out_Buffer(6) = Data4
			End If
			' Placing the marker by size, not by data count, keeps it last even when PacketSize is
			' outside the listed cases.
			FT_Out_Buffer(PacketSize - 1) = EndOfPacket
		ElseIf (PageNumberIncluded = True) Then 'Add Channel Number to the packet.
			FT_Out_Buffer(0) = PacketNumber
			FT_Out_Buffer(1) = PacketSize
			FT_Out_Buffer(2) = Command
			FT_Out_Buffer(3) = Channel
			If (PacketSize = 6) Then
				FT_Out_Buffer(4) = Data1
			ElseIf (PacketSize = 7) Then
				FT_Out_Buffer(4) = Data1
				FT_Out_Buffer(5) = Data2
			ElseIf (PacketSize = 8) Then
				FT_Out_Buffer(4) = Data1
				FT_Out_Buffer(5) = Data2
				FT_Out_Buffer(6) = Data3
			ElseIf (PacketSize = 9) Then
				FT_Out_Buffer(4) = Data1
				FT_Out_Buffer(5) = Data2
				FT_Out_Buffer(6) = Data3
				FT_Out_Buffer(7) = Data4
			End If
			FT_Out_Buffer(PacketSize - 1) = EndOfPacket
		End If
		' The hex text is built before sending, so PacketSent shows the attempted packet even if
		' the write then fails.
		GetPacketSent()
		' Exactly PacketSize bytes of FT_Out_Buffer are written; WriteStatus becomes "Finished"
		' only when FT_Status is 0.
		Write_Data_Bytes(PacketSize)
		If (FT_Status <> FT_OK) Then
			DeviceStatus = CStr(FT_Status)
			ErrorDescription = GetErrorDescription(DeviceStatus)
			Exit Sub
		Else
			DeviceStatus = CStr(FT_Status)
			WriteStatus = "Finished"
		End If
	End Sub

	Private Sub GetPacketSent()
		If (VirtualMode = True) Then
			Exit Sub 'Does nothing in virtual mode
		End If
		PacketSent = ""
		For Counter As Integer = 0 To PacketSize - 1
			' Hex gives 170 as "AA" and 5 as "5", padded below to "05".
			Dim TempString As String = Hex(FT_Out_Buffer(Counter)) 'Convert to Hex
			If (TempString.Length < 1) Then
				TempString = "00"
			ElseIf (TempString.Length < 2) Then
				TempString = "0" + TempString
			End If
			PacketSent = PacketSent + TempString
		Next
	End Sub

	Private Sub ReadPacket(ByVal TimeOut As Integer)
		If (VirtualMode = True) Then
			Exit Sub 'Does nothing in virtual mode
		End If
		' Output text and every payload slot are reset so a failed read cannot be mistaken for
		' data from an earlier packet.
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
		' The timeout is measured from here, after the write has already returned.
		LastTickCount = Environment.TickCount 'Get start time
		'Wait until the receive buffer gets the requested number of bytes
		'or until either a timeout or a read error has occured.
		Do
			' On timeout, a short reply of at least 4 bytes is read and checked first, so a device
			' error code can be reported instead of a plain timeout.
			If ((Environment.TickCount - LastTickCount) > TimeOut) Then
				If (FT_RxQ_Bytes >= 4) Then
					Read_Data_Bytes(FT_RxQ_Bytes)
					If (FT_Status <> FT_OK) Then 'An error occured with the device.
						DeviceStatus = CStr(FT_Status)
						ErrorDescription = GetErrorDescription(DeviceStatus)
						Exit Sub
					End If
					'Make sure the packet number received is correct.
					If (FT_In_Buffer(0) <> PacketNumberReceived) Then
						ErrorDescription = "Packet Number Error"
						Exit Sub
					End If
					'Make sure the command number received is correct.
					If (FT_In_Buffer(2) <> CommandReceived) Then
						' Bytes 4C to 4F in the command position are device error codes, mapped to
						' the same texts used for full replies below.
						If (FT_In_Buffer(2) = &H4C) Then
							ErrorDescription = "TEDS Error"
							Exit Sub
						ElseIf (FT_In_Buffer(2) = &H4D) Then
							ErrorDescription = "Command Error"
							Exit Sub
						ElseIf (FT_In_Buffer(2) = &H4E) Then
							ErrorDescription = "Packet Frame Error"
							Exit Sub
						ElseIf (FT_In_Buffer(2) = &H4F) Then
							ErrorDescription = "Packet Command Error"
							Exit Sub
						Else
							ErrorDescription = "Command Number Error"
							Exit Sub
						End If
					End If
				End If
				' Both directions are purged so leftover bytes cannot be taken as the next
				' command's reply; "Timeout Error" is also the result when the short reply passes
				' both checks.
				Purge_USB_Device_In()
				Purge_USB_Device_Out()
				ErrorDescription = "Timeout Error"
				Exit Sub
			End If
			' Each pass re-queries the device, and the loop ends once FT_RxQ_Bytes, read after
			' this call, reaches the expected size.
			Get_USB_Device_Status()
			If (FT_Status <> FT_OK) Then 'An error occured with the device.
				DeviceStatus = CStr(FT_Status)
				ErrorDescription = GetErrorDescription(DeviceStatus)
				Exit Sub
			End If
			' All queued bytes are read, not just the expected count, so a longer reply still
			' fills FT_In_Buffer.
			If (FT_RxQ_Bytes >= PacketSizeReceived) Then
				Read_Data_Bytes(FT_RxQ_Bytes)
				If (FT_Status <> FT_OK) Then 'An error occured with the device.
					DeviceStatus = CStr(FT_Status)
					ErrorDescription = GetErrorDescription(DeviceStatus)
					Exit Sub
				End If
			End If
		Loop Until (FT_RxQ_Bytes >= PacketSizeReceived)
		' A reply led by FF is one byte longer than its size byte, so its end byte may still be owed.
		If (FT_In_Buffer(0) = &HFF) And (FT_RxQ_Bytes = PacketSizeReceived) Then
			ReadFeedbackPacketEnd(TimeOut)
			If (ErrorDescription <> "") Then
				Exit Sub
			End If
		End If
		'Make sure the start of packet character for a multipacket is correct.
		If (FT_In_Buffer(0) = &HFF) Then
			'Make sure the packet number received is correct.
			If (FT_In_Buffer(1) <> PacketNumberReceived) Then
				' A reply led by FF has every field one byte later: number at 1, size at 2,
				' command at 3, payload from 4.
				ErrorDescription = "Packet Number Error"
				Exit Sub
			End If
			'Check for error codes.
			If (FT_In_Buffer(2) = &H5) Then 'An error packet was received.
				'Determine what kind of error was received
				If (FT_In_Buffer(3) = &H4C) Then
					' A size byte of 5 marks an error packet whose code follows; an unknown code
					' falls through to the size check, which fails unless 5 was expected.
					ErrorDescription = "TEDS Error"
					Exit Sub
				ElseIf (FT_In_Buffer(3) = &H4D) Then
					ErrorDescription = "Command Error"
					Exit Sub
				ElseIf (FT_In_Buffer(3) = &H4E) Then
					ErrorDescription = "Packet Frame Error"
					Exit Sub
				ElseIf (FT_In_Buffer(3) = &H4F) Then
					ErrorDescription = "Packet Command Error"
					Exit Sub
				End If
			End If
			'Make sure the packet size is correct.
			If (FT_In_Buffer(2) <> PacketSizeReceived) Then
				' The size byte in the reply does not count the leading FF, so it is compared to
				' the expected size unchanged.
				ErrorDescription = "Packet Size Error"
				Exit Sub
			End If
			'Make sure the command number received is correct.
			If (FT_In_Buffer(3) <> CommandReceived) Then
				If (FT_In_Buffer(3) = &H4C) Then
					ErrorDescription = "TEDS Error"
					Exit Sub
				ElseIf (FT_In_Buffer(3) = &H4D) Then
					ErrorDescription = "Command Error"
					Exit Sub
				ElseIf (FT_In_Buffer(3) = &H4E) Then
					ErrorDescription = "Packet Frame Error"
					Exit Sub
				ElseIf (FT_In_Buffer(3) = &H4F) Then
					ErrorDescription = "Packet Command Error"
					Exit Sub
				Else
					ErrorDescription = "Command Number Error"
					Exit Sub
				End If
			End If
			'Make sure the end of packet character is correct.
			If (FT_In_Buffer(PacketSizeReceived - 1 + 1) <> EndOfPacket) Then
				' With the FF prefix the marker sits one past the usual place: for an expected
				' size of 7 it is checked at index 7, not 6.
				ErrorDescription = "End Of Packet Error"
				Exit Sub
			End If
			'Get the data that was read.
			If (PacketSizeReceived = 5) Then
				' Payload slots are filled by expected size; sizes 5 to 12 go to Data1–Data8, and
				' for other sizes the slots keep the zeros set at the start.
				Data1 = FT_In_Buffer(4)
			ElseIf (PacketSizeReceived = 6) Then
				Data1 = FT_In_Buffer(4)
				Data2 = FT_In_Buffer(5)
			ElseIf (PacketSizeReceived = 7) Then
				Data1 = FT_In_Buffer(4)
				Data2 = FT_In_Buffer(5)
				Data3 = FT_In_Buffer(6)
			ElseIf (PacketSizeReceived = 8) Then
				Data1 = FT_In_Buffer(4)
				Data2 = FT_In_Buffer(5)
				Data3 = FT_In_Buffer(6)
				Data4 = FT_In_Buffer(7)
			ElseIf (PacketSizeReceived = 10) Then
				Data1 = FT_In_Buffer(4)
				Data2 = FT_In_Buffer(5)
				Data3 = FT_In_Buffer(6)
				Data4 = FT_In_Buffer(7)
				Data5 = FT_In_Buffer(8)
				Data6 = FT_In_Buffer(9)
			ElseIf (PacketSizeReceived = 12) Then
				Data1 = FT_In_Buffer(4)
				Data2 = FT_In_Buffer(5)
				Data3 = FT_In_Buffer(6)
				Data4 = FT_In_Buffer(7)
				Data5 = FT_In_Buffer(8)
				Data6 = FT_In_Buffer(9)
				Data7 = FT_In_Buffer(10)
				Data8 = FT_In_Buffer(11)
			ElseIf (PacketSizeReceived = &H44) Then
				' &H44 (68 bytes) hands the payload to GetDisplayPage, and &H85 (133 bytes) to
				' GetPageRegister, both starting after the header.
				GetDisplayPage(4)
			ElseIf (PacketSizeReceived = &H85) Then
				GetPageRegister(4)
			End If
			' The stored size grows by one to count the FF prefix, and the increment comes before
			' GetPacketReceived so that call sees the longer length. Each caller resets this field
			' before its next read.
			PacketSizeReceived = CByte(PacketSizeReceived + 1)
			GetPacketReceived()
		Else 'Single Packet
			'Make sure the packet number received is correct.
			If (FT_In_Buffer(0) <> PacketNumberReceived) Then
				' In the plain form the number is at 0, size at 1, command at 2 and payload from
				' 3.
				ErrorDescription = "Packet Number Error"
				Exit Sub
			End If
			'Check for error codes.
			If (FT_In_Buffer(1) = &H5) Then 'An error packet was received.
				'Determine what kind of error was received
				If (FT_In_Buffer(2) = &H4C) Then
					' An error packet has size byte 5 and its code at index 2; an unrecognized
					' code continues into the size check below.
					ErrorDescription = "TEDS Error"
					Exit Sub
				ElseIf (FT_In_Buffer(2) = &H4D) Then
					ErrorDescription = "Command Error"
					Exit Sub
				ElseIf (FT_In_Buffer(2) = &H4E) Then
					ErrorDescription = "Packet Frame Error"
					Exit Sub
				ElseIf (FT_In_Buffer(2) = &H4F) Then
					ErrorDescription = "Packet Command Error"
					Exit Sub
				End If
			End If
			'Make sure the packet size is correct.
			If (FT_In_Buffer(1) <> PacketSizeReceived) Then
				' For a write acknowledge this requires byte 1 to be 4; any other length,
				' including a longer data reply, is rejected here.
				ErrorDescription = "Packet Size Error"
				Exit Sub
			End If
			'Make sure the command number received is correct.
			If (FT_In_Buffer(2) <> CommandReceived) Then
				If (FT_In_Buffer(2) = &H4C) Then
					ErrorDescription = "TEDS Error"
					Exit Sub
				ElseIf (FT_In_Buffer(2) = &H4D) Then
					ErrorDescription = "Command Error"
					Exit Sub
				ElseIf (FT_In_Buffer(2) = &H4E) Then
					ErrorDescription = "Packet Frame Error"
					Exit Sub
				ElseIf (FT_In_Buffer(2) = &H4F) Then
					ErrorDescription = "Packet Command Error"
					Exit Sub
				Else
					ErrorDescription = "Command Number Error"
					Exit Sub
				End If
			End If
			'Make sure the end of packet character is correct.
			If (FT_In_Buffer(PacketSizeReceived - 1) <> EndOfPacket) Then
				' For the 7-byte EEPROM reply the marker must be at index 6.
				ErrorDescription = "End Of Packet Error"
				Exit Sub
			End If
			'Get the data that was read.
			If (PacketSizeReceived = 5) Then
				' Payload is copied by expected size, one index earlier than the FF-led form.
				Data1 = FT_In_Buffer(3)
			ElseIf (PacketSizeReceived = 6) Then
				Data1 = FT_In_Buffer(3)
				Data2 = FT_In_Buffer(4)
			ElseIf (PacketSizeReceived = 7) Then
				Data1 = FT_In_Buffer(3)
				Data2 = FT_In_Buffer(4)
				Data3 = FT_In_Buffer(5)
			ElseIf (PacketSizeReceived = 8) Then
				Data1 = FT_In_Buffer(3)
				Data2 = FT_In_Buffer(4)
				Data3 = FT_In_Buffer(5)
				Data4 = FT_In_Buffer(6)
			ElseIf (PacketSizeReceived = 10) Then
				Data1 = FT_In_Buffer(3)
				Data2 = FT_In_Buffer(4)
				Data3 = FT_In_Buffer(5)
				Data4 = FT_In_Buffer(6)
				Data5 = FT_In_Buffer(7)
				Data6 = FT_In_Buffer(8)
			ElseIf (PacketSizeReceived = 12) Then
				Data1 = FT_In_Buffer(3)
				Data2 = FT_In_Buffer(4)
				Data3 = FT_In_Buffer(5)
				Data4 = FT_In_Buffer(6)
				Data5 = FT_In_Buffer(7)
				Data6 = FT_In_Buffer(8)
				Data7 = FT_In_Buffer(9)
				Data8 = FT_In_Buffer(10)
			ElseIf (PacketSizeReceived = &H44) Then
				' Display and page data start at index 3 here, against 4 in the FF-led form.
				GetDisplayPage(3)
			ElseIf (PacketSizeReceived = &H85) Then
				GetPageRegister(3)
			End If
			' The received text is built from the unchanged expected size, since this form has no
			' prefix byte.
			GetPacketReceived()
		End If
		' Only a reply that passes every check reaches this point, which the callers test before
		' using Data1–Data8.
		ReadStatus = "Finished"
	End Sub

End Class
