''' <summary>
''' Each job through New FTComm() over the stand-in driver and device. These share the stand-in's
''' device list, so they sit in one class and do not run in parallel.
''' </summary>
Public Class FTCommTests

    <Fact>
    Public Sub LinkSucceedsAndLogsPacketsAsHex()
        Dim comm As New FTComm()
        Dim log As New List(Of String)
        AddHandler comm.PacketEvent, Sub(message) log.Add(message)
        Assert.True(comm.Link())
        Assert.Equal({"Sent Packet: A5 5A A5 5A 01 01 02.", "Recv Packet: A5 5A A5 5A 01 81 82."}, log)
        ' A stray byte ahead of the reply's header.
        Assert.True(WithDevice(Function(reply) New Byte() {0}.Concat(reply).ToArray(), Function(c) c.Link()))
    End Sub

    <Fact>
    Public Sub WrittenSettingsAreReadBack()
        ' These sum past 255, so the checksum must wrap.
        Dim settings() As Byte = {7, 200, 100}
        Dim comm As New FTComm()
        Assert.True(comm.WriteSettings(settings))
        Assert.Equal(settings, comm.ReadSettings())
    End Sub

    <Fact>
    Public Sub FirmwareVersionJoinsTheThreeDigits()
        Assert.Equal(123UI, New FTComm().FirmwareVersion)
        ' No reply, and a NoAck reply without the digits.
        Assert.Equal(0UI, WithDevice(Function(reply) New Byte() {}, Function(c) c.FirmwareVersion))
        Assert.Equal(0UI, WithDevice(Function(reply) New Byte() {&HA5, &H5A, &HA5, &H5A, 1, &H80, &H81}, Function(c) c.FirmwareVersion))
    End Sub

    <Fact>
    Public Sub LibraryVersionIsTheDriversVersion()
        Dim version As UInt32
        Call New FTDI().GetLibraryVersion(version)
        Assert.Equal(version, New FTComm().LibraryVersion)
    End Sub

    <Fact>
    Public Sub LinkThrowsWithNoDevice()
        FTDI.Devices.Clear()
        Try
            Dim e As Exception = Assert.Throws(Of Exception)(Function() New FTComm().Link())
            Assert.Equal("No FTDI devices found.", e.Message)
        Finally
            FTDI.Devices.Add(New TinyPixDevice())
        End Try
    End Sub

    ''' <summary>
    ''' Runs a job on a device whose answer is what reply makes of the stand-in device's answer.
    ''' </summary>
    Private Shared Function WithDevice(Of T)(ByVal reply As Func(Of Byte(), Byte()), ByVal job As Func(Of FTComm, T)) As T
        FTDI.Devices(0) = New ChangedDevice With {.Reply = reply}
        Try
            Return job(New FTComm())
        Finally
            FTDI.Devices(0) = New TinyPixDevice()
        End Try
    End Function

    Private Class ChangedDevice
        Inherits TinyPixDevice
        Public Reply As Func(Of Byte(), Byte())
        Public Overrides Function Answer(ByVal request() As Byte) As Byte()
            Return Reply(MyBase.Answer(request))
        End Function
    End Class

End Class
