' Helper routines for the USB_DLL class that talk to the device through the FTD2XX wrapper. They
' finish reading packets that arrive in pieces, split off and check a second packet that came in
' the same read, turn raw ADC bytes into numeric strings, busy-wait for delays and turn status
' codes into text. The read helpers share FTD2XX._FT_In_Buffer and PacketSizeReceived, rewriting
' both so later parsing sees one whole packet starting at index 0. Results and failures come back
' through class fields such as _ErrorDescription, _DeviceStatus, ReadStatus and Data1 to Data8
' rather than return values.
Imports System.IO.Ports
Imports System.IO
Imports System.Threading
Imports System.Runtime.InteropServices
Imports System.Diagnostics

Partial Public Class USB_DLL

    'Windows 10 Note: If using the USB_DLL through a COM object then you must disable mult-threading or you will get random "cross-thread" exceptions!
    '"FTD2XX.dll" must be in the same directory as your executable

#Region " Private Variables "

    ''' <summary>
    ''' Bytes of a split packet already held when ReadFastPacketFragment starts. Both this field and
    ''' PacketSizeRemaining are Bytes, so a joined packet cannot exceed 255 bytes.
    ''' </summary>
    Private PacketSizeFragment As Byte
    ''' <summary>
    ''' Bytes still owed by the device: the size byte at index 1 minus the bytes already received.
    ''' </summary>
    Private PacketSizeRemaining As Byte

#End Region

#Region " Enumerations "

    ''' <summary>
    ''' USB100 and USB200 share the value 0, so a stored 0 cannot tell those two boards apart.
    ''' </summary>
    Private Enum BoardType
        USB100 = 0
        USB200 = 0

        USB110 = 1
        USB210 = 2
        USB220 = 3
        USB230 = 4

        IHH500 = 5

        USB120 = 6
        USB320 = 7

        USB410 = 8
        USB240 = 9

        IPM650 = 10

        USB520 = 11
        USB215 = 12

        ETH100 = 13

        USB530 = 14

        ITB100 = 15
        IDA100 = 16
        IDC100 = 17
        USB250 = 18

        IDC200 = 19
    End Enum

#End Region

#Region " Read Fast Packet Fragment "

    ''' <summary>
    ''' Joins a packet whose first part is already in _FT_In_Buffer with the rest, which is polled
    ''' from the driver. Example: the size byte says 12 and 8 bytes came first, so it waits for 4
    ''' more, stores them at indices 8 to 11 and leaves PacketSizeReceived at 12. On timeout or
    ''' driver error it exits with only _ErrorDescription and possibly _DeviceStatus set.
    ''' </summary>
    Private Sub ReadFastPacketFragment(ByVal TimeOut As Double)

        For N As Integer = 0 To PacketSizeReceived - 1
            PacketFragment(N) = FTD2XX._FT_In_Buffer(N)
        Next

        PacketSizeFragment = PacketSizeReceived
        ' The declared size at index 1 must be at least PacketSizeReceived, because the difference
        ' is stored in a Byte.
        PacketSizeRemaining = FTD2XX._FT_In_Buffer(1) - PacketSizeReceived

        Do

            ' The stopwatch is not restarted here, so TimeOut counts from wherever the caller
            ' started it. It is also checked before each poll, so an expired timer ends the read
            ' even if bytes are waiting.
            If ReadFastPacketStopWatch.Elapsed.TotalMilliseconds >= TimeOut Then
                'Successful handshaking but no packet received
                FTD2XX.FTPurge()
                _ErrorDescription = "Timeout Error"
                Exit Sub
            End If

            FTD2XX.FTGetStatus()

            If FTD2XX._FT_Status Then
                _DeviceStatus = FTD2XX._FT_Status
                _ErrorDescription = GetErrorDescription(_DeviceStatus)
                Exit Sub
            End If

            ' It reads only when the queue holds exactly the missing count. If fewer bytes are
            ' queued it keeps polling, and if a different count stays queued the loop ends only
            ' through the timeout or an error.
            If FTD2XX._FT_RxQ_Bytes = PacketSizeRemaining Then

                PacketSizeReceived = FTD2XX._FT_RxQ_Bytes
                FTD2XX.FTRead(FTD2XX._FT_RxQ_Bytes)

                If FTD2XX._FT_Status Then
                    _DeviceStatus = FTD2XX._FT_Status
                    _ErrorDescription = GetErrorDescription(_DeviceStatus)
                    Exit Sub
                End If

            End If

        Loop Until FTD2XX._FT_RxQ_Bytes = PacketSizeRemaining

        ' The bytes just read sit from index 0 of the buffer, so they are appended after the saved
        ' fragment.
        For N As Integer = 0 To PacketSizeRemaining - 1
            PacketFragment(PacketSizeFragment + N) = FTD2XX._FT_In_Buffer(N)
        Next

        ' Copies the joined packet back so that later parsing treats _FT_In_Buffer as one packet
        ' read in a single call.
        For N As Integer = 0 To PacketSizeFragment + PacketSizeRemaining - 1
            FTD2XX._FT_In_Buffer(N) = PacketFragment(N)
        Next

        PacketSizeReceived = PacketSizeFragment + PacketSizeRemaining

    End Sub

