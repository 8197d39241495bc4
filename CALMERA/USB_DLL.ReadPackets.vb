' Receives reply packets from the USB device through the FTD2XX wrapper, checks their framing and
' unpacks them into the class's shared result fields. ReadPacket and ReadPacket2 poll FTGetStatus
' until PacketSizeReceived bytes are queued or TimeOut milliseconds pass. When the reply starts
' with &HFF, they fetch its missing last byte through ReadLastByteOfPrefixedReply. They then check
' packet number, size, command and end byte before filling Data1 to Data8, the LCD display page or
' the page register. ReadFastPacket instead waits for a length made of whole samples, whose width
' is set by board type and sampling rate; results and errors come back through _PacketReceived,
' _ErrorDescription, _DeviceStatus and the ReadStatus/ReadFastStatus strings, which read
' "Finished" only when every check passed.
Partial Public Class USB_DLL

#Region "Declarations"
    ''' <summary>
    ''' Page number byte taken from a page-register reply by GetPageRegister; in the packet it comes
    ''' just before the 128 register bytes.
    ''' </summary>
    Private _PageNumber As Byte
    ''' <summary>
    ''' Start of the current read's timeout window in Environment.TickCount milliseconds;
    ''' ReadLastByteOfPrefixedReply measures from the same start, so waiting for a missing last byte
    ''' counts against the same TimeOut rather than opening a new one.
    ''' </summary>
    Dim LastTickCount As Integer
#End Region

#Region "Subs"

#Region "ReadPacket Subs"

    ''' <summary>
    ''' Waits up to TimeOut milliseconds for a reply of PacketSizeReceived bytes, then validates and
    ''' unpacks it. Two layouts are accepted: plain [number, size, command, data..., end byte at
    ''' PacketSizeReceived - 1], and one led by &amp;HFF where every field sits one index later and
    ''' the end byte is at PacketSizeReceived. Any exit before the end leaves ReadStatus empty with
    ''' the cause in _ErrorDescription.
    ''' </summary>
    Private Sub ReadPacket(ByVal TimeOut As Integer)

        ' In virtual mode the method returns before clearing anything, so the outputs keep their
        ' previous values and ReadStatus is not changed.
        If _VirtualMode = True Then Exit Sub

        Dim i As Integer

        ' Clearing every output first means a failed read never leaves data from the previous
        ' packet behind, and Data fields not filled below stay zero.
        _PacketReceived = ""
        _DisplayPage = ""
        ReadStatus = ""
        Data1 = &H0
        Data2 = &H0
        Data3 = &H0
        Data4 = &H0
        Data5 = &H0
        Data6 = &H0
        Data7 = &H0
        Data8 = &H0
        'Check that the PacketSizeSent value is enough to fill the FTD2xx_In_Buffer(0) untill FTD2xx_In_Buffer(3)
        LastTickCount = System.Environment.TickCount
        ' Each pass refreshes the driver status and queued-byte count; outside the timeout branch
        ' the queue is read only once it holds at least PacketSizeReceived bytes, so a partial
        ' reply is not consumed early.
        Do
            'When the elapsed time exceeds the TimeOut period
            If System.Environment.TickCount - LastTickCount > TimeOut Then
                'Check the RxQBytes
                If _FT_RxQ_Bytes >= 4 Then
                    'Read the RxQBytes into the FT_In_Buffer()
                    FTD2XX.FTRead(_FT_RxQ_Bytes)
                    'Check the device status
                    If _FT_Status <> 0 Then
                        _DeviceStatus = _FT_Status
                        _ErrorDescription = GetErrorDescription(_DeviceStatus)
                        Exit Sub
                    End If
                    ' At timeout the queued bytes, counted by the previous pass's status poll, are
                    ' read and checked in the plain layout, so a short device error reply is
                    ' reported as its own error instead of as a timeout.
                    If _FT_In_Buffer(0) <> PacketNumberReceived Then
                        _ErrorDescription = "Packet Number Error"
                        Exit Sub
                    End If
                    If _FT_In_Buffer(2) <> CommandReceived Then
                        ' &H4C to &H4F in the command position are device error codes, each mapped
                        ' to its own description; any other mismatch is a command number error.
                        ' The same mapping recurs in every command check below.
                        If _FT_In_Buffer(2) = &H4C Then
                            _ErrorDescription = "TEDS Error"
                        ElseIf _FT_In_Buffer(2) = &H4D Then
                            _ErrorDescription = "Command Error"
                        ElseIf _FT_In_Buffer(2) = &H4E Then
                            _ErrorDescription = "Packet Frame Error"
                        ElseIf _FT_In_Buffer(2) = &H4F Then
                            _ErrorDescription = "Packet Command Error"
                        Else
                            _ErrorDescription = "Command Number Error"
                        End If
                        Exit Sub
                    End If
                End If
                'Else purge the buffers
                FTD2XX.FTPurge()
                ' Reached when fewer than 4 bytes were queued, or when the queued bytes carried
                ' the expected number and command, so a late but well-formed reply is still
                ' reported as a timeout and dropped by the purge.
                _ErrorDescription = "Timeout Error"
                Exit Sub
            End If
            'Check the device status
            FTD2XX.FTGetStatus()
            ' A non-zero driver status ends the read at once, with the description looked up from
            ' the status code.
            If _FT_Status <> 0 Then
                _DeviceStatus = _FT_Status
                _ErrorDescription = GetErrorDescription(_DeviceStatus)
                Exit Sub
            End If
            'Check the RxQBytes
            If _FT_RxQ_Bytes >= PacketSizeReceived Then
                'Read the RxQBytes into the FT_In_Buffer()
                FTD2XX.FTRead(_FT_RxQ_Bytes)
                'Check the device status
                If _FT_Status <> 0 Then
                    _DeviceStatus = _FT_Status
                    _ErrorDescription = GetErrorDescription(_DeviceStatus)
                    Exit Sub
                End If
            End If
            'Check that all the expected data was captured within the TimeOut period
        Loop Until _FT_RxQ_Bytes >= PacketSizeReceived

        ' An &HFF-led reply is one byte longer than PacketSizeReceived, so when the queue held
        ' exactly PacketSizeReceived bytes this fetches the missing end byte before the checks
        ' below.
        If Not ReadLastByteOfPrefixedReply(TimeOut) Then Exit Sub

        'If FT_In_Buffer(0) is 255 then extract the AdditionalPacketInfo
        If _FT_In_Buffer(0) = &HFF Then
            ' &HFF-led layout: packet number at 1, size at 2, command at 3, data from 4, end byte
            ' at PacketSizeReceived.
            If _FT_In_Buffer(1) <> PacketNumberReceived Then
                _ErrorDescription = "Packet Number Error"
                'Error occurred beyond scope of control
                Exit Sub
            End If
            ' A size byte of 5 with an error code in the command position is a device error reply.
            ' It is reported as that error before the size check, which would otherwise report a
            ' size mismatch whenever a longer reply was expected. A size of 5 with any other
            ' command byte falls through to the normal checks.
            If _FT_In_Buffer(2) = &H5 Then
                If _FT_In_Buffer(3) = &H4C Then
                    _ErrorDescription = "TEDS Error"
                    Exit Sub
                ElseIf _FT_In_Buffer(3) = &H4D Then
                    _ErrorDescription = "Command Error"
                    Exit Sub
                ElseIf _FT_In_Buffer(3) = &H4E Then
                    _ErrorDescription = "Packet Frame Error"
                    Exit Sub
                ElseIf _FT_In_Buffer(3) = &H4F Then
                    _ErrorDescription = "Packet Command Error"
                    Exit Sub
                End If
            End If
            If _FT_In_Buffer(2) <> PacketSizeReceived Then
                _ErrorDescription = "Packet Size Error"
                'Error occurred beyond scope of control
                Exit Sub
            End If
            If _FT_In_Buffer(3) <> CommandReceived Then
                If _FT_In_Buffer(3) = &H4C Then
                    _ErrorDescription = "TEDS Error"
                ElseIf _FT_In_Buffer(3) = &H4D Then
                    _ErrorDescription = "Command Error"
                ElseIf _FT_In_Buffer(3) = &H4E Then
                    _ErrorDescription = "Packet Frame Error"
                ElseIf _FT_In_Buffer(3) = &H4F Then
                    _ErrorDescription = "Packet Command Error"
                Else
                    _ErrorDescription = "Command Number Error"
                End If
                'Error occurred beyond scope of control
                Exit Sub
            End If
            ' PacketSizeReceived - 1 + 1 is the last index of the &HFF-led reply; for size 6 the
            ' end byte is read at index 6, not 5.
            If _FT_In_Buffer(PacketSizeReceived - 1 + 1) <> EndOfPacket Then
                _ErrorDescription = "End Of Packet Error"
                'Error occurred beyond scope of control
                Exit Sub
            End If
            'Read the Data
            If PacketSizeReceived = &H5 Then
                ' Data bytes per size: 5 bytes carry 1 data byte (number, size, command, data,
                ' end), 6 carry 2, 7 carry 3, 8 carry 4, 10 carry 6 and 12 carry 8. Sizes not
                ' listed here leave Data1 to Data8 at zero.
                Data1 = _FT_In_Buffer(4)
            ElseIf PacketSizeReceived = &H6 Then
                Data1 = _FT_In_Buffer(4)
                Data2 = _FT_In_Buffer(5)
            ElseIf PacketSizeReceived = &H7 Then
                Data1 = _FT_In_Buffer(4)
                Data2 = _FT_In_Buffer(5)
                Data3 = _FT_In_Buffer(6)
            ElseIf PacketSizeReceived = &H8 Then
                Data1 = _FT_In_Buffer(4)
                Data2 = _FT_In_Buffer(5)
                Data3 = _FT_In_Buffer(6)
                Data4 = _FT_In_Buffer(7)
            ElseIf PacketSizeReceived = &HA Then
                Data1 = _FT_In_Buffer(4)
                Data2 = _FT_In_Buffer(5)
                Data3 = _FT_In_Buffer(6)
                Data4 = _FT_In_Buffer(7)
                Data5 = _FT_In_Buffer(8)
                Data6 = _FT_In_Buffer(9)
            ElseIf PacketSizeReceived = &HC Then
                Data1 = _FT_In_Buffer(4)
                Data2 = _FT_In_Buffer(5)
                Data3 = _FT_In_Buffer(6)
                Data4 = _FT_In_Buffer(7)
                Data5 = _FT_In_Buffer(8)
                Data6 = _FT_In_Buffer(9)
                Data7 = _FT_In_Buffer(10)
                Data8 = _FT_In_Buffer(11)
            ElseIf PacketSizeReceived = &H44 Then
                ' &H44 (68) is 3 header bytes + 64 display characters + end byte; the characters
                ' start at index 4 because of the &HFF lead.
                GetDisplayPage(4)
            ElseIf PacketSizeReceived = &H85 Then
                ' &H85 (133) is 3 header bytes + page number + 128 register bytes + end byte.
                GetPageRegister(4)
            End If
            ' PacketSizeReceived grows by one so GetPacketReceived hex-encodes the &HFF lead as
            ' well. The field keeps the larger value after return, so it must be set again before
            ' the next read.
            PacketSizeReceived = PacketSizeReceived + 1
            GetPacketReceived()
        Else
            ' Plain layout: packet number at 0, size at 1, command at 2, data from 3, end byte at
            ' PacketSizeReceived - 1.
            If _FT_In_Buffer(0) <> PacketNumberReceived Then
                _ErrorDescription = "Packet Number Error"
                'Error occurred beyond scope of control
                Exit Sub
            End If
            ' Same device error reply test as in the &HFF-led branch, one index earlier.
            If _FT_In_Buffer(1) = &H5 Then
                If _FT_In_Buffer(2) = &H4C Then
                    _ErrorDescription = "TEDS Error"
                    Exit Sub
                ElseIf _FT_In_Buffer(2) = &H4D Then
                    _ErrorDescription = "Command Error"
                    Exit Sub
                ElseIf _FT_In_Buffer(2) = &H4E Then
                    _ErrorDescription = "Packet Frame Error"
                    Exit Sub
                ElseIf _FT_In_Buffer(2) = &H4F Then
                    _ErrorDescription = "Packet Command Error"
                    Exit Sub
                End If
                'Error occurred beyond scope of control
            End If
            If _FT_In_Buffer(1) <> PacketSizeReceived Then
                _ErrorDescription = "Packet Size Error"
                'Error occurred beyond scope of control
                Exit Sub
            End If
            If _FT_In_Buffer(2) <> CommandReceived Then
                If _FT_In_Buffer(2) = &H4C Then
                    _ErrorDescription = "TEDS Error"
                ElseIf _FT_In_Buffer(2) = &H4D Then
                    _ErrorDescription = "Command Error"
                ElseIf _FT_In_Buffer(2) = &H4E Then
                    _ErrorDescription = "Packet Frame Error"
                ElseIf _FT_In_Buffer(2) = &H4F Then
                    _ErrorDescription = "Packet Command Error"
                Else
                    _ErrorDescription = "Command Number Error"
                End If
                'Error occurred beyond scope of control
                Exit Sub
            End If
            ' For size 6 the end byte is checked at index 5.
            If _FT_In_Buffer(PacketSizeReceived - 1) <> EndOfPacket Then
                _ErrorDescription = "End Of Packet Error"
                'Error occurred beyond scope of control
                Exit Sub
            End If
            'Read the Data
            If PacketSizeReceived = &H5 Then
                ' Same size-to-data mapping as above, with data starting at index 3.
                Data1 = _FT_In_Buffer(3)
            ElseIf PacketSizeReceived = &H6 Then
                Data1 = _FT_In_Buffer(3)
                Data2 = _FT_In_Buffer(4)
            ElseIf PacketSizeReceived = &H7 Then
                Data1 = _FT_In_Buffer(3)
                Data2 = _FT_In_Buffer(4)
                Data3 = _FT_In_Buffer(5)
            ElseIf PacketSizeReceived = &H8 Then
                Data1 = _FT_In_Buffer(3)
                Data2 = _FT_In_Buffer(4)
                Data3 = _FT_In_Buffer(5)
                Data4 = _FT_In_Buffer(6)
            ElseIf PacketSizeReceived = &HA Then
                Data1 = _FT_In_Buffer(3)
                Data2 = _FT_In_Buffer(4)
                Data3 = _FT_In_Buffer(5)
                Data4 = _FT_In_Buffer(6)
                Data5 = _FT_In_Buffer(7)
                Data6 = _FT_In_Buffer(8)
            ElseIf PacketSizeReceived = &HC Then
                Data1 = _FT_In_Buffer(3)
                Data2 = _FT_In_Buffer(4)
                Data3 = _FT_In_Buffer(5)
                Data4 = _FT_In_Buffer(6)
                Data5 = _FT_In_Buffer(7)
                Data6 = _FT_In_Buffer(8)
                Data7 = _FT_In_Buffer(9)
                Data8 = _FT_In_Buffer(10)
            ElseIf PacketSizeReceived = &H44 Then
                GetDisplayPage(3)
            ElseIf PacketSizeReceived = &H85 Then
                GetPageRegister(3)
            End If
            GetPacketReceived()
        End If

        ' Only reached when every check passed, so callers can tell success by this string.
        ReadStatus = "Finished"

    End Sub


    ''' <summary>
    ''' Reads and checks replies like ReadPacket, with three differences. On timeout,
    ''' _PacketReceived is filled with a hex dump of the buffer before purging. A packet number
    ''' mismatch in the plain layout also fills it. There is no size-5 device error reply test, so
    ''' such a reply surfaces as a size or command mismatch.
    ''' </summary>
    Private Sub ReadPacket2(ByVal TimeOut As Integer)

        If _VirtualMode = True Then Exit Sub

        Dim i As Integer

        _PacketReceived = ""
        _DisplayPage = ""
        ReadStatus = ""
        Data1 = &H0
        Data2 = &H0
        Data3 = &H0
        Data4 = &H0
        Data5 = &H0
        Data6 = &H0
        Data7 = &H0
        Data8 = &H0
        'Check that the PacketSizeSent value is enough to fill the FTD2xx_In_Buffer(0) untill FTD2xx_In_Buffer(3)
        LastTickCount = System.Environment.TickCount
        Do
            'When the elapsed time exceeds the TimeOut period
            If System.Environment.TickCount - LastTickCount > TimeOut Then
                'Check the RxQBytes
                If _FT_RxQ_Bytes >= 4 Then
                    'Read the RxQBytes into the FT_In_Buffer()
                    FTD2XX.FTRead(_FT_RxQ_Bytes)
                    'Check the device status
                    If _FT_Status <> 0 Then
                        _DeviceStatus = _FT_Status
                        _ErrorDescription = GetErrorDescription(_DeviceStatus)
                        Exit Sub
                    End If
                    If _FT_In_Buffer(0) <> PacketNumberReceived Then
                        _ErrorDescription = "Packet Number Error"
                        Exit Sub
                    End If
                    If _FT_In_Buffer(2) <> CommandReceived Then
                        If _FT_In_Buffer(2) = &H4C Then
                            _ErrorDescription = "TEDS Error"
                        ElseIf _FT_In_Buffer(2) = &H4D Then
                            _ErrorDescription = "Command Error"
                        ElseIf _FT_In_Buffer(2) = &H4E Then
                            _ErrorDescription = "Packet Frame Error"
                        ElseIf _FT_In_Buffer(2) = &H4F Then
                            _ErrorDescription = "Packet Command Error"
                        Else
                            _ErrorDescription = "Command Number Error"
                        End If
                        Exit Sub
                    End If
                End If
                'Get Packetreceived
                GetPacketReceived()
                'Else purge the buffers
                FTD2XX.FTPurge()
                ' The hex dump taken just above keeps the first PacketSizeReceived buffer bytes
                ' for inspection after the timeout, while the purge drops anything still queued.
                _ErrorDescription = "Timeout Error"
                Exit Sub
            End If
            'Check the device status
            FTD2XX.FTGetStatus()
            If _FT_Status <> 0 Then
                _DeviceStatus = _FT_Status
                _ErrorDescription = GetErrorDescription(_DeviceStatus)
                Exit Sub
            End If
            'Check the RxQBytes
            If _FT_RxQ_Bytes >= PacketSizeReceived Then
                'Read the RxQBytes into the FT_In_Buffer()
                FTD2XX.FTRead(_FT_RxQ_Bytes)
                'Check the device status
                If _FT_Status <> 0 Then
                    _DeviceStatus = _FT_Status
                    _ErrorDescription = GetErrorDescription(_DeviceStatus)
                    Exit Sub
                End If
            End If
            'Check that all the expected data was captured within the TimeOut period
        Loop Until _FT_RxQ_Bytes >= PacketSizeReceived

        ' Fetches the missing end byte of an &HFF-led reply, as in ReadPacket.
        If Not ReadLastByteOfPrefixedReply(TimeOut) Then Exit Sub

        'If FT_In_Buffer(0) is 255 then extract the AdditionalPacketInfo
        If _FT_In_Buffer(0) = &HFF Then
            If _FT_In_Buffer(1) <> PacketNumberReceived Then
                _ErrorDescription = "Packet Number Error"
                'Error occurred beyond scope of control
                Exit Sub
            End If
            ' Without ReadPacket's size-5 test, a short device error reply here is reported as a
            ' size mismatch unless 5 was the expected size.
            If _FT_In_Buffer(2) <> PacketSizeReceived Then
                _ErrorDescription = "Packet Size Error"
                'Error occurred beyond scope of control
                Exit Sub
            End If
            If _FT_In_Buffer(3) <> CommandReceived Then
                If _FT_In_Buffer(3) = &H4C Then
                    _ErrorDescription = "TEDS Error"
                ElseIf _FT_In_Buffer(3) = &H4D Then
                    _ErrorDescription = "Command Error"
                ElseIf _FT_In_Buffer(3) = &H4E Then
                    _ErrorDescription = "Packet Frame Error"
                ElseIf _FT_In_Buffer(3) = &H4F Then
                    _ErrorDescription = "Packet Command Error"
                Else
                    _ErrorDescription = "Command Number Error"
                End If
                'Error occurred beyond scope of control
                Exit Sub
            End If
            ' The end byte sits at index PacketSizeReceived in the &HFF-led layout.
            If _FT_In_Buffer(PacketSizeReceived - 1 + 1) <> EndOfPacket Then
                _ErrorDescription = "End Of Packet Error"
                'Error occurred beyond scope of control
                Exit Sub
            End If
            'Read the Data
            If PacketSizeReceived = &H5 Then
                Data1 = _FT_In_Buffer(4)
            ElseIf PacketSizeReceived = &H6 Then
                Data1 = _FT_In_Buffer(4)
                Data2 = _FT_In_Buffer(5)
            ElseIf PacketSizeReceived = &H7 Then
                Data1 = _FT_In_Buffer(4)
                Data2 = _FT_In_Buffer(5)
                Data3 = _FT_In_Buffer(6)
            ElseIf PacketSizeReceived = &H8 Then
                Data1 = _FT_In_Buffer(4)
                Data2 = _FT_In_Buffer(5)
                Data3 = _FT_In_Buffer(6)
                Data4 = _FT_In_Buffer(7)
            ElseIf PacketSizeReceived = &HA Then
                Data1 = _FT_In_Buffer(4)
                Data2 = _FT_In_Buffer(5)
                Data3 = _FT_In_Buffer(6)
                Data4 = _FT_In_Buffer(7)
                Data5 = _FT_In_Buffer(8)
                Data6 = _FT_In_Buffer(9)
            ElseIf PacketSizeReceived = &HC Then
                Data1 = _FT_In_Buffer(4)
                Data2 = _FT_In_Buffer(5)
                Data3 = _FT_In_Buffer(6)
                Data4 = _FT_In_Buffer(7)
                Data5 = _FT_In_Buffer(8)
                Data6 = _FT_In_Buffer(9)
                Data7 = _FT_In_Buffer(10)
                Data8 = _FT_In_Buffer(11)
            ElseIf PacketSizeReceived = &H44 Then
                GetDisplayPage(4)
            ElseIf PacketSizeReceived = &H85 Then
                GetPageRegister(4)
            End If
            ' Includes the lead byte in the hex dump; PacketSizeReceived stays one larger after
            ' return.
            PacketSizeReceived = PacketSizeReceived + 1
            GetPacketReceived()
        Else
            If _FT_In_Buffer(0) <> PacketNumberReceived Then
                _ErrorDescription = "Packet Number Error"
                ' The received bytes are kept as hex before leaving on a number mismatch.
                GetPacketReceived()
                'Error occurred beyond scope of control
                Exit Sub
            End If
            If _FT_In_Buffer(1) <> PacketSizeReceived Then
                _ErrorDescription = "Packet Size Error"
                'Error occurred beyond scope of control
                Exit Sub
            End If
            If _FT_In_Buffer(2) <> CommandReceived Then
                If _FT_In_Buffer(2) = &H4C Then
                    _ErrorDescription = "TEDS Error"
                ElseIf _FT_In_Buffer(2) = &H4D Then
                    _ErrorDescription = "Command Error"
                ElseIf _FT_In_Buffer(2) = &H4E Then
                    _ErrorDescription = "Packet Frame Error"
                ElseIf _FT_In_Buffer(2) = &H4F Then
                    _ErrorDescription = "Packet Command Error"
                Else
                    _ErrorDescription = "Command Number Error"
                End If
                'Error occurred beyond scope of control
                Exit Sub
            End If
            If _FT_In_Buffer(PacketSizeReceived - 1) <> EndOfPacket Then
                _ErrorDescription = "End Of Packet Error"
                'Error occurred beyond scope of control
                Exit Sub
            End If
            'Read the Data
            If PacketSizeReceived = &H5 Then
                Data1 = _FT_In_Buffer(3)
            ElseIf PacketSizeReceived = &H6 Then
                Data1 = _FT_In_Buffer(3)
                Data2 = _FT_In_Buffer(4)
            ElseIf PacketSizeReceived = &H7 Then
                Data1 = _FT_In_Buffer(3)
                Data2 = _FT_In_Buffer(4)
                Data3 = _FT_In_Buffer(5)
            ElseIf PacketSizeReceived = &H8 Then
                Data1 = _FT_In_Buffer(3)
                Data2 = _FT_In_Buffer(4)
                Data3 = _FT_In_Buffer(5)
                Data4 = _FT_In_Buffer(6)
            ElseIf PacketSizeReceived = &HA Then
                Data1 = _FT_In_Buffer(3)
                Data2 = _FT_In_Buffer(4)
                Data3 = _FT_In_Buffer(5)
                Data4 = _FT_In_Buffer(6)
                Data5 = _FT_In_Buffer(7)
                Data6 = _FT_In_Buffer(8)
            ElseIf PacketSizeReceived = &HC Then
                Data1 = _FT_In_Buffer(3)
                Data2 = _FT_In_Buffer(4)
                Data3 = _FT_In_Buffer(5)
                Data4 = _FT_In_Buffer(6)
                Data5 = _FT_In_Buffer(7)
                Data6 = _FT_In_Buffer(8)
                Data7 = _FT_In_Buffer(9)
                Data8 = _FT_In_Buffer(10)
            ElseIf PacketSizeReceived = &H44 Then
                GetDisplayPage(3)
            ElseIf PacketSizeReceived = &H85 Then
                GetPageRegister(3)
            End If
            GetPacketReceived()
        End If

        ' Set only after all checks pass.
        ReadStatus = "Finished"

    End Sub


    ''' <summary>
    ''' A reply with the &amp;HFF leading byte is one byte longer than PacketSizeReceived. When only
    ''' PacketSizeReceived bytes were read, this waits until TimeOut for the last byte and places
    ''' it at index PacketSizeReceived. It returns False, with _ErrorDescription set, on a timeout
    ''' or a driver error.
    ''' </summary>
    Private Function ReadLastByteOfPrefixedReply(ByVal TimeOut As Integer) As Boolean
        ' Or evaluates both sides. A plain reply needs no extra read, and neither does an &HFF-led
        ' one whose first read already took more than PacketSizeReceived bytes.
        If _FT_In_Buffer(0) <> &HFF Or _FT_RxQ_Bytes <> PacketSizeReceived Then Return True
        ' Polls until the driver reports an error or at least one byte is queued. The deadline is
        ' measured from LastTickCount, so the caller must have started its window before calling.
        Do
            If System.Environment.TickCount - LastTickCount > TimeOut Then
                FTD2XX.FTPurge()
                _ErrorDescription = "Timeout Error"
                Return False
            End If
            FTD2XX.FTGetStatus()
        Loop Until _FT_Status <> 0 Or _FT_RxQ_Bytes >= 1
        ' The read is skipped when the wait ended on a driver error, which is then reported below.
        If _FT_Status = 0 Then FTD2XX.FTRead(1)
        If _FT_Status <> 0 Then
            _DeviceStatus = _FT_Status
            _ErrorDescription = GetErrorDescription(_DeviceStatus)
            Return False
        End If
        ' The single-byte read lands at index 0 over the &HFF lead, so it is moved to index
        ' PacketSizeReceived and the lead restored. With PacketSizeReceived 6, indices 0 to 5 hold
        ' [&HFF, number, 6, command, d1, d2]; the late end byte arrives at 0, is copied to 6, and
        ' index 0 becomes &HFF again.
        _FT_In_Buffer(PacketSizeReceived) = _FT_In_Buffer(0)
        _FT_In_Buffer(0) = &HFF
        Return True
    End Function


    ''' <summary>
    ''' Builds _PacketReceived as two uppercase hex digits per byte over the first
    ''' PacketSizeReceived buffer bytes, so bytes 3 and 255 give "03FF". Its length therefore
    ''' depends on PacketSizeReceived matching the packet just read.
    ''' </summary>
    Private Sub GetPacketReceived()

        If _VirtualMode = True Then Exit Sub

        Dim i As Integer
        Dim PacketData As String
        _PacketReceived = ""

        For i = 0 To PacketSizeReceived - 1
            PacketData = Hex(_FT_In_Buffer(i).ToString)
            If PacketData.Length < 1 Then
                PacketData = "00"
            ElseIf PacketData.Length < 2 Then
                ' Hex drops leading zeros, so single-digit values get a 0 to keep every byte two
                ' characters wide; 10 becomes "0A".
                PacketData = "0" & PacketData
            End If
            _PacketReceived = _PacketReceived & PacketData
        Next i

    End Sub


    ''' <summary>
    ''' Decodes 64 display bytes starting at StartIndex into four 16-character LCD lines and joins
    ''' them into _DisplayPage. StartIndex is 3 for the plain layout and 4 for the &amp;HFF-led one,
    ''' so the buffer must hold at least StartIndex + 64 bytes.
    ''' </summary>
    Private Sub GetDisplayPage(ByVal StartIndex As Integer)

        If _VirtualMode = True Then Exit Sub

        Dim i As Integer
        Dim strPageBuffer As String
        _DisplayPage = ""
        _LCDLine1 = ""
        _LCDLine2 = ""
        _LCDLine3 = ""
        _LCDLine4 = ""

        For i = StartIndex To StartIndex + 15
            ' Byte values 0 to 31 are shifted up by 256 to code points U+0100 to U+011F, so they
            ' come out as printable characters instead of control characters; byte 5 becomes
            ' ChrW(261). Other values map to the same code point as the byte.
            If CDbl(_FT_In_Buffer(i).ToString()) >= 0 And CDbl(_FT_In_Buffer(i).ToString()) <= 31 Then
                strPageBuffer = ChrW(CInt(CDbl(_FT_In_Buffer(i).ToString()) + 256)) 'Get the Page Buffers
            Else
                strPageBuffer = ChrW(CInt(_FT_In_Buffer(i).ToString)) 'Get the Page Buffers
            End If
            _LCDLine1 = _LCDLine1 & strPageBuffer 'Get the Display Details
        Next i

        For i = StartIndex + 16 To StartIndex + 31
            If CDbl(_FT_In_Buffer(i).ToString()) >= 0 And CDbl(_FT_In_Buffer(i).ToString()) <= 31 Then
                strPageBuffer = ChrW(CInt(CDbl(_FT_In_Buffer(i).ToString()) + 256)) 'Get the Page Buffers
            Else
                strPageBuffer = ChrW(CInt(_FT_In_Buffer(i).ToString)) 'Get the Page Buffers
            End If
            _LCDLine2 = _LCDLine2 & strPageBuffer 'Get the Display Details
        Next i

        For i = StartIndex + 32 To StartIndex + 47
            If CDbl(_FT_In_Buffer(i).ToString()) >= 0 And CDbl(_FT_In_Buffer(i).ToString()) <= 31 Then
                strPageBuffer = ChrW(CInt(CDbl(_FT_In_Buffer(i).ToString()) + 256)) 'Get the Page Buffers
            Else
                strPageBuffer = ChrW(CInt(_FT_In_Buffer(i).ToString)) 'Get the Page Buffers
            End If
            _LCDLine3 = _LCDLine3 & strPageBuffer 'Get the Display Details
        Next i

        For i = StartIndex + 48 To StartIndex + 63
            If CDbl(_FT_In_Buffer(i).ToString()) >= 0 And CDbl(_FT_In_Buffer(i).ToString()) <= 31 Then
                strPageBuffer = ChrW(CInt(CDbl(_FT_In_Buffer(i).ToString()) + 256)) 'Get the Page Buffers
            Else
                strPageBuffer = ChrW(CInt(_FT_In_Buffer(i).ToString)) 'Get the Page Buffers
            End If
            _LCDLine4 = _LCDLine4 & strPageBuffer 'Get the Display Details
        Next i

        ' The four lines are joined back to back, 64 characters with no separators.
        _DisplayPage = _LCDLine1 + _LCDLine2 + _LCDLine3 + _LCDLine4

    End Sub


    ''' <summary>
    ''' Unpacks a page-register reply. The byte at StartIndex is the page number and the next 128
    ''' bytes are copied into _PageRegister, which must hold at least 128 elements. With StartIndex
    ''' 3 this reads indices 3 to 131, leaving the end byte at 132 of the 133-byte reply.
    ''' </summary>
    Private Sub GetPageRegister(ByVal StartIndex As Integer)

        If _VirtualMode = True Then Exit Sub

        Dim i As Integer

        _PageNumber = &H0
        Array.Clear(_PageRegister, 0, 128)
        _PageNumber = _FT_In_Buffer(StartIndex)

        'Get the PageRegister Buffer
        For i = 0 To 127
            _PageRegister(i) = _FT_In_Buffer(StartIndex + 1 + i) 'Get the PageessData
        Next i

    End Sub


    ''' <summary>
    ''' Reads a fast-data reply whose length is not known in advance. It waits until the queued
    ''' count is 4 frame bytes plus a whole number of samples and takes that count as
    ''' PacketSizeReceived, then validates the frame by its command byte. TimeOut is in
    ''' milliseconds, measured with a Stopwatch.
    ''' </summary>
    Private Sub ReadFastPacket(ByVal TimeOut As Double)

        If _VirtualMode = True Then Exit Sub

        Dim PacketByteSize As Integer = 0

        ' Sample width depends on board type and sampling-rate setting. Board 1 uses 3 bytes at
        ' setting 13 and 2 at setting 14, board 4 switches between settings 12 and 13, and board 8
        ' always uses 3. Board types not listed leave PacketByteSize at 0, so the board type must
        ' be one of these.
        Select Case TypeofBoardValue
            Case 1, 2, 3, 6, 7, 11, 12, 13, 16, 17, 19
                If Sampling_Rate_Setting <= 13 Then
                    PacketByteSize = 3
                ElseIf Sampling_Rate_Setting >= 14 Then
                    PacketByteSize = 2
                End If
            Case 4, 14
                If Sampling_Rate_Setting <= 12 Then
                    PacketByteSize = 3
                ElseIf Sampling_Rate_Setting >= 13 Then
                    PacketByteSize = 2
                End If
            Case 8
                PacketByteSize = 3
            Case 9, 18
                If Sampling_Rate_Setting <= 13 Then
                    PacketByteSize = 4
                ElseIf Sampling_Rate_Setting >= 14 Then
                    PacketByteSize = 3
                End If
        End Select

        ReadFastStatus = ""
        ReadFastPacketStopWatch = System.Diagnostics.Stopwatch.StartNew()

        Do
            'When the elapsed time exceeds the TimeOut period
            If ReadFastPacketStopWatch.Elapsed.TotalMilliseconds >= TimeOut Then
                'Else purge the buffers
                FTD2XX.FTPurge()
                ' Unlike ReadPacket, a timeout here does not inspect partly queued bytes; it
                ' purges and reports a timeout directly.
                _ErrorDescription = "Timeout Error"
                Exit Sub
            End If
            'Check the device status
            FTD2XX.FTGetStatus()
            If _FT_Status <> 0 Then
                _DeviceStatus = _FT_Status
                _ErrorDescription = GetErrorDescription(_DeviceStatus)
                Exit Sub
            End If
            'Check the RxQBytes
            If (_FT_RxQ_Bytes - 4) Mod PacketByteSize = 0 And _FT_RxQ_Bytes >= 4 Then
                ' The expected size is taken from what is queued, replacing any value the caller
                ' set. The size byte check below therefore compares the device's own length field
                ' with the bytes actually received.
                PacketSizeReceived = _FT_RxQ_Bytes
                'Read the RxQBytes into the FT_In_Buffer()
                FTD2XX.FTRead(_FT_RxQ_Bytes)
                'Check the device status
                If _FT_Status <> 0 Then
                    _DeviceStatus = _FT_Status
                    _ErrorDescription = GetErrorDescription(_DeviceStatus)
                    Exit Sub
                End If
            End If
            'Check that all the expected data was captured within the TimeOut period
        Loop Until (_FT_RxQ_Bytes - 4) Mod PacketByteSize = 0 And _FT_RxQ_Bytes >= 4

        ' A zero length byte is treated as an empty reply before the command is examined.
        If _FT_In_Buffer(1) = 0 Then
            _ErrorDescription = "Empty Buffer Error"
            'Error occurred beyond scope of control
            Exit Sub
        End If

        ' The command byte at index 2 selects the checks. &H1, &H43 and &H53 are data replies,
        ' &H4C to &H4F are device error codes, and anything else is a command number error.
        Select Case _FT_In_Buffer(2)
            Case &H1
                If _FT_In_Buffer(0) <> PacketNumberReceived Then
                    _ErrorDescription = "Packet Number Error"
                    'Error occurred beyond scope of control
                    Exit Sub
                End If
                If _FT_In_Buffer(1) <> PacketSizeReceived Then
                    _ErrorDescription = "Packet Size Error"
                    'Error occurred beyond scope of control
                    Exit Sub
                End If
                If _FT_In_Buffer(PacketSizeReceived - 1) <> EndOfPacket Then
                    _ErrorDescription = "End Of Packet Error"
                    'Error occurred beyond scope of control
                    Exit Sub
                End If
                'Get the PacketReceived string
                GetPacketReceived()
            Case &H43
                If _FT_In_Buffer(0) <> PacketNumberReceived Then
                    _ErrorDescription = "Packet Number Error"
                    'Error occurred beyond scope of control
                    Exit Sub
                End If
                ' For &H43 a length mismatch leads to a call to ReadFastPacketFragment with the
                ' same TimeOut, after which the length byte is checked again. The
                ' _ErrorDescription test relies on it being empty on entry, since this method does
                ' not reset it.
                If _FT_In_Buffer(1) <> PacketSizeReceived Then
                    ReadFastPacketFragment(TimeOut)
                    If _ErrorDescription <> "" Then
                        Exit Sub
                    End If
                    If _FT_In_Buffer(1) <> PacketSizeReceived Then
                        _ErrorDescription = "Packet Size Error"
                        'Error occurred beyond scope of control
                        Exit Sub
                    End If
                End If
                If _FT_In_Buffer(PacketSizeReceived - 1) <> EndOfPacket Then
                    _ErrorDescription = "End Of Packet Error"
                    'Error occurred beyond scope of control
                    Exit Sub
                End If
                'Get the PacketReceived string
                GetPacketReceived()
            Case &H53
                If _FT_In_Buffer(0) <> PacketNumberReceived Then
                    _ErrorDescription = "Packet Number Error"
                    'Error occurred beyond scope of control
                    Exit Sub
                End If
                ' &H53 replies get the same fragment handling as &H43.
                If _FT_In_Buffer(1) <> PacketSizeReceived Then
                    ReadFastPacketFragment(TimeOut)
                    If _ErrorDescription <> "" Then
                        Exit Sub
                    End If
                    If _FT_In_Buffer(1) <> PacketSizeReceived Then
                        _ErrorDescription = "Packet Size Error"
                        'Error occurred beyond scope of control
                        Exit Sub
                    End If
                End If
                If _FT_In_Buffer(PacketSizeReceived - 1) <> EndOfPacket Then
                    _ErrorDescription = "End Of Packet Error"
                    'Error occurred beyond scope of control
                    Exit Sub
                End If
                'Get the PacketReceived string
                GetPacketReceived()
            Case &H4C
                _ErrorDescription = "TEDS Error"
                Exit Sub
            Case &H4D
                _ErrorDescription = "Command Error"
                Exit Sub
            Case &H4E
                _ErrorDescription = "Packet Frame Error"
                Exit Sub
            Case &H4F
                _ErrorDescription = "Packet Command Error"
                Exit Sub
            Case Else
                _ErrorDescription = "Command Number Error"
                Exit Sub
        End Select

        ' Reached only when a data reply passed all its checks.
        ReadFastStatus = "Finished"

    End Sub


#End Region

#End Region

End Class
