' Reads board configuration, calibration values and version data from a connected board, and sends
' short real-time commands to some board types. Each public method in the real path first calls
' Get_Version_of_Board (or Version_of_Board directly) and then checks the shared WriteStatus and
' ReadStatus strings, so every later step depends on that lookup leaving both at "Finished". The
' board type in TypeofBoardValue then picks, through a Select Case, whether the request is allowed
' and which register address to read. Results come back through shared Data1 to Data4 fields and
' are returned as strings, with "Error" on any failure. When _VirtualMode is set, the device is
' never touched and fixed or Virtual* values are returned instead.
Option Strict Off
Option Explicit On

Partial Public Class USB_DLL

#Region "Variables"

    ''' <summary>
    ''' These four bytes receive the source IP address read by Get_Source_IP_Address. That method
    ''' returns only "0" or "Error", so the address itself is available only from these fields after
    ''' a successful call.
    ''' </summary>
    Private _SourceIPAddress1 As Byte
    Private _SourceIPAddress2 As Byte
    Private _SourceIPAddress3 As Byte
    Private _SourceIPAddress4 As Byte
    ''' <summary>
    ''' These two bytes receive the pair read by Get_Source_Port_Number from one EEPROM register:
    ''' Data3 goes into the first field and Data2 into the second.
    ''' </summary>
    Private _SourcePortNumber1 As Byte
    Private _SourcePortNumber2 As Byte

    ''' <summary>
    ''' These strings are filled by Get_Version_of_Board: the virtual values in virtual mode, the
    ''' decoded version bytes on success, or "Error" in every field on failure. The
    ''' Get_Type_of_Board family below does not refresh them.
    ''' </summary>
    Dim Type_of_Board_Setting As String
    Dim Hardware_Version_Setting As String
    Dim Firmware_Version_Setting As String
    Dim Firmware_Year_Setting As String
    Dim Firmware_Month_Setting As String

#End Region

#Region "Get Methods No Input Required"