#End Region

#Region " Read Additional Packet "

    ''' <summary>
    ''' Moves whatever follows the first packet in the receive buffer to the start of
    ''' AdditionalPacket. The first packet's length gives the offset. Example: size byte 6 with 12
    ''' bytes queued copies indices 6 to 11 into AdditionalPacket 0 to 5.
    ''' </summary>
    Private Sub LoadAdditionalPacket()

        Dim N As Integer = 0

        ' When byte 0 is 255, the first packet's length is taken from index 2 and every copied
        ' index is shifted up by one.
        If FTD2XX._FT_In_Buffer(0) = 255 Then

            For M As Integer = FTD2XX._FT_In_Buffer(2) To FTD2XX._FT_RxQ_Bytes - 1
                AdditionalPacket(N) = FTD2XX._FT_In_Buffer(M + 1)
                N = N + 1
            Next

        Else

            For M As Integer = FTD2XX._FT_In_Buffer(1) To FTD2XX._FT_RxQ_Bytes - 1
                AdditionalPacket(N) = FTD2XX._FT_In_Buffer(M)
                N = N + 1
            Next

        End If

    End Sub

    ''' <summary>
    ''' Checks the packet saved by LoadAdditionalPacket and unpacks it as if it had been read
    ''' directly. PacketSizeReceived is not updated here, so the caller must set it to the expected
    ''' size first.
    ''' </summary>
    Private Sub ReadAdditionalPacket()

        For M As Integer = 0 To AdditionalPacket(1) - 1
            FTD2XX._FT_In_Buffer(M) = AdditionalPacket(M)
        Next

        ' All outputs are cleared first, so any failed check leaves them blank. ReadStatus becomes
        ' "Finished" only when every check passes.
        _PacketReceived = ""
        _DisplayPage = ""
        ReadStatus = ""

        Data1 = 0
        Data2 = 0
        Data3 = 0
        Data4 = 0
        Data5 = 0
        Data6 = 0
        Data7 = 0
        Data8 = 0

        If FTD2XX._FT_In_Buffer(0) <> PacketNumberReceived Then
            'Successful handshaking but the the packet numbers are out of sequence
            'There is an error in the code!
            _ErrorDescription = "Packet Number Error"
            Exit Sub
        End If

        ' Five-byte replies carrying an error code (&H4C to &H4F) are reported before the size
        ' check. That way an error reply is not misreported as a size mismatch.
        If FTD2XX._FT_In_Buffer(1) = 5 Then
            If FTD2XX._FT_In_Buffer(2) = &H4C Then
                _ErrorDescription = "TEDS Error"
                Exit Sub
            ElseIf FTD2XX._FT_In_Buffer(2) = &H4D Then
                _ErrorDescription = "Command Error"
                Exit Sub
            ElseIf FTD2XX._FT_In_Buffer(2) = &H4E Then
                _ErrorDescription = "Packet Frame Error"
                Exit Sub
            ElseIf FTD2XX._FT_In_Buffer(2) = &H4F Then
                _ErrorDescription = "Packet Command Error"
                Exit Sub
            End If
        End If

        If FTD2XX._FT_In_Buffer(1) <> PacketSizeReceived Then
            'Successful handshaking but the size of the packet does not agree 
            'with the amout of data sent to the interface.
            'There is an error in the code!
            _ErrorDescription = "Packet Size Error"
            Exit Sub
        End If

        ' When the command byte differs from the one expected, a known error code is reported by
        ' name. Any other value counts as a sequence error.
        If FTD2XX._FT_In_Buffer(2) <> CommandReceived Then
            If FTD2XX._FT_In_Buffer(2) = &H4C Then
                _ErrorDescription = "TEDS Error"
                Exit Sub
            ElseIf FTD2XX._FT_In_Buffer(2) = &H4D Then
                _ErrorDescription = "Command Error"
                Exit Sub
            ElseIf FTD2XX._FT_In_Buffer(2) = &H4E Then
                _ErrorDescription = "Packet Frame Error"
                Exit Sub
            ElseIf FTD2XX._FT_In_Buffer(2) = &H4F Then
                _ErrorDescription = "Packet Command Error"
                Exit Sub
            Else
                'Successful handshaking but the the command numbers are out of sequence
                'There is an error in the code!
                _ErrorDescription = "Command Number Error"
                Exit Sub
            End If
        End If

        If FTD2XX._FT_In_Buffer(PacketSizeReceived - 1) <> EndOfPacket Then
            'Successful handshaking but the end of packet value is incorrect
            'There is an error in the code!
            _ErrorDescription = "End Of Packet Error"
            Exit Sub
        End If

        ' The layout is packet number, size and command, then the data bytes, then EndOfPacket. So
        ' a size of 5 carries 1 data byte, 10 carries 6 and 12 carries 8. Sizes not listed here
        ' leave Data1 to Data8 at zero.
        If PacketSizeReceived = 5 Then
            Data1 = FTD2XX._FT_In_Buffer(3)
        ElseIf PacketSizeReceived = 6 Then
            Data1 = FTD2XX._FT_In_Buffer(3)
            Data2 = FTD2XX._FT_In_Buffer(4)
        ElseIf PacketSizeReceived = 7 Then
            Data1 = FTD2XX._FT_In_Buffer(3)
            Data2 = FTD2XX._FT_In_Buffer(4)
            Data3 = FTD2XX._FT_In_Buffer(5)
        ElseIf PacketSizeReceived = 8 Then
            Data1 = FTD2XX._FT_In_Buffer(3)
            Data2 = FTD2XX._FT_In_Buffer(4)
            Data3 = FTD2XX._FT_In_Buffer(5)
            Data4 = FTD2XX._FT_In_Buffer(6)
        ElseIf PacketSizeReceived = 10 Then
            Data1 = FTD2XX._FT_In_Buffer(3)
            Data2 = FTD2XX._FT_In_Buffer(4)
            Data3 = FTD2XX._FT_In_Buffer(5)
            Data4 = FTD2XX._FT_In_Buffer(6)
            Data5 = FTD2XX._FT_In_Buffer(7)
            Data6 = FTD2XX._FT_In_Buffer(8)
        ElseIf PacketSizeReceived = 12 Then
            Data1 = FTD2XX._FT_In_Buffer(3)
            Data2 = FTD2XX._FT_In_Buffer(4)
            Data3 = FTD2XX._FT_In_Buffer(5)
            Data4 = FTD2XX._FT_In_Buffer(6)
            Data5 = FTD2XX._FT_In_Buffer(7)
            Data6 = FTD2XX._FT_In_Buffer(8)
            Data7 = FTD2XX._FT_In_Buffer(9)
            Data8 = FTD2XX._FT_In_Buffer(10)
        ElseIf PacketSizeReceived = 68 Then
            GetDisplayPage(3)
        ElseIf PacketSizeReceived = 133 Then
            GetPageRegister(3)
        End If

        GetPacketReceived()
        ReadStatus = "Finished"

    End Sub

