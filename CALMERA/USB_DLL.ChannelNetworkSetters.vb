' Writes configuration settings to converter and network boards through a device handle, returning
' "0" on success and "Error" on failure. Each setter first range-checks its argument, then calls
' Get_Version_of_Board, whose WriteStatus and ReadStatus must both be "Finished" and whose
' TypeofBoardValue selects the board-specific branch. Several settings share one packed byte, so a
' setter reads the other fields back with the matching getters, packs them around its new value
' and writes the whole byte. WriteStatus and ReadStatus are checked again after the write. In
' virtual mode every setter returns "0" at once without touching the device.
Partial Public Class USB_DLL

#Region "Declarations"

    ''' <summary>
    ''' Working copies of the fields that share a register with the value being set. Each holds a
    ''' getter's string result, which is compared with "Error" and then used in arithmetic through
    ''' implicit conversion. Several setters take a parameter with the same name, and because Visual
    ''' Basic names ignore case, that parameter hides the field inside the method.
    ''' </summary>
    Private CrossTalk As String
    Private NumberOfActiveChannels As String
    Private ActivePageNumber As String
    Private ChannelConfiguration As String
    Private TEDSErrorDetection As String
    Private ActiveSound As String
    Private EnabledChannels As String

#End Region

#Region "Methods"

