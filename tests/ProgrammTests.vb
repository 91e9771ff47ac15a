Imports System.IO

Public Class ProgrammTests

    ''' <summary>
    ''' The tests overwrite this settings file and restore its original text in Finally.
    ''' </summary>
    Private ReadOnly Einstellungen As String = Path.Combine(Programmordner, "DAT", "FS_2008DINIT.BWINIT")

    Private Function MitSprache(ByVal Sprache As String) As String
        Dim Zeilen() As String = File.ReadAllLines(Einstellungen)
        ' The fifth line holds the language; the full text is returned so it can be compared with
        ' what closing writes.
        Zeilen(4) = Sprache
        File.WriteAllLines(Einstellungen, Zeilen)
        Return File.ReadAllText(Einstellungen)
    End Function

    <Fact>
    Public Sub Hauptfenster_zeigt_Texte_der_Sprache_und_schreibt_Einstellungen_zurueck()
        Dim Original As String = File.ReadAllText(Einstellungen)
        Dim w As New Dialogwaechter
        Try
            ' An empty tree, so loading finds no adapters.
            RegistryBaum(New Dictionary(Of String, String), {})
            Dim Text As String = MitSprache("ENGLISH")
            Hauptfenster.Show()
            Warten(Function() Hauptfenster.Visible)
            Assert.Equal("SydeZa Administration", Hauptfenster.Text)
            Assert.Equal("Licence", Hauptfenster.ToolStripLabel1.Text)
            Assert.Equal("About", Hauptfenster.ToolStripButton1.Text)
            ' The file is emptied before closing, so equality afterwards shows that FormClosing
            ' rewrote every line from memory.
            File.WriteAllText(Einstellungen, "")
            Hauptfenster.Close()
            Assert.Equal(Text, File.ReadAllText(Einstellungen))
            ' Andere Version: Warnung, der Kopf wird trotzdem vollstaendig zurueckgeschrieben
            File.WriteAllLines(Einstellungen, {"VERS_0x0002", "1", "2", "3", "4"})
            OBJ_Init.InitLaden()
            OBJ_Init.InitSchreiben()
            ' Of the five lines read, only the first four are written back.
            Assert.Equal({"VERS_0x0002", "1", "2", "3"}, File.ReadAllLines(Einstellungen))
        Finally
            w.Dispose()
            Hauptfenster = Nothing
            File.WriteAllText(Einstellungen, Original)
        End Try
    End Sub

    <Theory>
    <InlineData("DEUTSCH", "SydeZa Verwaltung")>
    <InlineData("ENGLISH", "SydeZa Administration")>
    <InlineData("FRANCAIS", "SydeZa Gestion")>
    <InlineData("NEDERLANDS", "SydeZa Beheer")>
    <InlineData("SVENSKA", "SydeZa Verwaltung")>
    <InlineData("FRANCAIS", "SydeZa Gestion", True)>
    Public Sub Sprachdatei_nach_Einstellung(ByVal Sprache As String, ByVal Titel As String, Optional ByVal OhneDeutsch As Boolean = False)
        Dim Original As String = File.ReadAllText(Einstellungen)
        Dim Deutsch As String = Path.Combine(Programmordner, "TSE_SYSTEM_Deutsch.DAT")
        Dim w As New Dialogwaechter
        If OhneDeutsch Then File.Move(Deutsch, Deutsch & ".weg")
        Try
            MitSprache(Sprache)
            ' Same order as Form_main's load: directories, settings, then texts chosen by the
            ' language setting.
            OBJ_ProjVerz.Verzeichniss_ermitteln()
            OBJ_Init.InitLaden()
            OBJ_TxT.TxtLaden()
            Assert.Equal(Sprache, OBJ_Init.InitSprache)
            Assert.Equal(Titel, OBJ_TxT(0))
        Finally
            If OhneDeutsch Then File.Move(Deutsch & ".weg", Deutsch)
            w.Dispose()
            File.WriteAllText(Einstellungen, Original)
        End Try
    End Sub

    <Fact>
    Public Sub Info_Knopf_oeffnet_Infofenster_mit_Bild()
        RegistryBaum(New Dictionary(Of String, String), {})
        Hauptfenster.Show()
        Using w As New Dialogwaechter
            ' ShowDialog runs a modal loop in which the watcher's timer ticks and closes Info, so
            ' the click returns.
            Hauptfenster.ToolStripButton1.PerformClick()
            Hauptfenster = Nothing
            ' Exactly one window must have been seen, and it must be the Info dialog.
            Dim Fenster As Info = Assert.IsType(Of Info)(Assert.Single(w.Gesehen))
            Assert.NotNull(Fenster.Image1.Image)
        End Using
    End Sub

    <Fact>
    Public Sub Hex_Filter_laesst_nur_Hexziffern_durch()
        ' The input is a decimal character code: 55 is '7' and 70 is 'F', while lowercase 99 'c'
        ' comes back as 'C'.
        Assert.Equal("7", ASCII_FILTER_HEX_EINGABE("55"))
        Assert.Equal("F", ASCII_FILTER_HEX_EINGABE("70"))
        Assert.Equal("C", ASCII_FILTER_HEX_EINGABE("99"))
        ' Code 71 'G' is not a hex digit, and input that is not a number also gives Chr(0).
        Assert.Equal(Chr(0), ASCII_FILTER_HEX_EINGABE("71"))
        Assert.Equal(Chr(0), ASCII_FILTER_HEX_EINGABE("x"))
    End Sub

End Class
