Imports Xunit

Public Class RegisterTests

    <Fact>
    Public Sub RawRegistersReadBackWhatWasWritten()
        Dim dll = DeviceFile.Open("
board = USB240
teds 0x0010 = 7
")
        Dim h = dll.DeviceHandle

        ' Each write answers "0", and the matching read returns the stored value as a decimal
        ' string.
        Assert.Equal("0", dll.Write_Memory_Register(h, &H30, 171))
        Assert.Equal("171", dll.Read_Memory_Register(h, &H30))

        ' An EEPROM register holds a high and a low byte. Writing 0x12 and 0x34 reads back as 4660
        ' and also fills DataHighByte and DataLowByte.
        Assert.Equal("0", dll.Write_EEPROM_Register(h, &H10, &H12, &H34))
        Assert.Equal("4660", dll.Read_EEPROM_Register(h, &H10))
        Assert.Equal({&H12, &H34}, {dll.DataHighByte, dll.DataLowByte})

        ' Page 0, register 0x10 comes from the teds line in the board text, while page 1, register
        ' 2 is written here.
        Assert.Equal("7", dll.Read_TEDS_Register(h, 0, &H10))
        Assert.Equal("0", dll.Write_TEDS_Register(h, 1, 2, 99))
        Assert.Equal("99", dll.Read_TEDS_Register(h, 1, 2))

        Assert.Equal("0", dll.Write_Channel_Register(h, 2, &H40, 55))
        Assert.Equal("55", dll.Read_Channel_Register(h, 2, &H40))
        Assert.Equal("0", dll.Write_TEDS_Channel_Register(h, 3, 0, 5, 66))
        Assert.Equal("66", dll.Read_TEDS_Channel_Register(h, 3, 0, 5))
        ' Channel 2 reads 255 for TEDS register 5, so the write to channel 3 stayed on channel 3.
        Assert.Equal("255", dll.Read_TEDS_Channel_Register(h, 2, 0, 5))

        ' Page 4 is the first half of channel 2's registers: 0x40 is the reply's byte 4 + 0x40 (55 = hex 37).
        Assert.Equal("0", dll.Read_Page_Register(h, 4))
        ' The reply is kept as hex text with two characters per byte, so 133 bytes give 266
        ' characters.
        Assert.Equal(133 * 2, dll.PacketReceived.Length)
        Assert.Equal("858804", dll.PacketReceived.Substring(2, 6))
        Assert.Equal("37", dll.PacketReceived.Substring((4 + &H40) * 2, 2))
    End Sub

    <Fact>
    Public Sub AnUnknownCommandGetsTheBoardsErrorReply()
        Dim dll = DeviceFile.Open("board = USB220")

        ' A display request is not a USB220 command, so it gets "Packet Command Error". The next
        ' call still answers "0", so the connection stays usable after the error.
        Assert.Equal("Error", dll.Get_Display_Page(dll.DeviceHandle))
        Assert.Equal("Packet Command Error", dll.ErrorDescription)
        Assert.Equal("0", dll.Slave_Activity_Inquiry(dll.DeviceHandle))
    End Sub

End Class
