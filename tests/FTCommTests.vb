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

End Class