#Region "Get CONFIGURATION Methods No Input Required"

    ''' <summary>
    ''' Reads two EEPROM registers into the four _SourceIPAddress fields. It works only for board
    ''' type 13, and it returns "0" on success or "Error" as soon as any step fails. ChannelNumber
    ''' is not read here.
    ''' </summary>
    Function Get_Source_IP_Address(DeviceHandle As IntPtr, Optional ByVal ChannelNumber As Byte = 0) As String

        ' In virtual mode no device access happens, and the integer 0 is converted to the string
        ' "0" because Option Strict is Off.
        If _VirtualMode = True Then

            Get_Source_IP_Address = 0

        Else

            _ErrorDescription = ""
            Get_Source_IP_Address = ""

            'get type of board
            Get_Version_of_Board(DeviceHandle)

            ' Get_Version_of_Board leaves the shared status strings from its own exchange. If that
            ' exchange failed, the function stops here, before the board type is checked.
            If WriteStatus = "Finished" And ReadStatus = "Finished" Then

                Select Case TypeofBoardValue

                    ' Type 13 is the only board type that reads the address. Every other value,
                    ' including 255 from a failed version read, falls to Case Else.
                    Case 13

                        'get source IP address
                        MemoryLocation1 = &H92
                        MemoryLocation2 = &H94
                        Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            ' The bytes are stored in the order Data3, then Data2. So the register
                            ' at &H92 fills parts 1 and 2, and the one at &H94 fills parts 3 and
                            ' 4.
                            _SourceIPAddress1 = Data3
                            _SourceIPAddress2 = Data2
                        Else
                            ' Exiting here means the second register is not read. Parts 3 and 4
                            ' keep whatever earlier call set them.
                            Get_Source_IP_Address = "Error"
                            Exit Function
                        End If

                        ' The second read reuses the same shared Data fields, so parts 1 and 2
                        ' must already be copied out, as the lines above do.
                        Read_EEPROM_Register(DeviceHandle, MemoryLocation2)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            _SourceIPAddress3 = Data3
                            _SourceIPAddress4 = Data2
                        Else
                            Get_Source_IP_Address = "Error"
                            Exit Function
                        End If

                    ' Only this branch sets _ErrorDescription. On a failed read the function
                    ' returns "Error" with the description left empty.
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Get_Source_IP_Address = "Error"
                        Exit Function

                End Select

            Else
                Get_Source_IP_Address = "Error"
                Exit Function
            End If

            ' Reaching this line means both reads finished. The function returns "0" to signal
            ' success, not the address.
            Get_Source_IP_Address = 0

        End If

    End Function

    ''' <summary>
    ''' Reads one EEPROM register at &amp;H96 into the two _SourcePortNumber bytes for board type
    ''' 13. Like the IP getter, it returns "0" or "Error" rather than the value.
    ''' </summary>
    Function Get_Source_Port_Number(DeviceHandle As IntPtr, Optional ByVal ChannelNumber As Byte = 0) As String

        If _VirtualMode = True Then

            Get_Source_Port_Number = 0

        Else

            _ErrorDescription = ""
            Get_Source_Port_Number = ""

            'get type of board
            Get_Version_of_Board(DeviceHandle)

            If WriteStatus = "Finished" And ReadStatus = "Finished" Then

                Select Case TypeofBoardValue

                    Case 13

                        'get source port number
                        MemoryLocation1 = &H96
                        Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            ' Data3 is stored as the first byte and Data2 as the second. How they
                            ' combine into a port number is left to whoever reads these fields.
                            _SourcePortNumber1 = Data3
                            _SourcePortNumber2 = Data2
                        Else
                            Get_Source_Port_Number = "Error"
                            Exit Function
                        End If

                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Get_Source_Port_Number = "Error"
                        Exit Function

                End Select

            Else
                Get_Source_Port_Number = "Error"
                Exit Function
            End If

            ' Reached only when the read finished. Every failure path above has already exited
            ' with "Error".
            Get_Source_Port_Number = 0
        End If

    End Function

#End Region

#Region "Get CALIBRATION VALUES Methods No Input Required"

    ''' <summary>
    ''' Returns the single byte Data3 from EEPROM address &amp;H98, as a string, for board type 16
    ''' only. Calibration getters below use the same pattern at addresses that step by two, each
    ''' read filling both Data2 and Data3.
    ''' </summary>
    Function Get_Excitation(DeviceHandle As IntPtr, Optional ByVal ChannelNumber As Byte = 0) As String

        If _VirtualMode = True Then

            Get_Excitation = 0

        Else

            _ErrorDescription = ""
            Get_Excitation = ""

            'get type of board
            Get_Version_of_Board(DeviceHandle)

            'check version of FW was able to load properly
            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                ' Type 16 is the only board accepted by all the calibration getters in this region
                ' except Get_Average_Setting.
                Select Case TypeofBoardValue

                    Case 16

                        'get excitation
                        MemoryLocation1 = &H98

                        Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            ' Only Data3 is used. Data2 from the same read is ignored, so the
                            ' value is limited to 0–255.
                            Get_Excitation = Data3
                        Else
                            ' No Exit Function is needed, because nothing runs after the Select
                            ' and "Error" stays the return value.
                            Get_Excitation = "Error"
                        End If

                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Get_Excitation = "Error"

                End Select

            Else
                Get_Excitation = "Error"
            End If

        End If

    End Function

    ''' <summary>
    ''' Returns the Data3 byte of EEPROM address &amp;H9A for board type 16. It returns "Error" if
    ''' the version lookup or the read fails, and "0" in virtual mode.
    ''' </summary>
    Function Get_Analog_Voltage_Output(DeviceHandle As IntPtr, Optional ByVal ChannelNumber As Byte = 0) As String

        If _VirtualMode = True Then

            Get_Analog_Voltage_Output = 0

        Else

            _ErrorDescription = ""
            Get_Analog_Voltage_Output = ""

            'get type of board
            Get_Version_of_Board(DeviceHandle)

            'check version of FW was able to load properly
            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Select Case TypeofBoardValue

                    Case 16

                        'get analog voltage output
                        MemoryLocation1 = &H9A

                        Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            ' The byte is converted implicitly to its decimal string; for example,
                            ' Data3 = 12 returns "12".
                            Get_Analog_Voltage_Output = Data3
                        Else
                            Get_Analog_Voltage_Output = "Error"
                        End If

                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Get_Analog_Voltage_Output = "Error"

                End Select

            Else
                Get_Analog_Voltage_Output = "Error"
            End If

        End If

    End Function

    ''' <summary>
    ''' Returns the Data3 byte at EEPROM address &amp;H9C for board type 16. It follows the same
    ''' status checks as Get_Excitation.
    ''' </summary>
    Function Get_Gain_Switch(DeviceHandle As IntPtr, Optional ByVal ChannelNumber As Byte = 0) As String

        If _VirtualMode = True Then

            Get_Gain_Switch = 0

        Else

            _ErrorDescription = ""
            Get_Gain_Switch = ""

            'get type of board
            Get_Version_of_Board(DeviceHandle)

            'check version of FW was able to load properly
            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Select Case TypeofBoardValue

                    Case 16
                        'get gain
                        MemoryLocation1 = &H9C

                        Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            Get_Gain_Switch = Data3
                        Else
                            Get_Gain_Switch = "Error"
                        End If

                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Get_Gain_Switch = "Error"

                End Select

            Else
                Get_Gain_Switch = "Error"
            End If

        End If

    End Function

    ''' <summary>
    ''' Returns the Data3 byte at EEPROM address &amp;H9E for board type 16. What the byte means is
    ''' not interpreted here; the caller receives the raw decimal value.
    ''' </summary>
    Function Get_Polarity(DeviceHandle As IntPtr, Optional ByVal ChannelNumber As Byte = 0) As String

        If _VirtualMode = True Then

            Get_Polarity = 0

        Else

            _ErrorDescription = ""
            Get_Polarity = ""

            'get type of board
            Get_Version_of_Board(DeviceHandle)

            'check version of FW was able to load properly
            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Select Case TypeofBoardValue

                    Case 16

                        'get polarity
                        MemoryLocation1 = &H9E

                        Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            Get_Polarity = Data3
                        Else
                            Get_Polarity = "Error"
                        End If

                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Get_Polarity = "Error"

                End Select

            Else
                Get_Polarity = "Error"
            End If

        End If

    End Function

    ''' <summary>
    ''' Returns the Data3 byte at EEPROM address &amp;HA0 for board type 16, or "Error" for any
    ''' other board type or failed exchange.
    ''' </summary>
    Function Get_Shunt_Resistor(DeviceHandle As IntPtr, Optional ByVal ChannelNumber As Byte = 0) As String

        If _VirtualMode = True Then

            Get_Shunt_Resistor = 0

        Else

            _ErrorDescription = ""
            Get_Shunt_Resistor = ""

            'get type of board
            Get_Version_of_Board(DeviceHandle)

            'check version of FW was able to load properly
            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Select Case TypeofBoardValue

                    Case 16

                        'get shunt resistor
                        MemoryLocation1 = &HA0

                        Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            Get_Shunt_Resistor = Data3
                        Else
                            Get_Shunt_Resistor = "Error"
                        End If

                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Get_Shunt_Resistor = "Error"

                End Select

            Else
                Get_Shunt_Resistor = "Error"
            End If

        End If

    End Function

    ''' <summary>
    ''' Combines both bytes of EEPROM address &amp;HA2 into one 16-bit value for board type 16, with
    ''' Data2 as the high byte and Data3 as the low byte. Every failure exits early, so the
    ''' combination line runs only after a finished read.
    ''' </summary>
    Function Get_Sensor_Sensitivity(DeviceHandle As IntPtr, Optional ByVal ChannelNumber As Byte = 0) As String

        If _VirtualMode = True Then

            Get_Sensor_Sensitivity = 0

        Else

            _ErrorDescription = ""
            Get_Sensor_Sensitivity = ""

            'get type of board
            Get_Version_of_Board(DeviceHandle)

            'check version of FW was able to load properly
            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Select Case TypeofBoardValue

                    Case 16

                        'get sensor sensitivity
                        MemoryLocation1 = &HA2

                        Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            ' HighByte and LowByte are shared fields, so they must be set from
                            ' this read before the combination line below.
                            HighByte = Data2
                            LowByte = Data3
                        Else
                            Get_Sensor_Sensitivity = "Error"
                            Exit Function
                        End If

                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Get_Sensor_Sensitivity = "Error"
                        Exit Function

                End Select

            Else
                Get_Sensor_Sensitivity = "Error"
                Exit Function
            End If

            ' Value = high × 256 + low. For example, Data2 = 3 and Data3 = 232 give 3 × 256 + 232
            ' = 1000, returned as "1000". The maximum, 255 and 255, gives 65535.
            Get_Sensor_Sensitivity = (HighByte * 256) + (LowByte * 1)

        End If

    End Function

    ''' <summary>
    ''' Reads the 16-bit value at EEPROM address &amp;HA4 for board type 16, assembling it from
    ''' Data2 (high) and Data3 (low) as Get_Sensor_Sensitivity does.
    ''' </summary>
    Function Get_Zero_Potentiometer(DeviceHandle As IntPtr, Optional ByVal ChannelNumber As Byte = 0) As String

        If _VirtualMode = True Then

            Get_Zero_Potentiometer = 0

        Else

            _ErrorDescription = ""
            Get_Zero_Potentiometer = ""

            'get type of board
            Get_Version_of_Board(DeviceHandle)

            'check version of FW was able to load properly
            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Select Case TypeofBoardValue

                    Case 16

                        'get zero potentiometer
                        MemoryLocation1 = &HA4

                        Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            HighByte = Data2
                            LowByte = Data3
                        Else
                            Get_Zero_Potentiometer = "Error"
                            Exit Function
                        End If

                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Get_Zero_Potentiometer = "Error"
                        Exit Function

                End Select

            Else
                Get_Zero_Potentiometer = "Error"
                Exit Function
            End If

            ' For example, Data2 = 0 and Data3 = 128 return "128", while Data2 = 1 and Data3 = 0
            ' return "256".
            Get_Zero_Potentiometer = (HighByte * 256) + (LowByte * 1)

        End If

    End Function

    ''' <summary>
    ''' Reads the 16-bit value at EEPROM address &amp;HA6 for board type 16. It uses the same
    ''' high/low byte assembly and early-exit pattern as the other potentiometer getters.
    ''' </summary>
    Function Get_Span_1_Potentiometer(DeviceHandle As IntPtr, Optional ByVal ChannelNumber As Byte = 0) As String

        If _VirtualMode = True Then

            Get_Span_1_Potentiometer = 0

        Else

            _ErrorDescription = ""
            Get_Span_1_Potentiometer = ""

            'get type of board
            Get_Version_of_Board(DeviceHandle)
            If WriteStatus = "Finished" And ReadStatus = "Finished" Then

                Select Case TypeofBoardValue

                    Case 16

                        'get span 1 potentiometer
                        MemoryLocation1 = &HA6

                        Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            HighByte = Data2
                            LowByte = Data3
                        Else
                            Get_Span_1_Potentiometer = "Error"
                            Exit Function
                        End If

                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Get_Span_1_Potentiometer = "Error"
                        Exit Function

                End Select

            Else
                Get_Span_1_Potentiometer = "Error"
                Exit Function
            End If

            ' Runs only when the read finished, so HighByte and LowByte hold this read's bytes
            ' rather than stale ones.
            Get_Span_1_Potentiometer = (HighByte * 256) + (LowByte * 1)

        End If

    End Function

    ''' <summary>
    ''' Reads the 16-bit value at EEPROM address &amp;HA8 for board type 16, the last of the
    ''' consecutive calibration addresses starting at &amp;H98.
    ''' </summary>
    Function Get_Span_2_Potentiometer(DeviceHandle As IntPtr, Optional ByVal ChannelNumber As Byte = 0) As String

        If _VirtualMode = True Then

            Get_Span_2_Potentiometer = 0

        Else

            _ErrorDescription = ""
            Get_Span_2_Potentiometer = ""

            'get type of board
            Get_Version_of_Board(DeviceHandle)
            If WriteStatus = "Finished" And ReadStatus = "Finished" Then

                Select Case TypeofBoardValue

                    Case 16

                        'get span 2 potentiometer
                        MemoryLocation1 = &HA8

                        Read_EEPROM_Register(DeviceHandle, MemoryLocation1)
                        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                            HighByte = Data2
                            LowByte = Data3
                        Else
                            Get_Span_2_Potentiometer = "Error"
                            Exit Function
                        End If

                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Get_Span_2_Potentiometer = "Error"
                        Exit Function

                End Select

            Else
                Get_Span_2_Potentiometer = "Error"
                Exit Function
            End If

            ' For example, Data2 = 2 and Data3 = 16 give 2 × 256 + 16 = 528.
            Get_Span_2_Potentiometer = (HighByte * 256) + (LowByte * 1)

        End If

    End Function

    ''' <summary>
    ''' Returns the average setting. Unlike the calibration getters, it accepts many board types and
    ''' reads address &amp;H23 with Read_Memory_Register instead of Read_EEPROM_Register. Board type
    ''' 0 short-circuits to "0" without any read.
    ''' </summary>
    Function Get_Average_Setting(DeviceHandle As IntPtr, Optional ByVal ChannelNumber As Byte = 0) As String

        If _VirtualMode = True Then

            ' Virtual mode returns the stored virtual value rather than a fixed 0.
            Get_Average_Setting = VirtualAverageSetting

        Else

            _ErrorDescription = ""

            Get_Average_Setting = ""

            'get type of board
            Get_Version_of_Board(DeviceHandle)
            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Select Case TypeofBoardValue

                    ' Board type 0 returns "0" without a register read.
                    Case 0
                        Get_Average_Setting = 0
                        Exit Function

                    ' These types only select the address here. The actual read happens after the
                    ' Select, so adding a type to this list is enough to enable it.
                    Case 1, 2, 3, 4, 6, 7, 8, 9, 11, 12, 13, 14, 16, 17, 18, 19
                        'get average setting
                        MemoryLocation1 = &H23

                    ' Type 5, type 10, types above 19, and 255 from a failed version read all land
                    ' here.
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Get_Average_Setting = "Error"
                        Exit Function

                End Select

            Else
                Get_Average_Setting = "Error"
                Exit Function

            End If

            ' Only the listed board types reach this read, since every other path has exited.
            ' MemoryLocation1 is therefore always &H23 at this point.
            Read_Memory_Register(DeviceHandle, MemoryLocation1)
            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                ' Only Data2 is returned from this read, unlike the EEPROM getters, which use
                ' Data3.
                Get_Average_Setting = Data2
            Else
                Get_Average_Setting = "Error"
            End If

            Exit Function

        End If

    End Function

