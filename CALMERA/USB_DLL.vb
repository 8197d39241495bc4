' Sends configuration commands to a board and waits for its acknowledgement. Most setters follow
' one sequence: in virtual mode return "0" at once; range-check the argument; query the board
' through Get_Version_of_Board and reject unsupported types; store the handle in _FT_Handle; take
' a fresh packet number; fill the shared packet fields; then call WritePacket and ReadPacket.
' Set_Sensitivity instead combines values it reads back and writes them to a register. The packet
' fields, the expected-reply fields and the WriteStatus/ReadStatus strings are class-level state
' shared by all these methods, so calls on one instance must not overlap. Results come back as the
' String "0" on success or "Error", with the reason left in _ErrorDescription when one is set.
Partial Public Class USB_DLL

    ''' <summary>
    ''' Outgoing packet fields, filled by each setter just before WritePacket. The PacketSize values
    ''' match a count of packet number, size, command, an optional channel byte, the data bytes and
    ''' the 170 end marker. For example, a channel packet with three data bytes is 8 and the same
    ''' packet without a channel byte is 7.
    ''' </summary>
    Private PacketSize As Byte
    Private Channel As Byte
    Private Command As Byte
    Private EndOfPacket As Byte

    ''' <summary>
    ''' The reply the setter expects next. It carries the same packet number and 4 bytes, with
    ''' command 1 for a plain acknowledgement or &amp;H45 for the second reply of the two-stage
    ''' commands.
    ''' </summary>
    Private PacketNumberReceived As Byte
    Private PacketSizeReceived As Byte
    Private CommandReceived As Byte

    ''' <summary>
    ''' Up to three payload bytes for the outgoing packet. Setters that send fewer leave the unused
    ''' ones holding whatever an earlier call put there.
    ''' </summary>
    Private Data1 As Byte
    Private Data2 As Byte
    Private Data3 As Byte

    ''' <summary>
    ''' Compared against "Finished" after each exchange; any other value is treated as failure.
    ''' </summary>
    Private ReadStatus As String
    Private WriteStatus As String

    ''' <summary>
    ''' Working values kept as Strings. PGA_Setting and BridgeResistance are used in arithmetic,
    ''' where VB converts them to numbers. TypeofBoardValue decides which commands a board accepts
    ''' and which packet layout is built.
    ''' </summary>
    Private PGA_Setting As String
    Private Sampling_Rate_Setting As String
    Private TypeofBoardValue As Integer
    Private Sensitivity As String
    Private BridgeResistance As String
    Private NumberOfLoadingPoints As String
    Private VoltageOutput As String

    ''' <summary>
    ''' MemoryLocation1 is the address passed to Get_ADC_Configuration. HighByte, MiddleByte and
    ''' LowByte carry the loading point and the 16-bit load value into Data1 to Data3.
    ''' </summary>
    Private MemoryLocation1 As Byte
    Private HighByte As Byte
    Private MiddleByte As Byte
    Private LowByte As Byte


    Public Function Set_Load_of_Loading_Point(ByVal DeviceHandle As IntPtr, ByVal LoadingPoint As Integer, ByVal LoadValue As Integer, Optional ByVal ChannelNumber As Byte = 0) As String
        'InputData1: LoadingPoint
        'InputData2: LoadValue

        If _VirtualMode Then
            ' No device is touched in virtual mode. The Integer 0 becomes the String "0", the same
            ' success value a real exchange returns, and _ErrorDescription is not cleared on this
            ' path.
            Set_Load_of_Loading_Point = 0
            Exit Function
        End If
        _ErrorDescription = ""

        Set_Load_of_Loading_Point = ""

        ' LoadingPoint must fit one byte. A value out of range returns "Error" before any device
        ' traffic.
        If LoadingPoint >= 0 And LoadingPoint <= 255 Then
            HighByte = LoadingPoint
        Else
            _ErrorDescription = "Invalid Loading Point"
            Set_Load_of_Loading_Point = "Error"
            Exit Function
        End If

        ' Splits the load into a high and a low byte: 1000 gives MiddleByte 1000 \ 256 = 3 and
        ' LowByte 1000 Mod 256 = 232.
        If LoadValue >= 0 And LoadValue <= 65535 Then
            MiddleByte = LoadValue \ 256
            LowByte = LoadValue Mod 256
        Else
            _ErrorDescription = "Invalid Load Value"
            Set_Load_of_Loading_Point = "Error"
            Exit Function
        End If

        ' The board is queried first and its result is judged through the shared WriteStatus and
        ' ReadStatus. The later WritePacket and ReadPacket reuse those same fields, so this check
        ' has to happen before the command is built.
        Get_Version_of_Board(DeviceHandle)
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
            Select Case TypeofBoardValue
                ' This case is empty: types 0 to 14 and 16 to 19 simply continue, while 15 and
                ' anything else are rejected.
                Case 0 To 14, 16 To 19
                Case Else
                    _ErrorDescription = "Invalid Type of Board"
                    Set_Load_of_Loading_Point = "Error"
                    Exit Function
            End Select
        Else
            Set_Load_of_Loading_Point = "Error"
            Exit Function
        End If

        ' WritePacket and ReadPacket take no handle argument, so the handle is stored in the
        ' shared field before they run.
        _FT_Handle = DeviceHandle

        ' A new packet number is taken before the fields are filled. The reply is then matched
        ' against it through PacketNumberReceived.
        NextPacketNumber()

        Select Case TypeofBoardValue
            Case 9, 18  '2000 board
                PacketNumber = PacketNumber
                ' Channel layout of 8 bytes. Command 53 is the other branch's 37 plus 16; the same
                ' offset holds for every setter that branches on types 9 and 18.
                PacketSize = 8
                Command = 53
                Channel = ChannelNumber
                Data1 = HighByte
                Data2 = MiddleByte
                Data3 = LowByte
                EndOfPacket = 170

                ' Expects a 4-byte acknowledgement that carries the same packet number and command
                ' 1.
                PacketNumberReceived = PacketNumber
                PacketSizeReceived = 4
                CommandReceived = 1

                ' True selects the layout that includes a channel byte, and only this branch
                ' assigns Channel.
                WritePacket(True)
            Case Else
                PacketNumber = PacketNumber
                ' One byte shorter than the channel layout because no channel byte is included.
                PacketSize = 7
                Command = 37
                Data1 = HighByte
                Data2 = MiddleByte
                Data3 = LowByte
                EndOfPacket = 170

                PacketNumberReceived = PacketNumber
                PacketSizeReceived = 4
                CommandReceived = 1

                WritePacket(False)
        End Select

        ' A failed write returns before the read, so no reply is consumed.
        If WriteStatus <> "Finished" Then
            Set_Load_of_Loading_Point = "Error"
            Exit Function
        End If

        ' Most setters pass 300 to ReadPacket. The ADC setters pass 2000, and the second reply of
        ' the two-stage commands gets 3000.
        ReadPacket(300)
        If ReadStatus <> "Finished" Then
            Set_Load_of_Loading_Point = "Error"
            Exit Function
        End If

        ' Success is reported as "0"; the empty string set at the start is only a placeholder.
        Set_Load_of_Loading_Point = 0

    End Function

    Public Function Set_Sensor_Configuration(ByVal DeviceHandle As IntPtr, ByVal SensorConfiguration As Integer, Optional ByVal ChannelNumber As Byte = 0) As String

        If _VirtualMode Then
            Set_Sensor_Configuration = 0
            Exit Function
        End If
        _ErrorDescription = ""

        Set_Sensor_Configuration = ""

        ' The configuration travels as the single Data1 byte, so it must fit 0 to 255.
        If SensorConfiguration < 0 Or SensorConfiguration > 255 Then
            _ErrorDescription = "Invalid Sensor Configuration"
            Set_Sensor_Configuration = "Error"
            Exit Function
        End If

        Get_Version_of_Board(DeviceHandle)
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
            Select Case TypeofBoardValue
                Case 0 To 14, 16 To 19
                Case Else
                    _ErrorDescription = "Invalid Type of Board"
                    Set_Sensor_Configuration = "Error"
                    Exit Function
            End Select
        Else
            Set_Sensor_Configuration = "Error"
            Exit Function
        End If


        _FT_Handle = DeviceHandle

        NextPacketNumber()

        Select Case TypeofBoardValue
            Case 9, 18  '2000 board
                PacketNumber = PacketNumber
                ' Six bytes with the channel byte, one more than the 5-byte layout below. Command
                ' 54 is 38 plus 16.
                PacketSize = 6
                Command = 54
                Channel = ChannelNumber
                Data1 = SensorConfiguration
                EndOfPacket = 170

                PacketNumberReceived = PacketNumber
                PacketSizeReceived = 4
                CommandReceived = 1

                WritePacket(True)
            Case Else
                PacketNumber = PacketNumber
                PacketSize = 5
                Command = 38
                Data1 = SensorConfiguration
                EndOfPacket = 170

                PacketNumberReceived = PacketNumber
                PacketSizeReceived = 4
                CommandReceived = 1

                WritePacket(False)
        End Select

        If WriteStatus <> "Finished" Then
            Set_Sensor_Configuration = "Error"
            Exit Function
        End If

        ReadPacket(300)
        If ReadStatus <> "Finished" Then
            Set_Sensor_Configuration = "Error"
            Exit Function
        End If

        Set_Sensor_Configuration = 0

    End Function

    Public Function Set_Load_Switch(ByVal DeviceHandle As IntPtr, ByVal SimulatedLoad As Integer, Optional ByVal ChannelNumber As Byte = 0) As String
        If _VirtualMode Then
            Set_Load_Switch = 0
            Exit Function
        End If
        _ErrorDescription = ""

        Set_Load_Switch = ""

        ' The simulated-load value is sent as one data byte.
        If SimulatedLoad < 0 Or SimulatedLoad > 255 Then
            _ErrorDescription = "Invalid Simulated Load"
            Set_Load_Switch = "Error"
            Exit Function
        End If

        Get_Version_of_Board(DeviceHandle)
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
            Select Case TypeofBoardValue
                ' This board list is narrower than the other setters' lists: only 0 to 6, 10 to 13
                ' and 16 pass. Types 9 and 18 are rejected, so only the short layout without a
                ' channel byte is built below.
                Case 0 To 6, 10, 12 To 13, 16, 11
                Case Else
                    _ErrorDescription = "Invalid Type of Board"
                    Set_Load_Switch = "Error"
                    Exit Function
            End Select
        Else
            Set_Load_Switch = "Error"
            Exit Function
        End If


        _FT_Handle = DeviceHandle

        NextPacketNumber()

        PacketNumber = PacketNumber
        ' Always uses the 5-byte layout with command 39 and leaves Channel unassigned.
        PacketSize = 5
        Command = 39
        Data1 = SimulatedLoad
        EndOfPacket = 170

        PacketNumberReceived = PacketNumber
        PacketSizeReceived = 4
        CommandReceived = 1

        WritePacket(False)

        If WriteStatus <> "Finished" Then
            Set_Load_Switch = "Error"
            Exit Function
        End If

        ReadPacket(300)
        If ReadStatus <> "Finished" Then
            Set_Load_Switch = "Error"
            Exit Function
        End If

        Set_Load_Switch = 0

    End Function

    Public Function Set_Number_of_Loading_Points(ByVal DeviceHandle As IntPtr, ByVal NumberOfLoadingPoints As Integer, Optional ByVal ChannelNumber As Byte = 0) As String
        If _VirtualMode Then
            Set_Number_of_Loading_Points = 0
            Exit Function
        End If
        _ErrorDescription = ""

        Set_Number_of_Loading_Points = ""

        ' The count must fit the single data byte.
        If NumberOfLoadingPoints < 0 Or NumberOfLoadingPoints > 255 Then
            _ErrorDescription = "Invalid Number Of Loading Points"
            Set_Number_of_Loading_Points = "Error"
            Exit Function
        End If

        Get_Version_of_Board(DeviceHandle)
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
            Select Case TypeofBoardValue
                Case 0 To 14, 16 To 19
                Case Else
                    _ErrorDescription = "Invalid Type of Board"
                    Set_Number_of_Loading_Points = "Error"
                    Exit Function
            End Select
        Else
            Set_Number_of_Loading_Points = "Error"
            Exit Function
        End If


        _FT_Handle = DeviceHandle

        NextPacketNumber()

        Select Case TypeofBoardValue
            Case 9, 18  '2000 board
                PacketNumber = PacketNumber
                PacketSize = 6
                ' Command 56 is 40 plus 16 for the channel layout.
                Command = 56
                Channel = ChannelNumber
                Data1 = NumberOfLoadingPoints
                EndOfPacket = 170

                PacketNumberReceived = PacketNumber
                PacketSizeReceived = 4
                CommandReceived = 1

                WritePacket(True)
            Case Else
                PacketNumber = PacketNumber
                PacketSize = 5
                Command = 40
                Data1 = NumberOfLoadingPoints
                EndOfPacket = 170

                PacketNumberReceived = PacketNumber
                PacketSizeReceived = 4
                CommandReceived = 1

                WritePacket(False)
        End Select

        If WriteStatus <> "Finished" Then
            Set_Number_of_Loading_Points = "Error"
            Exit Function
        End If

        ReadPacket(300)
        If ReadStatus <> "Finished" Then
            Set_Number_of_Loading_Points = "Error"
            Exit Function
        End If

        Set_Number_of_Loading_Points = 0

    End Function

    ''' <summary>
    '''Set ADC Configuration. </br>
    '''<b></b></ br>
    '''Inputs:  </br>
    '''    DeviceHandle (IntPtr): The handle of the board which you want to send data.  You can get the devices' handle using the Get_Device_Handle function. </br>
    '''    SamplingRate (Byte): The desired sampling rate setting (0 to 15).   </br>
    '''    ChannelNumber (Byte, Optional): This input is used to specify the channel number.  If not included, channel = 0. </br>
    ''' Returns:  </br>
    ''' "0" (String, Zero): Set ADC Configuration was successful. </br>
    ''' "Error" (String, Capitalized Word Error) Set ADC Configuration failed.  Function will set DLL's _ErrorDescription property.  This can be retrieved through the Get_ErrorDescription function.
    ''' </summary>
    Public Function Set_ADC_Configuration(ByVal DeviceHandle As IntPtr, ByVal SamplingRate As Byte, Optional ByVal ChannelNumber As Byte = 0) As String        'Set_ADC_Configuration

        If _VirtualMode Then
            ' In virtual mode the requested rate is kept in VirtualSamplingRate instead of being
            ' sent.
            VirtualSamplingRate = SamplingRate
            Set_ADC_Configuration = 0
            Exit Function
        End If
        _ErrorDescription = ""

        Set_ADC_Configuration = ""

        ' The rate occupies the low 4 bits of the configuration byte, hence the range 0 to 15.
        If SamplingRate < 0 Or SamplingRate > 15 Then
            _ErrorDescription = "Invalid Sampling Rate"
            Set_ADC_Configuration = "Error"
            Exit Function
        End If

        Get_Version_of_Board(DeviceHandle)
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then

            ' Board 12 accepts rates only up to 11, so a larger request is clamped rather than
            ' rejected: 14 becomes 11.
            Select Case TypeofBoardValue
                Case 12
                    If SamplingRate > 11 Then SamplingRate = 11
            End Select

            ' Board 0 uses address 122 and the other accepted boards use 100. Types 5, 10 and 15
            ' are rejected here, although most other setters accept 5 and 10.
            Select Case TypeofBoardValue
                Case 0
                    MemoryLocation1 = 122
                Case 1 To 4, 6 To 9, 11 To 14, 16 To 19
                    MemoryLocation1 = 100
                Case Else
                    _ErrorDescription = "Invalid Type of Board"
                    Set_ADC_Configuration = "Error"
                    Exit Function
            End Select
        Else
            Set_ADC_Configuration = "Error"
            Exit Function
        End If

        _FT_Handle = DeviceHandle


        ' This read must return "Finished" before anything is sent. The byte built below reuses
        ' PGA_Setting, which this method never assigns itself.
        If Get_ADC_Configuration(MemoryLocation1, ChannelNumber) <> "Finished" Then
            Set_ADC_Configuration = "Error"
            Exit Function

        End If

        NextPacketNumber()

        Select Case TypeofBoardValue
            Case 9, 18  '2000 board
                PacketNumber = PacketNumber
                PacketSize = 6
                Command = 57
                Channel = ChannelNumber
                ' The gain goes in the high nibble and the rate in the low nibble. For example,
                ' PGA_Setting "3" with rate 9 gives 3 * 16 + 9 = 57.
                Data1 = PGA_Setting * 16 + SamplingRate
                EndOfPacket = 170

                PacketNumberReceived = PacketNumber
                PacketSizeReceived = 4
                CommandReceived = 1

                WritePacket(True)
            Case Else
                PacketNumber = PacketNumber
                PacketSize = 5
                Command = 41
                Data1 = PGA_Setting * 16 + SamplingRate
                EndOfPacket = 170

                PacketNumberReceived = PacketNumber
                PacketSizeReceived = 4
                CommandReceived = 1

                WritePacket(False)
        End Select

        If WriteStatus <> "Finished" Then
            Set_ADC_Configuration = "Error"
            Exit Function
        End If

        ' The reply is awaited with 2000 rather than the 300 most setters use.
        ReadPacket(2000)
        If ReadStatus <> "Finished" Then
            Set_ADC_Configuration = "Error"
            Exit Function
        End If

        Set_ADC_Configuration = 0
    End Function

    Public Function Set_ADC_Configuration2(ByVal DeviceHandle As IntPtr, ByVal ADCConfiguration As Integer, Optional ByVal ChannelNumber As Byte = 0) As String        'Set_ADC_Configuration
        If _VirtualMode Then
            Set_ADC_Configuration2 = 0
            Exit Function
        End If
        _ErrorDescription = ""

        Set_ADC_Configuration2 = ""

        ' Takes the whole configuration byte at once, whereas Set_ADC_Configuration takes only the
        ' rate and keeps the gain.
        If ADCConfiguration < 0 Or ADCConfiguration > 255 Then
            _ErrorDescription = "Invalid ADC Configuration"
            Set_ADC_Configuration2 = "Error"
            Exit Function
        End If

        Get_Version_of_Board(DeviceHandle)
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
            Select Case TypeofBoardValue
                Case 0 To 11, 13 To 14, 16 To 19
                ' Board 12 only: the byte is split, the rate is clamped and the byte is rebuilt.
                ' For 94, the gain is (94 And 112) / 16 = 5 and the rate 94 And 15 = 14, clamped
                ' to 11, so 5 * 16 + 11 = 91 is sent. The 112 mask drops bit 7, so 200 becomes 72.
                ' This also overwrites the shared PGA_Setting and Sampling_Rate_Setting.
                Case 12
                    PGA_Setting = (ADCConfiguration And 112) / 16
                    Sampling_Rate_Setting = (ADCConfiguration And 15)
                    If Sampling_Rate_Setting > 11 Then Sampling_Rate_Setting = 11
                    ADCConfiguration = PGA_Setting * 16 + Sampling_Rate_Setting
                Case Else
                    _ErrorDescription = "Invalid Type of Board"
                    Set_ADC_Configuration2 = "Error"
                    Exit Function
            End Select
        Else
            Set_ADC_Configuration2 = "Error"
            Exit Function
        End If


        _FT_Handle = DeviceHandle

        NextPacketNumber()

        Select Case TypeofBoardValue
            Case 9, 18  '2000 board
                PacketNumber = PacketNumber
                PacketSize = 6
                Command = 57
                Channel = ChannelNumber
                ' Sent as given, except for the board-12 rebuild above.
                Data1 = ADCConfiguration
                EndOfPacket = 170

                PacketNumberReceived = PacketNumber
                PacketSizeReceived = 4
                CommandReceived = 1

                WritePacket(True)
            Case Else
                PacketNumber = PacketNumber
                PacketSize = 5
                Command = 41
                Data1 = ADCConfiguration
                EndOfPacket = 170

                PacketNumberReceived = PacketNumber
                PacketSizeReceived = 4
                CommandReceived = 1

                WritePacket(False)
        End Select

        If WriteStatus <> "Finished" Then
            Set_ADC_Configuration2 = "Error"
            Exit Function
        End If

        ReadPacket(2000)
        If ReadStatus <> "Finished" Then
            Set_ADC_Configuration2 = "Error"
            Exit Function
        End If

        Set_ADC_Configuration2 = 0
    End Function


    Public Function Set_Average_Setting(ByVal DeviceHandle As IntPtr, ByVal AverageSetting As Integer, Optional ByVal ChannelNumber As Byte = 0) As String
        If _VirtualMode Then
            Set_Average_Setting = 0
            Exit Function
        End If
        _ErrorDescription = ""

        Set_Average_Setting = ""

        If AverageSetting < 0 Or AverageSetting > 255 Then
            _ErrorDescription = "Invalid Average Setting"
            Set_Average_Setting = "Error"
            Exit Function
        End If

        Get_Version_of_Board(DeviceHandle)
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
            Select Case TypeofBoardValue
                ' Board 0 gets "0" at once; no packet is sent.
                Case 0
                    Set_Average_Setting = 0
                    Exit Function
                Case 1 To 14, 16 To 19
                Case Else
                    _ErrorDescription = "Invalid Type of Board"
                    Set_Average_Setting = "Error"
                    Exit Function
            End Select
        Else
            Set_Average_Setting = "Error"
            Exit Function
        End If


        _FT_Handle = DeviceHandle

        NextPacketNumber()

        Select Case TypeofBoardValue
            Case 9, 18  '2000 board
                PacketNumber = PacketNumber
                PacketSize = 6
                ' Command 58 is 42 plus 16 for the channel layout.
                Command = 58
                Channel = ChannelNumber
                Data1 = AverageSetting
                EndOfPacket = 170

                PacketNumberReceived = PacketNumber
                PacketSizeReceived = 4
                CommandReceived = 1

                WritePacket(True)
            Case Else
                PacketNumber = PacketNumber
                PacketSize = 5
                Command = 42
                Data1 = AverageSetting
                EndOfPacket = 170

                PacketNumberReceived = PacketNumber
                PacketSizeReceived = 4
                CommandReceived = 1

                WritePacket(False)
        End Select

        If WriteStatus <> "Finished" Then
            Set_Average_Setting = "Error"
            Exit Function
        End If

        ReadPacket(300)
        If ReadStatus <> "Finished" Then
            Set_Average_Setting = "Error"
            Exit Function
        End If

        Set_Average_Setting = 0

    End Function

    Public Function Set_Voltage_Output(ByVal DeviceHandle As IntPtr, ByVal VoltageOutput As Integer, Optional ByVal ChannelNumber As Byte = 0) As String
        If _VirtualMode Then
            Set_Voltage_Output = 0
            Exit Function
        End If
        _ErrorDescription = ""

        Set_Voltage_Output = ""

        If VoltageOutput < 0 Or VoltageOutput > 255 Then
            _ErrorDescription = "Invalid Voltage Output"
            Set_Voltage_Output = "Error"
            Exit Function
        End If

        Get_Version_of_Board(DeviceHandle)
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
            Select Case TypeofBoardValue
                ' Only types 11 and 14 accept this command, so there is no channel branch.
                Case 11, 14
                Case Else
                    _ErrorDescription = "Invalid Type of Board"
                    Set_Voltage_Output = "Error"
                    Exit Function
            End Select
        Else
            Set_Voltage_Output = "Error"
            Exit Function
        End If


        _FT_Handle = DeviceHandle

        NextPacketNumber()

        PacketNumber = PacketNumber
        PacketSize = 5
        ' Short 5-byte layout with command 43 and the value in Data1.
        Command = 43
        Data1 = VoltageOutput
        EndOfPacket = 170

        PacketNumberReceived = PacketNumber
        PacketSizeReceived = 4
        CommandReceived = 1

        WritePacket(False)

        If WriteStatus <> "Finished" Then
            Set_Voltage_Output = "Error"
            Exit Function
        End If

        ReadPacket(300)
        If ReadStatus <> "Finished" Then
            Set_Voltage_Output = "Error"
            Exit Function
        End If

        Set_Voltage_Output = 0

    End Function

    'Special Command for Board 190002675
    Public Function Set_Digital_Components(ByVal DeviceHandle As IntPtr, ByVal SwitchNumber As Byte, ByVal HighByte As Byte, ByVal LowByte As Byte, Optional ByVal ChannelNumber As Byte = 0) As String
        If _VirtualMode Then
            Set_Digital_Components = 0
            Exit Function
        End If
        _ErrorDescription = ""

        Set_Digital_Components = ""


        ' Only board type 16 is accepted. There is no range check because every input is already a
        ' Byte.
        Get_Version_of_Board(DeviceHandle)
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
            Select Case TypeofBoardValue
                Case 16
                Case Else
                    _ErrorDescription = "Invalid Type of Board"
                    Set_Digital_Components = "Error"
                    Exit Function
            End Select
        Else
            Set_Digital_Components = "Error"
            Exit Function
        End If


        _FT_Handle = DeviceHandle

        NextPacketNumber()

        PacketNumber = PacketNumber
        ' Seven bytes, with the switch number, high byte and low byte as Data1 to Data3. These
        ' HighByte and LowByte are the parameters, which hide the class fields of the same name,
        ' so the fields keep their earlier values.
        PacketSize = 7
        Command = 44
        Data1 = SwitchNumber
        Data2 = HighByte
        Data3 = LowByte
        EndOfPacket = 170

        PacketNumberReceived = PacketNumber
        PacketSizeReceived = 4
        CommandReceived = 1

        WritePacket(False)

        If WriteStatus <> "Finished" Then
            Set_Digital_Components = "Error"
            Exit Function
        End If

        ReadPacket(300)
        If ReadStatus <> "Finished" Then
            Set_Digital_Components = "Error"
            Exit Function
        Else
            ' More queued bytes than the 4-byte acknowledgement are handed to
            ' LoadAdditionalPacket. Otherwise AdditionalPacket is cleared so nothing from an
            ' earlier call is left in it.
            If _FT_RxQ_Bytes > PacketSizeReceived Then
                LoadAdditionalPacket()
            Else
                Array.Clear(AdditionalPacket, 0, AdditionalPacket.Length)
            End If
        End If

        ' Second stage: expects a 4-byte reply with command &H45 (69) and the same packet number,
        ' so a successful call needs two replies.
        PacketNumberReceived = PacketNumber
        PacketSizeReceived = 4
        CommandReceived = &H45
        ' Bytes still queued past 4 go through ReadAdditionalPacket. Otherwise ReadPacket is given
        ' 3000, ten times the acknowledgement's 300.
        If _FT_RxQ_Bytes > PacketSizeReceived Then
            ReadAdditionalPacket()
        Else
            ReadPacket(3000)
        End If

        If ReadStatus <> "Finished" Then
            Set_Digital_Components = "Error"
            Exit Function
        End If

        Set_Digital_Components = 0

    End Function

    'Special Command for Board 190002675
    Public Function Set_Calibration_Mode(ByVal DeviceHandle As IntPtr, ByVal PotentiometerNumber As Byte, ByVal Adjustment As Byte, Optional ByVal ChannelNumber As Byte = 0) As String
        If _VirtualMode Then
            Set_Calibration_Mode = 0
            Exit Function
        End If
        _ErrorDescription = ""

        Set_Calibration_Mode = ""


        ' Only board type 16 is accepted, as in Set_Digital_Components.
        Get_Version_of_Board(DeviceHandle)
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
            Select Case TypeofBoardValue
                Case 16
                Case Else
                    _ErrorDescription = "Invalid Type of Board"
                    Set_Calibration_Mode = "Error"
                    Exit Function
            End Select
        Else
            Set_Calibration_Mode = "Error"
            Exit Function
        End If


        _FT_Handle = DeviceHandle

        NextPacketNumber()

        PacketNumber = PacketNumber
        ' Six bytes: the potentiometer number and adjustment go in Data1 and Data2, and Data3 is
        ' not touched.
        PacketSize = 6
        Command = 45
        Data1 = PotentiometerNumber
        Data2 = Adjustment
        EndOfPacket = 170

        PacketNumberReceived = PacketNumber
        PacketSizeReceived = 4
        CommandReceived = 1

        WritePacket(False)

        If WriteStatus <> "Finished" Then
            Set_Calibration_Mode = "Error"
            Exit Function
        End If

        ReadPacket(300)
        If ReadStatus <> "Finished" Then
            Set_Calibration_Mode = "Error"
            Exit Function
        Else
            'No need to check for more than 4 bytes since potentiometer adjustment will not affect other loading points
        End If

        ' Second stage as in Set_Digital_Components, but always read through ReadPacket(3000) with
        ' no check of queued bytes.
        PacketNumberReceived = PacketNumber
        PacketSizeReceived = 4
        CommandReceived = &H45
        ReadPacket(3000)

        If ReadStatus <> "Finished" Then
            Set_Calibration_Mode = "Error"
            Exit Function
        End If

        Set_Calibration_Mode = 0

    End Function

    Public Function Set_Channel_Configuration(deviceHandle As IntPtr, channelConfiguration As Byte, Optional channelNumber As Byte = 0) As String
        ' Check if virtual mode is enabled
        If _VirtualMode Then
            Return "0" ' Return success status in virtual mode
        End If

        ' Reset error status
        _ErrorDescription = ""

        ' Get the version of the board to determine board type
        Call Get_Version_of_Board(deviceHandle)

        ' Check the board type for compatibility
        If WriteStatus = "Finished" AndAlso ReadStatus = "Finished" Then
            Select Case TypeofBoardValue
                ' Only type 18 is accepted, so the channel layout with command 62 is always built.
                Case 18
                    ' Board type is compatible; continue with the function
                Case Else
                    _ErrorDescription = "Invalid Type of Board"
                    Return "Error" ' Return error status if board type is incompatible
            End Select
        Else
            Return "Error" ' Return error status if board type determination failed
        End If

        ' Assign the device handle to the FTD2XX module
        _FT_Handle = deviceHandle

        ' Obtain the next packet number for communication
        Call NextPacketNumber()

        ' Define packet structure for setting channel configuration
        PacketNumber = PacketNumber
        PacketSize = 6
        Command = 62
        Channel = channelNumber
        Data1 = channelConfiguration
        EndOfPacket = 170 ' End-of-packet marker

        ' Expected response packet
        PacketNumberReceived = PacketNumber
        PacketSizeReceived = 4
        CommandReceived = 1

        ' Write packet to the device
        Call WritePacket(True)

        ' Check if the write operation was successful
        If WriteStatus <> "Finished" Then
            Return "Error" ' Return error status if write operation failed
        End If

        ' Read response packet from the device
        Call ReadPacket(300)

        ' Check if the read operation was successful
        If ReadStatus <> "Finished" Then
            Return "Error" ' Return error status if read operation failed
        End If

        ' Return success status if all operations were successful
        Return "0"
    End Function

    Public Function Set_Sensitivity(ByVal DeviceHandle As IntPtr, ByVal Sensitivity As Integer, Optional ByVal ChannelNumber As Byte = 0) As String        'Set_Sensitivity

        If _VirtualMode Then
            Set_Sensitivity = 0
            Exit Function
        End If
        _ErrorDescription = ""

        Set_Sensitivity = ""

        ' Sensitivity must fit two bits, because it is multiplied by 4 and added to
        ' BridgeResistance to form one value.
        If Sensitivity < 0 Or Sensitivity > 3 Then
            _ErrorDescription = "Invalid Sensitivity"
            Set_Sensitivity = "Error"
            Exit Function
        End If

        Get_Version_of_Board(DeviceHandle)
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
            Select Case TypeofBoardValue
                Case 0
                    ' Board 0 reads the loading-point count and the bridge resistance first,
                    ' because register 120 takes both the combined value and that count. Either
                    ' read returning "Error" stops the call before anything is written.
                    NumberOfLoadingPoints = Get_Number_of_Loading_Points(DeviceHandle, 0) 'Get_Number_of_Loading_Points
                    If NumberOfLoadingPoints = "Error" Then
                        Set_Sensitivity = "Error"
                        Exit Function
                    End If

                    BridgeResistance = Get_Bridge_Resistance(DeviceHandle, 0) 'Get_Bridge_Resistance
                    If BridgeResistance = "Error" Then
                        Set_Sensitivity = "Error"
                        Exit Function
                    End If

                    ' Integer plus String: VB converts BridgeResistance to a number here.
                    ' Sensitivity 2 with resistance "1" gives 2 * 4 + 1 = 9.
                    Write_EEPROM_Register(DeviceHandle, 120, 0 + Sensitivity * 4 + BridgeResistance, NumberOfLoadingPoints) 'Write_EEPROM_Register
                Case 1 To 4, 6 To 8, 11 To 14, 16 To 17, 19
                    BridgeResistance = Get_Bridge_Resistance(DeviceHandle, 0) 'Get_Bridge_Resistance
                    If BridgeResistance = "Error" Then
                        Set_Sensitivity = "Error"
                        Exit Function
                    End If

                    ' The other single-channel boards write register 98, passing 255 together with
                    ' the combined value.
                    Write_EEPROM_Register(DeviceHandle, 98, 255, 0 + Sensitivity * 4 + BridgeResistance) 'Write_EEPROM_Register
                ' Types 9 and 18 read the resistance of the given channel and write through
                ' Write_Channel_Register instead of the EEPROM writer.
                Case 9, 18
                    BridgeResistance = Get_Bridge_Resistance(DeviceHandle, ChannelNumber)
                    If BridgeResistance = "Error" Then
                        Set_Sensitivity = "Error"
                        Exit Function
                    End If

                    Write_Channel_Register(DeviceHandle, ChannelNumber, 98, 0 + Sensitivity * 4 + BridgeResistance)
                Case Else
                    _ErrorDescription = "Invalid Type of Board"
                    Set_Sensitivity = "Error"
                    Exit Function
            End Select
        Else
            Set_Sensitivity = "Error"
            Exit Function
        End If

        ' The return values of the register writers are not checked. Success is judged by the
        ' shared status fields as they stand after those calls.
        If WriteStatus <> "Finished" Then
            Set_Sensitivity = "Error"
            Exit Function
        ElseIf ReadStatus <> "Finished" Then
            Set_Sensitivity = "Error"
            Exit Function
        End If

        Set_Sensitivity = 0

    End Function

End Class
