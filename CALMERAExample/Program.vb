' Lists the boards on the USB, opens the first, prints its type, version and a few readings, and
' closes it. Without hardware, run it on the stand-in's sample file (see README).
Module Program

    Sub Main()
        Dim dll As New USB_DLL()

        Dim count As Integer = CInt(dll.Get_Device_Count())
        Console.WriteLine("Boards found: " & count)
        For i As Integer = 0 To count - 1
            Console.WriteLine("  " & i & ": " & dll.Get_Device_Serial_Number(CStr(i)))
        Next
        If count = 0 Then Return

        dll.Open_Device_Connection(dll.Get_Device_Serial_Number("0"))
        If dll.DeviceStatus <> 0 Then
            Console.WriteLine("Open failed: " & dll.ErrorDescription)
            Return
        End If
        Dim handle As IntPtr = dll.DeviceHandle

        Console.WriteLine("Board type: " & dll.Get_Type_of_Board(handle))
        Console.WriteLine("Hardware version: " & dll.Get_Hardware_Version(handle))
        Console.WriteLine("Firmware version: " & dll.Get_Firmware_Version(handle) &
                          " (" & dll.Get_Firmware_Month(handle) & "/" & dll.Get_Firmware_Year(handle) & ")")
        For i As Integer = 1 To 3
            Console.WriteLine("Reading " & i & ": " & dll.Normal_Data_Request(handle))
        Next

        dll.Close_Device_Connection(handle)
    End Sub

End Module