#End Region

#Region " Delay "

    ''' <summary>
    ''' Busy-waits Input milliseconds against the timeGetTime counter, keeping the CPU busy and the
    ''' thread blocked the whole time. A value of zero or less returns at once.
    ''' </summary>
    Private Sub Delay(ByVal Input As Integer)

        Dim TimeStarted As Long
        Dim Done As Boolean = False

        TimeStarted = timeGetTime()

        While Done = False
            If (timeGetTime() - TimeStarted) >= Input Then 'Microsoft keeps the time in 1 ms units
                Done = True
            End If
        End While

    End Sub

    ''' <summary>
    ''' Busy-waits like Delay but with a Stopwatch, so fractional milliseconds such as 0.5 are
    ''' honoured.
    ''' </summary>
    Private Sub Delay2(ByVal Input As Double)

        Dim Done As Boolean = False
        Dim CalibrationTimer As New Stopwatch()
        Stopwatch.StartNew()
        CalibrationTimer.Start()

        While Done = False
            If CalibrationTimer.Elapsed.TotalMilliseconds >= Input Then
                Done = True
            End If
        End While

    End Sub

#End Region

#Region " Calculate ADC Values "

    ''' <summary>
    ''' Decodes a four-byte ADC reading where Data1 is a status byte and Data2 to Data4 form a
    ''' 24-bit big-endian magnitude. Numeric results come back as strings. Status 0 or 3 with any
    ''' pattern other than the listed ones returns an empty string.
    ''' </summary>
    Private Function Calculate_ADC_Value(ByVal Data1 As Byte, ByVal Data2 As Byte, ByVal Data3 As Byte, ByVal Data4 As Byte) As String

        If _VirtualMode = True Then
            Calculate_ADC_Value = 0
            Exit Function
        End If

        Calculate_ADC_Value = ""

        If Data1 = 0 Then
            If Data2 = 0 And Data3 = 0 And Data4 = 0 Then
                Calculate_ADC_Value = "Error"
            ElseIf Data2 = 255 And Data3 = 255 And Data4 = 255 Then
                Calculate_ADC_Value = "Negative Overflow"
            End If
        ElseIf Data1 = 1 Then
            ' Status 1 marks a negative reading. Example: 1,255,255,254 gives 16777214 - 16777216
            ' = -2.
            Calculate_ADC_Value = (Data2 * 65536.0) + (Data3 * 256.0) + Data4 - 16777216.0
        ElseIf Data1 = 2 Then
            Calculate_ADC_Value = (Data2 * 65536.0) + (Data3 * 256.0) + Data4
        ElseIf Data1 = 3 Then
            If Data2 = 0 And Data3 = 0 And Data4 = 0 Then
                Calculate_ADC_Value = "Positive Overflow"
            End If
        ElseIf Data1 = 255 And Data2 = 255 And Data3 = 255 And Data4 = 255 Then
            Calculate_ADC_Value = "Unassigned"
        Else
            Calculate_ADC_Value = "Data " & Data1 & ", " & Data2 & ", " & Data3 & ", " & Data4
        End If

    End Function

    ''' <summary>
    ''' Joins three bytes into an unsigned 24-bit big-endian value, so 1,0,0 gives 65536. Virtual
    ''' mode returns "0".
    ''' </summary>
    Private Function Calculate_IHH_ADC_Value(ByVal Data1 As Byte, ByVal Data2 As Byte, ByVal Data3 As Byte) As String

        If _VirtualMode = True Then
            Calculate_IHH_ADC_Value = 0
            Exit Function
        End If

        Calculate_IHH_ADC_Value = ""

        Calculate_IHH_ADC_Value = (Data1 * 65536.0) + (Data2 * 256.0) + Data3

    End Function

    ''' <summary>
    ''' Reads the three bytes as a signed 24-bit two's-complement value. Example: 255,255,255 gives
    ''' -1 and 128,0,0 gives -8388608.
    ''' </summary>
    Private Function Calculate_IHH_ADC_Value2(ByVal Data1 As Byte, ByVal Data2 As Byte, ByVal Data3 As Byte) As String

        If _VirtualMode = True Then
            Calculate_IHH_ADC_Value2 = 0
            Exit Function
        End If

        Calculate_IHH_ADC_Value2 = ""

        If Data1 >= 128 Then
            Calculate_IHH_ADC_Value2 = (Data1 * 65536.0) + (Data2 * 256.0) + Data3 - 16777216.0
        Else
            Calculate_IHH_ADC_Value2 = (Data1 * 65536.0) + (Data2 * 256.0) + Data3
        End If

    End Function

    ''' <summary>
    ''' Same unsigned 24-bit join as Calculate_IHH_ADC_Value, with no status byte involved.
    ''' </summary>
    Private Function Calculate_ADC_Value_Fast_Data_Request(ByVal Data1 As Byte, ByVal Data2 As Byte, ByVal Data3 As Byte) As String

        If _VirtualMode = True Then
            Calculate_ADC_Value_Fast_Data_Request = 0
            Exit Function
        End If

        Calculate_ADC_Value_Fast_Data_Request = ""

        Calculate_ADC_Value_Fast_Data_Request = (Data1 * 65536.0) + (Data2 * 256.0) + Data3

    End Function

    ''' <summary>
    ''' Only the top two bytes of a 24-bit value are available. The low byte is filled with 128, the
    ''' middle of its 0 to 255 range, so 1,2 gives 65536 + 512 + 128 = 66176.
    ''' </summary>
    Private Function Calculate_ADC_Value_Fast_Data_Request2(Data1 As Byte, Data2 As Byte) As String

        If _VirtualMode = True Then
            Calculate_ADC_Value_Fast_Data_Request2 = 0
            Exit Function
        End If

        Calculate_ADC_Value_Fast_Data_Request2 = ""

        Calculate_ADC_Value_Fast_Data_Request2 = (Data1 * 65536.0) + (Data2 * 256.0) + 128.0

    End Function

