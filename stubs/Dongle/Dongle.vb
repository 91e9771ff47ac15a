' Stand-in for the USB dongle (a device): talks on standard input and output, which socat
' joins to a pseudo-terminal. Reads request frames (STX 02, length L, control byte, data,
' CRC at L+1 over bytes 0..L, 02 after the length byte sent as 02 00) and answers a 0x68
' request: STX, length 15, 0x68, 10 key bytes (zero), 4 serial-number bytes from the command
' line (hex, e.g. 03C12345), CRC over bytes 0..15 at position 17. Holds no secret.
Module Dongle

    Function Pruefsumme(ByVal Daten() As Byte, ByVal Letztes As Integer) As Byte
        Dim CRC As Integer = 0
        For i As Integer = 0 To Letztes
            CRC = CRC * 2
            If CRC > 255 Then CRC = CRC - 255
            CRC = CRC + Daten(i)
            If CRC > 255 Then CRC = CRC - 255
        Next
        Return CByte(CRC)
    End Function

    ' Liest einen Rahmen ohne Stopfbytes; Nothing am Ende der Eingabe
    Function RahmenLesen(ByVal Ein As IO.Stream) As Byte()
        Dim b As Integer
        Do
            b = Ein.ReadByte()
            If b < 0 Then Return Nothing
            If b <> 2 Then Continue Do
            Dim L As Integer = Ein.ReadByte()
            If L <= 0 Then Continue Do
            Dim Rahmen(L + 1) As Byte
            Rahmen(0) = 2
            Rahmen(1) = CByte(L)
            Dim ok As Boolean = True
            For i As Integer = 2 To L + 1
                b = Ein.ReadByte()
                If b < 0 Then Return Nothing
                If b = 2 AndAlso Ein.ReadByte() <> 0 Then ok = False
                Rahmen(i) = CByte(b)
            Next
            If ok AndAlso Pruefsumme(Rahmen, L) = Rahmen(L + 1) Then Return Rahmen
        Loop
    End Function

    Sub Main(ByVal args() As String)
        Dim Ein As IO.Stream = Console.OpenStandardInput()
        Dim Aus As IO.Stream = Console.OpenStandardOutput()
        Dim SN As UInteger = Convert.ToUInt32(args(0), 16)
        Do
            Dim Anfrage() As Byte = RahmenLesen(Ein)
            If Anfrage Is Nothing Then Exit Do
            If Anfrage(2) <> &H68 Then Continue Do
            Dim Antwort(17) As Byte
            Antwort(0) = 2
            Antwort(1) = 15
            Antwort(2) = &H68
            For i As Integer = 0 To 3
                Antwort(13 + i) = CByte((SN >> (24 - 8 * i)) And &HFF)
            Next
            Antwort(17) = Pruefsumme(Antwort, 15)
            Dim Senden As New IO.MemoryStream()
            For i As Integer = 0 To 17
                Senden.WriteByte(Antwort(i))
                If i > 1 AndAlso Antwort(i) = 2 Then Senden.WriteByte(0)
            Next
            Aus.Write(Senden.ToArray(), 0, CInt(Senden.Length))
            Aus.Flush()
        Loop
    End Sub

End Module
