Option Strict On

Module Serial_Protokoll

    ''' <summary>
    ''' Start-of-frame byte; TxD_Vorbereiten writes it at position 0. From index 2 on, any byte
    ''' equal to it is followed by an inserted 0 when the frame is sent.
    ''' </summary>
    Public Const STX As Byte = 2
    Public Const STX_Lae As Byte = 1
    Public Const CRC_Lae As Byte = 1
    ''' <summary>
    ''' Used as an upper bound, so each transmit array has 121 slots, indices 0 to 120. The same
    ''' holds for RxD_Buff_Lae.
    ''' </summary>
    Public Const TxD_Buff_Lae As Integer = 120
    Public Const RxD_Buff_Lae As Integer = 120
    ''' <summary>
    ''' Number of address bytes copied per address. B_SNE and B_SNS are declared with this upper
    ''' bound, so they hold 5 slots, but only indices 0 to 3 go into a frame.
    ''' </summary>
    Public Const Adr_Laenge As Byte = 4
    ''' <summary>
    ''' Set by Dongle_Pruefen_0x68 from the raw received byte at index 4 minus 0x10, so a byte of
    ''' 0x13 gives 3.
    ''' </summary>
    Public ProgVersion As Integer
    ''' <summary>
    ''' Set to True only in Dongle_Pruefen_0x68, after the serial range check and all five key range
    ''' checks pass. Nothing in this module resets it to False.
    ''' </summary>
    Public Freigabe As Boolean
    Public SerData As New SerialData()
    Public RxST As New Auswertung_Empfang()
    ''' <summary>
    ''' Bknst01 to Bknst05 are XORed with the D_Check.Key_01 to Key_05 bytes to form the five key
    ''' bytes used in Dongle_Pruefen_0x68.
    ''' </summary>
    Private Const Bknst01 As Integer = 60
    Private Const Bknst02 As Integer = 26
    Private Const Bknst03 As Integer = 137
    Private Const Bknst04 As Integer = 94
    Private Const Bknst05 As Integer = 72
    '*******************************************************************************************************	
    Class SerialData

        ''' <summary>
        ''' Frame before byte stuffing: header, then optional address and reserved fields, then CRC
        ''' at index B_LAE + 1.
        ''' </summary>
        Private B_TxD_Buffer(TxD_Buff_Lae) As Byte
        ''' <summary>
        ''' Stuffed bytes ready to write to the port; only the first B_TxD_LAE entries are valid.
        ''' </summary>
        Public B_TxD_Data(TxD_Buff_Lae) As Byte
        Private B_RxD_Buffer(RxD_Buff_Lae) As Byte

        Private B_SNE(Adr_Laenge) As Byte
        Private B_SNS(Adr_Laenge) As Byte
        Private B_STB As Byte
        Private B_LAE As Byte
        Public B_TxD_LAE As Integer
        Public Neus_Paket As Boolean
        Public Antwort As Boolean
        Public Abbruch As Boolean

        Default Property TxD_Buffer(ByVal Eint_Nr As Integer) As Byte
            Get
                TxD_Buffer = B_TxD_Buffer(Eint_Nr)
            End Get
            Set(ByVal Data As Byte)
                B_TxD_Buffer(Eint_Nr) = Data
            End Set
        End Property

        Property RxD_Buffer(ByVal Eint_Nr As Integer) As Byte
            Get
                RxD_Buffer = B_RxD_Buffer(Eint_Nr)
            End Get
            Set(ByVal Data As Byte)
                B_RxD_Buffer(Eint_Nr) = Data
            End Set
        End Property

        Property SN_Empfaenger(ByVal Eint_Nr As Byte) As Byte
            Get
                SN_Empfaenger = B_SNE(Eint_Nr)
            End Get
            Set(ByVal Data As Byte)
                B_SNE(Eint_Nr) = Data
            End Set
        End Property

        Property SN_Sender(ByVal Eint_Nr As Byte) As Byte
            Get
                SN_Sender = B_SNS(Eint_Nr)
            End Get
            Set(ByVal Data As Byte)
                B_SNS(Eint_Nr) = Data
            End Set
        End Property

        Property SteuerByte() As Byte
            Get
                SteuerByte = B_STB
            End Get
            Set(ByVal Data As Byte)
                B_STB = Data
            End Set
        End Property

        ReadOnly Property Empf_Steuerbyte() As Byte
            Get
                ' Reads the control byte at Prtkl.Pos_SteuB (index 2) of the received frame;
                ' Auswerten dispatches on it.
                Empf_Steuerbyte = B_RxD_Buffer(Prtkl.Pos_SteuB)
            End Get
        End Property

        Property Paketlaenge() As Byte
            Get
                Paketlaenge = B_LAE
            End Get
            Set(ByVal Data As Byte)
                B_LAE = Data
            End Set
        End Property

        ReadOnly Property Empf_PaketLaenge() As Byte
            Get
                Empf_PaketLaenge = B_RxD_Buffer(Prtkl.Pos_Laenge)
            End Get
        End Property

        ''' <summary>
        ''' Checksum over indices 0 to PaketLaenge inclusive, including STX and the length byte. The
        ''' value is doubled and then the byte is added, and 255 is subtracted after each step when
        ''' the result goes above 255, so the result stays in 0 to 255. Example: for bytes 2, 1, 104
        ''' the steps are 2, then 2*2+1 = 5, then 5*2+104 = 114.
        ''' </summary>
        Private Function TxD_CRC(ByVal PaketLaenge As Byte) As Byte
            Dim CRC As Integer
            Dim i As Byte

            CRC = 0

            For i = 0 To PaketLaenge

                CRC = CRC * 2
                If (CRC > 255) Then CRC = CRC - 255
                CRC = CRC + B_TxD_Buffer(i)
                If (CRC > 255) Then CRC = CRC - 255
            Next
            TxD_CRC = CByte(CRC)
        End Function

        ''' <summary>
        ''' Same algorithm as TxD_CRC, but over the receive buffer. A caller can compare the result
        ''' with the received byte at PaketLaenge + 1.
        ''' </summary>
        Public Function RxD_CRC(ByVal PaketLaenge As Byte) As Byte
            Dim CRC As Integer
            Dim i As Byte

            CRC = 0

            For i = 0 To PaketLaenge

                CRC = CRC * 2
                If (CRC > 255) Then CRC = CRC - 255
                CRC = CRC + B_RxD_Buffer(i)
                If (CRC > 255) Then CRC = CRC - 255
            Next
            RxD_CRC = CByte(CRC)
        End Function

        ''' <summary>
        ''' Callers must set SteuerByte and Paketlaenge first, and for BW_PROTOKOLL also
        ''' SN_Empfaenger and SN_Sender, because all of these are copied here. Paketlaenge is the
        ''' index of the last byte covered by the CRC.
        ''' </summary>
        Public Sub TxD_Vorbereiten(ByVal Variante As String)
            Dim i, pos As Integer


            Array.Clear(B_TxD_Data, 0, 119)
            B_TxD_Buffer(Prtkl.Pos_STX) = STX
            B_TxD_Buffer(Prtkl.Pos_Laenge) = B_LAE
            B_TxD_Buffer(Prtkl.Pos_SteuB) = B_STB

            Select Case Variante
                Case "BW_PROTOKOLL"
                    ' Copies 4 address bytes each into indices 3 to 6 (receiver) and 7 to 10
                    ' (sender).
                    Array.Copy(B_SNE, 0, B_TxD_Buffer, Prtkl.Pos_SN_E0, Adr_Laenge)
                    Array.Copy(B_SNS, 0, B_TxD_Buffer, Prtkl.Pos_SN_S0, Adr_Laenge)
                    B_TxD_Buffer(Prtkl.Pos_Res_0) = 0
                    B_TxD_Buffer(Prtkl.Pos_Res_1) = 0
                    B_TxD_Buffer(Prtkl.Pos_Res_2) = 0
                    ' The CRC goes right after the last covered byte, so a frame with B_LAE = 14
                    ' puts it at index 15. If Variante is neither case, no addresses or CRC are
                    ' written here.
                    B_TxD_Buffer(B_LAE + 1) = TxD_CRC(B_LAE)
                Case "STANDARD"
                    B_TxD_Buffer(B_LAE + 1) = TxD_CRC(B_LAE)
            End Select
            ' ************ Daten Senden ********************************


            pos = 0
            B_TxD_LAE = 0
            For i = 0 To B_LAE + 1
                ' Byte stuffing: indices 0 and 1 are never stuffed, and any later STX value gets a
                ' 0 inserted after it. Example: 02 0F 02 … becomes 02 0F 02 00 …, so each stuffed
                ' byte adds one to B_TxD_LAE.
                If ((i > 1) And (B_TxD_Buffer(i) = STX)) Then
                    B_TxD_Data(pos) = B_TxD_Buffer(i)
                    pos = pos + 1
                    B_TxD_Data(pos) = 0
                Else
                    B_TxD_Data(pos) = B_TxD_Buffer(i)
                End If
                pos = pos + 1
            Next
            ' Total bytes to send: B_LAE + 2 plus one for each inserted 0.
            B_TxD_LAE = pos
        End Sub

    End Class
    '*******************************************************************************************************	
    Class Auswertung_Empfang
        ''' <summary>
        ''' Wählt die Auswertung nach dem empfangenen Steuerbyte.
        ''' </summary>
        Public Sub Auswerten()
            ' Only Dongle_pruefen is handled; any other received control byte is ignored.
            Select Case SerData.Empf_Steuerbyte
                Case STB.Dongle_pruefen
                    Dongle_Pruefen_0x68()
            End Select
        End Sub

        ''' <summary>
        ''' Builds the adapter serial from received bytes 13 to 16 and stores it in the last USB
        ''' entry. If the serial lies in range, it XOR-decodes bytes 3 to 12 into five 16-bit
        ''' values. Release is granted only if each value falls in its range. Adapter_pruefen runs
        ''' at the end on every path.
        ''' </summary>
        Private Sub Dongle_Pruefen_0x68()
            Dim Key(14) As String
            Dim Dec_Key1, Dec_Key2, Dec_Key3, Dec_Key4, Dec_Key5 As Long
            Dim Dec_Key(6) As String
            Dim SN1, SN2, SN3, SN4 As Byte
            Dim Hxa As String
            Dim Dong_SN As String = ""

            ' Index 1 is the received length byte; bytes up to index 16 are read below.
            If SerData.RxD_Buffer(1) >= 15 Then
                SN1 = SerData.RxD_Buffer(13)
                ' Each byte becomes two hex digits with a leading zero when needed. Example: bytes
                ' 0x03, 0xF0, 0x0A, 0x01 give "03F00A01".
                Hxa = Hex(SN1)
                If Len(Trim(Hxa)) = 1 Then
                    Dong_SN = "0" & Hxa
                Else
                    Dong_SN = Hxa
                End If

                SN2 = SerData.RxD_Buffer(14)
                Hxa = Hex(SN2)
                If Len(Trim(Hxa)) = 1 Then
                    Hxa = "0" & Hxa
                    Dong_SN = Dong_SN & Hxa
                Else
                    Dong_SN = Dong_SN & Hxa
                End If

                SN3 = SerData.RxD_Buffer(15)
                Hxa = Hex(SN3)
                If Len(Trim(Hxa)) = 1 Then
                    Hxa = "0" & Hxa
                    Dong_SN = Dong_SN & Hxa
                Else
                    Dong_SN = Dong_SN & Hxa
                End If

                SN4 = SerData.RxD_Buffer(16)
                Hxa = Hex(SN4)
                If Len(Trim(Hxa)) = 1 Then
                    Hxa = "0" & Hxa
                    Dong_SN = Dong_SN & Hxa
                Else
                    Dong_SN = Dong_SN & Hxa
                End If
                '****************************************

                USB(USBcnt - 1).Sn = Dong_SN
                ' Always writes to USB(USBcnt - 1), the most recent entry.
                USB(USBcnt - 1).Sn0 = SN1
                USB(USBcnt - 1).Sn1 = SN2
                USB(USBcnt - 1).Sn2 = SN3
                USB(USBcnt - 1).Sn3 = SN4
                Dim SNDez As Double
                SNDez = Val("&H" & Dong_SN)
                USB(USBcnt - 1).Hd = SNDez

                ' Both bounds are exclusive.
                If ((SNDez < 67108865) And (SNDez > 62914560)) Then
                    ' Each D_Check key string is parsed as hex into a byte and XORed with its
                    ' matching Bknst constant.
                    Dec_Key1 = CByte("&H" & D_Check.Key_01) Xor Bknst01
                    Dec_Key2 = CByte("&H" & D_Check.Key_02) Xor Bknst02
                    Dec_Key3 = CByte("&H" & D_Check.Key_03) Xor Bknst03
                    Dec_Key4 = CByte("&H" & D_Check.Key_04) Xor Bknst04
                    Dec_Key5 = CByte("&H" & D_Check.Key_05) Xor Bknst05

                    ' Each received byte is XORed with one key byte in a fixed pattern and written
                    ' as lower-case hex. ToString("x") adds no leading zero.
                    Key(0) = (SerData.RxD_Buffer(3) Xor Dec_Key5).ToString("x")
                    Key(1) = (SerData.RxD_Buffer(4) Xor Dec_Key1).ToString("x")
                    Key(2) = (SerData.RxD_Buffer(5) Xor Dec_Key3).ToString("x")
                    Key(3) = (SerData.RxD_Buffer(6) Xor Dec_Key4).ToString("x")

                    Key(4) = (SerData.RxD_Buffer(7) Xor Dec_Key1).ToString("x")
                    Key(5) = (SerData.RxD_Buffer(8) Xor Dec_Key2).ToString("x")
                    Key(6) = (SerData.RxD_Buffer(9) Xor Dec_Key1).ToString("x")
                    Key(7) = (SerData.RxD_Buffer(10) Xor Dec_Key5).ToString("x")
                    Key(8) = (SerData.RxD_Buffer(11) Xor Dec_Key2).ToString("x")
                    Key(9) = (SerData.RxD_Buffer(12) Xor Dec_Key4).ToString("x")

                    '*********************************************
                    ProgVersion = SerData.RxD_Buffer(4)
                    ProgVersion = ProgVersion - &H10
                    '*********************************************

                    ' + Freigabe prüfen und Einlesen
                    Dec_Key(0) = "&H" & Trim(Key(0)) & Trim(Key(1))
                    Dec_Key(1) = "&H" & Trim(Key(2)) & Trim(Key(3))
                    Dec_Key(2) = "&H" & Trim(Key(4)) & Trim(Key(5))
                    Dec_Key(3) = "&H" & Trim(Key(6)) & Trim(Key(7))
                    Dec_Key(4) = "&H" & Trim(Key(8)) & Trim(Key(9))

                    '********************************************
                    If (CInt(Dec_Key(0)) >= &H2000 And CInt(Dec_Key(0)) <= &H3FFF) And (CInt(Dec_Key(1)) >= &H0 And CInt(Dec_Key(1)) <= &H1FFF) Then
                        If (CInt(Dec_Key(2)) >= &H2000 And CInt(Dec_Key(2)) <= &H3FFF) And (CInt(Dec_Key(3)) >= &H4000 And CInt(Dec_Key(3)) <= &H7FFF) Then
                            If ((CInt(Dec_Key(4)) >= &H4000 And CInt(Dec_Key(4)) <= &H7FFF)) Then

                                USB(USBcnt - 1).Ch = True
                                ' Records the port the successful check arrived on.
                                OBJ_Init.ComNummer = Form_main.SerialPort1.PortName
                                Freigabe = True
                                Form_main.ToolStripLabel1.ForeColor = Color.Green
                            End If
                        End If
                    End If
                Else
                    ' Serial outside the range.
                    MsgBox("Alte Adapter")
                End If
            Else
                ' Received length below 15.
                MsgBox("Alte Adapter")

            End If
            ' Runs after every outcome, including both message paths.
            D_Check.Adapter_pruefen(USB_Number)
            '******************************************

        End Sub

    End Class
    '*******************************************************************************************************

    Public Enum Prtkl As Byte
        ''' <summary>
        ''' Byte offsets in a frame: STX 0, length 1, control 2, receiver address 3–6, sender
        ''' address 7–10, reserved 11–13, payload from 14. The STANDARD variant writes only offsets
        ''' 0–2 and the CRC.
        ''' </summary>
        Pos_STX = 0
        Pos_Laenge = 1
        Pos_SteuB = 2
        Pos_SN_E0 = 3
        Pos_SN_E1 = 4
        Pos_SN_E2 = 5
        Pos_SN_E3 = 6
        Pos_SN_S0 = 7
        Pos_SN_S1 = 8
        Pos_SN_S2 = 9
        Pos_SN_S3 = 10
        Pos_Res_0 = 11
        Pos_Res_1 = 12
        Pos_Res_2 = 13
        Pos_NutzDat = 14
    End Enum

    ''' <summary>
    ''' Control byte values. Most are hex, but several are decimal: 30 = 0x1E, 31 = 0x1F, 42 = 0x2A,
    ''' 45 = 0x2D, 47 = 0x2F, 82 = 0x52.
    ''' </summary>
    Public Enum STB As Byte
        Codeeingabe_ruecksetzen = &H1
        Oeffnungscode = &H2
        AW_ausschalten = &H3
        AdminCode = &H4
        Adminrecht_ruecksetzen = &H5
        Datum_abfragen = &H6
        Datum_speichern = &H7
        Uhrzeit_abfrage = &H8
        Uhrzeit_speichern = &H9
        Speicherplatz_abfragen = &HA
        Benutzername_pruefen = &HB
        Blaettern_Benutzername = &HC
        Benutzername_speichern = &HD
        Benutzercode_speichern = &HE
        Blaettern_Benutzer = &H10
        Benutzer_Loeschen = &H11
        Codeaenderung = &H12
        Codelaenge_abfragen = &H13
        Codelaenge_speichern = &H14
        Reorganisieren = &H15
        ReorgFertig_abfragen = &H16
        Vorgaenge_abfragen = &H17
        SchaltuhrA_abfragen = &H18
        SchaltuhrA_schreiben = &H19
        SchaltuhrB_abfragen = &H1A
        SchaltuhrB_schreiben = &H1B
        Einzelfeiertage_abfragen = 30
        Einzelfeiertage_schreiben = 31
        Permanentfeiertage_abfragen = &H20
        Permanentfeiertage_schreiben = &H21
        BenCodeaenderung_abfragen = &H22
        BenCodeaenderung_schreiben = &H23
        MESZ_abfragen = &H24
        MESZ_schreiben = &H25
        Zeitfunktionen_Reset = &H26
        Ruecksetzen_LiteMode = &H27
        Funkkanal_einstellen = &H28
        Funkkanal_pruefen = &H29
        Ekey_Synchronisieren = 42
        AW_anlernen = 45
        Prio_abfragen = &H2E
        Prio_speichern = 47
        Ekey_zuordnen = &H30
        Ekey_loeschen = &H31
        TuerEinstellung = &H50
        FruehAbreise = 82
        TSE6000_TypeSetup = &H56
        Dongle_KanalEinstellen = &H66
        Dongle_pruefen = &H68
        Komunik_Error = &H69
    End Enum

    Public Enum Antwz As Integer
        ''' <summary>
        ''' Each value equals the number in its name.
        ''' </summary>
        ms_400 = 400
        ms_500 = 500
        ms_600 = 600
        ms_800 = 800
        ms_1000 = 1000
        ms_1500 = 1500
        ms_2000 = 2000
        ms_2500 = 2500
        ms_3000 = 3000
        ms_5000 = 5000
        ms_8000 = 8000
        ms_10000 = 10000


    End Enum
    '*******************************************************************************************************
End Module
