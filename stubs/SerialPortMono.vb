' Stand-in for one member of Mono's class library: Mono's SerialPort.ReadExisting reads through
' the stream, which waits ReadTimeout for a byte even when none is buffered and then throws
' TimeoutException; .NET returns "" at once. This SerialPort returns "" when nothing is buffered
' and otherwise hands on to the base, so it behaves as .NET's does, on .NET and on Mono.
Public Class SerialPortMono
    Inherits System.IO.Ports.SerialPort

    Public Sub New(ByVal container As System.ComponentModel.IContainer)
        MyBase.New(container)
    End Sub

    Public Shadows Function ReadExisting() As String
        If BytesToRead = 0 Then Return ""
        Return MyBase.ReadExisting()
    End Function
End Class
