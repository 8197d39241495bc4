Imports Xunit

Public Class ReadingTests

    <Fact>
    Public Sub ReadsNormalOffsetFullScaleAndInternalRegister()
        Dim dll = DeviceFile.Open("
board = USB220
adc = 8390000, -1500
offset = 8386698
full scale = 12530488
internal 3 = 0x1234
")
        Dim h = dll.DeviceHandle

        ' The adc values are served in turn and start over after the last one, so the third
        ' request sees 8390000 again.
        Assert.Equal("8390000", dll.Normal_Data_Request(h))
        Assert.Equal("-1500", dll.Normal_Data_Request(h))
        Assert.Equal("8390000", dll.Normal_Data_Request(h))
        Assert.Equal("8386698", dll.Get_Offset_Value(h))
        Assert.Equal("12530488", dll.Get_Fullscale_Value(h))
        ' Internal register 3 holds 0x1234, which comes back as decimal 4660.
        Assert.Equal("4660", dll.Get_Internal_Register(h, 3))

        ' Register 300 gets "Error" back, with the reason left in ErrorDescription rather than
        ' thrown.
        Assert.Equal("Error", dll.Get_Internal_Register(h, 300))
        Assert.Equal("Invalid Register", dll.ErrorDescription)
    End Sub

    <Fact>
    Public Sub UnsetAndOverflowingReadingsAreReportedAsSuch()
        Dim dll = DeviceFile.Open("
board = USB220
adc = 20000000
")
        Dim h = dll.DeviceHandle

        ' A raw value of 20000000 comes back as the text "Positive Overflow" instead of a number.
        ' An offset the board text never sets comes back as "Unassigned".
        Assert.Equal("Positive Overflow", dll.Normal_Data_Request(h))
        Assert.Equal("Unassigned", dll.Get_Offset_Value(h))
    End Sub

    <Fact>
    Public Sub ReadsAndResetsRotationOnAUSB410()
        Dim dll = DeviceFile.Open("
board = USB410
angle = -90
rpm = 1500
")
        Dim h = dll.DeviceHandle

        Assert.Equal("0", dll.Get_Rotation_Values(h))
        Assert.Equal(-90, dll.AngleValue)
        Assert.Equal(1500, dll.RPMValue)

        ' After Reset_Angle the values must be fetched again before AngleValue shows 0.
        Assert.Equal("0", dll.Reset_Angle(h))
        dll.Get_Rotation_Values(h)
        Assert.Equal(0, dll.AngleValue)
    End Sub

End Class