#Region "Set Functions"

    ''' <summary>
    ''' Sets the CrossTalk flag (0 or 1), which is bit 7 of the packed byte on boards 9, 11 and 14.
    ''' </summary>
    Public Function Set_CrossTalk(DeviceHandle As IntPtr, CrossTalk As Integer, Optional ChannelNumber As Byte = &H0) As String
        If _VirtualMode Then Return "0"
        ' The error description is cleared only after the virtual-mode return, so in virtual mode
        ' the previous description stays.
        _ErrorDescription = ""
        Set_CrossTalk = ""
        ' The range check runs before any device traffic, so a bad argument costs no read or
        ' write.
        If Not (CrossTalk >= 0 And CrossTalk <= 1) Then
            _ErrorDescription = "Invalid CrossTalk"
            Return "Error"
        End If

        ' Must run first: the status it leaves decides whether the device answered, and
        ' TypeofBoardValue picks the branch below.
        Call Get_Version_of_Board(DeviceHandle)

        If WriteStatus = "Finished" And ReadStatus = "Finished" Then

            Select Case TypeofBoardValue

                Case 9
                    'Ethernet to RS422 Converter (Model No.:CPT0310)

                    NumberOfActiveChannels = Get_Number_of_Active_Channels(DeviceHandle, ChannelNumber)
                    ' Any read-back failure returns at once, before anything is written, so the
                    ' register is never written with a partial set of fields.
                    If NumberOfActiveChannels = "Error" Then
                        Return "Error"
                    End If
                    TypeOfCalibration = Get_Type_of_Calibration(DeviceHandle, ChannelNumber)
                    If TypeOfCalibration = "Error" Then
                        Return "Error"
                    End If
                    ActivePageNumber = Get_Active_Page_Number(DeviceHandle, ChannelNumber)
                    If ActivePageNumber = "Error" Then
                        Return "Error"
                    End If

                    ' Board 9 layout: bit 7 CrossTalk, bit 6 calibration type, bits 3–4
                    ' active-channel count, bits 0–2 page. For example, CrossTalk 1, calibration
                    ' 0, count 2 and page 5 give 128+0+16+5 = 149. 2 ^ n is a Double, so the sum
                    ' is a Double before CByte, and the largest in-range sum is 223.
                    HighByte = CByte((CrossTalk * 2 ^ 7) + (TypeOfCalibration * 2 ^ 6) + (NumberOfActiveChannels * 2 ^ 3) + ActivePageNumber)
                    ' Only this one byte is written, to register &H7F of the selected channel.
                    Call Write_Channel_Register(DeviceHandle, ChannelNumber, &H7F, HighByte)

                ' Boards 11 and 14 read every field at channel 0 and store the packed byte in
                ' EEPROM register &H7E with VoltageOutput as the low byte. The voltage value is
                ' read back too, because the word write would otherwise overwrite it.
                Case 11, 14
                    'Phase II Twisted Pair to F522 / F522W Converter (Model No.:CPT0409/CPT0212)

                    NumberOfActiveChannels = Get_Number_of_Active_Channels(DeviceHandle, 0)
                    If NumberOfActiveChannels = "Error" Then
                        Return "Error"
                    End If
                    TypeOfCalibration = Get_Type_of_Calibration(DeviceHandle, 0)
                    If TypeOfCalibration = "Error" Then
                        Return "Error"
                    End If
                    ActivePageNumber = Get_Active_Page_Number(DeviceHandle, 0)
                    If ActivePageNumber = "Error" Then
                        Return "Error"
                    End If
                    VoltageOutput = Get_Voltage_Output(DeviceHandle, 0)
                    If VoltageOutput = "Error" Then
                        Return "Error"
                    End If

                    ' Here the channel count sits at bits 4–5 instead of 3–4. The same inputs as
                    ' above give 128+0+32+5 = 165, and the largest in-range sum is 247.
                    HighByte = CByte((CrossTalk * 2 ^ 7) + (TypeOfCalibration * 2 ^ 6) + (NumberOfActiveChannels * 2 ^ 4) + ActivePageNumber)
                    LowByte = CByte(VoltageOutput)
                    Call Write_EEPROM_Register(DeviceHandle, &H7E, HighByte, LowByte)

                Case Else
                    _ErrorDescription = "Invalid Type of Board"
                    Return "Error"

            End Select

            ' The status left by the register write decides the result; a failure here returns
            ' "Error" without setting a description.
            If WriteStatus <> "Finished" Then
                Return "Error"
            ElseIf ReadStatus <> "Finished" Then
                Return "Error"
            Else

                Return "0"

            End If
        Else
            ' The version read failed; the device was never written.
            Return "Error"
        End If

    End Function

    ''' <summary>
    ''' Sets the two-bit active-channel count in the same packed byte, reading CrossTalk back
    ''' instead of taking it as an argument.
    ''' </summary>
    Public Function Set_Number_of_Active_Channels(DeviceHandle As IntPtr, NumberOfActiveChannels As Integer, Optional ChannelNumber As Byte = &H0) As String
        If _VirtualMode Then Return "0"
        _ErrorDescription = ""
        Set_Number_of_Active_Channels = ""
        ' 0–3 fills two bits: bits 3–4 on board 9 and bits 4–5 on boards 11 and 14.
        If Not (NumberOfActiveChannels >= 0 And NumberOfActiveChannels <= 3) Then
            _ErrorDescription = "Invalid Number Of Active Channels"
            Return "Error"
        End If

        Call Get_Version_of_Board(DeviceHandle)

        If WriteStatus = "Finished" And ReadStatus = "Finished" Then

            Select Case TypeofBoardValue

                Case 9
                    'Ethernet to RS422 Converter (Model No.:CPT0310)

                    CrossTalk = Get_CrossTalk(DeviceHandle, ChannelNumber)
                    ' Here CrossTalk is the field holding the read-back string, not a parameter as
                    ' it is in Set_CrossTalk.
                    If CrossTalk = "Error" Then
                        Return "Error"
                    End If
                    TypeOfCalibration = Get_Type_of_Calibration(DeviceHandle, ChannelNumber)
                    If TypeOfCalibration = "Error" Then
                        Return "Error"
                    End If
                    ActivePageNumber = Get_Active_Page_Number(DeviceHandle, ChannelNumber)
                    If ActivePageNumber = "Error" Then
                        Return "Error"
                    End If

                    ' For example, CrossTalk 0, calibration 1, count 3 and page 0 give 0+64+24+0 =
                    ' 88.
                    HighByte = CByte((CrossTalk * 2 ^ 7) + (TypeOfCalibration * 2 ^ 6) + (NumberOfActiveChannels * 2 ^ 3) + ActivePageNumber)
                    Call Write_Channel_Register(DeviceHandle, ChannelNumber, &H7F, HighByte)

                Case 11, 14
                    'Phase II Twisted Pair to F522 / F522W Converter (Model No.:CPT0409/CPT0212)

                    CrossTalk = Get_CrossTalk(DeviceHandle, 0)
                    If CrossTalk = "Error" Then
                        Return "Error"
                    End If
                    TypeOfCalibration = Get_Type_of_Calibration(DeviceHandle, 0)
                    If TypeOfCalibration = "Error" Then
                        Return "Error"
                    End If
                    ActivePageNumber = Get_Active_Page_Number(DeviceHandle, 0)
                    If ActivePageNumber = "Error" Then
                        Return "Error"
                    End If
                    VoltageOutput = Get_Voltage_Output(DeviceHandle, 0)
                    If VoltageOutput = "Error" Then
                        Return "Error"
                    End If

                    ' The same inputs give 0+64+48+0 = 112 in this layout.
                    HighByte = CByte((CrossTalk * 2 ^ 7) + (TypeOfCalibration * 2 ^ 6) + (NumberOfActiveChannels * 2 ^ 4) + ActivePageNumber)
                    LowByte = CByte(VoltageOutput)
                    Call Write_EEPROM_Register(DeviceHandle, &H7E, HighByte, LowByte)


                Case Else
                    _ErrorDescription = "Invalid Type of Board"
                    Return "Error"

            End Select

            If WriteStatus <> "Finished" Then
                Return "Error"
            ElseIf ReadStatus <> "Finished" Then
                Return "Error"
            Else

                Return "0"

            End If
        Else
            Return "Error"
        End If

    End Function

    ''' <summary>
    ''' Sets the calibration type, bit 6 of the packed byte, keeping the other three fields as read
    ''' back.
    ''' </summary>
    Public Function Set_Type_of_Calibration(DeviceHandle As IntPtr, TypeOfCalibration As Integer, Optional ChannelNumber As Byte = &H0) As String
        If _VirtualMode Then Return "0"
        _ErrorDescription = ""
        Set_Type_of_Calibration = ""
        If Not (TypeOfCalibration >= 0 And TypeOfCalibration <= 1) Then
            _ErrorDescription = "Invalid Type Of Calibration"
            Return "Error"
        End If

        Call Get_Version_of_Board(DeviceHandle)

        If WriteStatus = "Finished" And ReadStatus = "Finished" Then

            Select Case TypeofBoardValue

                Case 9
                    'Ethernet to RS422 Converter (Model No.:CPT0310)

                    CrossTalk = Get_CrossTalk(DeviceHandle, ChannelNumber)
                    If CrossTalk = "Error" Then
                        Return "Error"
                    End If
                    NumberOfActiveChannels = Get_Number_of_Active_Channels(DeviceHandle, ChannelNumber)
                    If NumberOfActiveChannels = "Error" Then
                        Return "Error"
                    End If
                    ActivePageNumber = Get_Active_Page_Number(DeviceHandle, ChannelNumber)
                    If ActivePageNumber = "Error" Then
                        Return "Error"
                    End If

                    ' Calibration 1 with every other field 0 gives 64 in both layouts, since bit 6
                    ' is not shifted differently between them.
                    HighByte = CByte((CrossTalk * 2 ^ 7) + (TypeOfCalibration * 2 ^ 6) + (NumberOfActiveChannels * 2 ^ 3) + ActivePageNumber)
                    Call Write_Channel_Register(DeviceHandle, ChannelNumber, &H7F, HighByte)

                Case 11, 14
                    'Phase II Twisted Pair to F522 / F522W Converter (Model No.:CPT0409/CPT0212)

                    CrossTalk = Get_CrossTalk(DeviceHandle, 0)
                    If CrossTalk = "Error" Then
                        Return "Error"
                    End If
                    NumberOfActiveChannels = Get_Number_of_Active_Channels(DeviceHandle, 0)
                    If NumberOfActiveChannels = "Error" Then
                        Return "Error"
                    End If
                    ActivePageNumber = Get_Active_Page_Number(DeviceHandle, 0)
                    If ActivePageNumber = "Error" Then
                        Return "Error"
                    End If
                    VoltageOutput = Get_Voltage_Output(DeviceHandle, 0)
                    If VoltageOutput = "Error" Then
                        Return "Error"
                    End If

                    HighByte = CByte((CrossTalk * 2 ^ 7) + (TypeOfCalibration * 2 ^ 6) + (NumberOfActiveChannels * 2 ^ 4) + ActivePageNumber)
                    LowByte = CByte(VoltageOutput)
                    Call Write_EEPROM_Register(DeviceHandle, &H7E, HighByte, LowByte)

                Case Else
                    _ErrorDescription = "Invalid Type of Board"
                    Return "Error"

            End Select

            If WriteStatus <> "Finished" Then
                Return "Error"
            ElseIf ReadStatus <> "Finished" Then
                Return "Error"
            Else

                Return "0"

            End If
        Else
            Return "Error"
        End If

    End Function

    ''' <summary>
    ''' Sets the active page, the low three bits of the packed byte, so only 0–7 is accepted.
    ''' </summary>
    Public Function Set_Active_Page_Number(DeviceHandle As IntPtr, ActivePageNumber As Integer, Optional ChannelNumber As Byte = &H0) As String
        If _VirtualMode Then Return "0"
        _ErrorDescription = ""
        Set_Active_Page_Number = ""
        If Not (ActivePageNumber >= 0 And ActivePageNumber <= 7) Then
            _ErrorDescription = "Invalid Active Page Number"
            Return "Error"
        End If

        Call Get_Version_of_Board(DeviceHandle)

        If WriteStatus = "Finished" And ReadStatus = "Finished" Then

            Select Case TypeofBoardValue

                Case 9
                    'Ethernet to RS422 Converter (Model No.:CPT0310)

                    CrossTalk = Get_CrossTalk(DeviceHandle, ChannelNumber)
                    If CrossTalk = "Error" Then
                        Return "Error"
                    End If
                    NumberOfActiveChannels = Get_Number_of_Active_Channels(DeviceHandle, ChannelNumber)
                    If NumberOfActiveChannels = "Error" Then
                        Return "Error"
                    End If
                    TypeOfCalibration = Get_Type_of_Calibration(DeviceHandle, ChannelNumber)
                    If TypeOfCalibration = "Error" Then
                        Return "Error"
                    End If

                    ' The page is the lowest field in both layouts, so it is added without a
                    ' shift.
                    HighByte = CByte((CrossTalk * 2 ^ 7) + (TypeOfCalibration * 2 ^ 6) + (NumberOfActiveChannels * 2 ^ 3) + ActivePageNumber)
                    Call Write_Channel_Register(DeviceHandle, ChannelNumber, &H7F, HighByte)

                Case 11, 14
                    'Phase II Twisted Pair to F522 / F522W Converter (Model No.:CPT0409/CPT0212)

                    CrossTalk = Get_CrossTalk(DeviceHandle, 0)
                    If CrossTalk = "Error" Then
                        Return "Error"
                    End If
                    NumberOfActiveChannels = Get_Number_of_Active_Channels(DeviceHandle, 0)
                    If NumberOfActiveChannels = "Error" Then
                        Return "Error"
                    End If
                    TypeOfCalibration = Get_Type_of_Calibration(DeviceHandle, 0)
                    If TypeOfCalibration = "Error" Then
                        Return "Error"
                    End If
                    VoltageOutput = Get_Voltage_Output(DeviceHandle, 0)
                    If VoltageOutput = "Error" Then
                        Return "Error"
                    End If

                    HighByte = CByte((CrossTalk * 2 ^ 7) + (TypeOfCalibration * 2 ^ 6) + (NumberOfActiveChannels * 2 ^ 4) + ActivePageNumber)
                    LowByte = CByte(VoltageOutput)
                    Call Write_EEPROM_Register(DeviceHandle, &H7E, HighByte, LowByte)

                Case Else
                    _ErrorDescription = "Invalid Type of Board"
                    Return "Error"

            End Select

            If WriteStatus <> "Finished" Then
                Return "Error"
            ElseIf ReadStatus <> "Finished" Then
                Return "Error"
            Else

                Return "0"

            End If
        Else
            Return "Error"
        End If

    End Function

    ''' <summary>
    ''' Sets the TEDS error-detection flag, bit 7 of the channel configuration byte on board 18. The
    ''' byte is read back with Get_Channel_Configuration and rewritten with
    ''' Set_Channel_Configuration.
    ''' </summary>
    Public Function Set_TEDS_Error_Detection(DeviceHandle As IntPtr, TEDSErrorDetection As Byte, Optional channelNumber As Byte = &H0) As String

        If _VirtualMode Then Return "0"
        _ErrorDescription = ""
        Set_TEDS_Error_Detection = ""
        ' A Byte cannot be negative, so only the upper bound can reject a value.
        If Not (TEDSErrorDetection >= 0 And TEDSErrorDetection <= 1) Then
            _ErrorDescription = "Invalid TEDS Error Detection"
            Return "Error"
        End If

        Call Get_Version_of_Board(DeviceHandle)

        If WriteStatus = "Finished" And ReadStatus = "Finished" Then

            Select Case TypeofBoardValue

                ' Board 18 is the only type handled; every other board value is rejected.
                Case 18
                    'SGL Board (Model No.:CPT0703)

                    ChannelConfiguration = Get_Channel_Configuration(DeviceHandle, channelNumber)
                    If ChannelConfiguration = "Error" Then
                        Return "Error"
                    End If

                    ' Moves the flag to bit 7: 1 becomes 128, which still fits the Byte parameter.
                    TEDSErrorDetection *= 128
                    ' Keeps the current bit 6 as 0 or 64.
                    ActiveSound = CLng(ChannelConfiguration) And &H40
                    ' Because * and ^ bind tighter than And, the mask is &HF * 4 = 60 (&H3C). Only
                    ' bits 2–5 survive, so bits 0–1 are zero in the byte written back.
                    EnabledChannels = CLng(ChannelConfiguration) And &HF * 2 ^ 2

                    ' For example, a configuration read as 101 (&H65) with the flag set gives 128
                    ' + 64 + 36 = 228.
                    HighByte = CByte((TEDSErrorDetection) + (ActiveSound) + (EnabledChannels))
                    ' The return value is not used; the outcome is read from WriteStatus and
                    ' ReadStatus below.
                    Set_Channel_Configuration(DeviceHandle, HighByte, channelNumber)

                Case Else
                    _ErrorDescription = "Invalid Type of Board"
                    Return "Error"

            End Select

            If WriteStatus <> "Finished" Then
                Return "Error"
            ElseIf ReadStatus <> "Finished" Then
                Return "Error"
            Else

                Return "0"

            End If
        Else
            Return "Error"
        End If

    End Function

    ''' <summary>
    ''' Sets the active-sound flag, bit 6 of the board-18 channel configuration byte.
    ''' </summary>
    Public Function Set_Active_Sound(DeviceHandle As IntPtr, activeSound As Byte, Optional channelNumber As Byte = &H0) As String

        If _VirtualMode Then Return "0"
        _ErrorDescription = ""
        Set_Active_Sound = ""
        If Not (activeSound >= 0 And activeSound <= 1) Then
            _ErrorDescription = "Invalid Active Sound"
            Return "Error"
        End If

        Call Get_Version_of_Board(DeviceHandle)

        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
            Select Case TypeofBoardValue

                Case 18
                    'SGL Board (Model No.:CPT0703)

                    ChannelConfiguration = Get_Channel_Configuration(DeviceHandle, channelNumber)
                    If ChannelConfiguration = "Error" Then
                        Return "Error"
                    End If

                    ' Keeps the current bit 7 as 0 or 128.
                    TEDSErrorDetection = CLng(ChannelConfiguration) And &H80

                    ' Moves the flag to bit 6: 1 becomes 64.
                    activeSound *= 64
                    EnabledChannels = CLng(ChannelConfiguration) And &HF * 2 ^ 2

                    ' For example, a configuration read as 101 with sound 0 gives 0 + 0 + 36 = 36,
                    ' which clears bit 6 and keeps bits 2–5.
                    HighByte = CByte((TEDSErrorDetection) + (activeSound) + (EnabledChannels))
                    Set_Channel_Configuration(DeviceHandle, HighByte, channelNumber)

                Case Else
                    _ErrorDescription = "Invalid Type of Board"
                    Return "Error"

            End Select

            If WriteStatus <> "Finished" Then
                Return "Error"
            ElseIf ReadStatus <> "Finished" Then
                Return "Error"
            Else

                Return "0"

            End If
        Else
            Return "Error"
        End If

    End Function

    ''' <summary>
    ''' Sets the four-bit enabled-channels field, bits 2–5 of the board-18 channel configuration
    ''' byte, keeping bits 6 and 7.
    ''' </summary>
    Public Function Set_Enabled_Channels(DeviceHandle As IntPtr, enabledChannels As Byte, Optional channelNumber As Byte = &H0) As String
        If _VirtualMode Then Return "0"
        _ErrorDescription = ""
        Set_Enabled_Channels = ""
        If Not (enabledChannels >= 0 And enabledChannels <= 15) Then
            _ErrorDescription = "Invalid Enabled Channels"
            Return "Error"
        End If

        Call Get_Version_of_Board(DeviceHandle)

        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
            Select Case TypeofBoardValue
                Case 18
                    'SGL Board (Model No.:CPT0703)

                    ChannelConfiguration = Get_Channel_Configuration(DeviceHandle, channelNumber)
                    If ChannelConfiguration = "Error" Then
                        Return "Error"
                    End If

                    ' Both flags are kept as their bit values (0/128 and 0/64), so they can be
                    ' added directly.
                    TEDSErrorDetection = CLng(ChannelConfiguration) And &H80
                    ActiveSound = CLng(ChannelConfiguration) And &H40

                    ' Shifts the field left by two: 15 becomes 60, the most a Byte needs here.
                    enabledChannels *= 4

                    ' CDbl makes the two string fields add numerically. For example, a
                    ' configuration read as 101 with enabled value 3 gives 0 + 64 + 12 = 76.
                    HighByte = CByte((CDbl(TEDSErrorDetection) + CDbl(ActiveSound)) + (enabledChannels))
                    Set_Channel_Configuration(DeviceHandle, HighByte, channelNumber)

                Case Else
                    _ErrorDescription = "Invalid Type of Board"
                    Return "Error"

            End Select

            If WriteStatus <> "Finished" Then
                Return "Error"
            ElseIf ReadStatus <> "Finished" Then
                Return "Error"
            Else

                Return "0"

            End If
        Else
            Return "Error"
        End If

    End Function

    ''' <summary>
    ''' Stores a six-byte destination MAC address on board 13 as three 16-bit EEPROM words at
    ''' &amp;H80, &amp;H82 and &amp;H84.
    ''' </summary>
    Public Function Set_Destination_MAC_Address(DeviceHandle As IntPtr, Address1 As Byte, Address2 As Byte, Address3 As Byte, Address4 As Byte, Address5 As Byte, Address6 As Byte, Optional ChannelNumber As Byte = &H0) As String
        If _VirtualMode Then Return "0"
        _ErrorDescription = ""
        Set_Destination_MAC_Address = ""

        Call Get_Version_of_Board(DeviceHandle)

        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
            Select Case TypeofBoardValue

                Case 13
                    'Multi-Function Network Board (Model No.:CPT0401)

                    HighByte = Address2
                    ' In each word the first byte of the pair goes in the low byte and the second
                    ' in the high byte. For example, Address1 and Address2 share &H80.
                    LowByte = Address1
                    Call Write_EEPROM_Register(DeviceHandle, &H80, HighByte, LowByte)
                    ' A failed write stops the sequence; words already written stay as written.
                    If WriteStatus <> "Finished" Or ReadStatus <> "Finished" Then Return "Error"
                    HighByte = Address4
                    LowByte = Address3
                    Call Write_EEPROM_Register(DeviceHandle, &H82, HighByte, LowByte)
                    If WriteStatus <> "Finished" Or ReadStatus <> "Finished" Then Return "Error"
                    HighByte = Address6
                    LowByte = Address5
                    Call Write_EEPROM_Register(DeviceHandle, &H84, HighByte, LowByte)

                Case Else
                    _ErrorDescription = "Invalid Type of Board"
                    Return "Error"

            End Select

            If WriteStatus <> "Finished" Then
                Return "Error"
            ElseIf ReadStatus <> "Finished" Then
                Return "Error"
            Else

                Return "0"

            End If
        Else
            Return "Error"
        End If

    End Function

    ''' <summary>
    ''' Stores a four-byte destination IP address on board 13 as two EEPROM words at &amp;H86 and
    ''' &amp;H88, using the same byte order as the MAC address.
    ''' </summary>
    Public Function Set_Destination_IP_Address(DeviceHandle As IntPtr, Address1 As Byte, Address2 As Byte, Address3 As Byte, Address4 As Byte, Optional ChannelNumber As Byte = &H0) As String
        If _VirtualMode Then Return "0"
        _ErrorDescription = ""
        Set_Destination_IP_Address = ""

        Call Get_Version_of_Board(DeviceHandle)

        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
            Select Case TypeofBoardValue

                Case 13
                    'Multi-Function Network Board (Model No.:CPT0401)

                    HighByte = Address2
                    LowByte = Address1
                    Call Write_EEPROM_Register(DeviceHandle, &H86, HighByte, LowByte)
                    ' Returns before the second word if the first write failed.
                    If WriteStatus <> "Finished" Or ReadStatus <> "Finished" Then Return "Error"
                    HighByte = Address4
                    LowByte = Address3
                    Call Write_EEPROM_Register(DeviceHandle, &H88, HighByte, LowByte)

                Case Else
                    _ErrorDescription = "Invalid Type of Board"
                    Return "Error"

            End Select

            If WriteStatus <> "Finished" Then
                Return "Error"
            ElseIf ReadStatus <> "Finished" Then
                Return "Error"
            Else

                Return "0"

            End If
        Else
            Return "Error"
        End If

    End Function

    ''' <summary>
    ''' Stores a 16-bit destination port on board 13 in EEPROM word &amp;H8A.
    ''' </summary>
    Public Function Set_Destination_Port_Number(DeviceHandle As IntPtr, PortNumber As Integer, Optional ChannelNumber As Byte = &H0) As String
        If _VirtualMode Then Return "0"
        _ErrorDescription = ""
        Set_Destination_Port_Number = ""
        ' The range matches a 16-bit value, so the split below loses nothing.
        If Not (PortNumber >= 0 And PortNumber <= 65535) Then
            _ErrorDescription = "Invalid Port Number"
            Return "Error"
        End If

        ' HighByte takes the port's low-order byte and LowByte its high-order byte. For example,
        ' 8080 (&H1F90) gives HighByte 144 (&H90) and LowByte 31 (&H1F). Both are assigned before
        ' the version read and must still hold these values when the write runs.
        HighByte = CByte(PortNumber And &HFF)
        LowByte = CByte((PortNumber And &HFF00) \ &H100)

        Call Get_Version_of_Board(DeviceHandle)

        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
            Select Case TypeofBoardValue

                Case 13
                    'Multi-Function Network Board (Model No.:CPT0401)

                    Call Write_EEPROM_Register(DeviceHandle, &H8A, HighByte, LowByte)

                Case Else
                    _ErrorDescription = "Invalid Type of Board"
                    Return "Error"

            End Select

            If WriteStatus <> "Finished" Then
                Return "Error"
            ElseIf ReadStatus <> "Finished" Then
                Return "Error"
            Else

                Return "0"

            End If
        Else
            Return "Error"
        End If

    End Function


#End Region

#End Region

End Class
