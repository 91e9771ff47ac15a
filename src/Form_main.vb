''' <summary>
''' Loads directories, settings and then language texts, titles the window and toolbar from text
''' entries 0 to 2, then scans the USB adapters and checks each one found. Timer1 passes received
''' bytes one at a time through REC.Dat to DatenSpeichern, and Timer2 runs RxST.Auswerten once per
''' arming. On closing, the port is shut before the settings are written back.
''' </summary>
Public Class Form_main

    Private Sub Form_main_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        OBJ_ProjVerz.Verzeichniss_ermitteln()
        OBJ_Init.InitLaden()
        OBJ_TxT.TxtLaden()
        Me.Text = OBJ_TxT(0)
        ToolStripLabel1.Text = OBJ_TxT(1)
        ToolStripButton1.Text = OBJ_TxT(2)
        TEST_USB_PORT()
        D_Check.Adapter_pruefen(USB_Number)
    End Sub

    Private Sub Form_main_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        SerialPort1_Schliessen()
        OBJ_Init.InitSchreiben()
    End Sub

    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        Info.ShowDialog()
    End Sub

    ' Empfangene Bytes einzeln an DatenSpeichern (Mono kennt kein DataReceived)
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Do While SerialPort1.IsOpen AndAlso SerialPort1.BytesToRead > 0
            REC.Dat = CByte(SerialPort1.ReadByte())
            DatenSpeichern()
        Loop
    End Sub

    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        ' Disabled first, so each arming yields exactly one evaluation.
        Timer2.Enabled = False
        RxST.Auswerten()
    End Sub
End Class
