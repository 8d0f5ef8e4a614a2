''' <summary>
''' Enum-like set of shared instances for the protocol's function codes, convertible to and from the
''' raw byte. The widening conversion lets an instance go straight into byte arrays and lists when
''' FTComm builds frames.
''' </summary>
Public Class FunctionCode
    Public Shared Look As New FunctionCode(1)
    Public Shared Read As New FunctionCode(2)
    Public Shared Write As New FunctionCode(3)
    Public Shared Version As New FunctionCode(4)
    ''' <summary>
    ''' Reply codes are the request code with the high bit set, so Read 2 gives ReadAck &amp;H82;
    ''' NoAck is &amp;H80 alone.
    ''' </summary>
    Public Shared NoAck As New FunctionCode(&H80)
    Public Shared LookAck As New FunctionCode(&H81)
    Public Shared ReadAck As New FunctionCode(&H82)
    Public Shared WriteAck As New FunctionCode(&H83)
    Public Shared VersionAck As New FunctionCode(&H84)
    Public ReadOnly Code As Byte
    Private Sub New(ByVal code As Byte)
        Me.Code = code
    End Sub

    Public Overloads Shared Widening Operator CType(ByVal obj As FunctionCode) As Byte
        Return obj.Code
    End Operator
    ''' <summary>
    ''' Maps a byte back to its shared instance; any other byte throws InvalidCastException.
    ''' </summary>
    Public Overloads Shared Narrowing Operator CType(ByVal obj As Byte) As FunctionCode
        Select Case obj
            Case Look.Code : Return Look
            Case Read.Code : Return Read
            Case Write.Code : Return Write
            Case Version.Code : Return Version
            Case NoAck.Code : Return NoAck
            Case LookAck.Code : Return LookAck
            Case ReadAck.Code : Return ReadAck
            Case WriteAck.Code : Return WriteAck
            Case VersionAck.Code : Return VersionAck
            Case Else : Throw New InvalidCastException("The function code is invalid or unknown: " & obj)
        End Select
    End Operator
    Public Shared Operator =(ByVal self As FunctionCode, ByVal obj As Object) As Boolean
        If TypeOf obj Is FunctionCode Then
            Return self.Code = CType(obj, FunctionCode).Code
        Else
            ' Operands that are not a FunctionCode are converted to Byte, so Read = 2 is True.
            Return self.Code = CType(obj, Byte)
        End If
    End Operator
    Public Shared Operator <>(ByVal self As FunctionCode, ByVal obj As Object) As Boolean
        Return Not self = obj
    End Operator
End Class
