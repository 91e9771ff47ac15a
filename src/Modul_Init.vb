' Keeps the application's directory, a line-based settings file under it, and the dongle keys and
' shared counter used to probe serial adapters one at a time.
' Projektverzeichniss.Verzeichniss_ermitteln must run before Initialisierung.InitLaden or
' InitSchreiben, which both build the path DAT\FS_2008DINIT.BWINIT from that directory and stop
' with a message box if it is not set. InitLaden fills the private fields from the file and
' InitSchreiben writes them back in the same order, so the two must stay in step. The Dongle class
' makes five random hex keys at construction, and Adapter_pruefen sends them to the adapter
' selected by USBcnt, which USB_IDreset sets back to zero.
Option Explicit On

Module Datei_Verzeichniss
    Public Const SoftwareBezeichnung As String = "Fingerscan_Administratio Software"

    ''' <summary>
    ''' Shared by both Initialisierung methods; its path stays unset until Verzeichniss_ermitteln is
    ''' called.
    ''' </summary>
    Public OBJ_ProjVerz As New Projektverzeichniss      'Has always to be equal to used Applications(EXE) path 
    Public OBJ_Init As New Initialisierung()

    Public Class Projektverzeichniss
        ''' <summary>
        ''' Nothing until Verzeichniss_ermitteln runs, which is what the path checks in InitLaden
        ''' and InitSchreiben test for.
        ''' </summary>
        Private str_Path As String = Nothing

        Public ReadOnly Property Verzeichniss() As String
            Get
                Return (str_Path)
            End Get
        End Property

        Public Sub Verzeichniss_ermitteln()
            ' Location is the full path of the running EXE; GetDirectoryName strips the file name.
            str_Path = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)
        End Sub
    End Class

    Public Class Initialisierung

        Private str_DatVersion As String
        Private str_Erstellt As String
        Private str_letzteaenderung As String
        Private str_AnzROW As String

        Private str_Sprache As String
        Private str_Funkkanal As String
        Private str_DongleCom As String
        Private str_AutoScann As String

        Private str_UsbType As String
        Private str_UsbSerial As String
        Private str_USBID As String

        Public Property InitVersion() As String
            Get
                Return (str_DatVersion)
            End Get
            Set(ByVal Value As String)
                str_DatVersion = Value
            End Set
        End Property

        Public Property InitErstellungDatum() As String
            Get
                Return (str_Erstellt)
            End Get
            Set(ByVal Value As String)
                str_Erstellt = Value
            End Set
        End Property

        Public Property InitAenderungsDatum() As String
            Get
                Return (str_letzteaenderung)
            End Get
            Set(ByVal Value As String)
                str_letzteaenderung = Value
            End Set
        End Property

        Public Property InitSprache() As String
            Get
                Return (str_Sprache)
            End Get
            Set(ByVal Value As String)
                str_Sprache = Value
            End Set
        End Property

        Public Property InitKanal() As String
            Get
                Return (str_Funkkanal)
            End Get
            Set(ByVal Value As String)
                str_Funkkanal = Value
            End Set
        End Property

        Public Property ComNummer() As String
            Get
                Return (str_DongleCom)
            End Get
            Set(ByVal Value As String)
                str_DongleCom = Value
            End Set
        End Property

        Public Property ComScann() As String
            Get
                Return (str_AutoScann)
            End Get
            Set(ByVal Value As String)
                str_AutoScann = Value
            End Set
        End Property

        Public Property USBtype() As String
            Get
                Return (str_UsbType)
            End Get
            Set(ByVal Value As String)
                str_UsbType = Value
            End Set
        End Property

        Public Property USBserial() As String
            Get
                Return (str_UsbSerial)
            End Get
            Set(ByVal Value As String)
                str_UsbSerial = Value
            End Set
        End Property

        Public Sub InitLaden()
            Dim Fp_str As String
            Dim File As System.IO.StreamReader

            ' In VB a string compared with Nothing is compared as an empty string, so both an
            ' unset path and "" take the Else branch with error 000001.
            If OBJ_ProjVerz.Verzeichniss <> Nothing Then
                Fp_str = OBJ_ProjVerz.Verzeichniss

                Try
                    ' Encoding.Default is the system ANSI code page, and False turns off
                    ' byte-order-mark detection, so the file is always decoded with that code
                    ' page.
                    File = New System.IO.StreamReader(Fp_str + "\DAT\FS_2008DINIT.BWINIT", System.Text.Encoding.Default, False)
                Catch ex As Exception
                    Windows.Forms.MessageBox.Show("ERROR : " & ex.Message)
                    Exit Sub
                End Try
            Else
                MsgBox("Project-Path Error! ERROR NR.: 000001")
                Exit Sub
            End If

            '***********************BWOSD*****************************************
            str_DatVersion = File.ReadLine  'CONTENT VERSION
            str_Erstellt = File.ReadLine    'DATUM erstellt
            str_letzteaenderung = File.ReadLine 'DATUM LETZTE ÄNDERUNG
            str_AnzROW = File.ReadLine      'ANZAHL Einträge In Wurzeldatei
            ' str_AnzROW has no property. It is only carried from InitLaden to InitSchreiben so
            ' that header line is written back unchanged.
            ' Only "VERS_0x0001" is read past the four header lines. Any other version shows the
            ' read warning and leaves the settings as they were.
            Select Case str_DatVersion

                '==============================================================================================================
                Case "VERS_0x0001"
                    ' The six settings follow the four header lines in this fixed order, and
                    ' InitSchreiben writes them in the same order, so a new setting must be added
                    ' at the same place in both. ReadLine returns Nothing at end of file, so a
                    ' short file leaves the remaining fields Nothing.
                    str_Sprache = File.ReadLine     'SPRACHE
                    str_Funkkanal = File.ReadLine   'KANAL
                    str_DongleCom = File.ReadLine   'COM-NUMMER Dongle
                    str_AutoScann = File.ReadLine   'COM-NUMMER Scann
                    str_UsbType = File.ReadLine     'USB-Gerätename
                    str_UsbSerial = File.ReadLine   'USB-Serial

                Case Else
                    MsgBox("WARNING!" & vbCr & "BW-ERROR Number 0x0001/001" & vbCr & "READ ERROR", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, _
                               SoftwareBezeichnung)
                    File.Close()
                    Exit Sub
            End Select
            File.Close()
        End Sub

        ''' <summary>
        ''' Rewrites the whole file from the current fields. On an object where InitLaden has not
        ''' filled str_DatVersion, it is Nothing and the Case Else branch is taken.
        ''' </summary>
        Public Sub InitSchreiben()

            Dim Fp_str As String
            Dim File As System.IO.StreamWriter


            If OBJ_ProjVerz.Verzeichniss <> Nothing Then
                Fp_str = OBJ_ProjVerz.Verzeichniss                          'Applications(EXE) path
                Try
                    ' This StreamWriter constructor overwrites an existing file, so the old
                    ' content is gone from here on, even if a later step stops early.
                    File = New System.IO.StreamWriter(Fp_str + "\DAT\FS_2008DINIT.BWINIT")
                Catch ex As Exception
                    Windows.Forms.MessageBox.Show("ERROR : " & ex.Message)
                    Exit Sub
                End Try
            Else
                MsgBox("Project-Path Error! ERROR NR.: 000001")
                Exit Sub
            End If

            '***********************BWOSD*****************************************

            File.WriteLine(str_DatVersion)
            File.WriteLine(str_Erstellt)
            File.WriteLine(str_letzteaenderung)
            File.WriteLine(str_AnzROW)
            Select Case str_DatVersion

                '======================================== VERSION == 0x0001
                Case "VERS_0x0001"
                    File.WriteLine(str_Sprache)
                    File.WriteLine(str_Funkkanal)
                    File.WriteLine(str_DongleCom)
                    File.WriteLine(str_AutoScann)
                    File.WriteLine(str_UsbType)
                    File.WriteLine(str_UsbSerial)


                ' With an unknown version, only the four header lines written above end up in the
                ' file before the warning and close.
                Case Else
                    MsgBox("WARNING!" & vbCr & "BW-ERROR Number 0x0001/001" & vbCr & "READ ERROR", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, _
                               SoftwareBezeichnung)
                    File.Close()
                    Exit Sub

            End Select

            File.Close()
        End Sub
    End Class
