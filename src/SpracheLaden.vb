Option Strict On
Module SpracheLaden

    Class TexteLaden
        ''' <summary>
        ''' 301 slots, indices 0 to 300. File line n (counting from 0) goes to index n, so a
        ''' language file must have at most 301 lines.
        ''' </summary>
        Private str_texte(300) As String
        Private Sprache As String

        Public Property SprAuswahl() As String
            Get
                SprAuswahl = Sprache
            End Get
            Set(ByVal Data As String)
                Sprache = Data
            End Set
        End Property
        ''' <summary>
        ''' TxtLaden selects the file from Datei_Verzeichniss.OBJ_Init.InitSprache, not from this
        ''' property.
        ''' </summary>
        Public Sub New(Optional ByVal SprAusw As String = "DEUTSCH")
            SprAuswahl = SprAusw
        End Sub

        ''' <summary>
        ''' Reads the language file for the configured language, one line per slot, in file order. A
        ''' later call overwrites from index 0, so slots past the new line count keep their old
        ''' text.
        ''' </summary>
        Public Sub TxtLaden()
            Dim i As Integer

            Dim strZeile As String

            Dim objReader As System.IO.StreamReader
            Dim VZ As String
            ' In VB a string compared with Nothing is also equal when empty, so an empty path also
            ' shows the error and returns.
            If Not (Datei_Verzeichniss.OBJ_ProjVerz.Verzeichniss = Nothing) Then
                VZ = Datei_Verzeichniss.OBJ_ProjVerz.Verzeichniss
            Else
                MsgBox("Project-Path Error! ERROR NR.: 000001")
                Exit Sub
            End If

'**************************Die Datei existiert*********************************************
            Select Case Datei_Verzeichniss.OBJ_Init.InitSprache
                Case "DEUTSCH"
                    Dim fi As New System.IO.FileInfo(VZ & "\TSE_SYSTEM_Deutsch.DAT")
                    Try
                        If fi.Exists Then
                            ' Reads with the system default code page and no byte-order-mark
                            ' detection.
                            objReader = New System.IO.StreamReader(VZ & "\TSE_SYSTEM_Deutsch.DAT", System.Text.Encoding.Default, False)
                        Else
                            MsgBox("File:TSE_SYSTEM_Deutsch.DAT" & vbCr & "NOT FOUND ERROR Nr.: 000002", MsgBoxStyle.Information)
                        End If
                    Catch ex As Exception
                        MessageBox.Show("ERROR : " & ex.Message)
                    End Try
                Case "ENGLISH"
                    Dim fi As New System.IO.FileInfo(VZ & "\TSE_SYSTEM_English.DAT")
                    Try
                        If fi.Exists Then
                            objReader = New System.IO.StreamReader(VZ & "\TSE_SYSTEM_English.DAT", System.Text.Encoding.Default, False)
                        Else
                            MsgBox("File:TSE_SYSTEM_English.DAT" & vbCr & "NOT FOUND ERROR Nr.: 000002", MsgBoxStyle.Information)
                        End If
                    Catch ex As Exception
                        MessageBox.Show("ERROR : " & ex.Message)
                    End Try
                Case "FRANCAIS"
                    Dim fi As New System.IO.FileInfo(VZ & "\TSE_SYSTEM_Francais.DAT")
                    Try
                        If fi.Exists Then
                            objReader = New System.IO.StreamReader(VZ & "\TSE_SYSTEM_Francais.DAT", System.Text.Encoding.Default, False)
                        Else
                            MsgBox("File:TSE_SYSTEM_Francais.DAT" & vbCr & "NOT FOUND ERROR Nr.: 000002", MsgBoxStyle.Information)
                        End If
                    Catch ex As Exception
                        MessageBox.Show("ERROR : " & ex.Message)
                    End Try
                Case "NEDERLANDS"
                    Dim fi As New System.IO.FileInfo(VZ & "\TSE_SYSTEM_Nederlands.DAT")
                    Try
                        If fi.Exists Then
                            objReader = New System.IO.StreamReader(VZ & "\TSE_SYSTEM_Nederlands.DAT", System.Text.Encoding.Default, False)
                        Else
                            MsgBox("File:TSE_SYSTEM_Nederlands.DAT" & vbCr & "NOT FOUND ERROR Nr.: 000002", MsgBoxStyle.Information)
                        End If
                    Catch ex As Exception
                        MessageBox.Show("ERROR : " & ex.Message)
                    End Try
                Case Else
                    ' An unknown language falls back to the German file.
                    Dim fi As New System.IO.FileInfo(VZ & "\TSE_SYSTEM_Deutsch.DAT")
                    Try
                        If fi.Exists Then
                            objReader = New System.IO.StreamReader(VZ & "\TSE_SYSTEM_Deutsch.DAT", System.Text.Encoding.Default, False)
                        Else
                            MsgBox("File:TSE_SYSTEM_Deutsch.DAT" & vbCr & "NOT FOUND ERROR Nr.: 000002", MsgBoxStyle.Information)
                        End If
                    Catch ex As Exception
                        MessageBox.Show("ERROR : " & ex.Message)
                    End Try

            End Select
            ' Runs when no reader was opened, because the file was missing or opening failed. It
            ' retries the German file outside any Try, so a failure here propagates to the caller.
            If objReader Is Nothing Then objReader = New System.IO.StreamReader(VZ & "\TSE_SYSTEM_Deutsch.DAT", System.Text.Encoding.Default, False)
            '****************************Nur bei Existenz der Datei**********************************
            Do
                strZeile = objReader.ReadLine
                ' ReadLine returns Nothing at end of file, which ends the loop.
                If IsNothing(strZeile) Then Exit Do
                str_texte(i) = strZeile
                i = i + 1
            Loop
            objReader.Close()
        End Sub
        ''' <summary>
        ''' Returns Nothing for any slot that no file line filled.
        ''' </summary>
        Default ReadOnly Property TexteOut(ByVal Zeile As Integer) As String
            Get
                TexteOut = str_texte(Zeile)
            End Get

        End Property

    End Class
    '********************************************************************************************************
    Public OBJ_TxT As New TexteLaden
    '********************************************************************************************************
End Module
