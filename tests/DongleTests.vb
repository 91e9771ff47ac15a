Imports System.IO

Public Class DongleTests

    ''' <summary>
    ''' With serial number 12345678, exactly one extra window appears and is closed; with 03C12345,
    ''' none appears.
    ''' </summary>
    <Theory>
    <InlineData("03C12345", False)>
    <InlineData("12345678", True)>
    Public Sub Dongle_Pruefung_ueber_zwei_Adapter(ByVal Seriennummer As String, ByVal AlteAdapter As Boolean)
        ' Two adapters on ttyUSB8 and ttyUSB9, both listed in serenum, so TEST_USB_PORT should
        ' find two.
        RegistryBaum(New Dictionary(Of String, String) From {{"5&d4&0&1", "/dev/ttyUSB8"}, {"5&e5&0&2", "/dev/ttyUSB9"}}, {"5&d4&0&1", "5&e5&0&2"})
        Dim Dongle1 As Process = Socat("/dev/ttyUSB8", """EXEC:mono " & Stubs & "/bin/Dongle.exe " & Seriennummer & """")
        Dim Dongle2 As Process = Socat("/dev/ttyUSB9", """EXEC:mono " & Stubs & "/bin/Dongle.exe 03C00002""")
        Try
            Using w As New Dialogwaechter
                ' Die Gegenstelle liest erst nach dem Senden: die Anfrage wartet noch im Puffer
                Process.Start("kill", "-STOP " & Dongle1.Id).WaitForExit()
                Hauptfenster.Show()
                Process.Start("kill", "-CONT " & Dongle1.Id).WaitForExit()
                ' The second adapter's serial number is set last, so both dongles have answered
                ' once it appears.
                Warten(Function() USB(1).Sn IsNot Nothing)
                Assert.Equal(2, USB_Number)
                Assert.Equal(Seriennummer, USB(0).Sn)
                ' Hd holds the serial number as a number: for example 0x03C12345 is 62989125.
                Assert.Equal(CDbl(Convert.ToUInt32(Seriennummer, 16)), USB(0).Hd)
                Assert.Equal("03C00002", USB(1).Sn)
                Assert.False(Freigabe)
                Assert.NotEqual(Color.Green, Hauptfenster.ToolStripLabel1.ForeColor)
                Hauptfenster.Close()
                ' Counts the windows the Dialogwaechter closed while the form was loading.
                Assert.Equal(If(AlteAdapter, 1, 0), w.Gesehen.Count)
            End Using
        Finally
            ' Discards the form so the next test gets a new one; the socat processes are killed
            ' even when an assert fails.
            Hauptfenster = Nothing
            Dongle1.Kill()
            Dongle2.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub TxD_Vorbereiten_baut_Rahmen_mit_CRC_und_Stopfbyte()
        SerData.Paketlaenge = 4
        SerData.SteuerByte = STB.Dongle_pruefen
        SerData(3) = &H2
        SerData(4) = &H10
        SerData.TxD_Vorbereiten("STANDARD")
        ' F5 is the Pruefsumme of 2, 4, 68, 2, 10 (running values 2, 8, 120, 242, 245): it is
        ' taken over the unstuffed bytes, and the 00 after data byte 02 is added only on output.
        Assert.Equal(New Byte() {2, 4, &H68, 2, 0, &H10, &HF5}, SerData.B_TxD_Data.Take(SerData.B_TxD_LAE))

        SerData.Paketlaenge = 13
        SerData.SteuerByte = STB.Datum_abfragen
        For i As Byte = 0 To 3
            SerData.SN_Empfaenger(i) = CByte(i + 1)
            SerData.SN_Sender(i) = CByte(i + 5)
        Next
        SerData.TxD_Vorbereiten("BW_PROTOKOLL")
        ' The receiver number 1..4 follows the control byte and is followed by the sender number
        ' 5..8; the 02 inside it gets a 00. The checksum over 2, 13, 6, 1..8, 0, 0, 0 ends at 256
        ' - 255 = 1, giving 16 bytes in total.
        Assert.Equal(New Byte() {2, 13, 6, 1, 2, 0, 3, 4, 5, 6, 7, 8, 0, 0, 0, 1}, SerData.B_TxD_Data.Take(SerData.B_TxD_LAE))
    End Sub

    Private Function Empfangen(ByVal ParamArray Bytes() As Byte) As Boolean
        For Each b As Byte In Bytes
            REC.Dat = b
            DatenSpeichern()
        Next
        ' Stops Form_main's Timer2 so RxST.Auswerten does not run on the received frame; NewDat
        ' tells whether the bytes completed an accepted frame.
        Hauptfenster.Timer2.Enabled = False
        Return REC.NewDat
    End Function

    <Fact>
    Public Sub RxD_Save_prueft_Rahmen_Byte_fuer_Byte()
        Try
            ' 39 is the Pruefsumme over bytes 0..3 (2, 7, 20, 57), sent at position 5.
            Assert.True(Empfangen(2, 3, 6, &H11, &H22, &H39))
            Assert.Equal(&H11, SerData.RxD_Buffer(3))
            Assert.False(Empfangen(2, 3, 6, &H11, &H22, &H3A))
            ' 02 00 is taken as a single 02; the checksum over 2, 3, 6, 2 is 42 = 2A.
            Assert.True(Empfangen(2, 3, 6, 2, 0, &H22, &H2A))
            Assert.Equal(New Byte() {2, 3, 6, 2, &H22}, Enumerable.Range(0, 5).Select(Function(i) SerData.RxD_Buffer(i)))
            ' A 02 followed by anything other than 00 rejects the frame.
            Assert.False(Empfangen(2, 3, 6, 2, 5))
            Assert.False(Empfangen(New Byte() {2, 200}.Concat(Enumerable.Repeat(CByte(1), 200)).ToArray()))
            ' A good frame after the rejected ones is accepted again, so the receiver has
            ' resynchronised.
            Assert.True(Empfangen(2, 3, 6, &H11, &H22, &H39))
        Finally
            Hauptfenster = Nothing
        End Try
    End Sub

    <Fact>
    Public Sub TxD_Data_Typ_2_und_3_erreichen_die_Gegenstelle()
        Dim Datei As String = Path.GetTempFileName()
        Dim Gegenstelle As Process = Socat("/dev/ttyUSB9", """SYSTEM:cat > " & Datei & """")
        Dim w As New Dialogwaechter
        Try
            Comport_Init("/dev/ttyUSB9")
            SerialPort1_Oeffnen()
            ' Type 2 with count 3 sends only "ABC"; type 3 sends all of "xyz" despite count 0.
            TxD_Data(2, 3, "ABCDEF")
            TxD_Data(3, 0, "xyz")
            Warten(Function() File.ReadAllText(Datei).Length >= 6)
            Assert.Equal("ABCxyz", File.ReadAllText(Datei))
        Finally
            ' The port is closed before socat is killed.
            SerialPort1_Schliessen()
            w.Dispose()
            Gegenstelle.Kill()
            Hauptfenster = Nothing
        End Try
    End Sub

End Class
