Imports System.IO

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

' Writes a device file of the test's own for the FTDI stand-in and points FTD2XX_DEVICES at it.
Public Module DeviceFile

    Public Sub Attach(ByVal text As String)
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "calmera-" & Guid.NewGuid().ToString("N") & ".txt")
        File.WriteAllText(path, text)
        Environment.SetEnvironmentVariable("FTD2XX_DEVICES", path)
    End Sub

    ' Attaches one older board (protocol gen0) with the given keys and opens it.
    Public Function Open(ByVal keys As String) As USB_DLL
        Attach("[device]" & vbLf & "serial = GEN0" & vbLf & "protocol = gen0" & vbLf & keys)
        Dim dll As New USB_DLL()
        dll.Open_Device_Connection("GEN0")
        Return dll
    End Function

End Module
