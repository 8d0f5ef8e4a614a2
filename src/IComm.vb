''' <summary>
''' Device operations: link check, raw settings read and write, driver and firmware versions, plus a
''' text event describing each packet.
''' </summary>
Public Interface IComm

#Region "Events"
    Event PacketEvent(ByVal message As String)
#End Region

#Region "Sync"
    Function Link() As Boolean
#End Region

#Region "Settings"
    Function ReadSettings() As Byte()
    Function WriteSettings(ByVal settings() As Byte) As Boolean
#End Region

#Region "Device"
    ReadOnly Property LibraryVersion() As UInt32
    ReadOnly Property FirmwareVersion() As UInt32
#End Region

End Interface