End Module

Module DongleScann
    ''' <summary>
    ''' An upper bound of 200 gives 201 entries, indices 0 to 200, which matches the loop in
    ''' USB_IDreset.
    ''' </summary>
    Public USB(200) As USB_Identifikation
    ''' <summary>
    ''' Counts the adapters already probed by Adapter_pruefen. It is shared module state, and only
    ''' USB_IDreset sets it back to 0.
    ''' </summary>
    Public USBcnt As Integer


    Public Structure USB_Identifikation
        Dim Sn As String
        Dim Nm As String
        Dim Cm As String
        Dim Rs As String
        Dim Ch As Boolean
        Dim Sn0 As Byte
        Dim Sn1 As Byte
        Dim Sn2 As Byte
        Dim Sn3 As Byte
        Dim Hd As Double
    End Structure

    Public D_Check As New Dongle()

    '----------------------------------------------------------------------------
    'Subroutine:  USB_IDreset()
    '----------------------------------------------------------------------------
    'Last changes:                                          Date:
    '1.0    created to project                              26-10-2008
    '----------------------------------------------------------------------------
    Public Sub USB_IDreset()
        Dim USB_Cnt_Sw As Integer

        USBcnt = 0

        ' Assigning Nothing to value-type members sets their default value: False for Ch, and 0
        ' for the Byte members and Hd.
        For USB_Cnt_Sw = 0 To 200
            USB(USB_Cnt_Sw).Sn = Nothing
            USB(USB_Cnt_Sw).Rs = Nothing
            USB(USB_Cnt_Sw).Nm = Nothing
            USB(USB_Cnt_Sw).Cm = Nothing
            USB(USB_Cnt_Sw).Ch = Nothing
            USB(USB_Cnt_Sw).Sn0 = Nothing
            USB(USB_Cnt_Sw).Sn1 = Nothing
            USB(USB_Cnt_Sw).Sn2 = Nothing
            USB(USB_Cnt_Sw).Sn3 = Nothing
            USB(USB_Cnt_Sw).Hd = Nothing
        Next USB_Cnt_Sw
    End Sub
    '------------------------------------- 
    '--------- DONGLE-Class
    Public Class Dongle
        Private ks01 As String = "A0"
        Private ks02 As String = "B0"
        Private ks03 As String = "C0"
        Private ks04 As String = "D0"
        Private ks05 As String = "E0"

        ''' <summary>
        ''' Keys are made once per instance, so each Dongle keeps the same five keys for its
        ''' lifetime. The "A0" to "E0" initial values are always replaced here.
        ''' </summary>
        Public Sub New()
            Key_gen_hex()
        End Sub


        Private Sub Key_gen_hex()
            ' Seeded from TickCount, so two instances created within the same tick get the same
            ' key sequence.
            Dim RND_1 As New System.Random(System.Environment.TickCount)
            Dim RndHEX As Int64

            Randomize()

            ' Next(1, 255) excludes its upper bound, so each key is between 1 and 254. Format "x"
            ' gives lowercase hex with no leading zero: 200 gives "c8" and 5 gives "5".
            RndHEX = RND_1.Next(1, 255)
            ks01 = Trim(RndHEX.ToString("x"))
            RndHEX = RND_1.Next(1, 255)
            ks02 = Trim(RndHEX.ToString("x"))
            RndHEX = RND_1.Next(1, 255)
            ks03 = Trim(RndHEX.ToString("x"))
            RndHEX = RND_1.Next(1, 255)
            ks04 = Trim(RndHEX.ToString("x"))
            RndHEX = RND_1.Next(1, 255)
            ks05 = Trim(RndHEX.ToString("x"))
        End Sub

        Public ReadOnly Property Key_01() As String
            Get
                Return ks01
            End Get
        End Property

        Public ReadOnly Property Key_02() As String
            Get
                Return ks02
            End Get
        End Property

        Public ReadOnly Property Key_03() As String
            Get
                Return ks03
            End Get
        End Property

        Public ReadOnly Property Key_04() As String
            Get
                Return ks04
            End Get
        End Property

        Public ReadOnly Property Key_05() As String
            Get
                Return ks05
            End Get
        End Property

        ''' <summary>
        ''' Nimmt den nächsten Adapter (USB(USBcnt - 1)) und sendet ihm die Dongle-Anfrage 0x68.
        ''' </summary>
        Public Sub Adapter_pruefen(ByVal Anzahl As Integer)
            ' Each call probes at most one adapter, so reaching all Anzahl adapters takes Anzahl
            ' calls. Once USBcnt reaches Anzahl, calls do nothing until USB_IDreset.
            If USBcnt < Anzahl Then
                ' Incremented before use, so the first call after USB_IDreset selects index 0
                ' through USBcnt - 1.
                USBcnt = USBcnt + 1
                ' The port of the previously probed adapter is closed before the port is set to
                ' the next adapter and opened again.
                SerialPort1_Schliessen()
                Comport_Init(Prolific_USB(USBcnt - 1))
                SerialPort1_Oeffnen()
                SerData.Paketlaenge = 7
                SerData.SteuerByte = STB.Dongle_pruefen
                ' CByte("&H" & key) parses the key back as hex: "c8" becomes "&Hc8", which is 200,
                ' and "5" becomes 5. Because keys are 1 to 254, each one fits in a Byte.
                SerData(3) = CByte("&H" & Key_01)
                SerData(4) = CByte("&H" & Key_02)
                SerData(5) = CByte("&H" & Key_03)
                SerData(6) = CByte("&H" & Key_04)
                SerData(7) = CByte("&H" & Key_05)
                SerData.TxD_Vorbereiten("STANDARD")
                TxD_Data()
            End If
        End Sub
    End Class
    '----------------------------------------------------------------------------
End Module
