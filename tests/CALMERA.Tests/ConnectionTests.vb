Imports Xunit

Public Class ConnectionTests

    Private Const TwoBoards As String =
        "[device]" & vbLf & "serial = CAL001" & vbLf & "description = USB220" & vbLf & "protocol = gen0" & vbLf &
        "[device]" & vbLf & "serial = CAL002" & vbLf & "description = USB410" & vbLf & "protocol = gen0" & vbLf

    <Fact>
    Public Sub FindsOpensAndClosesBoards()
        DeviceFile.Attach(TwoBoards)
        Dim dll As New USB_DLL()

        Assert.Equal("2", dll.Get_Device_Count())
        Assert.Equal("CAL002", dll.Get_Device_Serial_Number("1"))

        dll.Open_Device_Connection("CAL002")
        Assert.Equal(0, dll.DeviceStatus)
        Assert.NotEqual(IntPtr.Zero, dll.DeviceHandle)

        dll.Close_Device_Connection(dll.DeviceHandle)
        Assert.Equal(0, dll.DeviceStatus)
    End Sub

    <Fact>
    Public Sub OpeningAnAbsentSerialReportsDeviceNotFound()
        DeviceFile.Attach(TwoBoards)
        Dim dll As New USB_DLL()

        dll.Open_Device_Connection("NOPE")

        Assert.Equal(IntPtr.Zero, dll.DeviceHandle)
        Assert.Equal(2, dll.DeviceStatus)
        Assert.NotEqual("", dll.ErrorDescription)
        Assert.Equal("Error", dll.Get_Device_Serial_Number("5"))
    End Sub

End Class
