Imports System.IO

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

' Writes a device file of the test's own for the FTDI stand-in and points FTD2XX_DEVICES at it.
Public Module DeviceFile

    Public Sub Attach(ByVal text As String)
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "calmera-" & Guid.NewGuid().ToString("N") & ".txt")
        File.WriteAllText(path, text)
        Environment.SetEnvironmentVariable("FTD2XX_DEVICES", path)
    End Sub

End Module
