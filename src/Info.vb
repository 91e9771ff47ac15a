' Opens a fixed web address through the system's default handler when the form's link label is
' clicked.
Partial Friend Class Info

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked

        Dim Browser As New Process

        Browser.StartInfo.FileName = "http://www.hersteller.example"

        Browser.Start()
    End Sub
End Class