#End Region

#Region "Version of Board"

    Private Sub Get_Version_of_Board(DeviceHandle As IntPtr)

        ' In virtual mode the status strings are not touched. Callers return before calling this
        ' in virtual mode, so that path does not depend on them.
        If _VirtualMode Then

            Type_of_Board_Setting = VirtualTypeOfBoard
            Hardware_Version_Setting = VirtualHardwareVersion
            Firmware_Version_Setting = VirtualFirmwareVersion
            Firmware_Year_Setting = VirtualFirmwareYear
            Firmware_Month_Setting = VirtualFirmwareMonth
            TypeofBoardValue = VirtualTypeOfBoard

            Exit Sub

        End If

        ' Clearing every field first ensures that no value from an earlier board survives if
        ' Version_of_Board throws or returns partway.
        _ErrorDescription = ""
        Type_of_Board_Setting = ""
        Hardware_Version_Setting = ""
        Firmware_Version_Setting = ""
        Firmware_Year_Setting = ""
        Firmware_Month_Setting = ""
        TypeofBoardValue = 0

        ' Version_of_Board performs the exchange and leaves the four response bytes in Data1 to
        ' Data4.
        Version_of_Board(DeviceHandle)
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
            Type_of_Board_Setting = Data1
            Hardware_Version_Setting = Data2
            Firmware_Version_Setting = Data3
            ' The high nibble of Data4 is the year field. For example, Data4 = &H37 gives (&H37
            ' And &HF0) = &H30 = 48, and 48 / 16 = 3. The "/" is floating division but is exact,
            ' because the low bits are masked off.
            Firmware_Year_Setting = (Data4 And &HF0) / 16
            ' The low nibble is the month field; the same Data4 = &H37 gives 7.
            Firmware_Month_Setting = (Data4 And &HF)
            TypeofBoardValue = Data1
        Else
            Type_of_Board_Setting = "Error"
            Hardware_Version_Setting = "Error"
            Firmware_Version_Setting = "Error"
            Firmware_Year_Setting = "Error"
            Firmware_Month_Setting = "Error"
            ' 255 is not in any Case list in this class, so a board-type check that still runs
            ' after a failure rejects the board.
            TypeofBoardValue = 255
        End If

    End Sub

    ''' <summary>
    ''' Returns Data1 from a fresh Version_of_Board call. It bypasses Get_Version_of_Board, so the
    ''' *_Setting fields and TypeofBoardValue are not refreshed on success.
    ''' </summary>
    Function Get_Type_of_Board(DeviceHandle As IntPtr) As String

        If _VirtualMode = True Then

            Get_Type_of_Board = VirtualTypeOfBoard

        Else
            _ErrorDescription = ""
            Get_Type_of_Board = ""

            Version_of_Board(DeviceHandle)
            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Get_Type_of_Board = Data1
            Else
                Get_Type_of_Board = "Error"
                ' Only this getter marks the cached type setting as "Error"; the other four leave
                ' the settings untouched on failure.
                Type_of_Board_Setting = "Error"
            End If

        End If

    End Function

    ''' <summary>
    ''' Returns Data2 from a fresh version query, the same byte Get_Version_of_Board stores as the
    ''' hardware version.
    ''' </summary>
    Function Get_Hardware_Version(DeviceHandle As IntPtr) As String

        If _VirtualMode = True Then

            Get_Hardware_Version = VirtualHardwareVersion

        Else

            _ErrorDescription = ""
            Get_Hardware_Version = ""

            Version_of_Board(DeviceHandle)
            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Get_Hardware_Version = Data2
            Else
                Get_Hardware_Version = "Error"
            End If

        End If

    End Function

    ''' <summary>
    ''' Returns Data3 from a fresh version query, the byte Get_Version_of_Board stores as the
    ''' firmware version.
    ''' </summary>
    Function Get_Firmware_Version(DeviceHandle As IntPtr) As String

        If _VirtualMode = True Then

            Get_Firmware_Version = VirtualFirmwareVersion

        Else

            _ErrorDescription = ""
            Get_Firmware_Version = ""

            Version_of_Board(DeviceHandle)
            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Get_Firmware_Version = Data3
            Else
                Get_Firmware_Version = "Error"
            End If

        End If

    End Function

    ''' <summary>
    ''' Returns the high nibble of Data4 from a fresh version query, decoded exactly as in
    ''' Get_Version_of_Board, so the two always agree for the same response.
    ''' </summary>
    Function Get_Firmware_Year(DeviceHandle As IntPtr) As String

        If _VirtualMode = True Then

            Get_Firmware_Year = VirtualFirmwareYear

        Else

            _ErrorDescription = ""
            Get_Firmware_Year = ""

            Version_of_Board(DeviceHandle)
            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                ' The result has a range of 0–15. For example, Data4 = &HC5 gives &HC0 / 16 = 12.
                Get_Firmware_Year = (Data4 And &HF0) / 16
            Else
                Get_Firmware_Year = "Error"
            End If

        End If

    End Function

    ''' <summary>
    ''' Returns the low nibble of Data4 from a fresh version query, with a range of 0–15.
    ''' </summary>
    Function Get_Firmware_Month(DeviceHandle As IntPtr) As String

        If _VirtualMode = True Then

            Get_Firmware_Month = VirtualFirmwareMonth

        Else

            _ErrorDescription = ""
            Get_Firmware_Month = ""

            Version_of_Board(DeviceHandle)
            If WriteStatus = "Finished" And ReadStatus = "Finished" Then
                Get_Firmware_Month = (Data4 And &HF)
            Else
                Get_Firmware_Month = "Error"
            End If

        End If

    End Function

#End Region

#Region "Real-Time Commands"

    ''' <summary>
    ''' Sends the one-byte command &amp;H60 to board type 5 or 10 and waits for the reply. It
    ''' returns "0" once both write and read finish, or "Error" otherwise. The Change_* methods
    ''' below differ only in the command byte.
    ''' </summary>
    Function Change_Battery_Enter(DeviceHandle As IntPtr) As String

        If _VirtualMode = True Then

            Change_Battery_Enter = 0

        Else

            _ErrorDescription = ""
            Change_Battery_Enter = ""

            'get type of board
            Get_Version_of_Board(DeviceHandle)

            If WriteStatus = "Finished" And ReadStatus = "Finished" Then

                Select Case TypeofBoardValue

                    ' An empty case body lets types 5 and 10 fall through to the send below. Every
                    ' other type exits with "Error".
                    Case 5, 10
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Change_Battery_Enter = "Error"
                        Exit Function

                End Select

            Else
                Change_Battery_Enter = "Error"
                Exit Function
            End If

            ' Points the FTD2XX layer at this device so that WritePacket and ReadPacket use it.
            FTD2XX._FT_Handle = DeviceHandle
            ' The packet number is advanced before the packet fields are built, and the reply
            ' fields below copy the new value.
            NextPacketNumber()

            PacketNumber = PacketNumber
            ' Each packet is four bytes: a packet number, a size, a command and the end marker
            ' &HAA.
            PacketSize = 4
            Command = &H60
            EndOfPacket = &HAA

            ' These reply fields are loaded before the read: the same packet number as the one
            ' just sent, a size of 4 and command value 1.
            PacketNumberReceived = PacketNumber
            PacketSizeReceived = 4
            CommandReceived = 1

            ' A failed write returns "Error" before any read is attempted.
            WritePacket(False)
            If WriteStatus <> "Finished" Then
                Change_Battery_Enter = "Error"
                Exit Function
            End If

            ' The read runs only after a finished write, and its status alone decides the result.
            ReadPacket(50)
            If ReadStatus <> "Finished" Then
                Change_Battery_Enter = "Error"
                Exit Function
            End If

            ' Success returns "0"; no data from the reply is returned.
            Change_Battery_Enter = 0

        End If

    End Function

    ''' <summary>
    ''' Same exchange as Change_Battery_Enter, but with command byte &amp;H61, for board types 5 and
    ''' 10.
    ''' </summary>
    Function Change_Tare_Up(DeviceHandle As IntPtr) As String

        If _VirtualMode = True Then

            Change_Tare_Up = 0

        Else

            _ErrorDescription = ""
            Change_Tare_Up = ""

            'get type of board
            Get_Version_of_Board(DeviceHandle)

            If WriteStatus = "Finished" And ReadStatus = "Finished" Then

                Select Case TypeofBoardValue

                    Case 5, 10
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Change_Tare_Up = "Error"
                        Exit Function

                End Select

            Else
                Change_Tare_Up = "Error"
                Exit Function
            End If

            FTD2XX._FT_Handle = DeviceHandle
            NextPacketNumber()

            PacketNumber = PacketNumber
            PacketSize = 4
            ' Only this byte differs from the other real-time commands; packet size, end marker
            ' and reply fields are identical.
            Command = &H61
            EndOfPacket = &HAA

            PacketNumberReceived = PacketNumber
            PacketSizeReceived = 4
            CommandReceived = 1

            WritePacket(False)
            If WriteStatus <> "Finished" Then
                Change_Tare_Up = "Error"
                Exit Function
            End If

            ReadPacket(50)
            If ReadStatus <> "Finished" Then
                Change_Tare_Up = "Error"
                Exit Function
            End If

            Change_Tare_Up = 0

        End If

    End Function

    ''' <summary>
    ''' Same exchange as Change_Battery_Enter, but with command byte &amp;H62, for board types 5 and
    ''' 10.
    ''' </summary>
    Function Change_Display_Back(DeviceHandle As IntPtr) As String

        If _VirtualMode = True Then

            Change_Display_Back = 0

        Else

            _ErrorDescription = ""
            Change_Display_Back = ""

            'get type of board
            Get_Version_of_Board(DeviceHandle)

            If WriteStatus = "Finished" And ReadStatus = "Finished" Then

                Select Case TypeofBoardValue

                    Case 5, 10
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Change_Display_Back = "Error"
                        Exit Function

                End Select

            Else
                Change_Display_Back = "Error"
                Exit Function
            End If

            FTD2XX._FT_Handle = DeviceHandle
            NextPacketNumber()

            PacketNumber = PacketNumber
            PacketSize = 4
            ' Command &H62 follows &H60 and &H61 in the consecutive range these commands use.
            Command = &H62
            EndOfPacket = &HAA

            PacketNumberReceived = PacketNumber
            PacketSizeReceived = 4
            CommandReceived = 1

            WritePacket(False)
            If WriteStatus <> "Finished" Then
                Change_Display_Back = "Error"
                Exit Function
            End If

            ReadPacket(50)
            If ReadStatus <> "Finished" Then
                Change_Display_Back = "Error"
                Exit Function
            End If

            Change_Display_Back = 0

        End If

    End Function

    ''' <summary>
    ''' Same exchange as Change_Battery_Enter, but with command byte &amp;H63, for board types 5 and
    ''' 10.
    ''' </summary>
    Function Change_Reset_Left(DeviceHandle As IntPtr) As String

        If _VirtualMode = True Then

            Change_Reset_Left = 0

        Else

            _ErrorDescription = ""
            Change_Reset_Left = ""

            'get type of board
            Get_Version_of_Board(DeviceHandle)

            If WriteStatus = "Finished" And ReadStatus = "Finished" Then

                Select Case TypeofBoardValue

                    Case 5, 10
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Change_Reset_Left = "Error"
                        Exit Function

                End Select

            Else
                Change_Reset_Left = "Error"
                Exit Function
            End If

            FTD2XX._FT_Handle = DeviceHandle
            NextPacketNumber()

            PacketNumber = PacketNumber
            PacketSize = 4
            ' Command &H63; as in the other commands, any board type other than 5 or 10 never
            ' reaches this line.
            Command = &H63
            EndOfPacket = &HAA

            PacketNumberReceived = PacketNumber
            PacketSizeReceived = 4
            CommandReceived = 1

            WritePacket(False)
            If WriteStatus <> "Finished" Then
                Change_Reset_Left = "Error"
                Exit Function
            End If

            ReadPacket(50)
            If ReadStatus <> "Finished" Then
                Change_Reset_Left = "Error"
                Exit Function
            End If

            Change_Reset_Left = 0

        End If

    End Function

    ''' <summary>
    ''' Same exchange as Change_Battery_Enter, but with command byte &amp;H64, the last of the five
    ''' real-time commands.
    ''' </summary>
    Function Change_Menu(DeviceHandle As IntPtr) As String

        If _VirtualMode = True Then

            Change_Menu = 0

        Else

            _ErrorDescription = ""
            Change_Menu = ""

            'get type of board
            Get_Version_of_Board(DeviceHandle)

            If WriteStatus = "Finished" And ReadStatus = "Finished" Then

                Select Case TypeofBoardValue

                    Case 5, 10
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Change_Menu = "Error"
                        Exit Function

                End Select

            Else
                Change_Menu = "Error"
                Exit Function
            End If

            FTD2XX._FT_Handle = DeviceHandle
            NextPacketNumber()

            PacketNumber = PacketNumber
            PacketSize = 4
            ' Command &H64; the reply is read into the same fields as for the other commands.
            Command = &H64
            EndOfPacket = &HAA

            PacketNumberReceived = PacketNumber
            PacketSizeReceived = 4
            CommandReceived = 1

            WritePacket(False)
            If WriteStatus <> "Finished" Then
                Change_Menu = "Error"
                Exit Function
            End If

            ReadPacket(50)
            If ReadStatus <> "Finished" Then
                Change_Menu = "Error"
                Exit Function
            End If

            Change_Menu = 0

        End If

    End Function

#End Region

#End Region

End Class
