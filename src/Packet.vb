''' <summary>
''' Wraps a framed byte array, keeping the caller's array without copying or checking it, and reads
''' fields by position: header at 0 to 3, length at 4, function code at 5, data up to the last byte,
''' and the checksum last.
''' </summary>
Public Class Packet

#Region "Properties"
    Protected _bytes() As Byte
#End Region

#Region "Initialization"
    Public ReadOnly Property Bytes() As Byte()
        Get
            Return _bytes
        End Get
    End Property
    Public ReadOnly Property Header() As Byte()
        Get
            Dim headerBytes(3) As Byte
            For i As Integer = 0 To headerBytes.Length - 1
                headerBytes(i) = _bytes(i)
            Next
            Return headerBytes
        End Get
    End Property
    Public ReadOnly Property Length() As Byte
        Get
            Return _bytes(4)
        End Get
    End Property
    Public ReadOnly Property FunctionCode() As Byte
        Get
            Return _bytes(5)
        End Get
    End Property
    Public ReadOnly Property Data() As Byte()
        Get
            ' Drops the six leading bytes and the checksum, so a 7-byte packet gives empty data
            ' and an 8-byte one gives a single byte.
            Dim d(_bytes.Length - 8) As Byte
            For i As Integer = 0 To d.Length - 1
                d(i) = _bytes(i + 6)
            Next
            Return d
        End Get
    End Property
    Public ReadOnly Property GivenChecksum() As Byte
        Get
            Return _bytes.Last
        End Get
    End Property
#End Region

#Region "Checksum"
    Public Function CalculateChecksum() As Byte
        Dim b As Byte
        ' Covers the length byte through the last data byte, the same range FTComm uses when it
        ' builds a frame.
        For i As Integer = 4 To _bytes.Length - 2
            b += _bytes(i)
        Next
        Return b
    End Function
#End Region

#Region "Constructors"
    Public Sub New(ByVal bytes() As Byte)
        _bytes = bytes
    End Sub
#End Region

End Class
