' Talks to sensor boards over USB through the FTD2XX wrapper calls, or, when VirtualMode is on,
' skips the hardware and reports success. Open_Device_Connection opens a device by serial number,
' configures it and publishes DeviceHandle. Every later call takes that handle as an argument and
' copies it into the shared _FT_Handle before any traffic. Each setter follows the same order:
' clear _ErrorDescription, read the board type with Get_Version_of_Board, reject types it does not
' handle, advance the packet number, fill the shared packet fields, then WritePacket and
' ReadPacket. Because all methods build requests in the same instance fields, only one request may
' be in progress per instance.
Imports CALMERA.FTD2XX
Imports System
Imports System.Globalization

<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Partial Public Class USB_DLL
    Private Declare Function timeGetTime Lib "winmm.dll" () As Long

    'Declares
    'Date and Time
    Private _CultureInformation As CultureInfo = CultureInfo.CurrentCulture
    ''' <summary>
    ''' Field initializers run in declaration order, so _CultureInformation is already set when the
    ''' CultureInformation property is read here; moving this line above it would read Nothing.
    ''' </summary>
    Private _NumberFormat As NumberFormatInfo = CultureInformation.NumberFormat()
    Private _DateTimeFormat As DateTimeFormatInfo = CultureInformation.DateTimeFormat()
    ''' <summary>
    ''' Date and time are formatted once, when the instance is created, and are not refreshed later,
    ''' including after CultureInformation is changed.
    ''' </summary>
    Private _CurrentDate As String = DateTime.Now.ToString(_DateTimeFormat.LongDatePattern)
    Private _CurrentTime As String = DateTime.Now.ToString(_DateTimeFormat.LongTimePattern)

    'Status and Handle
    Private _DeviceHandle As IntPtr = 0
    ''' <summary>
    ''' Holds the last status code: 0 after success, otherwise the value copied from _FT_Status,
    ''' which GetErrorDescription turns into the text in _ErrorDescription.
    ''' </summary>
    Private _DeviceStatus As Integer = 0

    'Misc
    Private _PacketSent As String = String.Empty
    Private _PacketReceived As String = String.Empty
    Private _ErrorDescription As String = String.Empty


    ''' <summary>
    ''' Text fields exposed through the read-only properties below; callers read them after a call
    ''' that fills them.
    ''' </summary>
    Private _DisplayPage As String = String.Empty
    Private _LCDLine1 As String = String.Empty
    Private _LCDLine2 As String = String.Empty
    Private _LCDLine3 As String = String.Empty
    Private _LCDLine4 As String = String.Empty

    Private _DataLogging_Counter As Integer = 0
    Private _DataLogging_Value1 As Integer = 0
    Private _DataLogging_Value2 As Integer = 0

    ''' <summary>
    ''' Read once, when the arrays below are sized; changing it later does not resize them.
    ''' </summary>
    Private _MaximumNumberOfSamples As Integer = 64
    ''' <summary>
    ''' VB bounds are inclusive, so this is 16 by 4 counters, indexed 0 to 15 and 0 to 3.
    ''' </summary>
    Private _FastDataLoggingCounter(15, 3) As Integer
    ''' <summary>
    ''' Each sample array is 16 by 4 by 65, because the last dimension runs from 0 to
    ''' _MaximumNumberOfSamples, which is 64.
    ''' </summary>
    Private _FastDataLoggingSampleNumber(15, 3, _MaximumNumberOfSamples) As Integer
    Private _FastDataLoggingNumberOfSamples(15, 3, _MaximumNumberOfSamples) As Byte
    Private _FastDataLoggingADCValue(15, 3, _MaximumNumberOfSamples) As Integer
    Private _FastDataLoggingDateAndTime(15, 3, _MaximumNumberOfSamples) As Date

    ''' <summary>
    ''' Inclusive upper bound, so 129 bytes, indexed 0 to 128.
    ''' </summary>
    Private _PageRegister(128) As Byte

    ''' <summary>
    ''' When True, every public method below returns right away without touching _FT_Handle or the
    ''' USB link.
    ''' </summary>
    Private _VirtualMode As Boolean = False
    Private _VirtualSerialNumber As Integer = 123456
    Private VirtualOffsetValue As Integer = &H7FF88A
    Private VirtualFullscaleValue As Integer = &HBF3338
    Private VirtualOffsetLoad As Integer = 0
    Private VirtualFullscaleLoad As Integer = 2
    Private VirtualNumberOfLoadingPoints As Integer = 1
    Private VirtualNormalDataRequest As Integer = &H9F95E1
    ''' <summary>
    ''' Built once at construction from the fields above. CStr writes the request value in decimal,
    ''' followed by four empty fields, then the formatted date and time, and a trailing comma.
    ''' </summary>
    Private VirtualFastDataRequest As String = "1,1," + CStr(VirtualNormalDataRequest) + ",,,," + _CurrentDate + "," + _CurrentTime + ","
    Private VirtualPGASetting As Integer = 7
    Private VirtualSamplingRate As Integer = &H0
    Private VirtualUnitCode As Integer = 34
    Private VirtualDirection As Integer = 0
    Private VirtualShuntValue As Integer = &H2D9396
    Private VirtualDecimalPoint As Integer = 0                    'NoDecimalPoint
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

    'Packet Information
    Private PacketNumber As Byte = &H0

    ''' <summary>
    ''' Matches the largest PacketSize built in these methods, which is 8 for channel boards.
    ''' </summary>
    Private MaximumPacketSize As Integer = 8



    Private DecimalPoint As String


    Private MemoryLocation4 As Byte

    Private TimeStarted As String
    Private TimeStopped As String

    ''' <summary>
    ''' Inclusive bound of 256 gives 257 bytes for each buffer.
    ''' </summary>
    Private PacketFragment(256) As Byte
    Private AdditionalPacket(256) As Byte

    Private ReadFastPacketStopWatch As New Stopwatch

    ''' <summary>
    ''' Changing the culture here does not update _NumberFormat, _DateTimeFormat or the date and
    ''' time strings, which were captured at construction.
    ''' </summary>
    Public Property CultureInformation() As CultureInfo
        Get
            Return _CultureInformation
        End Get
        Set(ByVal Value As CultureInfo)
            _CultureInformation = Value
        End Set
    End Property

    ''' <summary>
    ''' Stays 0 after any failed open. In virtual mode it is the fixed value 123456.
    ''' </summary>
    Public ReadOnly Property DeviceHandle() As IntPtr
        Get
            Return _DeviceHandle
        End Get
    End Property

    Public ReadOnly Property DeviceStatus() As Integer
        Get
            Return _DeviceStatus
        End Get
    End Property

    Public ReadOnly Property PacketSent() As String
        Get
            Return _PacketSent
        End Get
    End Property

    Public ReadOnly Property PacketReceived() As String
        Get
            Return _PacketReceived
        End Get
    End Property

    Public ReadOnly Property ErrorDescription() As String
        Get
            Return _ErrorDescription
        End Get
    End Property

    Public ReadOnly Property DisplayPage() As String
        Get
            Return _DisplayPage
        End Get
    End Property

    Public ReadOnly Property LCDLine1() As String
        Get
            Return _LCDLine1
        End Get
    End Property

    Public ReadOnly Property LCDLine2() As String
        Get
            Return _LCDLine2
        End Get
    End Property

    Public ReadOnly Property LCDLine3() As String
        Get
            Return _LCDLine3
        End Get
    End Property

    Public ReadOnly Property LCDLine4() As String
        Get
            Return _LCDLine4
        End Get
    End Property
    Public ReadOnly Property DataLogging_Counter() As Integer
        Get
            Return _DataLogging_Counter
        End Get
    End Property

    Public ReadOnly Property DataLogging_Value1() As Integer
        Get
            Return _DataLogging_Value1
        End Get
    End Property

    Public ReadOnly Property DataLogging_Value2() As Integer
        Get
            Return _DataLogging_Value2
        End Get
    End Property


    ''' <summary>
    ''' Default property, so an instance indexed as obj(device, output) reads or writes this
    ''' counter. The device index must be 0 to 15 and the output index 0 to 3; anything else throws
    ''' IndexOutOfRangeException from the array.
    ''' </summary>
    Default Public Property FastDataLoggingCounter(ByVal deviceNumber As Integer, ByVal outputNumber As Integer) As Integer
        Get
            Return _FastDataLoggingCounter(deviceNumber, outputNumber)
        End Get
        Set(ByVal Value As Integer)
            _FastDataLoggingCounter(deviceNumber, outputNumber) = Value
        End Set
    End Property
    ''' <summary>
    ''' The sample index may be 0 to 64 inclusive, following the array bounds set from
    ''' _MaximumNumberOfSamples.
    ''' </summary>
    Public ReadOnly Property FastDataLoggingSampleNumber(ByVal deviceNumber As Integer, ByVal outputNumber As Integer, ByVal sampleNumber As Integer) As Integer
        Get
            Return _FastDataLoggingSampleNumber(deviceNumber, outputNumber, sampleNumber)
        End Get
    End Property

    Public ReadOnly Property FastDataLoggingNumberOfSamples(ByVal deviceNumber As Integer, ByVal outputNumber As Integer, ByVal sampleNumber As Integer) As Integer
        Get
            Return _FastDataLoggingNumberOfSamples(deviceNumber, outputNumber, sampleNumber)
        End Get
    End Property

    Public ReadOnly Property FastDataLoggingADCValue(ByVal deviceNumber As Integer, ByVal outputNumber As Integer, ByVal sampleNumber As Integer) As Integer
        Get
            Return _FastDataLoggingADCValue(deviceNumber, outputNumber, sampleNumber)
        End Get
    End Property

    Public ReadOnly Property FastDataLoggingDateAndTime(ByVal deviceNumber As Integer, ByVal outputNumber As Integer, ByVal sampleNumber As Integer) As Date
        Get
            Return _FastDataLoggingDateAndTime(deviceNumber, outputNumber, sampleNumber)
        End Get
    End Property

    Public ReadOnly Property DataHighByte() As Byte
        Get
            Return _DataHighByte
        End Get
    End Property

    Public ReadOnly Property DataLowByte() As Byte
        Get
            Return _DataLowByte
        End Get
    End Property

    Public ReadOnly Property AngleValue() As Integer
        Get
            Return _AngleValue
        End Get
    End Property

    Public ReadOnly Property RPMValue() As Integer
        Get
            Return _RPMValue
        End Get
    End Property

    Public ReadOnly Property DestinationMACAddress1() As Byte
        Get
            Return _DestinationMACAddress1
        End Get
    End Property

    Public ReadOnly Property DestinationMACAddress2() As Byte
        Get
            Return _DestinationMACAddress2
        End Get
    End Property

    Public ReadOnly Property DestinationMACAddress3() As Byte
        Get
            Return _DestinationMACAddress3
        End Get
    End Property

    Public ReadOnly Property DestinationMACAddress4() As Byte
        Get
            Return _DestinationMACAddress4
        End Get
    End Property

    Public ReadOnly Property DestinationMACAddress5() As Byte
        Get
            Return _DestinationMACAddress5
        End Get
    End Property

    Public ReadOnly Property DestinationMACAddress6() As Byte
        Get
            Return _DestinationMACAddress6
        End Get
    End Property

    Public ReadOnly Property DestinationIPAddress1() As Byte
        Get
            Return _DestinationIPAddress1
        End Get
    End Property

    Public ReadOnly Property DestinationIPAddress2() As Byte
        Get
            Return _DestinationIPAddress2
        End Get
    End Property

    Public ReadOnly Property DestinationIPAddress3() As Byte
        Get
            Return _DestinationIPAddress3
        End Get
    End Property

    Public ReadOnly Property DestinationIPAddress4() As Byte
        Get
            Return _DestinationIPAddress4
        End Get
    End Property

    Public ReadOnly Property DestinationPortNumber1() As Byte
        Get
            Return _DestinationPortNumber1
        End Get
    End Property

    Public ReadOnly Property DestinationPortNumber2() As Byte
        Get
            Return _DestinationPortNumber2
        End Get
    End Property

    Public ReadOnly Property SourceMACAddress1() As Byte
        Get
            Return _SourceMACAddress1
        End Get
    End Property

    Public ReadOnly Property SourceMACAddress2() As Byte
        Get
            Return _SourceMACAddress2
        End Get
    End Property

    Public ReadOnly Property SourceMACAddress3() As Byte
        Get
            Return _SourceMACAddress3
        End Get
    End Property

    Public ReadOnly Property SourceMACAddress4() As Byte
        Get
            Return _SourceMACAddress4
        End Get
    End Property

    Public ReadOnly Property SourceMACAddress5() As Byte
        Get
            Return _SourceMACAddress5
        End Get
    End Property

    Public ReadOnly Property SourceMACAddress6() As Byte
        Get
            Return _SourceMACAddress6
        End Get
    End Property

    Public ReadOnly Property SourceIPAddress1() As Byte
        Get
            Return _SourceIPAddress1
        End Get
    End Property

    Public ReadOnly Property SourceIPAddress2() As Byte
        Get
            Return _SourceIPAddress2
        End Get
    End Property

    Public ReadOnly Property SourceIPAddress3() As Byte
        Get
            Return _SourceIPAddress3
        End Get
    End Property

    Public ReadOnly Property SourceIPAddress4() As Byte
        Get
            Return _SourceIPAddress4
        End Get
    End Property

    Public ReadOnly Property SourcePortNumber1() As Byte
        Get
            Return _SourcePortNumber1
        End Get
    End Property

    Public ReadOnly Property SourcePortNumber2() As Byte
        Get
            Return _SourcePortNumber2
        End Get
    End Property

    Public Property VirtualMode() As Boolean
        Get
            Return _VirtualMode
        End Get
        Set(ByVal Value As Boolean)
            _VirtualMode = Value
        End Set
    End Property

    Public ReadOnly Property VirtualSerialNumber() As Integer
        Get
            Return _VirtualSerialNumber
        End Get
    End Property

    ''' <summary>
    ''' Each step checks _FT_Status before the next one runs. On the first failure, _DeviceHandle is
    ''' set to 0, the status is stored, and the error text is filled in. Steps after the open also
    ''' call FTClose, so a device that was opened is never left open after a failed setup. On
    ''' success, the handle and a status of 0 are published.
    ''' </summary>
    Public Sub Open_Device_Connection(ByVal SerialNumber As String)
        ' Virtual mode publishes a fixed non-zero handle so that callers checking for 0 treat the
        ' connection as open.
        If _VirtualMode = True Then
            _DeviceHandle = 123456
            _DeviceStatus = 0
            Exit Sub
        End If

        ' Cleared first so a message from an earlier call is not mistaken for one from this call.
        _ErrorDescription = ""

        FTOpenExBySerialNumber(SerialNumber)

        ' Nothing has been opened yet, so this failure path is the only one that does not call
        ' FTClose.
        If _FT_Status <> 0 Then 'Return  An ErrorCode From The Sub
            _DeviceHandle = 0
            _DeviceStatus = _FT_Status
            _ErrorDescription = GetErrorDescription(_DeviceStatus)
            Exit Sub
        End If

        FTGetDeviceInfo()

        If _FT_Status <> 0 Then 'Return  An ErrorCode From The Sub
            _DeviceHandle = 0
            _DeviceStatus = _FT_Status
            FTClose()
            _ErrorDescription = GetErrorDescription(_DeviceStatus)
            Exit Sub
        End If

        FTGetStatus()

        If _FT_Status <> 0 Then 'Return  An ErrorCode From The Sub
            _DeviceHandle = 0
            _DeviceStatus = _FT_Status
            FTClose()
            _ErrorDescription = GetErrorDescription(_DeviceStatus)
            Exit Sub
        End If

        ' Both timeouts are set to 500 on the newly opened handle before any packet is sent.
        FTSetTimeouts(500, 500)
        If _FT_Status <> 0 Then 'Return  An ErrorCode From The Sub
            _DeviceHandle = 0
            _DeviceStatus = _FT_Status
            FTClose()
            _ErrorDescription = GetErrorDescription(_DeviceStatus)
            Exit Sub
        End If

        FTSetUSBParameters(64, 64)
        If _FT_Status <> 0 Then 'Return  An ErrorCode From The Sub
            _DeviceHandle = 0
            _DeviceStatus = _FT_Status
            FTClose()
            _ErrorDescription = GetErrorDescription(_DeviceStatus)
            Exit Sub
        End If

        ' FTSetLatencyTimer takes no argument and uses the shared _FT_Latency field, so the field
        ' must be set before the call.
        _FT_Latency = 1
        FTSetLatencyTimer()

        If _FT_Status <> 0 Then
            _DeviceHandle = 0
            _DeviceStatus = _FT_Status
            FTClose()
            _ErrorDescription = GetErrorDescription(_DeviceStatus)
            Exit Sub
        End If

        _DeviceHandle = _FT_Handle
        _DeviceStatus = _FT_Status
    End Sub

    ''' <summary>
    ''' Closes the handle passed in, not necessarily _DeviceHandle, and does not reset
    ''' _DeviceHandle. On failure, only the status and the error text are updated.
    ''' </summary>
    Public Sub Close_Device_Connection(ByVal DeviceHandle As IntPtr)
        If _VirtualMode = True Then
            _DeviceStatus = 0
            Exit Sub
        End If

        _ErrorDescription = ""
        _FT_Handle = DeviceHandle

        FTClose()

        If _FT_Status <> 0 Then 'Return  An ErrorCode From The Sub
            _DeviceStatus = _FT_Status
            _ErrorDescription = GetErrorDescription(_DeviceStatus)
            Exit Sub
        End If

        _DeviceStatus = _FT_Status
    End Sub

    ''' <summary>
    ''' Sends the smallest request, a 4-field packet with command 1, and waits for the reply. Like
    ''' the setters, it returns the string "0" on success and "Error" on failure. In virtual mode it
    ''' returns "0" without sending anything.
    ''' </summary>
    Public Function Slave_Activity_Inquiry(ByVal DeviceHandle As IntPtr) As String
        If _VirtualMode = True Then
            Return 0
        End If

        _ErrorDescription = ""
        Slave_Activity_Inquiry = ""

        _FT_Handle = DeviceHandle

        ' Advances the shared packet number before the request is built, so the request and the
        ' expected reply carry the same new number.
        NextPacketNumber()

        PacketNumber = PacketNumber

        ' The size counts the fields assigned: number, size, command and end marker make 4.
        PacketSize = 4
        Command = 1
        EndOfPacket = &HAA

        ' The expected reply fields are filled before the write, so they are already in place when
        ' ReadPacket runs.
        PacketNumberReceived = PacketNumber
        PacketSizeReceived = 4
        CommandReceived = 1

        WritePacket(False)

        If WriteStatus <> "Finished" Then
            Slave_Activity_Inquiry = "Error"
            Exit Function
        End If

        ' This inquiry passes 20 to ReadPacket, where the setters pass 300.
        ReadPacket(20)

        If ReadStatus <> "Finished" Then
            Slave_Activity_Inquiry = "Error"
            Exit Function
        End If

        Slave_Activity_Inquiry = 0
    End Function

    ''' <summary>
    ''' Checks that the number fits in 24 bits and splits it into three bytes. It then reads the
    ''' board type to choose the packet layout and sends the bytes. Example: 123456 gives HighByte
    ''' 123456 \ 65536 = 1; the remainder 57920 \ 256 gives MiddleByte 226; and 123456 Mod 256 gives
    ''' LowByte 64. Check: 1×65536 + 226×256 + 64 = 123456.
    ''' </summary>
    Public Function Set_Sensor_Identification_Number(ByVal DeviceHandle As IntPtr, ByVal SerialNumber As Integer, Optional ByVal ChannelNumber As Byte = 0) As String
        If _VirtualMode = True Then
            Return 0
        End If

        _ErrorDescription = ""
        Set_Sensor_Identification_Number = ""

        If SerialNumber >= &H0 And SerialNumber <= &HFFFFFF Then
            HighByte = SerialNumber \ &H10000
            MiddleByte = (SerialNumber - (HighByte * &H10000)) \ &H100
            LowByte = SerialNumber Mod &H100
        Else
            _ErrorDescription = "Invalid Serial Number"
            Set_Sensor_Identification_Number = "Error"
            Exit Function
        End If

        ' Get_Version_of_Board sends its own request and sets TypeofBoardValue. Both of its
        ' statuses must read "Finished" before that value is used.
        Get_Version_of_Board(DeviceHandle)

        If WriteStatus <> "Finished" Or ReadStatus <> "Finished" Then
            Set_Sensor_Identification_Number = "Error"
            Exit Function
        End If

        ' Accepts board types 0 to &HE and &H10 to &H13; &HF and anything above &H13 stop here
        ' with "Invalid Type of Board".
        Select Case TypeofBoardValue
            Case &H0 To &HE                 'Regular DevIce
            Case &H10 To &H13

            Case Else
                _ErrorDescription = "Invalid Type of Board"
                Set_Sensor_Identification_Number = "Error"
                Exit Function
        End Select

        ' Get_Version_of_Board ran first, so the handle is copied into _FT_Handle again before
        ' this request.
        _FT_Handle = DeviceHandle

        NextPacketNumber()

        ' Types &H9 and &H12 take the channel form: an extra Channel field makes 8 fields instead
        ' of 7, with command &H30, and WritePacket is called with True. Every other accepted type
        ' uses command &H20 and False.
        Select Case TypeofBoardValue
            Case &H9, &H12
                PacketNumber = PacketNumber
                PacketSize = 8

                Command = &H30
                Channel = ChannelNumber
                Data1 = HighByte
                Data2 = MiddleByte
                Data3 = LowByte
                EndOfPacket = &HAA

                PacketNumberReceived = PacketNumber
                PacketSizeReceived = 4
                CommandReceived = 1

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
                PacketSizeReceived = 4
                CommandReceived = 1

                WritePacket(False)
        End Select

        If WriteStatus <> "Finished" Then
            Set_Sensor_Identification_Number = "Error"
            Exit Function
        End If

        ReadPacket(300)

        If ReadStatus <> "Finished" Then
            Set_Sensor_Identification_Number = "Error"
            Exit Function
        End If

        Set_Sensor_Identification_Number = 0
    End Function

    ''' <summary>
    ''' The unit code must fit in one byte. How it is written depends on the board type. Type 0
    ''' reads the direction and writes it together with the unit code into EEPROM register &amp;H7E.
    ''' Most other types write EEPROM register &amp;H6A with &amp;HFF in the second position. Types
    ''' &amp;H9 and &amp;H12 write &amp;H6A through the per-channel register call.
    ''' </summary>
    Public Function Set_Unit_Code(ByVal DeviceHandle As IntPtr, ByVal UnitCode As Integer, Optional ByVal ChannelNumber As Byte = 0) As String
        If _VirtualMode = True Then
            Return 0
        End If

        _ErrorDescription = ""
        Set_Unit_Code = ""

        If UnitCode < &H0 Or UnitCode > &HFF Then
            _ErrorDescription = "Invalid Unit Code"
            Set_Unit_Code = "Error"
            Exit Function
        Else
            Get_Version_of_Board(DeviceHandle)

            If WriteStatus <> "Finished" Or ReadStatus <> "Finished" Then
                Set_Unit_Code = "Error"
                Exit Function
            End If

            Select Case TypeofBoardValue
                Case &H0
                    ' For type 0, the direction is read first because the register write carries
                    ' it together with the unit code. If that read reports "Error", the whole call
                    ' stops before anything is written.
                    Direction = Get_Direction(DeviceHandle, &H0)

                    If Direction = "Error" Then
                        Set_Unit_Code = "Error"
                        Exit Function
                    End If

                    Write_EEPROM_Register(DeviceHandle, &H7E, CByte(Direction), CByte(UnitCode))

                ' Types 5, &HA and &HF are left out of both lists, so they fall to the Case Else
                ' error.
                Case &H1 To &H4, &H6 To &H8, &HB To &HE, &H10 To &H11, &H13
                    Write_EEPROM_Register(DeviceHandle, &H6A, &HFF, CByte(UnitCode))

                Case &H9, &H12
                    Write_Channel_Register(DeviceHandle, ChannelNumber, &H6A, CByte(UnitCode))

                Case Else
                    _ErrorDescription = "Invalid Type of Board"
                    Set_Unit_Code = "Error"
                    Exit Function
            End Select

            ' WriteStatus and ReadStatus are left by the register write just made, so success
            ' needs both of them to read "Finished".
            If WriteStatus <> "Finished" Then
                Set_Unit_Code = "Error"
                Exit Function
            Else
                If ReadStatus <> "Finished" Then
                    Set_Unit_Code = "Error"
                    Exit Function
                Else
                    Set_Unit_Code = 0
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Accepts a value from 0 to 255 and writes it to register &amp;H72, either as an EEPROM
    ''' register or per channel, depending on the board type. Type 0 returns "0" without writing
    ''' anything.
    ''' </summary>
    Public Function Set_Decimal_Point(ByVal DeviceHandle As IntPtr, ByVal DecimalPoint As Integer, Optional ByVal ChannelNumber As Byte = 0) As String
        If _VirtualMode = True Then
            Return 0
        End If

        _ErrorDescription = ""
        Set_Decimal_Point = ""

        If DecimalPoint < &H0 Or DecimalPoint > &HFF Then
            _ErrorDescription = "Invalid Decimal Point"
            Set_Decimal_Point = "Error"
            Exit Function
        Else
            Get_Version_of_Board(DeviceHandle)

            If WriteStatus <> "Finished" Or ReadStatus <> "Finished" Then
                Set_Decimal_Point = "Error"
                Exit Function
            End If

            Select Case TypeofBoardValue
                Case &H0
                    Set_Decimal_Point = 0
                    Exit Function

                ' Same type lists as Set_Unit_Code: types 5, &HA and &HF are rejected.
                Case &H1 To &H4, &H6 To &H8, &HB To &HE, &H10 To &H11, &H13
                    Write_EEPROM_Register(DeviceHandle, &H72, &HFF, CByte(DecimalPoint))

                Case &H9, &H12
                    Write_Channel_Register(DeviceHandle, ChannelNumber, &H72, CByte(DecimalPoint))

                Case Else
                    _ErrorDescription = "Invalid Type of Board"
                    Set_Decimal_Point = "Error"
                    Exit Function
            End Select

            If WriteStatus <> "Finished" Then
                Set_Decimal_Point = "Error"
                Exit Function
            Else
                If ReadStatus <> "Finished" Then
                    Set_Decimal_Point = "Error"
                    Exit Function
                Else
                    Set_Decimal_Point = 0
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Sends a register number and a two-byte value with command &amp;H23. It is accepted only for
    ''' board types 5 and &amp;HA, which are the types Set_Unit_Code and Set_Decimal_Point reject.
    ''' </summary>
    Public Function Set_Calibration_Register(ByVal DeviceHandle As IntPtr, ByVal Register As Byte, ByVal HighByte As Byte, ByVal LowByte As Byte, Optional ByVal ChannelNumber As Byte = 0) As String
        If _VirtualMode = True Then
            Return 0
        End If

        _ErrorDescription = ""
        Set_Calibration_Register = ""

        If Register < &H0 Or Register > &HFF Then
            _ErrorDescription = "Invalid Register"
            Set_Calibration_Register = "Error"
            Exit Function
        End If

        Get_Version_of_Board(DeviceHandle)

        If WriteStatus <> "Finished" Or ReadStatus <> "Finished" Then
            Set_Calibration_Register = "Error"
            Exit Function
        End If

        Select Case TypeofBoardValue
            Case &H5, &HA
            Case Else
                _ErrorDescription = "Invalid Type of Board"
                Set_Calibration_Register = "Error"
                Exit Function
        End Select

        _FT_Handle = DeviceHandle

        NextPacketNumber()

        PacketNumber = PacketNumber
        ' Seven fields: number, size, command, three data bytes and the end marker.
        PacketSize = 7

        Command = &H23
        Data1 = Register
        Data2 = HighByte
        Data3 = LowByte
        EndOfPacket = &HAA

        PacketNumberReceived = PacketNumber
        PacketSizeReceived = 4
        CommandReceived = 1

        WritePacket(False)

        If WriteStatus <> "Finished" Then
            Set_Calibration_Register = "Error"
            Exit Function
        End If

        ReadPacket(300)

        If ReadStatus <> "Finished" Then
            Set_Calibration_Register = "Error"
            Exit Function
        End If

        Set_Calibration_Register = 0
    End Function

    ''' <summary>
    ''' Sends one loading-point byte, after checking that it is 0 to 255. Types &amp;H9 and &amp;H12
    ''' use a 6-field channel packet with command &amp;H34. Other accepted types use a 5-field
    ''' packet with command &amp;H24. Board types are accepted on the same ranges as
    ''' Set_Sensor_Identification_Number.
    ''' </summary>
    Public Function Set_Loading_Point(ByVal DeviceHandle As IntPtr, ByVal LoadingPoint As Integer, Optional ByVal ChannelNumber As Byte = 0) As String
        If _VirtualMode = True Then
            Return 0
        End If

        _ErrorDescription = ""
        Set_Loading_Point = ""

        If LoadingPoint < &H0 Or LoadingPoint > &HFF Then
            _ErrorDescription = "Invalid Loading Point"
            Set_Loading_Point = "Error"
            Exit Function
        Else
            Get_Version_of_Board(DeviceHandle)

            If WriteStatus <> "Finished" Or ReadStatus <> "Finished" Then
                Set_Loading_Point = "Error"
                Exit Function
            End If

            ' Rejected types stop here, before NextPacketNumber, so the packet number only
            ' advances for requests that are actually sent.
            Select Case TypeofBoardValue
                Case &H0 To &HE         'Regular Slaves
                Case &H10 To &H13

                Case Else
                    _ErrorDescription = "Invalid Type of Board"
                    Set_Loading_Point = "Error"
                    Exit Function
            End Select

            _FT_Handle = DeviceHandle

            NextPacketNumber()

            Select Case TypeofBoardValue
                Case &H9, &H12
                    PacketNumber = PacketNumber
                    PacketSize = 6

                    Command = &H34
                    Channel = ChannelNumber
                    Data1 = LoadingPoint
                    EndOfPacket = &HAA

                    PacketNumberReceived = PacketNumber
                    PacketSizeReceived = 4
                    CommandReceived = 1

                    WritePacket(True)
                Case Else
                    PacketNumber = PacketNumber
                    PacketSize = 5

                    Command = &H24
                    Data1 = LoadingPoint
                    EndOfPacket = &HAA

                    PacketNumberReceived = PacketNumber
                    PacketSizeReceived = 4
                    CommandReceived = 1

                    WritePacket(False)
            End Select

            If WriteStatus <> "Finished" Then
                Set_Loading_Point = "Error"
                Exit Function
            End If

            ReadPacket(300)

            If ReadStatus <> "Finished" Then
                Set_Loading_Point = "Error"
                Exit Function
            End If

            ' Assigning 0 to the String result gives callers "0", the same value returned in
            ' virtual mode.
            Set_Loading_Point = 0
        End If
    End Function

End Class
