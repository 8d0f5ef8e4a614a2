''' <summary>
''' The packet and function code rules that every job rests on.
''' </summary>
Public Class ProtocolTests

    <Fact>
    Public Sub PacketDataAndChecksum()
        ' Length 4, code 3 (Write), data 7 200 100: the sum 314 wraps to 58.
        Dim withData As New Packet({&HA5, &H5A, &HA5, &H5A, 4, 3, 7, 200, 100, 58})
        Assert.Equal(New Byte() {7, 200, 100}, withData.Data)
        Assert.Equal(CByte(314 And &HFF), withData.CalculateChecksum())
        Dim withoutData As New Packet({&HA5, &H5A, &HA5, &H5A, 1, 1, 2})
        Assert.Empty(withoutData.Data)
        Assert.Equal(2, withoutData.CalculateChecksum())
    End Sub

    <Fact>
    Public Sub FunctionCodeFromByte()
        Assert.Same(FunctionCode.ReadAck, CType(CByte(&H82), FunctionCode))
        Assert.Throws(Of InvalidCastException)(Function() CType(CByte(5), FunctionCode))
        Assert.True(FunctionCode.NoAck = FunctionCode.NoAck)
        Assert.False(FunctionCode.NoAck = FunctionCode.LookAck)
        Assert.True(FunctionCode.WriteAck = CByte(&H83))
        Assert.True(FunctionCode.WriteAck <> CByte(&H80))
    End Sub

End Class
