' The D2XX driver calls that USB_DLL makes, over the managed wrapper FTD2XX_NET.FTDI (on this
' machine its stand-in in stubs/). Results go into the fields; every sub sets _FT_Status.
' The state is global and shared by all USB_DLL instances.
Imports FTD2XX_NET

''' <summary>
''' Opens FTDI devices by serial number and hands back small counter-based handles, so callers deal
''' with IntPtr handles rather than device objects. Inputs and outputs pass through the public
''' fields: a caller sets _FT_Handle, fills buffers or _FT_Latency, calls a sub, then reads
''' _FT_Status and any result field. Run looks up the device for the current handle. Enumeration
''' uses fresh FTDI objects and needs no open handle.
''' </summary>
Public Module FTD2XX

    Public Enum FTD2XX_STATUS
        FT_OK = 0
        FT_INVALID_HANDLE = 1
        FT_DEVICE_NOT_FOUND = 2
        FT_DEVICE_NOT_OPENED = 3
        FT_IO_ERROR = 4
    End Enum

    Public _FT_Handle As IntPtr
    Public _FT_Status As Integer
    Public _FT_In_Buffer(4095) As Byte
    Public _FT_Out_Buffer(255) As Byte
    Public _FT_RxQ_Bytes As Integer
    Public _FT_Serial_Number As String = String.Empty
    Public _FT_Latency As Byte
    Public _FT_Device_Count As Integer

    ''' <summary>
    ''' Holds the device for each handle issued by FTOpenExBySerialNumber; an entry is removed only
    ''' when FTClose succeeds.
    ''' </summary>
    Private ReadOnly _Devices As New Dictionary(Of IntPtr, FTDI)
    ''' <summary>
    ''' Incremented before each use, so the first handle is 1 and IntPtr.Zero is never registered.
    ''' </summary>
    Private _LastHandle As Integer

    Private Function Device() As FTDI
        Dim found As FTDI = Nothing
        _Devices.TryGetValue(_FT_Handle, found)
        Return found
    End Function

    ''' <summary>
    ''' With no device for _FT_Handle the action is skipped and FT_INVALID_HANDLE is reported
    ''' instead.
    ''' </summary>
    Private Sub Run(ByVal action As Func(Of FTDI, FTDI.FT_STATUS))
        Dim found As FTDI = Device()
        If found Is Nothing Then
            _FT_Status = FTD2XX_STATUS.FT_INVALID_HANDLE
        Else
            _FT_Status = action(found)
        End If
    End Sub

    Public Sub FTOpenExBySerialNumber(ByVal SerialNumber As String)
        Dim opened As New FTDI()
        _FT_Status = opened.OpenBySerialNumber(SerialNumber)
        If _FT_Status = FTD2XX_STATUS.FT_OK Then
            ' Handles only grow and are not reused after a close.
            _LastHandle += 1
            _FT_Handle = New IntPtr(_LastHandle)
            _Devices(_FT_Handle) = opened
        End If
    End Sub

    Public Sub FTGetDeviceInfo()
        Run(Function(d) d.GetSerialNumber(_FT_Serial_Number))
    End Sub

    Public Sub FTGetStatus()
        Dim queued As UInteger = 0
        Run(Function(d) d.GetRxBytesAvailable(queued))
        ' queued stays 0 when the lookup fails, so _FT_RxQ_Bytes becomes 0 then.
        _FT_RxQ_Bytes = CInt(queued)
    End Sub

    Public Sub FTSetTimeouts(ByVal ReadTimeout As Integer, ByVal WriteTimeout As Integer)
        Run(Function(d) d.SetTimeouts(CUInt(ReadTimeout), CUInt(WriteTimeout)))
    End Sub

    Public Sub FTSetUSBParameters(ByVal InSize As Integer, ByVal OutSize As Integer)
        Run(Function(d) d.InTransferSize(CUInt(InSize)))
    End Sub

    Public Sub FTSetLatencyTimer()
        Run(Function(d) d.SetLatency(_FT_Latency))
    End Sub

    Public Sub FTClose()
        Run(Function(d) d.Close())
        ' A failed close keeps the entry, so the handle stays registered.
        If _FT_Status = FTD2XX_STATUS.FT_OK Then _Devices.Remove(_FT_Handle)
    End Sub

    Public Sub FTWrite(ByVal Count As Integer)
        Dim written As UInteger = 0
        Run(Function(d) d.Write(_FT_Out_Buffer, Count, written))
    End Sub

    ' Reads Count bytes into _FT_In_Buffer; _FT_RxQ_Bytes is left as it is.
    Public Sub FTRead(ByVal Count As Integer)
        Dim read As UInteger = 0
        Run(Function(d) d.Read(_FT_In_Buffer, CUInt(Count), read))
    End Sub

    Public Sub FTPurge()
        Run(Function(d) d.Purge(FTDI.FT_PURGE.FT_PURGE_RX Or FTDI.FT_PURGE.FT_PURGE_TX))
    End Sub

    Public Sub FTListDeviceCount()
        Dim count As UInteger = 0
        _FT_Status = New FTDI().GetNumberOfDevices(count)
        _FT_Device_Count = CInt(count)
    End Sub

    Public Sub FTListDeviceSerialNumber(ByVal Index As Integer)
        Dim lister As New FTDI()
        Dim count As UInteger = 0
        ' Its status is ignored; with 3 devices, Index 3 or -1 gives FT_DEVICE_NOT_FOUND, and a
        ' count of 0 rejects every index before the array is sized.
        lister.GetNumberOfDevices(count)
        If Index < 0 OrElse Index >= count Then
            _FT_Status = FTD2XX_STATUS.FT_DEVICE_NOT_FOUND
            Exit Sub
        End If
        Dim nodes(CInt(count) - 1) As FTDI.FT_DEVICE_INFO_NODE
        _FT_Status = lister.GetDeviceList(nodes)
        If _FT_Status = FTD2XX_STATUS.FT_OK Then _FT_Serial_Number = nodes(Index).SerialNumber
    End Sub

End Module
