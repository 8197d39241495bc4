Imports Xunit

Public Class CalibrationTests

    <Fact>
    Public Sub SetsLoadingPointsAndTheirLoads()
        ' The device file feeds the ADC readings 8388608, 9388608 and -1200, and the assertions
        ' below expect them to be captured in that order by the three Set_Loading_Point calls,
        ' whatever point number each call names.
        Dim dll = DeviceFile.Open("
board = USB220
adc = 8388608, 9388608, -1200
")
        Dim h = dll.DeviceHandle

        ' Each setter in this test is expected to answer "0", and the points are set out of order
        ' (0, 15, then 1).
        Assert.Equal("0", dll.Set_Loading_Point(h, 0))
        Assert.Equal("0", dll.Set_Loading_Point(h, 15))
        Assert.Equal("0", dll.Set_Loading_Point(h, 1))
        Assert.Equal("0", dll.Set_Load_of_Loading_Point(h, 0, 0))
        Assert.Equal("0", dll.Set_Load_of_Loading_Point(h, 15, 1000))
        Assert.Equal("0", dll.Set_Number_of_Loading_Points(h, 3))

        ' Each point holds the reading taken when it was set: point 0 holds 8388608, point 15
        ' holds 9388608 and point 1 holds -1200.
        Assert.Equal("8388608", dll.Get_Loading_Point(h, 0))
        Assert.Equal("9388608", dll.Get_Loading_Point(h, 15))
        Assert.Equal("-1200", dll.Get_Loading_Point(h, 1))
        ' Point 2 was never set, so it reads back as "Unassigned" and not as a number.
        Assert.Equal("Unassigned", dll.Get_Loading_Point(h, 2))
        Assert.Equal("1000", dll.Get_Load_of_Loading_Point(h, 15))
        ' The offset load and full-scale load are expected to match the loads given to points 0
        ' and 15, which are 0 and 1000.
        Assert.Equal("0", dll.Get_Offset_Load(h))
        Assert.Equal("1000", dll.Get_Fullscale_Load(h))
        Assert.Equal("3", dll.Get_Number_of_Loading_Points(h))

        ' Unlike Set_Loading_Point, Set_Zero_Correction stores the value it is given (-300) as
        ' point 2, so the earlier "Unassigned" is replaced.
        Assert.Equal("0", dll.Set_Zero_Correction(h, 2, -300))
        Assert.Equal("-300", dll.Get_Loading_Point(h, 2))

        ' Points 0 to 15 are accepted, so 16 fails with "Error" and the description is set to
        ' "Invalid Point".
        Assert.Equal("Error", dll.Get_Loading_Point(h, 16))
        Assert.Equal("Invalid Point", dll.ErrorDescription)
    End Sub

    <Fact>
    Public Sub SensorSettingsReadBackWhatWasSet()
        Dim dll = DeviceFile.Open("board = USB220")
        Dim h = dll.DeviceHandle

        Assert.Equal("0", dll.Set_Sensor_Identification_Number(h, 123456))
        Assert.Equal("0", dll.Set_Unit_Code(h, 34))
        Assert.Equal("0", dll.Set_Decimal_Point(h, 2))
        Assert.Equal("0", dll.Set_Direction(h, 1))
        Assert.Equal("0", dll.Set_Shunt_Value(h, 2986902))
        Assert.Equal("0", dll.Set_Bridge_Resistance(h, 1))
        Assert.Equal("0", dll.Set_Sensitivity(h, 2))
        Assert.Equal("0", dll.Set_Average_Setting(h, 16))
        ' The value &H38 is written directly, and the test expects the PGA setting to read back as
        ' 3. The sampling rate set on the next line reads back separately as 5.
        Assert.Equal("0", dll.Set_ADC_Configuration2(h, &H38))
        Assert.Equal("0", dll.Set_ADC_Configuration(h, 5))
        Assert.Equal("0", dll.Set_Calibration_Code(h, 9))
        Assert.Equal("0", dll.Set_Calibration_Day(h, 21))
        Assert.Equal("0", dll.Set_Calibration_Month(h, 7))
        Assert.Equal("0", dll.Set_Calibration_Year(h, 11))

        Assert.Equal("123456", dll.Get_Sensor_Identification_Number(h))
        Assert.Equal("34", dll.Get_Unit_Code(h))
        Assert.Equal("2", dll.Get_Decimal_Point(h))
        Assert.Equal("1", dll.Get_Direction(h))
        Assert.Equal("2986902", dll.Get_Shunt_Value(h))
        Assert.Equal("1", dll.Get_Bridge_Resistance(h))
        Assert.Equal("2", dll.Get_Sensitivity(h))
        Assert.Equal("16", dll.Get_Average_Setting(h))
        Assert.Equal("3", dll.Get_ADC_PGA_Setting(h))
        Assert.Equal("5", dll.Get_ADC_Sampling_Rate_Setting(h))
        Assert.Equal("9", dll.Get_Calibration_Code(h))
        Assert.Equal("21", dll.Get_Calibration_Day(h))
        Assert.Equal("7", dll.Get_Calibration_Month(h))
        Assert.Equal("11", dll.Get_Calibration_Year(h))

        ' A sampling rate of 16 is rejected, while 5 and 9 are accepted elsewhere in these tests.
        Assert.Equal("Error", dll.Set_ADC_Configuration(h, 16))
        Assert.Equal("Invalid Sampling Rate", dll.ErrorDescription)
    End Sub

    <Fact>
    Public Sub RestoresABackUp()
        Dim dll = DeviceFile.Open("
board = USB220
eeprom 0x6A = 5
")
        Dim h = dll.DeviceHandle

        ' The backup is taken while the unit code is still the 5 preloaded at EEPROM 0x6A, so the
        ' later restore with the same arguments brings 5 back over the 9 written in between.
        Assert.Equal("0", dll.Create_Back_Up(h, 0, 4))
        dll.Set_Unit_Code(h, 9)
        Assert.Equal("9", dll.Get_Unit_Code(h))

        Assert.Equal("0", dll.Restore_Back_Up(h, 0, 4))
        Assert.Equal("5", dll.Get_Unit_Code(h))
    End Sub

    <Fact>
    Public Sub ADCConfigurationOfTheBoardNamedWhenTwoAreOpen()
        ' Two boards use the same protocol and board type and differ only in serial and in the
        ' byte at EEPROM 0x64. The expected readings follow the hex digits of that byte: 0x47
        ' gives PGA 4 and rate 7, and 0x52 gives rate 2.
        DeviceFile.Attach("
[device]
serial = A
protocol = gen0
board = USB220
eeprom 0x64 = 0x47

[device]
serial = K
protocol = gen0
board = USB220
eeprom 0x64 = 0x52
")
        Dim dll As New USB_DLL()
        dll.Open_Device_Connection("A")
        Dim a = dll.DeviceHandle
        dll.Open_Device_Connection("K")
        Dim k = dll.DeviceHandle

        Assert.Equal("4", dll.Get_ADC_PGA_Setting(a))
        Assert.Equal("7", dll.Get_ADC_Sampling_Rate_Setting(a))
        ' Changing A's sampling rate must leave A's PGA at 4 and leave board K's rate at 2, so
        ' each handle must address only its own board.
        Assert.Equal("0", dll.Set_ADC_Configuration(a, 9))
        Assert.Equal("9", dll.Get_ADC_Sampling_Rate_Setting(a))
        Assert.Equal("4", dll.Get_ADC_PGA_Setting(a))
        Assert.Equal("2", dll.Get_ADC_Sampling_Rate_Setting(k))
    End Sub

End Class
