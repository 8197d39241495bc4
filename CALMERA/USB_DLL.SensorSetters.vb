' Writes configuration and calibration settings to a display board through a device handle, with
' one public setter per setting. Each setter follows the same path. In virtual mode it returns "0"
' at once. Otherwise it clears _ErrorDescription, range-checks the argument, and calls
' Get_Version_of_Board to learn TypeofBoardValue. It then picks the register address and byte
' layout for that board family and writes with Write_EEPROM_Register, or with
' Write_Channel_Register on the given channel for boards 9 and 18. Every hardware step is judged
' by the shared WriteStatus and ReadStatus strings, and the result comes back as "0" or "Error".
' Where a setting shares a register with another value, the other value is read back first so that
' the rewrite keeps it.
Option Strict Off
Option Explicit On

Imports System
Imports System.Text
Imports System.IO.Ports
Imports Microsoft.Win32.SafeHandles
Imports System.Runtime.InteropServices

Partial Public Class USB_DLL
    ''' <summary>
    ''' Holds the unit code read back in Set_Direction on board 0, so that it can be rewritten
    ''' beside the new direction in the same register pair.
    ''' </summary>
    Dim UnitCode As String
    Dim Direction As String
    ''' <summary>
    ''' Holds the baud rate read back in Set_RS232_Output_Format; inside Set_Baud_Rate the parameter
    ''' of the same name hides this field.
    ''' </summary>
    Dim BaudRate As String
    ''' <summary>
    ''' Holds the output format read back in Set_Baud_Rate; inside Set_RS232_Output_Format the
    ''' parameter of the same name hides this field.
    ''' </summary>
    Dim RS232OutputFormat As String
    Dim TypeOfCalibration As String
    ''' <summary>
    ''' Lower address of a zero-correction point's four-byte block; its largest value is 64 + 15 * 4
    ''' = 124, so it fits in a Byte.
    ''' </summary>
    Dim MemoryLocation2 As Byte
    ''' <summary>
    ''' Sign flag written with a zero correction: 1 for a negative value, 2 for zero or positive.
    ''' </summary>
    Dim SignByte As Byte


    '----------------------------------------------------------------------------------------
    'Function:		Set_Bridge_Resistance
    'Description:	This function sets the bridge resistance value.
    'Inputs:		Device handle,Bridge Resistance value, ChannelNumber[0/1]
    '--------------------------------------------------------------------------------------
    Public Function Set_Bridge_Resistance(ByVal DeviceHandle As IntPtr, ByVal BridgeResistance As Integer, Optional ByVal ChannelNumber As Byte = 0) As String


        ' Virtual mode touches no device; the integer 0 becomes the string "0", the same result a
        ' successful hardware write gives.
        If _VirtualMode Then

            Set_Bridge_Resistance = 0
            Exit Function

        Else

            ' Both are reset so that a stale description from an earlier call is not reported, and
            ' so that every path below sets the result.
            _ErrorDescription = ""
            Set_Bridge_Resistance = ""

            ' The bridge resistance occupies the two low bits of a byte it shares with
            ' sensitivity, so only 0 to 3 fit.
            If (BridgeResistance < 0 Or BridgeResistance > 3) Then
                _ErrorDescription = "Invalid Bridge Resistance"
                Set_Bridge_Resistance = "Error"
                Exit Function
            End If

            ' Sets TypeofBoardValue and the WriteStatus/ReadStatus strings tested next. If this
            ' query fails, the setter returns "Error" with _ErrorDescription left empty.
            Call Get_Version_of_Board(DeviceHandle)

            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Select Case TypeofBoardValue
                    Case 0
                        ' On board 0 the bridge byte is written together with the number of
                        ' loading points at address 120, so that value is read back first to keep
                        ' it unchanged.
                        NumberOfLoadingPoints = Get_Number_of_Loading_Points(DeviceHandle, 0)
                        If NumberOfLoadingPoints = "Error" Then
                            Set_Bridge_Resistance = "Error"
                            Exit Function
                        End If
                        Sensitivity = Get_Sensitivity(DeviceHandle, 0)
                        If Sensitivity = "Error" Then
                            Set_Bridge_Resistance = "Error"
                            Exit Function
                        End If
                        ' The sensitivity goes into the bits above the bridge resistance:
                        ' sensitivity 2 and bridge resistance 1 give 2 * 4 + 1 = 9.
                        Call Write_EEPROM_Register(DeviceHandle, 120, (0 + Sensitivity * 4 + BridgeResistance), NumberOfLoadingPoints)
                    ' These boards keep the packed sensitivity/bridge byte alone at address 98;
                    ' 255 fills the other byte slot of the register pair.
                    Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16, 17, 19
                        Sensitivity = Get_Sensitivity(DeviceHandle, 0)
                        If Sensitivity = "Error" Then
                            Set_Bridge_Resistance = "Error"
                            Exit Function
                        End If
                        Call Write_EEPROM_Register(DeviceHandle, 98, 255, (0 + Sensitivity * 4 + BridgeResistance))
                    ' Boards 9 and 18 keep this byte per channel, so sensitivity is read from the
                    ' same channel that will be written.
                    Case 9, 18
                        Sensitivity = Get_Sensitivity(DeviceHandle, ChannelNumber)
                        If Sensitivity = "Error" Then
                            Set_Bridge_Resistance = "Error"
                            Exit Function
                        End If
                        Call Write_Channel_Register(DeviceHandle, ChannelNumber, 98, (0 + Sensitivity * 4 + BridgeResistance))
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Set_Bridge_Resistance = "Error"
                        Exit Function
                End Select

            Else

                Set_Bridge_Resistance = "Error"
                Exit Function

            End If

            ' Checks the status left by the last write; "Finished" on both strings is the only
            ' success.
            If WriteStatus <> "Finished" Then
                Set_Bridge_Resistance = "Error"
            ElseIf ReadStatus <> "Finished" Then
                Set_Bridge_Resistance = "Error"
            Else
                ' Integer 0 is returned as the string "0" because of the String return type.
                Set_Bridge_Resistance = 0
            End If

        End If

    End Function
    '----------------------------------------------------------------------------------------
    'Function:		Set_Baud_Rate
    'Description:	This function sets the baud rate. It allows you to select the rate of data 
    '                transfer via RS-232. Baud Rate is only available on the 3-Channel Universal Display.
    'Inputs:		Device handle, Baud Rate, ChannelNumber[0/1]
    '--------------------------------------------------------------------------------------
    Public Function Set_Baud_Rate(ByVal DeviceHandle As IntPtr, ByVal BaudRate As Integer, Optional ByVal ChannelNumber As Byte = 0) As String

        If _VirtualMode Then

            Set_Baud_Rate = 0
            Exit Function

        Else

            _ErrorDescription = ""
            Set_Baud_Rate = ""

            ' The baud rate takes the two low bits of the byte it shares with the RS-232 output
            ' format.
            If (BaudRate < 0 Or BaudRate > 3) Then
                _ErrorDescription = "Invalid Baud Rate"
                Set_Baud_Rate = "Error"
                Exit Function
            End If

            Call Get_Version_of_Board(DeviceHandle)

            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Select Case TypeofBoardValue
                    ' Only boards 17 and 19 accept this setting; every other board type is
                    ' rejected with a description.
                    Case 17, 19
                        ' The current output format is read back so that the shared byte keeps it;
                        ' an "Error" read stops the write.
                        RS232OutputFormat = Get_RS232_Output_Format(DeviceHandle, 0)
                        If RS232OutputFormat = "Error" Then
                            Set_Baud_Rate = "Error"
                            Exit Function
                        End If
                        ' Format 1 with baud rate 2 gives 1 * 4 + 2 = 6. Set_RS232_Output_Format
                        ' writes the same address 98 with the same packing.
                        Call Write_EEPROM_Register(DeviceHandle, 98, 255, (0 + RS232OutputFormat * 4 + BaudRate))
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Set_Baud_Rate = "Error"
                        Exit Function
                End Select
            Else
                Set_Baud_Rate = "Error"
                Exit Function
            End If

            ' Judges the single register write above.
            If WriteStatus <> "Finished" Then
                Set_Baud_Rate = "Error"
            ElseIf ReadStatus <> "Finished" Then
                Set_Baud_Rate = "Error"
            Else
                Set_Baud_Rate = 0
            End If

        End If

    End Function
    '----------------------------------------------------------------------------------------
    'Function:		Set_RS232_Output_Format
    'Description:	This function allows you to set the format of the data output via 
    '                RS-232. For the ASCII format, the display outputs numeric data as ASCII text. 
    '                For Packet, the display outputs data as packets of binary data. 
    '                RS-232 Output Format is only available on the 
    '                3-Channel Universal Display.
    'Inputs:		Device handle, RS232OutputFormat, ChannelNumber[0/1]
    '--------------------------------------------------------------------------------------
    Public Function Set_RS232_Output_Format(ByVal DeviceHandle As IntPtr, ByVal RS232OutputFormat As Integer, Optional ByVal ChannelNumber As Byte = 0) As String

        If _VirtualMode Then

            Set_RS232_Output_Format = 0
            Exit Function

        Else

            _ErrorDescription = ""
            Set_RS232_Output_Format = ""

            ' The format sits above the two baud bits after multiplying by 4, so with both values
            ' limited to 0 to 3 the packed byte stays within 0 to 15.
            If (RS232OutputFormat < 0 Or RS232OutputFormat > 3) Then
                _ErrorDescription = "Invalid RS-232 Output Format"
                Set_RS232_Output_Format = "Error"
                Exit Function
            End If

            Call Get_Version_of_Board(DeviceHandle)

            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Select Case TypeofBoardValue
                    Case 17, 19
                        ' Reads the current baud rate into the BaudRate field as a string. Under
                        ' Option Strict Off the + below converts it to a number, so format 2 with
                        ' baud "3" packs to 11.
                        BaudRate = Get_Baud_Rate(DeviceHandle, 0)
                        If BaudRate = "Error" Then
                            Set_RS232_Output_Format = "Error"
                            Exit Function
                        End If
                        ' Same address and layout as Set_Baud_Rate, so either setter preserves the
                        ' value the other one stored.
                        Call Write_EEPROM_Register(DeviceHandle, 98, 255, (0 + RS232OutputFormat * 4 + BaudRate))
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Set_RS232_Output_Format = "Error"
                        Exit Function
                End Select
            Else
                Set_RS232_Output_Format = "Error"
                Exit Function
            End If

            ' Judges the single register write above.
            If WriteStatus <> "Finished" Then
                Set_RS232_Output_Format = "Error"
            ElseIf ReadStatus <> "Finished" Then
                Set_RS232_Output_Format = "Error"
            Else
                Set_RS232_Output_Format = 0
            End If

        End If

    End Function
    '----------------------------------------------------------------------------------------
    'Function:		Set_Direction
    'Description:	This function allows you to set the direction. 
    '                For strain/deflection/rotation, select CW (clockwise) 
    '                or CCW (counterclockwise); for compression/tension, select 
    '                TEN/COM (tension/compression) or COM/TEN (compression/tension).
    'Inputs:		device handle, Direction, ChannelNumber[0/1]
    '--------------------------------------------------------------------------------------
    Public Function Set_Direction(ByVal DeviceHandle As IntPtr, ByVal Direction As Integer, Optional ByVal ChannelNumber As Byte = 0) As String

        If _VirtualMode Then

            Set_Direction = 0
            Exit Function

        Else

            _ErrorDescription = ""
            Set_Direction = ""

            ' Direction is written as one byte, hence the 0 to 255 range.
            If (Direction < 0 Or Direction > 255) Then
                _ErrorDescription = "Invalid Direction"
                Set_Direction = "Error"
                Exit Function
            End If

            Call Get_Version_of_Board(DeviceHandle)

            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Select Case TypeofBoardValue
                    Case 0
                        ' Board 0 pairs the direction with the unit code at address 126; the unit
                        ' code is read back first so that writing the pair keeps it.
                        UnitCode = Get_Unit_Code(DeviceHandle, 0)
                        If UnitCode = "Error" Then
                            Set_Direction = "Error"
                            Exit Function
                        End If
                        Call Write_EEPROM_Register(DeviceHandle, 126, Direction, UnitCode)
                    Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16, 17, 19
                        ' Other boards keep direction alone at address 108, with 255 in the other
                        ' byte slot.
                        Call Write_EEPROM_Register(DeviceHandle, 108, 255, Direction)
                    Case 9, 18
                        ' Boards 9 and 18 store direction per channel at the same address 108.
                        Call Write_Channel_Register(DeviceHandle, ChannelNumber, 108, Direction)
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Set_Direction = "Error"
                        Exit Function
                End Select
            Else
                Set_Direction = "Error"
                Exit Function
            End If

            ' Judges the single register write above.
            If WriteStatus <> "Finished" Then
                Set_Direction = "Error"
            ElseIf ReadStatus <> "Finished" Then
                Set_Direction = "Error"
            Else
                Set_Direction = 0
            End If

        End If

    End Function
    '----------------------------------------------------------------------------------------
    'Function:		Set_Zero_Correction
    'Description:	This function allows you to apply an adjustment or "zero correction" to 
    '                the display's digital output. You can make the correction at intervals 
    '                throughout the measurement range of the display.
    'Inputs:		Device handle, Point, Zero correction value, ChannelNumber[0/1], Type of Calibration[0/1]
    '--------------------------------------------------------------------------------------
    Public Function Set_Zero_Correction(ByVal DeviceHandle As IntPtr, ByVal Point As Integer, ByVal ZeroCorrectionValue As Integer, Optional ByVal ChannelNumber As Byte = 0, Optional ByVal TypeOfCalibration As Integer = 0) As String

        If _VirtualMode Then

            Set_Zero_Correction = 0
            Exit Function

        Else

            _ErrorDescription = ""
            Set_Zero_Correction = ""

            ' Only 0 and 1 are valid. The value matters only on boards 9 and 18 for channels above
            ' 2, where it picks between two correction tables.
            If (TypeOfCalibration < 0 Or TypeOfCalibration > 1) Then
                _ErrorDescription = "Invalid Type Of Calibration"
                Set_Zero_Correction = "Error"
                Exit Function
            End If

            Call Get_Version_of_Board(DeviceHandle)

            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                ' Point is checked after the board query because its valid range depends on the
                ' board type: 20 points on board 0, 16 on the others.
                Select Case TypeofBoardValue
                    Case 0
                        If (Point < 0 Or Point > 19) Then
                            _ErrorDescription = "Invalid Point"
                            Set_Zero_Correction = "Error"
                            Exit Function
                        End If
                        ' Each point takes four bytes. For point 3, MemoryLocation1 = 14 and
                        ' MemoryLocation2 = 12, so the block covers addresses 12 to 15.
                        MemoryLocation1 = 2 + Point * 4
                        MemoryLocation2 = 0 + Point * 4
                    Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16, 17, 19
                        If (Point < 0 Or Point > 15) Then
                            _ErrorDescription = "Invalid Point"
                            Set_Zero_Correction = "Error"
                            Exit Function
                        End If
                        MemoryLocation1 = 2 + Point * 4
                        MemoryLocation2 = 0 + Point * 4
                    Case 9, 18
                        If (Point < 0 Or Point > 15) Then
                            _ErrorDescription = "Invalid Point"
                            Set_Zero_Correction = "Error"
                            Exit Function
                        End If
                        ' ChannelNumber is a Byte, so these two branches cover every channel.
                        ' Channels 0 to 2 always use the base table.
                        If ChannelNumber <= 2 Then
                            MemoryLocation1 = 2 + Point * 4
                            MemoryLocation2 = 0 + Point * 4
                        ElseIf ChannelNumber > 2 Then
                            ' TypeOfCalibration was limited to 0 or 1 above, so one of these
                            ' branches always sets both addresses.
                            If TypeOfCalibration = 0 Then
                                MemoryLocation1 = 2 + Point * 4
                                MemoryLocation2 = 0 + Point * 4
                            ElseIf TypeOfCalibration = 1 Then
                                ' The second table starts 64 bytes higher: point 3 uses addresses
                                ' 76 to 79 instead of 12 to 15.
                                MemoryLocation1 = 66 + Point * 4
                                MemoryLocation2 = 64 + Point * 4
                            End If
                        End If
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Set_Zero_Correction = "Error"
                        Exit Function
                End Select
            Else
                Set_Zero_Correction = "Error"
                Exit Function
            End If

            ' The magnitude is stored as 24 bits. A negative value is first offset by 2^24, for
            ' example -5 becomes 16777211 = &HFFFFFB, which gives high 255, middle 255, low 251
            ' with sign byte 1.
            If ZeroCorrectionValue < 0 Then
                ZeroCorrectionValue = ZeroCorrectionValue + 2 ^ 24
                SignByte = 1
                HighByte = (ZeroCorrectionValue And &HFF0000) / 2 ^ 16
                MiddleByte = (ZeroCorrectionValue And &HFF00) / 2 ^ 8
                LowByte = (ZeroCorrectionValue And &HFF) / 2 ^ 0
            ElseIf ZeroCorrectionValue >= 0 Then
                ' Zero or positive values are split directly; only their low 24 bits are kept. For
                ' example 1000 = &H0003E8 gives high 0, middle 3, low 232 with sign byte 2.
                SignByte = 2
                HighByte = (ZeroCorrectionValue And &HFF0000) / 2 ^ 16
                MiddleByte = (ZeroCorrectionValue And &HFF00) / 2 ^ 8
                LowByte = (ZeroCorrectionValue And &HFF) / 2 ^ 0
            End If

            ' The byte order is the same on both paths: sign at MemoryLocation1+1, high at
            ' MemoryLocation1, middle at MemoryLocation2+1, low at MemoryLocation2. After each
            ' step the status is checked, so a failed write stops the remaining ones.
            Select Case TypeofBoardValue
                Case 9, 18
                    Call Write_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1 + 1, SignByte)
                    If WriteStatus <> "Finished" Or ReadStatus <> "Finished" Then Return "Error"
                    Call Write_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation1, HighByte)
                    If WriteStatus <> "Finished" Or ReadStatus <> "Finished" Then Return "Error"
                    Call Write_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation2 + 1, MiddleByte)
                    If WriteStatus <> "Finished" Or ReadStatus <> "Finished" Then Return "Error"
                    Call Write_Channel_Register(DeviceHandle, ChannelNumber, MemoryLocation2, LowByte)
                Case Else
                    ' EEPROM boards take each address pair in one call, with the byte for the
                    ' higher address given first.
                    Call Write_EEPROM_Register(DeviceHandle, MemoryLocation1, SignByte, HighByte)
                    If WriteStatus <> "Finished" Or ReadStatus <> "Finished" Then Return "Error"
                    Call Write_EEPROM_Register(DeviceHandle, MemoryLocation2, MiddleByte, LowByte)
            End Select

            ' Judges the last write, since earlier failures already returned "Error".
            If WriteStatus <> "Finished" Then
                Set_Zero_Correction = "Error"
            ElseIf ReadStatus <> "Finished" Then
                Set_Zero_Correction = "Error"
            Else
                Set_Zero_Correction = 0
            End If

        End If

    End Function
    '----------------------------------------------------------------------------------------
    'Function:		Set_Shunt_Value
    'Description:	This function allows you to set the shunt calibration value which is 
    '                used to verify the accuracy calibration of the display.
    'Inputs:		device handle, SHunt Value, ChannelNumber[0/1]
    '--------------------------------------------------------------------------------------
    Public Function Set_Shunt_Value(ByVal DeviceHandle As IntPtr, ByVal ShuntValue As Integer, Optional ByVal ChannelNumber As Byte = 0) As String

        If _VirtualMode Then

            Set_Shunt_Value = 0
            Exit Function

        Else

            _ErrorDescription = ""
            Set_Shunt_Value = ""

            ' The shunt value is stored in three bytes, so it is limited to the 24-bit range 0 to
            ' 16777215.
            If (ShuntValue < 0 Or ShuntValue > 16777215) Then
                _ErrorDescription = "Invalid Shunt Value"
                Set_Shunt_Value = "Error"
                Exit Function
            End If

            ' The bytes are split before the board query. For example 100000 = &H0186A0 gives high
            ' 1, middle 134, low 160.
            HighByte = (ShuntValue And &HFF0000) \ 65536
            MiddleByte = (ShuntValue And &HFF00) \ 256
            LowByte = (ShuntValue And &HFF)

            Call Get_Version_of_Board(DeviceHandle)

            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Select Case TypeofBoardValue
                    ' Board 0 has no shunt register; the call reports success without writing
                    ' anything.
                    Case 0
                        Set_Shunt_Value = 0
                        Exit Function
                    Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16, 17, 19
                        ' The high byte goes to address 112 with 255 in the other slot, then the
                        ' middle and low bytes go to 110 and 111 in one call; a failure stops the
                        ' second write.
                        Call Write_EEPROM_Register(DeviceHandle, 112, 255, HighByte)
                        If WriteStatus <> "Finished" Or ReadStatus <> "Finished" Then Return "Error"
                        Call Write_EEPROM_Register(DeviceHandle, 110, MiddleByte, LowByte)
                    Case 9, 18
                        ' Channel boards write one byte per address, at 112, 111 and 110 in that
                        ' order, stopping at the first failure.
                        Call Write_Channel_Register(DeviceHandle, ChannelNumber, 112, HighByte)
                        If WriteStatus <> "Finished" Or ReadStatus <> "Finished" Then Return "Error"
                        Call Write_Channel_Register(DeviceHandle, ChannelNumber, 111, MiddleByte)
                        If WriteStatus <> "Finished" Or ReadStatus <> "Finished" Then Return "Error"
                        Call Write_Channel_Register(DeviceHandle, ChannelNumber, 110, LowByte)
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Set_Shunt_Value = "Error"
                        Exit Function
                End Select

            Else

                Set_Shunt_Value = "Error"
                Exit Function

            End If

            ' Judges the last write made above.
            If WriteStatus <> "Finished" Then
                Set_Shunt_Value = "Error"
            ElseIf ReadStatus <> "Finished" Then
                Set_Shunt_Value = "Error"
            Else
                Set_Shunt_Value = 0
            End If

        End If

    End Function
    '----------------------------------------------------------------------------------------
    'Function:		Set_Calibration_Code
    'Description:	This function allows you to set the code that is displayed on the LED.
    'Inputs:		device handle, Calibration Code, ChannelNumber[0/1]
    '--------------------------------------------------------------------------------------
    Public Function Set_Calibration_Code(ByVal DeviceHandle As IntPtr, ByVal CalibrationCode As Integer, Optional ByVal ChannelNumber As Byte = 0) As String

        If _VirtualMode Then

            Set_Calibration_Code = 0
            Exit Function

        Else

            _ErrorDescription = ""
            Set_Calibration_Code = ""

            ' The calibration code is one byte, hence 0 to 255.
            If (CalibrationCode < 0 Or CalibrationCode > 255) Then
                _ErrorDescription = "Invalid Calibration Code"
                Set_Calibration_Code = "Error"
                Exit Function
            End If

            Call Get_Version_of_Board(DeviceHandle)

            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Select Case TypeofBoardValue
                    ' Board 0 stores no calibration code; the call reports success without
                    ' writing.
                    Case 0
                        Set_Calibration_Code = 0
                        Exit Function
                    Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16, 17, 19
                        ' Stored alone at address 116 with 255 in the other byte slot; boards 9
                        ' and 18 store it per channel at the same address.
                        Call Write_EEPROM_Register(DeviceHandle, 116, 255, CalibrationCode)
                    Case 9, 18
                        Call Write_Channel_Register(DeviceHandle, ChannelNumber, 116, CalibrationCode)
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Set_Calibration_Code = "Error"
                        Exit Function
                End Select
            Else
                Set_Calibration_Code = "Error"
                Exit Function
            End If

            If WriteStatus <> "Finished" Then
                Set_Calibration_Code = "Error"
            ElseIf ReadStatus <> "Finished" Then
                Set_Calibration_Code = "Error"
            Else
                Set_Calibration_Code = 0
            End If

        End If

    End Function
    '----------------------------------------------------------------------------------------
    'Function:		Set_Calibration_Day
    'Description:	This function allows you to set the day of the calibration date.
    'Inputs:		device handle, Calibration Day, ChannelNumber[0/1]
    '--------------------------------------------------------------------------------------
    Public Function Set_Calibration_Day(ByVal DeviceHandle As IntPtr, ByVal CalibrationDay As Integer, Optional ByVal ChannelNumber As Byte = 0) As String

        If _VirtualMode Then

            Set_Calibration_Day = 0
            Exit Function

        Else

            _ErrorDescription = ""
            Set_Calibration_Day = ""

            ' The day is one byte, so only 0 to 255 is checked, not a calendar range.
            If (CalibrationDay < 0 Or CalibrationDay > 255) Then
                _ErrorDescription = "Invalid Calibration Day"
                Set_Calibration_Day = "Error"
                Exit Function
            End If

            Call Get_Version_of_Board(DeviceHandle)

            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Select Case TypeofBoardValue
                    ' Board 0 stores no calibration date; the call reports success without
                    ' writing.
                    Case 0
                        Set_Calibration_Day = 0
                        Exit Function
                    Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16, 17, 19
                        ' The calibration date fields sit at 118 (day), 120 (month) and 122 (year)
                        ' on both register paths.
                        Call Write_EEPROM_Register(DeviceHandle, 118, 255, CalibrationDay)
                    Case 9, 18
                        Call Write_Channel_Register(DeviceHandle, ChannelNumber, 118, CalibrationDay)
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Set_Calibration_Day = "Error"
                        Exit Function
                End Select
            Else
                Set_Calibration_Day = "Error"
                Exit Function
            End If

            If WriteStatus <> "Finished" Then
                Set_Calibration_Day = "Error"
            ElseIf ReadStatus <> "Finished" Then
                Set_Calibration_Day = "Error"
            Else
                Set_Calibration_Day = 0
            End If

        End If

    End Function
    '----------------------------------------------------------------------------------------
    'Function:		Set_Calibration_Month
    'Description:	This function allows you to set the month of the calibration date.
    'Inputs:		device handle,Calibration Month, ChannelNumber[0/1]
    '--------------------------------------------------------------------------------------
    Public Function Set_Calibration_Month(ByVal DeviceHandle As IntPtr, ByVal CalibrationMonth As Integer, Optional ByVal ChannelNumber As Byte = 0) As String

        If _VirtualMode Then

            Set_Calibration_Month = 0
            Exit Function

        Else

            _ErrorDescription = ""
            Set_Calibration_Month = ""

            ' Like the day, the month is checked only against the byte range.
            If (CalibrationMonth < 0 Or CalibrationMonth > 255) Then
                _ErrorDescription = "Invalid Calibration Month"
                Set_Calibration_Month = "Error"
                Exit Function
            End If

            Call Get_Version_of_Board(DeviceHandle)

            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Select Case TypeofBoardValue
                    Case 0
                        Set_Calibration_Month = 0
                        Exit Function
                    Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16, 17, 19
                        ' Address 120 here holds the month; Set_Bridge_Resistance uses the same
                        ' address only on board 0, which this setter never writes.
                        Call Write_EEPROM_Register(DeviceHandle, 120, 255, CalibrationMonth)
                    Case 9, 18
                        Call Write_Channel_Register(DeviceHandle, ChannelNumber, 120, CalibrationMonth)
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Set_Calibration_Month = "Error"
                        Exit Function
                End Select
            Else
                Set_Calibration_Month = "Error"
                Exit Function
            End If

            If WriteStatus <> "Finished" Then
                Set_Calibration_Month = "Error"
            ElseIf ReadStatus <> "Finished" Then
                Set_Calibration_Month = "Error"
            Else
                Set_Calibration_Month = 0
            End If

        End If

    End Function
    '----------------------------------------------------------------------------------------
    'Function:		Set_Calibration_Year
    'Description:	This function allows you to set the year of the calibration date.
    'Inputs:		device handle, Calibration Year, ChannelNumber[0/1]
    '--------------------------------------------------------------------------------------
    Public Function Set_Calibration_Year(ByVal DeviceHandle As IntPtr, ByVal CalibrationYear As Integer, Optional ByVal ChannelNumber As Byte = 0) As String

        If _VirtualMode Then

            Set_Calibration_Year = 0
            Exit Function

        Else

            _ErrorDescription = ""
            Set_Calibration_Year = ""

            ' Only values 0 to 255 fit, so the year is stored as a single byte.
            If (CalibrationYear < 0 Or CalibrationYear > 255) Then
                _ErrorDescription = "Invalid Calibration Year"
                Set_Calibration_Year = "Error"
                Exit Function
            End If

            Call Get_Version_of_Board(DeviceHandle)

            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Select Case TypeofBoardValue
                    Case 0
                        Set_Calibration_Year = 0
                        Exit Function
                    Case 1, 2, 3, 4, 6, 7, 8, 11, 12, 13, 14, 16, 17, 19
                        ' Year byte at address 122, with 255 in the other byte slot.
                        Call Write_EEPROM_Register(DeviceHandle, 122, 255, CalibrationYear)
                    Case 9, 18
                        Call Write_Channel_Register(DeviceHandle, ChannelNumber, 122, CalibrationYear)
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Set_Calibration_Year = "Error"
                        Exit Function
                End Select
            Else
                Set_Calibration_Year = "Error"
                Exit Function
            End If

            If WriteStatus <> "Finished" Then
                Set_Calibration_Year = "Error"
            ElseIf ReadStatus <> "Finished" Then
                Set_Calibration_Year = "Error"
            Else
                Set_Calibration_Year = 0
            End If

        End If

    End Function
    '----------------------------------------------------------------------------------------
    'Function:		Set_Pulses_Per_Rotation
    'Description:	This function allows you to set the pulses per rotation used when a 
    '                quadrature output encoder is used to measure linear speed rather than 
    '                rotary speed. This type of encoder is usually affixed to a shaft and it 
    '                measures how many times the shaft turns per second. This method of 
    '                counting revolutions actually measures the speed of the shaft rather than
    '                how much the shaft has moved. For this reason, to have the rotational speed
    '                factored accurately into the measured value, it is necessary to change the 
    '                displayed units to linear speed rather than deflection. The Pulses Per 
    '                Rotation value specifies the resolution of the encoder. It is the number 
    '                of counts per revolution that result from a complete 360 degree rotation of the 
    '                shaft. 
    'Inputs:		device handle, Pulses Per Rotation, ChannelNumber[0/1]
    '--------------------------------------------------------------------------------------
    Public Function Set_Pulses_Per_Rotation(ByVal DeviceHandle As IntPtr, ByVal PulsesPerRotation As Integer, Optional ByVal ChannelNumber As Byte = 0) As String

        If _VirtualMode Then

            Set_Pulses_Per_Rotation = 0
            Exit Function

        Else

            _ErrorDescription = ""
            Set_Pulses_Per_Rotation = ""

            ' The value is written as two bytes, so it is limited to 0 to 65535.
            If (PulsesPerRotation < 0 Or PulsesPerRotation > 65535) Then
                _ErrorDescription = "Invalid Pulses Per Rotation"
                Set_Pulses_Per_Rotation = "Error"
                Exit Function
            End If

            ' For example 1024 = &H0400 gives high byte 4 and low byte 0.
            HighByte = (PulsesPerRotation And &HFF00) \ 256
            LowByte = (PulsesPerRotation And &HFF)

            Call Get_Version_of_Board(DeviceHandle)

            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Select Case TypeofBoardValue
                    ' Only boards 8, 11 and 14 accept this setting, and all of them write the pair
                    ' to address 124 in one call.
                    Case 8
                        Call Write_EEPROM_Register(DeviceHandle, 124, HighByte, LowByte)
                    Case 11, 14
                        Call Write_EEPROM_Register(DeviceHandle, 124, HighByte, LowByte)
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Set_Pulses_Per_Rotation = "Error"
                        Exit Function
                End Select
            Else
                Set_Pulses_Per_Rotation = "Error"
                Exit Function
            End If

            ' Judges the single register write above.
            If WriteStatus <> "Finished" Then
                Set_Pulses_Per_Rotation = "Error"
            ElseIf ReadStatus <> "Finished" Then
                Set_Pulses_Per_Rotation = "Error"
            Else
                Set_Pulses_Per_Rotation = 0
            End If

        End If

    End Function

End Class
