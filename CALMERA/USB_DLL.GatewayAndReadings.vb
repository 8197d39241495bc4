Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.CompilerServices

Partial Public Class USB_DLL


#Region " Private Declarations "

    ' -- Private Variables -- 

    ' Virtual Board Values

    Dim Data4 As Byte

    Dim MemoryLocation3 As Byte

#End Region

#Region " Gateway Section "

#Region "Configuration Commands"


    Public Function Set_Source_IP_Address(ByVal DeviceHandle As IntPtr, ByVal Address1 As Byte, ByVal Address2 As Byte, ByVal Address3 As Byte, ByVal Address4 As Byte, Optional ByVal ChannelNumber As Byte = 0) As String

        ' Return 0 becomes the string "0", the same value as a real success. Virtual mode
        ' exits before _ErrorDescription is cleared, so any earlier error text stays.
        If _VirtualMode = True Then
            Return 0
        End If

        ' The error text is cleared so that a failure reports only text set during this call.
        _ErrorDescription = ""
        Set_Source_IP_Address = ""

        ' This must run first because TypeofBoardValue and both status fields are read right
        ' after it.
        Get_Version_of_Board(DeviceHandle)

        If WriteStatus = "Finished" And ReadStatus = "Finished" Then

            Select Case TypeofBoardValue
                Case 13

                    HighByte = Address2
                    LowByte = Address1
                    Write_EEPROM_Register(DeviceHandle, Convert.ToByte("92", 16), HighByte, LowByte)
                    If WriteStatus <> "Finished" Or ReadStatus <> "Finished" Then Return "Error"

                    HighByte = Address4
                    LowByte = Address3
                    Write_EEPROM_Register(DeviceHandle, Convert.ToByte("94", 16), HighByte, LowByte)

                Case Else
                    _ErrorDescription = "Invalid Type of Board"
                    Set_Source_IP_Address = "Error"
                    Exit Function
            End Select
        Else
            Set_Source_IP_Address = "Error"
            Exit Function
        End If

        ' These checks see the status fields as left by the last register write, not by the
        ' version query.
        If WriteStatus <> "Finished" Then
            Set_Source_IP_Address = "Error"
        ElseIf ReadStatus <> "Finished" Then
            Set_Source_IP_Address = "Error"
        Else
            Return 0 ' Operation completed successfully
        End If

    End Function

    Public Function Set_Source_Port_Number(ByVal DeviceHandle As IntPtr, ByVal PortNumber As Integer, Optional ByVal ChannelNumber As Byte = 0) As String

        If _VirtualMode = True Then
            Return 0
        End If

        _ErrorDescription = ""
        Set_Source_Port_Number = ""

        ' The range is checked before any device traffic, so the two bytes below always cover
        ' the whole value.
        If (PortNumber < 0) Or (PortNumber > 65535) Then
            _ErrorDescription = "Invalid Port Number"
            Set_Source_Port_Number = "Error"
            Exit Function
        End If

        ' HighByte takes the low 8 bits of the port and LowByte the high 8 bits, in that order
        ' for register 0x96. For port 5000 (0x1388), HighByte is 136 (0x88) and LowByte is 19
        ' (0x13).
        HighByte = PortNumber And 255
        LowByte = (PortNumber And 65280) \ 256 ' FF00
        Get_Version_of_Board(DeviceHandle)

        If WriteStatus = "Finished" And ReadStatus = "Finished" Then

            Select Case TypeofBoardValue
                Case 13

                    Write_EEPROM_Register(DeviceHandle, Convert.ToByte("96", 16), HighByte, LowByte)

                Case Else
                    _ErrorDescription = "Invalid Type of Board"
                    Set_Source_Port_Number = "Error"
                    Exit Function
            End Select
        Else
            Set_Source_Port_Number = "Error"
            Exit Function
        End If

        If WriteStatus <> "Finished" Then
            Set_Source_Port_Number = "Error"
        ElseIf ReadStatus <> "Finished" Then
            Set_Source_Port_Number = "Error"
        Else
            Return 0 'Operation completed successfully
        End If

    End Function

    Public Function Reset_Angle(ByVal DeviceHandle As IntPtr, Optional ByVal ChannelNumber As Byte = 0) As String

        If _VirtualMode = True Then
            Return 0
        End If

        _ErrorDescription = ""
        Reset_Angle = ""
        'Get Version of Board function is run to verify that communication with the device is working. The type 
        'of board is also used to send the correct command.
        Get_Version_of_Board(DeviceHandle)

        If WriteStatus = "Finished" And ReadStatus = "Finished" Then

            Select Case TypeofBoardValue

                ' Each board type keeps the angle in three consecutive registers, and all
                ' three are zeroed below. Any other type is rejected before anything is
                ' written.
                Case 8 ' 4.5 inch USB board

                    MemoryLocation1 = Convert.ToByte("80", 16)
                    MemoryLocation2 = Convert.ToByte("81", 16)
                    MemoryLocation3 = Convert.ToByte("82", 16)

                Case 11, 14 ' 4.3 Inch USB board and 2.8 inch USB board

                    MemoryLocation1 = Convert.ToByte("2D", 16) ' (45)
                    MemoryLocation2 = Convert.ToByte("2E", 16) '(46)
                    MemoryLocation3 = Convert.ToByte("2F", 16) '(47)

                Case Else
                    _ErrorDescription = "Invalid Type of Board"
                    Reset_Angle = "Error"
                    Exit Function
            End Select

        Else
            Reset_Angle = "Error"
            Exit Function
        End If

        Write_Memory_Register(DeviceHandle, MemoryLocation1, 0)
        If WriteStatus <> "Finished" Or ReadStatus <> "Finished" Then Return "Error"
        Write_Memory_Register(DeviceHandle, MemoryLocation2, 0)
        If WriteStatus <> "Finished" Or ReadStatus <> "Finished" Then Return "Error"
        Write_Memory_Register(DeviceHandle, MemoryLocation3, 0)

        If WriteStatus <> "Finished" Then
            Reset_Angle = "Error"
        ElseIf ReadStatus <> "Finished" Then
            Reset_Angle = "Error"
        Else
            Return 0 'Operation completed successfully
        End If

    End Function

    Public Function Get_Offset_Value(ByVal DeviceHandle As IntPtr, Optional ByVal ChannelNumber As Byte = 0) As String

        If _VirtualMode = True Then
            ' In virtual mode no device is contacted, and the stored offset is returned as a
            ' string.
            Return VirtualOffsetValue
        End If
        _ErrorDescription = ""
        Get_Offset_Value = ""
        'Get Version of Board function is run to verify that communication with the device is working. The type 
        'of board is also used to send the correct command.
        Get_Version_of_Board(DeviceHandle)

        ' If either status from the version query failed, no request is sent.
        If WriteStatus <> "Finished" Or ReadStatus <> "Finished" Then
            Get_Offset_Value = "Error"
            Exit Function
        End If

        ' The handle is stored in the shared FTD2XX field before the packet calls below.
        FTD2XX._FT_Handle = DeviceHandle
        Call NextPacketNumber()

        Select Case TypeofBoardValue

            ' Only board types 9 and 18 send a 5-byte packet carrying ChannelNumber. Other
            ' types send 4 bytes and ignore the channel.
            Case 9, 18 ' Differential gages board has different Offset command

                PacketNumber = PacketNumber
                PacketSize = &H5
                Command = &H50
                Channel = ChannelNumber
                EndOfPacket = &HAA
                ' This copies PacketNumber after NextPacketNumber has run, so the expected
                ' reply number matches this request. Moving NextPacketNumber below this line
                ' would expect the previous number.
                PacketNumberReceived = PacketNumber
                ' The reply is expected to be 8 bytes and to echo the same command code.
                PacketSizeReceived = &H8
                CommandReceived = &H50
                Call WritePacket(True) ' Including the channel number on writing the command.
            Case Else

                PacketNumber = PacketNumber
                PacketSize = &H4
                Command = &H40
                EndOfPacket = &HAA
                PacketNumberReceived = PacketNumber
                PacketSizeReceived = &H8
                CommandReceived = &H40
                Call WritePacket(False) ' Not Including the channel number in the command because it is 0

        End Select

        ' The reply is not read if the request could not be written.
        If WriteStatus <> "Finished" Then
            Get_Offset_Value = "Error"
            Exit Function
        End If

        Call ReadPacket(20)

        If ReadStatus <> "Finished" Then
            Get_Offset_Value = "Error"
            Exit Function
        End If

        Select Case TypeofBoardValue

            Case 9, 18 ' Differential gages board has different Offset command
                ' The three low bytes form an unsigned 24-bit value, and Data1 is not used.
                ' For Data2=1, Data3=2, Data4=3 the result is 65536 + 512 + 3 = 66051. The
                ' maximum is 16777215.
                Get_Offset_Value = CStr(Data2 * 65536 + Data3 * 256 + Data4)
            Case Else
                Get_Offset_Value = Calculate_ADC_Value(Data1, Data2, Data3, Data4)

        End Select

    End Function

    Public Function Get_Fullscale_Value(ByVal DeviceHandle As IntPtr, Optional ByVal ChannelNumber As Byte = 0) As String

        If _VirtualMode = True Then
            Return VirtualFullscaleValue
        End If
        _ErrorDescription = ""
        Get_Fullscale_Value = ""
        'Get Version of Board function is run to verify that communication with the device is working. The type 
        'of board is also used to send the correct command.
        Get_Version_of_Board(DeviceHandle)

        If WriteStatus <> "Finished" Or ReadStatus <> "Finished" Then
            Get_Fullscale_Value = "Error"
            Exit Function
        End If

        FTD2XX._FT_Handle = DeviceHandle
        Call NextPacketNumber()

        Select Case TypeofBoardValue

            Case 9, 18 ' Differential gages board has different Fullscale command

                PacketNumber = PacketNumber
                PacketSize = &H5
                Command = &H51
                Channel = ChannelNumber
                EndOfPacket = &HAA
                PacketNumberReceived = PacketNumber
                PacketSizeReceived = &H8
                CommandReceived = &H51
                Call WritePacket(True) ' Including the channel number on writing the command.
            Case Else

                PacketNumber = PacketNumber
                PacketSize = &H4
                Command = &H41
                EndOfPacket = &HAA
                PacketNumberReceived = PacketNumber
                PacketSizeReceived = &H8
                CommandReceived = &H41
                Call WritePacket(False) ' Not Including the channel number in the command because it is 0

        End Select

        If WriteStatus <> "Finished" Then
            Get_Fullscale_Value = "Error"
            Exit Function
        End If

        Call ReadPacket(20)

        If ReadStatus <> "Finished" Then
            Get_Fullscale_Value = "Error"
            Exit Function
        End If

        Select Case TypeofBoardValue

            Case 9, 18 ' Differential gages board has different Fullscale command

                Get_Fullscale_Value = CStr(Data2 * 65536 + Data3 * 256 + Data4)

            Case Else
                Get_Fullscale_Value = Calculate_ADC_Value(Data1, Data2, Data3, Data4)

        End Select

    End Function

    Public Function Normal_Data_Request(ByVal DeviceHandle As IntPtr, Optional ByVal ChannelNumber As Byte = 0) As String

        If _VirtualMode = True Then
            ' The simulated reading is the midpoint between offset and full scale. With offset
            ' 1000 and full scale 3000 it returns 2000. Because of the 0.5 factor this is a
            ' Double, so an odd span gives a fractional value.
            Return (VirtualFullscaleValue - VirtualOffsetValue) * 0.5 + VirtualOffsetValue
        End If

        _ErrorDescription = ""
        Normal_Data_Request = ""
        'Get Version of Board function is run to verify that communication with the device is working. The type 
        'of board is also used to send the correct command.
        Get_Version_of_Board(DeviceHandle)

        If WriteStatus <> "Finished" Or ReadStatus <> "Finished" Then
            Normal_Data_Request = "Error"
            Exit Function
        End If

        FTD2XX._FT_Handle = DeviceHandle
        Call NextPacketNumber()

        Select Case TypeofBoardValue

            Case 9, 18 ' Differential gages board has different data request command

                PacketNumber = PacketNumber
                PacketSize = &H5
                Command = &H52
                Channel = ChannelNumber
                EndOfPacket = &HAA
                PacketNumberReceived = PacketNumber
                PacketSizeReceived = &H8
                CommandReceived = &H52
                Call WritePacket(True) ' Including the channel number on writing the command.
            Case Else

                PacketNumber = PacketNumber
                PacketSize = &H4
                Command = &H42
                EndOfPacket = &HAA
                PacketNumberReceived = PacketNumber
                PacketSizeReceived = &H8
                CommandReceived = &H42
                Call WritePacket(False) ' Not Including the channel number in the command because it is 0

        End Select

        If WriteStatus <> "Finished" Then
            Normal_Data_Request = "Error"
            Exit Function
        End If

        Call ReadPacket(20)

        If ReadStatus <> "Finished" Then
            Normal_Data_Request = "Error"
            Exit Function
        End If

        Select Case TypeofBoardValue

            Case 9, 18 ' Differential gages board has different data request command

                Normal_Data_Request = CStr(Data2 * 65536 + Data3 * 256 + Data4)

            Case Else
                Normal_Data_Request = Calculate_ADC_Value(Data1, Data2, Data3, Data4)

        End Select

    End Function

#End Region

#End Region

End Class
