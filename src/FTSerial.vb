' Moves whole packets over the first FTDI device through the FTD2XX_NET driver. Send and Receive
' first reopen the device unless a handle is open and a device is counted. Send purges then
' writes; Receive reads one burst, extracts the first framed packet and purges the rest. Each
' raises PacketEvent with the packet it handled.
Imports FTD2XX_NET
Friend Class FTSerial
    Implements ISerial

#Region "Properties"
    Private _ftdi As New FTDI
    Private status As FTDI.FT_STATUS
#End Region

#Region "Events"
    Friend Event PacketEvent(ByVal sent As Boolean, ByVal packet As Packet) Implements ISerial.PacketEvent
#End Region

#Region "Connection"
    Private Function IsConnected() As Boolean
        If _ftdi.IsOpen Then
            Dim n As UInt32
            _ftdi.GetNumberOfDevices(n)
            If n > 0 Then Return True
        End If
        Return False
    End Function
    Private Sub Connect()
        If _ftdi.IsOpen Then _ftdi.Close()
        Dim n As UInt32
        _ftdi.GetNumberOfDevices(n)
        If n < 1 Then Throw New Exception("No FTDI devices found.")
        status = _ftdi.OpenByIndex(0)
        ' 8 data bits, 2 stop bits, no parity, then 250000 baud and 100 ms read and write
        ' timeouts.
        status = _ftdi.SetDataCharacteristics(8, 2, 0)
        status = _ftdi.SetBaudRate(250000)
        status = _ftdi.SetTimeouts(100, 100)
    End Sub
#End Region

#Region "Read/Write"
    Friend Function Receive() As Packet Implements ISerial.Receive
        If Not IsConnected() Then Connect()
        Dim b(511) As Byte, n As UInt32
        status = _ftdi.Read(b, b.Length, n)
        Dim buffer As New List(Of Byte)
        For a As Integer = 0 To b.Length - FTComm.Header.Length
            If b(a) = FTComm.Header(0) And b(a + 1) = FTComm.Header(1) And b(a + 2) = FTComm.Header(2) And b(a + 3) = FTComm.Header(3) Then
                ' Only the first header match is used; it copies header, length byte, the counted
                ' bytes and checksum, so length 1 gives 4 + 1 + 1 + 1 = 7 bytes.
                For i As Integer = 0 To FTComm.Header.Length + b(a + 4) + 1
                    buffer.Add(b(a + i))
                Next
                Exit For
            End If
        Next
        If buffer.Count = 0 Then Return Nothing
        Dim p As New Packet(buffer.ToArray)
        RaiseEvent PacketEvent(False, p)
        ' Purge(3) clears the receive and transmit buffers, discarding bytes after the packet.
        status = _ftdi.Purge(3)
        Return p
    End Function
    Friend Sub Send(ByVal packet As Packet) Implements ISerial.Send
        If Not IsConnected() Then Connect()
        ' Clearing first keeps stale bytes from being taken as this packet's reply.
        status = _ftdi.Purge(3)
        Dim n As UInt32
        status = _ftdi.Write(packet.Bytes, packet.Bytes.Length, n)
        RaiseEvent PacketEvent(True, packet)
    End Sub
#End Region

#Region "Version"
    Friend ReadOnly Property LibraryVersion() As UInt32 Implements ISerial.LibraryVersion
        Get
            Dim v As UInt32
            status = _ftdi.GetLibraryVersion(v)
            Return v
        End Get
    End Property
#End Region

End Class
