' Talks to a USB-connected measuring board through request and reply packets, covering page backup
' and restore, logging and rotation reads, device enumeration, and reads of calibration data. Each
' device method returns a canned value when _VirtualMode is set. Otherwise it clears
' _ErrorDescription, stages the outgoing packet and the expected reply header in shared fields,
' calls WritePacket then ReadPacket, and checks WriteStatus and ReadStatus. The calibration
' readers first call Get_Version_of_Board and branch on TypeofBoardValue. They read two bytes per
' Read_EEPROM_Register call, or one byte per Read_Channel_Register call on types 9 and 18. Results
' come back as strings, "Error" on failure, and some decoded values stay in shared fields.
Partial Public Class USB_DLL

    ''' <summary>
    ''' Angle decoded from reply bytes Data1 to Data3 by Get_Rotation_Values; a failed read leaves
    ''' the previous value in place.
    ''' </summary>
    Private _AngleValue As Integer
    ''' <summary>
    ''' Speed decoded from reply bytes Data4 to Data6 by Get_Rotation_Values; like _AngleValue it is
    ''' not reset on failure.
    ''' </summary>
    Private _RPMValue As Integer

    ''' <summary>
    ''' Reply bytes read after ReadPacket returns; Get_Data_Logging uses Data5 as the low byte of
    ''' the first logged value and Data6 to Data8 for the second, while Get_Rotation_Values reads
    ''' Data5 as part of the speed.
    ''' </summary>
    Private Data5 As Byte
    Private Data6 As Byte
    Private Data7 As Byte
    Private Data8 As Byte


    ''' <summary>
    ''' Sends command &amp;H46 with no data bytes and waits for a 68-byte (&amp;H44) reply; nothing
    ''' from the reply is decoded, so the result is "0" on a completed exchange and "Error"
    ''' otherwise.
    ''' </summary>
    Function Get_Display_Page(ByVal DeviceHandle As IntPtr) As String

        ' In virtual mode no device is touched and success is reported.
        If _VirtualMode = True Then
            Get_Display_Page = "0"
            Exit Function
        End If

        _ErrorDescription = ""
        Get_Display_Page = ""

        ' WritePacket and ReadPacket take no handle argument, so the device is selected through
        ' this shared field, which has to be set before them.
        _FT_Handle = DeviceHandle

        'Send Command Code
        NextPacketNumber()
        PacketNumber = PacketNumber

        ' PacketSize is 4 plus the number of data bytes staged: 4 here with none, 5 with Data1
        ' only, 6 with Data1 and Data2.
        PacketSize = 4
        Command = &H46
        EndOfPacket = &HAA

        ' The expected reply header is staged before the write; this reply reuses the request's
        ' packet number and command code.
        PacketNumberReceived = PacketNumber
        PacketSizeReceived = &H44
        CommandReceived = &H46

        ' A failed write returns before the read, so ReadStatus is never consulted on that path.
        WritePacket(False)
        If WriteStatus <> "Finished" Then
            Get_Display_Page = "Error"
            Exit Function
        End If

        ReadPacket(50)
        If ReadStatus <> "Finished" Then
            Get_Display_Page = "Error"
            Exit Function
        End If

        Get_Display_Page = "0"

    End Function

    ''' <summary>
    ''' Reads one internal register by number; Data1 to Data3 of the 7-byte reply are turned into
    ''' the returned value by Calculate_IHH_ADC_Value.
    ''' </summary>
    Function Get_Internal_Register(ByVal DeviceHandle As IntPtr, ByVal Register As Integer) As String

        If _VirtualMode = True Then
            Get_Internal_Register = "0"
            Exit Function
        End If

        _ErrorDescription = ""
        Get_Internal_Register = ""


        ' Register is sent as the single byte Data1, so only 0 to 255 are accepted; 256 or -1 is
        ' rejected before anything is sent.
        If (Register >= &H0 And Register <= &HFF) = False Then
            _ErrorDescription = "Invalid Register"
            Get_Internal_Register = "Error"
            Exit Function
        End If

        _FT_Handle = DeviceHandle

        'Send Command Code
        NextPacketNumber()
        PacketNumber = PacketNumber

        PacketSize = 5
        Command = &H47
        Data1 = Register
        EndOfPacket = &HAA

        PacketNumberReceived = PacketNumber
        PacketSizeReceived = 7
        CommandReceived = &H47

        WritePacket(False)
        If WriteStatus <> "Finished" Then
            Get_Internal_Register = "Error"
            Exit Function
        End If

        ReadPacket(50)
        If ReadStatus <> "Finished" Then
            Get_Internal_Register = "Error"
            Exit Function
        End If

        Get_Internal_Register = Calculate_IHH_ADC_Value(Data1, Data2, Data3)

    End Function

    ''' <summary>
    ''' Fetches one logging record by its 16-bit index and splits the 12-byte reply into a counter
    ''' and two 24-bit values held in shared fields; the string result is only a status.
    ''' </summary>
    Function Get_Data_Logging(ByVal DeviceHandle As IntPtr, ByVal Counter As Integer) As String

        If _VirtualMode = True Then
            Get_Data_Logging = "0"
            Exit Function
        End If

        _ErrorDescription = ""
        Get_Data_Logging = ""

        ' Resetting the shared results first means any failure below leaves all three at zero
        ' rather than holding an earlier record.
        _DataLogging_Counter = 0
        _DataLogging_Value1 = 0
        _DataLogging_Value2 = 0

        ' Counter is split most significant byte first, e.g. 1000 gives HighByte 3 and LowByte 232
        ' because 3 * 256 + 232 = 1000; values outside 0 to 65535 do not fit in two bytes and are
        ' rejected.
        If (Counter >= 0 And Counter <= 65535) = True Then
            HighByte = Counter \ 256
            LowByte = Counter Mod 256
        Else
            _ErrorDescription = "Invalid Counter"
            Get_Data_Logging = "Error"
            Exit Function
        End If

        _FT_Handle = DeviceHandle

        'Send Command Code
        NextPacketNumber()
        PacketNumber = PacketNumber

        PacketSize = 6
        Command = &H48
        Data1 = HighByte
        Data2 = LowByte
        EndOfPacket = &HAA

        PacketNumberReceived = PacketNumber
        PacketSizeReceived = 12
        CommandReceived = &H48

        WritePacket(False)
        If WriteStatus <> "Finished" Then
            Get_Data_Logging = "Error"
            Exit Function
        End If

        ReadPacket(50)
        If ReadStatus <> "Finished" Then
            Get_Data_Logging = "Error"
            Exit Function
        End If

        ' The reply carries the counter back in Data1 and Data2, rebuilt the same way it was split
        ' above.
        _DataLogging_Counter = Data1 * 256 + Data2

        ' Each logged value is three bytes, most significant first: Data3 = 1, Data4 = 2, Data5 =
        ' 3 gives 65536 + 512 + 3 = 66051.
        _DataLogging_Value1 = Data3 * 256 * 256 + Data4 * 256 + Data5

        _DataLogging_Value2 = Data6 * 256 * 256 + Data7 * 256 + Data8

        Get_Data_Logging = "0"

    End Function

    ''' <summary>
    ''' Copies one memory page to another on the device; the packet layout depends on board type, so
    ''' the board is queried first and a failed query aborts the backup.
    ''' </summary>
    Function Create_Back_Up(ByVal DeviceHandle As IntPtr, ByVal SourcePageNumber As Integer, ByVal DestinationPageNumber As Integer) As String

        If _VirtualMode = True Then
            Create_Back_Up = "0"
            Exit Function
        End If

        _ErrorDescription = ""
        Create_Back_Up = ""

        ' Both page numbers travel as single bytes, so each must lie in 0 to 255; both are checked
        ' even on boards where only the destination is sent.
        If (SourcePageNumber >= &H0 And SourcePageNumber <= &HFF) = False Then
            _ErrorDescription = "Invalid Page Number"
            Create_Back_Up = "Error"
            Exit Function
        End If

        If (DestinationPageNumber >= &H0 And DestinationPageNumber <= &HFF) = False Then
            _ErrorDescription = "Invalid Page Number"
            Create_Back_Up = "Error"
            Exit Function
        End If

        ' The Select below branches on TypeofBoardValue, so this query must finish first; its
        ' outcome is judged from the same WriteStatus and ReadStatus fields the packet calls use.
        Call Get_Version_of_Board(DeviceHandle)

        If WriteStatus <> "Finished" Or ReadStatus <> "Finished" Then
            Create_Back_Up = "Error"
            Exit Function
        End If

        _FT_Handle = DeviceHandle

        'Send Command Code
        NextPacketNumber()
        PacketNumber = PacketNumber

        Select Case TypeofBoardValue

            ' Types 9 and 18 take command &H59 with the source page in Data1 and the destination
            ' in Data2, hence PacketSize 6.
            Case 9, 18 'HPUSB

                PacketSize = 6
                Command = &H59
                Data1 = SourcePageNumber
                Data2 = DestinationPageNumber

            ' Other boards take command &H49 with only the destination page; SourcePageNumber is
            ' validated above but not sent.
            Case Else

                PacketSize = 5
                Command = &H49
                Data1 = DestinationPageNumber

        End Select

        EndOfPacket = &HAA

        ' For both layouts the reply is a 4-byte packet whose command code is 1, not an echo of
        ' the request command.
        PacketNumberReceived = PacketNumber
        PacketSizeReceived = 4
        CommandReceived = &H1

        WritePacket(False)
        If WriteStatus <> "Finished" Then
            Create_Back_Up = "Error"
            Exit Function
        End If

        ' Page copies are given a wait argument of 200, against 50 for the single-record reads.
        ReadPacket(200)
        If ReadStatus <> "Finished" Then
            Create_Back_Up = "Error"
            Exit Function
        End If

        Create_Back_Up = "0"


    End Function

    ''' <summary>
    ''' Counterpart of Create_Back_Up, with the same validation, board query and reply handling; its
    ''' parameters come destination first, the reverse of Create_Back_Up's order.
    ''' </summary>
    Public Function Restore_Back_Up(ByVal DeviceHandle As IntPtr, ByVal DestinationPageNumber As Integer, ByVal SourcePageNumber As Integer) As String

        If _VirtualMode = True Then
            Restore_Back_Up = "0"
            Exit Function
        End If

        _ErrorDescription = ""
        Restore_Back_Up = ""

        If (DestinationPageNumber >= &H0 And DestinationPageNumber <= &HFF) = False Then
            _ErrorDescription = "Invalid Page Number"
            Restore_Back_Up = "Error"
            Exit Function
        End If

        If (SourcePageNumber >= &H0 And SourcePageNumber <= &HFF) = False Then
            _ErrorDescription = "Invalid Page Number"
            Restore_Back_Up = "Error"
            Exit Function
        End If

        Call Get_Version_of_Board(DeviceHandle)

        If WriteStatus <> "Finished" Or ReadStatus <> "Finished" Then
            Restore_Back_Up = "Error"
            Exit Function
        End If

        _FT_Handle = DeviceHandle

        'Send Command Code
        NextPacketNumber()
        PacketNumber = PacketNumber

        Select Case TypeofBoardValue

            ' Types 9 and 18 take command &H5A with the destination in Data1 and the source in
            ' Data2, the opposite data order to the &H59 packet in Create_Back_Up.
            Case 9, 18 'HPUSB

                PacketSize = 6
                Command = &H5A
                Data1 = DestinationPageNumber
                Data2 = SourcePageNumber

            ' Other boards take command &H4A with only the source page; the destination is
            ' validated but not sent.
            Case Else

                PacketSize = 5
                Command = &H4A
                Data1 = SourcePageNumber

        End Select

        EndOfPacket = &HAA

        PacketNumberReceived = PacketNumber
        PacketSizeReceived = 4
        CommandReceived = &H1

        WritePacket(False)
        If WriteStatus <> "Finished" Then
            Restore_Back_Up = "Error"
            Exit Function
        End If

        ReadPacket(200)
        If ReadStatus <> "Finished" Then
            Restore_Back_Up = "Error"
            Exit Function
        End If

        Restore_Back_Up = "0"


    End Function

    ''' <summary>
    ''' Reads angle and speed from one 10-byte (&amp;HA) reply into _AngleValue and _RPMValue; the
    ''' string result only signals success.
    ''' </summary>
    Function Get_Rotation_Values(ByVal DeviceHandle As IntPtr) As String

        If _VirtualMode = True Then
            Get_Rotation_Values = "0"
            Exit Function
        End If

        _ErrorDescription = ""
        Get_Rotation_Values = ""

        _FT_Handle = DeviceHandle

        'Send Command Code

        NextPacketNumber()
        PacketNumber = PacketNumber

        PacketSize = 4
        Command = &H4B
        EndOfPacket = &HAA

        PacketNumberReceived = PacketNumber
        PacketSizeReceived = &HA
        CommandReceived = &H4B

        WritePacket(False)

        If WriteStatus <> "Finished" Then
            Get_Rotation_Values = "Error"
            Exit Function
        End If

        ReadPacket(20)

        If ReadStatus <> "Finished" Then
            Get_Rotation_Values = "Error"
            Exit Function
        End If

        ' Angle and speed are decoded by different helpers, Calculate_IHH_ADC_Value2 for Data1 to
        ' Data3 and Calculate_IHH_ADC_Value for Data4 to Data6.
        _AngleValue = Calculate_IHH_ADC_Value2(Data1, Data2, Data3)
        _RPMValue = Calculate_IHH_ADC_Value(Data4, Data5, Data6)

        Get_Rotation_Values = "0"

    End Function

    ''' <summary>
    ''' Counts attached devices through FTListDeviceCount; virtual mode reports exactly one.
    ''' </summary>
    Public Function Get_Device_Count() As String

        If _VirtualMode = True Then
            Get_Device_Count = "1"
            Exit Function
        End If

        _ErrorDescription = ""
        Get_Device_Count = ""

        FTListDeviceCount()

        ' A non-OK driver status is copied to _DeviceStatus and translated into _ErrorDescription,
        ' and the caller gets "Error" instead of a count.
        If _FT_Status <> FTD2XX_STATUS.FT_OK Then

            _DeviceStatus = _FT_Status
            _ErrorDescription = GetErrorDescription(_DeviceStatus)

            Get_Device_Count = "Error"

            Exit Function

        End If

        ' The numeric count is converted implicitly to the String result.
        Get_Device_Count = _FT_Device_Count

    End Function

    ''' <summary>
    ''' Returns the serial number of the device at Index, or _VirtualSerialNumber in virtual mode,
    ''' with the same driver-status error handling as Get_Device_Count.
    ''' </summary>
    Public Function Get_Device_Serial_Number(ByVal Index As String) As String

        If _VirtualMode = True Then
            Get_Device_Serial_Number = _VirtualSerialNumber
            Exit Function
        End If

        _ErrorDescription = ""
        Get_Device_Serial_Number = ""

        ' Index arrives as text and is converted with CInt, so a non-numeric string raises an
        ' exception here instead of producing "Error".
        FTListDeviceSerialNumber(CInt(Index))

        If _FT_Status <> FTD2XX_STATUS.FT_OK Then

            _DeviceStatus = _FT_Status
            _ErrorDescription = GetErrorDescription(_DeviceStatus)

            Get_Device_Serial_Number = "Error"

            Exit Function

        End If

        Get_Device_Serial_Number = _FT_Serial_Number.ToString()

    End Function

    ''' <summary>
    ''' Reads one four-byte calibration point as sign, high, middle and low bytes and passes them to
    ''' Calculate_ADC_Value; addressing and the valid point range depend on board type, and on types
    ''' 9 and 18 also on channel and calibration type.
    ''' </summary>
    Function Get_Loading_Point(ByVal DeviceHandle As IntPtr, ByVal Point As Integer, Optional ByVal ChannelNumber As Byte = 0, Optional ByVal TypeOfCalibration As Integer = 0) As String

        If _VirtualMode = True Then
            Get_Loading_Point = "0"
            Exit Function
        End If

        _ErrorDescription = ""
        Get_Loading_Point = ""

        ' TypeOfCalibration must be 0 or 1 for every board, although only types 9 and 18 on
        ' channels above 2 use it to pick addresses.
        If (TypeOfCalibration >= &H0 And TypeOfCalibration <= &H1) = False Then
            _ErrorDescription = "Invalid Type Of Calibration"
            Get_Loading_Point = "Error"
            Exit Function
        End If

        Get_Version_of_Board(DeviceHandle)

        If WriteStatus <> "Finished" Or ReadStatus <> "Finished" Then
            Get_Loading_Point = "Error"
            Exit Function
        End If

        Select Case TypeofBoardValue

            ' Type 0 holds 20 points (0 to 19), 4 bytes apart; each Read_EEPROM_Register call
            ' yields two bytes, taken from Data2 and Data3.
            Case 0 'Old IHH

                If Point < 0 Or Point > 19 Then
                    _ErrorDescription = "Invalid Point"
                    Get_Loading_Point = "Error"
                    Exit Function
                End If

                ' Point 5 gives MemoryLocation1 = 22 for the sign and high bytes and
                ' MemoryLocation2 = 20 for the middle and low bytes.
                MemoryLocation1 = 2 + Point * 4
                MemoryLocation2 = 0 + Point * 4

                Read_EEPROM_Register(DeviceHandle, MemoryLocation1)

                If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                    SignByte = Data2
                    HighByte = Data3
                Else
                    Get_Loading_Point = "Error"
                    Exit Function
                End If

                Read_EEPROM_Register(DeviceHandle, MemoryLocation2)

                If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                    MiddleByte = Data2
                    LowByte = Data3
                Else
                    Get_Loading_Point = "Error"
                    Exit Function
                End If

            ' These types use the same layout as type 0 but allow only 16 points (0 to 15).
            Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16, 17, 19  'IHH, IHHDT, IS, FSH &  DynaTorque (except RWT)

                If Point < 0 Or Point > 15 Then
                    _ErrorDescription = "Invalid Point"
                    Get_Loading_Point = "Error"
                    Exit Function
                End If

                MemoryLocation1 = 2 + Point * 4
                MemoryLocation2 = 0 + Point * 4

                Read_EEPROM_Register(DeviceHandle, MemoryLocation1)

                If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                    SignByte = Data2
                    HighByte = Data3
                Else
                    Get_Loading_Point = "Error"
                    Exit Function
                End If

                Read_EEPROM_Register(DeviceHandle, MemoryLocation2)

                If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                    MiddleByte = Data2
                    LowByte = Data3
                Else
                    Get_Loading_Point = "Error"
                    Exit Function
                End If

            ' On types 9 and 18 each Read_Channel_Register call yields one byte in Data3, so a
            ' point needs four reads.
            Case 9, 18 'HPUSB or HPUSB Hub

                If Point < 0 Or Point > 15 Then
                    _ErrorDescription = "Invalid Point"
                    Get_Loading_Point = "Error"
                    Exit Function
                End If

                ' Channels 0 to 2 always use the base table at 0; higher channels use it for
                ' TypeOfCalibration 0 and a second table from 64 for TypeOfCalibration 1, where
                ' point 5 gives 86 and 84.
                If ChannelNumber <= 2 Then
                    MemoryLocation1 = 2 + Point * 4
                    MemoryLocation2 = 0 + Point * 4
                ElseIf ChannelNumber > 2 Then
                    If TypeOfCalibration = 0 Then
                        MemoryLocation1 = 2 + Point * 4
                        MemoryLocation2 = 0 + Point * 4
                    ElseIf TypeOfCalibration = 1 Then
                        MemoryLocation1 = 66 + Point * 4
                        MemoryLocation2 = 64 + Point * 4
                    End If
                End If

                ' Within each address pair the higher address holds the more significant byte:
                ' point 2 in the base table reads 11, 10, 9 and 8 as sign, high, middle and low.
                Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1 + 1)

                If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                    SignByte = Data3
                Else
                    Get_Loading_Point = "Error"
                    Exit Function
                End If

                Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1)

                If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                    HighByte = Data3
                Else
                    Get_Loading_Point = "Error"
                    Exit Function
                End If

                Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation2 + 1)

                If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                    MiddleByte = Data3
                Else
                    Get_Loading_Point = "Error"
                    Exit Function
                End If

                Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation2)

                If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                    LowByte = Data3
                Else
                    Get_Loading_Point = "Error"
                    Exit Function
                End If

            ' Any board type not listed, such as 5, 10 or 15, is rejected with a description.
            Case Else

                _ErrorDescription = "Invalid Type of Board"
                Get_Loading_Point = "Error"
                Exit Function

        End Select

        ' The four byte fields are shared and were filled by whichever branch ran; how they
        ' combine is left to Calculate_ADC_Value.
        Get_Loading_Point = Calculate_ADC_Value(SignByte, HighByte, MiddleByte, LowByte)

    End Function

    ''' <summary>
    ''' Reads a 16-bit offset load from calibration memory, or returns VirtualOffsetLoad in virtual
    ''' mode.
    ''' </summary>
    Function Get_Offset_Load(ByVal DeviceHandle As IntPtr, Optional ByVal ChannelNumber As Byte = 0) As String

        If _VirtualMode = True Then
            Get_Offset_Load = VirtualOffsetLoad
            Exit Function
        End If

        _ErrorDescription = ""
        Get_Offset_Load = ""

        Get_Version_of_Board(DeviceHandle)

        If WriteStatus = "Finished" And ReadStatus = "Finished" Then

            Select Case TypeofBoardValue

                Case 0 'Old IHH

                    ' &H50 (80) is the same address Get_Load_of_Loading_Point reads for point 0 on
                    ' type 0 boards.
                    MemoryLocation1 = &H50
                    Read_EEPROM_Register(DeviceHandle, MemoryLocation1)

                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        HighByte = Data2
                        LowByte = Data3
                    Else
                        Get_Offset_Load = "Error"
                        Exit Function
                    End If

                Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16, 17, 19  'IHH, IHHDT, IS, FSH & DynaTorque

                    ' &H40 (64) is likewise the address of point 0's load on these boards.
                    MemoryLocation1 = &H40
                    Read_EEPROM_Register(DeviceHandle, MemoryLocation1)

                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        HighByte = Data2 '&H40
                        LowByte = Data3 '&H41
                    Else
                        Get_Offset_Load = "Error"
                        Exit Function
                    End If

                Case 9, 18 'HPUSB or HPUSB Hub

                    MemoryLocation1 = &H40

                    ' Types 9 and 18 take the high byte from the next address up and the low byte
                    ' from &H40 itself, one byte per call.
                    Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1 + 1)

                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        HighByte = Data3
                    Else
                        Get_Offset_Load = "Error"
                        Exit Function
                    End If

                    Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1)

                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        LowByte = Data3
                    Else
                        Get_Offset_Load = "Error"
                        Exit Function
                    End If

                Case Else

                    _ErrorDescription = "Invalid Type of Board"
                    Get_Offset_Load = "Error"
                    Exit Function

            End Select

        Else

            ' A failed board query gives "Error" without setting _ErrorDescription here.
            Get_Offset_Load = "Error"
            Exit Function

        End If

        ' The two bytes combine most significant first, e.g. HighByte 2 and LowByte 16 give 528,
        ' so the result ranges from 0 to 65535.
        Get_Offset_Load = HighByte * 256 + LowByte * 1

    End Function

    ''' <summary>
    ''' Reads the 16-bit load paired with one calibration point; loads are 2 bytes apart in a table
    ''' starting at 80 on type 0 and 64 elsewhere, right after the base point table (20 × 4 = 80, 16
    ''' × 4 = 64).
    ''' </summary>
    Function Get_Load_of_Loading_Point(ByVal DeviceHandle As IntPtr, ByVal Point As Integer, Optional ByVal ChannelNumber As Byte = 0) As String

        If _VirtualMode = True Then
            Get_Load_of_Loading_Point = "0"
            Exit Function
        End If

        _ErrorDescription = ""
        Get_Load_of_Loading_Point = ""

        Call Get_Version_of_Board(DeviceHandle)

        If WriteStatus = "Finished" And ReadStatus = "Finished" Then

            Select Case TypeofBoardValue

                Case 0 'Old IHH

                    If Point < 0 Or Point > 19 Then
                        _ErrorDescription = "Invalid Point"
                        Get_Load_of_Loading_Point = "Error"
                        Exit Function
                    End If

                    ' Point 3 gives 80 + 6 = 86; point 19, the last, gives 118.
                    MemoryLocation1 = 80 + Point * 2
                    Read_EEPROM_Register(DeviceHandle, MemoryLocation1)

                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        HighByte = Data2
                        LowByte = Data3
                    Else
                        Get_Load_of_Loading_Point = "Error"
                        Exit Function
                    End If

                Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16, 17, 19  'IHH, IHHDT, IS, FSH & DynaTorque (except RWT)

                    If Point < 0 Or Point > 15 Then
                        _ErrorDescription = "Invalid Point"
                        Get_Load_of_Loading_Point = "Error"
                        Exit Function
                    End If

                    ' Point 3 gives 64 + 6 = 70; point 15, the last, gives 94.
                    MemoryLocation1 = 64 + Point * 2
                    Read_EEPROM_Register(DeviceHandle, MemoryLocation1)

                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        HighByte = Data2 '&H40
                        LowByte = Data3 '&H41
                    Else
                        Get_Load_of_Loading_Point = "Error"
                        Exit Function
                    End If

                Case 9, 18 'HPUSB or HPUSB Hub

                    If Point < 0 Or Point > 15 Then
                        _ErrorDescription = "Invalid Point"
                        Get_Load_of_Loading_Point = "Error"
                        Exit Function
                    End If

                    MemoryLocation1 = 64 + Point * 2

                    ' As in Get_Loading_Point, the higher address of the pair holds the more
                    ' significant byte.
                    Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1 + 1) 'MSB

                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        HighByte = Data3
                    Else
                        Get_Load_of_Loading_Point = "Error"
                        Exit Function
                    End If

                    Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1)

                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        LowByte = Data3
                    Else
                        Get_Load_of_Loading_Point = "Error"
                        Exit Function
                    End If

                Case Else

                    _ErrorDescription = "Invalid Type of Board"
                    Get_Load_of_Loading_Point = "Error"
                    Exit Function

            End Select

        Else

            Get_Load_of_Loading_Point = "Error"
            Exit Function

        End If

        ' Same most-significant-first combination as Get_Offset_Load, range 0 to 65535.
        Get_Load_of_Loading_Point = HighByte * 256 + LowByte * 1

    End Function

    ''' <summary>
    ''' Reads the 16-bit full-scale load, or returns VirtualFullscaleLoad in virtual mode.
    ''' </summary>
    Function Get_Fullscale_Load(ByVal DeviceHandle As IntPtr, Optional ByVal ChannelNumber As Byte = 0) As String

        If _VirtualMode = True Then
            Get_Fullscale_Load = VirtualFullscaleLoad
            Exit Function
        End If

        _ErrorDescription = ""
        Get_Fullscale_Load = ""

        Get_Version_of_Board(DeviceHandle)

        If WriteStatus = "Finished" And ReadStatus = "Finished" Then

            Select Case TypeofBoardValue

                Case 0 'Old IHH

                    ' &H76 (118) equals 80 + 19 × 2, the address of the last point's load on type
                    ' 0 boards.
                    MemoryLocation1 = &H76

                    Read_EEPROM_Register(DeviceHandle, MemoryLocation1)

                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        HighByte = Data2
                        LowByte = Data3
                    Else
                        Get_Fullscale_Load = "Error"
                        Exit Function
                    End If

                Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16, 17, 19  'IHH, IHHDT, IS, FSH & DynaTorque

                    ' &H5E (94) equals 64 + 15 × 2, the address of point 15's load on these
                    ' boards.
                    MemoryLocation1 = &H5E

                    Read_EEPROM_Register(DeviceHandle, MemoryLocation1)

                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        HighByte = Data2 '&H40
                        LowByte = Data3 '&H41
                    Else
                        Get_Fullscale_Load = "Error"
                        Exit Function
                    End If

                Case 9, 18 'HPUSB or HPUSB hub

                    MemoryLocation1 = &H5E

                    Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1 + 1)

                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        HighByte = Data3
                    Else
                        Get_Fullscale_Load = "Error"
                        Exit Function
                    End If

                    Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1)

                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        LowByte = Data3
                    Else
                        Get_Fullscale_Load = "Error"
                        Exit Function
                    End If

                Case Else

                    _ErrorDescription = "Invalid Type of Board"
                    Get_Fullscale_Load = "Error"
                    Exit Function

            End Select

        Else

            Get_Fullscale_Load = "Error"
            Exit Function

        End If

        ' Combined as in Get_Offset_Load, so the result lies in 0 to 65535.
        Get_Fullscale_Load = HighByte * 256 + LowByte * 1

    End Function

    ''' <summary>
    ''' Reads the number of loading points as one byte, so the result lies in 0 to 255; virtual mode
    ''' returns VirtualNumberOfLoadingPoints.
    ''' </summary>
    Function Get_Number_of_Loading_Points(ByVal DeviceHandle As IntPtr, Optional ByVal ChannelNumber As Byte = 0) As String

        If _VirtualMode = True Then
            Get_Number_of_Loading_Points = VirtualNumberOfLoadingPoints
            Exit Function
        End If

        _ErrorDescription = ""
        Get_Number_of_Loading_Points = ""

        Get_Version_of_Board(DeviceHandle)

        If WriteStatus = "Finished" And ReadStatus = "Finished" Then

            Select Case TypeofBoardValue

                Case 0 'Old IHH

                    ' &H78 (120) directly follows the type 0 load table, whose last pair starts at
                    ' 118.
                    MemoryLocation1 = &H78

                    Read_EEPROM_Register(DeviceHandle, MemoryLocation1)

                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        ' Only Data3 is kept; the other byte returned for this address is not
                        ' used.
                        LowByte = Data3
                    Else
                        Get_Number_of_Loading_Points = "Error"
                        Exit Function
                    End If

                Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16, 17, 19  'IHH, IHHDT, IS

                    ' &H60 (96) directly follows the 16-point load table, whose last pair starts
                    ' at 94.
                    MemoryLocation1 = &H60

                    Read_EEPROM_Register(DeviceHandle, MemoryLocation1)

                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        LowByte = Data3
                    Else
                        Get_Number_of_Loading_Points = "Error"
                        Exit Function
                    End If

                Case 9, 18 'HPUSB or HPUSB Hub

                    MemoryLocation1 = &H60

                    ' On types 9 and 18 the count is the single byte at &H60 of the chosen
                    ' channel.
                    Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1)

                    If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                        LowByte = Data3
                    Else
                        Get_Number_of_Loading_Points = "Error"
                        Exit Function
                    End If

                Case Else

                    _ErrorDescription = "Invalid Type of Board"
                    Get_Number_of_Loading_Points = "Error"
                    Exit Function

            End Select

        Else

            Get_Number_of_Loading_Points = "Error"
            Exit Function

        End If

        Get_Number_of_Loading_Points = LowByte * 1

    End Function

End Class
