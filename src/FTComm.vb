' Builds request frames, sends each through an FTSerial transport and interprets its single reply.
' Each request is assembled in the shared buffer field, which is cleared first, as header, length,
' function code, data and checksum, then wrapped in a Packet. Packet events from the transport are
' raised again as hex text.
Imports System.Text
Public Class FTComm
    Implements IComm

#Region "Properties"
    ''' <summary>
    ''' Marker that starts every frame; FTSerial.Receive scans incoming bytes for this exact
    ''' sequence.
    ''' </summary>
    Friend Shared Header() As Byte = {165, 90, 165, 90}
    Private buffer As New List(Of Byte)
    Private WithEvents serial As ISerial
#End Region

#Region "Initialization"
    Public Sub New()
        Me.serial = New FTSerial()
    End Sub
#End Region

#Region "Events"
    Public Event PacketEvent(ByVal message As String) Implements IComm.PacketEvent
    Private Sub HandlePacketEvent(ByVal sent As Boolean, ByVal packet As Packet) Handles serial.PacketEvent
        Dim s As New StringBuilder()
        If sent Then s.Append("Sent Packet:") Else s.Append("Recv Packet:")
        For Each b As Byte In packet.Bytes
            s.Append(" "c)
            ' Each byte becomes two uppercase hex digits, so 10 reads 0A.
            s.Append(Hex(b).PadLeft(2, "0"c))
        Next
        s.Append("."c)
        RaiseEvent PacketEvent(s.ToString)
    End Sub
#End Region

#Region "Link Sync"
    Public Function Link() As Boolean Implements IComm.Link
        buffer.Clear()
        buffer.AddRange(FTComm.Header)
        ' Length 1 counts only the function code; the checksum is 1 + 1 = 2.
        buffer.AddRange(New Byte() {1, FunctionCode.Look, 2})
        Dim packet As New Packet(buffer.ToArray)
        serial.Send(packet)
        Dim response As Packet = serial.Receive()
        If IsNothing(response) Then Return False
        ' No reply or a NoAck fails; any other reply code counts as linked.
        If response.FunctionCode = FunctionCode.NoAck Then Return False
        Return True
    End Function
#End Region

#Region "Settings"
    Public Function ReadSettings() As Byte() Implements IComm.ReadSettings
        buffer.Clear()
        buffer.AddRange(FTComm.Header)
        ' Checksum 1 + 2 = 3; the reply's data bytes are returned as the settings.
        buffer.AddRange(New Byte() {1, FunctionCode.Read, 3})
        Dim packet As New Packet(buffer.ToArray)
        serial.Send(packet)
        Dim response As Packet = serial.Receive()
        If Not IsNothing(response) Then Return response.Data
        Return Nothing
    End Function
    Public Function WriteSettings(ByVal settings() As Byte) As Boolean Implements IComm.WriteSettings
        buffer.Clear()
        buffer.AddRange(FTComm.Header)
        ' Length counts the function code plus the settings, so 10 settings bytes give 11.
        buffer.Add(settings.Count + 1) 'length
        buffer.Add(FunctionCode.Write) 'function code
        buffer.AddRange(settings)
        Dim checksum As Byte
        ' Sums from the length byte on, the range Packet.CalculateChecksum uses: settings {1, 2}
        ' give 3 + 3 + 1 + 2 = 9.
        For i As Integer = FTComm.Header.Length To buffer.Count - 1
            checksum += buffer(i)
        Next
        buffer.Add(checksum) 'checksum
        Dim packet As New Packet(buffer.ToArray)
        serial.Send(packet)
        Dim ack As Packet = serial.Receive()
        If IsNothing(ack) Then Return False
        If ack.FunctionCode = FunctionCode.NoAck Then Return False
        Return True
    End Function
#End Region

#Region "Device"
    Public ReadOnly Property LibraryVersion() As UInt32 Implements IComm.LibraryVersion
        Get
            Return serial.LibraryVersion
        End Get
    End Property
    Public ReadOnly Property FirmwareVersion() As UInt32 Implements IComm.FirmwareVersion
        Get
            buffer.Clear()
            buffer.AddRange(FTComm.Header)
            buffer.AddRange(New Byte() {1, FunctionCode.Version, 5})
            Dim packet As New Packet(buffer.ToArray)
            serial.Send(packet)
            Dim response As Packet = serial.Receive()
            If IsNothing(response) OrElse response.Data.Length < 3 Then Return 0
            ' Data bytes are read as decimal digits: {1, 2, 3} yields 123.
            Return response.Data(0) * 100 + response.Data(1) * 10 + response.Data(2)
        End Get
    End Property
#End Region

End Class
