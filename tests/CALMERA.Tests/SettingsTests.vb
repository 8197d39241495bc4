Imports Xunit

Public Class SettingsTests

    <Fact>
    Public Sub MultiChannelSettingsReadBackPerChannel()
        ' The channel lines set register 0x7F separately per channel: 0xFF on channel 0 and 0 on
        ' channel 1.
        Dim dll = DeviceFile.Open("
board = USB240
channel 0 0x7F = 0xFF
channel 1 0x7F = 0
")
        Dim h = dll.DeviceHandle

        ' The last argument of each setter and getter picks the channel, here channel 1.
        Assert.Equal("0", dll.Set_CrossTalk(h, 1, 1))
        Assert.Equal("0", dll.Set_Number_of_Active_Channels(h, 2, 1))
        Assert.Equal("0", dll.Set_Type_of_Calibration(h, 0, 1))
        Assert.Equal("0", dll.Set_Active_Page_Number(h, 5, 1))
        Assert.Equal("0", dll.Set_Sensitivity(h, 2, 1))
        Assert.Equal("0", dll.Set_Bridge_Resistance(h, 1, 1))

        Assert.Equal("1", dll.Get_CrossTalk(h, 1))
        Assert.Equal("2", dll.Get_Number_of_Active_Channels(h, 1))
        Assert.Equal("0", dll.Get_Type_of_Calibration(h, 1))
        Assert.Equal("5", dll.Get_Active_Page_Number(h, 1))
        Assert.Equal("2", dll.Get_Sensitivity(h, 1))
        Assert.Equal("1", dll.Get_Bridge_Resistance(h, 1))
        ' Channel 0 had 0xFF in register 0x7F and its active page reads 7, so the page number is
        ' taken from part of that register, not the whole byte.
        Assert.Equal("7", dll.Get_Active_Page_Number(h, 0))

        ' Page 8 is refused with "Invalid Active Page Number", while page 5 was accepted above.
        Assert.Equal("Error", dll.Set_Active_Page_Number(h, 8, 1))
        Assert.Equal("Invalid Active Page Number", dll.ErrorDescription)
    End Sub

    <Fact>
    Public Sub ChannelConfigurationOfAUSB250ReadsBack()
        Dim dll = DeviceFile.Open("board = USB250")
        Dim h = dll.DeviceHandle

        ' The configuration is first set to 0. The setters that follow on the same channel then
        ' change what Get_Channel_Configuration reports.
        Assert.Equal("0", dll.Set_Channel_Configuration(h, 0, 1))
        Assert.Equal("0", dll.Set_TEDS_Error_Detection(h, 1, 1))
        Assert.Equal("0", dll.Set_Active_Sound(h, 1, 1))
        Assert.Equal("0", dll.Set_Enabled_Channels(h, 5, 1))

        Assert.Equal("1", dll.Get_TEDS_Error_Detection(h, 1))
        Assert.Equal("1", dll.Get_Active_Sound(h, 1))
        Assert.Equal("5", dll.Get_Enabled_Channels(h, 1))
        ' The read gives 212 rather than the 0 written first, so the TEDS error detection, active
        ' sound and enabled channels written afterward all show up in the channel configuration
        ' value.
        Assert.Equal(CStr(128 + 64 + 20), dll.Get_Channel_Configuration(h, 1))
    End Sub

    <Fact>
    Public Sub VoltageOutputAndFlagsOfAUSB520ShareOneWord()
        Dim dll = DeviceFile.Open("
board = USB520
eeprom 0x7E = 0
")
        Dim h = dll.DeviceHandle

        ' These setters take no channel argument on a USB520. All three values must read back
        ' unchanged, so writing one may not disturb the others.
        Assert.Equal("0", dll.Set_Voltage_Output(h, 7))
        Assert.Equal("0", dll.Set_Active_Page_Number(h, 3))
        Assert.Equal("0", dll.Set_Pulses_Per_Rotation(h, 1000))

        Assert.Equal("7", dll.Get_Voltage_Output(h))
        Assert.Equal("3", dll.Get_Active_Page_Number(h))
        Assert.Equal("1000", dll.Get_Pulses_Per_Rotation(h))

        ' A voltage output of 256 is refused with "Invalid Voltage Output", while 7 was accepted
        ' above.
        Assert.Equal("Error", dll.Set_Voltage_Output(h, 256))
        Assert.Equal("Invalid Voltage Output", dll.ErrorDescription)
    End Sub

    <Fact>
    Public Sub RS232SettingsOfAnIDC100ReadBack()
        Dim dll = DeviceFile.Open("board = IDC100")
        Dim h = dll.DeviceHandle

        ' Baud rate and output format are passed as small codes and read back as the same codes.
        Assert.Equal("0", dll.Set_Baud_Rate(h, 2))
        Assert.Equal("0", dll.Set_RS232_Output_Format(h, 1))

        Assert.Equal("2", dll.Get_Baud_Rate(h))
        Assert.Equal("1", dll.Get_RS232_Output_Format(h))
    End Sub

    <Fact>
    Public Sub NetworkSettingsOfAnETH100ReadBack()
        ' The three eeprom words are where the source MAC is read from, low byte first: 0x2211
        ' yields 0x11 then 0x22.
        Dim dll = DeviceFile.Open("
board = ETH100
eeprom 0x8C = 0x2211
eeprom 0x8E = 0x4433
eeprom 0x90 = 0x6655
")
        Dim h = dll.DeviceHandle

        ' The setters take whole bytes or a whole port number, while each getter answers "0" and
        ' fills one property per byte.
        Assert.Equal("0", dll.Set_Destination_MAC_Address(h, 1, 2, 3, 4, 5, 6))
        Assert.Equal("0", dll.Set_Destination_IP_Address(h, 192, 168, 0, 10))
        Assert.Equal("0", dll.Set_Destination_Port_Number(h, 8080))
        Assert.Equal("0", dll.Set_Source_IP_Address(h, 10, 0, 0, 2))
        Assert.Equal("0", dll.Set_Source_Port_Number(h, 5000))

        Assert.Equal("0", dll.Get_Destination_MAC_Address(h))
        Assert.Equal({1, 2, 3, 4, 5, 6}, {dll.DestinationMACAddress1, dll.DestinationMACAddress2, dll.DestinationMACAddress3,
                                          dll.DestinationMACAddress4, dll.DestinationMACAddress5, dll.DestinationMACAddress6})
        Assert.Equal("0", dll.Get_Destination_IP_Address(h))
        Assert.Equal({192, 168, 0, 10}, {dll.DestinationIPAddress1, dll.DestinationIPAddress2, dll.DestinationIPAddress3, dll.DestinationIPAddress4})
        Assert.Equal("0", dll.Get_Destination_Port_Number(h))
        ' A port comes back as a high and a low byte, for example 8080 = 31 * 256 + 144.
        Assert.Equal(8080, dll.DestinationPortNumber1 * 256 + dll.DestinationPortNumber2)
        Assert.Equal("0", dll.Get_Source_IP_Address(h))
        Assert.Equal({10, 0, 0, 2}, {dll.SourceIPAddress1, dll.SourceIPAddress2, dll.SourceIPAddress3, dll.SourceIPAddress4})
        Assert.Equal("0", dll.Get_Source_Port_Number(h))
        ' 5000 comes back as 19 and 136, since 19 * 256 + 136 = 5000.
        Assert.Equal(5000, dll.SourcePortNumber1 * 256 + dll.SourcePortNumber2)
        ' No setter is called for the source MAC, so these bytes come from the eeprom words in the
        ' board text.
        Assert.Equal("0", dll.Get_Source_MAC_Address(h))
        Assert.Equal({&H11, &H22, &H33, &H44, &H55, &H66}, {dll.SourceMACAddress1, dll.SourceMACAddress2, dll.SourceMACAddress3,
                                                             dll.SourceMACAddress4, dll.SourceMACAddress5, dll.SourceMACAddress6})
    End Sub

    <Fact>
    Public Sub DigitalComponentsOfAnIDA100ReadBack()
        Dim dll = DeviceFile.Open("board = IDA100")
        Dim h = dll.DeviceHandle

        ' The first argument picks the component and the next two are its high and low byte. Here
        ' 0 sets excitation to 10, 2 sets the gain switch to 3, and 5 with 0x12 and 0x34 gives a
        ' sensor sensitivity of 4660.
        Assert.Equal("0", dll.Set_Digital_Components(h, 0, 0, 10))
        Assert.Equal("0", dll.Set_Digital_Components(h, 2, 0, 3))
        Assert.Equal("0", dll.Set_Digital_Components(h, 5, &H12, &H34))
        ' The second argument of Set_Calibration_Mode, 40, is what Get_Span_1_Potentiometer
        ' reports later.
        Assert.Equal("0", dll.Set_Calibration_Mode(h, 1, 40))

        Assert.Equal("10", dll.Get_Excitation(h))
        Assert.Equal("3", dll.Get_Gain_Switch(h))
        Assert.Equal("4660", dll.Get_Sensor_Sensitivity(h))
        Assert.Equal("40", dll.Get_Span_1_Potentiometer(h))
    End Sub

End Class
