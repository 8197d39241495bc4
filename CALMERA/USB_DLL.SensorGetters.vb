' Reads sensor configuration values from a connected board and returns them as strings, or the
' string "Error" on failure. Each public getter first calls Get_Version_of_Board, which sets
' TypeofBoardValue, and checks that WriteStatus and ReadStatus are both "Finished". It then picks
' a register address for that board type and reads it with Read_EEPROM_Register, or with
' Read_Channel_Register and ChannelNumber for board types 9 and 18 where the getter supports them.
' The result is masked or combined from the shared fields Data2 and Data3. In virtual mode no
' device is touched, and each getter returns a fixed value or its Virtual* field.
Imports System.Runtime.InteropServices

Partial Class USB_DLL

    'Virtual variables

#Region "Get Property"

    ''' <summary>
    ''' Returns the upper four bits of the second data byte at EEPROM address &amp;H62, and only for
    ''' board types 11 and 14. In virtual mode the Integer 0 is converted to the string "0".
    ''' </summary>
    Public Function Get_Output_Type(ByVal DeviceHandle As IntPtr, Optional ByVal ChannelNumber As Byte = 0) As String
        If _VirtualMode Then
            Return 0
        Else
            ' The description is cleared on entry and is set here only for an unsupported board
            ' type. After a failed read it holds whatever the lower-level calls leave in it.
            _ErrorDescription = ""

            Get_Output_Type = ""
            ' This call must come first. It sets TypeofBoardValue for the Select below, and the
            ' status check on the next line reports whether it succeeded.
            Get_Version_of_Board(DeviceHandle)

            If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                Select Case TypeofBoardValue
                    Case 11, 14
                        MemoryLocation1 = &H62
                        Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                        If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                            ' The mask keeps bits 4 to 7, so the value is a multiple of 16 and
                            ' dividing by 16 is exact, giving 0 to 15. For example, Data3 = &HA5
                            ' gives &HA0 = 160, and 160 / 16 = 10. The value goes into the
                            ' function-name variable and is returned when control falls out of the
                            ' Select.
                            Get_Output_Type = (Data3 And 240) / 16
                        Else
                            Return "Error"
                        End If
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Return "Error"
                End Select
            Else
                Return "Error"
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns bits 2 and 3 of a configuration byte as a number from 0 to 3. Which byte is read,
    ''' and whether it is read per channel, depends on the board type.
    ''' </summary>
    Public Function Get_Sensitivity(ByVal DeviceHandle As IntPtr, Optional ByVal ChannelNumber As Byte = 0) As String
        If _VirtualMode Then
            Return 0
        Else
            _ErrorDescription = ""
            Get_Sensitivity = ""
            Get_Version_of_Board(DeviceHandle)

            If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                Select Case TypeofBoardValue

                    Case 0
                        MemoryLocation1 = &H78
                        Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                        If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                            ' Board type 0 keeps this field in the first data byte (Data2) at
                            ' &H78, while the other types use the second data byte at &H62. For
                            ' example, Data2 = &H0E masks to &H0C = 12, and 12 / 4 = 3.
                            Return (Data2 And &HC) / 4
                        Else
                            Return "Error"
                        End If

                    ' The same board-type lists recur in most getters below. Supporting a new
                    ' board type means extending each Select separately, or that getter returns
                    ' "Error" with "Invalid Type of Board".
                    Case 1 To 4, 6 To 8, 11 To 14, 16, 17, 19
                        MemoryLocation1 = &H62
                        Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                        If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                            Return (Data3 And &HC) / 4
                        Else
                            Return "Error"
                        End If

                    ' Board types 9 and 18 are read per channel, so only here does ChannelNumber
                    ' matter. The channel read fills Data3, which holds the same bit layout as the
                    ' EEPROM read above.
                    Case 9, 18
                        MemoryLocation1 = &H62
                        Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1)
                        If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                            Return (Data3 And &HC) / 4
                        Else
                            Return "Error"
                        End If
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Return "Error"

                End Select
            Else
                Return "Error"
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the low two bits of the same byte that Get_Sensitivity reads bits 2 and 3 from. The
    ''' two fields share one register per board type. For example, Data3 = &amp;H0E gives &amp;H0E
    ''' And &amp;H3 = 2.
    ''' </summary>
    Public Function Get_Bridge_Resistance(ByVal DeviceHandle As IntPtr, Optional ByVal ChannelNumber As Byte = 0) As String
        If _VirtualMode Then
            Return 0
        Else
            _ErrorDescription = ""
            Get_Bridge_Resistance = ""
            Get_Version_of_Board(DeviceHandle)

            If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                Select Case TypeofBoardValue

                    Case 0
                        MemoryLocation1 = &H78
                        Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                        If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                            Get_Bridge_Resistance = (Data2 And &H3)
                        Else
                            Return "Error"
                        End If
                        ' The explicit Return sends back the masked value assigned just above; the
                        ' "Error" path leaves earlier.
                        Return Get_Bridge_Resistance

                    Case 1 To 4, 6 To 8, 11 To 14, 16, 17, 19
                        MemoryLocation1 = &H62
                        Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                        If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                            Get_Bridge_Resistance = (Data3 And &H3)
                        Else
                            Return "Error"
                        End If
                        Return Get_Bridge_Resistance

                    Case 9, 18
                        MemoryLocation1 = &H62
                        Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1)
                        If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                            Get_Bridge_Resistance = (Data3 And &H3)
                        Else
                            Return "Error"
                        End If
                        Return Get_Bridge_Resistance

                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Return "Error"
                End Select
            Else
                Return "Error"
            End If
        End If
    End Function

    ''' <summary>
    ''' Supported only on board types 17 and 19. It reads bits 0 and 1 of Data3 at &amp;H62, the
    ''' same bits Get_Bridge_Resistance reads for those types, so both getters return the same
    ''' number on such a board.
    ''' </summary>
    Public Function Get_Baud_Rate(ByVal DeviceHandle As IntPtr, Optional ByVal ChannelNumber As Byte = 0) As String
        If _VirtualMode Then
            Return 0
        Else
            _ErrorDescription = ""
            Get_Baud_Rate = ""
            Get_Version_of_Board(DeviceHandle)

            If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                Select Case TypeofBoardValue

                    Case 17, 19
                        MemoryLocation1 = &H62
                        Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                        If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                            Get_Baud_Rate = (Data3 And &H3)
                        Else
                            Return "Error"
                        End If
                        Return Get_Baud_Rate

                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Return "Error"
                End Select
            Else
                Return "Error"
            End If
        End If
    End Function

    ''' <summary>
    ''' Supported only on board types 17 and 19. It reads bits 2 and 3 of Data3 at &amp;H62, the
    ''' same bits Get_Sensitivity reads for those types, giving a value from 0 to 3.
    ''' </summary>
    Public Function Get_RS232_Output_Format(ByVal DeviceHandle As IntPtr, Optional ByVal ChannelNumber As Byte = 0) As String
        If _VirtualMode Then
            Return 0
        Else
            _ErrorDescription = ""
            Get_RS232_Output_Format = ""
            Get_Version_of_Board(DeviceHandle)

            If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                Select Case TypeofBoardValue

                    Case 17, 19
                        MemoryLocation1 = &H62
                        Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                        If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                            Get_RS232_Output_Format = (Data3 And &HC) / 4
                        Else
                            Return "Error"
                        End If
                        Return Get_RS232_Output_Format

                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Return "Error"
                End Select
            Else
                Return "Error"
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads one ADC configuration byte and splits it into the shared fields PGA_Setting and
    ''' Sampling_Rate_Setting. It returns "Finished" or "Error", and the callers then take whichever
    ''' field they need.
    ''' </summary>
    Private Function Get_ADC_Configuration(ByVal MemoryLocation As Byte, Optional ByVal ChannelNumber As Byte = 0) As String

        If _VirtualMode Then
            ' Virtual mode fills both shared fields from the virtual values, so the public getters
            ' can read them as if the device had been read.
            PGA_Setting = VirtualPGASetting
            Sampling_Rate_Setting = VirtualSamplingRate
            Return "Finished"
        Else
            Get_ADC_Configuration = ""

            ' This Select relies on TypeofBoardValue having already been set by the caller's
            ' Get_Version_of_Board call; the helper does not refresh it. Reads go through
            ' _FT_Handle, not a handle passed in by the caller.
            Select Case TypeofBoardValue
                Case 9, 18
                    Read_Channel_Register(_FT_Handle, ChannelNumber, MemoryLocation)
                    If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                        ' Bits 4 to 6 give the PGA setting from 0 to 7, and the low nibble gives
                        ' the sampling rate from 0 to 15. For example, Data3 = &H5B gives &H50 =
                        ' 80, and 80 / 16 = 5 for PGA, and &HB = 11 for the rate.
                        PGA_Setting = (Data3 And &H70) / 16
                        Sampling_Rate_Setting = (Data3 And &HF)
                        Return "Finished"
                    Else
                        Return "Error"
                    End If

                Case Else
                    ' Every other board type, including type 0 when called from the sampling-rate
                    ' getter, reads the byte from EEPROM at the address the caller chose.
                    Read_EEPROM_Register(_FT_Handle, MemoryLocation)
                    If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                        PGA_Setting = (Data3 And &H70) / 16
                        Sampling_Rate_Setting = (Data3 And &HF)
                    Else
                        Return "Error"
                    End If

            End Select
            Return "Finished"
        End If
    End Function

    ''' <summary>
    ''' Returns the PGA bits of the ADC configuration byte at &amp;H64, through
    ''' Get_ADC_Configuration.
    ''' </summary>
    Public Function Get_ADC_PGA_Setting(ByVal DeviceHandle As IntPtr, Optional ByVal ChannelNumber As Byte = 0) As String

        If _VirtualMode Then
            Return VirtualPGASetting
        Else
            _ErrorDescription = ""

            Get_ADC_PGA_Setting = ""

            Get_Version_of_Board(DeviceHandle)

            If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                Select Case TypeofBoardValue
                    Case 0
                        ' Board type 0 returns 0 without any device read, so PGA_Setting keeps
                        ' whatever an earlier call left in it.
                        Return 0

                    ' Types 9 and 18 appear in this list too; Get_ADC_Configuration itself
                    ' switches them to the per-channel read.
                    Case 1 To 4, 6 To 9, 11 To 14, 16, 17, 18, 19
                        MemoryLocation1 = &H64

                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Return "Error"

                End Select
                ' The helper fills both shared fields, but only the PGA part is returned here.
                If Get_ADC_Configuration(MemoryLocation1, ChannelNumber) = "Finished" Then
                    Return PGA_Setting
                Else
                    Return "Error"
                End If
            Else
                Return "Error"
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the low four bits of the ADC configuration byte. Unlike the PGA getter, it also
    ''' reads a value for board type 0, from a different address.
    ''' </summary>
    Public Function Get_ADC_Sampling_Rate_Setting(ByVal DeviceHandle As IntPtr, Optional ByVal ChannelNumber As Byte = 0) As String
        If _VirtualMode Then
            Return VirtualSamplingRate
        Else
            _ErrorDescription = ""


            Get_ADC_Sampling_Rate_Setting = ""
            Get_Version_of_Board(DeviceHandle)

            If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                Select Case TypeofBoardValue
                    Case 0
                        ' For board type 0 the rate is read from Data3 at &H7A. That register's
                        ' Data2 also holds the low byte of the type 0 sensor identification
                        ' number.
                        MemoryLocation1 = &H7A

                    Case 1 To 4, 6 To 9, 11 To 14, 16, 17, 18, 19
                        MemoryLocation1 = &H64

                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Return "Error"

                End Select
                If Get_ADC_Configuration(MemoryLocation1, ChannelNumber) = "Finished" Then
                    Return Sampling_Rate_Setting
                Else
                    Return "Error"
                End If
            Else
                Return "Error"
            End If
        End If
    End Function

    ''' <summary>
    ''' Builds a 24-bit number from a high, middle and low byte. How the three bytes are spread over
    ''' registers and data bytes depends on the board type. HighByte, MiddleByte and LowByte are
    ''' shared fields that every call overwrites.
    ''' </summary>
    Public Function Get_Sensor_Identification_Number(ByVal DeviceHandle As IntPtr, Optional ByVal ChannelNumber As Byte = 0) As String

        If _VirtualMode Then
            Return _VirtualSerialNumber
        Else
            _ErrorDescription = ""

            Get_Sensor_Identification_Number = ""

            Get_Version_of_Board(DeviceHandle)

            If (WriteStatus = "Finished" And ReadStatus = "Finished") Then


                Select Case TypeofBoardValue
                    Case 0
                        ' On board type 0, &H7C holds the high byte in Data2 and the middle byte
                        ' in Data3, and &H7A holds the low byte in Data2.
                        MemoryLocation1 = &H7C
                        MemoryLocation2 = &H7A
                        Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                        If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                            HighByte = Data2
                            MiddleByte = Data3
                        Else
                            Return "Error"
                        End If

                        Read_EEPROM_Register(DeviceHandle, MemoryLocation2)
                        If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                            LowByte = Data2
                        Else
                            Return "Error"
                        End If

                    Case 1 To 4, 6 To 8, 11 To 14, 16, 17, 19

                        ' On EEPROM-based boards, &H68 holds the high byte in Data3, and &H66
                        ' holds the middle byte in Data2 and the low byte in Data3.
                        MemoryLocation1 = &H68
                        MemoryLocation2 = &H66

                        Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                        If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                            HighByte = Data3
                        Else
                            Return "Error"
                        End If

                        Read_EEPROM_Register(DeviceHandle, MemoryLocation2)
                        If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                            MiddleByte = Data2
                            LowByte = Data3
                        Else
                            Return "Error"
                        End If

                    Case 9, 18
                        MemoryLocation1 = &H68
                        MemoryLocation2 = &H66

                        ' Per-channel reads use only Data3, so the three bytes take three reads:
                        ' high from &H68, middle from &H67, and low from &H66.
                        Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1)
                        If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                            HighByte = Data3
                        Else
                            Return "Error"
                        End If

                        ' MemoryLocation2 + 1 addresses &H67, the byte that the EEPROM layout
                        ' returns as Data2 of &H66.
                        Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation2 + 1)
                        If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                            MiddleByte = Data3
                        Else
                            Return "Error"
                        End If

                        Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation2)
                        If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                            LowByte = Data3
                        Else
                            Return "Error"
                        End If

                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Return "Error"

                End Select
                ' For example, High = 1, Middle = 2 and Low = 3 give 65536 + 512 + 3 = 66051,
                ' returned as "66051". A failed read at any step returns "Error" before the bytes
                ' are combined.
                Return (HighByte * 65536 + MiddleByte * 256 + LowByte * 1) 'Highbyte << 16 + Middlebyte << 8 + LowByte
            Else
                Return "Error"
            End If
        End If

    End Function

    ''' <summary>
    ''' Returns one raw byte as its decimal string. Board type 0 reads Data3 at &amp;H7E, and the
    ''' other supported types read Data3 at &amp;H6A.
    ''' </summary>
    Public Function Get_Unit_Code(ByVal DeviceHandle As IntPtr, Optional ByVal ChannelNumber As Byte = 0) As String


        If _VirtualMode Then
            Return VirtualUnitCode
        Else
            _ErrorDescription = ""
            Get_Unit_Code = ""
            Get_Version_of_Board(DeviceHandle)

            If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                Select Case TypeofBoardValue
                    Case 0
                        ' Register &H7E on board type 0 also holds the direction in Data2, which
                        ' Get_Direction reads.
                        MemoryLocation1 = &H7E
                        Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                        If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                            Return Data3
                        Else
                            Return "Error"
                        End If
                    Case 1 To 4, 6 To 8, 11 To 14, 16, 17, 19
                        MemoryLocation1 = &H6A
                        Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                        If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                            Return Data3
                        Else
                            Return "Error"
                        End If
                    Case 9, 18
                        MemoryLocation1 = &H6A
                        Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1)
                        If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                            Return Data3
                        Else
                            Return "Error"
                        End If
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Return "Error"

                End Select
            Else
                Return "Error"
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns one raw byte as its decimal string. Board type 0 reads Data2 at &amp;H7E, and the
    ''' other supported types read Data3 at &amp;H6C.
    ''' </summary>
    Public Function Get_Direction(ByVal DeviceHandle As IntPtr, Optional ByVal ChannelNumber As Byte = 0) As String
        If _VirtualMode Then
            Return VirtualDirection
        Else
            _ErrorDescription = ""

            Get_Direction = ""


            Get_Version_of_Board(DeviceHandle)

            If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                Select Case TypeofBoardValue
                    Case 0
                        MemoryLocation1 = &H7E

                        Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                        If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                            Return Data2
                        Else
                            Return "Error"
                        End If

                    Case 1 To 4, 6 To 8, 11 To 14, 16, 17, 19
                        MemoryLocation1 = &H6C
                        Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                        If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                            Return Data3
                        Else
                            Return "Error"
                        End If

                    Case 9, 18
                        MemoryLocation1 = &H6C

                        Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1)
                        If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                            Return Data3
                        Else
                            Return "Error"
                        End If
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Return "Error"

                End Select
            Else
                Return "Error"
            End If
        End If
    End Function

    ''' <summary>
    ''' Builds a 24-bit value from registers &amp;H70 and &amp;H6E, using the same byte layout as
    ''' Get_Sensor_Identification_Number. Board type 0 gets a fixed "0".
    ''' </summary>
    Public Function Get_Shunt_Value(ByVal DeviceHandle As IntPtr, Optional ByVal ChannelNumber As Byte = 0) As String

        If _VirtualMode Then
            Return VirtualShuntValue
        Else
            _ErrorDescription = ""
            Get_Shunt_Value = ""

            Get_Version_of_Board(DeviceHandle)

            If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                Select Case TypeofBoardValue
                    Case 0
                        ' Board type 0 returns "0" without reading the device, so the shared byte
                        ' fields are left as they were.
                        Return "0"

                    Case 1 To 4, 6 To 8, 11 To 14, 16, 17, 19
                        MemoryLocation1 = &H70
                        MemoryLocation2 = &H6E

                        Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                        If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                            HighByte = Data3
                        Else
                            Return "Error"
                        End If

                        Read_EEPROM_Register(DeviceHandle, MemoryLocation2)
                        If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                            MiddleByte = Data2
                            LowByte = Data3
                        Else
                            Return "Error"
                        End If

                    Case 9, 18
                        MemoryLocation1 = &H70
                        MemoryLocation2 = &H6E

                        Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1)
                        If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                            HighByte = Data3
                        Else
                            Return "Error"
                        End If

                        ' As in the identification number, the middle byte of a per-channel board
                        ' comes from the odd address &H6F, and the low byte from &H6E.
                        Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation2 + 1)
                        If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                            MiddleByte = Data3
                        Else
                            Return "Error"
                        End If

                        Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation2)
                        If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                            LowByte = Data3
                        Else
                            Return "Error"
                        End If

                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Return "Error"

                End Select
                ' For example, High = 0, Middle = 1 and Low = 244 give 256 + 244 = 500.
                Return (HighByte * 65536 + MiddleByte * 256 + LowByte * 1)
            Else
                Return "Error"
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the raw byte at &amp;H72 as a string. Board type 0 returns "0" without a read.
    ''' </summary>
    Public Function Get_Decimal_Point(ByVal DeviceHandle As IntPtr, Optional ByVal ChannelNumber As Byte = 0) As String
        If _VirtualMode Then
            Return VirtualDecimalPoint
        Else
            _ErrorDescription = ""

            Get_Decimal_Point = ""

            Get_Version_of_Board(DeviceHandle)

            If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                Select Case TypeofBoardValue
                    Case 0
                        Return "0"

                    Case 1 To 4, 6 To 8, 11 To 14, 16, 17, 19
                        MemoryLocation1 = &H72
                        Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                        If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                            Return Data3
                        Else
                            Return "Error"
                        End If

                    Case 9, 18
                        MemoryLocation1 = &H72
                        Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1)
                        If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                            Return Data3
                        Else
                            Return "Error"
                        End If

                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Return "Error"

                End Select
            Else
                Return "Error"
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the raw byte at &amp;H74 as a string. Board type 0 returns "0" without a read, as
    ''' the shunt and decimal-point getters do.
    ''' </summary>
    Public Function Get_Calibration_Code(ByVal DeviceHandle As IntPtr, Optional ByVal ChannelNumber As Byte = 0) As String
        If _VirtualMode Then
            Return VirtualCalibrationCode
        Else
            _ErrorDescription = ""

            Get_Calibration_Code = ""

            Get_Version_of_Board(DeviceHandle)

            If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                Select Case TypeofBoardValue

                    Case 0
                        Return "0"

                    Case 1 To 4, 6 To 8, 11 To 14, 16, 17, 19
                        MemoryLocation1 = &H74
                        Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                        If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                            Return Data3
                        Else
                            Return "Error"
                        End If

                    Case 9, 18
                        MemoryLocation1 = &H74
                        Read_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1)
                        If (WriteStatus = "Finished" And ReadStatus = "Finished") Then
                            Return Data3
                        Else
                            Return "Error"
                        End If

                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Return "Error"

                End Select
            Else
                Return "Error"
            End If
        End If
    End Function
#End Region
End Class
