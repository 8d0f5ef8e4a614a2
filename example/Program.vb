''' <summary>
''' Links to the device, prints both versions, then writes the byte values given on the command line
''' as settings and reads them back. Every packet sent and received is printed.
''' </summary>
Module Program
    Sub Main(ByVal args() As String)
        Dim comm As New FTComm()
        AddHandler comm.PacketEvent, Sub(message) Console.WriteLine(message)
        Console.WriteLine("Link: " & comm.Link())
        Console.WriteLine("LibraryVersion: " & comm.LibraryVersion)
        Console.WriteLine("FirmwareVersion: " & comm.FirmwareVersion)
        If args.Length > 0 Then
            Dim settings() As Byte = args.Select(Function(a) Byte.Parse(a)).ToArray()
            Console.WriteLine("WriteSettings: " & comm.WriteSettings(settings))
            Console.WriteLine("ReadSettings: " & String.Join(" ", comm.ReadSettings()))
        End If
    End Sub
End Module
