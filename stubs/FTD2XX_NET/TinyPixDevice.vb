''' <summary>
''' Plain stand-in for the TinyPix device at the far end of the cable. It answers each request in
''' the same packet layout: header, length (1 + data count), function code, data, checksum (low byte
''' of the sum from the length byte through the last data byte).
''' </summary>
Public Class TinyPixDevice

#Region "Properties"
    Private Shared ReadOnly Header() As Byte = {&HA5, &H5A, &HA5, &H5A}
    Private settings() As Byte = {}
    ''' <summary>
    ''' Three firmware digits, sent in this order.
    ''' </summary>
    Private ReadOnly firmware() As Byte = {1, 2, 3}
#End Region

#Region "Answer"
    ''' <summary>
    ''' Look (1), Read (2), Write (3) and Version (4) get their code plus &amp;H80; a wrong checksum
    ''' or an unknown code gets NoAck (&amp;H80).
    ''' </summary>
    Public Overridable Function Answer(ByVal request() As Byte) As Byte()
        Dim length As Integer = request(4)
        Dim code As Byte = &H80, data() As Byte = {}
        If Checksum(request.Skip(4).Take(length + 1)) = request(5 + length) Then
            Select Case request(5)
                Case 1 : code = &H81
                Case 2 : code = &H82 : data = settings
                Case 3 : code = &H83 : settings = request.Skip(6).Take(length - 1).ToArray()
                Case 4 : code = &H84 : data = firmware
            End Select
        End If
        Dim reply As New List(Of Byte)(Header)
        reply.Add(data.Length + 1)
        reply.Add(code)
        reply.AddRange(data)
        reply.Add(Checksum(reply.Skip(4)))
        Return reply.ToArray()
    End Function
    Private Shared Function Checksum(ByVal bytes As IEnumerable(Of Byte)) As Byte
        Return bytes.Sum(Function(b) CInt(b)) And &HFF
    End Function
#End Region

End Class
