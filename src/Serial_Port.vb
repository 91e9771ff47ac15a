Imports System.IO.Ports
Imports System.Text

Module Serial_Port

#Region "TX_RX Daten Module"

    ''' <summary>
    ''' Empfangspuffer
    ''' </summary>
    ''' <remarks></remarks>
    Public RxD_Buffer(RxD_Buff_Lae) As Byte

    ''' <summary>
    ''' Sendepuffer
    ''' </summary>
    ''' <remarks></remarks>
    Public TxD_Buffer(TxD_Buff_Lae) As Byte

    ''' <summary>
    ''' String kodiert byteweise bis zur kompletten Übermittlung eines RxD-Protokolles
    ''' </summary>
    ''' <remarks></remarks>
    Public Pufferstring As String

    ''' <summary>
    ''' Strukturzugriff auf RxD_Pufferdaten
    ''' </summary>
    ''' <remarks></remarks>
    Public Structure RxD_Steuerung

        ''' <summary>
        ''' 02. Empfangbarray für komplette Pakete
        ''' </summary>
        ''' <remarks></remarks>
        Public Dat As Byte

        ''' <summary>
        ''' 03. Byte-Variable zur Überprüfung des zuletzt empfangenen Bytes
        ''' </summary>
        ''' <remarks></remarks>
        Public BtAlt As Byte

        ''' <summary>
        ''' 04. Laufvariable des Byteweisen Empfanges der Datenpakete
        ''' STX: 0
        ''' CMD:1
        ''' LEN:2 
        ''' DAT:3..
        ''' CRC:[DAT]+3
        ''' </summary>
        ''' <remarks></remarks>
        Public ti As Byte

        ''' <summary>
        ''' 05. Schrittsteuerung des aktuell zu empfangenen byteweisen Bytes
        ''' </summary>
        ''' <remarks></remarks>
        Public Schritt As Byte

        ''' <summary>
        ''' 06. Länge des aktuell empfangenen Datenpaketes
        ''' </summary>
        ''' <remarks></remarks>
        Public PktLae As Integer

        ''' <summary>
        ''' 07. empfangene 2-byte CRC_Wert
        ''' </summary>
        ''' <remarks></remarks>
        Public CRC_Emp As Byte

        ''' <summary>
        ''' 08. berechneter CRC-Wert
        ''' </summary>
        ''' <remarks></remarks>
        Public CRC_Ber As Byte

        ''' <summary>
        ''' 09. Neudatenbit
        ''' </summary>
        ''' <remarks></remarks>
        Public NewDat As Boolean

    End Structure

    ''' <summary>
    ''' Zugriffsstruktur auf die RxD-Daten
    ''' </summary>
    ''' <remarks></remarks>
    Public REC As RxD_Steuerung

#End Region

#Region "COMPORT Daten Module"

    ''' <summary>
    ''' Baudratenzuordnung
    ''' </summary>
    ''' <remarks></remarks>
    Private Enum Baud
        B_9600 = 9600
        B_19200 = 19200
        B_38400 = 38400
        B_48000 = 48000
        B_57600 = 57600
        B_67200 = 67200
        B_76800 = 76800
        B_86400 = 86400
        B_96000 = 96000
        B_105600 = 105600
        B_115200 = 115200
    End Enum

    ''' <summary>
    ''' COM-ADRESSE
    ''' </summary>
    ''' <remarks></remarks>
    Public COM_PORT As String = "COM12"

    ''' <summary>
    ''' aktuelle liste der verfügbaren COM_PORTS
    ''' </summary>
    ''' <remarks></remarks>
    Public str_PortListe() As String

    ''' <summary>
    ''' Datentyp zur Recievecontrolle
    ''' </summary>
    ''' <remarks></remarks>
    Public Const RECEIVE_TYPE As Integer = 2

#End Region

#Region "Serial-Protokollieren und Delegate"

    Public Delegate Sub DelegateSub()

    ''' <summary>
    ''' RxD_Save is private, so this delegate is the only way to run it from outside the module.
    ''' </summary>
    Public DatenSpeichern As New DelegateSub(AddressOf RxD_Save)

    ''' <summary>
    ''' Fed one byte per call through REC.Dat. SerData.RxD_Buffer gets STX at 0, the length at 1,
    ''' data at 2 to PktLae+1 and the CRC at PktLae+2; length 3 puts data at 2 to 4 and the CRC at
    ''' 5.
    ''' </summary>
    Private Sub RxD_Save()

        Select Case REC.Schritt

            Case Is = 0    ' STX
                REC.NewDat = False
                REC.ti = 0
                If REC.Dat = STX Then
                    SerData.RxD_Buffer(REC.ti) = REC.Dat
                    REC.BtAlt = REC.Dat
                    REC.ti = REC.ti + 1
                    REC.Schritt = 1
                End If

            Case Is = 1    ' CMD und LEN

                ' BtAlt is always 02 here; 02 followed by 00 is a stuffed data byte, not a frame
                ' start, so the receiver resyncs, as it does for a length whose CRC would fall
                ' past RxD_Buffer.
                If REC.BtAlt = STX And REC.Dat <> &H0 And REC.Dat <= RxD_Buff_Lae - 2 Then
                    REC.PktLae = REC.Dat
                    SerData.RxD_Buffer(REC.ti) = REC.Dat
                    REC.BtAlt = REC.Dat
                    REC.ti = REC.ti + 1
                    REC.Schritt = 2
                Else

                    REC.Schritt = 0
                End If

            Case Is = 2    ' DATEN und CRC
                ' A 02 00 pair takes one buffer position, because stx_kontrolle steps REC.ti back
                ' for the 00.
                If REC.ti < REC.PktLae + 2 Then
                    SerData.RxD_Buffer(REC.ti) = stx_kontrolle(REC.BtAlt, REC.Dat)
                    REC.BtAlt = REC.Dat
                    REC.ti = REC.ti + 1
                ElseIf REC.BtAlt = STX And REC.Dat = &H0 Then
                    SerData.RxD_Buffer(REC.ti) = stx_kontrolle(REC.BtAlt, REC.Dat)
                    REC.BtAlt = REC.Dat
                    REC.ti = REC.ti + 1
                Else
                    SerData.RxD_Buffer(REC.ti) = stx_kontrolle(REC.BtAlt, REC.Dat)
                    REC.ti = REC.ti + 1

                    ' The CRC slot is read and then set to 0 before SerData.RxD_CRC is called.
                    REC.CRC_Emp = SerData.RxD_Buffer(REC.PktLae + 2)
                    SerData.RxD_Buffer(REC.PktLae + 2) = 0
                    REC.CRC_Ber = SerData.RxD_CRC(REC.PktLae)
                    ' On a mismatch the frame is dropped: NewDat stays False and the receiver
                    ' waits for the next STX.
                    If REC.CRC_Ber = REC.CRC_Emp Then
                        REC.NewDat = True
                        REC.Schritt = 0
                        Form_main.Timer2.Interval = 10
                        Form_main.Timer2.Enabled = True
                    Else
                        REC.Schritt = 0
                    End If
                End If

        End Select

    End Sub

    ''' <summary>
    ''' Returns 1 for an exact, case-sensitive match in the current port name list, otherwise 0.
    ''' </summary>
    Private Function Comport_Check(ByVal str_COM As String) As Byte
        Dim COM As String
        Dim sts As Byte = 0
        For Each COM In My.Computer.Ports.SerialPortNames
            If str_COM = COM Then sts = 1
        Next
        Return sts
    End Function

    'Comport Initialisieren#Global Variables
    Public Sub Comport_Init(ByVal str_COM As String)

        ' Only configures the port; SerialPort1_Oeffnen opens it. The receiver is reset even when
        ' the port is absent or already open.
        REC.Schritt = 0   ' Serialport wird zurückgesetzt
        If Comport_Check(str_COM) Then

            With Form_main.SerialPort1
                ' Settings apply only while closed; an open port keeps its current name and
                ' settings.
                If Not (.IsOpen) Then
                    Try
                        If str_COM <> Nothing Then

                            .PortName = str_COM
                            .BaudRate = Baud.B_19200
                            .DataBits = 8
                            .Parity = Parity.None
                            .StopBits = StopBits.One

                            ' Timeouts are in milliseconds: a blocking read or write taking longer
                            ' than 1 ms throws TimeoutException.
                            .WriteTimeout = 1
                            .ReadTimeout = 1

                        Else
                            MsgBox("Ungültige COM_Nummer")
                        End If


                    Catch Wert As Exception
                        MessageBox.Show(Wert.Message, "COM zugriff fehgeschlagen", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End Try

                End If

            End With
        End If
    End Sub

    Public Sub SerialPort1_Oeffnen()

        With Form_main.SerialPort1
            If Not (.IsOpen) Then
                ' Try-Catch-Block: hier wird versucht, das entsprechende Peripherie-Gerät anzusprechen.
                ' Falls dies fehlschlägt, kann die Ausnahme hier abgefangen werden. Somit stürzt das
                '  Programm nicht unkontrolliert ab.
                Try
                    .Open()
                Catch Wert As Exception
                    MessageBox.Show(Wert.Message, "Offnen SerialPort1 fehlgeschlagen")
                End Try

            End If
        End With
    End Sub

    Public Sub SerialPort1_Schliessen()
        With Form_main.SerialPort1
            If .IsOpen Then
                Try
                    .DiscardInBuffer()
                    .DiscardOutBuffer()
                    .ReadExisting()
                    .Close()
                Catch Wert As Exception
                    MessageBox.Show(Wert.Message, "Schließen SerialPort1 fehlgeschlagen")
                End Try
            End If
        End With
    End Sub

    ''' <summary>
    ''' Type 1 sends SerData.B_TxD_Data, type 2 the first TxD_Length bytes of the ASCII-encoded
    ''' command, type 3 the string in the port's encoding. The result is always 0; failures only
    ''' show a message box.
    ''' </summary>
    Public Function TxD_Data(ByVal TxD_Type As Integer, ByRef TxD_Length As Byte, ByVal str_Befehl As String) As Byte

        Dim Code As Encoding = New ASCIIEncoding

        With Form_main.SerialPort1
            Try
                Select Case TxD_Type

                    Case Is = 1         ' Hexdaten senden
                        .BaseStream.Write(SerData.B_TxD_Data, 0, SerData.B_TxD_LAE)

                    Case Is = 2         ' Hexdaten senden
                        ' TxD_Buffer is replaced by the encoded array, so a TxD_Length beyond the
                        ' command length throws and ends in the message box. Non-ASCII characters
                        ' become ?.
                        TxD_Buffer = Code.GetBytes(str_Befehl)
                        .BaseStream.Write(TxD_Buffer, 0, TxD_Length)

                    Case Is = 3         ' Daten senden
                        .Write(str_Befehl)

                    Case Else
                        MessageBox.Show("Transmitt_Type Error ")

                End Select

            Catch Wert As Exception
                MessageBox.Show(Wert.Message, "Serialport Transmitt_ERROR ")
            End Try
        End With

    End Function

    Public Function TxD_Data() As Byte

        With Form_main.SerialPort1
            Try
                .DiscardOutBuffer()
                .BaseStream.Write(SerData.B_TxD_Data, 0, SerData.B_TxD_LAE)
            Catch Wert As Exception
                MessageBox.Show(Wert.Message, "Serialport Transmitt_ERROR ")
            End Try
        End With

    End Function


#End Region

#Region "Private Funktionen"

    ''' <summary>
    ''' 02 then 00 yields one 02; 02 then any other byte restarts the receiver at step 0 and stores
    ''' 0.
    ''' </summary>
    Private Function stx_kontrolle(ByVal D_alt As Byte, ByVal D_neu As Byte) As Byte    'RECIEVE_FUNKTION2

        ' Daten90_Empfang Objekte
        ' 
        'An der Schnittstelle kann neben dem STX noch die Byte-Sequenz 00 02 vorkommen
        'Bei empfang dieser Sequenz wird ins Protokoll nur das einzelneGelesene 02 übergeben
        'Bei empfang von 02 02 allerdings wird die zweite 02 übergeben
        ' 12 34 = 02 XX XX XX 02 00 03 12 34 XX XX = FF FF   Kein Fehler
        ' 12 34 = 02 XX XX XX 02 02 03 12 32 XX XX = FF FF   Kein Fehler
        ' 12 34 = 02 XX XX XX 02 00 00 12 34 XX XX = 02 02   Index um 1 reduzieren
        ' 12 34 = 02 XX XX XX 02 02 00 02 02 XX XX = FF FF   Kein Fehler
        
        If D_alt = STX Then
            If D_neu = 0 Then
                REC.ti = REC.ti - 1
                Return STX
            Else
                REC.Schritt = 0
                Return 0
            End If
        End If

        Return D_neu
        
    End Function
  

#End Region

End Module
