' Reads calibration dates, encoder and output settings, packed status bits and network addresses
' from a board's memory and returns them as strings. Every getter follows the same path: unless
' _VirtualMode short-circuits it, it clears _ErrorDescription, calls Get_Version_of_Board to
' refresh TypeofBoardValue, then chooses an EEPROM read or a per-channel register read by board
' type and takes its answer from Data2 and Data3. Each step counts as successful only when the
' shared WriteStatus and ReadStatus strings both equal "Finished", so the board query has to come
' first and each read is checked before its data is used. A failure yields the text "Error", and
' an unsupported board type also sets _ErrorDescription. The network getters keep the bytes they
' read in this file's private fields instead of returning them.
imports System.Runtime.InteropServices


Partial Public Class USB_DLL
    ''' <summary>
    ''' Six bytes of the destination MAC address, filled two at a time by
    ''' Get_Destination_MAC_Address from the EEPROM words at &amp;H80, &amp;H82 and &amp;H84; the
    ''' odd-numbered field of each pair takes Data3 and the even-numbered one takes Data2.
    ''' </summary>
    Private _DestinationMACAddress1 As Byte
    Private _DestinationMACAddress2 As Byte
    Private _DestinationMACAddress3 As Byte
    Private _DestinationMACAddress4 As Byte
    Private _DestinationMACAddress5 As Byte
    Private _DestinationMACAddress6 As Byte
    ''' <summary>
    ''' Four destination IP bytes, written by Get_Destination_IP_Address from the words at &amp;H86
    ''' and &amp;H88 in the same Data3-then-Data2 order.
    ''' </summary>
    Private _DestinationIPAddress1 As Byte
    Private _DestinationIPAddress2 As Byte
    Private _DestinationIPAddress3 As Byte
    Private _DestinationIPAddress4 As Byte
    ''' <summary>
    ''' Both destination port bytes come from the single word at &amp;H8A: field 1 holds Data3 and
    ''' field 2 holds Data2.
    ''' </summary>
    Private _DestinationPortNumber1 As Byte
    Private _DestinationPortNumber2 As Byte
    ''' <summary>
    ''' Source MAC bytes, filled by Get_Source_MAC_Address from &amp;H8C, &amp;H8E and &amp;H90 in
    ''' the same pairwise order as the destination MAC.
    ''' </summary>
    Private _SourceMACAddress1 As Byte
    Private _SourceMACAddress2 As Byte
    Private _SourceMACAddress3 As Byte
    Private _SourceMACAddress4 As Byte
    Private _SourceMACAddress5 As Byte
    Private _SourceMACAddress6 As Byte


    ''' <summary>
    ''' Returns the calibration day as text. Board types in the second Case read a board-wide EEPROM
    ''' word and ignore ChannelNumber. Types 9 and 18 read the same offset from the given channel's
    ''' registers, so ChannelNumber matters only there and defaults to channel 0. Type 0 answers "0"
    ''' without any read, and types 5, 10, 15 and anything above 19 fall to Case Else.
    ''' </summary>
    Public Function Get_Calibration_Day(DeviceHandle as IntPtr,optional ChannelNumber as Byte = 0) as String
        ' In virtual mode there is no device traffic and DeviceHandle is unused; the stored
        ' virtual value is returned as it is.
        If _VirtualMode = True Then
            Get_Calibration_Day = VirtualCalibrationDay
        Else
            ' Cleared first so a message left by an earlier call is not mistaken for this call's
            ' failure; in this method it is set again only for an unsupported board type.
            _ErrorDescription = ""
            Get_Calibration_Day = ""
            ' Refreshes TypeofBoardValue and the shared status strings; the Select below relies on
            ' this call having run for the current handle.
            Get_Version_of_Board(DeviceHandle)
            ' Both statuses must read "Finished"; any other value counts as a failed transfer and
            ' gives "Error".
            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Select Case TypeofBoardValue
                    Case 0
                        Get_Calibration_Day = "0"
                    Case 1 To 4, 6 To 8, 11 To 14, 16, 17, 19
                        ' Day, month and year sit at &H76, &H78 and &H7A, two apart, which matches
                        ' reads that return two bytes; only Data3 is used here.
                        MemoryLocation1 = &H76
                        Read_EEPROM_Register(DeviceHandle,MemoryLocation1)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            ' Data3 is assigned to the String result, so the day comes back as
                            ' text.
                            Get_Calibration_Day = Data3
                        Else
                            Get_Calibration_Day = "Error"
                        End If
                    Case 9, 18
                        MemoryLocation1 = &H76
                        ' Per-channel read at the same offset as the EEPROM path, but addressed
                        ' within ChannelNumber's registers.
                        Read_Channel_Register(DeviceHandle,ChannelNumber,MemoryLocation1)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            Get_Calibration_Day = Data3
                        Else
                            Get_Calibration_Day = "Error"
                        End If
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Get_Calibration_Day = "Error"
                End Select
            Else
                ' Reached when the board-version query itself did not finish; this method leaves
                ' _ErrorDescription as it was cleared above.
                Get_Calibration_Day = "Error"
            End If
        End If
    End Function
    ''' <summary>
    ''' Same flow as Get_Calibration_Day, reading offset &amp;H78 for the month; the supported board
    ''' types and their EEPROM/channel split are identical.
    ''' </summary>
    Public Function Get_Calibration_Month(DeviceHandle as IntPtr,optional ChannelNumber as Byte = 0) as String
        If _VirtualMode = True Then
            Get_Calibration_Month = VirtualCalibrationMonth
        Else
            _ErrorDescription = ""
            Get_Calibration_Month = ""
            Get_Version_of_Board(DeviceHandle)
            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Select Case TypeofBoardValue
                    Case 0
                        Get_Calibration_Month = "0"
                    Case 1 To 4, 6 To 8, 11 To 14, 16, 17, 19
                        MemoryLocation1 = &H78
                        Read_EEPROM_Register(DeviceHandle,MemoryLocation1)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            Get_Calibration_Month = Data3
                        Else
                            Get_Calibration_Month = "Error"
                        End If
                    Case 9, 18
                        MemoryLocation1 = &H78
                        Read_Channel_Register(DeviceHandle,ChannelNumber,MemoryLocation1)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            Get_Calibration_Month = Data3
                        Else
                            Get_Calibration_Month = "Error"
                        End If
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Get_Calibration_Month = "Error"
                End Select
            Else
                Get_Calibration_Month = "Error"
            End If
        End If
    End Function
    ''' <summary>
    ''' Same flow again for the year at offset &amp;H7A. Only Data3 is used, so the year is whatever
    ''' single byte the board stores there.
    ''' </summary>
    Public Function Get_Calibration_Year(DeviceHandle as IntPtr,optional ChannelNumber as Byte = 0) as String
        If _VirtualMode = True Then
            Get_Calibration_Year = VirtualCalibrationYear
        Else
            _ErrorDescription = ""
            Get_Calibration_Year = ""
            Get_Version_of_Board(DeviceHandle)
            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Select Case TypeofBoardValue
                    Case 0
                        Get_Calibration_Year = "0"
                    Case 1 To 4, 6 To 8, 11 To 14, 16, 17, 19
                        MemoryLocation1 = &H7A
                        Read_EEPROM_Register(DeviceHandle,MemoryLocation1)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            Get_Calibration_Year = Data3
                        Else
                            Get_Calibration_Year = "Error"
                        End If
                    Case 9, 18
                        MemoryLocation1 = &H7A
                        Read_Channel_Register(DeviceHandle,ChannelNumber,MemoryLocation1)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            Get_Calibration_Year = Data3
                        Else
                            Get_Calibration_Year = "Error"
                        End If
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Get_Calibration_Year = "Error"
                End Select
            Else
                Get_Calibration_Year = "Error"
            End If
        End If
    End Function
    ''' <summary>
    ''' Combines the two bytes of the EEPROM word at &amp;H7C into a 16-bit count, for board types
    ''' 8, 11 and 14 only; ChannelNumber is accepted but never used. The two supported Case branches
    ''' do the same thing.
    ''' </summary>
    Public Function Get_Pulses_Per_Rotation(DeviceHandle as IntPtr,optional ChannelNumber as Byte = 0) as String
        If _VirtualMode = True Then
            Get_Pulses_Per_Rotation = VirtualPulsesPerRotation
        Else
            _ErrorDescription = ""
            Get_Pulses_Per_Rotation = ""
            Get_Version_of_Board(DeviceHandle)
            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Select Case TypeofBoardValue
                    Case 8
                        MemoryLocation1 = &H7C
                        Read_EEPROM_Register(DeviceHandle,MemoryLocation1)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            ' Data2 is the high byte and Data3 the low byte of the word; both are
                            ' held in the shared HighByte and LowByte fields until the final sum.
                            HighByte = Data2
                            LowByte = Data3
                        Else
                            Get_Pulses_Per_Rotation = "Error"
                            ' This Exit Function, like the ones in the other failure branches,
                            ' keeps the combining line below from running on stale HighByte and
                            ' LowByte values.
                            Exit Function
                        End If
                    Case 11,14
                        MemoryLocation1 = &H7C
                        Read_EEPROM_Register(DeviceHandle,MemoryLocation1)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            HighByte = Data2
                            LowByte = Data3
                        Else
                            Get_Pulses_Per_Rotation = "Error"
                            Exit Function
                        End If
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Get_Pulses_Per_Rotation = "Error"
                        Exit Function
                End Select
            Else
                Get_Pulses_Per_Rotation = "Error"
                Exit Function
            End If
            ' Reached only after a successful read. Example: Data2 = 2 and Data3 = 88 give 2 * 256
            ' + 88 = 600, returned as "600".
            Get_Pulses_Per_Rotation = (HighByte * 256) + (LowByte * 1)
        End If
    End Function
    ''' <summary>
    ''' Returns the low byte (Data3) of the EEPROM word at &amp;H7E for board types 11 and 14.
    ''' Get_CrossTalk, Get_Number_of_Active_Channels, Get_Type_of_Calibration and
    ''' Get_Active_Page_Number decode the high byte of that same word bit by bit.
    ''' </summary>
    Public Function Get_Voltage_Output(DeviceHandle as IntPtr,optional ChannelNumber as Byte = 0) as String
        If _VirtualMode = True Then
            Get_Voltage_Output = VirtualVoltageOutput
        Else
            _ErrorDescription = ""
            Get_Voltage_Output = ""
            Get_Version_of_Board(DeviceHandle)
            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Select Case TypeofBoardValue
                    Case 11,14
                        MemoryLocation1 = &H7E
                        Read_EEPROM_Register(DeviceHandle,MemoryLocation1)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            Get_Voltage_Output = Data3
                        Else
                            Get_Voltage_Output = "Error"
                        End If
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Get_Voltage_Output = "Error"
                End Select
            Else
                Get_Voltage_Output = "Error"
            End If
        End If
    End Function
    ''' <summary>
    ''' Extracts bit 7 of a packed status byte as 0 or 1. Type 9 boards keep that byte per channel
    ''' at &amp;H7F (Data3); types 11 and 14 keep it as the high byte (Data2) of the EEPROM word at
    ''' &amp;H7E. In virtual mode the answer is "0".
    ''' </summary>
    Public Function Get_CrossTalk(DeviceHandle as IntPtr,optional ChannelNumber as Byte = 0) as String
        If _VirtualMode = True Then
            Get_CrossTalk = 0
        Else
            _ErrorDescription = ""
            Get_CrossTalk = ""
            Get_Version_of_Board(DeviceHandle)
            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Select Case TypeofBoardValue
                    Case 9
                        MemoryLocation1 = &H7E
                        ' MemoryLocation1 still holds &H7E, but the channel read targets &H7F;
                        ' CByte keeps the argument a Byte.
                        Read_Channel_Register(DeviceHandle,ChannelNumber,CByte(MemoryLocation1+1))
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            ' Masking leaves 0 or 128, and dividing by 128 turns that into 0 or 1.
                            ' Example: Data3 = &HC5 masks to &H80, giving 1.
                            Get_CrossTalk = ((Data3 And &H80) / 128)
                        Else
                            Get_CrossTalk = "Error"
                        End If
                    Case 11,14
                        MemoryLocation1 = &H7E
                        Read_EEPROM_Register(DeviceHandle,MemoryLocation1)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            ' Same bit 7, but taken from Data2, the high byte of the EEPROM word,
                            ' on these board types.
                            Get_CrossTalk = ((Data2 And &H80) / 128)
                        Else
                            Get_CrossTalk = "Error"
                        End If
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Get_CrossTalk = "Error"
                End Select
            Else
                Get_CrossTalk = "Error"
            End If
        End If
    End Function
    ''' <summary>
    ''' Decodes a channel count from the same packed byte as Get_CrossTalk, but the field width
    ''' differs: three bits (3 to 5) on type 9, giving 0 to 7, and two bits (4 to 5) on types 11 and
    ''' 14, giving 0 to 3.
    ''' </summary>
    Public Function Get_Number_of_Active_Channels(DeviceHandle as IntPtr,optional ChannelNumber as Byte = 0) as String
        If _VirtualMode = True Then
            Get_Number_of_Active_Channels = 0
        Else
            _ErrorDescription = ""
            Get_Number_of_Active_Channels = ""
            Get_Version_of_Board(DeviceHandle)
            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Select Case TypeofBoardValue
                    Case 9
                        MemoryLocation1 = &H7E
                        Read_Channel_Register(DeviceHandle,ChannelNumber,CByte(MemoryLocation1+1))
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            ' Example: Data3 = &H2A (binary 00101010) masks with &H38 to &H28 =
                            ' 40, and 40 / 8 = 5.
                            Get_Number_of_Active_Channels = ((Data3 And &H38) / 8)
                        Else
                            Get_Number_of_Active_Channels = "Error"
                        End If
                    Case 11,14
                        MemoryLocation1 = &H7E
                        Read_EEPROM_Register(DeviceHandle,MemoryLocation1)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            ' Example: Data2 = &H35 masks with &H30 to 48, and 48 / 16 = 3, the
                            ' largest count this layout can hold.
                            Get_Number_of_Active_Channels = ((Data2 And &H30) / 16)
                        Else
                            Get_Number_of_Active_Channels = "Error"
                        End If
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Get_Number_of_Active_Channels = "Error"
                End Select
            Else
                Get_Number_of_Active_Channels = "Error"
            End If
        End If
    End Function
    ''' <summary>
    ''' Reads bit 6 of the packed status byte and returns 0 or 1; the location and byte choice for
    ''' each board type match Get_CrossTalk.
    ''' </summary>
    Public Function Get_Type_of_Calibration(DeviceHandle as IntPtr,optional ChannelNumber as Byte = 0) as String
        If _VirtualMode = True Then
            Get_Type_of_Calibration = 0
        Else
            _ErrorDescription = ""
            Get_Type_of_Calibration = ""
            Get_Version_of_Board(DeviceHandle)
            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Select Case TypeofBoardValue
                    Case 9
                        MemoryLocation1 = &H7E
                        Read_Channel_Register(DeviceHandle,ChannelNumber,CByte(MemoryLocation1+1))
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            ' Example: Data3 = &H45 masks with &H40 to 64, and 64 / 64 = 1.
                            Get_Type_of_Calibration = ((Data3 And &H40) / 64)
                        Else
                            Get_Type_of_Calibration = "Error"
                        End If
                    Case 11,14
                        MemoryLocation1 = &H7E
                        Read_EEPROM_Register(DeviceHandle,MemoryLocation1)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            Get_Type_of_Calibration = ((Data2 And &H40) / 64)
                        Else
                            Get_Type_of_Calibration = "Error"
                        End If
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Get_Type_of_Calibration = "Error"
                End Select
            Else
                Get_Type_of_Calibration = "Error"
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the low three bits of the packed status byte, so the page is always 0 to 7; no
    ''' division is needed because the field starts at bit 0.
    ''' </summary>
    Public Function Get_Active_Page_Number(DeviceHandle as IntPtr,optional ChannelNumber as Byte = 0) as String
        If _VirtualMode = True Then
            Get_Active_Page_Number = 0
        Else
            _ErrorDescription = ""
            Get_Active_Page_Number = ""
            Get_Version_of_Board(DeviceHandle)
            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Select Case TypeofBoardValue
                    Case 9
                        MemoryLocation1 = &H7E
                        Read_Channel_Register(DeviceHandle,ChannelNumber,CByte(MemoryLocation1+1))
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            ' Example: Data3 = &H2D (binary 00101101) keeps only 101, giving 5.
                            Get_Active_Page_Number = Data3 And &H7
                        Else
                            Get_Active_Page_Number = "Error"
                        End If
                    Case 11,14
                        MemoryLocation1 = &H7E
                        Read_EEPROM_Register(DeviceHandle,MemoryLocation1)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            Get_Active_Page_Number = Data2 And &H7
                        Else
                            Get_Active_Page_Number = "Error"
                        End If
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Get_Active_Page_Number = "Error"
                End Select
            Else
                Get_Active_Page_Number = "Error"
            End If
        End If
    End Function
    ''' <summary>
    ''' Board type 18 only: returns the whole per-channel byte at &amp;H7F unmasked.
    ''' Get_TEDS_Error_Detection, Get_Active_Sound and Get_Enabled_Channels decode its fields
    ''' separately.
    ''' </summary>
    Public Function Get_Channel_Configuration(ByVal deviceHandle As IntPtr, Optional channelNumber As Byte = 0) As String
        If _VirtualMode = True Then
            Get_Channel_Configuration = 0
        Else
            _ErrorDescription = ""
            Get_Channel_Configuration = ""
            Get_Version_of_Board(deviceHandle)
            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Select Case TypeofBoardValue
                    Case 18
                        MemoryLocation1 = &H7F
                        Read_Channel_Register(deviceHandle, channelNumber, MemoryLocation1)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            Get_Channel_Configuration = Data3
                        Else
                            Get_Channel_Configuration = "Error"
                        End If
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Get_Channel_Configuration = "Error"
                End Select
            Else
                Get_Channel_Configuration = "Error"
            End If
        End If
    End Function
    ''' <summary>
    ''' Bit 7 of the type-18 channel byte at &amp;H7F, as 0 or 1. Each of these decoders repeats the
    ''' board query and register read, so reading every field costs one full set of transfers per
    ''' field.
    ''' </summary>
    Public Function Get_TEDS_Error_Detection(ByVal deviceHandle As IntPtr, Optional channelNumber As Byte = 0) As String
        If _VirtualMode = True Then
            Get_TEDS_Error_Detection = 0
        Else
            _ErrorDescription = ""
            Get_TEDS_Error_Detection = ""
            Get_Version_of_Board(deviceHandle)
            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Select Case TypeofBoardValue
                    Case 18
                        MemoryLocation1 = &H7F
                        Read_Channel_Register(deviceHandle, channelNumber, MemoryLocation1)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            Get_TEDS_Error_Detection = ((Data3 And &H80) / 128)
                        Else
                            Get_TEDS_Error_Detection = "Error"
                        End If
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Get_TEDS_Error_Detection = "Error"
                End Select
            Else
                Get_TEDS_Error_Detection = "Error"
            End If
        End If
    End Function
    ''' <summary>
    ''' Bit 6 of the same type-18 channel byte, as 0 or 1.
    ''' </summary>
    Public Function Get_Active_Sound(ByVal deviceHandle As IntPtr, Optional channelNumber As Byte = 0) As String
        If _VirtualMode = True Then
            Get_Active_Sound = 0
        Else
            _ErrorDescription = ""
            Get_Active_Sound = ""
            Get_Version_of_Board(deviceHandle)
            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Select Case TypeofBoardValue
                    Case 18
                        MemoryLocation1 = &H7F
                        Read_Channel_Register(deviceHandle, channelNumber, MemoryLocation1)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            Get_Active_Sound = ((Data3 And &H40) / 64)
                        Else
                            Get_Active_Sound = "Error"
                        End If
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Get_Active_Sound = "Error"
                End Select
            Else
                Get_Active_Sound = "Error"
            End If
        End If
    End Function
    ''' <summary>
    ''' Bits 2 to 5 of the type-18 channel byte, shifted down by dividing by 4, giving 0 to 15.
    ''' </summary>
    Public Function Get_Enabled_Channels(ByVal deviceHandle As IntPtr, Optional channelNumber As Byte = 0) As String
        If _VirtualMode = True Then
            Get_Enabled_Channels = 0
        Else
            _ErrorDescription = ""
            Get_Enabled_Channels = ""
            Get_Version_of_Board(deviceHandle)
            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Select Case TypeofBoardValue
                    Case 18
                        MemoryLocation1 = &H7F
                        Read_Channel_Register(deviceHandle, channelNumber, MemoryLocation1)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            ' Example: Data3 = &HDA (binary 11011010) masks with &H3C to &H18 =
                            ' 24, and 24 / 4 = 6.
                            Get_Enabled_Channels = ((Data3 And &H3C) / 4)
                        Else
                            Get_Enabled_Channels = "Error"
                        End If
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Get_Enabled_Channels = "Error"
                End Select
            Else
                Get_Enabled_Channels = "Error"
            End If
        End If
    End Function
    ''' <summary>
    ''' Board type 13 only: reads three consecutive EEPROM words into the six _DestinationMACAddress
    ''' fields and returns "0" on success, so the address is read from those fields, not from the
    ''' return value. ChannelNumber is ignored.
    ''' </summary>
    Public Function Get_Destination_MAC_Address(DeviceHandle as IntPtr,optional ChannelNumber as Byte = 0) as String
        If _VirtualMode = True Then
            ' Virtual mode returns "0" without touching the stored bytes, which keep whatever an
            ' earlier real read left in them.
            Get_Destination_MAC_Address = 0
        Else
            _ErrorDescription = ""
            Get_Destination_MAC_Address = ""
            Get_Version_of_Board(DeviceHandle)
            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Select Case TypeofBoardValue
                    Case 13
                        MemoryLocation1 = &H80                  '128
                        MemoryLocation2 = &H82                  '130
                        MemoryLocation3 = &H84                  '132
                        ' Reads run in address order, and each is checked before the next. A
                        ' failure partway through leaves the earlier pairs updated and the later
                        ' pairs holding their previous values.
                        Read_EEPROM_Register(DeviceHandle,MemoryLocation1)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            ' Each word's Data3 becomes the earlier address byte and Data2 the
                            ' later one, the opposite of the high/low order
                            ' Get_Pulses_Per_Rotation uses for the same two bytes.
                            _DestinationMACAddress1 = Data3
                            _DestinationMACAddress2 = Data2
                        Else
                            Get_Destination_MAC_Address = "Error"
                            Exit Function
                        End If
                        Read_EEPROM_Register(DeviceHandle,MemoryLocation2)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            _DestinationMACAddress3 = Data3
                            _DestinationMACAddress4 = Data2
                        Else
                            Get_Destination_MAC_Address = "Error"
                            Exit Function
                        End If
                        Read_EEPROM_Register(DeviceHandle,MemoryLocation3)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            _DestinationMACAddress5 = Data3
                            _DestinationMACAddress6 = Data2
                        Else
                            Get_Destination_MAC_Address = "Error"
                            Exit Function
                        End If
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Get_Destination_MAC_Address = "Error"
                        Exit Function
                End Select
            Else
                ' A failed board query exits before any field is written.
                Get_Destination_MAC_Address = "Error"
                Exit Function
            End If
            ' Reached only when all three reads finished.
            Get_Destination_MAC_Address = 0
        End If
    End Function
    ''' <summary>
    ''' Same pattern, with two words at &amp;H86 and &amp;H88 filling the four _DestinationIPAddress
    ''' fields; returns "0" on success and "Error" otherwise.
    ''' </summary>
    Public Function Get_Destination_IP_Address(DeviceHandle as IntPtr,optional ChannelNumber as Byte = 0) as String
        If _VirtualMode = True Then
            Get_Destination_IP_Address = 0
        Else
            _ErrorDescription = ""
            Get_Destination_IP_Address = ""
            Get_Version_of_Board(DeviceHandle)
            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Select Case TypeofBoardValue
                    Case 13
                        MemoryLocation1 = &H86                  '134
                        MemoryLocation2 = &H88                  '136
                        Read_EEPROM_Register(DeviceHandle,MemoryLocation1)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            _DestinationIPAddress1 = Data3
                            _DestinationIPAddress2 = Data2
                        Else
                            Get_Destination_IP_Address = "Error"
                            Exit Function
                        End If
                        ' If this second read fails, bytes 1 and 2 are already updated while bytes
                        ' 3 and 4 are not.
                        Read_EEPROM_Register(DeviceHandle,MemoryLocation2)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            _DestinationIPAddress3 = Data3
                            _DestinationIPAddress4 = Data2
                        Else
                            Get_Destination_IP_Address = "Error"
                            Exit Function
                        End If
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Get_Destination_IP_Address = "Error"
                        Exit Function
                End Select
            Else
                Get_Destination_IP_Address = "Error"
                Exit Function
            End If
            Get_Destination_IP_Address = 0
        End If
    End Function
    ''' <summary>
    ''' One word at &amp;H8A supplies both port bytes. They are stored separately and not combined
    ''' into a number here, and the function returns "0" on success.
    ''' </summary>
    Public Function Get_Destination_Port_Number(DeviceHandle as IntPtr,optional ChannelNumber as Byte = 0) as String
        If _VirtualMode = True Then
            Get_Destination_Port_Number = 0
        Else
            _ErrorDescription = ""
            Get_Destination_Port_Number = ""
            Get_Version_of_Board(DeviceHandle)
            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Select Case TypeofBoardValue
                    Case 13
                        MemoryLocation1 = &H8A                  '138
                        Read_EEPROM_Register(DeviceHandle,MemoryLocation1)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            _DestinationPortNumber1 = Data3
                            _DestinationPortNumber2 = Data2
                        Else
                            Get_Destination_Port_Number = "Error"
                            Exit Function
                        End If
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Get_Destination_Port_Number = "Error"
                        Exit Function
                End Select
            Else
                Get_Destination_Port_Number = "Error"
                Exit Function
            End If
            Get_Destination_Port_Number = 0
        End If
    End Function
    ''' <summary>
    ''' Source-side counterpart of Get_Destination_MAC_Address: reads the words at &amp;H8C,
    ''' &amp;H8E and &amp;H90 into the _SourceMACAddress fields with the same byte order, early exit
    ''' and "0" success value.
    ''' </summary>
    Public Function Get_Source_MAC_Address(DeviceHandle as IntPtr,optional ChannelNumber as Byte = 0) as String
        If _VirtualMode = True Then
            Get_Source_MAC_Address = 0
        Else
            _ErrorDescription = ""
            Get_Source_MAC_Address = ""
            Get_Version_of_Board(DeviceHandle)
            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Select Case TypeofBoardValue
                    Case 13
                        MemoryLocation1 = &H8C                  '140
                        MemoryLocation2 = &H8E                  '142
                        MemoryLocation3 = &H90                  '144
                        Read_EEPROM_Register(DeviceHandle,MemoryLocation1)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            _SourceMACAddress1 = Data3
                            _SourceMACAddress2 = Data2
                        Else
                            Get_Source_MAC_Address = "Error"
                            Exit Function
                        End If
                        Read_EEPROM_Register(DeviceHandle,MemoryLocation2)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            _SourceMACAddress3 = Data3
                            _SourceMACAddress4 = Data2
                        Else
                            Get_Source_MAC_Address = "Error"
                            Exit Function
                        End If
                        Read_EEPROM_Register(DeviceHandle,MemoryLocation3)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            _SourceMACAddress5 = Data3
                            _SourceMACAddress6 = Data2
                        Else
                            Get_Source_MAC_Address = "Error"
                            Exit Function
                        End If
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Get_Source_MAC_Address = "Error"
                        Exit Function
                End Select
            Else
                Get_Source_MAC_Address = "Error"
                Exit Function
            End If
            Get_Source_MAC_Address = 0
        End If
    End Function
End Class
