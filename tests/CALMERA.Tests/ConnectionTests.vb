Imports Xunit

Public Class ConnectionTests

    ''' <summary>
    ''' The order of the entries matters, because index "1" must resolve to the second entry,
    ''' CAL002.
    ''' </summary>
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
        ' A status of 0 with a non-zero handle marks a successful open, and closing is expected to
        ' leave the status at 0.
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

        ' When the serial is absent, the handle stays IntPtr.Zero, the status becomes 2 and a
        ' description is filled in.
        Assert.Equal(IntPtr.Zero, dll.DeviceHandle)
        Assert.Equal(2, dll.DeviceStatus)
        Assert.NotEqual("", dll.ErrorDescription)
        ' Only indices 0 and 1 exist, so index "5" returns the text "Error" rather than throwing.
        Assert.Equal("Error", dll.Get_Device_Serial_Number("5"))
    End Sub

    <Fact>
    Public Sub IdentifiesAndResetsABoard()
        Dim dll = DeviceFile.Open("
board = USB220
hardware version = 2
firmware version = 5
firmware date = 2011-07
")
        Dim h = dll.DeviceHandle

        Assert.Equal("0", dll.Slave_Activity_Inquiry(h))
        Assert.Equal("0", dll.Version_of_Board(h))
        ' A USB220 board is expected to report type "3".
        Assert.Equal("3", dll.Get_Type_of_Board(h))
        Assert.Equal("2", dll.Get_Hardware_Version(h))
        Assert.Equal("5", dll.Get_Firmware_Version(h))
        ' The firmware date 2011-07 is read back as a two-digit year, 11, and a month, 7.
        Assert.Equal("11", dll.Get_Firmware_Year(h))
        Assert.Equal("7", dll.Get_Firmware_Month(h))
        ' After a reset, the activity inquiry still answers "0".
        Assert.Equal("0", dll.Reset_Board(h))
        Assert.Equal("0", dll.Slave_Activity_Inquiry(h))
    End Sub

    <Fact>
    Public Sub AnUnknownHandleReportsInvalidHandle()
        Dim dll = DeviceFile.Open("board = USB220")

        ' Handle 9999 was never returned by an open, so the call fails with "Invalid Handle".
        Assert.Equal("Error", dll.Get_Type_of_Board(New IntPtr(9999)))
        Assert.Equal("Invalid Handle", dll.ErrorDescription)
    End Sub

End Class
