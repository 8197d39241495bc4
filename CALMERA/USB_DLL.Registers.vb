' Sends single command packets to a USB-attached board and returns each reply as a string. The
' commands read and write memory, EEPROM, TEDS, channel and page registers, plus three change
' commands. Every public function follows one sequence: return "0" at once in virtual mode, clear
' the error description, fill the class's shared packet fields, advance PacketNumber, call
' WritePacket, then call ReadPacket. It returns "Error" if either status is not "Finished".
' WritePacket lays the fields out in _FT_Out_Buffer, records a hex copy in _PacketSent via
' GetPacketSent, and sends PacketSize bytes; because these fields and statuses are shared, calls
' on one instance have to run one at a time.
Option Strict Off
Option Explicit On

Partial Public Class USB_DLL
    ''' <summary>
    ''' _DataHighByte and _DataLowByte keep the two halves of the last successful
    ''' Read_EEPROM_Register reply; no other function in this file sets them.
    ''' </summary>
    Private _DataHighByte As Byte
    Private _DataLowByte As Byte

    ''' <summary>
    ''' Sends command &amp;H65 as a four-byte packet with no data bytes (number, size, command,
    ''' &amp;HAA), and only after confirming the board type. Success returns "0", since Option
    ''' Strict Off turns the numeric 0 into the string result.
    ''' </summary>
    Public Function Change_Unit_Right(ByVal DeviceHandle As IntPtr) As String
        If _VirtualMode Then
            Return 0
        End If

        _ErrorDescription = ""
        Change_Unit_Right = ""

        ' Get_Version_of_Board is queried first and its WriteStatus and ReadStatus are checked, so
        ' a board that does not answer that query fails here before any change command is sent.
        Call Get_Version_of_Board(DeviceHandle)
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
            ' Only board types 5 and 10 may proceed; their empty Case simply falls through. Any
            ' other type sets an error description, while a failed version query returns "Error"
            ' with whatever description that query left.
            Select Case TypeofBoardValue
                Case 5, 10
                Case Else
                    _ErrorDescription = "Invalid Type of Board"
                    Return "Error"
            End Select
        Else
            Return "Error"
        End If

        _FT_Handle = DeviceHandle

        ' The packet number advances before the packet is built, and the expected reply number is
        ' then copied from it, so each request and its expected reply share one number.
        Call NextPacketNumber()
        PacketNumber = PacketNumber
        PacketSize = 4
        Command = &H65
        EndOfPacket = &HAA
        ' The Received fields hold the expected reply: the same packet number, four bytes, and
        ' command byte 1. Every write and change command in this file expects 1 back, whereas each
        ' read expects its own command code.
        PacketNumberReceived = PacketNumber
        PacketSizeReceived = &H4
        CommandReceived = &H1

        ' False selects the layout without a channel byte; with PacketSize 4, WritePacket writes
        ' no data bytes and puts &HAA at index 3.
        Call WritePacket(False)
        If WriteStatus <> "Finished" Then
            Return "Error"
        End If

        ' ReadPacket is called only after a finished write. The argument is 50 for reads and
        ' change commands, 100 for memory, EEPROM and channel writes, and 200 for the TEDS writes.
        Call ReadPacket(50)
        If ReadStatus <> "Finished" Then
            Return "Error"
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Same sequence as Change_Unit_Right, including the board-type check, but with command
    ''' &amp;H66.
    ''' </summary>
    Public Function Change_Shunt_Exit(ByVal DeviceHandle As IntPtr) As String
        If _VirtualMode Then
            Return 0
        End If

        _ErrorDescription = ""
        Change_Shunt_Exit = ""

        Call Get_Version_of_Board(DeviceHandle)
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
            Select Case TypeofBoardValue
                Case 5, 10
                Case Else
                    _ErrorDescription = "Invalid Type of Board"
                    Return "Error"
            End Select
        Else
            Return "Error"
        End If

        _FT_Handle = DeviceHandle

        Call NextPacketNumber()
        PacketNumber = PacketNumber
        PacketSize = 4
        Command = &H66
        EndOfPacket = &HAA
        PacketNumberReceived = PacketNumber
        PacketSizeReceived = &H4
        CommandReceived = &H1

        Call WritePacket(False)
        If WriteStatus <> "Finished" Then
            Return "Error"
        End If

        Call ReadPacket(50)
        If ReadStatus <> "Finished" Then
            Return "Error"
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Same sequence again, with command &amp;H67.
    ''' </summary>
    Public Function Change_Hold_Down(ByVal DeviceHandle As IntPtr) As String
        If _VirtualMode Then
            Return 0
        End If

        _ErrorDescription = ""
        Change_Hold_Down = ""

        Call Get_Version_of_Board(DeviceHandle)
        If WriteStatus = "Finished" And ReadStatus = "Finished" Then
            Select Case TypeofBoardValue
                Case 5, 10
                Case Else
                    _ErrorDescription = "Invalid Type of Board"
                    Return "Error"
            End Select
        Else
            Return "Error"
        End If

        _FT_Handle = DeviceHandle

        Call NextPacketNumber()
        PacketNumber = PacketNumber
        PacketSize = 4
        Command = &H67
        EndOfPacket = &HAA
        PacketNumberReceived = PacketNumber
        PacketSizeReceived = &H4
        CommandReceived = &H1

        Call WritePacket(False)
        If WriteStatus <> "Finished" Then
            Return "Error"
        End If

        Call ReadPacket(50)
        If ReadStatus <> "Finished" Then
            Return "Error"
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Sends &amp;H80 with the address as the single data byte (PacketSize 5) and expects a
    ''' six-byte reply echoing &amp;H80. On success it returns the value Data2 holds after
    ''' ReadPacket, converted to a string, so callers must tell "Error" apart from a numeric string.
    ''' </summary>
    Public Function Read_Memory_Register(ByVal DeviceHandle As IntPtr, ByVal Address As Byte) As String
        If _VirtualMode Then
            Return 0
        End If

        _ErrorDescription = ""
        Read_Memory_Register = ""

        If (Address < &H0 Or Address > &HFF) = True Then
            _ErrorDescription = "Invalid Address"
            Return "Error"
        End If

        _FT_Handle = DeviceHandle

        Call NextPacketNumber()
        PacketNumber = PacketNumber
        PacketSize = 5
        Command = &H80
        Data1 = Address
        EndOfPacket = &HAA
        PacketNumberReceived = PacketNumber
        PacketSizeReceived = 6
        CommandReceived = &H80

        Call WritePacket(False)
        If WriteStatus <> "Finished" Then
            Return "Error"
        End If

        Call ReadPacket(50)
        If ReadStatus <> "Finished" Then
            Return "Error"
        End If

        Return Data2
    End Function
    ''' <summary>
    ''' Sends &amp;H81 with address and data as two data bytes, giving a six-byte packet: number,
    ''' size, &amp;H81, address, data, &amp;HAA. Unlike the change commands, no board-type check is
    ''' made first.
    ''' </summary>
    Public Function Write_Memory_Register(ByVal DeviceHandle As IntPtr, ByVal Address As Byte, ByVal Data As Byte) As String
        If _VirtualMode Then
            Return 0
        End If

        _ErrorDescription = ""
        Write_Memory_Register = ""

        If (Address < &H0 Or Address > &HFF) = True Then
            _ErrorDescription = "Invalid Address"
            Return "Error"
        End If
        If (Data < &H0 Or Data > &HFF) = True Then
            _ErrorDescription = "Invalid Data"
            Return "Error"
        End If

        _FT_Handle = DeviceHandle

        Call NextPacketNumber()
        PacketNumber = PacketNumber
        PacketSize = 6
        Command = &H81
        Data1 = Address
        Data2 = Data
        EndOfPacket = &HAA
        PacketNumberReceived = PacketNumber
        PacketSizeReceived = 4
        CommandReceived = &H1

        Call WritePacket(False)
        If WriteStatus <> "Finished" Then
            Return "Error"
        End If

        Call ReadPacket(100)
        If ReadStatus <> "Finished" Then
            Return "Error"
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Sends &amp;H82 with one address byte and expects a seven-byte reply echoing &amp;H82.
    ''' </summary>
    Public Function Read_EEPROM_Register(ByVal DeviceHandle As IntPtr, ByVal Address As Byte) As String
        If _VirtualMode Then
            Return 0
        End If

        _ErrorDescription = ""
        Read_EEPROM_Register = ""

        If (Address < &H0 Or Address > &HFF) = True Then
            _ErrorDescription = "Invalid Address"
            Return "Error"
        End If

        _FT_Handle = DeviceHandle

        Call NextPacketNumber()
        PacketNumber = PacketNumber
        PacketSize = 5
        Command = &H82
        Data1 = Address
        EndOfPacket = &HAA
        PacketNumberReceived = PacketNumber
        PacketSizeReceived = 7
        CommandReceived = &H82

        Call WritePacket(False)
        If WriteStatus <> "Finished" Then
            Return "Error"
        End If

        Call ReadPacket(50)
        If ReadStatus <> "Finished" Then
            Return "Error"
        End If

        ' The two reply bytes are kept in the fields and combined high byte first. For example,
        ' Data2 &H12 and Data3 &H34 give 18 * 256 + 52 = 4660, returned as "4660".
        _DataHighByte = Data2
        _DataLowByte = Data3
        Return Data2 * 256 + Data3
    End Function
    ''' <summary>
    ''' Sends &amp;H83 with the address followed by the high and low data bytes in a seven-byte
    ''' packet. This is the same high-then-low order Read_EEPROM_Register combines them in.
    ''' </summary>
    Public Function Write_EEPROM_Register(ByVal DeviceHandle As IntPtr, ByVal Address As Byte, ByVal HighByte As Byte, ByVal LowByte As Byte) As String
        If _VirtualMode Then
            Return 0
        End If

        _ErrorDescription = ""
        Write_EEPROM_Register = ""

        If (Address < &H0 Or Address > &HFF) = True Then
            _ErrorDescription = "Invalid Address"
            Return "Error"
        End If
        If (HighByte < &H0 Or HighByte > &HFF) = True Then
            _ErrorDescription = "Invalid High Byte"
            Return "Error"
        End If
        If (LowByte < &H0 Or LowByte > &HFF) = True Then
            _ErrorDescription = "Invalid Low Byte"
            Return "Error"
        End If

        _FT_Handle = DeviceHandle

        Call NextPacketNumber()
        PacketNumber = PacketNumber
        PacketSize = 7
        Command = &H83
        Data1 = Address
        Data2 = HighByte
        Data3 = LowByte
        EndOfPacket = &HAA
        PacketNumberReceived = PacketNumber
        PacketSizeReceived = 4
        CommandReceived = &H1

        Call WritePacket(False)
        If WriteStatus <> "Finished" Then
            Return "Error"
        End If

        Call ReadPacket(100)
        If ReadStatus <> "Finished" Then
            Return "Error"
        End If

        Return 0
    End Function

    ''' <summary>
    ''' The TEDS address is two bytes, sent high first as Data1 and Data2 in a six-byte &amp;H84
    ''' packet. The seven-byte reply's Data3 is what gets returned.
    ''' </summary>
    Public Function Read_TEDS_Register(ByVal DeviceHandle As IntPtr, ByVal HighAddress As Byte, ByVal LowAddress As Byte) As String
        If _VirtualMode Then
            Return 0
        End If

        _ErrorDescription = ""
        Read_TEDS_Register = ""

        If (HighAddress < &H0 Or HighAddress > &HFF) = True Then
            _ErrorDescription = "Invalid High Address"
            Return "Error"
        End If
        If (LowAddress < &H0 Or LowAddress > &HFF) = True Then
            _ErrorDescription = "Invalid Low Address"
            Return "Error"
        End If

        _FT_Handle = DeviceHandle

        Call NextPacketNumber()
        PacketNumber = PacketNumber
        PacketSize = 6
        Command = &H84
        Data1 = HighAddress
        Data2 = LowAddress
        EndOfPacket = &HAA
        PacketNumberReceived = PacketNumber
        PacketSizeReceived = 7
        CommandReceived = &H84

        Call WritePacket(False)
        If WriteStatus <> "Finished" Then
            Return "Error"
        End If

        Call ReadPacket(50)
        If ReadStatus <> "Finished" Then
            Return "Error"
        End If

        Return Data3
    End Function
    ''' <summary>
    ''' Sends &amp;H85 with high address, low address and data in a seven-byte packet. It passes 200
    ''' to ReadPacket, the largest value used here, shared only with Write_TEDS_Channel_Register.
    ''' </summary>
    Public Function Write_TEDS_Register(ByVal DeviceHandle As IntPtr, ByVal HighAddress As Byte, ByVal LowAddress As Byte, ByVal Data As Byte) As String
        If _VirtualMode Then
            Return 0
        End If

        _ErrorDescription = ""
        Write_TEDS_Register = ""

        If (HighAddress < &H0 Or HighAddress > &HFF) = True Then
            _ErrorDescription = "Invalid High Address"
            Return "Error"
        End If
        If (LowAddress < &H0 Or LowAddress > &HFF) = True Then
            _ErrorDescription = "Invalid Low Address"
            Return "Error"
        End If
        If (Data < &H0 Or Data > &HFF) = True Then
            _ErrorDescription = "Invalid Data"
            Return "Error"
        End If

        _FT_Handle = DeviceHandle

        Call NextPacketNumber()
        PacketNumber = PacketNumber
        PacketSize = 7
        Command = &H85
        Data1 = HighAddress
        Data2 = LowAddress
        Data3 = Data
        EndOfPacket = &HAA
        PacketNumberReceived = PacketNumber
        PacketSizeReceived = 4
        CommandReceived = &H1

        Call WritePacket(False)
        If WriteStatus <> "Finished" Then
            Return "Error"
        End If

        Call ReadPacket(200)
        If ReadStatus <> "Finished" Then
            Return "Error"
        End If

        Return 0
    End Function

    ''' <summary>
    ''' The channel number goes out as Data1 through the layout without a channel byte. It still
    ''' lands at index 3, the same position Channel takes in the TEDS channel commands. The
    ''' seven-byte &amp;H86 reply's Data3 is returned.
    ''' </summary>
    Public Function Read_Channel_Register(ByVal DeviceHandle As IntPtr, ByVal ChannelNumber As Byte, ByVal Address As Byte) As String
        If _VirtualMode Then
            Return 0
        End If

        _ErrorDescription = ""
        Read_Channel_Register = ""

        If (Address < &H0 Or Address > &HFF) = True Then
            _ErrorDescription = "Invalid Address"
            Return "Error"
        End If

        _FT_Handle = DeviceHandle

        Call NextPacketNumber()
        PacketNumber = PacketNumber
        PacketSize = 6
        Command = &H86
        Data1 = ChannelNumber
        Data2 = Address
        EndOfPacket = &HAA
        PacketNumberReceived = PacketNumber
        PacketSizeReceived = 7
        CommandReceived = &H86

        Call WritePacket(False)
        If WriteStatus <> "Finished" Then
            Return "Error"
        End If

        Call ReadPacket(50)
        If ReadStatus <> "Finished" Then
            Return "Error"
        End If

        Return Data3
    End Function
    ''' <summary>
    ''' Sends &amp;H87 with channel, address and data bytes, seven bytes in all with the end marker.
    ''' </summary>
    Public Function Write_Channel_Register(ByVal DeviceHandle As IntPtr, ByVal ChannelNumber As Byte, ByVal Address As Byte, ByVal Data As Byte) As String
        If _VirtualMode Then
            Return 0
        End If

        _ErrorDescription = ""
        Write_Channel_Register = ""

        If (Address < &H0 Or Address > &HFF) = True Then
            _ErrorDescription = "Invalid Address"
            Return "Error"
        End If
        If (Data < &H0 Or Data > &HFF) = True Then
            _ErrorDescription = "Invalid Data"
            Return "Error"
        End If

        _FT_Handle = DeviceHandle

        Call NextPacketNumber()
        PacketNumber = PacketNumber
        PacketSize = 7
        Command = &H87
        Data1 = ChannelNumber
        Data2 = Address
        Data3 = Data
        EndOfPacket = &HAA
        PacketNumberReceived = PacketNumber
        PacketSizeReceived = 4
        CommandReceived = &H1

        Call WritePacket(False)
        If WriteStatus <> "Finished" Then
            Return "Error"
        End If

        Call ReadPacket(100)
        If ReadStatus <> "Finished" Then
            Return "Error"
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Asks for a whole page with command &amp;H88 and one page-number byte. Success returns only
    ''' "0": none of the reply's bytes are copied into the result here.
    ''' </summary>
    Public Function Read_Page_Register(ByVal DeviceHandle As IntPtr, ByVal PageNumber As Byte) As String
        If _VirtualMode Then
            Return 0
        End If

        _ErrorDescription = ""
        Read_Page_Register = ""

        If (PageNumber < &H0 Or PageNumber > &HFF) = True Then 'Instead of 0-7F, sending back entire page
            _ErrorDescription = "Invalid Page Number"
            Return "Error"
        End If

        _FT_Handle = DeviceHandle

        Call NextPacketNumber()
        PacketNumber = PacketNumber
        PacketSize = 5
        Command = &H88
        Data1 = PageNumber
        EndOfPacket = &HAA
        PacketNumberReceived = PacketNumber
        PacketSizeReceived = &H85 '133
        CommandReceived = &H88

        Call WritePacket(False)
        If WriteStatus <> "Finished" Then
            Return "Error"
        End If

        Call ReadPacket(50)
        If ReadStatus <> "Finished" Then
            Return "Error"
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Uses the layout with the Channel field: WritePacket(True) places Channel at index 3, the two
    ''' address bytes at 4 and 5, and &amp;HAA at 6 for PacketSize 7. The eight-byte &amp;H89
    ''' reply's Data4 is returned.
    ''' </summary>
    Public Function Read_TEDS_Channel_Register(ByVal DeviceHandle As IntPtr, ByVal ChannelNumber As Byte, ByVal HighAddress As Byte, ByVal LowAddress As Byte) As String
        If _VirtualMode Then
            Return 0
        End If

        _ErrorDescription = ""
        Read_TEDS_Channel_Register = ""

        If (HighAddress < &H0 Or HighAddress > &HFF) = True Then
            _ErrorDescription = "Invalid High Address"
            Return "Error"
        End If
        If (LowAddress < &H0 Or LowAddress > &HFF) = True Then
            _ErrorDescription = "Invalid Low Address"
            Return "Error"
        End If

        _FT_Handle = DeviceHandle

        Call NextPacketNumber()
        PacketNumber = PacketNumber
        PacketSize = 7
        Command = &H89
        Channel = ChannelNumber
        Data1 = HighAddress
        Data2 = LowAddress
        EndOfPacket = &HAA
        PacketNumberReceived = PacketNumber
        PacketSizeReceived = 8
        CommandReceived = &H89

        Call WritePacket(True)
        If WriteStatus <> "Finished" Then
            Return "Error"
        End If

        Call ReadPacket(50)
        If ReadStatus <> "Finished" Then
            Return "Error"
        End If

        Return Data4
    End Function
    ''' <summary>
    ''' Eight-byte &amp;H8A packet: number, size, command, Channel, high address, low address, data,
    ''' &amp;HAA.
    ''' </summary>
    Public Function Write_TEDS_Channel_Register(ByVal DeviceHandle As IntPtr, ByVal ChannelNumber As Byte, ByVal HighAddress As Byte, ByVal LowAddress As Byte, ByVal Data As Byte) As String
        If _VirtualMode Then
            Return 0
        End If

        _ErrorDescription = ""
        Write_TEDS_Channel_Register = ""

        If (HighAddress < &H0 Or HighAddress > &HFF) = True Then
            _ErrorDescription = "Invalid High Address"
            Return "Error"
        End If
        If (LowAddress < &H0 Or LowAddress > &HFF) = True Then
            _ErrorDescription = "Invalid Low Address"
            Return "Error"
        End If
        If (Data < &H0 Or Data > &HFF) = True Then
            _ErrorDescription = "Invalid Data"
            Return "Error"
        End If

        _FT_Handle = DeviceHandle

        Call NextPacketNumber()
        PacketNumber = PacketNumber
        PacketSize = 8
        Command = &H8A
        Channel = ChannelNumber
        Data1 = HighAddress
        Data2 = LowAddress
        Data3 = Data
        EndOfPacket = &HAA
        PacketNumberReceived = PacketNumber
        PacketSizeReceived = 4
        CommandReceived = &H1

        Call WritePacket(True)
        If WriteStatus <> "Finished" Then
            Return "Error"
        End If

        Call ReadPacket(200)
        If ReadStatus <> "Finished" Then
            Return "Error"
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Keeps packet numbers in 1 to 254: 253 becomes 254, while 254 or 255 wraps to 1, so this
    ''' never yields 0 or 255. A starting value of 0 becomes 1.
    ''' </summary>
    Private Sub NextPacketNumber()
        If _VirtualMode = True Then
            Exit Sub
        End If
        If PacketNumber >= &HFE Then
            PacketNumber = &H1
        Else
            PacketNumber = PacketNumber + 1
        End If
    End Sub

    ''' <summary>
    ''' Builds the request in _FT_Out_Buffer and sends it. WriteStatus becomes "Finished" only after
    ''' FTWrite reports status 0, so any early exit leaves it empty and the caller returns "Error".
    ''' </summary>
    Private Sub WritePacket(ByVal PageNumberIncluded As Boolean)
        If _VirtualMode = True Then
            Exit Sub
        End If
        ' Both outputs are cleared first, so a failure here cannot leave the previous packet's
        ' text or status behind.
        _PacketSent = ""
        WriteStatus = ""

        ' The device status is checked before anything is written. A nonzero status is copied to
        ' _DeviceStatus with its description, and nothing is sent.
        Call FTGetStatus()
        If _FT_Status <> 0 Then
            _DeviceStatus = _FT_Status
            _ErrorDescription = GetErrorDescription(_DeviceStatus)
            Exit Sub
        End If

        ' In this layout bytes 0 to 2 hold packet number, size and command, and data bytes start
        ' at index 3. PacketSize counts every byte including the end marker. Only the Data fields
        ' that fit PacketSize are copied, so stale values left in the others are ignored.
        If Not PageNumberIncluded = True Then
            _FT_Out_Buffer(0) = PacketNumber
            _FT_Out_Buffer(1) = PacketSize
            _FT_Out_Buffer(2) = Command

            If PacketSize = 5 Then 'Command with 1 byte data
                _FT_Out_Buffer(3) = Data1
            ElseIf PacketSize = 6 Then 'Command with 2 byte data
                _FT_Out_Buffer(3) = Data1
                _FT_Out_Buffer(4) = Data2
            ElseIf PacketSize = 7 Then 'Command with 3 byte data
                _FT_Out_Buffer(3) = Data1
                _FT_Out_Buffer(4) = Data2
                _FT_Out_Buffer(5) = Data3
            ElseIf PacketSize = 8 Then 'Command with 4 byte data
                _FT_Out_Buffer(3) = Data1
                _FT_Out_Buffer(4) = Data2
                _FT_Out_Buffer(5) = Data3
                _FT_Out_Buffer(6) = Data4
            End If

            ' Writing the end marker last at PacketSize - 1 puts it right after the data: index 3
            ' for PacketSize 4, and index 7 after Data4 for PacketSize 8.
            _FT_Out_Buffer(PacketSize - 1) = EndOfPacket
        ElseIf PageNumberIncluded = True Then
            _FT_Out_Buffer(0) = PacketNumber
            _FT_Out_Buffer(1) = PacketSize
            _FT_Out_Buffer(2) = Command
            _FT_Out_Buffer(3) = Channel

            If PacketSize = 6 Then
                _FT_Out_Buffer(4) = Data1
            ElseIf PacketSize = 7 Then
                _FT_Out_Buffer(4) = Data1
                _FT_Out_Buffer(5) = Data2
            ElseIf PacketSize = 8 Then
                _FT_Out_Buffer(4) = Data1
                _FT_Out_Buffer(5) = Data2
                _FT_Out_Buffer(6) = Data3
            ElseIf PacketSize = 9 Then
                _FT_Out_Buffer(4) = Data1
                _FT_Out_Buffer(5) = Data2
                _FT_Out_Buffer(6) = Data3
                _FT_Out_Buffer(7) = Data4
            End If

            _FT_Out_Buffer(PacketSize - 1) = EndOfPacket
        End If

        ' The hex copy is made before FTWrite, so _PacketSent shows the packet even if the write
        ' then fails.
        Call GetPacketSent()
        ' Only the first PacketSize bytes of the buffer are sent.
        Call FTWrite(PacketSize)
        If _FT_Status <> 0 Then
            _DeviceStatus = _FT_Status
            _ErrorDescription = GetErrorDescription(_DeviceStatus)
            Exit Sub
        Else
            _DeviceStatus = _FT_Status
            WriteStatus = "Finished"
        End If

    End Sub

    ''' <summary>
    ''' Renders the first PacketSize buffer bytes as two-digit uppercase hex joined without
    ''' separators. For example, the packet 1, 4, &amp;H65, &amp;HAA becomes "010465AA".
    ''' </summary>
    Private Sub GetPacketSent()
        If _VirtualMode = True Then
            Exit Sub
        End If

        Dim i As Integer
        Dim TempHex As String
        _PacketSent = ""

        For i = 0 To PacketSize - 1
            ' Hex receives the byte's decimal text, which Option Strict Off converts back to a
            ' number before formatting.
            TempHex = Hex(_FT_Out_Buffer(i).ToString)

            ' Padding keeps every byte at exactly two digits: 10 gives "A", which is padded to
            ' "0A".
            If TempHex.Length < 1 Then
                TempHex = "00"
            ElseIf TempHex.Length < 2 Then
                TempHex = "0" & TempHex
            End If

            _PacketSent = _PacketSent & TempHex
        Next
    End Sub

End Class