#End Region

#Region " Error Description "

    ''' <summary>
    ''' Maps the numeric driver status kept in _DeviceStatus to a readable message. Codes outside 0
    ''' to 19 give "Unknown Error".
    ''' </summary>
    Private Function GetErrorDescription(ByVal ErrorCode As Integer) As String

        GetErrorDescription = ""

        Select Case ErrorCode

            Case 0
                GetErrorDescription = "OK"
            Case 1
                GetErrorDescription = "Invalid Handle"
            Case 2
                GetErrorDescription = "Device Not Found"
            Case 3
                GetErrorDescription = "Device Not Opened"
            Case 4
                GetErrorDescription = "IO Error"
            Case 5
                GetErrorDescription = "Insufficient Resources"
            Case 6
                GetErrorDescription = "Invalid Parameter"
            Case 7
                GetErrorDescription = "Invalid Baud Rate"
            Case 8
                GetErrorDescription = "Device Not Opened For Erase"
            Case 9
                GetErrorDescription = "Device Not Opened For Write"
            Case 10
                GetErrorDescription = "Failed to Write Device"
            Case 11
                GetErrorDescription = "EEPROM Read Failed"
            Case 12
                GetErrorDescription = "EEPROM Write Failed"
            Case 13
                GetErrorDescription = "EEPROM Erased Failed"
            Case 14
                GetErrorDescription = "EEPROM Not Present"
            Case 15
                GetErrorDescription = "EEPROM Not Programmed"
            Case 16
                GetErrorDescription = "Invalid Arguments"
            Case 17
                GetErrorDescription = "Not Supported"
            Case 18
                GetErrorDescription = "Other Error"
            Case 19
                GetErrorDescription = "Device List Not Ready"
            Case Else
                GetErrorDescription = "Unknown Error"

        End Select

    End Function

#End Region

End Class
