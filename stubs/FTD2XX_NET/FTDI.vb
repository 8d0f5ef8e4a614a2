''' <summary>
''' Stand-in for FTDI's D2XX .NET wrapper, written for this project from TinyPix.Comm's calls: only
''' the members that it calls. The devices it lists are stand-in devices on one shared list, not USB
''' devices; swap this project for the real FTD2XX_NET.dll where an FTDI device is attached.
''' </summary>
Public Class FTDI

#Region "Properties"
    Public Enum FT_STATUS
        FT_OK
        FT_DEVICE_NOT_FOUND
        FT_DEVICE_NOT_OPENED
    End Enum
    ''' <summary>
    ''' The attached devices: one TinyPix stand-in by default. A test may empty or refill the list.
    ''' </summary>
    Public Shared ReadOnly Devices As New List(Of TinyPixDevice) From {New TinyPixDevice()}
    Private Const StandInVersion As UInt32 = &H10000
    Private device As TinyPixDevice
    Private ReadOnly received As New Queue(Of Byte)
    Public ReadOnly Property IsOpen() As Boolean
        Get
            Return device IsNot Nothing
        End Get
    End Property
#End Region

#Region "Connection"
    Public Function GetNumberOfDevices(ByRef devCount As UInt32) As FT_STATUS
        devCount = Devices.Count
        Return FT_STATUS.FT_OK
    End Function
    Public Function OpenByIndex(ByVal index As UInt32) As FT_STATUS
        If index >= Devices.Count Then Return FT_STATUS.FT_DEVICE_NOT_FOUND
        device = Devices(index)
        Return FT_STATUS.FT_OK
    End Function
    Public Function Close() As FT_STATUS
        device = Nothing
        received.Clear()
        Return FT_STATUS.FT_OK
    End Function
    ' The stand-in device has no wire, so the data format, speed and timeouts change nothing.
    Public Function SetDataCharacteristics(ByVal dataBits As Byte, ByVal stopBits As Byte, ByVal parity As Byte) As FT_STATUS
        Return OpenStatus()
    End Function
    Public Function SetBaudRate(ByVal baudRate As UInt32) As FT_STATUS
        Return OpenStatus()
    End Function
    Public Function SetTimeouts(ByVal readTimeout As UInt32, ByVal writeTimeout As UInt32) As FT_STATUS
        Return OpenStatus()
    End Function
    Private Function OpenStatus() As FT_STATUS
        If IsOpen Then Return FT_STATUS.FT_OK
        Return FT_STATUS.FT_DEVICE_NOT_OPENED
    End Function
#End Region

#Region "Read/Write"
    ''' <summary>
    ''' Moves up to count received bytes into buffer and reports how many in bytesRead.
    ''' </summary>
    Public Function Read(ByVal buffer() As Byte, ByVal count As UInt32, ByRef bytesRead As UInt32) As FT_STATUS
        bytesRead = 0
        If Not IsOpen Then Return FT_STATUS.FT_DEVICE_NOT_OPENED
        While bytesRead < count AndAlso received.Count > 0
            buffer(bytesRead) = received.Dequeue()
            bytesRead += 1
        End While
        Return FT_STATUS.FT_OK
    End Function
    ''' <summary>
    ''' Hands the first count bytes to the open device and queues its answer for Read.
    ''' </summary>
    Public Function Write(ByVal buffer() As Byte, ByVal count As Integer, ByRef bytesWritten As UInt32) As FT_STATUS
        bytesWritten = 0
        If Not IsOpen Then Return FT_STATUS.FT_DEVICE_NOT_OPENED
        For Each b As Byte In device.Answer(buffer.Take(count).ToArray())
            received.Enqueue(b)
        Next
        bytesWritten = count
        Return FT_STATUS.FT_OK
    End Function
    ''' <summary>
    ''' Bit 1 of mask empties the received bytes; bit 2, the transmit side, holds nothing here.
    ''' </summary>
    Public Function Purge(ByVal mask As UInt32) As FT_STATUS
        If (mask And 1) <> 0 Then received.Clear()
        Return OpenStatus()
    End Function
#End Region

#Region "Version"
    Public Function GetLibraryVersion(ByRef version As UInt32) As FT_STATUS
        version = StandInVersion
        Return FT_STATUS.FT_OK
    End Function
#End Region

End Class
