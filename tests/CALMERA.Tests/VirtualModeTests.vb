Imports Xunit

Public Class VirtualModeTests

    <Fact>
    Public Sub CallsAnswerWithoutABoard()
        DeviceFile.Attach("")
        ' With VirtualMode on, the calls answer without a board: one device, board type 2 and a
        ' reading of 10458593.
        Dim dll As New USB_DLL() With {.VirtualMode = True}

        Assert.Equal("1", dll.Get_Device_Count())
        ' The serial text becomes the handle's number, 123456.
        dll.Open_Device_Connection("123456")
        Assert.Equal(New IntPtr(123456), dll.DeviceHandle)
        Dim h = dll.DeviceHandle

        Assert.Equal("2", dll.Get_Type_of_Board(h))
        Assert.Equal("10458593", dll.Normal_Data_Request(h))
        Assert.Equal("0", dll.Set_ADC_Configuration(h, 15))
        Assert.Equal("15", dll.Get_ADC_Sampling_Rate_Setting(h))
        ' The reply is comma-separated text starting with "0" and a count of 1, and the same count
        ' shows in FastDataLoggingCounter(0, 0).
        Assert.StartsWith("0,1,10458593,", dll.Fast_Data_Request(h, 0, 0, "2", "15", "4"))
        Assert.Equal(1, dll.FastDataLoggingCounter(0, 0))
        dll.Close_Device_Connection(h)
        ' Closing the connection brings DeviceStatus back to 0.
        Assert.Equal(0, dll.DeviceStatus)
    End Sub

End Class
