Imports Xunit

Public Class FastDataTests

    <Fact>
    Public Sub ReadsBufferedSamplesFromAUSB220()
        Dim dll = DeviceFile.Open("
board = USB220
adc = 100, 200, 300
")
        Dim h = dll.DeviceHandle
        ' Set sampling rate 8, then wait 60 ms so that samples can build up before they are
        ' requested.
        dll.Set_ADC_Configuration(h, 8)
        Threading.Thread.Sleep(60)

        ' The reply is tab-separated text. Field 1 holds the sample count, and each sample takes 8
        ' fields: for example, sample 0 has index "0" at field 0 and value 100 at field 2, and
        ' sample 1 has "1" at field 8 and 200 at field 10.
        Dim fields = dll.Fast_Data_Request(h, 1, 0, "3", "8", "5").Split(vbTab)

        Dim samples = CInt(fields(1))
        Assert.InRange(samples, 2, 65)
        Assert.Equal(samples * 8 + 1, fields.Length)
        Assert.Equal({"0", "100"}, {fields(0), fields(2)})
        Assert.Equal({"1", "200"}, {fields(8), fields(10)})
        Assert.Equal(200, dll.FastDataLoggingADCValue(0, 0, 1))

        ' Changing only the last argument from "5" to "3" makes the request fail with "Invalid
        ' Firmware Version".
        Assert.Equal("Error", dll.Fast_Data_Request(h, 1, 0, "3", "8", "3"))
        Assert.Equal("Invalid Firmware Version", dll.ErrorDescription)
    End Sub

    <Fact>
    Public Sub ReadsOneChannelOfAUSB240()
        Dim dll = DeviceFile.Open("
board = USB240
adc 1 = 5000, 6000
")
        Dim h = dll.DeviceHandle
        dll.Set_ADC_Configuration(h, 8, 1)
        Threading.Thread.Sleep(60)

        ' For channel 1 of a USB240, the stride is 9 fields: channel and value are at fields 2 and
        ' 3 for the first sample, and at fields 11 and 12 for the second.
        Dim fields = dll.Fast_Data_Request(h, 1, 0, "9", "8", "5", 1).Split(vbTab)

        Assert.InRange(CInt(fields(1)), 2, 62)
        Assert.Equal({"1", "5000"}, {fields(2), fields(3)})
        Assert.Equal({"1", "6000"}, {fields(11), fields(12)})
        Assert.Equal(6000, dll.FastDataLoggingADCValue(0, 1, 1))
    End Sub

End Class
