''' <summary>
''' Transport that sends and receives whole packets, reports its driver version and signals each
''' packet moved.
''' </summary>
Public Interface ISerial

#Region "Events"
    Event PacketEvent(ByVal sent As Boolean, ByVal packet As Packet)
#End Region

#Region "Read/Write"
    Sub Send(ByVal packet As Packet)
    Function Receive() As Packet
#End Region

#Region "Version"
    ReadOnly Property LibraryVersion() As UInt32
#End Region

End Interface
