Imports Xunit

Public Class HandheldTests

    <Fact>
    Public Sub ShowsDisplayPagesAndTakesKeyPresses()
        Dim dll = DeviceFile.Open("
board = IHH500
display 0 = LOAD | 1234.5 lbf
display 1 = MENU | UNITS
")
        Dim h = dll.DeviceHandle

        Assert.Equal("0", dll.Get_Display_Page(h))
        ' Each LCD line comes back padded with spaces to 16 characters, and the whole page comes
        ' back as 64 characters.
        Assert.Equal("LOAD".PadRight(16), dll.LCDLine1)
        Assert.Equal("1234.5 lbf".PadRight(16), dll.LCDLine2)
        Assert.Equal(64, dll.DisplayPage.Length)

        ' Change_Display_Back moves to page 1, and the page is read again before LCDLine1 is
        ' checked, which then shows MENU.
        Assert.Equal("0", dll.Change_Display_Back(h))
        dll.Get_Display_Page(h)
        Assert.Equal("MENU".PadRight(16), dll.LCDLine1)

        ' The key-press calls are gathered as Func values so the loop can call each one with the
        ' handle and expect "0" on this board.
        For Each press In New Func(Of IntPtr, String)() {AddressOf dll.Change_Battery_Enter, AddressOf dll.Change_Tare_Up,
                AddressOf dll.Change_Reset_Left, AddressOf dll.Change_Menu, AddressOf dll.Change_Unit_Right,
                AddressOf dll.Change_Shunt_Exit, AddressOf dll.Change_Hold_Down}
            Assert.Equal("0", press(h))
        Next
    End Sub

    <Fact>
    Public Sub DownloadsTheDataLogOfAnIPM650()
        Dim dll = DeviceFile.Open("
board = IPM650
data log = 1200 3400; 1250 3380
")
        Dim h = dll.DeviceHandle

        ' Index 1 picks the second logged pair, 1250 and 3380, and DataLogging_Counter reports
        ' that index.
        Assert.Equal("0", dll.Get_Data_Logging(h, 1))
        Assert.Equal(1, dll.DataLogging_Counter)
        Assert.Equal(1250, dll.DataLogging_Value1)
        Assert.Equal(3380, dll.DataLogging_Value2)

        ' A counter of 70000 gets the "Error" reply and an "Invalid Counter" description instead
        ' of an exception.
        Assert.Equal("Error", dll.Get_Data_Logging(h, 70000))
        Assert.Equal("Invalid Counter", dll.ErrorDescription)
    End Sub

End Class
