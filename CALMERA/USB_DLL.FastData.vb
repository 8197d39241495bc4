' Talks to a USB data-acquisition board through the FTD2XX packet layer, and covers a fast bulk
' data read, a version query and a board reset. Each hardware path works the same way: it sets the
' shared FTD2XX handle, advances the packet number, fills the shared outgoing and expected-reply
' packet fields, calls WritePacket and then a read routine, and stops with "Error" unless the
' status string is "Finished". Fast_Data_Request decodes the FTDI input buffer into the per-device
' fast-logging arrays and also returns the same samples as one delimited text string. In virtual
' mode no packet is sent: the fast read makes up one sample, and the other methods return "0".
Imports System.Globalization

Partial Public Class USB_DLL

    ''' <summary>
    ''' Snapshot of the device's running sample counter, taken just before each sample is stored; it
    ''' becomes the sample number saved in _FastDataLoggingSampleNumber.
    ''' </summary>
    Private _ArrayCounter As Integer
    ''' <summary>
    ''' Result of the last ReadFastPacket call. Fast_Data_Request treats any value other than
    ''' "Finished" as a failed read and returns "Error".
    ''' </summary>
    Private ReadFastStatus As String


    ''' <summary>
    ''' Returns "Error" on failure (with _ErrorDescription set only for board or firmware problems)
    ''' and "" when the board reports no samples. Otherwise it returns every decoded sample as a row
    ''' of delimited fields, with the rows joined end to end and no line breaks. BoardType and
    ''' SamplingRate are strings that the Select Case statements compare as numbers. The Byte
    ''' default of Nothing makes ChannelNumber 0 when it is omitted.
    ''' </summary>
    Public Function Fast_Data_Request(ByVal DeviceHandle As IntPtr, ByVal DelimitedStyle As Integer, ByVal DeviceNumber As Integer, ByVal BoardType As String, ByVal SamplingRate As String, ByVal FirmwareVersion As String, Optional ByVal ChannelNumber As Byte = Nothing) As String

        'This command requests ALL the data that the A/D buffer contains. 

        Dim ArrayCounter As Integer

        ' Cleared first so that an error text or result from an earlier call never leaks into this
        ' one.
        _ErrorDescription = ""
        Fast_Data_Request = ""

        Dim SampleDateAndTime As Date

        ' SampleDelimited separates the fields inside a row and Sample_Temp_Delimited ends each
        ' row; every branch below sets both to the same character.
        Dim SampleDelimited As String = ""
        Dim Sample_Temp_Delimited As String = ""

        'Delimited Style
        'Column 0 = Comma
        'Column 1 = Tab

        If DelimitedStyle = 0 Then 'Column 0 = Comma
            ' Style 0 and any value other than 1 fall back to a comma, so only 1 produces
            ' tab-separated output.
            SampleDelimited = ","
            Sample_Temp_Delimited = ","
        ElseIf DelimitedStyle = 1 Then '1 = %09 Tab
            SampleDelimited = vbTab
            Sample_Temp_Delimited = vbTab
        Else
            SampleDelimited = ","
            Sample_Temp_Delimited = ","
        End If

        ' Virtual mode makes up one sample with the value VirtualNormalDataRequest instead of
        ' talking to hardware.
        If _VirtualMode = True Then

            'Set the culture
            _NumberFormat = CultureInformation.NumberFormat
            ' These format and date/time strings are stored in shared fields for use elsewhere.
            ' This method's own output uses only SampleDateAndTime.
            _DateTimeFormat = CultureInformation.DateTimeFormat

            'Set the Current time and Date
            _CurrentDate = Date.Now.ToString(_DateTimeFormat.LongDatePattern)
            _CurrentTime = Date.Now.ToString(_DateTimeFormat.LongTimePattern)

            'Keep the date and Time the same for this function
            SampleDateAndTime = Date.Now

            ' ArrayCounter is still 0 here, so every virtual call overwrites slot 0 of channel 0
            ' while the device counter keeps rising. NumberOfSamples is 1 because only one sample
            ' is made.
            _ArrayCounter = _FastDataLoggingCounter(DeviceNumber, 0)
            _FastDataLoggingSampleNumber(DeviceNumber, 0, ArrayCounter) = _ArrayCounter
            _FastDataLoggingNumberOfSamples(DeviceNumber, 0, ArrayCounter) = 1
            _FastDataLoggingADCValue(DeviceNumber, 0, ArrayCounter) = VirtualNormalDataRequest
            _FastDataLoggingDateAndTime(DeviceNumber, 0, ArrayCounter) = SampleDateAndTime

            ' Row layout: counter, sample count, value, three empty Ch0–Ch2 columns, then the
            ' timestamp twice. The hardware branches for boards other than 9 and 18 use the same
            ' layout.
            Fast_Data_Request = Fast_Data_Request & _FastDataLoggingCounter(DeviceNumber, 0) & SampleDelimited

            Fast_Data_Request = Fast_Data_Request & 1 & SampleDelimited

            Fast_Data_Request = Fast_Data_Request & VirtualNormalDataRequest & SampleDelimited

            Fast_Data_Request = Fast_Data_Request & SampleDelimited 'Ch0 ADC

            Fast_Data_Request = Fast_Data_Request & SampleDelimited 'Ch1 ADC

            Fast_Data_Request = Fast_Data_Request & SampleDelimited 'Ch2 ADC

            Fast_Data_Request = Fast_Data_Request & SampleDateAndTime & SampleDelimited & SampleDateAndTime & Sample_Temp_Delimited

            ' The counter goes up after the row is written, so the row shows the number before the
            ' increment. For example, a counter of 7 writes a row starting "7," and the next call
            ' starts at 8.
            _FastDataLoggingCounter(DeviceNumber, 0) = _FastDataLoggingCounter(DeviceNumber, 0) + 1

            ' Each rate setting maps to a fixed wait passed to Delay2, with shorter waits for
            ' higher settings, so that virtual calls are spaced like hardware reads. A setting
            ' outside 0–15 matches no case and returns with no wait.
            Select Case SamplingRate

                Case 0
                    Me.Delay2(400)
                Case 1
                    Me.Delay2(100)
                Case 2
                    Me.Delay2(50)
                Case 3
                    Me.Delay2(40)
                Case 4
                    Me.Delay2(33.333333333333336)
                Case 5
                    Me.Delay2(20)
                Case 6
                    Me.Delay2(16.666666666666668)
                Case 7
                    Me.Delay2(12.5)
                Case 8
                    Me.Delay2(10)
                Case 9
                    Me.Delay2(6.666666666666667)
                Case 10
                    Me.Delay2(5)
                Case 11
                    Me.Delay2(4)
                Case 12
                    Me.Delay2(3.3333333333333335)
                Case 13
                    Me.Delay2(2)
                Case 14
                    Me.Delay2(1.3333333333333333)
                Case 15
                    Me.Delay2(1)

            End Select

        Else

            _ErrorDescription = ""
            Fast_Data_Request = ""


            ' The firmware text must convert to a number greater than 3: "4" passes and "3"
            ' returns "Invalid Firmware Version".
            If CDbl(FirmwareVersion) > 3 Then

                'If the Type of Board is invalid then exit the function//
                Select Case BoardType

                    ' The accepted board types are 1–4, 6–9, 11–14 and 16–19. The empty cases
                    ' simply let those values through, and 5, 10, 15 and anything else exit with
                    ' "Invalid Type of Board".
                    Case 1 To 4
                    Case 6 To 9
                    Case 11 To 14
                    Case 16, 17, 18, 19
                    Case Else
                        _ErrorDescription = "Invalid Type of Board"
                        Fast_Data_Request = "Error"
                        Exit Function

                End Select

                ' The handle, board type and rate are copied into shared fields. WritePacket,
                ' ReadFastPacket and the decoding below then read the shared copies rather than
                ' these parameters.
                FTD2XX._FT_Handle = DeviceHandle

                TypeofBoardValue = BoardType

                Sampling_Rate_Setting = SamplingRate

                ' NextPacketNumber runs before the packet fields are filled. The self-assignment
                ' keeps the newly advanced number, and the expected reply must echo that same
                ' number.
                NextPacketNumber()

                'IO type Boards and A/D Boards only
                Select Case TypeofBoardValue

                    ' Boards 9 and 18 send a five-byte &H53 request that carries the channel byte.
                    ' All other boards send a four-byte &H43 request, and the expected reply
                    ' repeats the command that was sent.
                    Case 9, 18

                        PacketNumber = PacketNumber
                        PacketSize = 5
                        Command = &H53
                        Channel = ChannelNumber
                        EndOfPacket = &HAA
                        PacketNumberReceived = PacketNumber
                        PacketSizeReceived = 0
                        CommandReceived = &H53

                        WritePacket(True)

                    Case Else

                        PacketNumber = PacketNumber
                        PacketSize = 4
                        Command = &H43
                        EndOfPacket = &HAA
                        PacketNumberReceived = PacketNumber
                        PacketSizeReceived = 0
                        CommandReceived = &H43

                        WritePacket(False)

                End Select

                ' A write failure jumps to Error_ExitPoint with "Error" and no parsing.
                ' _ErrorDescription stays empty in this case.
                If WriteStatus <> "Finished" Then

                    Fast_Data_Request = "Error"
                    GoTo Error_ExitPoint

                Else

                    'The board has the right time to send to send the data
                    Select Case TypeofBoardValue

                        ' Every board waits 1.5 through Delay2 before reading. The argument to
                        ' ReadFastPacket is 5 for board 8, 100 for boards 17 and 19, and 1 for
                        ' every other board.
                        Case 8

                            Me.Delay2(1.5)

                            ReadFastPacket(5)

                        Case 17, 19

                            Me.Delay2(1.5)

                            ReadFastPacket(100)

                        Case Else

                            Me.Delay2(1.5)

                            ReadFastPacket(1)


                    End Select


                    'At the Sampling Rate of 128 SPS for AX2 Board the board will send the data at
                    'a rate of 200SPS or a 5 msec therefore the fast data poling looks that the time to poll 
                    'the board is greater than the time the board waits to send the data.

                    If ReadFastStatus <> "Finished" Then

                        ' A failed read also returns "Error" through Error_ExitPoint, with the
                        ' buffer left as it is.
                        Fast_Data_Request = "Error"

                        GoTo Error_ExitPoint

                    Else

                        'Set the culture
                        _NumberFormat = CultureInformation.NumberFormat
                        ' The culture fields are refreshed here only after a successful read.
                        _DateTimeFormat = CultureInformation.DateTimeFormat

                        'Set the Current time and Date
                        _CurrentDate = Date.Now.ToString(_DateTimeFormat.LongDatePattern)
                        _CurrentTime = Date.Now.ToString(_DateTimeFormat.LongTimePattern)

                        'Keep the date and Time the same for this function
                        SampleDateAndTime = Date.Now

                        ' SampleDateAndTime was captured once, so every row of this batch carries
                        ' the same timestamp. A reply size of 4 means the packet has no sample
                        ' bytes: the first-slot counts of channels 0–3 are zeroed, "" is returned,
                        ' and the input buffer is not cleared on this path.
                        If PacketSizeReceived = 4 Then

                            _FastDataLoggingNumberOfSamples(DeviceNumber, 0, 0) = 0
                            _FastDataLoggingNumberOfSamples(DeviceNumber, 1, 0) = 0
                            _FastDataLoggingNumberOfSamples(DeviceNumber, 2, 0) = 0
                            _FastDataLoggingNumberOfSamples(DeviceNumber, 3, 0) = 0

                            Fast_Data_Request = ""

                        Else

                            Select Case TypeofBoardValue

                                ' Sample bytes start at buffer index 3, and PacketSizeReceived
                                ' minus 4 gives the number of payload bytes. For these boards,
                                ' rate settings up to 13 send three bytes per sample and settings
                                ' from 14 send two.
                                Case 1, 2, 3, 6, 7, 11, 12, 13, 16, 17, 19

                                    If CDbl(Sampling_Rate_Setting) <= 13 Then

                                        ' Example: a reply size of 19 gives (19−4)/3 = 5 samples
                                        ' read from bytes 3–5, 6–8 and so on through 15–17. Each
                                        ' sample goes into slot ArrayCounter of channel 0.
                                        For ArrayCounter = 0 To ((PacketSizeReceived - 4) / 3) - 1

                                            Data1 = FTD2XX._FT_In_Buffer(3 + ArrayCounter * 3)
                                            Data2 = FTD2XX._FT_In_Buffer(4 + ArrayCounter * 3)
                                            Data3 = FTD2XX._FT_In_Buffer(5 + ArrayCounter * 3)

                                            _ArrayCounter = _FastDataLoggingCounter(DeviceNumber, 0)
                                            _FastDataLoggingSampleNumber(DeviceNumber, 0, ArrayCounter) = _ArrayCounter
                                            ' Every slot stores the total sample count of the
                                            ' packet, not a per-slot value.
                                            _FastDataLoggingNumberOfSamples(DeviceNumber, 0, ArrayCounter) = (PacketSizeReceived - 4) / 3
                                            _FastDataLoggingADCValue(DeviceNumber, 0, ArrayCounter) = Calculate_ADC_Value_Fast_Data_Request(Data1, Data2, Data3)
                                            _FastDataLoggingDateAndTime(DeviceNumber, 0, ArrayCounter) = SampleDateAndTime

                                            Fast_Data_Request = Fast_Data_Request & _FastDataLoggingCounter(DeviceNumber, 0) & SampleDelimited

                                            Fast_Data_Request = Fast_Data_Request & (PacketSizeReceived - 4) / 3 & SampleDelimited

                                            Fast_Data_Request = Fast_Data_Request & Calculate_ADC_Value_Fast_Data_Request(Data1, Data2, Data3) & SampleDelimited

                                            Fast_Data_Request = Fast_Data_Request & SampleDelimited 'Ch0 ADC

                                            Fast_Data_Request = Fast_Data_Request & SampleDelimited 'Ch1 ADC

                                            Fast_Data_Request = Fast_Data_Request & SampleDelimited 'Ch2 ADC

                                            Fast_Data_Request = Fast_Data_Request & SampleDateAndTime & SampleDelimited & SampleDateAndTime & Sample_Temp_Delimited

                                            _FastDataLoggingCounter(DeviceNumber, 0) = _FastDataLoggingCounter(DeviceNumber, 0) + 1

                                        Next

                                    ElseIf CDbl(Sampling_Rate_Setting) >= 14 Then

                                        ' Example: a reply size of 14 gives (14−4)/2 = 5 two-byte
                                        ' samples at bytes 3–4 through 11–12. These are converted
                                        ' by Calculate_ADC_Value_Fast_Data_Request2 instead of the
                                        ' three-byte routine.
                                        For ArrayCounter = 0 To ((PacketSizeReceived - 4) / 2) - 1

                                            Data1 = FTD2XX._FT_In_Buffer(3 + ArrayCounter * 2)
                                            Data2 = FTD2XX._FT_In_Buffer(4 + ArrayCounter * 2)

                                            _ArrayCounter = _FastDataLoggingCounter(DeviceNumber, 0)
                                            _FastDataLoggingSampleNumber(DeviceNumber, 0, ArrayCounter) = _ArrayCounter
                                            _FastDataLoggingNumberOfSamples(DeviceNumber, 0, ArrayCounter) = (PacketSizeReceived - 4) / 2
                                            _FastDataLoggingADCValue(DeviceNumber, 0, ArrayCounter) = Calculate_ADC_Value_Fast_Data_Request2(Data1, Data2)
                                            _FastDataLoggingDateAndTime(DeviceNumber, 0, ArrayCounter) = SampleDateAndTime

                                            Fast_Data_Request = Fast_Data_Request & _FastDataLoggingCounter(DeviceNumber, 0) & SampleDelimited

                                            Fast_Data_Request = Fast_Data_Request & (PacketSizeReceived - 4) / 2 & SampleDelimited

                                            Fast_Data_Request = Fast_Data_Request & Calculate_ADC_Value_Fast_Data_Request2(Data1, Data2) & SampleDelimited

                                            'Condition and Non Conditioned Channels

                                            Fast_Data_Request = Fast_Data_Request & SampleDelimited 'Ch0 ADC

                                            Fast_Data_Request = Fast_Data_Request & SampleDelimited 'Ch1 ADC

                                            Fast_Data_Request = Fast_Data_Request & SampleDelimited 'Ch2 ADC

                                            Fast_Data_Request = Fast_Data_Request & SampleDateAndTime & SampleDelimited & SampleDateAndTime & Sample_Temp_Delimited

                                            _FastDataLoggingCounter(DeviceNumber, 0) = _FastDataLoggingCounter(DeviceNumber, 0) + 1

                                        Next

                                    End If

                                ' Boards 4 and 14 switch to two-byte samples one setting earlier
                                ' than the group above: three bytes up to setting 12, two bytes
                                ' from 13.
                                Case 4, 14

                                    If CDbl(Sampling_Rate_Setting) <= 12 Then

                                        For ArrayCounter = 0 To ((PacketSizeReceived - 4) / 3) - 1

                                            Data1 = FTD2XX._FT_In_Buffer(3 + ArrayCounter * 3)
                                            Data2 = FTD2XX._FT_In_Buffer(4 + ArrayCounter * 3)
                                            Data3 = FTD2XX._FT_In_Buffer(5 + ArrayCounter * 3)

                                            _ArrayCounter = _FastDataLoggingCounter(DeviceNumber, 0)
                                            _FastDataLoggingSampleNumber(DeviceNumber, 0, ArrayCounter) = _ArrayCounter
                                            _FastDataLoggingNumberOfSamples(DeviceNumber, 0, ArrayCounter) = (PacketSizeReceived - 4) / 3
                                            _FastDataLoggingADCValue(DeviceNumber, 0, ArrayCounter) = Calculate_ADC_Value_Fast_Data_Request(Data1, Data2, Data3)
                                            _FastDataLoggingDateAndTime(DeviceNumber, 0, ArrayCounter) = SampleDateAndTime

                                            Fast_Data_Request = Fast_Data_Request & _FastDataLoggingCounter(DeviceNumber, 0) & SampleDelimited

                                            Fast_Data_Request = Fast_Data_Request & (PacketSizeReceived - 4) / 3 & SampleDelimited

                                            Fast_Data_Request = Fast_Data_Request & Calculate_ADC_Value_Fast_Data_Request(Data1, Data2, Data3) & SampleDelimited

                                            'Condition and Non Conditioned Channels

                                            Fast_Data_Request = Fast_Data_Request & SampleDelimited 'Ch0 ADC

                                            Fast_Data_Request = Fast_Data_Request & SampleDelimited 'Ch1 ADC

                                            Fast_Data_Request = Fast_Data_Request & SampleDelimited 'Ch2 ADC

                                            Fast_Data_Request = Fast_Data_Request & SampleDateAndTime & SampleDelimited & SampleDateAndTime & Sample_Temp_Delimited

                                            _FastDataLoggingCounter(DeviceNumber, 0) = _FastDataLoggingCounter(DeviceNumber, 0) + 1

                                        Next

                                    ElseIf CDbl(Sampling_Rate_Setting) >= 13 Then

                                        For ArrayCounter = 0 To ((PacketSizeReceived - 4) / 2) - 1

                                            Data1 = FTD2XX._FT_In_Buffer(3 + ArrayCounter * 2)
                                            Data2 = FTD2XX._FT_In_Buffer(4 + ArrayCounter * 2)


                                            _ArrayCounter = _FastDataLoggingCounter(DeviceNumber, 0)
                                            _FastDataLoggingSampleNumber(DeviceNumber, 0, ArrayCounter) = _ArrayCounter
                                            _FastDataLoggingNumberOfSamples(DeviceNumber, 0, ArrayCounter) = (PacketSizeReceived - 4) / 2
                                            _FastDataLoggingADCValue(DeviceNumber, 0, ArrayCounter) = Calculate_ADC_Value_Fast_Data_Request2(Data1, Data2)
                                            _FastDataLoggingDateAndTime(DeviceNumber, 0, ArrayCounter) = SampleDateAndTime

                                            Fast_Data_Request = Fast_Data_Request & _FastDataLoggingCounter(DeviceNumber, 0) & SampleDelimited

                                            Fast_Data_Request = Fast_Data_Request & (PacketSizeReceived - 4) / 2 & SampleDelimited

                                            Fast_Data_Request = Fast_Data_Request & Calculate_ADC_Value_Fast_Data_Request2(Data1, Data2) & SampleDelimited

                                            'Condition and Non Conditioned Channels

                                            Fast_Data_Request = Fast_Data_Request & SampleDelimited 'Ch0 ADC

                                            Fast_Data_Request = Fast_Data_Request & SampleDelimited 'Ch1 ADC

                                            Fast_Data_Request = Fast_Data_Request & SampleDelimited 'Ch2 ADC

                                            Fast_Data_Request = Fast_Data_Request & SampleDateAndTime & SampleDelimited & SampleDateAndTime & Sample_Temp_Delimited

                                            _FastDataLoggingCounter(DeviceNumber, 0) = _FastDataLoggingCounter(DeviceNumber, 0) + 1


                                        Next

                                    End If

                                ' Board 8 always sends three-byte samples, whatever the rate
                                ' setting.
                                Case 8

                                    For ArrayCounter = 0 To ((PacketSizeReceived - 4) / 3) - 1

                                        Data1 = FTD2XX._FT_In_Buffer(3 + ArrayCounter * 3)
                                        Data2 = FTD2XX._FT_In_Buffer(4 + ArrayCounter * 3)
                                        Data3 = FTD2XX._FT_In_Buffer(5 + ArrayCounter * 3)

                                        _ArrayCounter = _FastDataLoggingCounter(DeviceNumber, 0)
                                        _FastDataLoggingSampleNumber(DeviceNumber, 0, ArrayCounter) = _ArrayCounter
                                        _FastDataLoggingNumberOfSamples(DeviceNumber, 0, ArrayCounter) = (PacketSizeReceived - 4) / 3
                                        _FastDataLoggingADCValue(DeviceNumber, 0, ArrayCounter) = Calculate_ADC_Value_Fast_Data_Request(Data1, Data2, Data3)
                                        _FastDataLoggingDateAndTime(DeviceNumber, 0, ArrayCounter) = SampleDateAndTime

                                        Fast_Data_Request = Fast_Data_Request & _FastDataLoggingCounter(DeviceNumber, 0) & SampleDelimited

                                        Fast_Data_Request = Fast_Data_Request & (PacketSizeReceived - 4) / 3 & SampleDelimited

                                        Fast_Data_Request = Fast_Data_Request & Calculate_ADC_Value_Fast_Data_Request(Data1, Data2, Data3) & SampleDelimited

                                        'Condition and Non Conditioned Channels

                                        Fast_Data_Request = Fast_Data_Request & SampleDelimited 'Ch0 ADC

                                        Fast_Data_Request = Fast_Data_Request & SampleDelimited 'Ch1 ADC

                                        Fast_Data_Request = Fast_Data_Request & SampleDelimited 'Ch2 ADC

                                        Fast_Data_Request = Fast_Data_Request & SampleDateAndTime & SampleDelimited & SampleDateAndTime & Sample_Temp_Delimited

                                        _FastDataLoggingCounter(DeviceNumber, 0) = _FastDataLoggingCounter(DeviceNumber, 0) + 1


                                    Next


                                ' Boards 9 and 18 tag each sample with a leading channel byte
                                ' (0–3). Each channel fills its own slot sequence, while the
                                ' device-wide counter still goes up once per sample.
                                Case 9, 18

                                    'Counter for each channel
                                    Dim UCCounter As Integer = 0
                                    Dim L1Counter As Integer = 0
                                    Dim L2Counter As Integer = 0
                                    Dim L3Counter As Integer = 0
                                    ' This holds the slot index of the channel named by the
                                    ' current sample's first byte.
                                    Dim _ArrayTempCounter As Integer = 0


                                    If CDbl(Sampling_Rate_Setting) <= 13 Then

                                        ' Example: a reply size of 20 gives (20−4)/4 = 4 samples.
                                        ' The first sample's channel byte is at index 3 and its
                                        ' three value bytes are at 4–6.
                                        For ArrayCounter = 0 To ((PacketSizeReceived - 4) / 4) - 1

                                            Data1 = FTD2XX._FT_In_Buffer(3 + ArrayCounter * 4)
                                            Data2 = FTD2XX._FT_In_Buffer(4 + ArrayCounter * 4)
                                            Data3 = FTD2XX._FT_In_Buffer(5 + ArrayCounter * 4)
                                            Data4 = FTD2XX._FT_In_Buffer(6 + ArrayCounter * 4)

                                            ' The slot is chosen from that channel's own counter.
                                            ' For example, the sequence 0, 1, 0 stores into
                                            ' channel 0 slot 0, channel 1 slot 0, then channel 0
                                            ' slot 1.
                                            If Data1 = &H0 Then _ArrayTempCounter = UCCounter
                                            If Data1 = &H1 Then _ArrayTempCounter = L1Counter
                                            If Data1 = &H2 Then _ArrayTempCounter = L2Counter
                                            If Data1 = &H3 Then _ArrayTempCounter = L3Counter

                                            _ArrayCounter = _FastDataLoggingCounter(DeviceNumber, 0)
                                            ' Data1 serves directly as the channel index of the
                                            ' logging arrays, and the sample number is still taken
                                            ' from the shared device counter at channel 0.
                                            _FastDataLoggingSampleNumber(DeviceNumber, Data1, _ArrayTempCounter) = _ArrayCounter
                                            _FastDataLoggingNumberOfSamples(DeviceNumber, Data1, _ArrayTempCounter) = (PacketSizeReceived - 4) / 4
                                            _FastDataLoggingADCValue(DeviceNumber, Data1, _ArrayTempCounter) = Calculate_ADC_Value_Fast_Data_Request(Data2, Data3, Data4)
                                            _FastDataLoggingDateAndTime(DeviceNumber, Data1, _ArrayTempCounter) = SampleDateAndTime

                                            Fast_Data_Request = Fast_Data_Request & _FastDataLoggingCounter(DeviceNumber, 0) & SampleDelimited

                                            Fast_Data_Request = Fast_Data_Request & (PacketSizeReceived - 4) / 4 & SampleDelimited

                                            ' The extra channel column makes these rows one field
                                            ' longer than the rows for other boards.
                                            Fast_Data_Request = Fast_Data_Request & Data1 & SampleDelimited

                                            Fast_Data_Request = Fast_Data_Request & Calculate_ADC_Value_Fast_Data_Request(Data2, Data3, Data4) & SampleDelimited

                                            'Condition and Non Conditioned Channels

                                            Fast_Data_Request = Fast_Data_Request & SampleDelimited 'Ch0 ADC

                                            Fast_Data_Request = Fast_Data_Request & SampleDelimited 'Ch1 ADC

                                            Fast_Data_Request = Fast_Data_Request & SampleDelimited 'Ch2 ADC

                                            Fast_Data_Request = Fast_Data_Request & SampleDateAndTime & SampleDelimited & SampleDateAndTime & Sample_Temp_Delimited

                                            _FastDataLoggingCounter(DeviceNumber, 0) = _FastDataLoggingCounter(DeviceNumber, 0) + 1

                                            ' The channel counter goes up only after the store, so
                                            ' the next sample on the same channel moves to the
                                            ' next slot.
                                            If Data1 = &H0 Then UCCounter = UCCounter + 1
                                            If Data1 = &H1 Then L1Counter = L1Counter + 1
                                            If Data1 = &H2 Then L2Counter = L2Counter + 1
                                            If Data1 = &H3 Then L3Counter = L3Counter + 1

                                        Next

                                    ElseIf CDbl(Sampling_Rate_Setting) >= 14 Then

                                        ' At settings of 14 and above each tagged sample is three
                                        ' bytes: a channel byte and two value bytes, converted by
                                        ' the two-byte routine.
                                        For ArrayCounter = 0 To ((PacketSizeReceived - 4) / 3) - 1

                                            Data1 = FTD2XX._FT_In_Buffer(3 + ArrayCounter * 3)
                                            Data2 = FTD2XX._FT_In_Buffer(4 + ArrayCounter * 3)
                                            Data3 = FTD2XX._FT_In_Buffer(5 + ArrayCounter * 3)

                                            If Data1 = &H0 Then _ArrayTempCounter = UCCounter
                                            If Data1 = &H1 Then _ArrayTempCounter = L1Counter
                                            If Data1 = &H2 Then _ArrayTempCounter = L2Counter
                                            If Data1 = &H3 Then _ArrayTempCounter = L3Counter

                                            _ArrayCounter = _FastDataLoggingCounter(DeviceNumber, 0)
                                            _FastDataLoggingSampleNumber(DeviceNumber, Data1, _ArrayTempCounter) = _ArrayCounter
                                            _FastDataLoggingNumberOfSamples(DeviceNumber, Data1, _ArrayTempCounter) = (PacketSizeReceived - 4) / 3
                                            _FastDataLoggingADCValue(DeviceNumber, Data1, _ArrayTempCounter) = Calculate_ADC_Value_Fast_Data_Request2(Data2, Data3)
                                            _FastDataLoggingDateAndTime(DeviceNumber, Data1, _ArrayTempCounter) = SampleDateAndTime


                                            Fast_Data_Request = Fast_Data_Request & _FastDataLoggingCounter(DeviceNumber, 0) & SampleDelimited

                                            Fast_Data_Request = Fast_Data_Request & (PacketSizeReceived - 4) / 3 & SampleDelimited

                                            Fast_Data_Request = Fast_Data_Request & Data1 & SampleDelimited

                                            Fast_Data_Request = Fast_Data_Request & Calculate_ADC_Value_Fast_Data_Request2(Data2, Data3) & SampleDelimited

                                            'Condition and Non Conditioned Channels

                                            Fast_Data_Request = Fast_Data_Request & SampleDelimited 'Ch0 ADC

                                            Fast_Data_Request = Fast_Data_Request & SampleDelimited 'Ch1 ADC

                                            Fast_Data_Request = Fast_Data_Request & SampleDelimited 'Ch2 ADC

                                            Fast_Data_Request = Fast_Data_Request & SampleDateAndTime & SampleDelimited & SampleDateAndTime & Sample_Temp_Delimited

                                            _FastDataLoggingCounter(DeviceNumber, 0) = _FastDataLoggingCounter(DeviceNumber, 0) + 1

                                            If Data1 = &H0 Then UCCounter = UCCounter + 1
                                            If Data1 = &H1 Then L1Counter = L1Counter + 1
                                            If Data1 = &H2 Then L2Counter = L2Counter + 1
                                            If Data1 = &H3 Then L3Counter = L3Counter + 1

                                        Next

                                    End If

                                    'IO Type Systems do not have a total number of samples
                                    _FastDataLoggingNumberOfSamples(DeviceNumber, 0, 0) = UCCounter
                                    ' After the loop, slot 0 of each channel holds that channel's
                                    ' own sample count, replacing the packet total written during
                                    ' the loop. For example, channels 0, 1, 0 leave 2, 1, 0, 0.
                                    _FastDataLoggingNumberOfSamples(DeviceNumber, 1, 0) = L1Counter
                                    _FastDataLoggingNumberOfSamples(DeviceNumber, 2, 0) = L2Counter
                                    _FastDataLoggingNumberOfSamples(DeviceNumber, 3, 0) = L3Counter

                                Case Else
                                    ' This gives the same result as the board-type check at the
                                    ' top of the hardware path.
                                    _ErrorDescription = "Invalid Type of Board"
                                    Fast_Data_Request = "Error"
                                    Exit Function

                            End Select

                            'Clear the FTDI in buffer for future Reads
                            Array.Clear(FTD2XX._FT_In_Buffer, 0, 128)

                        End If

                    End If

                End If

            Else

                ' Only this firmware case and the board-type cases set _ErrorDescription; write or
                ' read failures leave it empty.
                _ErrorDescription = "Invalid Firmware Version"
                Fast_Data_Request = "Error"

            End If

        End If

' This is reached by GoTo after a failed write or read, with "Error" already set as the result.
Error_ExitPoint:

    End Function


    ''' <summary>
    ''' Sends command &amp;H44 and expects an eight-byte reply that echoes it. The method returns
    ''' "Error" if either step fails and "0" otherwise, and does not return the contents of the
    ''' reply.
    ''' </summary>
    Public Function Version_of_Board(ByVal DeviceHandle As IntPtr) As String

        'When the USB DLL software requests the version of the board, the board will send a  NAK 
        'with the "Software Version", "Type of Board".

        If _VirtualMode = True Then

            ' The integer 0 is converted to the string "0", the same value returned after a
            ' successful hardware query.
            Version_of_Board = 0

        Else

            _ErrorDescription = ""
            Version_of_Board = ""

            FTD2XX._FT_Handle = DeviceHandle

            NextPacketNumber()

            PacketNumber = PacketNumber
            PacketSize = 4
            Command = &H44
            EndOfPacket = &HAA
            PacketNumberReceived = PacketNumber
            PacketSizeReceived = 8
            CommandReceived = &H44

            WritePacket(False)

            If WriteStatus <> "Finished" Then

                Version_of_Board = "Error"

            Else

                ' The read is given 100, compared with 1000 and 10000 in the reset methods.
                ReadPacket(100)

                If ReadStatus <> "Finished" Then

                    Version_of_Board = "Error"

                Else

                    Version_of_Board = 0

                End If

            End If

        End If

    End Function


    ''' <summary>
    ''' Sends reset command &amp;H45 and then needs two replies in order. The first must carry
    ''' command byte &amp;H1 and the current packet number. The second must carry &amp;H45 with
    ''' packet number 0. The method returns "0" only when both arrive with "Finished".
    ''' </summary>
    Public Function Reset_Board(ByVal DeviceHandle As IntPtr) As String

        If _VirtualMode = True Then

            Reset_Board = 0

        Else

            _ErrorDescription = ""
            Reset_Board = ""

            FTD2XX._FT_Handle = DeviceHandle

            NextPacketNumber()

            PacketNumber = PacketNumber
            PacketSize = 4
            Command = &H45
            EndOfPacket = &HAA
            PacketNumberReceived = PacketNumber
            PacketSizeReceived = 4
            ' The first reply is expected to carry &H1 rather than repeat the &H45 that was sent.
            CommandReceived = &H1

            WritePacket(False)

            If WriteStatus <> "Finished" Then

                Reset_Board = "Error"

            Else

                ' The first reply gets 1000 and the second 10000. The expected-reply fields must
                ' be rewritten between the two reads because ReadPacket checks against them.
                ReadPacket(1000)

                If ReadStatus <> "Finished" Then

                    Reset_Board = "Error"

                Else

                    ' The second reply is expected with packet number 0, not the number just sent.
                    PacketNumberReceived = 0
                    PacketSizeReceived = 4
                    CommandReceived = &H45

                    ReadPacket(10000)

                    If ReadStatus <> "Finished" Then

                        Reset_Board = "Error"

                    Else

                        Reset_Board = 0

                    End If

                End If

            End If

        End If

    End Function


    ''' <summary>
    ''' Runs the same two-reply reset sequence as Reset_Board with the same fields and read
    ''' arguments. It is private, so only code inside USB_DLL can call it.
    ''' </summary>
    Private Function Reset_Board2(ByVal DeviceHandle As IntPtr) As String

        If _VirtualMode = True Then

            Reset_Board2 = 0

        Else

            _ErrorDescription = ""
            Reset_Board2 = ""

            FTD2XX._FT_Handle = DeviceHandle

            NextPacketNumber()

            PacketNumber = PacketNumber
            PacketSize = 4
            Command = &H45
            EndOfPacket = &HAA
            PacketNumberReceived = PacketNumber
            PacketSizeReceived = 4
            CommandReceived = &H1

            WritePacket(False)

            If WriteStatus <> "Finished" Then

                Reset_Board2 = "Error"

            Else

                ReadPacket(1000)

                If ReadStatus <> "Finished" Then

                    Reset_Board2 = "Error"

                Else

                    ' The same rewrite as in Reset_Board: the second reply must have packet number
                    ' 0 and command &H45 before the longer read.
                    PacketNumberReceived = 0
                    PacketSizeReceived = 4
                    CommandReceived = &H45

                    ReadPacket(10000)

                    If ReadStatus <> "Finished" Then

                        Reset_Board2 = "Error"

                    Else

                        Reset_Board2 = 0

                    End If

                End If

            End If

        End If

    End Function

End Class
